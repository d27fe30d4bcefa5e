' Holds shared enums for game version, player role, item type and faction activity, each bound to
' EnumTypeConverter.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eGameVersion
  Unknown
  Alpha_1
  Alpha_1_5
  Alpha_1_6
  Alpha_1_6_1
  Alpha_1_7
  Alpha_2
  Alpha_2_1
  Alpha_3
  Alpha_3_4
  Alpha_4
  Alpha_4_3
  Alpha_5
  Alpha_6
  Alpha_7
  Alpha_8
  Alpha_8_6
  Alpha_9
  Alpha_10
  Alpha_11
  V01
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum ePlayerRole
	Player
	''' <summary>
	''' Player is 0 and the roles climb by three to Admin at 9, so sorting by value gives Player,
	''' Gamemaster, Moderator, Admin.
	''' </summary>
	Gamemaster = 3
  Moderator = 6
  Admin = 9
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eItemType
  Other
  Block
  Device
  Weapon
  Ore
  Ingot
  Ammo
  Armor
  Food
  Medical
  Commodity
  Deco
  Farming
  Components
  Ingredients
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eFactionActivityType
	None
	Bank
End Enum
