' Enumerations for sector icons, log flags and sector map types, each tied to EnumTypeConverter.
' EAH_Sector maps icons and map types to and from description text.
Imports System.ComponentModel
Imports YamlIO
<TypeConverter(GetType(EnumTypeConverter))> Public Enum eSectorIcon
    No
    Circle
    Hexagon
    Kite
    Pentagon
    Rhombus
    Square
    Star
    Triangle
End Enum

<TypeConverter(GetType(EnumTypeConverter))> Public Enum eLogFlags
    Disabled
    EAC
    <Description("EAC All Detail")> EAC_All_Detail
End Enum

<TypeConverter(GetType(EnumTypeConverter))> Public Enum eSectorMapType
    None
    Planet
    Station
    AsteroidField
End Enum
