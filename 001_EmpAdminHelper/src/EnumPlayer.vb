' Holds player enums, all bound to EnumTypeConverter: faction kind, warning kinds, activity kinds
' and slave rights. Warning and activity numbers have gaps, so not every integer in their range is
' a member.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum ePlayerFaction
  Player
  Faction
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum ePlayerWarning
  None = 0
  CurseWord
  Control_Base
  Control_CV
  Control_Base_Class
  Control_CV_Class
  Failed_Login
  ''' <summary>
  ''' Failed_Login counts to 6 and this jumps to 8, so 7 has no name. Control_Faction_PVE_Base then
  ''' takes 10.
  ''' </summary>
  Control_SV_Class = 8
  Control_HV_Class
    Control_Faction_PVE_Base
    ''' <summary>
    ''' The jump to 12 leaves 11 unnamed. Counting on from here, Control_SV_Alliance ends at 37.
    ''' </summary>
    Control_Faction_PVP_Base = 12
    Restricted_Planet
    Control_Private_PVE_Base
    Control_Private_PVP_Base
    Control_SV
    Control_HV
    Control_Faction_PVE_Cv
    Control_Faction_PVP_Cv
    Control_Private_PVE_Cv
    Control_Private_PVP_Cv
    Control_Faction_PVE_Sv
    Control_Faction_PVP_Sv
    Control_Private_PVE_Sv
    Control_Private_PVP_Sv
    Control_Faction_PVE_Hv
    Control_Faction_PVP_Hv
    Control_Private_PVE_Hv
    Control_Private_PVP_Hv
    Control_CV_Blocks
    Control_Base_Blocks
    Control_SV_Blocks
    Control_HV_Blocks
    Control_BA_Alliance
    Control_CV_Alliance
    Control_HV_Alliance
    Control_SV_Alliance
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum ePlayerActivityType
  ''' <summary>
  ''' Every member has an explicit value, with gaps such as 1, 3 and 5. Only Console_Command has a
  ''' Description, which gives it its display text.
  ''' </summary>
  None = 0
  Death = 2
  Credits = 4
  Faction = 6
  Name = 7
  Online = 9
  Playfield = 10
  Baned = 11
  EntityID = 12

  Permission = 15
  <Description("Console Command")> Console_Command = 16
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eSlaveRights
  All
  Administrator
  Moderator
  <Description("Game Master")> Game_Master
  <Description("Read only")> Read_Only
End Enum
