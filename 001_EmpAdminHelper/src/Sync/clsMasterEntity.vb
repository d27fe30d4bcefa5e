Imports Newtonsoft.Json
Imports EmpAdminHelper.Sync

''' <summary>
''' One row as master and slave exchange it: the entity's Id, what the receiver does with it, and the entity's data in
''' the form the stores keep it (JSON of its public read/write properties). A message carries a list of them, as JSON
''' in a PString.
''' </summary>
Public Class clsMasterEntity

    Public Enum eSync_Action
        ''' <summary>The receiver updates its row of the Id, or adds the row under that Id (a new row for Id 0).</summary>
        Update_Or_Insert
        ''' <summary>The receiver removes its row of the Id.</summary>
        Delete
    End Enum

    Public Property Id As Long
    Public Property Action As eSync_Action
    Public Property Data As String

    Friend Shared Function FromEntity(Entity As BaseEntity, Action As eSync_Action) As clsMasterEntity
        Return New clsMasterEntity With {.Id = Entity.Id, .Action = Action, .Data = JsonConvert.SerializeObject(Entity, BaseDatabaseContext.JsonSettings)}
    End Function

    ''' <summary>The rows of a list (a grid's rows): its entities, all with the same action.</summary>
    Friend Shared Function FromList(List As Object, Action As eSync_Action) As List(Of clsMasterEntity)
        If List Is Nothing Then Return New List(Of clsMasterEntity)
        Return CType(List, IEnumerable).OfType(Of BaseEntity)().Select(Function(x) FromEntity(x, Action)).ToList()
    End Function

    ''' <summary>The row as a new entity of the class.</summary>
    Friend Function ToEntity(Of T As BaseEntity)() As T
        Return CType(ToEntity(GetType(T)), T)
    End Function

    Friend Function ToEntity(EntityType As Type) As BaseEntity
        Dim Entity = CType(JsonConvert.DeserializeObject(Data, EntityType, BaseDatabaseContext.JsonSettings), BaseEntity)
        Entity.Id = Id
        Return Entity
    End Function

    ''' <summary>Writes the row's data into an entity that is there already.</summary>
    Friend Sub CopyTo(Entity As BaseEntity)
        JsonConvert.PopulateObject(Data, Entity, BaseDatabaseContext.JsonSettings)
    End Sub

    Friend Shared Function ToMessage(Rows As IEnumerable(Of clsMasterEntity)) As PString
        Return New PString(JsonConvert.SerializeObject(Rows.ToList()))
    End Function

    Friend Shared Function FromMessage(Package As ModPackage) As List(Of clsMasterEntity)
        Dim Text = Package.GetData(Of PString)().pstr
        If String.IsNullOrEmpty(Text) Then Return New List(Of clsMasterEntity)
        Return JsonConvert.DeserializeObject(Of List(Of clsMasterEntity))(Text)
    End Function
End Class
