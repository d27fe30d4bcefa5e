Imports System.IO
Imports EmpAdminHelper.Sync
Imports Xunit
Imports E = EmpAdminHelper.eTranslation_Entry
Imports GS = GameServer

''' <summary>
''' The chat bot end to end: a player's chat line goes in at the stand-in server (127.0.0.1), the reply, dialog or action
''' comes out there. The commands are built from the Chr() expressions of the bot's code.
''' </summary>
<Collection("Store")>
Public Class ChatBotTests
    Inherits TempStore
    Implements IDisposable

    ''' <summary>
    ''' The commands are kept as Chr() expressions, as the bot builds them: C is the prefix that
    ''' every other command extends, CSW is used by the cross-server warp test, and Probe is the
    ''' admin option registered in the constructor.
    ''' </summary>
    Private Shared ReadOnly C As String = Chr(47) & Chr(99)
    Private Shared ReadOnly CSW As String = Chr(47) & Chr(67) & Chr(83) & Chr(87)
    Private Shared ReadOnly Probe As String = C & Chr(120)

    Private ReadOnly Server As New GS.GameServer
    ''' <summary>
    ''' GsAnn is the server's record and Ann the tool's record of one player: SteamID 76561 matches
    ''' Id and EntityId 101 matches Private_ID. Faction 7 is set only on the tool side.
    ''' </summary>
    Private ReadOnly GsAnn As New GS.GsPlayer With {.SteamID = "76561", .EntityId = 101, .Name = "Ann", .Playfield = "Alpha", .Online = True}
    Private ReadOnly Ann As New clsPlayer With {.Id = 76561, .Private_ID = 101, .Name = "Ann", .Playfield = "Alpha", .Online = True, .Faction_ID = 7}
    Private ReadOnly Bot As ChatBot

    ''' <summary>Ann (101, faction 7) and Bob (102) online; console and mod port connected; the bot runs and answers.</summary>
    Public Sub New()
        Sys.DStore = New DataStore
        Server.State.Players.AddRange({GsAnn, New GS.GsPlayer With {.SteamID = "76562", .EntityId = 102, .Name = "Bob", .Playfield = "Beta", .Online = True}})
        ' Ports 0 are passed, and the ports actually used are read back from TelnetListenPort and
        ' ModListenPort, so no test fixes a port number.
        Server.Start(0, 0, "pw")
        With Sys.DStore.Config
            .Server_IP = "127.0.0.1" : .Telnet_Port = Server.TelnetListenPort : .Telnet_PW = "pw"
            .API_IP = "127.0.0.1" : .API_Port = Server.ModListenPort : .Mod_WaitForAnswerTimeout = 5 : .ChatBotOn = True
        End With
        Sys.DStore.Player_Col.AddRange({Ann, New clsPlayer With {.Id = 76562, .Private_ID = 102, .Name = "Bob", .Playfield = "Beta", .Online = True}})
        ' This active option answers "ready"; the constructor uses it to find out when the bot's
        ' worker is taking chat.
        Sys.DStore.ChatBotOption_Col.Add(New clsChatBotOption With {.Comand = Probe, .Info = "probe info", .Answer = "ready", .Active = True})
        ' The console and mod connections are both checked as open before the bot is created.
        Assert.True(Sys.Telnet_Con.Connect())
        Sys.TMD_Server = New TMD_ServerConnection
        Assert.True(Sys.TMD_Server.Connect())
        Bot = New ChatBot
        ' The worker takes the chat once it has started: the admin's probe command is answered then.
        For i = 1 To 50
            ' The probe is resent about every 200 ms, up to 50 times. If it is never answered the
            ' loop ends quietly, and the test then fails on its own waits.
            Say(Probe)
            If Waited(Function() ToPlayer().Contains("ready"), 200) Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Teardown runs in reverse order of setup: the bot first, then both connections, the server
    ''' and the store, and last the base TempStore cleanup.
    ''' </summary>
    Private Sub StopAll() Implements IDisposable.Dispose
        Bot.Dispose()
        Sys.Telnet_Con.Disconnect()
        Sys.TMD_Server.Dispose()
        Sys.TMD_Server = Nothing
        Server.Dispose()
        Sys.DStore.Dispose()
        MyBase.Dispose()
    End Sub

    Private Sub Say(Text As String)
        ' Every line is chatted by entity 101 on SendChat's default channel.
        Server.SendChat(101, Text)
    End Sub

    ''' <summary>Reads the stand-in's state under its lock.</summary>
    Private Function Locked(Of TResult)(Read As Func(Of TResult)) As TResult
        SyncLock Server.State.SyncRoot
            Return Read()
        End SyncLock
    End Function

    ''' <summary>The chat lines the tool sent to the player (entity id) alone, or to a faction (Target "faction").</summary>
    Private Function ToPlayer(Optional Id As String = "101", Optional Target As String = "player") As List(Of String)
        ' Recipient is compared as a string: an entity id for "player" lines, a faction id such as
        ' "7" for "faction" lines.
        Return Locked(Function() Server.State.Chat.Where(Function(x) x.Target = Target AndAlso x.Recipient = Id).Select(Function(x) x.Text).ToList())
    End Function

    Private Function Dialogs() As List(Of String)
        ' Each single-player dialog request's payload is decoded as a ModDialog and its body text
        ' kept; the request order is kept, so Last() is the newest dialog.
        Return Locked(Function() Server.ModRequests.Where(Function(x) x.Cmd = SCmd.Request_ShowDialog_SinglePlayer).Select(Function(x) x.GetData(Of ModDialog)().Config.BodyText).ToList())
    End Function

    Private Function Has(Id As Integer) As Boolean
        Return Locked(Function() Server.State.Structures.Any(Function(x) x.Id = Id))
    End Function

    Private Shared Function T(Key As eTranslation_Entry) As String
        Return Sys.GetTranslation(Key)
    End Function

    Private Shared Function Waited(Condition As Func(Of Boolean), Optional Milliseconds As Integer = 5000) As Boolean
        ' This polls every 20 ms until a Now-based deadline; the final Condition() is evaluated
        ' once more, so a success just after the deadline still counts.
        Dim Until = Now.AddMilliseconds(Milliseconds)
        While Not Condition() AndAlso Now < Until
            Threading.Thread.Sleep(20)
        End While
        Return Condition()
    End Function

    Private Shared Sub WaitFor(Condition As Func(Of Boolean))
        Assert.True(Waited(Condition))
    End Sub

    Private Sub Expect(Text As String)
        WaitFor(Function() ToPlayer().Contains(Text))
    End Sub

    ''' <summary>A structure of Ann in the Struct store and on the server, at NS 10 / Height 20 / EW 30.</summary>
    Private Sub AddStructure(Id As Integer, Playfield As String, Typ As eStruct_Type)
        ' The structure is stored on the tool side as privately owned by 101 and on the server
        ' side with OwnerId 101. The go-home test expects EW 30 on X, Height 20 on Y and NS 10 on
        ' Z.
        Using da As New Structure_DataAccess
            da.Add(New clsStructure With {.Id = Id, .Name = "S" & Id, .Playfield = Playfield, .Typ = Typ, .Aktiv = True, .Owner_Typ = eOwnership.Privat, .Owner_ID = 101}, True)
        End Using
        SyncLock Server.State.SyncRoot
            Server.State.Structures.Add(New GS.GsStructure With {.Id = Id, .Playfield = Playfield, .OwnerId = 101})
            Server.StructurePositions(Id) = New ModEntityPos With {.Id = Id, .NS = 10, .Height = 20, .EW = 30}
        End SyncLock
    End Sub

    ''' <summary>
    ''' The bare prefix gives a dialog holding the command header and the admin probe's info; an
    ''' unknown suffix gets the command error line.
    ''' </summary>
    <Fact>
    Public Sub Help_ListsCommandsAndAdminOptions_MistypedCommandGetsError()
        Say(C)
        WaitFor(Function() Dialogs().Any(Function(x) x.Contains(T(E.Chatbot_CB_Commands_Header)) AndAlso x.Contains("probe info")))
        Say(C & Chr(121) & Chr(122))
        Expect(T(E.Chatbot_Command_Error))
    End Sub

    <Fact>
    Public Sub Time_And_Info()
        ' Only the fixed leading text of the reply is matched, since the time itself changes.
        Say(C & Chr(116))
        WaitFor(Function() ToPlayer().Any(Function(x) x.StartsWith(Chr(84) & Chr(105) & Chr(109) & Chr(101) & Chr(58))))
        Say(C & Chr(105))
        ' The info dialog must show the player's entity id 101.
        WaitFor(Function() Dialogs().Any(Function(x) x.Contains(T(E.Chatbot_CB_Info_Header)) AndAlso x.Contains("101")))
    End Sub

    <Fact>
    Public Sub Queue_ListsWaitingCommand_CancelYesEmptiesIt()
        AddStructure(5000, "Alpha", eStruct_Type.CV)
        Sys.DStore.Config.Activate_GoToShipOnPVP = True
        ' A 60-second delay keeps the go-to-ship command waiting long enough to be listed and then
        ' cancelled.
        Sys.DStore.Config.CbGoToShip_DelayBeforeExecutionInSeconds = 60
        Say(C & Chr(113))
        Expect(T(E.Chatbot_CB_CQUE_Empty))
        Say(C & Chr(115) & Chr(116) & Chr(115) & " 5000")
        Expect(T(E.Chatbot_CB_GoToShip_Wait))
        Say(C & Chr(113))
        WaitFor(Function() ToPlayer().Any(Function(x) x.StartsWith(T(E.Chatbot_CB_CQUE_YourList)) AndAlso x.Contains(Sys.GetEnumDescription(eChatBotDoComand.GoTo_Ship))))
        ' The cancel question is answered in advance with button 0, which here confirms; the
        ' destroy test shows that 1 cancels.
        Server.DialogAnswers(101) = 0
        Say(C & Chr(97))
        Expect(T(E.Chatbot_Canceled))
        Assert.Contains(T(E.Chatbot_CB_Cancel_Question), Dialogs().Last())
        ' Ann is the same instance that sits in Player_Col, so the bot's change to her to-do list
        ' is seen here.
        Assert.Empty(Ann.Chatbot_TodoList)
    End Sub

    <Fact>
    Public Sub Whisper_ReachesOtherPlayer_FactionMessageReachesFaction()
        ' The whisper names the target player as "Bob", and the line must reach entity 102.
        Say(C & Chr(119) & Chr(32) & "Bob hello there")
        WaitFor(Function() ToPlayer("102").Any(Function(x) x.StartsWith(T(E.Chatbot_CB_W_From)) AndAlso x.EndsWith("hello there")))
        Say(C & Chr(102) & Chr(109) & Chr(32) & "hi all")
        ' The faction message goes to faction 7, taken from the tool-side Faction_ID of player
        ' 101.
        WaitFor(Function() ToPlayer("7", "faction").Contains("hi all"))
        Using da As New Faction_DataAccess
            ' Faction 8 is known only by its abbreviation, which the next command uses to address
            ' it.
            da.Add(New clsFaction With {.Id = 8, .Abreviation = "XYZ"}, True)
        End Using
        Say(C & Chr(102) & Chr(119) & Chr(32) & "XYZ hi there")
        WaitFor(Function() ToPlayer("8", "faction").Contains("hi there"))
    End Sub

    <Fact>
    Public Sub SetHome_ThenGoHomeAfterDeath_MovesPlayerToIt()
        Sys.DStore.Config.Activate_CBGoHome = True
        AddStructure(8000, "Alpha", eStruct_Type.Base)
        ' Structure 8000 is set as home, and the tool keeps its id in Home_Structure as a Long.
        Say(C & Chr(115) & Chr(104) & " 8000")
        Expect(T(E.Chatbot_CB_SetHome_Completed))
        Assert.Equal(8000L, Ann.Home_Structure)
        ' A death time is set so that go-home applies; the player must then stand at the
        ' structure's position.
        Ann.Last_Death = Now
        Say(C & Chr(103) & Chr(104))
        WaitFor(Function() GsAnn.X = 30 AndAlso GsAnn.Y = 20 AndAlso GsAnn.Z = 10)
    End Sub

    <Fact>
    Public Sub WarpRescue_BringsShipFromOtherSideOfLastWarp()
        Sys.DStore.Config.Activate_WarpRescue = True
        ' Ann warps from Space to Alpha and logs in again, as the server reports it.
        For Each Pf In {"Space", "Alpha"}
            GsAnn.Playfield = Pf
            Server.SendPlayerEvent(SCmd.Event_Player_ChangedPlayfield, GsAnn)
        Next
        Server.SendPlayerEvent(SCmd.Event_Player_Disconnected, GsAnn)
        Server.SendPlayerEvent(SCmd.Event_Player_Connected, GsAnn)
        ' Four activity rows are expected (two playfield changes, a disconnect and a connect);
        ' waiting for them makes sure the tool has handled the events before the rescue.
        WaitFor(Function() PlayerActivity_DataAccess.GetID_s(76561).Count = 4)
        ' The ship is left in Space, on the other side of the last warp; after the rescue its
        ' playfield must be Alpha.
        AddStructure(7000, "Space", eStruct_Type.CV)
        Say(C & Chr(119) & Chr(114) & " 7000")
        Expect(T(E.Chatbot_CB_WarpRescue_Completed))
        WaitFor(Function() Locked(Function() Server.State.Structures.Single(Function(x) x.Id = 7000).Playfield) = "Alpha")
        WaitFor(Function() Player_Log_DataAccess.GetID_s(76561).Any(Function(x) x.Type = ePlayerLog_Type.WarpRescue))
    End Sub

    <Fact>
    Public Sub Destroy_NoCancels_YesDestroys()
        AddStructure(6000, "Alpha", eStruct_Type.CV)
        Dim Destroy = C & Chr(100) & Chr(101) & Chr(115) & Chr(116) & Chr(114) & " 6000"
        ' The first try is answered with 1 and is cancelled, so the ship stays; the second is
        ' answered with 0 and removes it.
        Server.DialogAnswers(101) = 1
        Say(Destroy)
        Expect(T(E.Chatbot_Canceled))
        Assert.True(Has(6000))
        Server.DialogAnswers(101) = 0
        Say(Destroy)
        WaitFor(Function() Not Has(6000))
        Assert.Contains(T(E.Chatbot_CB_Destroy_OkQuestion), Dialogs().Last())
    End Sub

    <Fact>
    Public Sub Survival_OffWithoutKit_ElseGivenOnce()
        Dim Survival = C & Chr(115) & Chr(117)
        ' The kit template file lives in Pfad_Inventory; it is deleted first so that the command
        ' reports the feature as off.
        Dim Template = Sys.Pfad_Inventory & Chr(99) & Chr(115) & Chr(117) & Chr(114) & Chr(46) & Chr(105) & Chr(110) & Chr(118)
        Directory.CreateDirectory(Sys.Pfad_Inventory)
        Try
            File.Delete(Template)
            Say(Survival)
            Expect(T(E.Chatbot_CB_Survival_Off))
            ' The template holds one item: slot 1, item 4, count 9.
            File.WriteAllText(Template, "<Items>" & (New clsInventar With {.Platz = 1, .Item_ID = 4, .Menge = 9}).ToXML.ToString() & "</Items>")
            Sys.DStore.Config.Survival_Money = 100
            Say(Survival)
            Expect(T(E.Chatbot_CB_Survival_Completed))
            ' Bonus_Given keeps year 1900 until a kit is given; the wait also needs the server to
            ' hold an inventory for entity 101.
            WaitFor(Function() Ann.Bonus_Given.Year <> 1900 AndAlso Locked(Function() Server.Inventories.ContainsKey(101)))
            Assert.Equal(9, Locked(Function() Server.Inventories(101).Single(Function(x) x.Id = 4).Count))
            WaitFor(Function() Locked(Function() GsAnn.Credits) = 100)
            Say(Survival)
            ' A third call after a kit was given is refused.
            Expect(T(E.Chatbot_CB_Survival_GotItAlready))

            ' Without the mod connection: into Bob's file (slot 1 taken, so slot 2), with the money.
            Dim Game = Path.Combine(Folder, "Game") & Path.DirectorySeparatorChar
            Directory.CreateDirectory(Game)
            ' An empty dedicated YAML file gives Game_Path and Dedicated a readable file for the
            ' path that runs without the mod connection.
            WELLEVAN.DedicatedYamlData.Serialize(Game & "d.yaml", New WELLEVAN.DedicatedYamlData())
            Sys.DStore.Config.Game_Path = Game : Sys.DStore.Config.Dedicated = "d.yaml"
            Directory.CreateDirectory(Sys.Pfad_Player)
            Dim Bob = Sys.DStore.Player_Col.Find_SteamID(76562), Msg = ""
            Bob.Inventar_Col.Add(New clsInventar With {.Platz = 1, .Item_ID = 10, .Menge = 2})
            Dim Bin As New clsBinary_File(New FileInfo(Sys.Pfad_Player & "76562.bin"))
            Bob.ToBinary(Bin)
            Assert.True(Bin.Write_Datei(Msg), Msg)
            Bot.Doing(Bob, eChatBotDoComand.Full_Survival, True, "", "")
            WaitFor(Function() Bob.Bonus_Given.Year <> 1900)
            Assert.True(Bin.Read_Datei(Msg), Msg)
            Dim FromFile As New clsPlayer
            FromFile.FromBinary(Bin, False)
            ' The kit item is written into slot 2 because slot 1 already holds item 10; the list
            ' is sorted before it is compared.
            Assert.Equal({"1:10x2", "2:4x9"}, FromFile.Inventar_Col.Select(Function(x) x.Platz & ":" & x.Item_ID & "x" & x.Menge).OrderBy(Function(x) x))
            ' Credits are read through Bin's non-public indexed "Value" property by reflection,
            ' and the value is a Double.
            Assert.Equal(100.0, Bin.GetType().GetProperty("Value", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Bin, {eSp_Aufbau.Credits}))
        Finally
            ' The template is removed even when an assertion fails, so it cannot reach other tests
            ' that use Pfad_Inventory.
            File.Delete(Template)
        End Try
    End Sub

    <Fact>
    Public Sub CrossServerWarp_ShiplessYes_SendsPlayerAway()
        Dim InPath = Path.Combine(Folder, "In")
        Using da As New CrossServer_Config_DataAccess
            ' Destination "Far" leaves from Alpha, the player's playfield, and writes its transfer
            ' file into InPath inside the test folder.
            da.Add(New clsCrossServer_Config With {.Warp_Name = "Far", .IsActive = True, .PF_Out = "Alpha", .PF_In = "Gate", .InPath = InPath}, True)
        End Using
        Server.DialogAnswers(101) = 0
        Say(CSW & " Far " & Chr(47) & Chr(83) & Chr(76))
        ' The warp ends with a kick by SteamID "76561" and exactly one file in InPath.
        WaitFor(Function() Locked(Function() Server.State.Kicked.Contains("76561")))
        Assert.Single(Directory.GetFiles(InPath))
        Assert.Contains(T(E.Chatbot_CSW_ReadyToWarpQuestion), Dialogs().Last())
        Say(CSW & Chr(120)) ' neither list nor start, and no warp waits
        Expect(T(E.Chatbot_Command_Error))
    End Sub

    <Fact>
    Public Sub IntensiveCommand_WaitsBetweenUses()
        ' Intensive commands may run once every 60 seconds, so a second use right away must be
        ' refused.
        Sys.DStore.Config.AllowIntensiveChatbotCommandsEachSeconds = 60
        Dim NextRestarts = C & Chr(110) & Chr(114)
        Say(NextRestarts)
        WaitFor(Function() Dialogs().Count = 1)
        Say(NextRestarts)
        Expect(T(E.Chatbot_CB_WaitBetweenCommands))
        ' The refused second use opened no second dialog.
        Assert.Single(Dialogs())
    End Sub

    <Fact>
    Public Sub InfoMessages_FormatLines_AndWrapLists()
        ' Only "Head" has the header flag set; the last entry has neither a command nor a syntax.
        Dim Text = clsChatInfoMessage.GetOutputMessagesFromList("top", New List(Of clsChatInfoMessage) From {
            New clsChatInfoMessage("Head", "", "", True), New clsChatInfoMessage("cmd", "cmd x", "does", False), New clsChatInfoMessage("", "", "more", False)})
        ' The title comes first, then the header on its own line, then "command syntax: text"; an
        ' entry with no command prints only its text.
        Assert.Equal("top" & vbLf & "Head" & vbLf & "cmd cmd x: does" & vbLf & "more", Text)
        ' Commas, semicolons and CRLF all separate items; the items are joined with ", " and a
        ' line break follows every 2 items.
        Assert.Equal("a, b" & vbLf & "c, d" & vbLf & "e", clsChatInfoMessage.AddNewLineEveryFewPoints("a,b;c" & vbCrLf & "d, e", 2))
    End Sub
End Class
