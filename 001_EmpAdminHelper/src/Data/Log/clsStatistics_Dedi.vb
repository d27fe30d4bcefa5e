''' <summary>
''' One sample of the dedicated server's load: memory, processor time, players and playfields online.
''' </summary>
Public Class clsStatistics_Dedi
    Inherits BaseEntity

    ''' <summary>
    ''' The timestamp of each sample, and the one date Remove_Old, Get_LatestDate and Get_Latest
    ''' pass to the base helpers; a sample created without one holds Date.MinValue.
    ''' </summary>
    Public Property EventTime As Date
    Public Property MemoryUsedMB As Long
    ''' <summary>Percent.</summary>
    Public Property ProcessorTime As Double
    Public Property ActivePlayer As Integer
    Public Property PlayfieldCount As Integer
End Class

Public Class Statistics_Dedi_DataAccess
    Inherits BaseStatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsStatistics_Dedi)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsStatistics_Dedi)
        Using da As New Statistics_Dedi_DataAccess
            ' ToList runs the query inside the Using block, so the whole list is built before the
            ' data access is disposed; a lazy query returned here would only run after the store
            ' was closed.
            Return da.Items(Of clsStatistics_Dedi)().ToList()
        End Using
    End Function

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        ' Days goes unchanged to the shared base helper, with EventTime as the age of each sample;
        ' this class adds no retention rule of its own.
        Return Remove_Older(Of clsStatistics_Dedi)(Function(x) x.EventTime, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsStatistics_Dedi)(Function(x) x.EventTime)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsStatistics_Dedi)(Function(x) x.EventTime, FromDate)
    End Function
End Class
