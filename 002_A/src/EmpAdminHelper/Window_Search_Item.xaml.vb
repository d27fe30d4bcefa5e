Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace EmpAdminHelper
''' <summary>
''' Picks an item of the game from the tool's item list (Sys.DStore.Item_Col); the text box filters it by
''' name, internal name or id. Selected_Item_ID is the chosen item's id, 0 when none was chosen.
''' </summary>
Public Class Window_Search_Item

    Public ReadOnly Property Selected_Item_ID As Long = 0

    Private ReadOnly m_Items As List(Of clsItem)

    ''' <param name="ShowAll">False lists only the items marked active.</param>
    Public Sub New(ShowAll As Boolean)
        InitializeComponent()
        m_Items = Sys.DStore.Item_Col.Where(Function(x) ShowAll OrElse x.Aktiv).ToList()
        dtgItems.ItemsSource = m_Items
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim Text = txtSearch.Text.Trim().ToUpper()
        If Text = "" Then
            dtgItems.ItemsSource = m_Items
            Return
        End If
        dtgItems.ItemsSource = m_Items.Where(Function(x) If(x.Name, "").ToUpper().Contains(Text) OrElse
                                                         If(x.DevName, "").ToUpper().Contains(Text) OrElse
                                                         x.Id.ToString() = Text).ToList()
    End Sub

    Private Sub Choose()
        Dim Item = TryCast(dtgItems.SelectedItem, clsItem)
        If Item Is Nothing Then Return
        _Selected_Item_ID = Item.Id
        DialogResult = True
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Choose()
    End Sub

    Private Sub dtgItems_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Choose()
    End Sub

End Class
End Namespace
