' Holds event enums bound to EnumTypeConverter. eEventType counts 0 to 5 from Normal, and its five
' goal kinds carry Description text while Normal has none.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eEventType
    Normal

    <Description("Capture the base")> CaptureTheBase
    <Description("Reach position first")> ReachPosition_First
    <Description("Reach position all")> ReachPosition_All

    <Description("Has Item first")> HasItem_First
    <Description("Has Item all")> HasItem_All
End Enum
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eEvent_PlayfieldOwnership
  All
  Default_Faction
  Winner
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eEventWinner
	Player
	Faction
End Enum
