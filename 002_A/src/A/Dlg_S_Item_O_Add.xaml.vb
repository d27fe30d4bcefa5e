' Dialog that binds the clsPlayer placed in Element before it loads. Either button first saves
' through WindowSize_Col, then sets DialogResult, which closes the dialog: True for accept, False
' for cancel.
Imports System.Windows
Imports System.Windows.Controls
Imports EmpAdminHelper

Namespace A
Public Class Dlg_S_Item_O_Add

	Public Element As clsPlayer

	Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)

		Sys.DStore.WindowSize_Col.Load(Me, "")

		Me.DataContext = Element

	End Sub

	Private Sub btnAbbrechen_Click(sender As Object, e As RoutedEventArgs)

		Sys.DStore.WindowSize_Col.Save(Me, "")

		Me.DialogResult = False

	End Sub

	Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)

		' Saving on both buttons means either close path stores the window's entry.
		Sys.DStore.WindowSize_Col.Save(Me, "")

		Me.DialogResult = True

	End Sub

End Class
End Namespace
