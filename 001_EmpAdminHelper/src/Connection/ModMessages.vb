Imports Eleon.Modding
Imports ProtoBuf

' The bodies of the mod messages (see ModPackage) that have no contract in Eleon: chat goes as Eleon.MessageData,
' dialogs carry an Eleon.Modding.DialogConfig, owners go as FactionData, console commands and playfield names as
' Sync.PString. Peers match fields by number: never renumber or reuse one. Positions go as NS / Height / EW, the
' order of clsCoordinates. protobuf-net creates the classes through their parameterless constructors.

''' <summary>An entity by its id, with its playfield and a name where the request needs them.</summary>
<ProtoContract>
Public Class ModEntity
    <ProtoMember(1)> Public Id As Integer
    <ProtoMember(2)> Public Playfield As String
    <ProtoMember(3)> Public Name As String
End Class

''' <summary>Where an entity is (answer to Request_Entity_PosAndRot) or shall go (teleport, playfield change).</summary>
<ProtoContract>
Public Class ModEntityPos
    <ProtoMember(1)> Public Id As Integer
    ''' <summary>Empty: the entity stays on its playfield.</summary>
    <ProtoMember(2)> Public Playfield As String
    <ProtoMember(3)> Public NS As Single
    <ProtoMember(4)> Public Height As Single
    <ProtoMember(5)> Public EW As Single
    <ProtoMember(6)> Public RotX As Single
    <ProtoMember(7)> Public RotY As Single
    <ProtoMember(8)> Public RotZ As Single
End Class

''' <summary>A playfield to load, kept loaded for at least Seconds.</summary>
<ProtoContract>
Public Class ModPlayfieldLoad
    <ProtoMember(1)> Public Playfield As String
    <ProtoMember(2)> Public Seconds As Integer
End Class

''' <summary>Entity ids (Event_Player_List: the online players).</summary>
<ProtoContract>
Public Class ModIdList
    <ProtoMember(1)> Public Ids As New List(Of Integer)
End Class

''' <summary>Names (Event_Playfield_List: the loaded playfields).</summary>
<ProtoContract>
Public Class ModNameList
    <ProtoMember(1)> Public Names As New List(Of String)
End Class

''' <summary>A dialog shown to one player.</summary>
<ProtoContract>
Public Class ModDialog
    <ProtoMember(1)> Public PlayerId As Integer
    <ProtoMember(2)> Public Config As DialogConfig
End Class

''' <summary>
''' The button a player pressed (Event_DialogButtonIndex); it carries the request number of the dialog request.
''' ButtonIdx -1: closed without a button.
''' </summary>
<ProtoContract>
Public Class ModDialogAnswer
    <ProtoMember(1)> Public PlayerId As Integer
    <ProtoMember(2)> Public ButtonIdx As Integer
    <ProtoMember(3)> Public InputContent As String
End Class

''' <summary>One inventory slot (see clsInventar).</summary>
<ProtoContract>
Public Class ModItem
    <ProtoMember(1)> Public Slot As Integer
    <ProtoMember(2)> Public Id As Integer
    <ProtoMember(3)> Public Count As Integer
    <ProtoMember(4)> Public Ammo As Integer
    <ProtoMember(5)> Public Decay As Integer

    Public Shared Function FromInventar(Item As clsInventar) As ModItem
        Return New ModItem With {.Slot = Item.Platz, .Id = Item.Item_ID, .Count = Item.Menge, .Ammo = Item.Ammo, .Decay = Item.Haltbarkeit}
    End Function

    Public Function ToInventar() As clsInventar
        Return New clsInventar With {.Platz = Slot, .Item_ID = Id, .Menge = Count, .Ammo = Ammo, .Haltbarkeit = Decay}
    End Function
End Class

''' <summary>A player's inventory (Event_Player_Inventory, Request_Player_SetInventory).</summary>
<ProtoContract>
Public Class ModInventory
    <ProtoMember(1)> Public PlayerId As Integer
    <ProtoMember(2)> Public Items As New List(Of ModItem)
End Class

''' <summary>Items offered to a player in an exchange window (Request_Player_ItemExchange).</summary>
<ProtoContract>
Public Class ModItemExchange
    <ProtoMember(1)> Public PlayerId As Integer
    <ProtoMember(2)> Public Command As eMod_Comands
    <ProtoMember(3)> Public Title As String
    <ProtoMember(4)> Public Description As String
    <ProtoMember(5)> Public ButtonText As String
    <ProtoMember(6)> Public Items As New List(Of ModItem)
End Class

''' <summary>A player as the server reports him (Event_Player_Connected / _Disconnected / _ChangedPlayfield / _Info).</summary>
<ProtoContract>
Public Class ModPlayerInfo
    ''' <summary>The player's entity id (clsPlayer.Private_ID).</summary>
    <ProtoMember(1)> Public PlayerId As Integer
    <ProtoMember(2)> Public SteamId As Long
    <ProtoMember(3)> Public Name As String
    ''' <summary>The playfield he is on now (after a change: the new one).</summary>
    <ProtoMember(4)> Public Playfield As String
    <ProtoMember(5)> Public NS As Single
    <ProtoMember(6)> Public Height As Single
    <ProtoMember(7)> Public EW As Single
End Class

''' <summary>Values to set on a player (Request_Player_SetPlayerInfo); only the fields given are set.</summary>
<ProtoContract>
Public Class ModPlayerInfoSet
    <ProtoMember(1)> Public PlayerId As Integer
    <ProtoMember(2)> Public StartPlayfield As String
    ''' <summary>Send the player his last n log entries.</summary>
    <ProtoMember(3)> Public SendLastLogs As Integer?
    <ProtoMember(4)> Public ResetPdaChapter As Integer?
    <ProtoMember(5)> Public ReputationFaction As String
    <ProtoMember(6)> Public ReputationValue As Integer?
    ''' <summary>Restore the player's health.</summary>
    <ProtoMember(7)> Public Heal As Boolean?
    <ProtoMember(8)> Public GodMode As Boolean?
    ''' <summary>Money added to the player's credits.</summary>
    <ProtoMember(9)> Public AddCredits As Double?
End Class

''' <summary>One structure of a structure list; Type is the tool's eStruct_Type, Owner the owning faction or player.</summary>
<ProtoContract>
Public Class ModStructureInfo
    <ProtoMember(1)> Public Id As Integer
    <ProtoMember(2)> Public Name As String
    <ProtoMember(3)> Public Type As Integer
    <ProtoMember(4)> Public Playfield As String
    <ProtoMember(5)> Public NS As Single
    <ProtoMember(6)> Public Height As Single
    <ProtoMember(7)> Public EW As Single
    <ProtoMember(8)> Public Owner As FactionData
    <ProtoMember(9)> Public Powered As Boolean
End Class

''' <summary>The structures of one playfield, or of all when Playfield is empty (Event_GlobalStructure_List).</summary>
<ProtoContract>
Public Class ModStructureList
    <ProtoMember(1)> Public Playfield As String
    <ProtoMember(2)> Public Structures As New List(Of ModStructureInfo)
End Class

''' <summary>A structure to spawn (Request_Entity_Spawn) from an exported folder or from a blueprint.</summary>
<ProtoContract>
Public Class ModEntitySpawn
    <ProtoMember(1)> Public Name As String
    <ProtoMember(2)> Public Type As Integer
    <ProtoMember(3)> Public Playfield As String
    <ProtoMember(4)> Public NS As Single
    <ProtoMember(5)> Public Height As Single
    <ProtoMember(6)> Public EW As Single
    <ProtoMember(7)> Public Owner As FactionData
    <ProtoMember(8)> Public Folder As String
    <ProtoMember(9)> Public Blueprint As String
End Class

''' <summary>A new owner for a structure (sent as SCmd.Event_Faction_Changed: SCmd has no request id for it).</summary>
<ProtoContract>
Public Class ModEntityFaction
    <ProtoMember(1)> Public Id As Integer
    <ProtoMember(2)> Public Faction As FactionData
End Class

''' <summary>The load of one loaded playfield (Event_Playfield_Stats, the answer to Request_Playfield_Stats with its name).</summary>
<ProtoContract>
Public Class ModPlayfieldStats
    <ProtoMember(1)> Public Playfield As String
    <ProtoMember(2)> Public FPS As Single
    <ProtoMember(3)> Public Memory As Long
    <ProtoMember(4)> Public Players As Integer
    <ProtoMember(5)> Public Chunks As Integer
    <ProtoMember(6)> Public Devices As Integer
    <ProtoMember(7)> Public Structs As Integer
End Class

''' <summary>Two allied factions by their ids.</summary>
<ProtoContract>
Public Class ModAlliance
    <ProtoMember(1)> Public Faction1 As Integer
    <ProtoMember(2)> Public Faction2 As Integer
End Class

''' <summary>The alliances between factions (Event_AlliancesAll, the answer to Request_AlliancesAll).</summary>
<ProtoContract>
Public Class ModAllianceList
    <ProtoMember(1)> Public Alliances As New List(Of ModAlliance)
End Class
