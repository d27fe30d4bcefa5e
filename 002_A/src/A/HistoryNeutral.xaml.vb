' Shows in a grid the collection that GetSinners_Total(5, True) fills, restoring the window size
' on load and saving it when the button closes the window.
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys

Namespace A
Public Class HistoryNeutral
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        Dim tmpTotal As New clsStructure_Limit_Sinn_Col()
        tmpTotal.GetSinners_Total(5, True)
        ' Clearing first makes the grid drop any previous binding.
        Me.dtgFaction.ItemsSource = Nothing
        Me.dtgFaction.ItemsSource = tmpTotal
    End Sub

    Private Sub btnÜbernehmen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me, "")
        Me.Close()
    End Sub
End Class
End Namespace
