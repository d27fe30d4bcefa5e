''' <summary>
''' One sample of a playfield server's load.
''' </summary>
Public Class clsStatistics_Playfield
    Inherits BaseEntity

    Public Property DateT As Date
    ''' <summary>
    ''' Starts as "" so a sample whose playfield is never set holds an empty string, not Nothing,
    ''' when it is compared or shown.
    ''' </summary>
    Public Property Playfield As String = ""
    Public Property FPS As Single
    Public Property Memory As Long
    Public Property Players As Integer
    Public Property Chunks As Integer
    Public Property Devices As Integer
    Public Property Structs As Integer
End Class

Public Class Statistics_Playfield_DataAccess
    Inherits BaseStatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsStatistics_Playfield)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsStatistics_Playfield)
        Using da As New Statistics_Playfield_DataAccess
            ' Like the dedicated-server samples, the list is built with ToList before the Using
            ' block disposes the data access, so it never runs against a closed store.
            Return da.Items(Of clsStatistics_Playfield)().ToList()
        End Using
    End Function

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        ' Playfield samples are dated by DateT, while dedicated-server samples use EventTime; each
        ' override must hand its own date property to the base helpers.
        Return Remove_Older(Of clsStatistics_Playfield)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsStatistics_Playfield)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        ' Get_LatestDate and Get_Latest both key on DateT, so the date one returns and the rows
        ' the other selects are judged by the same field.
        Return Latest(Of clsStatistics_Playfield)(Function(x) x.DateT, FromDate)
    End Function
End Class
