' Loads faction activity data off the UI thread. Load_Async puts up a wait cursor and overlay and
' starts Load on a background task. Load_Data_Finished then marshals Load_Daten_GUI back to the
' dispatcher to reset the overlay and bind mFactionActivities. When the tool runs as a remote
' slave, the background step first requests fresh data from the sync client.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper
Imports EmpAdminHelper.FactionActivity_DataAccess
Imports EmpAdminHelper.Language
Imports EmpAdminHelper.Sync

Namespace A
Public Class FactionActivityWindow
	Private Delegate Sub DelDispatcher()
	Private mFactionActivities As IEnumerable(Of BaseEntity)

	Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Load(Me, "")

		Dim tmpTask As Task = Load_Async()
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
			' Placed in Finally so the overlay is always removed, whether or not Load_Daten threw.
			Load_Data_Finished()
		End Try
	End Sub

	Private Sub Load_Daten()
		Try
			' As a remote slave, this requests faction activity data from the sync client, passing
			' LastUpdate_FactionActivity, before reading with GetAll_s. If Sys.TMD_Server is not a
			' SyncClientHandler, the cast throws, the exception is logged, and the list is not
			' reloaded.
			If Sys.DStore.Config.Is_Remote_Slave_Tool = True Then
				Dim tmpResult As eTCPAntwortResult

				tmpResult = CType(Sys.TMD_Server, SyncClientHandler).Get_Data(eDataExchange.FactionActivityData, Sys.DStore.Config.LastUpdate_FactionActivity)
			End If

			mFactionActivities = GetAll_s()
		Catch ex As Exception
			Log_Exception(ex, GetText(eTexts.Daten_laden_Exception), "")
		End Try
	End Sub

	Public Sub Load_Data_Finished()
		Try
			Dim tmpDispatcher As New DelDispatcher(AddressOf Load_Daten_GUI)

			Me.Dispatcher.BeginInvoke(Threading.DispatcherPriority.Render, tmpDispatcher)
		Catch ex As Exception

		End Try
	End Sub

	Private Sub Load_Daten_GUI()
		Mouse.OverrideCursor = Nothing

		Me.txtOverlay.Visibility = Windows.Visibility.Hidden
		Panel.SetZIndex(Me.txtOverlay, 0)

		cntFactionActivity.DataContext = mFactionActivities
	End Sub
End Class
End Namespace
