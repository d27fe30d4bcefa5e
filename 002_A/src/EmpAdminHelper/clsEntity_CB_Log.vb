' Holds a log record's sender profile and message text, extending clsEntity.
Imports EmpAdminHelper

Namespace EmpAdminHelper
Public Class clsEntity_CB_Log
    Inherits clsEntity
    Public Sender_Profile As String
    Public Message_Text As String
End Class
End Namespace
