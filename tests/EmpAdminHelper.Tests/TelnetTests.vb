Imports System.Net
Imports System.Net.Sockets
Imports Xunit
Imports GS = GameServer

''' <summary>The dedicated server's console (Telnet, its output parser, Sys.Connect/GetOnlinePlayer) against the stand-in on 127.0.0.1.</summary>
<Collection("Store")>
Public Class TelnetTests
    Inherits TempStore

    ''' <summary>A stand-in server (Ann online, Bob offline) and a tool set up for it, wired as the console window wires it.</summary>
    Private Class Rig
        Implements IDisposable
        ''' <summary>
        ''' Holds the players, factions, structures and playfields that the console commands act on.
        ''' </summary>
        Public ReadOnly Server As New GS.GameServer
        Public ReadOnly Ann As New GS.GsPlayer With {.SteamID = "76561", .EntityId = 101, .Name = "Ann", .Playfield = "Alpha", .Online = True}
        Public ReadOnly Bob As New GS.GsPlayer With {.SteamID = "76562", .EntityId = 102, .Name = "Bob", .Playfield = "Beta"}
        ''' <summary>
        ''' WithEvents on the shared Sys.Telnet_Con and Sys.IUIEvents lets the handlers below see
        ''' their events. Dispose sets both to Nothing to unhook them for the next test.
        ''' </summary>
        Public WithEvents Con As Telnet = Sys.Telnet_Con
        Public WithEvents Parser As Telnet_Ergebnis_Extraction
        Public WithEvents UI As UIEventInterface = Sys.IUIEvents
        ''' <summary>
        ''' BeforeConnects counts connect attempts, StatusChanges counts connection status updates,
        ''' and OnlineAsked counts requests for the online players.
        ''' </summary>
        Public BeforeConnects, StatusChanges, OnlineAsked As Integer

        Public Sub New()
            ' Each rig gets a new DataStore, so players and config from one test do not reach the
            ' next.
            Sys.DStore = New DataStore
            Server.State.Players.AddRange({Ann, Bob})
            Server.State.Factions.Add(New GS.GsFaction With {.Id = 7, .Abbrev = "ABC"})
            Server.State.Structures.Add(New GS.GsStructure With {.Id = 5000, .Playfield = "Alpha"})
            Server.State.Playfields.AddRange({"Alpha", "Beta"})
            ' The Telnet port in the config is read from TelnetListenPort after Start, so it
            ' matches whatever port the server listens on.
            Server.Start(0, 0, "pw")
            With Sys.DStore.Config
                .Server_IP = "127.0.0.1"
                .Telnet_Port = Server.TelnetListenPort
                .Telnet_PW = "pw"
            End With
        End Sub

        ' As ctlServerConsole: a parser unless Direct_Connect, output to it, player state to DStore.
        Private Sub OnBeforeConnect() Handles Con.BeforeConnect
            BeforeConnects += 1
            ' The parser is made once, on the first attempt. With Direct_Connect set there is no
            ' parser, and OnData drops the console output.
            If Parser Is Nothing AndAlso Not Sys.DStore.Config.Direct_Connect Then Parser = New Telnet_Ergebnis_Extraction
        End Sub
        Private Sub OnData(Data As String) Handles Con.Recieve_Data
            If Parser IsNot Nothing Then Parser.SetErgebnis(Data)
        End Sub
        ''' <summary>
        ''' Copies one parsed change into DStore. Player_Col holds every known player and
        ''' OnlinePlayer_Col the online ones.
        ''' </summary>
        Private Sub OnSetPlayer(SteamID As Long, Online As Boolean, Playfield As String, LogAction As ePlayfieldLogAction, OnlineCount As Integer, Name As String) Handles Parser.SetPlayer
            ' Takes the same lock as Online(), so a test never reads OnlinePlayer_Col while it is
            ' being changed.
            SyncLock Sys.DStore
                Dim P = Sys.DStore.Player_Col.Find_SteamID(SteamID)
                Dim OP = Sys.DStore.OnlinePlayer_Col.Find_SteamID(SteamID)
                P.Online = Online
                ' An empty playfield leaves the last known one in place.
                If Playfield <> "" Then P.Playfield = Playfield
                ' Going offline removes the online entry. Coming online refreshes it from the
                ' player through CopyFrom.
                If Not Online Then Sys.DStore.OnlinePlayer_Col.Remove(OP) Else OP.CopyFrom(P, True)
                ' Adds the entry only when its ID is nonzero and it is not already listed, so a
                ' repeated login does not make a duplicate.
                If Online AndAlso OP.ID <> 0 AndAlso Not Sys.DStore.OnlinePlayer_Col.Contains(OP) Then Sys.DStore.OnlinePlayer_Col.Add(OP)
            End SyncLock
        End Sub
        Private Sub OnStatus() Handles UI.evUpdateStatusConnection
            StatusChanges += 1
        End Sub
        Private Sub OnGetOnline() Handles UI.evGetOnlinePlayer
            OnlineAsked += 1
        End Sub

        ''' <summary>
        ''' The names come sorted, so the tests can compare them with SequenceEqual whatever order
        ''' the logins arrived in.
        ''' </summary>
        Public Function Online() As String()
            SyncLock Sys.DStore
                Return Sys.DStore.OnlinePlayer_Col.Select(Function(x) x.Name).OrderBy(Function(x) x).ToArray()
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Con.Disconnect()
            Con = Nothing ' detaches from the shared Sys.Telnet_Con / IUIEvents
            UI = Nothing
            Parser = Nothing
            Server.Dispose()
            Sys.DStore.Dispose()
            Sys.DStore = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Polls every 20 ms for up to five seconds, then asserts once more. A condition that never
    ''' holds fails the test instead of hanging it.
    ''' </summary>
    Private Shared Sub WaitFor(Condition As Func(Of Boolean))
        Dim Until = Now.AddSeconds(5)
        While Not Condition() AndAlso Now < Until
            Threading.Thread.Sleep(20)
        End While
        Assert.True(Condition())
    End Sub

    <Fact>
    Public Sub Connect_RightPassword_LogsIn_WrongOrNoServer_Refused()
        Using R As New Rig
            Sys.DStore.Config.Server_IP = "127.0.0.1"
            Sys.DStore.Config.Telnet_PW = "wrong"
            ' With the wrong password Connect returns False and leaves no connection. Send_Command
            ' then refuses as well.
            Assert.False(R.Con.Connect())
            Assert.False(R.Con.IsConnected)
            Assert.False(R.Con.Send_Command("players"))

            ' Overwrite_Telnet_IP wins over Server_IP.
            Sys.DStore.Config.Telnet_PW = "pw"
            ' A host under the reserved .invalid domain cannot resolve, so this connection can
            ' only succeed through Overwrite_Telnet_IP.
            Sys.DStore.Config.Server_IP = "no-such-host.invalid"
            Sys.DStore.Config.Overwrite_Telnet_IP = "127.0.0.1"
            Sys.Connect()
            Assert.True(R.Con.IsConnected)
            ' The refused Connect and Sys.Connect each raised BeforeConnect once.
            Assert.Equal(2, R.BeforeConnects)
            Assert.True(R.Server.WaitForConsole())

            ' The server going away ends the connection.
            R.Server.Dispose()
            ' After the server is disposed, the test expects the connection to close and two
            ' status updates in all.
            WaitFor(Function() Not R.Con.IsConnected AndAlso R.StatusChanges = 2)
        End Using
    End Sub

    <Fact>
    Public Sub KickBanChat_ReachTheServer()
        Using R As New Rig
            ' A one-second wait lets the timing check below see Player_KickAndWait's delay, with
            ' 100 ms of slack.
            Sys.DStore.Config.Kick_WaitSeconds = 1
            Assert.True(R.Con.Connect())
            ' Id holds the value the server kicks by, and Private_ID holds the entity id that
            ' player chat is addressed to (player 101).
            Dim Ann As New clsPlayer With {.Id = 76561, .Private_ID = 101, .Faction_ID = 7, .Online = True}
            Dim Watch = Diagnostics.Stopwatch.StartNew()
            Assert.True(R.Con.Player_KickAndWait(Ann, "edit"))
            Assert.True(Watch.ElapsedMilliseconds >= 900)
            Assert.True(Player_Edit.BanPlayer(76562, "1 day"))
            R.Con.Chat(Ann, "it's me", "Admin", False, eIngameMessagePrio.high, False, "Eve: ")
            R.Con.Chat(Ann, "team", , True, eIngameMessagePrio.medium, False)
            ' Nothing as the player sends the message to everyone; in the expected line the
            ' recipient and the sender are empty.
            R.Con.Chat(Nothing, "all")
            WaitFor(Function() R.Server.State.Chat.Count = 3)
            With R.Server.State
                Assert.Equal({"76561"}, .Kicked)
                Assert.False(R.Ann.Online)
                Assert.Equal({"76562"}, .Banned)
                ' Each expected string joins Target, Recipient, Prio, Sender and Text. Empty
                ' fields show as double spaces, and the prefix "Eve: " goes in front of the text.
                Assert.Equal({"player 101 high Admin Eve: it's me", "faction 7 medium  team", "all  chatMessage  all"},
                             .Chat.Select(Function(c) String.Join(" ", c.Target, c.Recipient, c.Prio, c.Sender, c.Text)))
            End With
            ' The kick and the ban each leave a player log row with their reason.
            Assert.Equal({"76561 Kick edit", "76562 Ban 1 day"}, Player_Log_DataAccess.GetAll_s().Select(Function(x) String.Join(" ", x.Player_ID, x.Type, x.Text)))
        End Using
    End Sub

    <Fact>
    Public Sub ModerationFactionAndPlayfieldCommands_ChangeTheServer()
        Using R As New Rig
            Assert.True(R.Con.Connect())
            ' UnBan_Player(1) names no known player, yet it still counts among the eight commands
            ' expected below.
            R.Con.UnBan_Player(1)
            R.Con.Mute_Player(76562, "1 h")
            R.Con.Change_Player_Role(76562, ePlayerRole.Moderator)
            R.Con.Change_Faction_Player("ABC", 102, eFactionChange.Allow)
            R.Con.Change_Faction_Structure("ABC", 5000, "Alpha")
            R.Con.Change_Faction_Structure_Private(101, 5000, "Alpha")
            R.Con.Unload_Playfield("Beta", 1)
            R.Con.Kick_All("bye")
            ' One server command for each of the eight calls above.
            WaitFor(Function() R.Server.State.Commands.Count = 8)
            Assert.Equal({"76562"}, R.Server.State.Muted)
            ' Faction "ABC" resolves to faction 7 on the server.
            Assert.Equal({"Moderator", "7"}, {R.Bob.Role, CStr(R.Bob.FactionId)})
            ' Change_Faction_Structure set faction 7 from "ABC", and the private change set owner
            ' 101.
            Assert.Equal({7, 101}, {R.Server.State.Structures(0).FactionId, R.Server.State.Structures(0).OwnerId})
            ' Unloading Beta leaves only Alpha.
            Assert.Equal({"Alpha"}, R.Server.State.Playfields)
            ' Kick_All also took Ann offline.
            Assert.False(R.Ann.Online)
            R.Con.UnMute_Player(76562)
            WaitFor(Function() R.Server.State.Muted.Count = 0)
        End Using
    End Sub

    <Fact>
    Public Sub ConsoleOutput_ChangesOnlinePlayers()
        Using R As New Rig
            Sys.DStore.Player_Col.Add(New clsPlayer With {.Id = 76561, .Name = "Ann"})
            Sys.DStore.Player_Col.Add(New clsPlayer With {.Id = 76562, .Name = "Bob"})
            ' Cid is marked online in the store but is not on the server, so the refresh below
            ' must clear him.
            Sys.DStore.Player_Col.Add(New clsPlayer With {.Id = 76563, .Name = "Cid", .Online = True}) ' stale: not on the server
            Sys.Connect()
            ' Raises evGetOnlinePlayer once, and the server's answer flows through the parser and
            ' OnSetPlayer.
            Sys.GetOnlinePlayer()
            Assert.Equal(1, R.OnlineAsked)
            ' Player_Col(2) is Cid, whose stale online flag must be cleared.
            WaitFor(Function() R.Online().SequenceEqual({"Ann"}) AndAlso Not Sys.DStore.Player_Col(2).Online)

            R.Server.ConsoleLogin(R.Bob)
            R.Server.ConsoleLogout(R.Ann)
            R.Server.ConsoleChangePlayfield(R.Bob, "Gamma")
            ' Player_Col(1) is Bob, who moved from Beta to Gamma.
            WaitFor(Function() R.Online().SequenceEqual({"Bob"}) AndAlso Sys.DStore.Player_Col(1).Playfield = "Gamma")
            Assert.False(Sys.DStore.Player_Col(0).Online)
            ' Each change of Bob's is recorded with its before and after values: first online,
            ' then playfield.
            Assert.Equal({"Online False True", "Playfield Beta Gamma"}, PlayerActivity_DataAccess.GetID_s(76562).Select(Function(x) String.Join(" ", x.Activity, x.Before, x.After)))
        End Using
    End Sub

    <Fact>
    Public Sub Parser_Flood_DuplicateProcess_EmergencyWarp()
        Using R As New Rig
            Dim P As New Telnet_Ergebnis_Extraction
            Dim Restarts, Dups As New List(Of String)
            Dim Warps As New List(Of clsPlayer)
            AddHandler P.ServerRestart, Sub(m) Restarts.Add(m)
            AddHandler P.SetDuplicate_Process, Sub(m) Dups.Add(m)
            AddHandler P.EmergencyWarp, Sub(pl) Warps.Add(pl)
            With Sys.DStore.Config
                .Telnet_Flood_Amount = 3
                ' Three lines reach Telnet_Flood_Amount 3.
                P.SetErgebnis("x" & vbLf & "x" & vbLf & "x")
                Assert.Empty(Restarts)                 ' counted, but no restart without TelnetFloodRestart
                .TelnetFloodRestart = True
                P.ClearTelnetFlood()
                ' ClearTelnetFlood resets the count. Four CRLF lines then pass the limit with
                ' TelnetFloodRestart on, and ServerRestart is raised.
                P.SetErgebnis("x" & vbCrLf & "x" & vbCrLf & "x" & vbCrLf & "x")
                Assert.Single(Restarts)                ' once until cleared

                ' Two processes on the same playfield raise SetDuplicate_Process with that name.
                ' The report of zero processes that follows raises it with an empty name.
                P.SetErgebnis("Playfield processes: 2" & vbLf & "Process: 1 'Alpha' 9" & vbLf & "Process: 2 'Alpha' 9")
                P.SetErgebnis("Playfield processes: 0")
                Assert.Equal({"Alpha", ""}, Dups)

                Dim Ann As New clsPlayer With {.Id = 76561}
                Sys.DStore.Player_Col.Add(Ann)
                ' With only ActivateEmergencyWarp set, Ann's first login does not warp.
                ' ActivateEmergencyWarpOnLogin is also needed, and the unknown id 99 finds no
                ' player to warp.
                .ActivateEmergencyWarp = True
                P.SetErgebnis("Login: 76561 'Ann'")
                .ActivateEmergencyWarpOnLogin = True
                P.SetErgebnis("Login: 99 'unknown'")
                P.SetErgebnis("Login: 76561 'Ann'")
                Assert.Same(Ann, Warps.Single())
            End With
        End Using
    End Sub
End Class
