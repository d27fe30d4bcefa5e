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
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eStructureActivityType
  ''' <summary>
  ''' None is 0, and the others run from 1 to 13 in declaration order.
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
End Enum
