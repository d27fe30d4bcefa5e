''' <summary>
''' The help text of the server console's commands, shown by the console's help button.
''' </summary>
Public Class Commands_Telnet

    ''' <summary>
    ''' The text lives in the tool's hidden resources (EAH.Resources, name TelnetHelp), which are not shipped;
    ''' so it is empty here.
    ''' </summary>
    Public Shared ReadOnly Property TelnetHelp As String
        Get
            Return ""
        End Get
    End Property
End Class
