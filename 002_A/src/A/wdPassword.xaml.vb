Imports System.Windows

Namespace A
''' <summary>Asks for a password or token without showing it.</summary>
Public Class wdPassword

    ''' <summary>The password confirmed with OK; "" when the dialog is cancelled.</summary>
    Public ReadOnly Property Password As String = ""

    ''' <summary>What is asked for, shown above the box.</summary>
    Public Property Description As String
        Get
            Return txtDescription.Text
        End Get
        Set(value As String)
            txtDescription.Text = value
        End Set
    End Property

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        pwdPassword.Focus()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        _Password = pwdPassword.Password
        DialogResult = True
    End Sub

End Class
End Namespace
