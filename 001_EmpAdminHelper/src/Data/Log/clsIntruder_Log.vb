''' <summary>
''' A player found inside a structure that is not his.
''' </summary>
Public Class clsIntruder_Log
    Inherits BaseEntity

    Public Property DateT As Date
    ''' <summary>The intruder's Steam ID.</summary>
    Public Property Player_ID As Long
    ''' <summary>
    ''' Id of the structure entered; the intruder himself is in Player_ID, a Steam ID rather than an
    ''' entity id.
    ''' </summary>
    Public Property Intruded_Structure_ID As Long
End Class

''' <summary>
''' Offers no per-player or per-structure query, so filtering by either means working on the full
''' list from GetAll_s.
''' </summary>
Public Class Intruder_Log_DataAccess
    Inherits BaseLogDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsIntruder_Log)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsIntruder_Log)
        Using da As New Intruder_Log_DataAccess
            Return da.Items(Of clsIntruder_Log)().ToList()
        End Using
    End Function

    ''' <summary>
    ''' Age is judged by DateT; Days is handed to the base helper unchanged.
    ''' </summary>
    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsIntruder_Log)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsIntruder_Log)(Function(x) x.DateT)
    End Function

    ''' <summary>
    ''' The result is typed as BaseEntity; a caller needing Player_ID must cast each item back to
    ''' clsIntruder_Log.
    ''' </summary>
    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsIntruder_Log)(Function(x) x.DateT, FromDate)
    End Function
End Class
