Imports System.ComponentModel
Imports EmpAdminHelper.eTranslation_Entry

''' <summary>
''' all is 0, so an unassigned eWipeOption reads as all.
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eWipeOption
    all
    deposit
    terrain
    poi
    player
End Enum
