Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum ePlayerLog_Type
  Empty = 0
  ''' <summary>
  ''' Buy_AM, Sell_AM and Get_AM_Tax take 11 to 13 after Survival.
  ''' </summary>
  Survival = 10
  Buy_AM
  Sell_AM
  Get_AM_Tax
  AM_Fuel = 30
  StructurelimitExploit = 35
  Kick = 46
  Ban = 47
  Info = 48
  Event_Reward = 52
  WarpRescue = 53
  EV_Spawn = 56

End Enum

Public Enum ePlayfieldLogAction
  Login
  Logout
  Enter
  Leave
  Refresh
  Chat
  Playfield_Change
  Load
  Unload
  ''' <summary>
  ''' Names the server console uses; each equals the action it stands for.
  ''' </summary>
  Enter_Server = Login
  Leave_Server = Logout
  Enter_Playfield = Enter
  Leave_Playfield = Leave
End Enum
