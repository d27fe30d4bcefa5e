Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json
Imports EmpAdminHelper.Sync

''' <summary>
''' The master/slave sync. An instance is the master's side: started on the master tool, it listens on Sync_Port
''' (SyncListener), lets slaves in after their login (password check and version), and answers them: the rows of a
''' kind since a date (Sync_Request_Data), its config (Sync_Request_Config), its players and factions (at the login and
''' on Sync_ReloadData); it takes in what they send (config,
''' playfields, achievements, chat bot options: stored, then passed on to the other slaves; errors: logged) and hands
''' their requests to its events, which it carries out itself as the master's own buttons do (the tool's restart: its
''' main window). The shared calls are what the windows use: on a slave they go to the master through
''' the slave's SyncClientHandler (Sys.TMD_Server) and wait for its answer; on the master the Exchange_* calls send the
''' master's changes to its slaves, and the Request_* calls go to its own events.
''' The events are raised on the slave's connection thread, and the slave waits for them (up to its answer timeout):
''' long work belongs on another thread.
''' </summary>
Public Class Synchronization
    Implements IDisposable

    Private Const Source As String = "Sync"

    Private Shared m_Master As Synchronization
    Private ReadOnly m_Store As DataStore
    Private m_Listener As SyncListener

    ''' <summary>A slave asks to start, stop or restart the game server.</summary>
    Public Event ServerOption_Requested(ServerOption As eServerOption)
    ''' <summary>A slave asks for a backup of the game.</summary>
    Public Event Backup_Requested()
    ''' <summary>A slave asks for a backup of the structures.</summary>
    Public Event BackupStructures_Requested()
    ''' <summary>A slave asks for a clone of the structure.</summary>
    Public Event CloneStructure_Requested(StructureId As Long)
    ''' <summary>A slave asks to spawn the last saved version of the structure there.</summary>
    Public Event RestoreLastStructure_Requested(StructureId As Long, Playfield As String, Coordinates As clsCoordinates)
    ''' <summary>A slave asks the master tool to restart.</summary>
    Public Event RestartTool_Requested()

    ''' <summary>The master's side for the store's config and data (Nothing: Sys.DStore).</summary>
    Public Sub New(Optional Store As DataStore = Nothing)
        m_Store = Store
    End Sub

    Private ReadOnly Property Store As DataStore
        Get
            Return If(m_Store, Sys.DStore)
        End Get
    End Property

    ''' <summary>The master's side running in this tool (started and not stopped); Nothing on other tools.</summary>
    Public Shared ReadOnly Property Master As Synchronization
        Get
            Return m_Master
        End Get
    End Property

    ''' <summary>Listens for slaves on Sync_Port (a running listener is stopped first); False when the port cannot be opened.</summary>
    Public Function Start() As Boolean
        [Stop]()
        Dim Listener As New SyncListener(Store.Config.Sync_Port, Function() Store.Config.Sync_PW, AddressOf LogInOk, AddressOf Receive, Source)
        If Not Listener.Start() Then Return False
        m_Listener = Listener
        m_Master = Me
        Return True
    End Function

    ''' <summary>Stops listening; the slaves are told (Sync_Event_Close) and their connections closed.</summary>
    Public Sub [Stop]()
        Dim Listener = m_Listener
        m_Listener = Nothing
        If Listener IsNot Nothing Then Listener.Stop()
        If m_Master Is Me Then m_Master = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

#Region "Login"

    ''' <summary>
    ''' The proof of the sync password in a login: HMAC-SHA256 keyed with the password over the ID and the time of
    ''' the login (its ticks), Base64. The password itself is never sent.
    ''' </summary>
    Public Shared Function LogIn_Check(ID As String, Time As Date, Password As String) As String
        Using Hmac As New HMACSHA256(Encoding.UTF8.GetBytes(If(Password, "")))
            Dim Text = If(ID, "") & "|" & Time.Ticks.ToString(CultureInfo.InvariantCulture)
            Return Convert.ToBase64String(Hmac.ComputeHash(Encoding.UTF8.GetBytes(Text)))
        End Using
    End Function

    ''' <summary>Why a login is refused ("" when it is accepted): a version other than this one's, or a wrong check.</summary>
    Friend Shared Function LogIn_Refusal(Data As LogInData, Password As String) As String
        Dim Own = Version.Parse(Global.A.GlobalSettings.CompatibleVersion)
        Dim Other As Version = Nothing
        If Not Version.TryParse(If(Data.Client_Version, ""), Other) OrElse Other <> Own Then
            Return "incompatible version " & Data.Client_Version & " (this tool needs " & Global.A.GlobalSettings.CompatibleVersion & ")"
        End If
        If Data.Check <> LogIn_Check(Data.ID, Data.LastUpdate, Password) Then Return "wrong sync password"
        Return ""
    End Function

#End Region

#Region "Master: answering the slaves"

    ''' <summary>A slave's login: it gets the players and factions first, then the rights it has (the login's answer).</summary>
    Private Function LogInOk(Channel As SyncChannel) As Object
        Send_PlayersAndFactions(Channel)
        Return New PLong(CLng(Store.Config.SlaveRights))
    End Function

    ''' <summary>The master's factions (Faction_DataAccess) and players (Player_Col) to the slave.</summary>
    Private Sub Send_PlayersAndFactions(Channel As SyncChannel)
        Using da As New Faction_DataAccess
            Channel.Send(SCmd.Sync_Event_FactionExchange, 0, clsMasterEntity.ToMessage(clsMasterEntity.FromList(da.GetAll, clsMasterEntity.eSync_Action.Update_Or_Insert)))
        End Using
        Channel.Send(SCmd.Sync_Event_PlayerExchange, 0, clsMasterEntity.ToMessage(clsMasterEntity.FromList(Store.Player_Col.ToArray(), clsMasterEntity.eSync_Action.Update_Or_Insert)))
    End Sub

    ''' <summary>A slave's message; one the master cannot take in is logged and answered with Sync_Event_Error.</summary>
    Private Sub Receive(Channel As SyncChannel, Package As ModPackage)
        Try
            Answer(Channel, Package)
        Catch ex As Exception
            Log.Log_Exception(ex, "Sync " & Package.Cmd.ToString() & " from " & Channel.ID)
            Channel.Send(SCmd.Sync_Event_Error, Package.RequestNo, New PString(ex.Message))
        End Try
    End Sub

    Private Sub Answer(Channel As SyncChannel, Package As ModPackage)
        Select Case Package.Cmd
            Case SCmd.Sync_Request_Data
                Dim Request = Package.GetData(Of DataExchange_Request)()
                Dim Rows = If(Request.ExchangeData = eDataExchange.ChatBotOption,
                              Store.ChatBotOption_Col.ToList().Select(Function(x) clsMasterEntity.FromEntity(x, clsMasterEntity.eSync_Action.Update_Or_Insert)).ToList(),
                              SyncData.Read(Request.ExchangeData, Request.FromDate))
                If Rows Is Nothing Then
                    Channel.Send(SCmd.Sync_Event_Error, Package.RequestNo, New PString("no data of kind " & Request.ExchangeData.ToString()))
                Else
                    Channel.Send(SCmd.Sync_Event_Ok, Package.RequestNo, clsMasterEntity.ToMessage(Rows))
                End If
            Case SCmd.Sync_Request_Config
                Channel.Send(SCmd.Sync_Event_Config, Package.RequestNo, Config_ToMessage(Store.Config))
            Case SCmd.Sync_ReloadData
                Send_PlayersAndFactions(Channel)
                Channel.Send(SCmd.Sync_Event_Ok, Package.RequestNo, Nothing)
            Case SCmd.Sync_Request_TimeTable
                Channel.Send(SCmd.Sync_Event_TimeTable, Package.RequestNo, New PString(JsonConvert.SerializeObject(Store.Timetable_Col.ToList(), BaseDatabaseContext.JsonSettings)))
            Case SCmd.Sync_Event_ErrorExchange
                For Each E In If(JsonConvert.DeserializeObject(Of List(Of EAH_Exception))(If(Package.GetData(Of PString)().pstr, "")), New List(Of EAH_Exception))
                    Log.Log(Channel.ID & ": " & E.Text, E.Typ, Source)
                Next
                Channel.Send(SCmd.Sync_Event_Ok, Package.RequestNo, Nothing)
            Case Else
                Dim Handled = Handle(Package, Channel.Number)
                Channel.Send(If(Handled, SCmd.Sync_Event_Ok, SCmd.Sync_Event_Error), Package.RequestNo, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Takes a change or request from slave FromClient (0: from this tool): a config or rows are stored and passed on
    ''' to the other slaves, a request goes to its event. False for a message the master does not take.
    ''' </summary>
    Private Function Handle(Package As ModPackage, FromClient As Integer) As Boolean
        Dim Exchange As eDataExchange
        Select Case Package.Cmd
            Case SCmd.Sync_Event_Config
                JsonConvert.PopulateObject(Package.GetData(Of PString)().pstr, Store.Config, BaseDatabaseContext.JsonSettings)
                Send_Slaves(Package.Cmd, Package.GetData(Of PString)(), FromClient)
            Case SCmd.Sync_Request_ServerOption
                RaiseEvent ServerOption_Requested(Package.GetData(Of ServerOption)().Option)
            Case SCmd.Sync_Request_Backup
                RaiseEvent Backup_Requested()
            Case SCmd.Sync_Request_BackupStructures
                RaiseEvent BackupStructures_Requested()
            Case SCmd.Sync_CloneStructure
                RaiseEvent CloneStructure_Requested(Package.GetData(Of PLong)().pLng)
            Case SCmd.Sync_RestoreLastStructure
                Dim S = Package.GetData(Of StructurePlayfieldCoordinates)()
                RaiseEvent RestoreLastStructure_Requested(S.Structure_ID, S.Playfield, New clsCoordinates(CInt(S.NS), CInt(S.Height), CInt(S.EW)))
            Case SCmd.Sync_Request_RestartTool
                RaiseEvent RestartTool_Requested()
            Case SCmd.Sync_Event_TimeTable
                Dim Timetable = TimeTable_FromMessage(Package)
                SyncLock Store.Timetable_Col
                    Store.Timetable_Col.Clear()
                    Store.Timetable_Col.AddRange(Timetable)
                End SyncLock
            Case SCmd.Sync_Run_TimeTable
                Dim Job = TimeTable_FromMessage(Package).Single()
                If Sys.Timers IsNot Nothing Then Sys.Timers.StartTimeTableEintrag(Job, False)
            Case Else
                If Not SyncData.ExchangeCmds.TryGetValue(Package.Cmd, Exchange) Then Return False
                Dim Rows = clsMasterEntity.FromMessage(Package)
                If Exchange = eDataExchange.ChatBotOption Then
                    SyncData.Apply(Store.ChatBotOption_Col, Rows)
                ElseIf Not SyncData.Store(Exchange, Rows, Nothing) Then
                    Return False
                End If
                Send_Slaves(Package.Cmd, Package.GetData(Of PString)(), FromClient)
        End Select
        Return True
    End Function

    ''' <summary>Sends a message on its own to every logged-in slave but FromClient.</summary>
    Private Sub Send_Slaves(Cmd As SCmd, Data As Object, FromClient As Integer)
        Dim Listener = m_Listener
        If Listener Is Nothing Then Exit Sub
        For Each Channel In Listener.LoggedIn().Where(Function(x) x.Number <> FromClient)
            Channel.Send(Cmd, 0, Data)
        Next
    End Sub

    Friend Shared Function Config_ToMessage(Config As clsConfig) As PString
        Return New PString(JsonConvert.SerializeObject(Config, BaseDatabaseContext.JsonSettings))
    End Function

    Friend Shared Function TimeTable_FromMessage(Package As ModPackage) As clsTimetable_Col
        Dim Col As New clsTimetable_Col
        Col.AddRange(JsonConvert.DeserializeObject(Of List(Of clsTimetable))(Package.GetData(Of PString)().pstr, BaseDatabaseContext.JsonSettings))
        Return Col
    End Function

    Friend Shared Function Config_FromMessage(Package As ModPackage) As clsConfig
        Return JsonConvert.DeserializeObject(Of clsConfig)(Package.GetData(Of PString)().pstr, BaseDatabaseContext.JsonSettings)
    End Function

#End Region

#Region "Master: carrying out the slaves' requests"

    ' The same calls as the master's own buttons. They run on a worker: the slave waits for the answer meanwhile.
    ' The tool's restart (RestartTool_Requested) is the program's: its main window handles it.

    Private Sub On_ServerOption(ServerOption As eServerOption) Handles Me.ServerOption_Requested
        Dim Action As eTimetableAction, Parameter2 As String = "GameStart"
        Select Case ServerOption
            Case eServerOption.Start : Action = eTimetableAction.StartGame
            Case eServerOption.Stop : Action = eTimetableAction.StopServerCrashcount : Parameter2 = ""
            Case eServerOption.Restart : Action = eTimetableAction.RestartServerCrashcount : Parameter2 = ""
            Case eServerOption.Stop_Now : Action = eTimetableAction.StopServer
            Case eServerOption.Restart_Now : Action = eTimetableAction.CrashAndRestartServer
            Case Else : Exit Sub
        End Select
        If Sys.Timers IsNot Nothing Then Sys.Timers.Set_TimeTable_InternalActions(Action, "", Parameter2, Nothing)
    End Sub

    Private Sub On_Backup() Handles Me.Backup_Requested
        Task.Run(Function() Backup.Backup_Game())
    End Sub

    Private Sub On_BackupStructures() Handles Me.BackupStructures_Requested
        Backup.Backup_Structures_Async(False)
    End Sub

    Private Sub On_CloneStructure(StructureId As Long) Handles Me.CloneStructure_Requested
        Dim S = Structure_DataAccess.GetEntity_s(StructureId)
        If S.IsEmpty Then Exit Sub
        Task.Run(Sub()
                     Sys.TMD_Server.LoadPlayfieldAndWait(S.Playfield)
                     Sys.TMD_Server.EntityClone(S)
                 End Sub)
    End Sub

    ''' <summary>Spawns the structure's last backup at the place the slave gave (the structure as the store or the backup holds it).</summary>
    Private Sub On_RestoreLastStructure(StructureId As Long, Playfield As String, Coordinates As clsCoordinates) Handles Me.RestoreLastStructure_Requested
        Dim Folder = clsStructure_XML.GetFolder(StructureId)
        If Folder = "" Then
            Log.Log("Restore of structure " & StructureId & " for a slave: no backup of it", Log.eTyp.Warning, Source)
            Exit Sub
        End If
        Dim S = Structure_DataAccess.GetEntity_s(StructureId)
        If S.IsEmpty Then S = clsStructure_XML.Load(Folder)
        S.Playfield = Playfield
        S.Coordinates = Coordinates
        Sys.TMD_Server.EntitySpawn(S, Folder)
    End Sub

#End Region

#Region "The shared calls"

    Private Shared Function Slave() As SyncClientHandler
        Return TryCast(Sys.TMD_Server, SyncClientHandler)
    End Function

    ''' <summary>A request: on a slave to the master (a refusal or no answer is logged), on the master to its own event.</summary>
    Private Shared Sub Request(Cmd As SCmd, Data As Object)
        Dim ToMaster = Slave()
        If ToMaster IsNot Nothing Then
            Dim Result = ToMaster.Send_Master(Cmd, Data, True)
            If Result <> eTCPAntwortResult.Ok Then Log.Log(Cmd.ToString() & ": the master did not take it (" & Result.ToString() & ")", Log.eTyp.Warning, Source)
        ElseIf Master IsNot Nothing Then
            Master.Handle(New ModPackage(Cmd, 0, Data), 0)
        Else
            Log.Log(Cmd.ToString() & ": no master to ask", Log.eTyp.Information, Source)
        End If
    End Sub

    ''' <summary>A change: on a slave to the master (which stores it and passes it on), on the master to its slaves but FromClient.</summary>
    Private Shared Sub Exchange(Cmd As SCmd, Data As Object, FromClient As Integer)
        Dim ToMaster = Slave()
        If ToMaster IsNot Nothing Then
            Dim Result = ToMaster.Send_Master(Cmd, Data, True)
            If Result <> eTCPAntwortResult.Ok Then Log.Log(Cmd.ToString() & ": the master did not take it (" & Result.ToString() & ")", Log.eTyp.Warning, Source)
        ElseIf Master IsNot Nothing Then
            Master.Send_Slaves(Cmd, Data, FromClient)
        End If
    End Sub

    Public Shared Sub Request_ServerOption(ServerOption As eServerOption)
        Request(SCmd.Sync_Request_ServerOption, New ServerOption(ServerOption))
    End Sub

    Public Shared Sub Request_Backup()
        Request(SCmd.Sync_Request_Backup, Nothing)
    End Sub

    Public Shared Sub Request_BackupStructures()
        Request(SCmd.Sync_Request_BackupStructures, Nothing)
    End Sub

    Public Shared Sub Request_CloneStructure(StructureId As Long)
        Request(SCmd.Sync_CloneStructure, New PLong(StructureId))
    End Sub

    Public Shared Sub Request_RestoreLastStructure(StructureId As Long, Playfield As String, Coordinates As clsCoordinates)
        Request(SCmd.Sync_RestoreLastStructure, New StructurePlayfieldCoordinates(StructureId, Playfield, Coordinates.NS, Coordinates.Height, Coordinates.EW))
    End Sub

    Public Shared Sub Request_RestartTool()
        Request(SCmd.Sync_Request_RestartTool, Nothing)
    End Sub

    ''' <summary>
    ''' Sends a config: a slave the master's config it edited (the master takes it over), the master its own. The
    ''' receiving slaves keep it as their Master_Config. A config is taken whole: Action is not used.
    ''' </summary>
    Public Shared Sub Exchange_Config(Config As clsConfig, Action As clsMasterEntity.eSync_Action, FromClient As Integer)
        Exchange(SCmd.Sync_Event_Config, Config_ToMessage(Config), FromClient)
    End Sub

    ''' <summary>Sends the playfields of the list (a grid's rows) with the action.</summary>
    Public Shared Sub Exchange_Playfield(Playfields As Object, Action As clsMasterEntity.eSync_Action, FromClient As Integer)
        Exchange(SCmd.Sync_Event_PlayfieldExchange, clsMasterEntity.ToMessage(clsMasterEntity.FromList(Playfields, Action)), FromClient)
    End Sub

    Public Shared Sub Exchange_Achievements(Achievements As IList, Action As clsMasterEntity.eSync_Action, FromClient As Integer)
        Exchange(SCmd.Sync_Event_AchievementsExchange, clsMasterEntity.ToMessage(clsMasterEntity.FromList(Achievements, Action)), FromClient)
    End Sub

    Public Shared Sub Exchange_PlayerAchievements(PlayerAchievements As IList, Action As clsMasterEntity.eSync_Action, FromClient As Integer)
        Exchange(SCmd.Sync_Event_PlayerAchievementsExchange, clsMasterEntity.ToMessage(clsMasterEntity.FromList(PlayerAchievements, Action)), FromClient)
    End Sub

    ''' <summary>Sends the chat bot options (the master keeps them in DStore.ChatBotOption_Col, a slave in Sys.tempChatBotOption).</summary>
    Public Shared Sub Exchange_ChatBotOption(ChatBotOptions As Object, Action As clsMasterEntity.eSync_Action, FromClient As Integer)
        Exchange(SCmd.Sync_Event_ChatBotOptionExchange, clsMasterEntity.ToMessage(clsMasterEntity.FromList(ChatBotOptions, Action)), FromClient)
    End Sub

    ''' <summary>On the master: sends changed players to the slaves (Sys.ExChangePlayer). A slave's go nowhere.</summary>
    Public Shared Sub Exchange_Players(Players As IList)
        If Master Is Nothing Then Exit Sub
        Master.Send_Slaves(SCmd.Sync_Event_PlayerExchange, clsMasterEntity.ToMessage(clsMasterEntity.FromList(Players, clsMasterEntity.eSync_Action.Update_Or_Insert)), 0)
    End Sub

    ''' <summary>Sends a slave's edited timetable to the master, which takes it over whole (Msg and FromClient are not used).</summary>
    Public Shared Sub Exchange_TimeTable(Timetable As clsTimetable_Col, Msg As eChatterMessages, FromClient As Integer)
        Request(SCmd.Sync_Event_TimeTable, New PString(JsonConvert.SerializeObject(Timetable.ToList(), BaseDatabaseContext.JsonSettings)))
    End Sub

    ''' <summary>Has the master carry out the timetable entry now.</summary>
    Public Shared Sub Run_TimeTable(Job As clsTimetable)
        Request(SCmd.Sync_Run_TimeTable, New PString(JsonConvert.SerializeObject(New List(Of clsTimetable) From {Job}, BaseDatabaseContext.JsonSettings)))
    End Sub

    ''' <summary>
    ''' A slave's warnings and errors go to the master's log and window. Only over an open connection: this runs from
    ''' the error callback, so it neither connects nor logs a failure (that would report a new error). The master
    ''' sends its own errors nowhere.
    ''' </summary>
    Public Shared Sub Exchange_Errors(Errors As List(Of EAH_Exception))
        Dim ToMaster = Slave()
        If ToMaster Is Nothing OrElse Errors Is Nothing OrElse Errors.Count = 0 Then Exit Sub
        ToMaster.Send_Master(SCmd.Sync_Event_ErrorExchange, New PString(JsonConvert.SerializeObject(Errors)), False)
    End Sub

#End Region
End Class
