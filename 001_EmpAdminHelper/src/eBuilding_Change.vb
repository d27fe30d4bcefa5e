' Names kinds of building change, numbered 0 to 8, with None as 0, which is the enum's default
' value.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eBuilding_Change
    None = 0
    Name = 1
    Owner = 2
    Faction = 3
    Playfield = 4
    Deleted = 5
    SetPublic = 6
    Decored = 7
    Created = 8
End Enum
