''' <summary>
''' Where an entity (a player by his entity id, or a structure) was at a time.
''' </summary>
Public Class clsEntity_Coordinates_Log
    Inherits BaseEntity

    ''' <summary>
    ''' The logged entity's id, not the row key: an entity has many rows. It hides BaseEntity.Id for
    ''' callers holding a clsEntity_Coordinates_Log; the store still keys rows by BaseEntity.Id.
    ''' </summary>
    Public Shadows Property ID As Long
    Public Property DateT As Date
    Public Property Name As String
    Public Property Playfield As String
    Public Property Coordinates As New clsCoordinates

    Public ReadOnly Property EW As Integer
        Get
            Return Coordinates.EW
        End Get
    End Property
End Class

Public Class Entity_Coordinates_Log_DataAccess
    Inherits BaseLogDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsEntity_Coordinates_Log)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsEntity_Coordinates_Log)
        Using da As New Entity_Coordinates_Log_DataAccess
            Return da.Items(Of clsEntity_Coordinates_Log)().ToList()
        End Using
    End Function

    ''' <summary>The entries of one entity (player entity id or structure id), oldest first.</summary>
    Public Shared Function GetID_s(ID As Long) As List(Of clsEntity_Coordinates_Log)
        Using da As New Entity_Coordinates_Log_DataAccess
            Return da.Items(Of clsEntity_Coordinates_Log)().Where(Function(x) x.ID = ID).OrderBy(Function(x) x.DateT).ToList()
        End Using
    End Function

    ''' <summary>The entries on Playfield at most MaxDistance away from Coordinates.</summary>
    Public Shared Function GetArea_s(Coordinates As clsCoordinates, Playfield As String, MaxDistance As Integer) As List(Of clsEntity_Coordinates_Log)
        Using da As New Entity_Coordinates_Log_DataAccess
            Return da.Items(Of clsEntity_Coordinates_Log)().Where(Function(x) x.Playfield = Playfield AndAlso clsCoordinates.Get_Distance(x.Coordinates, Coordinates) <= MaxDistance).ToList()
        End Using
    End Function

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsEntity_Coordinates_Log)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsEntity_Coordinates_Log)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsEntity_Coordinates_Log)(Function(x) x.DateT, FromDate)
    End Function
End Class
