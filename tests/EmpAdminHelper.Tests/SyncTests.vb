Imports System.Net
Imports System.Net.Sockets
Imports EmpAdminHelper.Sync
Imports Xunit

''' <summary>
''' Master and slave on 127.0.0.1 in one process. Each has its own DataStore (the slave's is Sys.DStore); the store
''' files are shared, so rows the master serves are read from the same files the slave writes.
''' </summary>
<Collection("Store")>
Public Class SyncTests
    Inherits TempStore

    ''' <summary>
    ''' The master owns its own DataStore and the slave uses Sys.DStore. The constructor starts the
    ''' master and then installs the slave globals, and Dispose tears both down. Field initialisers
    ''' run first, so Port is already free-picked when the constructor uses it.
    ''' </summary>
    Private Class Rig
        Implements IDisposable
        Public ReadOnly MasterStore As New DataStore
        Public ReadOnly Master As New Synchronization(MasterStore)
        Public ReadOnly Slave As New SyncClientHandler
        Public ReadOnly Port As Integer = FreePort()

        ''' <summary>
        ''' SlavePassword differs from the master's "pw" only in the refusal test.
        ''' </summary>
        Public Sub New(Optional SlavePassword As String = "pw")
            With MasterStore.Config
                .Sync_Type = eSyncType.Master
                .Sync_Port = Port
                .Sync_PW = "pw"
                .SlaveRights = eSlaveRights.Moderator
            End With
            ' The master must be listening before the slave is configured to connect.
            Assert.True(Master.Start())
            Sys.DStore = New DataStore
            With Sys.DStore.Config
                .Sync_Type = eSyncType.Client
                .Sync_IP = "127.0.0.1"
                .Sync_Port = Port
                .Sync_PW = SlavePassword
                .Mod_WaitForAnswerTimeout = 5
            End With
            Sys.TMD_Server = Slave
        End Sub

        ''' <summary>
        ''' The slave closes before the master. Then Sys.TMD_Server and Sys.DStore are cleared so
        ''' that no later test inherits them.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Slave.Dispose()
            Master.Dispose()
            Sys.TMD_Server = Nothing
            Sys.DStore.Dispose()
            Sys.DStore = Nothing
            MasterStore.Dispose()
        End Sub
    End Class

    Private Shared Function FreePort() As Integer
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim Port = CType(L.LocalEndpoint, IPEndPoint).Port
        L.Stop()
        Return Port
    End Function

    <Fact>
    Public Sub LogIn_Accepted_GivesTheMastersRights()
        Using R As New Rig
            Assert.True(R.Slave.Connect())
            ' On login the slave's granted level becomes the master's SlaveRights.
            Assert.Equal(eSlaveRights.Moderator, Sys.DStore.Config.GrantedAccessLevel)
            Assert.Same(R.Master, Synchronization.Master)
        End Using
        ' Disposing the master also clears the static Synchronization.Master.
        Assert.Null(Synchronization.Master)
    End Sub

    <Fact>
    Public Sub LogIn_WrongPassword_Refused()
        Using R As New Rig("wrong")
            Assert.False(R.Slave.Connect())
            ' After a refused login, data requests answer Error.
            Assert.Equal(eTCPAntwortResult.Error, R.Slave.Get_Data(eDataExchange.Playfield))
        End Using
    End Sub

    <Fact>
    Public Sub LogIn_IncompatibleVersion_RefusedAndClosed_ThePasswordNeverSent()
        ' A raw TcpClient speaks the protocol directly to reach the version check; the 5000 ms
        ' receive timeout keeps a silent master from hanging the test.
        Using R As New Rig, C As New TcpClient("127.0.0.1", R.Port)
            C.ReceiveTimeout = 5000
            Dim S = C.GetStream()
            Dim T = Date.UtcNow
            Dim Check = Synchronization.LogIn_Check("old", T, "pw")
            ' The check value depends on the exact time, so one tick changes it, and only this
            ' value travels instead of the password.
            Assert.NotEqual(Check, Synchronization.LogIn_Check("old", T.AddTicks(1), "pw"))
            Call New ModPackage(SCmd.Sync_LogIn, 1, New LogInData(T, "old", Check, "3.3.0.0")).Write(S)
            Dim Answer = ModPackage.Read(S)
            Assert.Equal(SCmd.Sync_Event_Error, Answer.Cmd)
            Assert.Contains("version", Answer.GetData(Of PString)().pstr)
            ' After the version error the master closes the connection, so the next read gives
            ' Nothing.
            Assert.Null(ModPackage.Read(S))
        End Using
    End Sub

    <Fact>
    Public Sub GetData_BringsTheRowsSinceTheDate_AndSetsTheMark()
        Using R As New Rig
            Playfield_Log_DataAccess.Add_s(New clsPlayfield_Log With {.DateT = New Date(2020, 1, 1), .Name = "Ann"})
            ' A date after the only row's date returns Ok but leaves the mark alone. An earlier
            ' date brings the row, and the mark becomes that row's date.
            Assert.Equal(eTCPAntwortResult.Ok, R.Slave.Get_Data(eDataExchange.Playfield_Log, New Date(2021, 1, 1)))
            Assert.Equal(Date.MinValue, Sys.DStore.Config.LastUpdate_Playfield_Log) ' nothing newer came
            Assert.Equal(eTCPAntwortResult.Ok, R.Slave.Get_Data(eDataExchange.Playfield_Log, New Date(2019, 1, 1)))
            Assert.Equal(New Date(2020, 1, 1), Sys.DStore.Config.LastUpdate_Playfield_Log)

            ' Chat bot options come from the master's in-memory collection and land in
            ' Sys.tempChatBotOption.
            R.MasterStore.ChatBotOption_Col.Add(New clsChatBotOption With {.Id = 7, .Comand = "/x"})
            Assert.Equal(eTCPAntwortResult.Ok, R.Slave.Get_Data(eDataExchange.ChatBotOption, Nothing))
            Assert.Equal("/x", Sys.tempChatBotOption.Single().Comand)
            Assert.Equal(eTCPAntwortResult.Error, R.Slave.Get_Data(eDataExchange.CombatLog)) ' the master keeps none
        End Using
    End Sub

    <Fact>
    Public Sub Exchange_ConfigRowsAndTimetable_ReachTheMaster()
        Using R As New Rig
            R.MasterStore.Config.Server_Name = "Master"
            ' Request_Config fills Slave.Master_Config, which Exchange_Config then sends back
            ' whole.
            Assert.Equal(eTCPAntwortResult.Ok, R.Slave.Request_Config())
            Assert.Equal("Master", R.Slave.Master_Config.Server_Name)
            R.Slave.Master_Config.Server_Name = "Edited"
            Synchronization.Exchange_Config(R.Slave.Master_Config, 0, 0)
            Assert.Equal("Edited", R.MasterStore.Config.Server_Name)

            ' A row the master does not have is added under its Id; a known one is updated.
            Synchronization.Exchange_Playfield(New List(Of clsPlayfield) From {New clsPlayfield With {.Id = 4711, .Name = "New"}}, 0, 0)
            Assert.Equal("New", Playfield_DataAccess.Find_Name_s("New")?.Name)
            ' An option without an Id is inserted under Update_Or_Insert.
            Synchronization.Exchange_ChatBotOption(New clsChatBotOption_Col From {New clsChatBotOption With {.Comand = "/y"}},
                                                   clsMasterEntity.eSync_Action.Update_Or_Insert, 0)
            Assert.Equal("/y", R.MasterStore.ChatBotOption_Col.Single().Comand)

            ' The timetable: fetched for editing, sent back whole.
            R.MasterStore.Timetable_Col.Add(New clsTimetable With {.Parameter = "old"})
            ' The timetable answer is Acknowledge, not Ok, and its rows go to Sys.tempTimeTable.
            Assert.Equal(eTCPAntwortResult.Acknowledge, Sys.TMD_Server.Request_TimeTable())
            Assert.Equal("old", Sys.tempTimeTable.Single().Parameter)
            Sys.tempTimeTable.Add(New clsTimetable With {.Parameter = "new"})
            ' The whole list replaces the master's timetable, keeping the order "old", "new".
            Synchronization.Exchange_TimeTable(Sys.tempTimeTable, eChatterMessages.NoMsg, 0)
            Assert.Equal({"old", "new"}, R.MasterStore.Timetable_Col.Select(Function(x) x.Parameter))
        End Using
        Using da As New Playfield_DataAccess
            ' The row kept the Id 4711 sent by the slave rather than receiving a new one.
            Assert.Equal(4711L, da.GetAll.Cast(Of clsPlayfield)().Single().Id)
        End Using
    End Sub

    <Fact>
    Public Sub Requests_ReachTheMastersHandlers()
        Using R As New Rig
            Dim Seen As New List(Of Object)
            AddHandler R.Master.ServerOption_Requested, Sub(o) Seen.Add(o)
            AddHandler R.Master.RestoreLastStructure_Requested, Sub(Id, Pf, C) Seen.Add(Id & Pf & C.EW)
            AddHandler R.Master.RestartTool_Requested, Sub() Seen.Add("restart")
            Synchronization.Request_ServerOption(eServerOption.RestartServer)
            Synchronization.Request_RestoreLastStructure(5, "Alpha", New clsCoordinates(1, 2, 3))
            Synchronization.Request_RestartTool()
            ' RestartServer reaches the handler as eServerOption.Restart. "5Alpha3" joins the Id,
            ' the playfield and the EW value 3 of (1, 2, 3).
            Assert.Equal(New Object() {eServerOption.Restart, "5Alpha3", "restart"}, Seen.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Players_ReachTheSlave_AtLogin_AndWhenChanged()
        Using R As New Rig
            Dim Ann As New clsPlayer With {.Id = 76561, .Name = "Ann"}
            R.MasterStore.Player_Col.Add(Ann)
            ' Connect brings the master's players into the slave's Player_Col.
            Assert.True(R.Slave.Connect())
            Dim OnSlave = Sys.DStore.Player_Col.Single()
            Assert.Equal("Ann", OnSlave.Name)
            Ann.Name = "Anna"
            ' Later changes are pushed to the slave's object asynchronously, hence the wait of up
            ' to 5 seconds.
            Sys.ExChangePlayer(Ann)
            Assert.True(Threading.SpinWait.SpinUntil(Function() OnSlave.Name = "Anna", 5000))
        End Using
    End Sub

    <Fact>
    Public Sub BackupRequest_MakesTheBackupOnTheMaster()
        Using R As New Rig
            Dim Game = IO.Path.Combine(Folder, "Game") & IO.Path.DirectorySeparatorChar
            IO.Directory.CreateDirectory(Game)
            WELLEVAN.DedicatedYamlData.Serialize(Game & "d.yaml", New WELLEVAN.DedicatedYamlData())
            With Sys.DStore.Config ' the master's Backup reads Sys.DStore, here the same process's
                .Game_Path = Game : .Dedicated = "d.yaml" : .Backup_Path = IO.Path.Combine(Folder, "Backup")
            End With
            ' The save game folder must exist for the backup to run.
            IO.Directory.CreateDirectory(Sys.DStore.Config.Save_Game_Path)
            ' The backup runs asynchronously on the master; the test waits for exactly one folder
            ' under Backup_Path.
            Synchronization.Request_Backup()
            Assert.True(Threading.SpinWait.SpinUntil(Function() IO.Directory.Exists(Sys.DStore.Config.Backup_Path) AndAlso
                                                         IO.Directory.GetDirectories(Sys.DStore.Config.Backup_Path).Length = 1, 5000))
        End Using
    End Sub

    <Fact>
    Public Sub StarterService_StartsTheTool_OnlyForTheSyncPassword()
        Dim ServiceStore As New DataStore, Started As Integer = 0
        Sys.DStore = New DataStore
        ' The service config is set first and picks the port, which the client config then copies.
        For Each C In {ServiceStore.Config, Sys.DStore.Config}
            C.Sync_IP = "127.0.0.1"
            C.SyncStarter_Port = If(C Is ServiceStore.Config, FreePort(), ServiceStore.Config.SyncStarter_Port)
            C.Sync_PW = "pw"
            C.Mod_WaitForAnswerTimeout = 5
        Next
        Try
            Using Service As New clsStarterService(ServiceStore) With {.StartAction = Sub() Threading.Interlocked.Increment(Started)}
                Assert.True(Service.Listen())
                ' The parameterless service reads Sys.DStore.Config; a matching password runs
                ' StartAction once and returns True.
                Assert.True(New clsStarterService().StartTool())
                Assert.Equal(1, Started)
                Sys.DStore.Config.Sync_PW = "wrong"
                Assert.False(New clsStarterService().StartTool())
                ' A StartAction that throws makes StartTool return False.
                Service.StartAction = Sub() Throw New InvalidOperationException("no program")
                Sys.DStore.Config.Sync_PW = "pw"
                Assert.False(New clsStarterService().StartTool())
            End Using
            ' Neither refused call ran the action, so the count stays 1.
            Assert.Equal(1, Started)
        Finally
            Sys.DStore.Dispose()
            Sys.DStore = Nothing
            ServiceStore.Dispose()
        End Try
    End Sub
End Class
