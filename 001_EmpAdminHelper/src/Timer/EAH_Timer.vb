Imports System.Threading

''' <summary>
''' The tool's clock (Sys.Timers). While started (Start_Global) it ticks once a second on a worker thread: it carries
''' out each active timetable entry of Sys.DStore.Timetable_Col whose time has come, once (a Specific_Time entry is
''' then taken out of the timetable; a repeating entry due several times while the clock stood runs once), runs the
''' offline jobs of the online players unless CanStartOfflineJobs is off, raises UpdatePlayfieldList and writes the
''' statistics and drops old log rows when they are due (Write_Logs, EAH_Timer.Logs.vb).
''' A tick still running when the next is due makes that one drop out. CloseTool, Reload_All and TimetableChange_*
''' are raised on the window's thread (Sys.AppDispatcher), the others on the clock's.
''' How the actions are carried out:
''' - ServerStop_Auto / ServerRestart_Auto warn the players for 5 minutes, ServerStopInX for Parameter minutes, and
'''   the stop and restart buttons (Set_TimeTable_InternalActions) for 15: the warnings and the stop itself are added
'''   to the timetable as one-time entries. The stop (ServerStopSubActions_Direct, ServerRestartSubActions_Direct)
'''   runs the wipe SubActions, saves and stops the server through its console, waits until it is down, runs the other
'''   SubActions and, for a restart, starts it again (Game_Server), on a worker thread.
''' - Every other entry runs its active SubActions right after its own action.
''' - The actions on listed playfields (Parameter), players and structure limits are Timetable_Jobs'; Player_Cleanup is
'''   PlayerFile_Cleanup's, Backup_Tool is Backup's.
''' </summary>
Public Class EAH_Timer

    ''' <summary>The timetable asks the tool to close (Close_Tool).</summary>
    Public Event CloseTool()
    ''' <summary>A backup of the save game is due; WithContent: with its content. The window sets Erledigt when it made it.</summary>
    Public Event DoBackup(ByRef Erledigt As Boolean, WithContent As Boolean)
    ''' <summary>The data should be loaded from the game again (AutoLoad); SubDirty False: without asking.</summary>
    Public Event Reload_All(SubDirty As Boolean)
    ''' <summary>The timer is about to change Timetable_Col: grids let go of it until TimetableChange_End.</summary>
    Public Event TimetableChange_Start()
    Public Event TimetableChange_End()
    ''' <summary>Each tick: the window may rebuild its playfield list.</summary>
    Public Event UpdatePlayfieldList()

    ''' <summary>Off while the offline jobs are being edited: no job runs then.</summary>
    Public Property CanStartOfflineJobs As Boolean = True

    Private Const TickMilliseconds As Integer = 1000
    ''' <summary>The warning before a scheduled stop or restart (the chat bot adds these minutes to its time).</summary>
    Friend Const Countdown_Auto_Minutes As Integer = 5
    ''' <summary>The warning before a stop or restart from the main window's buttons.</summary>
    Private Const Countdown_Internal_Minutes As Integer = 15
    ''' <summary>The minutes left at which the players are warned.</summary>
    Private Shared ReadOnly Countdown_Warnings As Integer() = {15, 10, 5, 3, 2, 1}

    Private ReadOnly m_Timer As Timer
    Private ReadOnly m_OfflineJobs As New clsOfflineJob_Runner
    Private m_LastCheck As Date = Now
    Private m_InTick As Integer

    Public Sub New()
        m_Timer = New Timer(AddressOf Tick, Nothing, Timeout.Infinite, Timeout.Infinite)
    End Sub

    ''' <summary>Starts the clock. Entries that came due while it stood run at the first tick.</summary>
    Public Sub Start_Global()
        m_Timer.Change(TickMilliseconds, TickMilliseconds)
    End Sub

    ''' <summary>Stops the clock; a tick running now finishes (this does not wait for it).</summary>
    Public Sub Stop_Global()
        m_Timer.Change(Timeout.Infinite, Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Carries the entry out now, whatever its time and Active say; the timetable is not changed. Wait: on this thread,
    ''' else on a worker thread (returning at once).
    ''' </summary>
    Public Sub StartTimeTableEintrag(Job As clsTimetable, Wait As Boolean)
        If Wait Then
            Run(Job)
        Else
            Task.Run(Sub() Run(Job))
        End If
    End Sub

    ''' <summary>
    ''' Schedules an action from the main window: StopServerCrashcount and RestartServerCrashcount warn the players for
    ''' 15 minutes and then stop (restart) the server with the SubActions; any other action is added to run now.
    ''' </summary>
    Public Sub Set_TimeTable_InternalActions(Action As eTimetableAction, Parameter As String, Parameter2 As String, SubActions As List(Of clsTimetable_SubAction))
        Select Case Action
            Case eTimetableAction.StopServerCrashcount
                Countdown(Countdown_Internal_Minutes, eChatterMessages.Server_Stop_In_Minutes, Action, Parameter, Parameter2, SubActions)
            Case eTimetableAction.RestartServerCrashcount
                Countdown(Countdown_Internal_Minutes, eChatterMessages.Server_Restart_In_Minutes, Action, Parameter, Parameter2, SubActions)
            Case Else
                Add_Entries({New clsTimetable(eTimetable_Wiederholung.Einmalig, Action, Parameter, Now, Parameter2, "", SubActions)})
        End Select
    End Sub

    ''' <summary>
    ''' A player came online (for the connection's and the console's player handling): his offline jobs are looked for
    ''' at the next tick. Without a call the timer finds them within 10 seconds.
    ''' </summary>
    Public Sub Start_OfflineJobs(Player As clsPlayer)
        If Player IsNot Nothing AndAlso Player.Online Then m_OfflineJobs.Player_Online()
    End Sub

    Private Sub Tick(State As Object)
        If Interlocked.Exchange(m_InTick, 1) = 1 Then Exit Sub
        Try
            If Sys.Sys.DStore Is Nothing Then Exit Try
            Dim Until = Now
            Run_Due(m_LastCheck, Until)
            m_LastCheck = Until
            If CanStartOfflineJobs Then m_OfflineJobs.Run()
            RaiseEvent UpdatePlayfieldList()
            Write_Logs()
        Catch ex As Exception
            Log.Log_Exception(ex, "Timer")
        Finally
            Interlocked.Exchange(m_InTick, 0)
        End Try
    End Sub

    ''' <summary>Carries out the active entries due after From and up to Until; a Specific_Time entry whenever its time has passed.</summary>
    Private Sub Run_Due(From As Date, Until As Date)
        For Each Job In Sys.Sys.DStore.Timetable_Col.Snapshot()
            If Not Job.Active Then Continue For
            Dim OneTime = Job.Wiederholung = eTimetable_Wiederholung.Specific_Time
            Dim Due = Job.NextRunAfter(From)
            If Due = Date.MinValue OrElse Due > Until Then Continue For
            If OneTime Then Change_Timetable(Sub(Col) Col.Remove(Job))
            Run(Job)
        Next
    End Sub

    ''' <summary>Carries out the entry's action and, unless it takes the server down, its active SubActions.</summary>
    Private Sub Run(Job As clsTimetable)
        Try
            Log.Log("Timetable: " & Sys.Sys.GetEnumDescription(Job.Action) & " " & Job.Parameter, Log.eTyp.Information, "Timer")
            Do_Action(Job.Action, Job.Parameter, Job.Parameter2, Job.Chat_Color, Job.SubActions)
            If Not clsTimetable.RunsSubActions(Job.Action) Then Run_SubActions(Job.SubActions)
        Catch ex As Exception
            Log.Log_Exception(ex, "Timetable: " & Job.Action.ToString(), "Timer")
        End Try
    End Sub

    Private Sub Run_SubActions(SubActions As List(Of clsTimetable_SubAction))
        If SubActions Is Nothing Then Exit Sub
        For Each SubAction In SubActions.Where(Function(x) x.Active).ToList()
            Try
                Do_Action(SubAction.Action, SubAction.Parameter, SubAction.Parameter2, "", Nothing)
            Catch ex As Exception
                Log.Log_Exception(ex, "Timetable step: " & SubAction.Action.ToString(), "Timer")
            End Try
        Next
    End Sub

    Private Sub Do_Action(Action As eTimetableAction, Parameter As String, Parameter2 As String, Chat_Color As String, SubActions As List(Of clsTimetable_SubAction))
        Dim Con = Sys.Sys.Telnet_Con
        Dim Config = Sys.Sys.DStore.Config
        Select Case Action
            Case eTimetableAction.AutoChat, eTimetableAction.OneTimeMessage
                Chat(Parameter, Chat_Color)

            Case eTimetableAction.Player_Welcome
                Chat(If(String.IsNullOrEmpty(Parameter), Config.Welcome_Message, Parameter), Chat_Color)

            Case eTimetableAction.AutoSave
                Con.Send_Command(Game_Server.CMD_Save)

            Case eTimetableAction.AutoLoad
                OnUI(Sub() RaiseEvent Reload_All(False))

            Case eTimetableAction.Load_GameDat
                Dim Meldung = ""
                If Not GameFile.LoadGamedat_Binary(Meldung) Then Log.Log("Timetable: " & Meldung, Log.eTyp.Warning, "Timer")

            Case eTimetableAction.Backup_Auto, eTimetableAction.Backup_Auto_WithContent
                Dim WithContent = Action = eTimetableAction.Backup_Auto_WithContent
                Dim Done As Boolean
                RaiseEvent DoBackup(Done, WithContent)
                If Not Done Then Backup.Backup_Game("", WithContent)

            Case eTimetableAction.Backup_Auto_Structure, eTimetableAction.Backup_Auto_Structure_KeepLonger
                Backup.Backup_Structures_Async(Action = eTimetableAction.Backup_Auto_Structure_KeepLonger).Wait()

            Case eTimetableAction.ServerStop_Auto
                Countdown(Countdown_Auto_Minutes, eChatterMessages.Server_Stop_In_Minutes, eTimetableAction.ServerStopSubActions_Direct, Parameter, Parameter2, SubActions)

            Case eTimetableAction.ServerRestart_Auto
                Countdown(Countdown_Auto_Minutes, eChatterMessages.Server_Restart_In_Minutes, eTimetableAction.ServerRestartSubActions_Direct, Parameter, Parameter2, SubActions)

            Case eTimetableAction.ServerStopInX
                Countdown(CInt(Val(Parameter)), eChatterMessages.Server_Stop_In_Minutes, eTimetableAction.ServerStopSubActions_Direct, "", Parameter2, SubActions)

            Case eTimetableAction.ServerStopSubActions_Direct, eTimetableAction.ServerRestartSubActions_Direct
                Dim StartAgain = Action = eTimetableAction.ServerRestartSubActions_Direct
                ' The wipes go to the server's console, so they run before the stop; the other steps once it is down.
                Dim Wipes = If(SubActions, New List(Of clsTimetable_SubAction)).Where(Function(x) clsTimetable_Col.IsWipe(x.Action)).ToList()
                Task.Run(Sub() Game_Server.Stop_And_Start(Sub() Run_SubActions(SubActions?.Except(Wipes).ToList()), StartAgain, Sub() Run_SubActions(Wipes)))

            Case eTimetableAction.ServerStart_Direct
                Game_Server.Start()

            Case eTimetableAction.ServerStop_Direct
                Game_Server.Stop()

            Case eTimetableAction.ServerRestart_Direct
                Game_Server.Restart(Sys.Sys.GetEnumDescription(Action))

            Case eTimetableAction.TelnetConnect_Check
                If Not Con.IsConnected Then Sys.Sys.Connect()

            Case eTimetableAction.Check_ServerNotStarted
                Check_ServerNotStarted()

            Case eTimetableAction.Kick_All_Direct
                Con.Kick_All(Parameter)

            Case eTimetableAction.Unload_All_Direct
                For Each Playfield In Loaded_Playfields()
                    Con.Unload_Playfield(Playfield, 1)
                Next

            Case eTimetableAction.Shared_Cleanup_Auto
                Funktionen.Cleanup_Structures(Funktionen.Get_CleanupStructures())

            Case eTimetableAction.Wipe_All : Wipe(Parameter, eWipeOption.all)
            Case eTimetableAction.Wipe_Deposit : Wipe(Parameter, eWipeOption.deposit)
            Case eTimetableAction.Wipe_Ground : Wipe(Parameter, eWipeOption.terrain)
            Case eTimetableAction.Wipe_POI : Wipe(Parameter, eWipeOption.poi)
            Case eTimetableAction.Wipe_PlayerStructures : Wipe(Parameter, eWipeOption.player)

            Case eTimetableAction.Run_Shell
                Game_Server.Start_Process.Invoke(New ProcessStartInfo(Parameter, If(Parameter2, "")) With {.UseShellExecute = True})

            Case eTimetableAction.Close_Tool
                OnUI(Sub() RaiseEvent CloseTool())

            Case eTimetableAction.WipeEmptyPlayfield
                Timetable_Jobs.WipeEmptyPlayfield(Parameter)

            Case eTimetableAction.Delete_Player_On_Playfield
                Timetable_Jobs.Delete_Player_On_Playfield(Parameter)

            Case eTimetableAction.Toggle_PVPVE
                Timetable_Jobs.Toggle_PVPVE(Parameter)

            Case eTimetableAction.Auto_Playfield_StructureLimitCheck
                Timetable_Jobs.StructureLimit_Check()

            Case eTimetableAction.Player_Cleanup
                PlayerFile_Cleanup.Player_Cleanup()

            Case eTimetableAction.Backup_Tool
                Backup.Backup_Tool()

            Case Else
                ' Toggle_AllowDeny, Toggle_AllowCV: the tool keeps no allow/deny or CV flag of a playfield and has no
                ' file or command to change one. Delete_Old_Instances, ClearTemplates, SetGameShutdownMode: nothing in
                ' the tool names the instances, templates or shutdown mode these would change.
                Log.Log("Timetable: " & Action.ToString() & " is not carried out by the tool", Log.eTyp.Information, "Timer")
        End Select
    End Sub

    ''' <summary>Writes the line to every player (Chat_Color: the priority) and hands it to Discord as a server line.</summary>
    Private Shared Sub Chat(Text As String, Chat_Color As String)
        If String.IsNullOrEmpty(Text) Then Exit Sub
        Dim Prio As eIngameMessagePrio
        If Not [Enum].TryParse(Trim(If(Chat_Color, "")), True, Prio) OrElse Not [Enum].IsDefined(GetType(eIngameMessagePrio), Prio) Then Prio = eIngameMessagePrio.chatMessage
        Sys.Sys.Telnet_Con.Chat(Nothing, Text, "", False, Prio)
        Sys.Sys.Discord.ChatMessage(clsChat.Create_ServerChat(Text, eChatReciever.Global, ""), False)
    End Sub

    ''' <summary>Wipes each playfield of the list (separated by commas, semicolons or line breaks).</summary>
    Private Shared Sub Wipe(Playfields As String, WipeOption As eWipeOption)
        For Each Playfield In Timetable_Jobs.Playfield_Names(Playfields)
            Try
                WipePlayfield.Playfields_Wipe(Playfield, WipeOption)
            Catch ex As Exception
                Log.Log("Timetable wipe " & Playfield & ": " & ex.Message, Log.eTyp.Warning, "Timer")
            End Try
        Next
    End Sub

    ''' <summary>The loaded playfields: as the mod reports them with Direct_Connect, else those of the game's processes.</summary>
    Private Shared Function Loaded_Playfields() As List(Of String)
        Dim Server = Sys.Sys.TMD_Server
        If Sys.Sys.DStore.Config.Direct_Connect AndAlso Server IsNot Nothing Then
            SyncLock Server.OnlinePlayfields
                Return Server.OnlinePlayfields.ToList()
            End SyncLock
        End If
        Dim Col = Sys.Sys.DStore.Prozess_Col
        SyncLock Col
            Return Col.Select(Function(x) x.Playfield).Where(Function(x) x <> "").Distinct().ToList()
        End SyncLock
    End Function

    ''' <summary>
    ''' When the console cannot be reached, no game process runs and the last start is more than
    ''' Check_ServerNotStarted_After_Minutes ago, the server is started.
    ''' </summary>
    Private Shared Sub Check_ServerNotStarted()
        Dim Con = Sys.Sys.Telnet_Con
        If Con.IsConnected OrElse Con.Connect() Then Exit Sub
        If Now < Game_Server.LastStart.AddMinutes(Sys.Sys.DStore.Config.Check_ServerNotStarted_After_Minutes) Then Exit Sub
        If Funktionen.CheckGameRunning() Then Exit Sub
        Log.Log("The game server is not running: it is started", Log.eTyp.Warning, "Timer")
        Game_Server.Start()
    End Sub

    ''' <summary>
    ''' Adds one-time entries warning the players (at Minutes and at each of Countdown_Warnings below it) and, after
    ''' Minutes, the entry with Final, the parameters and the SubActions.
    ''' </summary>
    Private Sub Countdown(Minutes As Integer, Message As eChatterMessages, Final As eTimetableAction, Parameter As String, Parameter2 As String, SubActions As List(Of clsTimetable_SubAction))
        Dim Start = Now
        Minutes = Math.Max(0, Minutes)
        Dim Entries As New List(Of clsTimetable)
        For Each MinutesLeft In {Minutes}.Concat(Countdown_Warnings.Where(Function(m) m < Minutes)).Where(Function(m) m > 0)
            Entries.Add(New clsTimetable(eTimetable_Wiederholung.Einmalig, eTimetableAction.AutoChat, Chatter_Text(Message, MinutesLeft), Start.AddMinutes(Minutes - MinutesLeft), "",
                                         eIngameMessagePrio.high.ToString(), Nothing))
        Next
        Entries.Add(New clsTimetable(eTimetable_Wiederholung.Einmalig, Final, Parameter, Start.AddMinutes(Minutes), Parameter2, "", SubActions))
        Add_Entries(Entries)
    End Sub

    ''' <summary>The message's text (its translation, {0}: the minutes; without {0} the minutes follow it).</summary>
    Private Shared Function Chatter_Text(Message As eChatterMessages, Minutes As Integer) As String
        Return Timetable_Jobs.WithValue(LookupText(Message.ToString()), Minutes)
    End Function

    Private Sub Add_Entries(Entries As IEnumerable(Of clsTimetable))
        Change_Timetable(Sub(Col) Col.AddRange(Entries))
    End Sub

    ''' <summary>Changes Timetable_Col under its lock, between TimetableChange_Start and TimetableChange_End.</summary>
    Private Sub Change_Timetable(Change As Action(Of clsTimetable_Col))
        Dim Col = Sys.Sys.DStore.Timetable_Col
        OnUI(Sub() RaiseEvent TimetableChange_Start())
        Try
            SyncLock Col
                Change(Col)
            End SyncLock
        Finally
            OnUI(Sub() RaiseEvent TimetableChange_End())
        End Try
    End Sub

    ''' <summary>Runs the action on the window's thread (at once when there is no window or this is its thread).</summary>
    Private Shared Sub OnUI(Action As Action)
        Dim Dispatcher = Sys.Sys.AppDispatcher
        If Dispatcher Is Nothing OrElse Dispatcher.CheckAccess() Then
            Action()
        Else
            Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, Action)
        End If
    End Sub
End Class
