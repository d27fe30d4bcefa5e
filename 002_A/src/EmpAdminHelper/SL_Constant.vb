Namespace EmpAdminHelper
''' <summary>
''' Names of the properties whose change notices the coordinate holders raise.
''' </summary>
Public Module SL_Constant
    Public Const sPlayfieldProperty As String = "Playfield"
    Public Const sKoordProperty As String = "Koord"
End Module
End Namespace
