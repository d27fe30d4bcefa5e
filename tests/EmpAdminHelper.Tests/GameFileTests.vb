Imports System.IO
Imports System.Xml.Linq
Imports EmpAdminHelper.Sys
Imports WELLEVAN
Imports Xunit
Imports GS = GameServer

''' <summary>The game's files (players, factions, admin config, exports, folders); the player edits against the stand-in server.</summary>
<Collection("Store")>
Public Class GameFileTests
    Inherits TempStore
    Implements IDisposable

    ''' <summary>
    ''' Game ends with a directory separator because the class builds its paths by plain
    ''' concatenation, such as Game &amp; "d.yaml" and Game &amp; "Saves/adminconfig.yaml".
    ''' </summary>
    Private ReadOnly Game As String = Path.Combine(Folder, "Game") & Path.DirectorySeparatorChar
    Private ReadOnly Players As String

    ''' <summary>
    ''' Each test gets a new DataStore rooted in its own temp folder. Game_Path and Dedicated are
    ''' set, and the named yaml is written, before Sys.Pfad_Player is read, so Players is taken from
    ''' this test's configuration.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Game)
        Sys.DStore = New DataStore
        Sys.DStore.Config.Game_Path = Game
        Sys.DStore.Config.Dedicated = "d.yaml"
        ' An empty DedicatedYamlData is written under the name that Config.Dedicated gives, so the
        ' config points at a dedicated yaml that exists.
        DedicatedYamlData.Serialize(Game & "d.yaml", New DedicatedYamlData())
        Players = Sys.Pfad_Player
        Directory.CreateDirectory(Players)
    End Sub

    ''' <summary>
    ''' Shadows the base Dispose so the store is disposed and Sys.DStore cleared before the base
    ''' cleanup runs. Tests in the "Store" collection share Sys, so this keeps the next test from
    ''' inheriting this store.
    ''' </summary>
    Public Shadows Sub Dispose() Implements IDisposable.Dispose
        Sys.DStore.Dispose()
        Sys.DStore = Nothing
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Serializes a player to Players &amp; Id &amp; ".bin" and fails the test with the writer's
    ''' own message if the write fails. It returns the full path so callers can change the file's
    ''' bytes or its timestamp.
    ''' </summary>
    Private Function WriteFile(P As clsPlayer) As String
        Dim Bin As New clsBinary_File(New FileInfo(Players & P.Id & ".bin")), Msg = ""
        P.ToBinary(Bin)
        Assert.True(Bin.Write_Datei(Msg), Msg)
        Return Bin.File.FullName
    End Function

    ''' <summary>
    ''' The counterpart of WriteFile. It reads the same Id-named file into a new clsPlayer and
    ''' asserts both the file read and the decode.
    ''' </summary>
    Private Function ReadFile(Id As Long) As clsPlayer
        Dim Bin As New clsBinary_File(New FileInfo(Players & Id & ".bin")), Msg = "", P As New clsPlayer
        Assert.True(Bin.Read_Datei(Msg), Msg)
        Assert.True(P.FromBinary(Bin, False))
        Return P
    End Function

    ''' <summary>
    ''' A fixture whose asserted fields each hold a distinct value, so a swapped field shows up in
    ''' the round trip. The slot-12 item is added before the slot-1 item, so the read order can be
    ''' checked.
    ''' </summary>
    Private Shared Function Bob() As clsPlayer
        Dim P As New clsPlayer With {.Id = 76562, .Private_ID = 102, .Name = "Bob", .Playfield = "Beta", .Playfield_Start = "Alpha",
            .Coordinates = New clsCoordinates(1, 2, 3), .Faction_ID = 8, .Origin = 4, .Tode = 5, .Faction_Rights = eFaction_Rights.Member}
        P.Inventar_Col.Add(New clsInventar With {.Platz = 12, .Item_ID = 11, .Menge = 3, .Ammo = 4, .Haltbarkeit = 5})
        P.Inventar_Col.Add(New clsInventar With {.Platz = 1, .Item_ID = 10, .Menge = 2})
        Return P
    End Function

    ''' <summary>
    ''' Looks a player up by Steam id in the store's player collection, which is where the load
    ''' methods put players.
    ''' </summary>
    Private Shared Function Pl(Id As Long) As clsPlayer
        Return Sys.DStore.Player_Col.Find_SteamID(Id)
    End Function

    ''' <summary>
    ''' Polls for up to 5000 ms. Server-side effects of a call are checked only after they appear,
    ''' not at the moment the call returns.
    ''' </summary>
    Private Shared Sub WaitFor(Condition As Func(Of Boolean))
        Assert.True(Threading.SpinWait.SpinUntil(Condition, 5000))
    End Sub

    <Fact>
    Public Sub PlayerBinary_ReadBackAsWritten_RewriteUnchanged_BrokenRefused()
        ' Bob's Id 76562 is the file name, so ReadFile(76562) reads back the file that
        ' WriteFile(Bob()) wrote.
        Dim FileName = WriteFile(Bob()), Msg = "", R = ReadFile(76562)
        ' The toolbar (Platz 1-9) comes before the bag.
        Assert.Equal("76562 102 Bob Beta Alpha 1 / 2 / 3 8 4 5 Member 1/10/2/0/0,12/11/3/4/5",
                     String.Join(" ", R.Id, R.Private_ID, R.Name, R.Playfield, R.Playfield_Start, R.Coordinates.ToText, R.Faction_ID, R.Origin, R.Tode, R.Faction_Rights,
                                 String.Join(",", R.Inventar_Col.Select(Function(i) String.Join("/", i.Platz, i.Item_ID, i.Menge, i.Ammo, i.Haltbarkeit)))))

        ' A read followed by a write with no edits, into the same clsBinary_File, must give back
        ' the original bytes exactly.
        Dim Bytes = File.ReadAllBytes(FileName)
        Dim Bin As New clsBinary_File(New FileInfo(FileName)), P As New clsPlayer
        Assert.True(Bin.Read_Datei(Msg))
        P.FromBinary(Bin, False)
        P.ToBinary(Bin)
        Assert.True(Bin.Write_Datei(Msg))
        Assert.Equal(Bytes, File.ReadAllBytes(FileName))

        ' Three broken inputs: the file one byte short, the file with an extra zero byte at the
        ' end, and a two-byte file. Each must be refused by Read_Datei with a message that
        ' contains the file's path.
        For Each Broken In {Bytes.Take(Bytes.Length - 1).ToArray(), Bytes.Concat({CByte(0)}).ToArray(), New Byte() {3, 65}}
            File.WriteAllBytes(FileName, Broken)
            Assert.False(New clsBinary_File(New FileInfo(FileName)).Read_Datei(Msg))
            Assert.Contains(FileName, Msg)
        Next
    End Sub

    <Fact>
    Public Sub PlayerBinary_CreditsReadFromFile()
        Dim Bin As New clsBinary_File(New FileInfo(Players & "76562.bin")), Msg = ""
        Bob().ToBinary(Bin)
        ' The fields of a file are Friend to 001: the credits are set as the game would have written them.
        GetType(clsBinary_File).GetProperty("Value", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Bin, 1234.5, {eSp_Aufbau.Credits})
        Assert.True(Bin.Write_Datei(Msg), Msg)
        ' The credits come back through the file as CreditsGame, so the reader takes CreditsGame
        ' from the Credits slot of the binary.
        Assert.Equal(1234.5, ReadFile(76562).CreditsGame)
    End Sub

    <Fact>
    Public Sub LoadPlayers_FillsPlayerCol_OnlineKeepLiveValues_BrokenMarked_OldSkipped_Saved()
        ' Ann is online: she keeps her live values and takes only the inventory.
        Dim Ann As New clsPlayer With {.Id = 76561, .Online = True, .Playfield = "Live"}, AnnFile = Bob()
        ' Ann is already in the store before loading. The load must update her entry rather than
        ' add a second 76561, as the Id list below shows.
        Sys.DStore.Player_Col.Add(Ann)
        AnnFile.Id = 76561
        WriteFile(AnnFile)
        WriteFile(Bob())
        ' Not a valid binary. It still enters the store, flagged Inventory_Defekt, and its name
        ' appears in Msg, which makes the whole load return False.
        File.WriteAllText(Players & "76563.bin", "broken")
        ' This file is dated two days back and the cutoff passed below is one day back, so 76564
        ' is skipped and never reaches the store.
        File.SetLastWriteTime(WriteFile(New clsPlayer With {.Id = 76564}), Now.AddDays(-2))
        ' A file that is not a player file, left in the folder to show that the load ignores it.
        File.WriteAllText(Players & "notes.txt", "x")

        Dim Msg = ""
        Assert.False(GameFile.LoadPlayers_Binary(Msg, True, False, Now.AddDays(-1)))
        Assert.Contains("76563.bin", Msg)
        Assert.Equal({76561L, 76562L, 76563L}, Sys.DStore.Player_Col.Select(Function(x) x.Id).OrderBy(Function(x) x))
        ' Ann stays on "Live" because she is online, but her inventory count of 2 comes from Bob's
        ' file, which was saved under her Id.
        Assert.Equal({"Live", "2"}, {Ann.Playfield, CStr(Ann.Inventar_Col.Count)})
        Assert.Equal({False, True}, {Pl(76562).Inventory_Defekt, Pl(76563).Inventory_Defekt})
        ' The loaded players are also stored through Player_DataAccess, not only kept in
        ' Player_Col.
        Using da As New Player_DataAccess
            Assert.Equal("Bob", CType(da.GetEntity(76562), clsPlayer).Name)
        End Using
        ' There is no file for Id 99, so the single-player load returns False.
        Assert.False(GameFile.LoadPlayer_Binary(99))
    End Sub

    <Fact>
    Public Sub OfflineBackpackRestore_WritesThePlayersFile_WhateverItsExtension()
        ' As the backup window restores an offline player: his file downloaded and found by GameFile.PlayerFile, the
        ' backup's inventory put in, the file uploaded and read again.
        Dim B = Bob(), Msg = "", Bin As New clsBinary_File(New FileInfo(Players & B.Id & ".ply")), P As New clsPlayer
        ' The file uses a .ply extension rather than .bin, so finding it depends on
        ' GameFile.PlayerFile and not on a fixed name.
        B.ToBinary(Bin)
        Assert.True(Bin.Write_Datei(Msg), Msg)
        Assert.True(Sys.FTransfer.Download_Player(B.Id, False, True))
        Bin = New clsBinary_File(GameFile.PlayerFile(B.Id))
        Assert.True(Bin.Read_Datei(Msg), Msg)
        P.FromBinary(Bin, False)
        ' The inventory is replaced by one item in slot 1. The final check keeps only entries with
        ' Item_ID <> 0, so whatever else the collection holds after FillUp is ignored.
        P.Inventar_Col.Clear()
        P.Inventar_Col.Add(New clsInventar With {.Platz = 1, .Item_ID = 77, .Menge = 9})
        P.Inventar_Col.FillUp()
        ' The edited player is written back through the Bin it was read from. LoadPlayer_Binary
        ' then reads the file again to show that the change was saved.
        Assert.True(Player_Edit.Upload_PlayerChange(P, Bin, Msg, "", False, False, False), Msg)
        Assert.True(GameFile.LoadPlayer_Binary(B.Id))
        Assert.Equal({"77/9"}, Pl(B.Id).Inventar_Col.Where(Function(i) i.Item_ID <> 0).Select(Function(i) i.Item_ID & "/" & i.Menge))
    End Sub

    <Fact>
    Public Sub Gamedat_FactionsIntoStore_AdminConfig_RolesAndBans()
        Dim Msg = ""
        ' No gamedat file exists yet, so the load returns False.
        Assert.False(GameFile.LoadGamedat_Binary(Msg))
        Using da As New Faction_DataAccess
            ' The deleted factions carry the abbreviations OLD and GONE. These come back below as
            ' the Before values in the activity log.
            da.Delete({New clsFaction With {.Id = 7, .Abreviation = "OLD"}, New clsFaction With {.Id = 9, .Abreviation = "GONE"}})
        End Using
        Using W As New BinaryWriter(File.Create(Sys.DStore.Config.Save_Game_Path & GameFile.GamedatFile))
            ' Layout: an Int32 count of 2, then for each faction an Int32 id and a string.
            ' BinaryWriter writes each string with a length prefix.
            W.Write(2) : W.Write(7) : W.Write("ABC") : W.Write(8) : W.Write("DEF")
        End Using
        Assert.True(GameFile.LoadGamedat_Binary(Msg))
        ' Factions 7 and 8 come from the file. Faction 9 is not in it, so its abbreviation is
        ' Nothing and is shown as "".
        Assert.Equal({"ABC", "DEF", ""}, {7, 8, 9}.Select(Function(i) If(Faction_DataAccess.GetEntity_s(i).Abreviation, "")))
        ' Three activity rows: 7 renamed from OLD to ABC, 8 new with an empty Before, and 9 gone
        ' with an empty After.
        Assert.Equal({"7 OLD ABC", "8  DEF", "9 GONE "}, FactionActivity_DataAccess.GetAll_s().Select(Function(x) String.Join(" ", x.Faction_ID, x.Before, x.After)).OrderBy(Function(x) x))

        ' Players 1 and 2 start plain, 3 starts banned, and 4 starts as a moderator. Each is
        ' checked against what the admin config makes of it.
        Sys.DStore.Player_Col.AddRange({New clsPlayer With {.Id = 1}, New clsPlayer With {.Id = 2}, New clsPlayer With {.Id = 3, .Baned = True}, New clsPlayer With {.Id = 4, .Role = ePlayerRole.Moderator}})
        ' There is no adminconfig.yaml under Saves yet, so the load returns False.
        Assert.False(GameFile.LoadAdminConfig_File())
        ' Id 1 is elevated with Permission 9. Id 2 is banned until a time in the future, and Id 3
        ' until a time in the past.
        File.WriteAllText(Game & "Saves/adminconfig.yaml", "Elevated:" & vbLf & "- Id: 1" & vbLf & "  Permission: 9" & vbLf & "Banned:" & vbLf &
                          "- Id: 2" & vbLf & "  Until: 2099-01-02T03:04:05" & vbLf & "- Id: 3" & vbLf & "  Until: 2000-01-01T00:00:00" & vbLf)
        Assert.True(GameFile.LoadAdminConfig_File())
        ' Permission 9 gives Admin. Player 4 is not listed, so the moderator role drops back to
        ' Player, and roles follow the file rather than the earlier state.
        Assert.Equal({ePlayerRole.Admin, ePlayerRole.Player, ePlayerRole.Player}, {Pl(1).Role, Pl(2).Role, Pl(4).Role})
        ' Player 3's ban has expired, so the flag is cleared. Player 1 is not in Banned and stays
        ' unbanned.
        Assert.Equal({False, True, False}, {Pl(1).Baned, Pl(2).Baned, Pl(3).Baned})
        Assert.Equal(New Date(2099, 1, 2, 3, 4, 5), Pl(2).BanedUntil)
    End Sub

    <Fact>
    Public Sub Templates_Blueprints_PlayfieldExport_XmlRoundTrip_Wipe()
        Directory.CreateDirectory(Sys.Pfad_Inventory)
        For Each Name In {"start.inv", "csur.inv"}
            File.WriteAllText(Sys.Pfad_Inventory & Name, "")
        Next
        ' Intersect keeps the order of InventoryTemplates, so "csur.inv" coming before "start.inv"
        ' shows that the list is sorted.
        Assert.Equal({"csur.inv", "start.inv"}, GameFile.InventoryTemplates().Intersect({"start.inv", "csur.inv"}))
        Assert.Empty(GameFile.GetBlueprints)
        ' The Blueprints folder is a sibling of the Players folder. Names come back without the
        ' .xml extension.
        Directory.CreateDirectory(Players & "../Blueprints")
        File.WriteAllText(Players & "../Blueprints/Tower.xml", "")
        Assert.Equal({"Tower"}, GameFile.GetBlueprints)

        Using da As New Playfield_DataAccess
            da.Add(New clsPlayfield With {.Name = "Alpha", .IsPlanet = True, .NS = -3}, True)
        End Using
        ' PlanetSize is set to 5 first. After the load, Name, IsPlanet and NS come from the export
        ' while PlanetSize keeps its 5; the list passed to FromXML names that property.
        Dim Export = Path.Combine(Folder, "pf.xml"), Pf As New clsPlayfield With {.PlanetSize = 5}
        Assert.True(clsPlayfield_XML.ColToXML(Export))
        XMLConverter.FromXML(XElement.Load(Export).Element("Playfield"), Pf, New List(Of String) From {"PlanetSize"})
        Assert.Equal({"Alpha", "True", "-3", "5"}, {Pf.Name, CStr(Pf.IsPlanet), CStr(Pf.NS), CStr(Pf.PlanetSize)})

        ' The first wipe removes the Players folder and returns True. The second has nothing left
        ' to remove and returns False.
        Assert.True(GameFile.WipeSaveGame())
        Assert.False(Directory.Exists(Players))
        Assert.False(GameFile.WipeSaveGame())
    End Sub

    <Fact>
    Public Sub PlayerEdits_KickEditUpload_LiveMoves_Ban_LastOwner_Restart()
        Dim Server As New GS.GameServer
        Dim GAnn As New GS.GsPlayer With {.SteamID = "76561", .EntityId = 101, .Playfield = "Alpha", .Online = True}
        Server.State.Players.AddRange({GAnn, New GS.GsPlayer With {.SteamID = "76562", .EntityId = 102, .Playfield = "Beta"}})
        Server.State.Structures.Add(New GS.GsStructure With {.Id = 5000, .Playfield = "Alpha", .FactionId = 7})
        ' Ports of 0 are passed to Start, and the config then takes the real ports from
        ' TelnetListenPort and ModListenPort.
        Server.Start(0, 0, "pw")
        With Sys.DStore.Config
            .Server_IP = "127.0.0.1" : .Telnet_Port = Server.TelnetListenPort : .Telnet_PW = "pw"
            .API_IP = "127.0.0.1" : .API_Port = Server.ModListenPort : .Mod_WaitForAnswerTimeout = 5
            .Backup_Path = Path.Combine(Folder, "Backup")
        End With
        Sys.TMD_Server = New TMD_ServerConnection
        Try
            Assert.True(Sys.Telnet_Con.Connect() AndAlso Sys.TMD_Server.Connect())
            Dim Ann As New clsPlayer With {.Id = 76561, .Private_ID = 101, .Online = True, .Playfield = "Alpha"}, B = Bob()
            Sys.DStore.Player_Col.AddRange({Ann, B})
            WriteFile(B)
            Using da As New Faction_DataAccess
                da.Add(New clsFaction With {.Id = 7, .Abreviation = "ABC"}, True)
            End Using

            Sys.DStore.Config.Sync_Type = eSyncType.Client ' a remote slave tool edits no file
            Assert.False(Player_Edit.ChangeFaction_Offline(B, 7))
            Sys.DStore.Config.Sync_Type = eSyncType.Off
            ' With sync Off the offline edit goes through. The file's Faction_ID becomes 7, and B
            ' takes the abbreviation ABC from the faction store.
            Assert.True(Player_Edit.ChangeFaction_Offline(B, 7))
            Assert.Equal({"7", "ABC"}, {CStr(ReadFile(76562).Faction_ID), B.Faction_Abrev})
            ' Offline warp: both the file and the in-memory player B get the new playfield, and
            ' the file gets the coordinates.
            Assert.True(Player_Edit.WarpTo(76562, "Gamma", 7, 8, 9))
            Assert.Equal({"Gamma", "7 / 8 / 9", "Gamma"}, {ReadFile(76562).Playfield, ReadFile(76562).Coordinates.ToText, B.Playfield})
            ' Two kicks of 76562 are expected by this point, after the faction change and the
            ' warp.
            WaitFor(Function() Server.State.Kicked.SequenceEqual({"76562", "76562"}))

            ' Online with Direct_Connect: moved live.
            Assert.True(Player_Edit.WarpTo(76561, "Delta", 1, 2, 3, True, "test"))
            ' The call passes 1, 2, 3 and the server reads Z = 1 and X = 3, so the first
            ' coordinate argument arrives as Z and the third as X.
            Assert.Equal({"Delta", "1", "3"}, {GAnn.Playfield, CStr(GAnn.Z), CStr(GAnn.X)})
            Ann.Forced_Playfield = "Omega"
            ' EmergencyWarp sends Ann to her Forced_Playfield, Omega, and clears the field
            ' afterwards. The wait is capped at 5000 ms.
            Player_Edit.EmergencyWarp(Ann).Wait(5000)
            Assert.Equal({"Omega", ""}, {GAnn.Playfield, Ann.Forced_Playfield})

            ' "2 Tage" sets a ban of two days. BanedUntil must fall within the last minute before
            ' Now + 2 days.
            Assert.True(Player_Edit.BanPlayer(76562, "2 Tage"))
            WaitFor(Function() Server.State.Banned.Contains("76562"))
            Assert.InRange(B.BanedUntil, Now.AddDays(2).AddMinutes(-1), Now.AddDays(2))

            ' No structure backup exists yet, so GetFolder returns "".
            Assert.Equal("", clsStructure_XML.GetFolder(5000))
            ' The newest backup holds the last owner.
            For Each T In {"2024-01-02_00-00-00", "2024-01-01_00-00-00_KeepLonger"}
                Dim E As New XElement("Entity")
                XMLConverter.IntoXML(New clsStructure With {.Owner_Typ = eOwnership.Privat, .Owner_ID = 102 + T.Length}, E)
                E.Save(Path.Combine(Directory.CreateDirectory(Sys.Path_Backup & "Structures/" & T & "/5000").FullName, "Entity.xml"))
            Next
            Assert.EndsWith("2024-01-02_00-00-00" & Path.DirectorySeparatorChar & "5000", clsStructure_XML.GetFolder(5000))
            ' The server ends with owner 121, so the last owner is taken from the folder that
            ' GetFolder picked, the one without the KeepLonger suffix.
            Assert.True(New clsStructure_Log_XML With {.Entity = New clsStructure_Log With {.ID = 5000, .New_Playfield = "Alpha"}}.SetToLastOwner(False))
            WaitFor(Function() Server.State.Structures(0).OwnerId = 121)

            ' Giving the player a restart deletes his player file.
            Assert.True(Player_Edit.GiveRestart_Async(B).Result)
            Assert.False(File.Exists(Players & "76562.bin"))
        Finally
            ' Cleanup runs even when an assertion fails: the console and mod connections close,
            ' then the server stops.
            Sys.Telnet_Con.Disconnect()
            Sys.TMD_Server.Dispose()
            Sys.TMD_Server = Nothing
            Server.Dispose()
        End Try
    End Sub
End Class
