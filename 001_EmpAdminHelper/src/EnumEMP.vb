Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eEntities
  Player
  Building
  ''' <summary>
  ''' Both names are used for a marked structure; both equal Building.
  ''' </summary>
  [Structure] = Building
  Structures = Building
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

  ''' <summary>
  ''' Names the windows use for members above; each equals the member it stands for. The
  ''' faction names match the structure menu's Polaris, Talon, Aln, Kriel, Pirates and Traders
  ''' entries.
  ''' </summary>
  Kein_Owner = None
  Player = [Privat]
  Polaris_mk3 = [Polaris]
  FARLANE_Army = [Talon]
  MES_Galdos = [Alien]
  Fed_Krieg = [Kriel]
  The_World__ = [Pirates]
  Traders = [Trader]

  ''' <summary>
  ''' Owners with no member above, pinned after Decored (255): Exploiter, Null (the structure
  ''' assistant stores it as Kein_Owner) and Unset (the default that asks for no faction change).
  ''' </summary>
  Exploiter = 256
  Null = 257
  Unset = 258
End Enum
