''' <summary>
''' A change of a structure (playfield, name, position) as the server reported it. ID is the structure's id
''' (the row's own key stays BaseEntity.Id).
''' </summary>
Public Class clsStructure_Log
    Inherits BaseEntity

    ''' <summary>The structure's id.</summary>
    Public Shadows Property ID As Long
    Public Property DateT As Date
    Public Property New_Name As String
    Public Property Old_Playfield As String
    Public Property New_Playfield As String
    ''' <summary>Position on the new playfield.</summary>
    Public Property Coordinates As New clsCoordinates
End Class

''' <summary>The structure logs in the Struct store.</summary>
Public Class Structure_Log_DataAccess
    Inherits BaseStructDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsStructure_Log)
        End Get
    End Property

    ''' <summary>All structure log entries.</summary>
    Public Shared Function GetAll_s() As IEnumerable(Of BaseEntity)
        Using da As New Structure_Log_DataAccess
            Return da.Items(Of clsStructure_Log)().ToList()
        End Using
    End Function

    ''' <summary>The log entries of one structure.</summary>
    Public Shared Function GetID_s(ID As Long) As List(Of clsStructure_Log)
        Using da As New Structure_Log_DataAccess
            Return da.Items(Of clsStructure_Log)().Where(Function(x) x.ID = ID).ToList()
        End Using
    End Function

    ''' <summary>Removes the entries older than Days days.</summary>
    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsStructure_Log)(Function(x) x.DateT, Days)
    End Function
End Class
