' Dialog for setting a player's forced playfield. The caller sets Item before showing it, and the
' playfield list is read once when the window is constructed. The select button writes the chosen
' entry straight into Item.Forced_Playfield.
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class ForcedPlayfieldWindow
	Public Parent As Window
	Public Item As clsPlayer

	Private mPlayfields As List(Of String) = Playfield_DataAccess.GetPlayfields_s()

	Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Load(Me, "")

		Me.DataContext = Item
	End Sub

	Private Sub btnÜbernehmen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Save(Me, "")

		Me.DialogResult = True
	End Sub

	Private Sub btnSelectPlayfield_Click(sender As Object, e As RoutedEventArgs)
		Item.Forced_Playfield = PlayfieldSelectWindow.Select(Me, mPlayfields, Item.Forced_Playfield)
	End Sub
End Class
End Namespace
