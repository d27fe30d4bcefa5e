Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eSyncType
  Off
  Master
  Slave
End Enum
''' <summary>
''' Every value is explicit, so reordering keeps the numbers. NoData is -1, below the 0 to 6 range.
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eCoreType
  <[Description]("No Data")> NoData = -1
  <[Description]("No Core")> NoCore = 0
  Player = 1
  Admin = 2
  <[Description]("No Faction")> NoFaction = 3
  <[Description]("No Faction Admin")> NoFactionAdmin = 4
  NPC = 5
  <[Description]("NPC Admin")> NPCAdmin = 6
End Enum
''' <summary>
''' Founder is 0, so an unassigned field of this type reads as Founder.
''' </summary>
Public Enum eFaction_Rights
  Founder
  Admin
  Member
  Apprentice
End Enum
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eFactionChange
  Delete_Faction
  Allow
  Deny
  Remove_from
End Enum
