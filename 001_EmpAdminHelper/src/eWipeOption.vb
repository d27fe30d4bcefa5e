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
    ''' <summary>
    ''' Names the wipe callers use; each equals the option it stands for.
    ''' </summary>
    Deposits = deposit
    Ground = terrain
    POIs = poi
End Enum
