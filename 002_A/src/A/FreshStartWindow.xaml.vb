' Dialog that edits a clsFreshStart object handed in through the public field. On load it restores
' the saved window size, fills the wipe-type list and binds the form to that object. Either button
' saves the window size and closes the dialog with a result.
Imports System.Windows
Imports System.Windows.Controls
Imports EmpAdminHelper

Namespace A
Public Class FreshStartWindow
    ''' <summary>
    ''' Must be set before the window is shown, because Window_Loaded binds this instance as the
    ''' DataContext.
    ''' </summary>
    Public FreshStart As clsFreshStart

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        ' The wipe types to choose from (each value once: some have a second name).
        cmbWipeType.ItemsSource = [Enum].GetValues(GetType(eWipeOption)).Cast(Of eWipeOption)().Distinct().ToList()
        Me.DataContext = FreshStart
    End Sub

    Private Sub btnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = False
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = True
    End Sub
End Class
End Namespace
