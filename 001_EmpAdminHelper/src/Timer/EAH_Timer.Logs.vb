''' <summary>
''' What the clock writes at its ticks (Write_Logs): every DediStats_Minutes a sample of the dedicated server's load,
''' every PlayfieldStats_Minutes a request for the load of each loaded playfield (the server connection writes the
''' answers into the playfield statistics), both on a tool that is no slave; and once a day it drops the rows older
''' than KeepBigDataForDays days from the logs and statistics. A setting of 0 leaves its part out.
''' </summary>
Partial Public Class EAH_Timer

    Private m_LastDediStats, m_LastPlayfieldStats, m_LastRemoveOld As Date

    Private Sub Write_Logs()
        Dim Config = Sys.Sys.DStore.Config
        If Due(m_LastRemoveOld, 24 * 60) Then Remove_Old_Logs(Config.KeepBigDataForDays)
        If Config.Is_Slave_Tool Then Exit Sub
        If Config.DediStats_Minutes > 0 AndAlso Due(m_LastDediStats, Config.DediStats_Minutes) Then Write_DediStats()
        Dim Server = Sys.Sys.TMD_Server
        If Config.PlayfieldStats_Minutes > 0 AndAlso Server IsNot Nothing AndAlso Server.IsConnected AndAlso Due(m_LastPlayfieldStats, Config.PlayfieldStats_Minutes) Then
            For Each Playfield In Loaded_Playfields()
                Server.GetPlayfield_Stats(Playfield)
            Next
        End If
    End Sub

    ''' <summary>True, and Last set to now, when Minutes have passed since Last.</summary>
    Private Shared Function Due(ByRef Last As Date, Minutes As Integer) As Boolean
        If Now < Last.AddMinutes(Minutes) Then Return False
        Last = Now
        Return True
    End Function

    ''' <summary>
    ''' A sample of the dedicated server's load: memory (MB) and processor time of the game's processes (Prozess_Col,
    ''' read anew), the online players and the loaded playfields.
    ''' </summary>
    Private Shared Sub Write_DediStats()
        Dim Col = Sys.Sys.DStore.Prozess_Col
        Col.Check_Active_Prozess()
        Dim Row As New clsStatistics_Dedi With {.EventTime = Now, .ActivePlayer = Sys.Sys.DStore.OnlinePlayer_Col.Count, .PlayfieldCount = Loaded_Playfields().Count}
        SyncLock Col
            Row.MemoryUsedMB = Col.Sum(Function(x) x.Memory) \ 1024
            Row.ProcessorTime = Math.Round(Col.Sum(Function(x) x.ProcessorTime), 1)
        End SyncLock
        Using da As New Statistics_Dedi_DataAccess
            da.Add(Row, True)
        End Using
    End Sub

    ''' <summary>Drops the rows older than Days days from each log and statistics that has a Remove_Old; nothing when Days is 0.</summary>
    Private Shared Sub Remove_Old_Logs(Days As Integer)
        If Days <= 0 Then Exit Sub
        For Each da In New BaseDataAccess() {New Chat_DataAccess, New ChatBot_Log_DataAccess, New Entity_Coordinates_Log_DataAccess, New Intruder_Log_DataAccess,
                                            New Player_Log_DataAccess, New PlayerWarning_Log_DataAccess, New Playfield_Log_DataAccess, New PlayerActivity_DataAccess,
                                            New FactionActivity_DataAccess, New AllianceDifference_DataAccess, New Statistics_Dedi_DataAccess,
                                            New Statistics_Playfield_DataAccess, New StructureActivity_DataAccess, New Structure_Log_DataAccess}
            Using da
                CObj(da).Remove_Old(Days)
            End Using
        Next
    End Sub
End Class
