''' <summary>Samples of the dedicated server's load, and the tuning suggestions drawn from them.</summary>
Public Class clsStatistics_Dedi_Col
    Inherits List(Of clsStatistics_Dedi)

    ''' <summary>Average processor time (percent) from which fewer playfields at once are suggested.</summary>
    Private Const BusyCpuAverage As Double = 70
    ''' <summary>Average players per running playfield below which unloading empty playfields sooner is suggested.</summary>
    Private Const FewPlayersPerPlayfield As Double = 1

    ''' <summary>
    ''' Averages and maxima of the samples among Stat_Data (other entities are ignored) and the suggestions they
    ''' lead to; Valid is False when there is no sample.
    ''' </summary>
    Public Shared Function Get_Suggestions(Stat_Data As IEnumerable(Of BaseEntity)) As clsStatistics_Dedi_Suggestions
        Dim Result As New clsStatistics_Dedi_Suggestions
        Dim Samples = If(Stat_Data, Enumerable.Empty(Of BaseEntity)()).OfType(Of clsStatistics_Dedi)().ToList()
        If Samples.Count = 0 Then Return Result
        With Result
            .Valid = True
            .CPU_Average = Math.Round(Samples.Average(Function(x) x.ProcessorTime), 1)
            .MaxCPU = Samples.Max(Function(x) x.ProcessorTime)
            .MemoryAverage = CLng(Samples.Average(Function(x) x.MemoryUsedMB))
            .MaxMemory = Samples.Max(Function(x) x.MemoryUsedMB)
            .PlayerAverage = Math.Round(Samples.Average(Function(x) x.ActivePlayer), 1)
            .MaxPlayer = Samples.Max(Function(x) x.ActivePlayer)
            .PlayfieldAverage = Math.Round(Samples.Average(Function(x) x.PlayfieldCount), 1)
            .MaxPlayfields = Samples.Max(Function(x) x.PlayfieldCount)
            Dim Running = Samples.Where(Function(x) x.PlayfieldCount > 0).ToList()
            If Running.Count > 0 Then .PlayerPerPlayfieldAverage = Math.Round(Running.Sum(Function(x) x.ActivePlayer) / Running.Sum(Function(x) x.PlayfieldCount), 2)
            If .CPU_Average >= BusyCpuAverage Then
                .Suggestions.Add("The processor is busy (" & .CPU_Average & "% on average): run fewer playfields at once or move some to another server.")
            End If
            If Running.Count > 0 AndAlso .PlayerPerPlayfieldAverage < FewPlayersPerPlayfield Then
                .Suggestions.Add("Playfields run with fewer than one player each on average (" & .PlayerPerPlayfieldAverage & "): unload empty playfields sooner.")
            End If
        End With
        Return Result
    End Function
End Class

''' <summary>What Get_Suggestions found: averages and maxima of the samples, and the suggestions.</summary>
Public Class clsStatistics_Dedi_Suggestions
    Public Property Valid As Boolean
    Public Property CPU_Average As Double
    Public Property MaxCPU As Double
    Public Property MemoryAverage As Long
    Public Property MaxMemory As Long
    Public Property PlayerAverage As Double
    Public Property MaxPlayer As Integer
    Public Property PlayfieldAverage As Double
    Public Property MaxPlayfields As Integer
    Public Property PlayerPerPlayfieldAverage As Double
    Public Property Suggestions As New List(Of String)
End Class
