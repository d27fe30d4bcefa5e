' Stand-in for the game's dedicated server: its server-side mod port on 127.0.0.1 (the messages TMD_ServerConnection
' speaks: 001's ModPackage framing, SCmd ids, the protobuf bodies of 001's ModMessages.vb and Eleon's contracts).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Eleon
Imports EmpAdminHelper
Imports EmpAdminHelper.Sync

Partial Public Class GameServer

    Private m_ModListener As TcpListener
    Private ReadOnly m_ModClients As New List(Of NetworkStream)
    Private ReadOnly m_ModWriteLock As New Object

    ''' <summary>The port the mod port listens on (the one chosen when Start was given 0).</summary>
    Public ReadOnly Property ModListenPort As Integer

    ''' <summary>The button (0 = the first) each player (entity id) presses in a dialog; a player not listed never answers.</summary>
    Public ReadOnly DialogAnswers As New Dictionary(Of Integer, Integer)
    ''' <summary>Requests the server takes but never answers.</summary>
    Public ReadOnly Unanswered As New HashSet(Of SCmd)
    ''' <summary>The players' inventories by entity id.</summary>
    Public ReadOnly Inventories As New Dictionary(Of Integer, List(Of ModItem))
    ''' <summary>The block counts (block id → count) of the structures by id; an unlisted structure has no blocks.</summary>
    Public ReadOnly StructureBlocks As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))
    ''' <summary>Where the structures are (by id): NS, Height, EW and rotation; unlisted ones are at 0 / 0 / 0.</summary>
    Public ReadOnly StructurePositions As New Dictionary(Of Integer, ModEntityPos)
    ''' <summary>The FPS, memory, chunks and devices of the loaded playfields by name; an unlisted one has none. Players and structures are counted from State.</summary>
    Public ReadOnly PlayfieldLoad As New Dictionary(Of String, ModPlayfieldStats)
    ''' <summary>Every message the mod port received, in order. Lock State.SyncRoot to read it.</summary>
    Public ReadOnly ModRequests As New List(Of ModPackage)

    Private Sub StartModPort(Port As Integer)
        m_ModListener = New TcpListener(IPAddress.Loopback, Port)
        m_ModListener.Start()
        _ModListenPort = CType(m_ModListener.LocalEndpoint, IPEndPoint).Port
        Dim Listener = m_ModListener
        Call New Thread(Sub() AcceptModClients(Listener)) With {.IsBackground = True, .Name = "GameServer mod port"}.Start()
    End Sub

    Private Sub StopModPort()
        If m_ModListener IsNot Nothing Then m_ModListener.Stop()
        m_ModListener = Nothing
        SyncLock m_ModClients
            For Each Stream In m_ModClients
                Stream.Close()
            Next
            m_ModClients.Clear()
        End SyncLock
    End Sub

    ''' <summary>Waits until a tool has connected to the mod port; False after Seconds.</summary>
    Public Function WaitForModClient(Optional Seconds As Integer = 5) As Boolean
        Dim Until = Now.AddSeconds(Seconds)
        Do
            SyncLock m_ModClients
                If m_ModClients.Count > 0 Then Return True
            End SyncLock
            If Now > Until Then Return False
            Thread.Sleep(20)
        Loop
    End Function

    ''' <summary>Sends a chat line of the player (entity id) to the connected tools and keeps it in State.Chat.</summary>
    Public Sub SendChat(SenderEntityId As Integer, Text As String, Optional Channel As MsgChannel = MsgChannel.Global)
        Dim Sender = State.FindPlayer(SenderEntityId.ToString())
        SyncLock State.SyncRoot
            State.Chat.Add(New GsChatLine With {.Target = "all", .Sender = If(Sender Is Nothing, "", Sender.Name), .Text = Text})
        End SyncLock
        SendToTools(New ModPackage(SCmd.Event_Chat, 0, New MessageData With {
            .SenderType = SenderType.Player, .Channel = Channel, .SenderEntityId = SenderEntityId, .Text = Text}))
    End Sub

    ''' <summary>
    ''' Tells the tools that the player connected (Online set), disconnected (Online cleared) or changed to the
    ''' playfield in Player.Playfield (Event_Player_Connected / _Disconnected / _ChangedPlayfield).
    ''' </summary>
    Public Sub SendPlayerEvent(Cmd As SCmd, Player As GsPlayer)
        If Cmd = SCmd.Event_Player_Connected Then Player.Online = True
        If Cmd = SCmd.Event_Player_Disconnected Then Player.Online = False
        SendToTools(New ModPackage(Cmd, 0, ModPlayerInfoOf(Player)))
    End Sub

    Private Shared Function ModPlayerInfoOf(Player As GsPlayer) As ModPlayerInfo
        Return New ModPlayerInfo With {.PlayerId = Player.EntityId, .SteamId = CLng(Player.SteamID),
            .Name = Player.Name, .Playfield = Player.Playfield, .NS = Player.Z, .Height = Player.Y, .EW = Player.X}
    End Function

    Private Sub SendToTools(Package As ModPackage)
        SyncLock m_ModClients
            For Each Stream In m_ModClients
                WriteMod(Stream, Package)
            Next
        End SyncLock
    End Sub

    Private Sub WriteMod(Stream As NetworkStream, Package As ModPackage)
        Try
            SyncLock m_ModWriteLock
                Package.Write(Stream)
            End SyncLock
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is ObjectDisposedException
        End Try
    End Sub

    Private Sub AcceptModClients(Listener As TcpListener)
        Try
            Do
                Dim Client = Listener.AcceptTcpClient()
                Dim Stream = Client.GetStream()
                SyncLock m_ModClients
                    m_ModClients.Add(Stream)
                End SyncLock
                Call New Thread(Sub() ServeModClient(Client, Stream)) With {.IsBackground = True, .Name = "GameServer mod client"}.Start()
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
        End Try
    End Sub

    Private Sub ServeModClient(Client As TcpClient, Stream As NetworkStream)
        Try
            Do
                Dim Request = ModPackage.Read(Stream)
                If Request Is Nothing Then Exit Do
                SyncLock State.SyncRoot
                    ModRequests.Add(Request)
                End SyncLock
                If Unanswered.Contains(Request.Cmd) Then Continue Do
                For Each Answer In ModAnswers(Request)
                    WriteMod(Stream, Answer)
                Next
            Loop
        Catch ex As Exception
            ' A closed or broken connection (or an unreadable message) ends this client.
        Finally
            SyncLock m_ModClients
                m_ModClients.Remove(Stream)
            End SyncLock
            Client.Close()
        End Try
    End Sub

    Private Function ModStructureOf(S As GsStructure) As ModStructureInfo
        Dim Pos = ModStructurePos(S.Id)
        Return New ModStructureInfo With {.Id = S.Id, .Name = S.Name, .Type = S.Type, .Playfield = S.Playfield, .NS = Pos.NS, .Height = Pos.Height, .EW = Pos.EW,
            .Owner = New FactionData With {.Group = If(S.OwnerId <> 0, FactionGroup.Player, FactionGroup.Faction), .Id = If(S.OwnerId <> 0, S.OwnerId, S.FactionId)}}
    End Function

    Private Function ModStructurePos(StructureId As Integer) As ModEntityPos
        Dim Pos As ModEntityPos = Nothing
        If Not StructurePositions.TryGetValue(StructureId, Pos) Then
            Pos = New ModEntityPos With {.Id = StructureId}
            StructurePositions(StructureId) = Pos
        End If
        Return Pos
    End Function

    ''' <summary>Moves a player (X = EW, Y = Height, Z = NS) or a structure; False when there is no such entity.</summary>
    Private Function ModMoveEntity(Target As ModEntityPos) As Boolean
        Dim P = State.Players.FirstOrDefault(Function(x) x.EntityId = Target.Id)
        If P IsNot Nothing Then
            P.X = Target.EW : P.Y = Target.Height : P.Z = Target.NS
            If Not String.IsNullOrEmpty(Target.Playfield) Then P.Playfield = Target.Playfield
            Return True
        End If
        Dim S = State.Structures.FirstOrDefault(Function(x) x.Id = Target.Id)
        If S Is Nothing Then Return False
        Dim Pos = ModStructurePos(S.Id)
        Pos.NS = Target.NS : Pos.Height = Target.Height : Pos.EW = Target.EW
        Pos.RotX = Target.RotX : Pos.RotY = Target.RotY : Pos.RotZ = Target.RotZ
        If Not String.IsNullOrEmpty(Target.Playfield) Then S.Playfield = Target.Playfield
        Return True
    End Function

    ''' <summary>The answers to a request (with its request number), after the state was changed by it.</summary>
    Private Function ModAnswers(Request As ModPackage) As List(Of ModPackage)
        Dim No = Request.RequestNo
        Dim Result As New List(Of ModPackage)
        Dim Ok = New ModPackage(SCmd.Event_Ok, No, Nothing)
        Dim Err = New ModPackage(SCmd.Event_Error, No, Nothing)
        SyncLock State.SyncRoot
            Select Case Request.Cmd
                Case SCmd.Request_Entity_PosAndRot
                    Dim Id = Request.GetData(Of ModEntity)().Id
                    Dim P = State.Players.FirstOrDefault(Function(x) x.EntityId = Id)
                    Dim S = State.Structures.FirstOrDefault(Function(x) x.Id = Id)
                    If P IsNot Nothing Then
                        Result.Add(New ModPackage(SCmd.Event_Entity_PosAndRot, No, New ModEntityPos With {.Id = Id, .Playfield = P.Playfield, .NS = P.Z, .Height = P.Y, .EW = P.X}))
                    ElseIf S IsNot Nothing Then
                        Dim Pos = ModStructurePos(Id)
                        Result.Add(New ModPackage(SCmd.Event_Entity_PosAndRot, No, New ModEntityPos With {.Id = Id, .Playfield = S.Playfield,
                            .NS = Pos.NS, .Height = Pos.Height, .EW = Pos.EW, .RotX = Pos.RotX, .RotY = Pos.RotY, .RotZ = Pos.RotZ}))
                    Else
                        Result.Add(Err)
                    End If
                Case SCmd.Request_Player_Info
                    Dim Id = Request.GetData(Of ModEntity)().Id
                    Dim P = State.Players.FirstOrDefault(Function(x) x.EntityId = Id)
                    Result.Add(If(P Is Nothing, Err, New ModPackage(SCmd.Event_Player_Info, No, ModPlayerInfoOf(P))))
                Case SCmd.Request_Player_List
                    Dim Ids As New ModIdList
                    Ids.Ids.AddRange(State.Players.Where(Function(x) x.Online).Select(Function(x) x.EntityId))
                    Result.Add(New ModPackage(SCmd.Event_Player_List, No, Ids))
                Case SCmd.Request_Playfield_List
                    Dim Names As New ModNameList
                    Names.Names.AddRange(State.Playfields)
                    Result.Add(New ModPackage(SCmd.Event_Playfield_List, No, Names))
                Case SCmd.Request_GlobalStructure_List, SCmd.Request_GlobalStructure_Update
                    Dim List As New ModStructureList With {.Playfield = Request.GetData(Of PString)().pstr}
                    List.Structures.AddRange(State.Structures.Where(Function(x) String.IsNullOrEmpty(List.Playfield) OrElse x.Playfield = List.Playfield).Select(AddressOf ModStructureOf))
                    Result.Add(New ModPackage(SCmd.Event_GlobalStructure_List, No, List))
                Case SCmd.Request_Load_Playfield
                    Dim Name = Request.GetData(Of ModPlayfieldLoad)().Playfield
                    If Not State.Playfields.Contains(Name) Then
                        State.Playfields.Add(Name)
                        Result.Add(New ModPackage(SCmd.Event_Playfield_Loaded, 0, New PString(Name)))
                    End If
                    Result.Add(Ok)
                Case SCmd.Request_ShowDialog_SinglePlayer
                    Dim Dialog = Request.GetData(Of ModDialog)()
                    Result.Add(Ok)
                    Dim Button As Integer
                    If DialogAnswers.TryGetValue(Dialog.PlayerId, Button) Then
                        Result.Add(New ModPackage(SCmd.Event_DialogButtonIndex, No, New ModDialogAnswer With {.PlayerId = Dialog.PlayerId, .ButtonIdx = Button}))
                    End If
                Case SCmd.Request_Player_GetInventory
                    Dim Id = Request.GetData(Of ModEntity)().Id
                    If State.Players.Any(Function(x) x.EntityId = Id) Then
                        Dim Inventory As New ModInventory With {.PlayerId = Id}
                        If Inventories.ContainsKey(Id) Then Inventory.Items.AddRange(Inventories(Id))
                        Result.Add(New ModPackage(SCmd.Event_Player_Inventory, No, Inventory))
                    Else
                        Result.Add(Err)
                    End If
                Case SCmd.Request_Structure_BlockStatistics
                    Dim Id = Request.GetData(Of ModEntity)().Id
                    If State.Structures.Any(Function(x) x.Id = Id) Then
                        Dim Statistics As New ModBlockStatistics With {.Id = Id}
                        If StructureBlocks.ContainsKey(Id) Then Statistics.Blocks = New Dictionary(Of Integer, Integer)(StructureBlocks(Id))
                        Result.Add(New ModPackage(SCmd.Event_Structure_BlockStatistics, No, Statistics))
                    Else
                        Result.Add(Err)
                    End If
                Case SCmd.Request_Playfield_Stats
                    Dim Name = Request.GetData(Of PString)().pstr
                    If State.Playfields.Contains(Name) Then
                        Dim Load = If(PlayfieldLoad.ContainsKey(Name), PlayfieldLoad(Name), New ModPlayfieldStats)
                        Result.Add(New ModPackage(SCmd.Event_Playfield_Stats, No, New ModPlayfieldStats With {.Playfield = Name, .FPS = Load.FPS, .Memory = Load.Memory,
                            .Chunks = Load.Chunks, .Devices = Load.Devices, .Players = State.Players.Where(Function(x) x.Online AndAlso x.Playfield = Name).Count(),
                            .Structs = State.Structures.Where(Function(x) x.Playfield = Name).Count()}))
                    Else
                        Result.Add(Err)
                    End If
                Case SCmd.Request_AlliancesAll
                    Dim Alliances As New ModAllianceList
                    For Each F In State.Factions
                        Alliances.Alliances.AddRange(F.Allies.Select(Function(x) New ModAlliance With {.Faction1 = F.Id, .Faction2 = x}))
                    Next
                    Result.Add(New ModPackage(SCmd.Event_AlliancesAll, No, Alliances))
                Case SCmd.Request_Player_SetInventory
                    Dim Inventory = Request.GetData(Of ModInventory)()
                    Inventories(Inventory.PlayerId) = Inventory.Items
                    Result.Add(Ok)
                Case SCmd.Request_Player_AddItem
                    Dim Inventory = Request.GetData(Of ModInventory)()
                    If Not Inventories.ContainsKey(Inventory.PlayerId) Then Inventories(Inventory.PlayerId) = New List(Of ModItem)
                    Inventories(Inventory.PlayerId).AddRange(Inventory.Items)
                    Result.Add(Ok)
                Case SCmd.Request_Player_ItemExchange
                    Dim Exchange = Request.GetData(Of ModItemExchange)()
                    If Exchange.Command = eMod_Comands.Give_Item_To_Player Then
                        If Not Inventories.ContainsKey(Exchange.PlayerId) Then Inventories(Exchange.PlayerId) = New List(Of ModItem)
                        Inventories(Exchange.PlayerId).AddRange(Exchange.Items)
                    End If
                    Result.Add(Ok)
                Case SCmd.Request_Entity_Teleport, SCmd.Request_Entity_ChangePlayfield, SCmd.Request_Player_ChangePlayerfield
                    Result.Add(If(ModMoveEntity(Request.GetData(Of ModEntityPos)()), Ok, Err))
                Case SCmd.Request_Entity_Destroy, SCmd.Request_Entity_Destroy2
                    Dim Id = Request.GetData(Of ModEntity)().Id
                    Result.Add(If(State.Structures.RemoveAll(Function(x) x.Id = Id) > 0, Ok, Err))
                Case SCmd.Request_Entity_SetName
                    Dim Data = Request.GetData(Of ModEntity)()
                    Dim S = State.Structures.FirstOrDefault(Function(x) x.Id = Data.Id)
                    If S IsNot Nothing Then S.Name = Data.Name
                    Result.Add(If(S IsNot Nothing, Ok, Err))
                Case SCmd.Request_Entity_Spawn
                    Dim Spawn = Request.GetData(Of ModEntitySpawn)()
                    Dim S As New GsStructure With {.Id = Math.Max(999999, State.Structures.Select(Function(x) x.Id).DefaultIfEmpty(0).Max()) + 1,
                        .Name = Spawn.Name, .Type = Spawn.Type, .Playfield = Spawn.Playfield}
                    If Spawn.Owner.Group = FactionGroup.Player Then S.OwnerId = Spawn.Owner.Id Else S.FactionId = Spawn.Owner.Id
                    State.Structures.Add(S)
                    ModMoveEntity(New ModEntityPos With {.Id = S.Id, .NS = Spawn.NS, .Height = Spawn.Height, .EW = Spawn.EW})
                    Result.Add(Ok)
                Case SCmd.Event_Faction_Changed
                    ' A new owner: a player faction by its id, an alien or admin faction by its group number.
                    Dim Change = Request.GetData(Of ModEntityFaction)()
                    Dim S = State.Structures.FirstOrDefault(Function(x) x.Id = Change.Id)
                    If S IsNot Nothing Then
                        S.OwnerId = 0
                        S.FactionId = If(Change.Faction.Id <> 0, Change.Faction.Id, CInt(Change.Faction.Group))
                    End If
                    Result.Add(If(S IsNot Nothing, Ok, Err))
                Case SCmd.Request_ConsoleCommand
                    State.Commands.Add(Request.GetData(Of PString)().pstr)
                    Result.Add(Ok)
                Case SCmd.Request_Player_SetPlayerInfo
                    Dim Info = Request.GetData(Of ModPlayerInfoSet)()
                    Dim P = State.Players.FirstOrDefault(Function(x) x.EntityId = Info.PlayerId)
                    If P IsNot Nothing AndAlso Info.AddCredits.HasValue Then P.Credits += Info.AddCredits.Value
                    Result.Add(If(P IsNot Nothing, Ok, Err))
                ' These three requests get only Event_Ok and leave the state unchanged in this
                ' stub, whereas the game's server acts on them: it touches the structure, exports
                ' the entity, or answers the playfield entity list with
                ' Event_Playfield_Entity_List.
                Case SCmd.Request_Structure_Touch, SCmd.Request_Entity_Export, SCmd.Request_Playfield_Entity_List
                    Result.Add(Ok)
                Case Else
                    ' Every request not handled above gets Event_Error here, including requests
                    ' the game's server does answer, such as the faction list.
                    Result.Add(Err)
            End Select
        End SyncLock
        Return Result
    End Function
End Class
