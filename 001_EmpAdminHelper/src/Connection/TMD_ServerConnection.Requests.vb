Imports Eleon.Modding
Imports EmpAdminHelper.Sync

''' <summary>
''' The requests of the server connection. Those named ...AndWait (and Request_Entity_Export,
''' GetStructureUpdateAndWait_Forced) wait for the answer; the position requests wait when given WaitSeconds; the
''' others only send (Ok / True: sent).
''' </summary>
Partial Public Class TMD_ServerConnection

    Private Const YesText As String = "Yes"
    Private Const NoText As String = "No"

#Region "Data exchange"

    ''' <summary>
    ''' Brings the log or table Exchange up to date since FromDate. Here, on the master's own connection, the data is in
    ''' the local stores already: Ok. A remote slave's SyncClientHandler fetches it from the master.
    ''' </summary>
    Public Overridable Function Get_Data(Exchange As eDataExchange, Optional FromDate As Date = Nothing) As eTCPAntwortResult
        Return eTCPAntwortResult.Ok
    End Function

    ''' <summary>The timetable is local here: Ok. A remote slave's SyncClientHandler fetches the master's.</summary>
    Public Overridable Function Request_TimeTable() As eTCPAntwortResult
        Return eTCPAntwortResult.Ok
    End Function

    ''' <summary>
    ''' Asks for the online players, the loaded playfields, all structures and the alliances (changes of which go into
    ''' the alliance differences), and waits for the four answers.
    ''' </summary>
    Public Overridable Sub ReloadAll()
        Dim Waiters = {BeginRequest(SCmd.Request_Player_List, Nothing),
                       BeginRequest(SCmd.Request_Playfield_List, Nothing),
                       BeginRequest(SCmd.Request_GlobalStructure_List, New PString("")),
                       BeginRequest(SCmd.Request_AlliancesAll, Nothing)}
        For Each W In Waiters
            EndRequest(W, -1)
        Next
    End Sub

#End Region

#Region "Playfields and positions"

    ''' <summary>Has the playfield loaded; True once the server confirms it.</summary>
    Public Function LoadPlayfieldAndWait(Playfield As String) As Boolean
        Return Request(SCmd.Request_Load_Playfield, New ModPlayfieldLoad With {.Playfield = Playfield}, True) = eTCPAntwortResult.Ok
    End Function

    ''' <summary>Asks the server to load the playfield (and keep it loaded for Seconds).</summary>
    Public Function Load_Playfield(Playfield As String, Optional Seconds As Integer = 0) As eTCPAntwortResult
        Return Request(SCmd.Request_Load_Playfield, New ModPlayfieldLoad With {.Playfield = Playfield, .Seconds = Seconds}, False)
    End Function

    ''' <summary>Asks for the load of the loaded playfield; the answer (Event_Playfield_Stats) goes into the playfield statistics.</summary>
    Public Function GetPlayfield_Stats(Playfield As String) As eTCPAntwortResult
        Return Request(SCmd.Request_Playfield_Stats, New PString(Playfield), False)
    End Function

    ''' <summary>
    ''' Fetches where the entity is: a player (by his entity id) gets his coordinates and playfield in Player_Col, a
    ''' structure in the Struct store; both go into the coordinates log, and a player near another's structure into
    ''' the intruder log (see Receive_Position). A failure is logged with LogTyp.
    ''' </summary>
    Public Function GetCoordinatesAndWait(Id As Integer, Optional LogTyp As Log.eTyp = Log.eTyp.Information) As eTCPAntwortResult
        Dim Result = Request(SCmd.Request_Entity_PosAndRot, New ModEntity With {.Id = Id}, True)
        If Result <> eTCPAntwortResult.Ok Then Log.Log("Coordinates of entity " & Id & ": " & Result.ToString(), LogTyp, "TMD_Server")
        Return Result
    End Function

    ''' <summary>Fetches the structures of the playfield into the Struct store.</summary>
    Public Function GetStructureUpdateAndWait(Playfield As String) As eTCPAntwortResult
        Return Request(SCmd.Request_GlobalStructure_List, New PString(Playfield), True)
    End Function

    ''' <summary>Has the server read the playfield's structures anew, then fetches them into the Struct store.</summary>
    Public Function GetStructureUpdateAndWait_Forced(Playfield As String) As eTCPAntwortResult
        Return Request(SCmd.Request_GlobalStructure_Update, New PString(Playfield), True)
    End Function

    Private Shared Function Position(Id As Integer, Playfield As String, Coordinates As clsCoordinates, Rotation As clsRotation) As ModEntityPos
        Dim Pos As New ModEntityPos With {.Id = Id, .Playfield = Playfield, .NS = Coordinates.NS, .Height = Coordinates.Height, .EW = Coordinates.EW}
        If Rotation IsNot Nothing Then
            Pos.RotX = Rotation.x
            Pos.RotY = Rotation.y
            Pos.RotZ = Rotation.z
        End If
        Return Pos
    End Function

    ''' <summary>Moves the player on his playfield; with WaitSeconds the answer is awaited that long.</summary>
    Public Function Player_SetPosition(PlayerId As Integer, Coordinates As clsCoordinates, Rotation As clsRotation, Optional WaitSeconds As Integer = 0) As eTCPAntwortResult
        Return Request(SCmd.Request_Entity_Teleport, Position(PlayerId, "", Coordinates, Rotation), WaitSeconds > 0, WaitSeconds)
    End Function

    ''' <summary>
    ''' Moves the player to another playfield; with LoadPlayfield it is loaded first (Error when that fails), with
    ''' WaitSeconds the answer is awaited that long.
    ''' </summary>
    Public Function Player_ChangePlayerfield(PlayerId As Integer, Playfield As String, Coordinates As clsCoordinates, Rotation As clsRotation,
                                             Optional WaitSeconds As Integer = 0, Optional LoadPlayfield As Boolean = False) As eTCPAntwortResult
        If LoadPlayfield AndAlso Not LoadPlayfieldAndWait(Playfield) Then Return eTCPAntwortResult.Error
        Return Request(SCmd.Request_Player_ChangePlayerfield, Position(PlayerId, Playfield, Coordinates, Rotation), WaitSeconds > 0, WaitSeconds)
    End Function

    ''' <summary>Moves the structure on its playfield; with WaitSeconds the answer is awaited that long.</summary>
    Public Function Structure_SetPosition(Id As Integer, Coordinates As clsCoordinates, Optional Rotation As clsRotation = Nothing, Optional WaitSeconds As Integer = 0) As eTCPAntwortResult
        Return Request(SCmd.Request_Entity_Teleport, Position(Id, "", Coordinates, Rotation), WaitSeconds > 0, WaitSeconds)
    End Function

    ''' <summary>Moves the entity to another (loaded) playfield.</summary>
    Public Function Entity_ChangePlayfield(Id As Integer, Playfield As String, Coordinates As clsCoordinates, Optional Rotation As clsRotation = Nothing) As eTCPAntwortResult
        Return Request(SCmd.Request_Entity_ChangePlayfield, Position(Id, Playfield, Coordinates, Rotation), False)
    End Function

#End Region

#Region "Dialogs and console"

    ''' <summary>Shows the player a dialog with the text, a title and up to two buttons (positive first).</summary>
    Public Function Player_ShowDialog_SinglePlayer(PlayerId As Integer, Text As String, Optional Title As String = "",
                                                   Optional NegButtonText As String = "", Optional PosButtonText As String = "") As eTCPAntwortResult
        Dim Buttons = {PosButtonText, NegButtonText}.Where(Function(x) Not String.IsNullOrEmpty(x)).ToArray()
        Dim Config As New DialogConfig With {.TitleText = Title, .BodyText = Text, .ButtonTexts = Buttons}
        Return Request(SCmd.Request_ShowDialog_SinglePlayer, New ModDialog With {.PlayerId = PlayerId, .Config = Config}, False)
    End Function

    ''' <summary>
    ''' Asks the player a yes/no question (Escape counts as no). The answer comes later through DialogAnswer_Yes_No; a
    ''' question still open for the player is dropped.
    ''' </summary>
    Public Function Player_ShowDialog_SinglePlayerCB_Yes_No(PlayerId As Integer, Text As String) As eTCPAntwortResult
        Dim No = NextRequestNo()
        SyncLock m_YesNoDialogs
            For Each Open In m_YesNoDialogs.Where(Function(x) x.Value = PlayerId).ToList()
                m_YesNoDialogs.Remove(Open.Key)
            Next
            m_YesNoDialogs(No) = PlayerId
        End SyncLock
        Dim Config As New DialogConfig With {.BodyText = Text, .ButtonTexts = {YesText, NoText}, .ButtonIdxForEsc = 1}
        If Send(New ModPackage(SCmd.Request_ShowDialog_SinglePlayer, No, New ModDialog With {.PlayerId = PlayerId, .Config = Config})) Then Return eTCPAntwortResult.Ok
        SyncLock m_YesNoDialogs
            m_YesNoDialogs.Remove(No)
        End SyncLock
        Return eTCPAntwortResult.Error
    End Function

    ''' <summary>Runs a command on the server's console.</summary>
    Public Function ConsoleCommand(Command As String) As Boolean
        Return Request(SCmd.Request_ConsoleCommand, New PString(Command), False) = eTCPAntwortResult.Ok
    End Function

#End Region

#Region "Structures"

    ''' <summary>The owner as the game's faction: eOwnership Faction to Civilian (and 252 to 255) have its numbers; the tool's own owners above 255 go as Faction.</summary>
    Private Shared Function Owner(Typ As eOwnership, Id As Integer) As FactionData
        Return New FactionData With {.Group = If(CInt(Typ) <= Byte.MaxValue, CType(CByte(Typ), FactionGroup), FactionGroup.Faction), .Id = Id}
    End Function

    Private Shared Function Spawn(Struct As clsStructure, Folder As String, Blueprint As String) As ModEntitySpawn
        Return New ModEntitySpawn With {.Name = Struct.Name, .Type = CInt(Struct.Typ), .Playfield = Struct.Playfield,
            .NS = Struct.Coordinates.NS, .Height = Struct.Coordinates.Height, .EW = Struct.Coordinates.EW,
            .Owner = Owner(Struct.Owner_Typ, Struct.Owner_ID), .Folder = Folder, .Blueprint = Blueprint}
    End Function

    ''' <summary>Spawns the structure (name, type, owner, place) from an exported folder; True when the request was sent.</summary>
    Public Function EntitySpawn(Struct As clsStructure, Folder As String) As Boolean
        Return Request(SCmd.Request_Entity_Spawn, Spawn(Struct, Folder, ""), False) = eTCPAntwortResult.Ok
    End Function

    ''' <summary>Spawns the structure from a blueprint; True when the request was sent.</summary>
    Public Function EntitySpawnFromBlueprint(Struct As clsStructure, Blueprint As String) As Boolean
        Return Request(SCmd.Request_Entity_Spawn, Spawn(Struct, "", Blueprint), False) = eTCPAntwortResult.Ok
    End Function

    ''' <summary>
    ''' Spawns a copy of the structure beside it: Struct is moved by 10 / 30 / 10 (NS / Height / EW), the server exports
    ''' it, and the copy is spawned there from its backup folder. True when the spawn request was sent.
    ''' </summary>
    Public Function EntityClone(Struct As clsStructure) As Boolean
        Struct.Coordinates.EW += 10
        Struct.Coordinates.Height += 30
        Struct.Coordinates.NS += 10
        Request_Entity_Export(Struct)
        Return EntitySpawn(Struct, clsStructure_XML.GetFolder(Struct.Id))
    End Function

    ''' <summary>
    ''' Destroys the entity on the playfield; with SetDeleted its entry in the Struct store is marked Deleted (False
    ''' for a copy left on an old playfield, whose id the live structure keeps). True when the request was sent.
    ''' </summary>
    Public Function Entity_Destroy(Id As Integer, Playfield As String, Optional SetDeleted As Boolean = True) As Boolean
        If Request(SCmd.Request_Entity_Destroy2, New ModEntity With {.Id = Id, .Playfield = Playfield}, False) <> eTCPAntwortResult.Ok Then Return False
        If SetDeleted Then
            Using da As New Structure_DataAccess
                Dim S = TryCast(da.GetEntity(Id), clsStructure)
                If S IsNot Nothing Then
                    S.Deleted = True
                    da.SaveChanges()
                End If
            End Using
        End If
        Return True
    End Function

    Public Function Entity_SetName(Id As Integer, Name As String) As eTCPAntwortResult
        Return Request(SCmd.Request_Entity_SetName, New ModEntity With {.Id = Id, .Name = Name}, False)
    End Function

    ''' <summary>Marks the structure as visited, so the wipe of untouched structures spares it.</summary>
    Public Function Entity_Touch(Id As Integer) As eTCPAntwortResult
        Return Request(SCmd.Request_Structure_Touch, New ModEntity With {.Id = Id}, False)
    End Function

    Public Function Structure_ChangeToAdmFaction(Id As Integer) As eTCPAntwortResult
        Return Request(SCmd.Event_Faction_Changed, New ModEntityFaction With {.Id = Id, .Faction = New FactionData With {.Group = FactionGroup.Admin}}, False)
    End Function

    ''' <summary>Gives the structure to an alien faction (eOwnership Zirax to Civilian).</summary>
    Public Function Structure_ChangeToAlnFaction(Id As Integer, Faction As eOwnership) As eTCPAntwortResult
        Return Request(SCmd.Event_Faction_Changed, New ModEntityFaction With {.Id = Id, .Faction = Owner(Faction, 0)}, False)
    End Function

    ''' <summary>Has the server export the structure (into its backup folder) and waits until it is done.</summary>
    Public Function Request_Entity_Export(Struct As clsStructure) As eTCPAntwortResult
        Return Request(SCmd.Request_Entity_Export, New ModEntity With {.Id = Struct.Id, .Playfield = Struct.Playfield}, True)
    End Function

    ''' <summary>Has the server export the structure, without waiting.</summary>
    Public Function Send_Entity_Export(Struct As clsStructure) As eTCPAntwortResult
        Return Request(SCmd.Request_Entity_Export, New ModEntity With {.Id = Struct.Id, .Playfield = Struct.Playfield}, False)
    End Function

    ''' <summary>Asks for the entities of the loaded playfields.</summary>
    Public Function GetPlayfield_Entity_List() As eTCPAntwortResult
        Return Request(SCmd.Request_Playfield_Entity_List, Nothing, False)
    End Function

#End Region

#Region "Players"

    Private Function SetPlayerInfo(Info As ModPlayerInfoSet) As eTCPAntwortResult
        Return Request(SCmd.Request_Player_SetPlayerInfo, Info, False)
    End Function

    Public Function Set_PlayerInfos_Playfield_Start(PlayerId As Integer, Playfield As String) As eTCPAntwortResult
        Return SetPlayerInfo(New ModPlayerInfoSet With {.PlayerId = PlayerId, .StartPlayfield = Playfield})
    End Function

    ''' <summary>Adds the money to the player's credits.</summary>
    Public Function Set_PlayerInfos_AddCredits(PlayerId As Integer, Credits As Double) As eTCPAntwortResult
        Return SetPlayerInfo(New ModPlayerInfoSet With {.PlayerId = PlayerId, .AddCredits = Credits})
    End Function

    ''' <summary>Has the server send the player his last Count log entries.</summary>
    Public Function Set_PlayerInfos_SendLastLogs(PlayerId As Integer, Count As Integer) As eTCPAntwortResult
        Return SetPlayerInfo(New ModPlayerInfoSet With {.PlayerId = PlayerId, .SendLastLogs = Count})
    End Function

    Public Function ResetPDAChapter(Player As clsPlayer, Chapter As Integer) As eTCPAntwortResult
        Return SetPlayerInfo(New ModPlayerInfoSet With {.PlayerId = Player.Private_ID, .ResetPdaChapter = Chapter})
    End Function

    ''' <summary>Changes the player's reputation with the faction by Value; True when the request was sent.</summary>
    Public Function ChangeFactionReputation(Player As clsPlayer, Faction As String, Value As Integer) As Boolean
        Return SetPlayerInfo(New ModPlayerInfoSet With {.PlayerId = Player.Private_ID, .ReputationFaction = Faction, .ReputationValue = Value}) = eTCPAntwortResult.Ok
    End Function

    ''' <summary>Heals the player, and switches his god mode on or off.</summary>
    Public Function Player_SetHealth(PlayerId As Integer, GodMode As Boolean) As eTCPAntwortResult
        Return SetPlayerInfo(New ModPlayerInfoSet With {.PlayerId = PlayerId, .Heal = True, .GodMode = GodMode})
    End Function

    ''' <summary>Puts the items (id and amount) into the player's inventory.</summary>
    Public Function Player_AddItem(PlayerId As Integer, Items As clsItem_Fillup_Col) As eTCPAntwortResult
        Dim Inventory As New ModInventory With {.PlayerId = PlayerId}
        Inventory.Items.AddRange(Items.Select(Function(x) New ModItem With {.Id = x.Item_ID, .Count = x.Menge}))
        Return Request(SCmd.Request_Player_AddItem, Inventory, False)
    End Function

    ''' <summary>Fetches the player's inventory; Ok when the server sent it.</summary>
    Public Function GetInventoryAndWait(PlayerId As Integer) As eTCPAntwortResult
        Return Request(SCmd.Request_Player_GetInventory, New ModEntity With {.Id = PlayerId}, True)
    End Function

    ''' <summary>Replaces the player's inventory with these slots.</summary>
    Public Function Player_SetInventory(PlayerId As Integer, Items As clsInventar_Col) As eTCPAntwortResult
        Dim Inventory As New ModInventory With {.PlayerId = PlayerId}
        Inventory.Items.AddRange(Items.Select(AddressOf ModItem.FromInventar))
        Return Request(SCmd.Request_Player_SetInventory, Inventory, False)
    End Function

    ''' <summary>
    ''' Opens an exchange window with the items for the player; Command says what the mod does with them. The texts
    ''' may hold %spielername%, which becomes the player's name.
    ''' </summary>
    Public Function Player_ItemExchange_SecurityPush(PlayerId As Integer, Items As clsInventar_Col, Command As eMod_Comands,
                                                     Title As String, Description As String, ButtonText As String) As eTCPAntwortResult
        Dim Name = If(Sys.DStore.Player_Col.Find_PrivateID(PlayerId).Name, "")
        Dim Exchange As New ModItemExchange With {.PlayerId = PlayerId, .Command = Command,
            .Title = Replace(Title, "%spielername%", Name), .Description = Replace(Description, "%spielername%", Name),
            .ButtonText = Replace(ButtonText, "%spielername%", Name)}
        Exchange.Items.AddRange(Items.Select(AddressOf ModItem.FromInventar))
        Return Request(SCmd.Request_Player_ItemExchange, Exchange, False)
    End Function

#End Region
End Class
