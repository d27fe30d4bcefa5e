Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eEntities
  Player
  Building
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eOwnership
	[Faction]
	[Privat]

	[Zirax]
	[Predator]
	[Prey]
	[Admin]
	[Talon]
	[Polaris]
	[Alien]
	[Pirates]
	[Kriel]
	[UCH]
	[Trader]
	[Civilian]
	''' <summary>
	''' None through Decored are pinned at 252 to 255, well apart from Faction to Civilian at 0 to
	''' 13.
	''' </summary>
	None = 252
  [Public] = 253
  Main = 254
  Decored = 255
End Enum
