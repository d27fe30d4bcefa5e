' Holds two version strings as constants visible only inside this assembly.
Imports EmpAdminHelper
Namespace Global.A

Friend Class GlobalSettings

    Friend Const DataAccessVersion As String = "6.5.2.0"
    Friend Const CompatibleVersion As String = "3.4.0.0"

End Class
End Namespace
