Imports System.IO
Imports System.Threading
Imports Xunit
Imports TA = EmpAdminHelper.eTimetableAction
Imports W = EmpAdminHelper.eTimetable_Wiederholung
Imports OJ = EmpAdminHelper.eOffline_Job_Action

''' <summary>The timetable, the timer's actions, offline jobs and the server's start and stop, against the stand-in.</summary>
<Collection("Store")>
Public Class TimerTests
    Inherits TempStore

    ''' <summary>A tool at a stand-in server, a start script in GameDir; nothing is started, no process read.</summary>
    Private Class Rig
        Implements IDisposable
        ''' <summary>
        ''' Started records each launch that Start_Process would have made. Processes is what the
        ''' replaced process reader returns, and tests set it to act as the game's running
        ''' processes.
        ''' </summary>
        Public ReadOnly Server As New GameServer.GameServer, Timer As New EAH_Timer, Started As New List(Of ProcessStartInfo)
        Public Processes As clsProzess() = {}, GameDir As String
        ''' <summary>
        ''' The original hooks are kept so that Dispose can put them back for later tests.
        ''' </summary>
        Private ReadOnly m_Start = Game_Server.Start_Process, m_Read = clsProzess_Col.Read_Processes

        Public Sub New(Dir As String)
            GameDir = Dir
            Directory.CreateDirectory(Dir)
            File.WriteAllText(Path.Combine(Dir, "start.cmd"), "")
            ' Routes process starts to Add, so no program is run.
            Game_Server.Start_Process = AddressOf Add
            clsProzess_Col.Read_Processes = Function() Processes.ToList()
            ' The server starts before the config below reads its Telnet port.
            Server.Start(0, 0, "pw")
            Sys.DStore = New DataStore
            With Sys.DStore.Config
                .Server_IP = "127.0.0.1" : .Telnet_Port = Server.TelnetListenPort : .Telnet_PW = "pw" : .Game_Path = Dir : .Dedicated_Cmd_File = "start.cmd"
            End With
            ' Every test begins with the shared Telnet connection logged in.
            Assert.True(Sys.Telnet_Con.Connect())
        End Sub

        Private Function Add(Info As ProcessStartInfo) As Boolean
            Started.Add(Info)
            ' Reports every start as successful.
            Return True
        End Function

        Public Sub Run(Action As TA, Optional Parameter As String = "")
            ' Wraps the action in a one-time entry due now and hands it straight to
            ' StartTimeTableEintrag.
            Timer.StartTimeTableEintrag(New clsTimetable(W.Einmalig, Action, Parameter, Now, "", "", Nothing), True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Stops the timer first, so no tick runs against a connection or store that is being
            ' torn down.
            Timer.Stop_Global()
            Sys.Telnet_Con.Disconnect()
            ' Only some tests create TMD_Server, so it may be Nothing here.
            If Sys.TMD_Server IsNot Nothing Then Sys.TMD_Server.Dispose()
            Sys.TMD_Server = Nothing
            Server.Dispose()
            Game_Server.Start_Process = m_Start
            clsProzess_Col.Read_Processes = m_Read
            Sys.DStore.Dispose()
            Sys.DStore = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Whole seconds only, so a date formatted with TF and parsed back compares equal to NextRun.
    ''' </summary>
    Private Const TF = "yyyy-MM-dd HH:mm:ss"

    ''' <summary>
    ''' Polls every 50 ms for up to five seconds, then asserts once more.
    ''' </summary>
    Private Shared Sub WaitFor(Condition As Func(Of Boolean))
        Dim Until = Now.AddSeconds(5)
        While Not Condition() AndAlso Now < Until
            Thread.Sleep(50)
        End While
        Assert.True(Condition())
    End Sub

    ''' <summary>The actions of the offline jobs in the store.</summary>
    Private Shared Function Jobs() As String()
        Using da As New Offline_Job_DataAccess
            ' Reads the jobs back through data access, so the test sees what was persisted, not
            ' what is held in memory.
            Return da.GetAll.Cast(Of clsOffline_Job)().Select(Function(j) j.Action.ToString()).ToArray()
        End Using
    End Function

    Private Shared Function J(Repeat As W, Action As TA, Zeit As String, Optional Parameter As String = "") As clsTimetable
        ' Builds an active entry whose time is given as text, the form NextRun parses.
        Return New clsTimetable With {.Active = True, .Wiederholung = Repeat, .Action = Action, .DurchführungsZeit = Zeit, .Parameter = Parameter}
    End Function

    Private Shared Function [Step](Action As TA, Optional Parameter As String = "") As clsTimetable_SubAction
        Return New clsTimetable_SubAction With {.Active = True, .Action = Action, .Parameter = Parameter}
    End Function

    <Fact>
    Public Sub NextRun_FollowsTheRepetition()
        ' T0 is Now with the fractional seconds cut off by the round trip through TF.
        Dim T0 = Date.Parse(Now.ToString(TF))
        Dim Clock = Function(d As Date) d.ToString("HH:mm:ss")
        ' Intervals count from the entry's time, both ways.
        Assert.Equal(T0.AddMinutes(2), J(W.Five_Minutes, 0, T0.AddMinutes(-58).ToString(TF)).NextRun)
        ' The entry is 5 hours ahead, yet with an hourly step the next run is one hour from T0,
        ' not the entry's own time.
        Assert.Equal(T0.AddHours(1), J(W.One_Hours, 0, T0.AddHours(5).ToString(TF)).NextRun)
        ' Daily, weekly: the next such time.
        Assert.Equal(T0.AddHours(1), J(W.Täglich, 0, Clock(T0.AddHours(1))).NextRun)
        ' That time passed an hour ago, so the next run is tomorrow, 23 hours from T0.
        Assert.Equal(T0.AddHours(23), J(W.Daily_At, 0, Clock(T0.AddHours(-1))).NextRun)
        Dim Target = T0.AddDays(2).AddHours(1)
        ' (DayOfWeek + 6) Mod 7 turns Sunday 0 into 6 and Monday 1 into 0; the offset is added to
        ' Every_Monday. For a Wednesday target the offset is 2.
        Assert.Equal(Target, J(CType(W.Every_Monday + (Target.DayOfWeek + 6) Mod 7, W), 0, Clock(Target)).NextRun)
        ' Monthly on the 31st: a shorter month's last day.
        Dim M = J(W.Monthly, 0, "2024-01-31 10:00:00").NextRun
        ' The next run is expected within 32 days, at 10:00, on its month's last day, for example
        ' the 30th in a 30-day month.
        Assert.True(M > Now AndAlso M < Now.AddDays(32) AndAlso M.TimeOfDay.TotalHours = 10 AndAlso M.Day = Date.DaysInMonth(M.Year, M.Month))
        ' Once: its time, even past; none without a readable time or repetition.
        Assert.Equal(T0.AddDays(-1), J(W.Einmalig, 0, T0.AddDays(-1).ToString(TF)).NextRun)
        ' Text that cannot be read as a time, and repetition 0, both give Date.MinValue.
        Assert.Equal(Date.MinValue, J(W.Specific_Time, 0, "later").NextRun)
        Assert.Equal(Date.MinValue, J(0, 0, "10:00").NextRun)
        ' The text is the next run plus five minutes, in the short "g" format.
        Assert.Equal(T0.AddHours(1).AddMinutes(5).ToString("g"), J(W.Daily_At, 0, Clock(T0.AddHours(1))).Durchführung_Um_Str_Plus5Minutes)
    End Sub

    <Fact>
    Public Sub NextWipesAndRestarts_FromEntriesAndSteps()
        Dim Col As New clsTimetable_Col
        Dim Later = Now.AddHours(1).ToString(TF)
        Col.Add(J(W.Einmalig, TA.Wipe_POI, Later, "A,B"))
        ' Already past, so it is not among the next wipes.
        Col.Add(J(W.Einmalig, TA.Wipe_All, Now.AddHours(-1).ToString(TF), "past"))
        ' Not active and with no time, so this wipe is left out as well.
        Col.Add(New clsTimetable With {.Wiederholung = W.Daily_At, .Action = TA.Wipe_All, .Parameter = "inactive"})
        Dim Restart = J(W.Daily_At, TA.ServerRestart_Auto, "04:00")
        ' The second step is not active, so only Wipe_Deposit C comes from the restart's steps.
        Restart.SubActions.AddRange({[Step](TA.Wipe_Deposit, "C"), New clsTimetable_SubAction With {.Action = TA.Wipe_All}})
        Col.Add(Restart)
        Col.Add(J(W.Einmalig, TA.CrashAndRestartServer, Later))

        Assert.Equal({"Wipe_POI A,B", "Wipe_Deposit C"}, Col.GetNextWipes().Select(Function(x) x.Action.ToString() & " " & x.Parameter))
        ' Two restart entries come back, compared by the numeric values of their actions.
        Assert.Equal({5, 11}, Col.GetNextRestarts().Select(Function(x) CInt(x.Action)))
    End Sub

    <Fact>
    Public Sub DueEntry_RunsOnce_AndLeavesTheTimetable()
        Using R As New Rig(Folder)
            Dim Changes As New List(Of String)
            AddHandler R.Timer.TimetableChange_Start, Sub() Changes.Add("start")
            AddHandler R.Timer.TimetableChange_End, Sub() Changes.Add("end")
            ' Due in one second, runs once, with "medium" passed as the chat priority.
            Dim Chat = New clsTimetable(W.Einmalig, TA.AutoChat, "hello", Now.AddSeconds(1), "", "medium", Nothing)
            Sys.DStore.Timetable_Col.Add(Chat)
            ' Inactive, so "off" must never reach the server.
            Sys.DStore.Timetable_Col.Add(New clsTimetable(W.One_Minute, TA.AutoChat, "off", Now, "", "", Nothing) With {.Active = False})
            R.Timer.Start_Global()
            WaitFor(Function() R.Server.State.Commands.Count = 1)
            ' Waits past the due time again, showing the one-time entry sent its chat only once.
            Thread.Sleep(2500)
            Assert.Equal({"say all medium '' 'hello'"}, R.Server.State.Commands)
            ' A one-time entry that has run is removed from the timetable.
            Assert.DoesNotContain(Chat, Sys.DStore.Timetable_Col)
            ' The removal is framed by one start and one end change event.
            Assert.Equal({"start", "end"}, Changes)
        End Using
    End Sub

    <Fact>
    Public Sub RestartButton_WarnsFor15Minutes_ScheduledRestartFor5()
        Using R As New Rig(Folder)
            R.Timer.Set_TimeTable_InternalActions(TA.RestartServerCrashcount, "", "", Nothing)
            Dim Col = Sys.DStore.Timetable_Col
            ' Six chat warnings, at 15, 10, 5, 3, 2 and 1 minutes before the restart.
            Assert.Equal({15, 10, 5, 3, 2, 1}.Select(Function(m) "Server_Restart_In_Minutes " & m), Col.Where(Function(x) x.Action = TA.AutoChat).Select(Function(x) x.Parameter))
            Assert.Equal(TA.RestartServerCrashcount, Col.Last().Action)
            ' The restart itself lies about 15 minutes ahead.
            Assert.InRange((Col.Last().NextRun - Now).TotalMinutes, 14.9, 15)
            Col.Clear()

            Dim Steps As New List(Of clsTimetable_SubAction) From {[Step](TA.Wipe_All)}
            ' A scheduled restart gives five entries, against seven for the restart button above.
            ' The last entry keeps the very same list of steps.
            R.Timer.StartTimeTableEintrag(New clsTimetable(W.Täglich, TA.ServerRestart_Auto, "", Now, "", "", Steps), True)
            Assert.Equal(5, Col.Count)
            Assert.Same(Steps, Col.Last().SubActions)
            Assert.Equal(TA.ServerRestartSubActions_Direct, Col.GetNextRestarts().Single().Action)
        End Using
    End Sub

    <Fact>
    Public Sub Actions_ReachTheirParts_StepsFollow()
        Using R As New Rig(Folder)
            Dim Ev As New List(Of String)
            AddHandler R.Timer.CloseTool, Sub() Ev.Add("close")
            AddHandler R.Timer.Reload_All, Sub(Ask) Ev.Add("reload " & Ask)
            ' The handler sets Done through ByRef to report that the backup finished. Content is
            ' True because the step is Backup_Auto_WithContent.
            AddHandler R.Timer.DoBackup, Sub(ByRef Done As Boolean, Content As Boolean)
                                             Ev.Add("backup " & Content)
                                             Done = True
                                         End Sub
            ' The parameter is the program and the fifth argument its command line. Both reach
            ' Start_Process as FileName and Arguments.
            Dim Shell = New clsTimetable(W.Täglich, TA.Run_Shell, "tool.exe", Now, "-x", "", Nothing)
            Shell.SubActions.AddRange({[Step](TA.Backup_Auto_WithContent), [Step](TA.AutoLoad), [Step](TA.Close_Tool)})
            R.Timer.StartTimeTableEintrag(Shell, True)
            Assert.Equal({"tool.exe -x"}, R.Started.Select(Function(i) i.FileName & " " & i.Arguments))
            ' The steps run in their listed order after the shell action. AutoLoad raises
            ' Reload_All with False.
            Assert.Equal({"backup True", "reload False", "close"}, Ev)

            R.Run(TA.Kick_All_Direct, "bye")
            R.Run(TA.AutoSave)
            WaitFor(Function() R.Server.State.Commands.Count = 2)
            ' The console receives the kick-all and the save in the order they were run.
            Assert.Equal({"kickall 'bye'", Game_Server.CMD_Save}, R.Server.State.Commands)

            ' The cleanup takes the structures the game no longer has out of the store.
            Using da As New Structure_DataAccess
                da.Add(New clsStructure With {.Name = "gone", .Deleted = True})
                ' Only the first structure is marked Deleted; the cleanup is expected to leave
                ' just "here" in the store.
                da.Add(New clsStructure With {.Name = "here"}, True)
            End Using
            R.Run(TA.Shared_Cleanup_Auto)
            Assert.Equal({"here"}, Structure_DataAccess.GetAll_s().Cast(Of clsStructure)().Select(Function(x) x.Name))
        End Using
    End Sub

    <Fact>
    Public Sub StopWithSteps_WipesWhileTheServerIsUp_OtherStepsOnceItIsDown()
        Using R As New Rig(Folder)
            Dim Ev As New List(Of String)
            AddHandler R.Timer.CloseTool, Sub() Ev.Add("close")
            Dim Steps As New List(Of clsTimetable_SubAction) From {[Step](TA.Close_Tool), [Step](TA.Wipe_POI, "A")}
            R.Timer.StartTimeTableEintrag(New clsTimetable(W.Einmalig, TA.ServerStopSubActions_Direct, "", Now, "", "", Steps), True)
            WaitFor(Function() R.Server.State.Commands.Count = 3)
            ' The wipe step is sent while the server is still up, and then the save and the stop
            ' follow.
            Assert.Equal({"wipe 'A' poi", Game_Server.CMD_Save, Game_Server.CMD_Stop}, R.Server.State.Commands)
            ' Close_Tool waits for the server to go down, so it has not fired yet.
            Assert.Empty(Ev)
            R.Server.Dispose()
            ' Once the server is gone, the close step runs.
            WaitFor(Function() Ev.Count = 1)
        End Using
    End Sub

    <Fact>
    Public Sub OfflineJobs_RunWhenTheirPlayerComesOnline_StructureJobsWhenTheOwnerDoes()
        Using R As New Rig(Folder)
            R.Server.State.Players.Add(New GameServer.GsPlayer With {.EntityId = 101, .Playfield = "A", .Online = True})
            With Sys.DStore.Config     ' Direct_Connect
                ' The mod port and timeout let TMD_ServerConnection reach the server.
                .API_IP = "127.0.0.1" : .API_Port = R.Server.ModListenPort : .Mod_WaitForAnswerTimeout = 5
            End With
            Sys.TMD_Server = New TMD_ServerConnection
            Assert.True(Sys.TMD_Server.Connect())
            ' The id 3000000000 is beyond Int32.MaxValue. Jobs are keyed by this id, except the
            ' chat job, which uses entity 101.
            Dim Ann As New clsPlayer With {.Id = 3000000000, .Private_ID = 101, .Playfield = "A"}
            Sys.DStore.Player_Col.Add(Ann)
            Using da As New Structure_DataAccess
                For Each Owner In {101, 102}
                    ' Structure 701 belongs to 101 (Ann) and 702 to 102, who is never online.
                    da.Add(New clsStructure With {.Id = 600 + Owner, .Playfield = "B", .Owner_Typ = eOwnership.Privat, .Owner_ID = Owner}, True)
                Next
            End Using
            Dim Id As Integer
            ' Stores a message parameter with high priority and returns its id through ByRef, and
            ' the chat job points to it. After the run the parameter table is expected to be
            ' empty.
            clsOfflineJob_Parameter_Col.AddNew(eIngameMessagePrio.high, Id)
            ' A chat for entity 101, an action with value 11, a warp for Ann, a faction change for
            ' structure 701, and the destruction of structure 702.
            For Each Job In {New clsOffline_Job(101, "", OJ.Chat, "hi", 0, "", Id), New clsOffline_Job(Ann.Id, "", CType(11, OJ), "", 0, "", 0), New clsOffline_Job(Ann.Id, "", OJ.Warp_Player, "B;1;2;3", 0, "", 0),
                             New clsOffline_Job(701, "", OJ.Set_Faction_Structure, "ADM", 0, "", 0), New clsOffline_Job(702, "", OJ.Destroy_Structure, "", 0, "", 0)}
                Offline_Job_DataAccess.Add_s(Job)
            Next
            Dim T = R.Timer
            T.Start_Global()
            ' Ann is still offline, so no job runs.
            T.Start_OfflineJobs(Ann)
            Ann.Online = True
            T.CanStartOfflineJobs = False     ' the jobs are being edited
            ' Ann is now online, but with CanStartOfflineJobs False nothing runs either.
            T.Start_OfflineJobs(Ann)
            Thread.Sleep(1500)
            ' After a second and a half the server has still received no command.
            Assert.Empty(R.Server.State.Commands)

            ' The owner of 702 stays offline; 11 is no action.
            T.CanStartOfflineJobs = True
            ' Four jobs ran or failed away; the job with value 11 and the one for 702 remain.
            WaitFor(Function() Jobs().Length = 2)
            Assert.Equal({"11", "Destroy_Structure"}, Jobs())
            Assert.Equal({"say p:101 high '' 'hi'", "sfaction 'ADM' 701 'B'"}, R.Server.State.Commands)
            Dim P = R.Server.State.FindPlayer("101")
            ' The warp parameter "B;1;2;3" is expected to put the server player on B with Z, Y and
            ' X set to 1, 2 and 3.
            Assert.Equal({"B", "1", "2", "3"}, {P.Playfield, CStr(P.Z), CStr(P.Y), CStr(P.X)})
            Using C As New EAH_AddOn_DatabaseContext
                Assert.Empty(C.Table(Of clsOfflineJob_Parameter)().List)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Tick_WritesStatistics_AndDropsOldRows()
        Using R As New Rig(Folder)
            Dim Ann As New GameServer.GsPlayer With {.SteamID = "76561", .EntityId = 101, .Playfield = "Alpha"}
            R.Server.State.Players.Add(Ann)
            ' These load figures are what the playfield statistics row is expected to repeat.
            R.Server.PlayfieldLoad("Alpha") = New ModPlayfieldStats With {.FPS = 30, .Memory = 900, .Chunks = 4, .Devices = 5}
            ' Memory is 2048 + 1024 = 3072, expected as 3 in MemoryUsedMB, and processor time is
            ' 12.5 + 20 = 32.5.
            R.Processes = {New clsProzess With {.Memory = 2048, .ProcessorTime = 12.5}, New clsProzess With {.Memory = 1024, .ProcessorTime = 20}}
            With Sys.DStore.Config
                .API_IP = "127.0.0.1" : .API_Port = R.Server.ModListenPort : .Mod_WaitForAnswerTimeout = 5
                ' With KeepBigDataForDays 3, the 4-day-old sample added below is expected to be
                ' dropped on the tick.
                .DediStats_Minutes = 10 : .PlayfieldStats_Minutes = 10 : .KeepBigDataForDays = 3
            End With
            Using da As New Statistics_Dedi_DataAccess
                da.Add(New clsStatistics_Dedi With {.EventTime = Now.AddDays(-4)}, True)
            End Using
            Sys.TMD_Server = New TMD_ServerConnection
            Assert.True(Sys.TMD_Server.Connect())
            Assert.True(Sys.TMD_Server.LoadPlayfieldAndWait("Alpha"))
            ' The connect event makes Ann one of the online players, so the playfield row counts
            ' one player.
            R.Server.SendPlayerEvent(Sync.SCmd.Event_Player_Connected, Ann)
            WaitFor(Function() Sys.DStore.OnlinePlayer_Col.Count = 1)

            R.Timer.Start_Global()
            WaitFor(Function() Statistics_Playfield_DataAccess.GetAll_s().Count = 1)
            Dim Pf = Statistics_Playfield_DataAccess.GetAll_s().Single()
            Assert.Equal({"Alpha", "30", "900", "1", "4", "5", "0"}, {Pf.Playfield, CStr(Pf.FPS), CStr(Pf.Memory), CStr(Pf.Players), CStr(Pf.Chunks), CStr(Pf.Devices), CStr(Pf.Structs)})
            Dim Dedi = Statistics_Dedi_DataAccess.GetAll_s().Single() ' the old sample is gone
            ' One active player and one loaded playfield come from Ann and Alpha.
            Assert.Equal({3, 32.5, 1, 1}, {Dedi.MemoryUsedMB, Dedi.ProcessorTime, Dedi.ActivePlayer, Dedi.PlayfieldCount})
        End Using
    End Sub

    <Fact>
    Public Sub PlayerCleanup_RemovesOldCopies_BackupTool_CopiesTheStores()
        Using R As New Rig(Folder)
            Dim C = Sys.DStore.Config
            ' Game_Path gains a trailing slash so that Game_Path & "d" names the dedicated YAML
            ' file written next.
            C.Game_Path &= "/" : C.Dedicated = "d" : C.KeepBackupForDays = 2 : C.Backup_Path = Folder & "/B"
            WELLEVAN.DedicatedYamlData.Serialize(C.Game_Path & "d", New WELLEVAN.DedicatedYamlData)
            ' Four files in the player folder, plus one in Folder/Saved_Player.
            Dim Files = {"1.ply", "1.x.bak", "2.ply.part", "3.bak"}.Select(Function(x) Sys.Pfad_Player & x).Concat({Folder & "/Saved_Player/1.ply"}).ToArray()
            For Each F In Files
                Directory.CreateDirectory(Path.GetDirectoryName(F))
                File.WriteAllText(F, "x")
                ' Only 3.bak is one day old. All the others are three days old, past
                ' KeepBackupForDays 2.
                File.SetLastWriteTime(F, Now.AddDays(If(F.EndsWith("3.bak"), -1, -3)))
            Next
            R.Run(TA.Player_Cleanup)
            ' 1.ply and the one-day-old 3.bak remain; the three-day-old .bak, the .part file and
            ' the copy in Saved_Player are gone.
            Assert.Equal({True, False, False, True, False}, Files.Select(AddressOf File.Exists))

            ' The backup folder inside the data folder is not copied into itself.
            R.Run(TA.Backup_Tool)
            Dim Names = Function(D As String) Directory.GetFileSystemEntries(D).Select(AddressOf Path.GetFileName).OrderBy(Function(x) x)
            ' The single folder under ToolFolder must list the same entries as the data folder,
            ' except the backup folder B.
            Assert.Equal(Names(Folder).Where(Function(x) x <> "B"), Names(Directory.GetDirectories(C.Backup_Path & "/" & Backup.ToolFolder).Single()))
        End Using
    End Sub

    <Fact>
    Public Sub PlayfieldActions_Toggle_WarnOverLimit_WipeOnlyEmpty_RestartThePlayersOnIt()
        Using R As New Rig(Folder)
            ' Each player may have at most one CV on a PvE playfield.
            Sys.DStore.Config.MaxPlayerCvPVE = 1
            Dim Pf = {"A", "B"}
            Using da As New Playfield_DataAccess
                For Each N In Pf
                    da.Add(New clsPlayfield With {.Name = N, .IsPVE = True}, True)
                Next
            End Using
            ' Only A is expected to flip, to PvP; B stays PvE.
            R.Run(TA.Toggle_PVPVE, "A;X")
            Assert.Equal({False, True}, Pf.Select(Function(N) Playfield_DataAccess.Find_Name_s(N).IsPVE))

            ' Ann is on A with two CVs on B, one over her limit; Bob is on B with one.
            Dim Ann As New clsPlayer With {.Id = 11, .Private_ID = 101, .Playfield = "A", .Online = True}, Bob As New clsPlayer With {.Id = 12, .Private_ID = 102, .Playfield = "B"}
            Sys.DStore.Player_Col.AddRange({Ann, Bob})
            Using da As New Structure_DataAccess
                For Each Owner In {101, 101, 102}
                    da.Add(New clsStructure With {.Playfield = "B", .Typ = eStruct_Type.CV, .Owner_Typ = eOwnership.Privat, .Owner_ID = Owner})
                Next
                da.SaveChanges()
            End Using
            R.Run(TA.Auto_Playfield_StructureLimitCheck)
            ' Only Ann (11) is warned, with two CVs on PvE playfield B over the limit of 1.
            Assert.Equal({"11 Control_Private_PVE_Cv: CV PvE 2/1"}, PlayerWarning_Log_DataAccess.GetAll_s().Select(Function(w) w.Player_ID & " " & w.Text))
            ' A has Ann and B has Bob, so only C is empty and wiped.
            R.Run(TA.WipeEmptyPlayfield, "A,B,C")
            ' Kicks Ann, the player on A, and sets her Letzte_Reset; Bob on B keeps Date.MinValue.
            R.Run(TA.Delete_Player_On_Playfield, "A")
            WaitFor(Function() R.Server.State.Commands.Count = 3)
            ' The warning reaches Ann as a high-priority chat to entity 101, before the wipe and
            ' the kick.
            Assert.Equal({"say p:101 high '' 'Structure_Limit_Warning_Structure CV PvE 2/1'", "wipe 'C' all", "kick 11 'Restart'"}, R.Server.State.Commands)
            Assert.True(Ann.Letzte_Reset > Now.AddMinutes(-1) AndAlso Bob.Letzte_Reset = Date.MinValue)
        End Using
    End Sub

    <Fact>
    Public Sub GameServer_StartsThroughTheScript_StopsAndRestartsThroughTheConsole()
        Using R As New Rig(Folder)
            Dim C = Sys.DStore.Config
            Assert.True(Game_Server.Start())
            ' The script is started from Game_Path, with Pfad_GameDat as the working directory.
            Assert.Equal({Path.Combine(R.GameDir, "start.cmd"), Sys.Pfad_GameDat}, {R.Started(0).FileName, R.Started(0).WorkingDirectory})
            C.FTP_Active = True     ' the game runs elsewhere
            ' With FTP_Active set, Start refuses.
            Assert.False(Game_Server.Start())
            C.FTP_Active = False
            C.Dedicated_Cmd_File = "none.cmd"
            ' A command file that does not exist in Game_Path makes Start fail.
            Assert.False(Game_Server.Start())
            C.Dedicated_Cmd_File = "start.cmd"

            ' The restart waits for the console to close and the game's process (its playfield kept) to end.
            Sys.DStore.Prozess_Col.Add(New clsProzess With {.ID = 7, .Playfield = "Alpha"})
            R.Processes = {New clsProzess With {.ID = 7}}
            ' Returns a task: the save and the stop are sent first, and the new start waits for
            ' the steps below.
            Dim Restart = Game_Server.Restart("flood")
            WaitFor(Function() R.Server.State.Commands.Count = 2)
            Assert.Equal({Game_Server.CMD_Save, Game_Server.CMD_Stop}, R.Server.State.Commands)
            R.Server.Dispose()
            Thread.Sleep(1500)
            ' While process 7 is still listed, the restart keeps waiting and the game counts as
            ' running.
            Assert.True(Not Restart.IsCompleted AndAlso Sys.GameIsRunning AndAlso Sys.DStore.Prozess_Col(0).Playfield = "Alpha")
            ' An empty process list lets the restart go on and start the script again.
            R.Processes = {}
            Assert.True(Restart.Wait(5000))
            ' Two starts in all: the direct Start at the top and the restart's.
            Assert.Equal(2, R.Started.Count)
            Assert.False(Sys.GameIsRunning)
        End Using
    End Sub
End Class
