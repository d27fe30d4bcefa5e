Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

''' <summary>
''' The 001 rules that the settings and editor windows of 002 rest on and no other test covers: the settings
''' window's lists of dedicated files (Win_Eah_Settings), the grid save of one player's achievement rows (wdPlayerAchievements_Auswahl), and a remote slave's
''' achievement edits (wdAchievements_Auswahl, wdPlayerAchievements_Auswahl) and "run this entry now" (StartManualJobWindow) reaching the master.
''' </summary>
<Collection("Store")>
Public Class SettingsEditorsTests
    Inherits TempStore

    ''' <summary>
    ''' Polls every 50 ms for up to 5 seconds, then asserts once more. A timeout therefore fails
    ''' with the condition's last value.
    ''' </summary>
    Private Shared Sub WaitFor(Condition As Func(Of Boolean))
        Dim Until = Now.AddSeconds(5)
        While Not Condition() AndAlso Now < Until
            Thread.Sleep(50)
        End While
        Assert.True(Condition())
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system pick a free loopback port; the listener is stopped so the test
        ' can bind that port.
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim Port = CType(L.LocalEndpoint, IPEndPoint).Port
        L.Stop()
        Return Port
    End Function

    <Fact>
    Public Sub DedicatedFileLists_OnlyYamlOrCmd_NamesOrPaths_EmptyWithoutGameFolder()
        ' The dedicated-file lists read Sys.DStore.Config. A fresh store is installed here and
        ' cleared in Finally so that later tests in the collection do not see it.
        Sys.DStore = New DataStore
        Try
            Dim Game = Path.Combine(Folder, "Game")
            Sys.DStore.Config.Game_Path = Game
            ' The game folder does not exist yet, so the list is empty rather than an error.
            Assert.Empty(clsConfig.FillDediYaml(False))
            Directory.CreateDirectory(Game)
            ' Files are written out of order and include a .txt, so the next asserts show
            ' filtering by extension and sorting by name.
            For Each F In {"b.yaml", "a.yaml", "start.cmd", "readme.txt"}
                File.WriteAllText(Path.Combine(Game, F), "")
            Next
            Assert.Equal({"a.yaml", "b.yaml"}, clsConfig.FillDediYaml(False))
            Assert.Equal({"start.cmd"}, clsConfig.FillDediCmd(False))
            ' With True the entry carries the path; GetFullPath normalises it before it is
            ' compared with the folder.
            Assert.Equal(Path.Combine(Game, "start.cmd"), Path.GetFullPath(clsConfig.FillDediCmd(True).Single()))
        Finally
            Sys.DStore.Dispose()
            Sys.DStore = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub GridSave_OfOnePlayersRows_AddsTheNew_KeepsTheOtherPlayers()
        ' Ann's row is added unsaved; the saving Add for Bob writes both, as the final read shows.
        Using da As New PlayerAchievement_DataAccess
            da.Add(New clsPlayerAchievement(1, "Ann", 12, "Explorer", True))
            da.Add(New clsPlayerAchievement(2, "Bob", 12, "Explorer", False), True)
        End Using
        ' The window's grid holds only Ann's rows, and a row it added for an achievement she had none for.
        Using da As New PlayerAchievement_DataAccess
            ' This is the grid's part of the table: only SteamID 1. Bob's row is not in the list.
            Dim Rows = da.GetAll.Cast(Of clsPlayerAchievement)().Where(Function(x) x.SteamID = 1).ToList()
            Rows(0).Achieved = False
            Rows.Add(New clsPlayerAchievement(1, "Ann", 13, "Trader", True))
            ' Delete with this list updates Ann's edited row and inserts the new Trader row, and
            ' leaves Bob's row alone.
            da.Delete(Rows)
        End Using
        Using da As New PlayerAchievement_DataAccess
            ' The existing rows keep their order and the new row comes last.
            Assert.Equal({"1/12/False", "2/12/False", "1/13/True"},
                         da.GetAll.Cast(Of clsPlayerAchievement)().Select(Function(x) x.SteamID & "/" & x.Achievement & "/" & x.Achieved))
        End Using
    End Sub

    <Fact>
    Public Sub RemoteSlave_AchievementEdits_AndRunNow_ReachTheMaster()
        ' The master serves on a free port with moderator rights. The slave is Sys.DStore set up
        ' as a client, and Sys.TMD_Server points at it so the static Synchronization calls travel
        ' through it.
        Dim Port = FreePort()
        Dim MasterStore As New DataStore
        With MasterStore.Config
            .Sync_Type = eSyncType.Master : .Sync_Port = Port : .Sync_PW = "pw" : .SlaveRights = eSlaveRights.Moderator
        End With
        Dim Master As New Synchronization(MasterStore)
        Assert.True(Master.Start())
        Sys.DStore = New DataStore
        With Sys.DStore.Config
            .Sync_Type = eSyncType.Client : .Sync_IP = "127.0.0.1" : .Sync_Port = Port : .Sync_PW = "pw" : .Mod_WaitForAnswerTimeout = 5
        End With
        Dim Slave As New SyncClientHandler
        Sys.TMD_Server = Slave
        Dim OldTimers = Sys.Timers
        ' A fresh EAH_Timer lets the CloseTool event be counted; the old one is restored in
        ' Finally.
        Sys.Timers = New EAH_Timer
        Dim Closed As Integer = 0
        AddHandler Sys.Timers.CloseTool, Sub() Interlocked.Increment(Closed)
        Try
            ' The slave's exchanges are written by the master into the shared store files, so the
            ' reads below see them.
            Synchronization.Exchange_Achievements(New List(Of clsAchievement) From {New clsAchievement With {.Id = 12, .Name = "Explorer"}}, 0, 0)
            Synchronization.Exchange_PlayerAchievements(New List(Of clsPlayerAchievement) From {New clsPlayerAchievement(1, "Ann", 12, "Explorer", True)}, 0, 0)
            Assert.Equal({"12 Explorer"}, Achievement_DataAccess.GetAll_s().Select(Function(x) x.Key & " " & x.Name))
            Using da As New PlayerAchievement_DataAccess
                Assert.Equal({"Ann 12 True"}, da.GetAll.Cast(Of clsPlayerAchievement)().Select(Function(x) x.Player_Name & " " & x.Achievement & " " & x.Achieved))
            End Using

            ' StartManualJobWindow with Use_Synchronization: the master carries the entry out (here: close the tool).
            Synchronization.Run_TimeTable(New clsTimetable With {.Action = eTimetableAction.Close_Tool})
            ' The timetable run happens asynchronously on the master, so the count is polled
            ' instead of checked at once.
            WaitFor(Function() Closed = 1)
        Finally
            ' Timers come back first, then the slave and the master are disposed before the
            ' globals and both stores.
            Sys.Timers = OldTimers
            Slave.Dispose()
            Master.Dispose()
            Sys.TMD_Server = Nothing
            Sys.DStore.Dispose()
            Sys.DStore = Nothing
            MasterStore.Dispose()
        End Try
    End Sub
End Class
