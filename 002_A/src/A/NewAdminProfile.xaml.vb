Imports System.Windows
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Threading
Imports EmpAdminHelper.Sys.Sys
Namespace A
''' <summary>
''' Interaktionslogik für NewAdminProfile.xaml
''' </summary>
Public Class NewAdminProfile

    ''' <summary>
    ''' Restores the saved window size, then binds the grid directly to the admin profile
    ''' collection.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        dtgDaten.ItemsSource = DStore.AdminProfile_Col
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        ' Replace strips every occurrence of the looked-up text from the title before saving the
        ' size.
        DStore.WindowSize_Col.Save(Me, Replace(Me.Title, GB.I(11757), ""))

        Me.Close()
    End Sub
End Class
End Namespace
