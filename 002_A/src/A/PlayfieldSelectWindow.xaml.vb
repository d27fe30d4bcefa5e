Imports System.Windows
Imports System.Windows.Input

Namespace A
''' <summary>
''' Picks one entry (a playfield) from a list: PlayfieldSelectWindow.Select opens it over the calling window and gives the
''' chosen entry, or the current one when nothing was chosen.
''' </summary>
Public Class PlayfieldSelectWindow

    Public Shared Function [Select](Owner As Window, Entries As List(Of String), Current As String) As String
        Dim Picker As New PlayfieldSelectWindow With {.Owner = Owner}
        Picker.lstEntries.ItemsSource = Entries
        Picker.lstEntries.SelectedItem = Current
        If Picker.lstEntries.SelectedItem IsNot Nothing Then Picker.lstEntries.ScrollIntoView(Picker.lstEntries.SelectedItem)

        If Picker.ShowDialog() = True AndAlso Picker.lstEntries.SelectedItem IsNot Nothing Then
            Return CStr(Picker.lstEntries.SelectedItem)
        End If
        Return Current
    End Function

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = True
    End Sub

    Private Sub lstEntries_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        If lstEntries.SelectedItem IsNot Nothing Then DialogResult = True
    End Sub

End Class
End Namespace
