' Shows the login data of accounts that SecondAccountChecker reports, loading it on a background
' task. Load_Async sets a wait cursor and overlay and starts Load. Load always ends in
' Load_Data_Finished, which hands Load_Daten_GUI to the window's dispatcher. Load_Daten_GUI clears
' the cursor and overlay and binds mLoginData, which the task has written before that hand-off.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper
Imports EmpAdminHelper.Language

Namespace A
Public Class wdSuspicious_Accounts
	Private Delegate Sub DelDispatcher()
	Private mLoginData As List(Of clsPlayerLoginData)

	Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
		' The task is not awaited, so the window size is applied while the data still loads.
		Load_Async()

		Sys.DStore.WindowSize_Col.Load(Me, "")
	End Sub

	Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Save(Me, "")

		Me.Close()
	End Sub
	Public Function Load_Async() As Task
		Mouse.OverrideCursor = Cursors.Wait

		Me.txtOverlay.Visibility = Windows.Visibility.Visible
		' The raised Z-index puts the overlay above the grid until Load_Daten_GUI sets it back to
		' 0.
		Panel.SetZIndex(Me.txtOverlay, 1000)

		Return Task.Factory.StartNew(AddressOf Load)
	End Function

	Private Sub Load()
		Try
			Load_Daten()
		Catch ex As Exception
			Log_Exception(ex, GetText(eTexts.Daten_laden_Exception), "")
		Finally
			' Being in Finally, it clears the cursor and overlay even when loading failed.
			Load_Data_Finished()
		End Try
	End Sub

	Private Sub Load_Daten()
		Try
			mLoginData = SecondAccountChecker.SecondAccountChecker.GetSecondAccounts()
		Catch ex As Exception
			Log_Exception(ex, GetText(eTexts.Daten_laden_Exception), "")
		End Try
	End Sub

	Private Sub Load_Data_Finished()
		Try
			Dim tmpDispatcher As New DelDispatcher(AddressOf Load_Daten_GUI)

			' Controls may only be touched on the UI thread, so the update is queued on the
			' dispatcher.
			Dim tmpOperation As Threading.DispatcherOperation = Me.Dispatcher.BeginInvoke(Threading.DispatcherPriority.Render, tmpDispatcher)
		Catch ex As Exception

		End Try
	End Sub

	Private Sub Load_Daten_GUI()
		Mouse.OverrideCursor = Nothing

		Me.txtOverlay.Visibility = Windows.Visibility.Hidden
		Panel.SetZIndex(Me.txtOverlay, 0)

		' If GetSecondAccounts failed, mLoginData keeps its earlier value, which is Nothing on the
		' first load.
		dtgDaten.ItemsSource = mLoginData
	End Sub
End Class
End Namespace
