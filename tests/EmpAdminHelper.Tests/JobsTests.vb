Imports System.IO
Imports WELLEVAN
Imports Xunit
Imports GS = GameServer

''' <summary>Backups, playfield wipes, the fresh start and the cross-server warp (the stand-in server on 127.0.0.1).</summary>
<Collection("Store")>
Public Class JobsTests
    Inherits TempStore

    ''' <summary>
    ''' Set in the constructor only after Game_Path and Dedicated are configured, so it points at
    ''' this test's save game.
    ''' </summary>
    Private ReadOnly Save As String
    ''' <summary>
    ''' Created with each test instance, but started only by Connect. Tests that never connect leave
    ''' it unstarted.
    ''' </summary>
    Private ReadOnly Server As New GS.GameServer

    Public Sub New()
        Sys.DStore = New DataStore
        Dim Game = Path.Combine(Folder, "Game") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Game)
        DedicatedYamlData.Serialize(Game & "d.yaml", New DedicatedYamlData())
        With Sys.DStore.Config
            .Game_Path = Game : .Dedicated = "d.yaml" : .Backup_Path = Path.Combine(Folder, "Backup")
            .Server_IP = "127.0.0.1" : .Telnet_PW = "pw" : .Mod_WaitForAnswerTimeout = 5
        End With
        Save = Sys.DStore.Config.Save_Game_Path
    End Sub

    ''' <summary>Starts the stand-in, connects its console and mod port.</summary>
    Private Sub Connect()
        Server.Start(0, 0, "pw")
        With Sys.DStore.Config
            .Telnet_Port = Server.TelnetListenPort : .API_IP = "127.0.0.1" : .API_Port = Server.ModListenPort
        End With
        Assert.True(Sys.Telnet_Con.Connect())
        Sys.TMD_Server = New TMD_ServerConnection
        Assert.True(Sys.TMD_Server.Connect())
    End Sub

    ''' <summary>
    ''' Order: the console disconnects, the mod connection is disposed only if Connect created it,
    ''' then the server and the store are disposed.
    ''' </summary>
    Private Sub StopAll()
        Sys.Telnet_Con.Disconnect()
        If Sys.TMD_Server IsNot Nothing Then Sys.TMD_Server.Dispose()
        Sys.TMD_Server = Nothing
        Server.Dispose()
        Sys.DStore.Dispose()
    End Sub

    Private Shared Sub Put(FileName As String, Optional Text As String = "x")
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        File.WriteAllText(FileName, Text)
    End Sub

    ''' <summary>A CV in the Struct store, with its folder in the save game.</summary>
    Private Sub AddStructure(Id As Integer, Playfield As String, Owner As eOwnership, Owner_ID As Integer)
        Using da As New Structure_DataAccess
            da.Add(New clsStructure With {.Id = Id, .Playfield = Playfield, .Owner_Typ = Owner, .Owner_ID = Owner_ID, .Typ = eStruct_Type.CV, .Name = "S" & Id}, True)
        End Using
        Put(Path.Combine(Save, Backup.SharedFolder, Id.ToString(), "blocks.dat"), "S" & Id)
    End Sub

    Private Shared Function Deleted() As Long()
        Return Structure_DataAccess.GetAll_s().Cast(Of clsStructure)().Where(Function(s) s.Deleted).Select(Function(s) s.Id).ToArray()
    End Function

    Private Shared Function Ids(Folder As String) As String()
        Return Directory.GetDirectories(Folder).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(x) x).ToArray()
    End Function

    ''' <summary>
    ''' Up to 250 tries, 20 ms apart, about 5 s in all. The last Assert re-checks the condition, so
    ''' a late success still passes.
    ''' </summary>
    Private Shared Sub WaitFor(Condition As Func(Of Boolean))
        For i = 1 To 250
            If Condition() Then Exit For
            Threading.Thread.Sleep(20)
        Next
        Assert.True(Condition())
    End Sub

    <Fact>
    Public Sub BackupGame_CopiesSaveGameIntoDatedFolder_RemovesOldOnes()
        Put(Save & "Playfields/Alpha/pf.dat", "a")
        Put(Save & "Content/big.dat")
        ' Three existing folders: one 10 days old, one 2 days old, and "mine", which does not
        ' follow NameFormat. With KeepBackupForDays = 5, only the 10-day folder is removed.
        Dim Young = Now.AddDays(-2).ToString(Backup.NameFormat)
        For Each D In {Now.AddDays(-10).ToString(Backup.NameFormat), Young, "mine"}
            Directory.CreateDirectory(Sys.Path_Backup & D)
        Next
        Sys.DStore.Config.KeepBackupForDays = 5

        Dim Name As String = ""
        ' With False the Content folder is not copied. The call without that argument below copies
        ' it.
        Assert.True(Backup.Backup_Game(Name, False))
        Assert.Equal("a", File.ReadAllText(Path.Combine(Name, "Playfields", "Alpha", "pf.dat")))
        Assert.False(Directory.Exists(Path.Combine(Name, "Content")))
        Assert.Equal({Young, Path.GetFileName(Name), "mine"}, Ids(Sys.Path_Backup))
        Directory.Delete(Name, True)
        Assert.True(Backup.Backup_Game(Name))
        Assert.True(File.Exists(Path.Combine(Name, "Content", "big.dat")))

        ' Too little disk space, or no save game: no backup.
        Sys.DStore.Config.MinDiskSpaceForBackups = Integer.MaxValue
        Assert.False(Backup.Backup_Game(Name))
        ' The named dedicated yaml does not exist, so there is no save game and the backup returns
        ' False.
        Sys.DStore.Config.Dedicated = "none.yaml"
        Sys.DStore.Config.MinDiskSpaceForBackups = 0
        Assert.False(Backup.Backup_Game(Name))
    End Sub

    <Fact>
    Public Sub BackupStructures_ByPlayfieldPlayerFactionAll_KeepLongerStays()
        AddStructure(1, "Alpha", eOwnership.Privat, 101)
        AddStructure(2, "Alpha", eOwnership.Faction, 7)
        AddStructure(3, "Beta", eOwnership.Privat, 101)
        Dim Root = Sys.Path_Backup & clsStructure_XML.StructureFolder & Path.DirectorySeparatorChar
        ' Both folders are 9 days old and KeepBackupForDays is 3. Only the one with
        ' KeepLongerSuffix survives the cleanup that the next backup runs.
        Dim OldKept = Root & Now.AddDays(-9).ToString(Backup.NameFormat) & Backup.KeepLongerSuffix
        Dim OldGone = Root & Now.AddDays(-9).ToString(Backup.NameFormat)
        Directory.CreateDirectory(OldKept) : Directory.CreateDirectory(OldGone)
        Sys.DStore.Config.KeepBackupForDays = 3

        Dim Name As String = ""
        ' Only structures 1 and 2 are on Alpha. Each gets its blocks.dat copied and an entity file
        ' holding its owner.
        Assert.True(Backup.Backup_Structures("Alpha", True, Name, False))
        Assert.Equal({"1", "2"}, Ids(Name))
        Assert.Equal("S2", File.ReadAllText(Path.Combine(Name, "2", "blocks.dat")))
        Assert.Contains("<Owner_ID>7</Owner_ID>", File.ReadAllText(Path.Combine(Name, "2", clsStructure_XML.EntityFile)))
        Assert.True(Directory.Exists(OldKept) AndAlso Not Directory.Exists(OldGone))
        Directory.Delete(Name, True)

        ' Each backup is deleted after it is checked, so the only folder besides OldKept is the
        ' latest one.
        Dim Made = Function() Directory.GetDirectories(Root).Single(Function(d) d <> OldKept)
        ' By player: Private_ID 101 owns structures 1 and 3 across both playfields. By faction, 7
        ' owns only 2.
        Assert.True(Backup.Backup_Structures_Player(101))
        Assert.Equal({"1", "3"}, Ids(Made()))
        Directory.Delete(Made(), True)
        Assert.True(Backup.Backup_Structures_Faction(7))
        Assert.Equal({"2"}, Ids(Made()))
        Directory.Delete(Made(), True)
        ' The backup of all structures with True gets a folder name ending in KeepLongerSuffix.
        Dim All = Backup.Backup_Structures_Async(True)
        Assert.True(All.Wait(10000) AndAlso All.Result)
        Assert.Equal({"1", "2", "3"}, Ids(Made()))
        Assert.EndsWith(Backup.KeepLongerSuffix, Made())
        ' A structure without its folder in the save game fails the backup.
        Directory.Delete(Path.Combine(Save, Backup.SharedFolder, "3"), True)
        Assert.False(Backup.Backup_Structures("Beta", False, Name, False))
    End Sub

    <Fact>
    Public Sub PlayfieldWipe_ReachesServer_AndMarksTheStore()
        AddStructure(1, "Alpha", eOwnership.Privat, 101)
        AddStructure(2, "Alpha", eOwnership.Zirax, 0)
        AddStructure(3, "Beta", eOwnership.Zirax, 0)
        Try
            Connect()
            ' Through the mod with Direct_Connect, else through the console.
            WipePlayfield.Playfields_Wipe("Alpha", eWipeOption.POIs)
            WaitFor(Function() Server.State.Commands.Contains("wipe 'Alpha' poi"))
            Assert.Equal({2L}, Deleted())
            ' API_Port 0 sends the wipe through the console. The player wipe then also marks
            ' structure 1, the private one on Alpha.
            Sys.DStore.Config.API_Port = 0
            WipePlayfield.Playfield_Wipe(New clsPlayfield With {.Name = "Alpha"}, eWipeOption.Player)
            WaitFor(Function() Server.State.Commands.Contains("wipe 'Alpha' player"))
            Assert.Equal({1L, 2L}, Deleted())
            ' Not sent: an error, the store unchanged.
            Sys.Telnet_Con.Disconnect()
            ' With the console disconnected the call throws, and structure 3 stays unmarked.
            Assert.Throws(Of InvalidOperationException)(Sub() WipePlayfield.Playfields_Wipe("Beta", eWipeOption.all))
            Assert.Equal({1L, 2L}, Deleted())
        Finally
            StopAll()
        End Try
    End Sub

    <Fact>
    Public Sub FreshStart_ResetsTheOldGame_KeepsTheRest()
        Try
            Dim Ann As New clsPlayer With {.Id = 76561, .Private_ID = 101, .Playfield = "Alpha", .Faction_ID = 7, .Playtime_Hours = 40, .Baned = True}
            Sys.DStore.Player_Col.Add(Ann)
            Sys.ExChangePlayer(Ann)
            AddStructure(1, "Alpha", eOwnership.Privat, 101)
            AddStructure(2, "Alpha", eOwnership.Zirax, 0)
            Using da As New Playfield_DataAccess
                da.Add(New clsPlayfield With {.Name = "Alpha"}, True)
            End Using

            ' Sets Playtime_Hours to 0; 40 before.
            FreshStart.ResetAllPlayhours()
            Assert.Equal(0, Ann.Playtime_Hours)
            ' After a POI wipe only the POIs are forgotten.
            FreshStart.Start(Sys.DStore, New clsFreshStart With {.WipeType = eWipeOption.poi})
            Assert.Equal({1L}, Structure_DataAccess.GetAll_s().Select(Function(s) s.Id))
            Assert.Equal(101, Ann.Private_ID)

            ' A default clsFreshStart removes all structures and playfields. The stored player
            ' loses Private_ID, faction and playfield, keeps the ban, and gets today as
            ' Letzte_Reset.
            FreshStart.Start(Sys.DStore, New clsFreshStart)
            Assert.Empty(Structure_DataAccess.GetAll_s())
            Assert.Empty(Playfield_DataAccess.GetPlayfields_s())
            Using da As New Player_DataAccess
                Dim Stored = da.GetAll.Cast(Of clsPlayer)().Single()
                Assert.Equal({0, 0}, {Stored.Private_ID, Stored.Faction_ID})
                Assert.Equal("", Stored.Playfield)
                Assert.True(Stored.Baned)
                Assert.Equal(Now.Date, Stored.Letzte_Reset.Date)
            End Using
        Finally
            Sys.DStore.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub CrossServerWarp_WritesTheExportToInPath_TheOtherSideReadsIt()
        Dim InPath = CrossServer_Warp.Path_Import
        Dim Ann As New clsPlayer With {.Id = 76561, .Private_ID = 101, .Name = "Ann", .Playfield = "Out", .Online = True}
        Sys.DStore.Player_Col.Add(Ann)
        AddStructure(5000, "Out", eOwnership.Privat, 101)
        ' Owned by Private_ID 999 rather than Ann's 101, so it is not exported. Only 5000 ends up
        ' deleted.
        AddStructure(5001, "Out", eOwnership.Privat, 999)
        Server.State.Structures.Add(New GS.GsStructure With {.Id = 5000, .Playfield = "Out"})
        Server.State.Players.Add(New GS.GsPlayer With {.SteamID = "76561", .EntityId = 101, .Online = True})
        Using da As New CrossServer_Config_DataAccess
            da.Add(New clsCrossServer_Config With {.Warp_Name = "B", .IsActive = True, .PF_Out = "Out", .PF_In = "In", .InPath = InPath}, True)
        End Using
        Try
            Connect()
            ' No warp config is named "C", so the call returns False. "b" matches the config named
            ' "B".
            Assert.False(CrossServer_Warp.Start_Warp(Ann, "C", False))
            Assert.True(CrossServer_Warp.Start_Warp(Ann, "b", False))
            ' The export zip, named CSW_<SteamID>_*, lands in InPath, and a copy of the same name
            ' goes to the backup path.
            Dim Export = Directory.GetFiles(InPath, "CSW_76561_*.zip").Single()
            Assert.True(File.Exists(Sys.Path_Backup & Path.GetFileName(Export)))
            WaitFor(Function() Server.State.Kicked.Contains("76561") AndAlso Not Server.State.Structures.Any(Function(s) s.Id = 5000))
            Assert.Equal({5000L}, Deleted())
            Assert.NotEqual(Date.MinValue, CrossServer_Config_DataAccess.Find_Name_s("B").Last_Warp)

            ' The other side: the player is sent to PF_In, his ship is spawned there.
            Assert.Equal(1, CrossServer_Warp.Import_Warps())
            Assert.Equal("In", Ann.Forced_Playfield)
            WaitFor(Function() Server.State.Structures.Any(Function(s) s.Name = "S5000" AndAlso s.Playfield = "In" AndAlso s.OwnerId = 101))
            Assert.Empty(Directory.GetFiles(InPath))
        Finally
            StopAll()
            Directory.Delete(InPath, True)
        End Try
    End Sub

    <Fact>
    Public Sub FtpTest_LocalFolderArrives_NoFtpServerFails()
        Dim Target = Path.Combine(Folder, "Other") & Path.DirectorySeparatorChar
        ' A plain local folder as InPath: the test file is written into it and the call returns
        ' True.
        Assert.True(CrossServer_Warp.FTP_Test_UploadFile(New clsCrossServer_Config With {.InPath = Target}, False))
        Assert.True(File.Exists(Target & CrossServer_Warp.TestFileName))

        ' A port with no server behind it.
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
        Sys.DStore.Config.FTP_Timeout = 2
        For Each Scheme In {"ftp", "sftp"}
            Assert.False(CrossServer_Warp.FTP_Test_UploadFile(New clsCrossServer_Config With {.InPath = Scheme & "://u@127.0.0.1:" & Port & "/in/", .FTP_PW = "p"}, False))
        Next
    End Sub
End Class
