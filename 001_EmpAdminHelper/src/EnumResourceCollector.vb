Imports System.ComponentModel

''' <summary>
''' Message_Player to Player_SetPosition count from 0 to 10, so inserting among them shifts their
''' values.
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eOffline_Job_Action
  <Description("Send message to player")> Message_Player
  <Description("Change faction of player")> Change_Faction
  <Description("Remove faction of player")> Remove_Faction
  <Description("Warp player")> Warp_Player
  <Description("Spawn ship")> Spawn_Ship
  <Description("Player after CSW")> Player_After_CSW
  <Description("Destroy structure")> Destroy_Structure
  <Description("Set faction structure")> Set_Faction_Structure
  <Description("Set faction-private for structure")> Set_Faction_Private_Structure
  <Description("Set structure to private when player gets online")> Set_Private_Structure_WhenPlayerOnline
  <Description("Player set position on same playfield")> Player_SetPosition
  ''' <summary>
  ''' CheckCSW is pinned at 12, leaving 11 unused. GoToShip follows as 13.
  ''' </summary>
  <Description("Check CSW")> CheckCSW = 12
  <Description("GoToShip")> GoToShip
  ''' <summary>
  ''' The console queues the message of the day under this name. It equals Message_Player and
  ''' carries its Description, so the text shown stays the same whichever name ToString picks.
  ''' </summary>
  <Description("Send message to player")> Chat = Message_Player
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eResource_Package
  NPC_Trader
  Donator
End Enum
