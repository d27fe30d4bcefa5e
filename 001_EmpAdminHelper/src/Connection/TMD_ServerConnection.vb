Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports Eleon
Imports EmpAdminHelper.Sync

''' <summary>
''' The connection to the server-side mod (Sys.TMD_Server) at API_IP:API_Port of the config: requests go as
''' ModPackage messages (SCmd ids, protobuf bodies); a request that waits gets the answer with its request number
''' within Mod_WaitForAnswerTimeout seconds (Ok, Error, or NoAnswer). What the server sends on its own comes in on a
''' reader thread: chat lines (into DStore.Chat_Col, the chat log, Discord and the Chat_Received event; a player's private line
''' also into Sys.tempChat_Col), player connects, disconnects and
''' playfield changes, and the info of each player in a list of online players (into Player_Col, OnlinePlayer_Col, OnlinePlayerIds and the playfield log), loaded playfields,
''' and the answers of yes/no dialogs (DialogAnswer_Yes_No); the server console hears of them through Sys.IUIEvents.
''' On a remote slave tool SyncClientHandler takes its place.
''' </summary>
Partial Public Class TMD_ServerConnection
    Implements IDisposable

    ''' <summary>Seconds a connection attempt may take.</summary>
    Private Const ConnectTimeoutSeconds As Integer = 5

    Private m_Client As TcpClient
    Private m_Stream As NetworkStream
    Private ReadOnly m_WriteLock As New Object
    Private m_LastRequestNo As Integer
    Private ReadOnly m_Waiting As New Dictionary(Of Integer, Waiter)
    ''' <summary>The yes/no dialogs not answered yet: request number → player's entity id.</summary>
    Private ReadOnly m_YesNoDialogs As New Dictionary(Of Integer, Integer)

    ''' <summary>A request waiting for its answer.</summary>
    Private Class Waiter
        Public RequestNo As Integer
        Public Sent As Boolean
        Public ReadOnly Done As New ManualResetEventSlim(False)
        ''' <summary>The answer; Nothing when the connection ended first.</summary>
        Public Answer As ModPackage
    End Class

    ''' <summary>The entity ids of the online players. Lock the list itself while reading it.</summary>
    Public ReadOnly Property OnlinePlayerIds As New List(Of Integer)

    ''' <summary>The loaded playfields. Lock the list itself while reading it.</summary>
    Public ReadOnly Property OnlinePlayfields As New List(Of String)

    ''' <summary>A chat line came in (after it was added to DStore.Chat_Col); raised on the reader thread.</summary>
    Public Event Chat_Received(Chat As clsChat)

    ''' <summary>A player answered a Player_ShowDialog_SinglePlayerCB_Yes_No dialog; raised on the reader thread.</summary>
    Public Event DialogAnswer_Yes_No(PlayerId As Integer, Yes As Boolean)

    Public ReadOnly Property IsConnected As Boolean
        Get
            Dim Client = m_Client
            Return Client IsNot Nothing AndAlso Client.Connected
        End Get
    End Property

    ''' <summary>Connects to the mod at API_IP:API_Port (an open connection is closed first); False when that fails.</summary>
    Public Overridable Function Connect() As Boolean
        Disconnect()
        Dim Host = Sys.DStore.Config.API_IP, Port = Sys.DStore.Config.API_Port
        Dim Client As New TcpClient
        Try
            If Not Client.ConnectAsync(Host, Port).Wait(TimeSpan.FromSeconds(ConnectTimeoutSeconds)) Then Throw New TimeoutException()
        Catch ex As Exception
            Client.Close()
            Log.Log("No connection to the server mod at " & Host & ":" & Port & ": " & If(ex.InnerException, ex).Message, Log.eTyp.Warning, "TMD_Server")
            Return False
        End Try
        Dim Stream = Client.GetStream()
        m_Stream = Stream
        m_Client = Client
        Call New Thread(Sub() ReadLoop(Client, Stream)) With {.IsBackground = True, .Name = "TMD_Server"}.Start()
        Return True
    End Function

    ''' <summary>Closes the connection; requests still waiting end as Error.</summary>
    Public Overridable Sub Disconnect()
        Dim Client = m_Client
        m_Client = Nothing
        m_Stream = Nothing
        If Client IsNot Nothing Then Client.Close()
        ReleaseWaiting()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Disconnect()
    End Sub

#Region "Sending"

    Private Function NextRequestNo() As Integer
        Return Interlocked.Increment(m_LastRequestNo)
    End Function

    ''' <summary>Writes one message; False when there is no connection or it broke.</summary>
    Protected Function Send(Package As ModPackage) As Boolean
        Dim Stream = m_Stream
        If Stream Is Nothing Then Return False
        Try
            SyncLock m_WriteLock
                Package.Write(Stream)
            End SyncLock
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
            Log.Log("Connection to the server mod lost: " & ex.Message, Log.eTyp.Warning, "TMD_Server")
            Disconnect()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a request. Without Wait: Ok when it was sent, else Error. With Wait: the answer with the same request
    ''' number is awaited for WaitSeconds (negative: Mod_WaitForAnswerTimeout) and gives Ok, or Error for Event_Error
    ''' and a lost connection, or NoAnswer.
    ''' </summary>
    Protected Function Request(Cmd As SCmd, Data As Object, Wait As Boolean, Optional WaitSeconds As Integer = -1) As eTCPAntwortResult
        If Not Wait Then Return If(Send(New ModPackage(Cmd, NextRequestNo(), Data)), eTCPAntwortResult.Ok, eTCPAntwortResult.Error)
        Return EndRequest(BeginRequest(Cmd, Data), WaitSeconds)
    End Function

    Private Function BeginRequest(Cmd As SCmd, Data As Object) As Waiter
        Dim W As New Waiter With {.RequestNo = NextRequestNo()}
        SyncLock m_Waiting
            m_Waiting(W.RequestNo) = W
        End SyncLock
        W.Sent = Send(New ModPackage(Cmd, W.RequestNo, Data))
        Return W
    End Function

    Private Function EndRequest(W As Waiter, WaitSeconds As Integer) As eTCPAntwortResult
        Try
            If Not W.Sent Then Return eTCPAntwortResult.Error
            If WaitSeconds < 0 Then WaitSeconds = Sys.DStore.Config.Mod_WaitForAnswerTimeout
            If Not W.Done.Wait(TimeSpan.FromSeconds(Math.Max(WaitSeconds, 0))) Then Return eTCPAntwortResult.NoAnswer
            Return If(W.Answer Is Nothing OrElse W.Answer.Cmd = SCmd.Event_Error, eTCPAntwortResult.Error, eTCPAntwortResult.Ok)
        Finally
            SyncLock m_Waiting
                m_Waiting.Remove(W.RequestNo)
            End SyncLock
        End Try
    End Function

    Private Sub ReleaseWaiting()
        SyncLock m_Waiting
            For Each W In m_Waiting.Values
                W.Done.Set()
            Next
        End SyncLock
    End Sub

#End Region

#Region "Receiving"

    Private Sub ReadLoop(Client As TcpClient, Stream As NetworkStream)
        Try
            Do
                Dim Package = ModPackage.Read(Stream)
                If Package Is Nothing Then Exit Do
                Try
                    Receive(Package)
                Catch ex As Exception
                    Log.Log_Exception(ex, "TMD_Server " & Package.Cmd.ToString())
                End Try
                Answered(Package)
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Log.Log_Exception(ex, "TMD_Server: unreadable message")
        End Try
        If m_Client Is Client Then Disconnect()
    End Sub

    ''' <summary>Hands an answer to the request waiting for it.</summary>
    Private Sub Answered(Package As ModPackage)
        If Package.RequestNo = 0 Then Exit Sub
        Dim W As Waiter = Nothing
        SyncLock m_Waiting
            If Not m_Waiting.TryGetValue(Package.RequestNo, W) Then Exit Sub
        End SyncLock
        W.Answer = Package
        W.Done.Set()
    End Sub

    ''' <summary>Takes in what a message carries (before a request waiting for it goes on).</summary>
    Protected Overridable Sub Receive(Package As ModPackage)
        Select Case Package.Cmd
            Case SCmd.Event_Chat
                Receive_Chat(Package.GetData(Of MessageData)())
            Case SCmd.Event_Player_Connected, SCmd.Event_Player_Disconnected, SCmd.Event_Player_ChangedPlayfield, SCmd.Event_Player_Info
                Dim Info = Package.GetData(Of ModPlayerInfo)()
                OnUiThread(Sub() Receive_Player(Package.Cmd, Info))
            Case SCmd.Event_Player_List
                Dim Ids = Package.GetData(Of ModIdList)().Ids
                Replace_Items(OnlinePlayerIds, Ids)
                OnUiThread(Sub() Receive_PlayerList(Ids))
                For Each Id In Ids
                    Request(SCmd.Request_Player_Info, New ModEntity With {.Id = Id}, False)
                Next
            Case SCmd.Event_Playfield_List
                Replace_Items(OnlinePlayfields, Package.GetData(Of ModNameList)().Names)
                OnUiThread(Sub() UIEvents()?.SetOnlinePlayfields())
            Case SCmd.Event_Playfield_Loaded, SCmd.Event_Playfield_Unloaded
                Dim Name = Package.GetData(Of PString)().pstr
                SyncLock OnlinePlayfields
                    OnlinePlayfields.Remove(Name)
                    If Package.Cmd = SCmd.Event_Playfield_Loaded Then OnlinePlayfields.Add(Name)
                End SyncLock
                OnUiThread(Sub() UIEvents()?.SetOnlinePlayfields())
            Case SCmd.Event_Entity_PosAndRot
                Receive_Position(Package.GetData(Of ModEntityPos)())
            Case SCmd.Event_GlobalStructure_List
                Receive_Structures(Package.GetData(Of ModStructureList)())
            Case SCmd.Event_DialogButtonIndex
                Dim PlayerId As Integer
                SyncLock m_YesNoDialogs
                    If Not m_YesNoDialogs.TryGetValue(Package.RequestNo, PlayerId) Then Exit Sub
                    m_YesNoDialogs.Remove(Package.RequestNo)
                End SyncLock
                RaiseEvent DialogAnswer_Yes_No(PlayerId, Package.GetData(Of ModDialogAnswer)().ButtonIdx = 0)
            Case SCmd.Event_Playfield_Stats
                Dim Stats = Package.GetData(Of ModPlayfieldStats)()
                BaseDataAccess.Write(New Statistics_Playfield_DataAccess, {New clsStatistics_Playfield With {.DateT = Now, .Playfield = If(Stats.Playfield, ""), .FPS = Stats.FPS,
                      .Memory = Stats.Memory, .Players = Stats.Players, .Chunks = Stats.Chunks, .Devices = Stats.Devices, .Structs = Stats.Structs}})
            Case SCmd.Event_AlliancesAll
                AllianceDifference_DataAccess.Update_s(Package.GetData(Of ModAllianceList)().Alliances.Select(Function(x) Tuple.Create(x.Faction1, x.Faction2)))
        End Select
    End Sub

    Private Shared Sub Replace_Items(Of T)(List As List(Of T), Items As List(Of T))
        SyncLock List
            List.Clear()
            List.AddRange(Items)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The server console's event hub. Its handlers wait for the window's thread, so it is only raised from there
    ''' (OnUiThread): raised here, a window thread waiting for an answer would block the reader until the timeout.
    ''' </summary>
    Private Shared Function UIEvents() As UIEventInterface
        Return Sys.IUIEvents
    End Function

    ''' <summary>Runs an action on the window's thread (Sys.AppDispatcher, without waiting for it), or here when there is none.</summary>
    Protected Shared Sub OnUiThread(Action As Action)
        Dim Safe As Action = Sub()
                                 Try
                                     Action()
                                 Catch ex As Exception
                                     Log.Log_Exception(ex, "TMD_Server")
                                 End Try
                             End Sub
        Dim Dispatcher = Sys.AppDispatcher
        If Dispatcher Is Nothing Then Safe() Else Dispatcher.BeginInvoke(Safe)
    End Sub

    Private Sub Receive_Chat(Data As MessageData)
        Dim Sender = Sys.DStore.Player_Col.Find_PrivateID(Data.SenderEntityId)
        Dim Chat As New clsChat With {
            .DateT = Now,
            .Name = If(String.IsNullOrEmpty(Data.SenderNameOverride), If(Sender.Name, ""), Data.SenderNameOverride),
            .Faction = If(Sender.Faction_Abrev, ""),
            .Text = If(Data.Text, ""),
            .Type = If(Data.SenderType <> SenderType.Player, eChat_Type.Server, If(Data.Channel = MsgChannel.SinglePlayer, eChat_Type.PM_From_Other, eChat_Type.Normal)),
            .Reciever = Reciever(Data.Channel),
            .Sender = If(Sender.IsEmpty, Nothing, Sender)}
        OnUiThread(Sub()
                       Sys.DStore.Chat_Col.Add(Chat)
                       If Chat.Type = eChat_Type.PM_From_Other Then Sys.tempChat_Col.Add(Chat)
                       UIEvents()?.UpdateChat(Chat)
                   End Sub)
        Using da As New Chat_DataAccess
            da.Add(Chat, True)
        End Using
        If Chat.Type <> eChat_Type.Server Then
            Sys.Discord.ChatMessage(Chat, False)
            Sys.Discord.ChatMessage(Chat, True)
        End If
        RaiseEvent Chat_Received(Chat)
    End Sub

    Private Shared Function Reciever(Channel As MsgChannel) As eChatReciever
        Select Case Channel
            Case MsgChannel.Faction : Return eChatReciever.Faction
            Case MsgChannel.Alliance : Return eChatReciever.Alliance
            Case MsgChannel.SinglePlayer : Return eChatReciever.Player
            Case MsgChannel.Server : Return eChatReciever.Server
            Case Else : Return eChatReciever.Global
        End Select
    End Function

    ''' <summary>
    ''' A player connected, disconnected or changed the playfield: his activities (going on- or offline, the playfield
    ''' and name changes), his entry in Player_Col (a new one for an unknown Steam ID), OnlinePlayer_Col and
    ''' OnlinePlayerIds, and a playfield log row (a playfield change writes the leave of the old playfield and the enter
    ''' of the new one); then the server console is told. A Steam ID of 0 carries no player. The info asked for each
    ''' listed online player (Event_Player_Info) counts as a connect for a player not online here and as a playfield
    ''' change for one held on another playfield; else it only brings him up to date.
    ''' </summary>
    Private Sub Receive_Player(Cmd As SCmd, Info As ModPlayerInfo)
        If Info.SteamId = 0 Then Exit Sub
        Dim P = Sys.DStore.Player_Col.Find_SteamID(Info.SteamId)
        If P.IsEmpty Then
            P = New clsPlayer With {.Id = Info.SteamId, .Creation = Now}
            Sys.DStore.Player_Col.Add(P)
        End If
        If Cmd = SCmd.Event_Player_Info AndAlso Not P.Online Then Cmd = SCmd.Event_Player_Connected
        If Cmd = SCmd.Event_Player_Info AndAlso P.Playfield <> "" AndAlso P.Playfield <> Info.Playfield Then Cmd = SCmd.Event_Player_ChangedPlayfield
        PlayerActivity_DataAccess.Add_Changes_s(P, Cmd <> SCmd.Event_Player_Disconnected, If(Cmd = SCmd.Event_Player_Disconnected, "", Info.Playfield), Info.Name)
        P.Private_ID = Info.PlayerId
        If Trim(P.Name) = "" AndAlso Trim(Info.Name) <> "" Then P.Name = Trim(Info.Name)
        Set_Coordinates(P.Coordinates, Info.NS, Info.Height, Info.EW)
        P.Last_Activity = Now
        Select Case Cmd
            Case SCmd.Event_Player_Connected
                P.Online = True
                P.Online_Since = Now
                P.Playfield = Info.Playfield
                Add_PlayfieldLog(P, ePlayfieldLogAction.Enter_Server)
                If Sys.Timers IsNot Nothing Then Sys.Timers.Start_OfflineJobs(P)
            Case SCmd.Event_Player_Disconnected
                P.Online = False
                Add_PlayfieldLog(P, ePlayfieldLogAction.Leave_Server)
            Case SCmd.Event_Player_ChangedPlayfield
                Add_PlayfieldLog(P, ePlayfieldLogAction.Leave_Playfield)
                P.Playfield = Info.Playfield
                Add_PlayfieldLog(P, ePlayfieldLogAction.Enter_Playfield)
            Case SCmd.Event_Player_Info
                P.Playfield = Info.Playfield
        End Select

        SyncLock OnlinePlayerIds
            OnlinePlayerIds.Remove(P.Private_ID)
            If P.Online Then OnlinePlayerIds.Add(P.Private_ID)
        End SyncLock
        Set_OnlinePlayer(P)
        UIEvents()?.SetOnlinePlayers()
        UIEvents()?.Reload_Playfield_List()
    End Sub

    ''' <summary>
    ''' The list of online players (entity ids) the server sends when asked: Online of every player in Player_Col (a
    ''' change into his activities). Receive asks the info of each listed player, which adds those not known here.
    ''' </summary>
    Private Sub Receive_PlayerList(Ids As List(Of Integer))
        For Each P In Sys.DStore.Player_Col
            PlayerActivity_DataAccess.Add_Changes_s(P, Ids.Contains(P.Private_ID), "", "")
            If P.Online <> Ids.Contains(P.Private_ID) Then
                P.Online = Not P.Online
                If P.Online Then P.Online_Since = Now
            End If
            Set_OnlinePlayer(P)
        Next
        UIEvents()?.SetOnlinePlayers()
        UIEvents()?.Reload_Playfield_List()
    End Sub

    ''' <summary>The player's entry in OnlinePlayer_Col: brought up to date while he is online, else taken out.</summary>
    Private Shared Sub Set_OnlinePlayer(P As clsPlayer)
        Dim OP = Sys.DStore.OnlinePlayer_Col.Find_SteamID(P.Id)
        If P.Online Then
            OP.CopyFrom(P, True)
            If Not Sys.DStore.OnlinePlayer_Col.Contains(OP) Then Sys.DStore.OnlinePlayer_Col.Add(OP)
        Else
            Sys.DStore.OnlinePlayer_Col.Remove(OP)
        End If
    End Sub

    ''' <summary>Writes a playfield log row for the player where he is now; a death is logged once.</summary>
    Private Shared Sub Add_PlayfieldLog(P As clsPlayer, Action As ePlayfieldLogAction)
        Playfield_Log_DataAccess.Add_s(New clsPlayfield_Log With {
            .DateT = Now,
            .Action = Action,
            .Player_ID = P.Id,
            .Name = P.Name,
            .Faction = P.Faction_Abrev,
            .Playfield = P.Playfield,
            .Death = P.Tode,
            .Recent_Death = P.Recent_Death,
            .Coordinates = New clsCoordinates(P.Coordinates.NS, P.Coordinates.Height, P.Coordinates.EW)})
        P.Recent_Death = False
    End Sub

    Private Shared Sub Set_Coordinates(Coordinates As clsCoordinates, NS As Single, Height As Single, EW As Single)
        Coordinates.NS = CInt(NS)
        Coordinates.Height = CInt(Height)
        Coordinates.EW = CInt(EW)
    End Sub

    ''' <summary>
    ''' The position of an entity: a player's (by entity id) in Player_Col, else a structure's in the Struct store; it
    ''' goes into the coordinates log, and the structures of others near a player into the intruder log.
    ''' </summary>
    Private Shared Sub Receive_Position(Pos As ModEntityPos)
        Dim P = Sys.DStore.Player_Col.Find_PrivateID(Pos.Id)
        If Not P.IsEmpty Then
            Set_Coordinates(P.Coordinates, Pos.NS, Pos.Height, Pos.EW)
            If Not String.IsNullOrEmpty(Pos.Playfield) Then P.Playfield = Pos.Playfield
            Log_Coordinates({Coordinates_Row(Pos.Id, P.Name, P.Playfield, P.Coordinates)})
            Log_Intruders(P)
            Exit Sub
        End If
        Using da As New Structure_DataAccess
            Dim S = TryCast(da.GetEntity(Pos.Id), clsStructure)
            If S Is Nothing Then Exit Sub
            Set_Coordinates(S.Coordinates, Pos.NS, Pos.Height, Pos.EW)
            S.Rotation = New clsRotation(Pos.RotX, Pos.RotY, Pos.RotZ)
            If Not String.IsNullOrEmpty(Pos.Playfield) Then S.Playfield = Pos.Playfield
            da.SaveChanges()
            Log_Coordinates({Coordinates_Row(S.Id, S.Name, S.Playfield, S.Coordinates)})
        End Using
    End Sub

    Private Shared Function Coordinates_Row(ID As Long, Name As String, Playfield As String, Coordinates As clsCoordinates) As clsEntity_Coordinates_Log
        Return New clsEntity_Coordinates_Log With {.ID = ID, .DateT = Now, .Name = Name, .Playfield = Playfield,
            .Coordinates = New clsCoordinates(Coordinates.NS, Coordinates.Height, Coordinates.EW)}
    End Function

    ''' <summary>Writes the positions into the coordinates log while Activate_Coordinate_Logs is on.</summary>
    Private Shared Sub Log_Coordinates(Rows As IEnumerable(Of clsEntity_Coordinates_Log))
        If Sys.DStore.Config.Activate_Coordinate_Logs Then BaseDataAccess.Write(New Entity_Coordinates_Log_DataAccess, Rows)
    End Sub

    ''' <summary>
    ''' While Intruder_Log_Active is on: the structures of other players and player factions near the player (on a
    ''' planet within CombatLog_PlanetDistance, else within CombatLog_OrbitDistance) go into the intruder log.
    ''' </summary>
    Private Shared Sub Log_Intruders(P As clsPlayer)
        Dim Config = Sys.DStore.Config
        If Not Config.Intruder_Log_Active Then Exit Sub
        Dim Distance = If(Sys.DStore.Playfield_Planets.ContainsKey(If(P.Playfield, "")), Config.CombatLog_PlanetDistance, Config.CombatLog_OrbitDistance)
        BaseDataAccess.Write(New Intruder_Log_DataAccess, Structure_DataAccess.Get_EnemyStructures_Nearby_s(P, Distance, True).
              Select(Function(S) New clsIntruder_Log With {.DateT = Now, .Player_ID = P.Id, .Intruded_Structure_ID = S.Id}).ToList())
    End Sub

    ''' <summary>
    ''' A structure list into the Struct store: listed structures are added or updated; those of the listed playfield
    ''' (of all playfields when the list names none) that are not listed are marked Deleted. A known structure with
    ''' another name or playfield goes into the structure log, one new or moved into the coordinates log.
    ''' </summary>
    Private Shared Sub Receive_Structures(List As ModStructureList)
        Dim Changed As New List(Of clsStructure_Log), Moved As New List(Of clsEntity_Coordinates_Log)
        Using da As New Structure_DataAccess
            Dim Listed As New HashSet(Of Long)
            For Each Info In List.Structures
                Dim S = TryCast(da.GetEntity(Info.Id), clsStructure)
                If S Is Nothing Then
                    S = New clsStructure With {.Id = Info.Id, .Created_Date = Now}
                    da.Add(S)
                ElseIf S.Name <> Info.Name OrElse S.Playfield <> Info.Playfield Then
                    Changed.Add(New clsStructure_Log With {.ID = S.Id, .DateT = Now, .New_Name = Info.Name, .Old_Playfield = S.Playfield, .New_Playfield = Info.Playfield,
                                .Coordinates = New clsCoordinates(CInt(Info.NS), CInt(Info.Height), CInt(Info.EW))})
                End If
                Dim Was = S.Playfield & " " & S.Coordinates.ToText
                S.Name = Info.Name
                S.Typ = CType(Info.Type, eStruct_Type)
                S.Playfield = Info.Playfield
                Set_Coordinates(S.Coordinates, Info.NS, Info.Height, Info.EW)
                S.Owner_Typ = CType(CInt(Info.Owner.Group), eOwnership)
                S.Owner_ID = Info.Owner.Id
                S.Aktiv = Info.Powered
                S.Deleted = False
                Listed.Add(Info.Id)
                If Was <> S.Playfield & " " & S.Coordinates.ToText Then Moved.Add(Coordinates_Row(S.Id, S.Name, S.Playfield, S.Coordinates))
            Next
            For Each S In da.GetAll.Cast(Of clsStructure)().Where(Function(x) Not x.Deleted AndAlso Not Listed.Contains(x.Id) AndAlso
                                                                     (String.IsNullOrEmpty(List.Playfield) OrElse x.Playfield = List.Playfield))
                S.Deleted = True
            Next
            da.SaveChanges()
        End Using
        BaseDataAccess.Write(New Structure_Log_DataAccess, Changed)
        Log_Coordinates(Moved)
    End Sub

#End Region
End Class
