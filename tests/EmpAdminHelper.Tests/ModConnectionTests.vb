Imports System.Xml.Linq
Imports EmpAdminHelper.Sync
Imports Xunit
Imports GS = GameServer

''' <summary>The connection to the server-side mod, against the stand-in server on 127.0.0.1.</summary>
<Collection("Store")>
Public Class ModConnectionTests
    Inherits TempStore

    ''' <summary>A stand-in server with one player (entity 101, at X 3 / Y 2 / Z 1 on Alpha) and a connected tool.</summary>
    Private Class Rig
        Implements IDisposable
        Public ReadOnly Server As New GS.GameServer
        Public ReadOnly Tmd As New TMD_ServerConnection
        Public ReadOnly Ann As New GS.GsPlayer With {.SteamID = "76561", .EntityId = 101, .Name = "Ann", .Playfield = "Alpha", .X = 3, .Y = 2, .Z = 1}

        ''' <summary>
        ''' The order matters. The store must exist before its config is written. The server must be
        ''' started before ModListenPort is read. Connect then needs API_IP and API_Port.
        ''' </summary>
        Public Sub New()
            Sys.DStore = New DataStore
            Server.State.Players.Add(Ann)
            Server.Start(0, 0, "pw") ' port 0: free ports chosen by the system
            Sys.DStore.Config.API_IP = "127.0.0.1"
            Sys.DStore.Config.API_Port = Server.ModListenPort
            Sys.DStore.Config.Mod_WaitForAnswerTimeout = 5
            Assert.True(Tmd.Connect())
            ' Waiting until the server has the mod client means no request or event in a test is
            ' sent before both sides are linked.
            Assert.True(Server.WaitForModClient())
        End Sub

        ''' <summary>
        ''' Tears down in reverse order of setup: the connection, then the server, then the shared
        ''' store, which is cleared for the next test.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Tmd.Dispose()
            Server.Dispose()
            Sys.DStore.Dispose()
            Sys.DStore = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Mod answers and events are handled away from the test thread, so the test polls every 20 ms
    ''' for up to 5 s. It then asserts the condition once more, so a timeout fails the test instead
    ''' of passing silently.
    ''' </summary>
    Private Shared Sub WaitFor(Condition As Func(Of Boolean))
        Dim Until = Now.AddSeconds(5)
        While Not Condition() AndAlso Now < Until
            Threading.Thread.Sleep(20)
        End While
        Assert.True(Condition())
    End Sub

    <Fact>
    Public Sub GetCoordinates_UpdatesPlayer_AndStructureInStore_AndLogsThem()
        Using R As New Rig
            ' Id is the Steam ID and Private_ID the server entity ID; the tool needs both to match
            ' server entity 101 to this player.
            Dim P As New clsPlayer With {.Id = 76561, .Private_ID = 101, .Name = "Ann"}
            Sys.DStore.Player_Col.Add(P)
            With Sys.DStore.Config
                ' Both logs are on, and the combat orbit distance is 10. Bob's base, 4 away, is
                ' therefore close enough for Ann to be logged as an intruder.
                .Activate_Coordinate_Logs = True : .Intruder_Log_Active = True : .CombatLog_OrbitDistance = 10
            End With
            Using da As New Structure_DataAccess ' Bob's base, 4 away from where Ann will be
                da.Add(New clsStructure With {.Id = 6000, .Playfield = "Alpha", .Owner_Typ = eOwnership.Privat, .Owner_ID = 102}, True)
            End Using
            Assert.Equal(eTCPAntwortResult.Ok, R.Tmd.GetCoordinatesAndWait(101))
            ' Worked mapping: server Z 1, Y 2, X 3 become NS 1, Height 2, EW 3.
            Assert.Equal({1, 2, 3}, {P.Coordinates.NS, P.Coordinates.Height, P.Coordinates.EW})
            Assert.Equal("Alpha", P.Playfield)
            Assert.Equal(6000L, Intruder_Log_DataAccess.GetAll_s().Single(Function(x) x.Player_ID = 76561).Intruded_Structure_ID)

            Using da As New Structure_DataAccess
                da.Add(New clsStructure With {.Id = 5000, .Playfield = "Alpha"}, True)
            End Using
            ' The store has 5000 on Alpha, but the server has it on Beta at NS 10, Height 20, EW
            ' 30. The request is expected to overwrite the stored playfield and position.
            R.Server.State.Structures.Add(New GS.GsStructure With {.Id = 5000, .Playfield = "Beta"})
            R.Server.StructurePositions(5000) = New ModEntityPos With {.NS = 10, .Height = 20, .EW = 30}
            Assert.Equal(eTCPAntwortResult.Ok, R.Tmd.GetCoordinatesAndWait(5000, Log.eTyp.INFO))
            Dim S = Structure_DataAccess.GetEntity_s(5000)
            Assert.Equal({10, 20, 30}, {S.Coordinates.NS, S.Coordinates.Height, S.Coordinates.EW})
            Assert.Equal("Beta", S.Playfield)
            ' One coordinate log row per request: the player row carries the name, and the
            ' structure row an empty name, hence the double space.
            Assert.Equal({"101 Ann Alpha 1 / 2 / 3", "5000  Beta 10 / 20 / 30"},
                         Entity_Coordinates_Log_DataAccess.GetAll_s().Select(Function(x) String.Join(" ", x.ID, x.Name, x.Playfield, x.Coordinates.ToText)))

            Assert.Equal(eTCPAntwortResult.Error, R.Tmd.GetCoordinatesAndWait(999)) ' the server knows no such entity
        End Using
    End Sub

    <Fact>
    Public Sub YesNoDialog_AnswerComesBack_PlainDialogGivesNone()
        Using R As New Rig
            Dim Answers As New List(Of String)
            AddHandler R.Tmd.DialogAnswer_Yes_No, Sub(Id, Yes)
                                                      SyncLock Answers
                                                          Answers.Add(Id & "=" & Yes)
                                                      End SyncLock
                                                  End Sub
            R.Server.DialogAnswers(101) = 0
            ' A plain dialog still returns Ok but raises no answer event. That is why the wait
            ' after the yes/no dialog expects exactly one answer.
            Assert.Equal(eTCPAntwortResult.Ok, R.Tmd.Player_ShowDialog_SinglePlayer(101, "Info", "Title", "", "OK"))
            Assert.Equal(eTCPAntwortResult.Ok, R.Tmd.Player_ShowDialog_SinglePlayerCB_Yes_No(101, "Reset?"))
            WaitFor(Function() Answers.Count = 1)
            R.Server.DialogAnswers(101) = 1
            R.Tmd.Player_ShowDialog_SinglePlayerCB_Yes_No(101, "Cancel?")
            WaitFor(Function() Answers.Count = 2)
            Assert.Equal({"101=True", "101=False"}, Answers)

            ' The server records every request. The last dialog request holds the "Cancel?" text,
            ' and the yes/no call supplies the Yes and No buttons itself.
            Dim Dialog = R.Server.ModRequests.ToArray().Where(Function(x) x.Cmd = SCmd.Request_ShowDialog_SinglePlayer).Last().GetData(Of ModDialog)()
            Assert.Equal("Cancel?", Dialog.Config.BodyText)
            Assert.Equal({"Yes", "No"}, Dialog.Config.ButtonTexts)
        End Using
    End Sub

    <Fact>
    Public Sub UnansweredRequest_EndsAsNoAnswer_NoConnectionAsError()
        Using R As New Rig
            ' With a timeout of 1 and position requests left unanswered, the call is expected to
            ' give up as NoAnswer after about 1 s. The range of 900–4000 ms allows for scheduling
            ' delay.
            Sys.DStore.Config.Mod_WaitForAnswerTimeout = 1
            R.Server.Unanswered.Add(SCmd.Request_Entity_PosAndRot)
            Dim Watch = Diagnostics.Stopwatch.StartNew()
            Assert.Equal(eTCPAntwortResult.NoAnswer, R.Tmd.GetCoordinatesAndWait(101))
            Assert.InRange(Watch.ElapsedMilliseconds, 900, 4000)

            ' After Disconnect, requests are expected to fail as Error rather than wait out the
            ' timeout, and ConsoleCommand returns False.
            R.Tmd.Disconnect()
            Assert.Equal(eTCPAntwortResult.Error, R.Tmd.GetCoordinatesAndWait(101))
            Assert.False(R.Tmd.ConsoleCommand("saveandexit 0"))
        End Using
    End Sub

    <Fact>
    Public Sub ServerChat_ArrivesInChatCol_ChatLog_AndAsEvent()
        Using R As New Rig
            Sys.DStore.Player_Col.Add(New clsPlayer With {.Id = 76561, .Private_ID = 101, .Name = "Ann", .Faction_Abrev = "ABC"})
            Dim Raised As clsChat = Nothing, Console As clsChat = Nothing
            AddHandler R.Tmd.Chat_Received, Sub(c) Raised = c
            ' Kept in a variable so the Finally block can detach the same delegate from the shared
            ' Sys.IUIEvents; otherwise it would outlive this test.
            Dim ToConsole As UIEventInterface.evUpdateChatEventHandler = Sub(c) Console = c
            AddHandler Sys.IUIEvents.evUpdateChat, ToConsole
            Try
                R.Server.SendChat(101, "hello", Eleon.MsgChannel.Faction)
                WaitFor(Function() Sys.DStore.Chat_Col.Count = 1 AndAlso Raised IsNot Nothing AndAlso Console IsNot Nothing)
            Finally
                RemoveHandler Sys.IUIEvents.evUpdateChat, ToConsole
            End Try
            Dim Chat = Sys.DStore.Chat_Col(0)
            ' The stored chat, the Chat_Received argument and the UI event argument must be one
            ' and the same object.
            Assert.Same(Chat, Raised)
            Assert.Same(Chat, Console)
            Assert.Equal({"Ann", "ABC", "hello"}, {Chat.Name, Chat.Faction, Chat.Text})
            Assert.Equal(eChatReciever.Faction, Chat.Reciever)
            ' The server only sends entity 101. The sender is found through the stored player
            ' whose Private_ID is 101, and the faction "ABC" comes from that player.
            Assert.Equal(76561L, Chat.Sender.Id)
            Assert.Equal("hello", Chat_DataAccess.GetAll_s().Single().Text)
        End Using
    End Sub

    <Fact>
    Public Sub PlayerEvents_ChangePlayerCols_AndWritePlayfieldLog()
        Using R As New Rig
            ' The store has no players yet; the connect event is expected to create Ann in
            ' Player_Col and add an online entry.
            R.Server.SendPlayerEvent(SCmd.Event_Player_Connected, R.Ann)
            WaitFor(Function() Sys.DStore.OnlinePlayer_Col.Count = 1)
            Dim P = Sys.DStore.Player_Col.Find_SteamID(76561) ' unknown before: added
            Assert.True(P.Online)
            Assert.Equal({"Ann", "Alpha"}, {P.Name, P.Playfield})
            Assert.Equal(101, Sys.DStore.OnlinePlayer_Col(0).Private_ID)
            Assert.Equal({101}, R.Tmd.OnlinePlayerIds)

            R.Ann.Playfield = "Beta"
            R.Server.SendPlayerEvent(SCmd.Event_Player_ChangedPlayfield, R.Ann)
            WaitFor(Function() P.Playfield = "Beta" AndAlso Sys.DStore.OnlinePlayer_Col(0).Playfield = "Beta")
            R.Server.SendPlayerEvent(SCmd.Event_Player_Disconnected, R.Ann)
            WaitFor(Function() Not P.Online AndAlso Sys.DStore.OnlinePlayer_Col.Count = 0)
            Assert.Empty(R.Tmd.OnlinePlayerIds)

            Dim Rows = Playfield_Log_DataAccess.GetID_s(76561)
            ' Login, then Leave on the old playfield and Enter on the new one, then Logout. A
            ' playfield change is expected to write two rows.
            Assert.Equal(New ePlayfieldLogAction() {ePlayfieldLogAction.Login, ePlayfieldLogAction.Leave, ePlayfieldLogAction.Enter, ePlayfieldLogAction.Logout},
                         Rows.Select(Function(x) x.Action).ToArray())
            Assert.Equal({"Alpha", "Alpha", "Beta", "Beta"}, Rows.Select(Function(x) x.Playfield).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub PlayerList_AtConnect_SetsOnline_AndOnlinePlayerCol()
        Using R As New Rig
            ' The server lists Ann online on Alpha. The tool thinks Ann is offline on Beta and Bob
            ' is online, with an online entry for Bob. ReloadAll must reverse all three.
            R.Ann.Online = True
            Dim Ann As New clsPlayer With {.Id = 76561, .Private_ID = 101, .Playfield = "Beta"}, Bob As New clsPlayer With {.Id = 76562, .Private_ID = 102, .Online = True}
            Sys.DStore.Player_Col.AddRange({Ann, Bob})
            Sys.DStore.OnlinePlayer_Col.Add(New clsOnlinePlayer With {.ID = 76562})
            R.Tmd.ReloadAll()
            ' Ann moved to Alpha while the tool was off: the info asked for her corrects it
            WaitFor(Function() Ann.Online AndAlso Not Bob.Online AndAlso Sys.DStore.OnlinePlayer_Col.Count = 1 AndAlso Sys.DStore.OnlinePlayer_Col(0).Playfield = "Alpha")
            Assert.Equal(101, Sys.DStore.OnlinePlayer_Col.Single().Private_ID)
        End Using
    End Sub

    <Fact>
    Public Sub PlayerList_OnAnEmptyTool_AddsThePlayersOnline_OnTheirPlayfield()
        Using R As New Rig
            R.Ann.Online = True
            R.Tmd.ReloadAll()
            R.Tmd.ReloadAll() ' the same again: no new playfield log row
            Assert.True(R.Tmd.LoadPlayfieldAndWait("Alpha")) ' answered after the player infos the lists asked for
            Dim P = Sys.DStore.Player_Col.Single()
            Assert.Equal({76561L, 101L}, {P.Id, CLng(P.Private_ID)})
            Assert.True(P.Online)
            Assert.Equal({"Ann", "Alpha", "1 2 3"}, {P.Name, P.Playfield, P.Coordinates.NS & " " & P.Coordinates.Height & " " & P.Coordinates.EW})
            Dim OP = Sys.DStore.OnlinePlayer_Col.Single()
            Assert.Equal({"101", "Alpha"}, {CStr(OP.Private_ID), OP.Playfield})
            Assert.Equal(ePlayfieldLogAction.Login, Playfield_Log_DataAccess.GetID_s(76561).Single().Action)
        End Using
    End Sub

    <Fact>
    Public Sub FreshConfig_WaitsForTheAnswer()
        Using R As New Rig
            ' Replaces the rig's config with a loaded one, so the rig's timeout of 5 no longer
            ' applies. The request must still wait for the answer and return Ok.
            Sys.DStore.Config = clsConfig.Load()
            Assert.Equal(eTCPAntwortResult.Ok, R.Tmd.GetCoordinatesAndWait(101))
        End Using
    End Sub

    <Fact>
    Public Sub PlayerChat_ReachesDiscord_PrivateLineTheAlarmList()
        Using R As New Rig
            Sys.DStore.Player_Col.Add(New clsPlayer With {.Id = 76561, .Private_ID = 101, .Name = "Ann"})
            With Sys.DStore.Config
                .Discord_Token = "t" : .Discord_Public_Channel = 11 : .Discord_Admin_Channel = 22
            End With
            ' Clears the messages the Discord client has recorded, so the counts below include
            ' only this test's posts.
            DSharpPlus.DiscordClient.ClearPosted()
            Sys.tempChat_Col.Clear()
            Sys.Discord.Connect()
            Try
                R.Server.SendChat(101, "hi")
                R.Server.SendChat(101, "psst", Eleon.MsgChannel.SinglePlayer)
                ' The admin channel 22 gets both the public and the private line, the public
                ' channel 11 gets only "Ann: hi", and only the private line lands in tempChat_Col.
                WaitFor(Function() DSharpPlus.DiscordClient.Posted(22).Count = 2 AndAlso Sys.tempChat_Col.Count = 1)
            Finally
                Sys.Discord.DeInit()
            End Try
            Assert.Equal({"Ann: hi"}, DSharpPlus.DiscordClient.Posted(11))
            Assert.Equal({"hi", "psst"}, Sys.DStore.Chat_Col.Select(Function(x) x.Text))
            Assert.Equal(eChat_Type.PM_From_Other, Sys.tempChat_Col.Single().Type)
        End Using
    End Sub

    <Fact>
    Public Sub StructureList_FillsStore_MarksMissingDeleted_AndCommandsChangeServer()
        Using R As New Rig
            ' Structure 7 is in the store but not on the server. The forced update of Alpha is
            ' expected to mark it Deleted, not remove it.
            Using da As New Structure_DataAccess
                da.Add(New clsStructure With {.Id = 7, .Playfield = "Alpha"}, True)
            End Using
            R.Server.State.Structures.Add(New GS.GsStructure With {.Id = 5000, .Name = "Base", .Type = eStruct_Type.CV, .Playfield = "Alpha", .OwnerId = 101})
            Assert.Equal(eTCPAntwortResult.Ok, R.Tmd.GetStructureUpdateAndWait_Forced("Alpha"))
            Assert.True(Structure_DataAccess.GetEntity_s(7).Deleted)
            Dim S = Structure_DataAccess.GetEntity_s(5000)
            Assert.Equal({"Base", "Alpha", "CV"}, {S.Name, S.Playfield, S.Typ.ToString()})
            ' Owner 101 is Ann, so the structure is expected to count as privately owned.
            Assert.Equal(eOwnership.Privat, S.Owner_Typ)
            ' Renamed and moved on the server. The update for Beta is expected to write one
            ' structure log row holding the new name and both playfields.
            R.Server.State.Structures(0).Name = "Fort"
            R.Server.State.Structures(0).Playfield = "Beta"
            Assert.Equal(eTCPAntwortResult.Ok, R.Tmd.GetStructureUpdateAndWait("Beta"))
            Dim Moved = Structure_Log_DataAccess.GetID_s(5000).Single()
            Assert.Equal({"Fort", "Alpha", "Beta"}, {Moved.New_Name, Moved.Old_Playfield, Moved.New_Playfield})

            Assert.True(R.Tmd.LoadPlayfieldAndWait("Gamma"))
            WaitFor(Function() R.Tmd.OnlinePlayfields.Contains("Gamma"))
            Dim Items As New clsInventar_Col From {New clsInventar With {.Platz = 1, .Item_ID = 4, .Menge = 9}}
            R.Tmd.Player_SetInventory(101, Items)
            ' Also makes sure the inventory set just before has reached the server, whose
            ' inventory for 101 should hold the stack of 9.
            Assert.Equal(eTCPAntwortResult.Ok, R.Tmd.GetInventoryAndWait(101))
            Assert.Equal(9, R.Server.Inventories(101).Single().Count)
            Assert.True(R.Tmd.Entity_Destroy(5000, "Alpha"))
            Assert.True(Structure_DataAccess.GetEntity_s(5000).Deleted)
            Assert.True(R.Tmd.EntitySpawn(New clsStructure With {.Name = "Copy", .Typ = eStruct_Type.CV, .Playfield = "Alpha"}, ""))
            WaitFor(Function() R.Server.State.Structures.Any(Function(x) x.Name = "Copy" AndAlso x.Type = eStruct_Type.CV))
            Assert.Equal(eTCPAntwortResult.Ok, R.Tmd.Player_SetPosition(101, New clsCoordinates(5, 6, 7), New clsRotation(0, 90, 0), 5))
            Assert.Equal({7.0F, 6.0F, 5.0F}, {R.Ann.X, R.Ann.Y, R.Ann.Z})
        End Using
    End Sub

    <Fact>
    Public Sub ReloadAll_WritesTheAlliancesThatChanged()
        Using R As New Rig
            Dim A As New GS.GsFaction With {.Id = 8}, B As New GS.GsFaction With {.Id = 9}
            R.Server.State.Factions.AddRange({A, B})
            A.Allies.Add(7)
            ' Each ReloadAll writes only alliances that changed, with the lower faction ID first.
            ' Worked case: 8 allied with 7 gives "7 8 True"; 8 dropping 7 and 9 allying with 8
            ' give "8 9 True" and "7 8 False"; the third reload adds nothing.
            R.Tmd.ReloadAll()
            A.Allies.Clear()
            B.Allies.Add(8)
            R.Tmd.ReloadAll()
            R.Tmd.ReloadAll() ' nothing changed
            Assert.Equal({"7 8 True", "8 9 True", "7 8 False"}, AllianceDifference_DataAccess.GetAll_s().Select(Function(x) String.Join(" ", x.Faction1_ID, x.Faction2_ID, x.Allied)))
        End Using
    End Sub

    <Fact>
    Public Sub Inventar_XmlRoundTrip_FillUp_AndLocalGetData()
        Dim Col As New clsInventar_Col From {New clsInventar With {.Platz = 1, .Item_ID = 4, .Menge = 9, .Ammo = 2, .Haltbarkeit = 50}}
        Dim Back As New clsInventar
        Back.FromXML(XElement.Parse(Col(0).ToXML.ToString()))
        Assert.Equal({1, 4, 9, 2, 50}, {Back.Platz, Back.Item_ID, Back.Menge, Back.Ammo, Back.Haltbarkeit})
        ' FillUp pads the list to SlotCount entries, and the last slot is expected to be Platz 49.
        Col.FillUp()
        Assert.Equal(clsInventar_Col.SlotCount, Col.Count)
        Assert.Equal(49, Col.Last().Platz)
        ' Changing the copy's amount leaves the original at 9, so CopyInto copies the entries, not
        ' just the list.
        Dim Copy = Col.CopyInto()
        Copy(0).Menge = 1
        Assert.Equal(9, Col(0).Menge)
        ' The master's own connection has the data locally.
        Assert.Equal(eTCPAntwortResult.Ok, New TMD_ServerConnection().Get_Data(eDataExchange.Chat, Nothing))
    End Sub

    <Fact>
    Public Sub HealAndItems_ReachTheServer()
        Using R As New Rig
            Dim P As New clsPlayer With {.Id = 76561, .Private_ID = 101, .Name = "Ann"}
            ' Player_Edit sends through Sys.TMD_Server, so it is pointed at the rig's connection
            ' and reset in Finally for later tests.
            Sys.TMD_Server = R.Tmd
            Try
                Assert.True(Player_Edit.SetHealth(P, True, True))
                WaitFor(Function() R.Server.ModRequests.ToArray().Any(Function(x) x.Cmd = SCmd.Request_Player_SetPlayerInfo))
                Dim Info = R.Server.ModRequests.ToArray().Where(Function(x) x.Cmd = SCmd.Request_Player_SetPlayerInfo).Single().GetData(Of ModPlayerInfoSet)()
                ' Both flags passed to SetHealth are expected to arrive in the single
                ' SetPlayerInfo request.
                Assert.True(Info.Heal AndAlso Info.GodMode)
                Dim Items As New clsItem_Fillup_Col From {New clsItem_Fillup(4050, 7)}
                ' Buying 7 of item 4050 is expected to put a stack of 7 of that item into entity
                ' 101's inventory on the server.
                Assert.True(Player_Edit.BuyItem(P, Items, False, True))
                WaitFor(Function() R.Server.Inventories.ContainsKey(101))
                Assert.Equal(7, R.Server.Inventories(101).Single(Function(x) x.Id = 4050).Count)
            Finally
                Sys.TMD_Server = Nothing
            End Try
        End Using
    End Sub
End Class
