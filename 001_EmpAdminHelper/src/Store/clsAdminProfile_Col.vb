''' <summary>An admin profile, chosen by name in the main window. Kept in the Dat store.</summary>
Public Class clsAdminProfile
    Inherits BaseEntity

    Public Property Name As String = ""
End Class

''' <summary>The admin profiles (Sys.DStore.AdminProfile_Col).</summary>
Public Class clsAdminProfile_Col
    Inherits List(Of clsAdminProfile)
End Class
