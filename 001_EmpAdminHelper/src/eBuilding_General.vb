Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eBuilding_General
    ''' <summary>
    ''' Other = 0 is also an unset value's default, so unset and "Other" look alike.
    ''' </summary>
    Other = 0
    SV = 1
    CV = 2
    Base = 3
    Hover = 4
    POI = 5
    Meteorite = 6
    Drone = 7
End Enum
