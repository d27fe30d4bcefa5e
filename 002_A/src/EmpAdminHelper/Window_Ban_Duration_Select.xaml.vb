Imports System.Windows

Namespace EmpAdminHelper
Public Class Window_Ban_Duration_Select

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")

        ' Focuses the list so the arrow keys pick a duration at once.
        Dim blnB As Boolean = cmbBanDuration.Focus()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        ' Only this button confirms: closed otherwise, the window's ShowDialog returns False.
        Me.DialogResult = True
    End Sub
End Class
End Namespace
