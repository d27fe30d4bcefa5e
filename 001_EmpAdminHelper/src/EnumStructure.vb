Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eEntityBaseType
	Player
	[Structure]
End Enum

''' <summary>
''' The numbers differ from eEleonEntities. Here SV is 1 and CV is 2, there SV is 4 and CV is 3, so
''' values cannot be cast across.
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eStruct_Type
  Other
  SV
  CV
  Base
  Hover
  Sathium_Asteroid_1
  Sathium_Asteroid_2
  Sathium_Asteroid_3
  Iron_Asteroid
  Silicon_Asteroid
  Cobalt_Asteroid
  Promethium_Asteroid
  Copper_Asteroid
  Magnesium_Asteroid
  au
  Strange_Orbit_Object
  Space_Drone
  Cannon_Drone
  Escape_Pod
  Trooptransport
  Drone_Planet
  Neodymium_Asteroid
  Erestrum_Asteroid
  Zascosium_Asteroid
  Sathium_Asteroid
  Motorbike
  Minigun_Drone
  Asteroid
  Asteroid_Planet
  ''' <summary>
  ''' The building kinds the playfield map sorts into eBuilding_General, and Hand_Add for a
  ''' structure the tool spawns from a folder or blueprint file. Pinned from 29 on, after
  ''' Asteroid_Planet (28).
  ''' </summary>
  Res_1 = 29
  Res_2 = 30
  powerplant = 31
  Container = 32
  sensors = 33
  fighter_bay = 34
  weaponplattform = 35
  cloak = 36
  radartower = 37
  teleporter = 38
  terraforming = 39
  construction_base = 40
  HQ = 41
  Research = 42
  small_shield = 43
  medium_shield = 44
  large_shield = 45
  blaster = 46
  laser = 47
  rocket_launcher = 48
  plasma_launcher = 49
  missile_launcher = 50
  munition_depot = 51
  Storage = 52
  Hand_Add = 53
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eStructureActivityType
  ''' <summary>
  ''' None is 0, and Turned_On to ChatBot_Admin run from 1 to 13 in declaration order.
  ''' </summary>
  None = 0
  <Description("Turned on")> Turned_On
  <Description("Turned off")> Turned_Off
  Destroyed
  <Description("Core added")> Core_Added
  <Description("Core removed")> Core_Removed
  Warped
  <Description("Faction changed")> Faction_Changed
  Touched
  Spawned
  Regenerated
  <Description("Name changed")> Name_Changed
  CrossServerWarp
  ChatBot_Admin
  ''' <summary>
  ''' Names the windows use for the members above. Each equals the member it stands for and
  ''' carries its display text, so the text shown stays the same whichever name ToString picks.
  ''' Change is written when a structure is set back to its old owner.
  ''' </summary>
  <Description("Faction changed")> ChangedFaction = Faction_Changed
  <Description("Faction changed")> Change = Faction_Changed
  <Description("Name changed")> ChangedName = Name_Changed
  <Description("Destroyed")> Destroy = Destroyed
End Enum
