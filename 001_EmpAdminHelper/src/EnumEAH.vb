Imports System.ComponentModel

''' <summary>
''' The tool's part in the master/slave sync. The code names each mode under several names, so they
''' share values: 0 no sync; 1 the master, which owns the game server; 2 a slave on another machine,
''' which fetches its data from the master over the sync connection (Is_Remote_Slave_Tool).
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eSyncType
  Off = 0
  Master = 1
  Slave = 2
  None = 0
  None_Active = 0
  Server = 1
  eLocal = 1
  Client = 2
  Is_Client = 2
  eRemote = 2
  Slave_to_local_Database_Master_File = 2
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
