' Maps faction names to fixed, gapped codes, so 0, 1, 3 to 5 and 8 have no member.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eAlienFaction
    Zirax = 2
    Talon = 6
    Polaris = 7
    Pirates = 9
    Kriel = 10
    UCH = 11
    Trader = 12
    Civilian = 13
End Enum
