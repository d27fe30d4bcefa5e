Imports System.Windows

Namespace A
''' <summary>
''' Asks for one line of text (search texts, names, numbers). The caller sets Title and, when it offers a
''' value, Text_Feld before ShowDialog, and reads Text_Feld afterwards.
''' </summary>
Public Class wdTextEingabe

    ''' <summary>
    ''' The text confirmed with OK. It starts as the value the caller set ("" by default) and keeps it when
    ''' the dialog is cancelled.
    ''' </summary>
    Public Property Text_Feld As String = ""

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        txtEingabe.Text = Text_Feld
        txtEingabe.SelectAll()
        txtEingabe.Focus()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Text_Feld = txtEingabe.Text
        DialogResult = True
    End Sub

End Class
End Namespace
