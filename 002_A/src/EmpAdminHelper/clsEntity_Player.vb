' Holds a profile name plus a nullable former team ID and former name.
Imports EmpAdminHelper

Namespace EmpAdminHelper
Public Class clsEntity_Player
    Inherits clsEntity
    Public Profile_Name As String
    Public Old_Player_Team_ID As Long?
    Public Old_Profile_Name As String

End Class
End Namespace
