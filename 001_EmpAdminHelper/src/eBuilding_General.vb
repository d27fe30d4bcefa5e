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
    ''' <summary>
    ''' The building kinds the playfield map draws with their own icons. None is the kind of every
    ''' other structure type, which the map leaves out.
    ''' </summary>
    Industry = 8
    Res = 9
    Research = 10
    Energy = 11
    Drop = 12
    Weapon = 13
    Special = 14
    None = 15
End Enum
