Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper
Imports EmpAdminHelper.Language

Namespace A
Public Class PL
	Private Delegate Sub DelDispatcher()
	Private mExploits As List(Of clsPlayerExploitInfo)

	Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
		Dim tmpTask As Task = Load_Async()

		Sys.DStore.WindowSize_Col.Load(Me, "")
	End Sub

	Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Save(Me, "")

		Me.Close()
	End Sub
	Public Function Load_Async() As Task
		Mouse.OverrideCursor = Cursors.Wait

		Me.txtOverlay.Visibility = Windows.Visibility.Visible
		Panel.SetZIndex(Me.txtOverlay, 1000)

		Return Task.Factory.StartNew(AddressOf Load)
	End Function

	Private Sub Load()
		Try
			Load_Daten()
		Catch ex As Exception
			Log_Exception(ex, GetText(eTexts.Daten_laden_Exception), "")
		Finally
			' Always runs, so the cursor and overlay are reset even when the check fails.
			Load_Data_Finished()
		End Try
	End Sub

	Private Sub Load_Daten()
		Try
			mExploits = PlayerExploitChecker.PlayerExploitChecker.CheckExploits()
		Catch ex As Exception
			Log_Exception(ex, GetText(eTexts.Daten_laden_Exception), "")
		End Try
	End Sub

	Private Sub Load_Data_Finished()
		Try
			Dim tmpDispatcher As New DelDispatcher(AddressOf Load_Daten_GUI)

			' The check runs off the UI thread, so the grid is filled through the Dispatcher.
			Dim tmpOperation As Threading.DispatcherOperation = Me.Dispatcher.BeginInvoke(Threading.DispatcherPriority.Render, tmpDispatcher)
		Catch ex As Exception

		End Try
	End Sub

	Private Sub Load_Daten_GUI()
		Mouse.OverrideCursor = Nothing

		Me.txtOverlay.Visibility = Windows.Visibility.Hidden
		Panel.SetZIndex(Me.txtOverlay, 0)

		dtgDaten.ItemsSource = mExploits
	End Sub

	Private Sub mnuPlayerLogs_Click(sender As Object, e As RoutedEventArgs)
		Try
			' Without a selected row the menu does nothing.
			If dtgDaten.SelectedItem Is Nothing Then
				Return
			End If

			' The row ID is looked up as a Steam ID; the dossier shows that player.
			Dim tmpWindow As New SL With {.Owner = Me, .Player = Sys.DStore.Player_Col.Find_SteamID(CType(dtgDaten.SelectedItem, clsPlayerExploitInfo).ID)}
			tmpWindow.Show()
		Catch ex As Exception

		End Try
	End Sub
End Class
End Namespace
