' Defines the chat-bot enums: entity kinds, chat channel kinds, chat recipients, command codes and
' right levels. Every enum here except eEntityType names EnumTypeConverter as its TypeConverter,
' so TypeDescriptor conversion for them goes through that class. Some members carry explicit
' numbers, and each member without one counts up by one from the member before it.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eEleonEntities
    Unknown
    Player
    BA = 2
    CV = 3
    SV = 4
    HV = 5
    ''' <summary>
    ''' AstRes counts on from HV = 5 as 6, so TroopTransport ends at 24. eEntityType below has the
    ''' same names on the numbers 0 to 10, so a cast between the two types keeps the name up to
    ''' Turret.
    ''' </summary>
    AstRes
    AstVoxel
    EscapePod
    Animal
    Turret
    Item
    PlayerDrone
    Trader
    UndergroundRes
    EnemyDrone
    PlayerBackpack
    DropContainer
    ExplosiveDevice
    PlayerBike
    PlayerBikeFolded
    Asteroid
    Civilian
    Cyborg
    TroopTransport
End Enum

Public Enum eEntityType
    Unknown
    Player
    BA = 2
    CV = 3
    SV = 4
    HV = 5
    AstRes
    AstVoxel
    EscapePod
    Animal
    Turret
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eChat_Type
	Normal
	Server
	Alert
	Info
	ChatBot_Server
	ChatBot_Player
    ChatBot_Discord
    ''' <summary>
    ''' Private messages: the server console's private list, and the two directions the private
    ''' message window shows.
    ''' </summary>
    [Private] = 7
    PM_From_Me = 8
    PM_From_Other = 9
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eChatReciever
	[Global]
	Player
	Faction
	Server
	Alliance
	''' <summary>
	''' The moderators; warnings and errors are posted to them.
	''' </summary>
	[MOD] = 5
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eChatBotDoComand
	No = 0
	Reset = 5
	Send_PlayerUpdate = 13
	Heal = 15
	Auto_Miner_Buy = 16
	Auto_Miner_Sell = 17
	Auto_Miner_Get = 18
  Auto_Miner_GetAll = 19
  Auto_Miner_Fuel = 20
  ''' <summary>
  ''' Every member here has an explicit code, and declaration order is not numeric order: this 63
  ''' sits between 20 and 26. Enum.GetValues returns the members sorted by value, and an integer
  ''' with no listed code casts to an unnamed value.
  ''' </summary>
  Auto_Miner_GetMulti = 63
  CSW_Start = 26
  Cancel = 32
  Server_Stop = 33
  Get_Ship_Down = 35
  Full_Survival = 36
  CB_Start = 39
  Tool_Save = 40
  Destroy_Structure = 46
  Server_Restart = 53
  Tool_Restart = 54
  Get_Ship_Here = 55
  GoTo_Ship = 56
  Faction_Chat = 61
  CB_GoHome = 66
  CB_WarpTo = 67
  CB_WarpShipTo = 68
  EV_Start = 72
  EV_Exit = 73
  Faction_Whisper = 74
  Kick = 76
  Ban = 77
  EV_Restart = 85
  CB_WarpToPlayer = 86
  WarpRescue = 87
  EV_Spawn = 94
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eChatBot_Rights
	None
	Level_1
	Level_2
End Enum
