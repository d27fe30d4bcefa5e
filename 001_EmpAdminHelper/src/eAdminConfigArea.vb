' Names three admin config areas, numbered 0 to 2, converted through EnumTypeConverter.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eAdminConfigArea
    No = 0
    Elevated = 1
    Banned = 2
End Enum
