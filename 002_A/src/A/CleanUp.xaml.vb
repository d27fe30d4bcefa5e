' Shows cleanup candidates from Funktionen.Get_CleanupStructures in a grid. After a yes/no prompt
' it passes that same collection to Cleanup_Structures and then rebuilds the grid.
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class CleanUp

	Private Col As New clsStructure_Cleanup_Col

	Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Load(Me, "")
		buildgrid()
	End Sub

	Private Sub buildgrid()
		' Clearing ItemsSource first makes the grid rebind to the newly fetched collection.
		dtgShips.ItemsSource = Nothing
		Col = Funktionen.Get_CleanupStructures()
		dtgShips.ItemsSource = Col
	End Sub

	Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Save(Me, "")
		Close()
	End Sub

	Private Sub BtnRemoveOld_OnClick(sender As Object, e As RoutedEventArgs)
		If MsgBox("Remove structures which no longer exist? This may take a while...", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
			Exit Sub
		End If

		Funktionen.Cleanup_Structures(Col)

		buildgrid()
	End Sub
End Class
End Namespace
