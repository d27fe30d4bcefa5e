Imports EmpAdminHelper
Namespace Global.A

#Region "Gamelog"
#If DEBUG Then
Public Enum GameLogMode
#Else
Friend Enum GameLogMode
#End If
    Off
    [On]
End Enum
#If DEBUG Then
Public Enum GameLogLevel
#Else
Friend Enum GameLogLevel
#End If
    None
    Info
    Warning
    [Error]
End Enum
#End Region

#If DEBUG Then
Public Enum ParseState
#Else
Friend Enum ParseState
#End If
    Idle
    Running
    Finished
End Enum


End Namespace
