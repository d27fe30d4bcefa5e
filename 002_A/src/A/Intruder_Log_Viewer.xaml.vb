' Shows the intruder log in a grid, loading it on a background task while a wait cursor and an
' overlay cover the window. Fill_Intruder_Log starts LoadData on a worker thread, and LoadData
' stores the entries in intruder_log_col. Whatever the outcome, dataComplete posts onDataComplete
' to the UI dispatcher, which removes the overlay and binds the grid. The context menu on a
' selected entry either warps the own player to the intruded structure or opens an impersonation
' window for the intruder.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
Public Class Intruder_Log_Viewer

	''' <summary>
	''' The window that opened this one (the main window). The caller must set this; both context
	''' menu actions do nothing while it is Nothing. It also owns the impersonation window.
	''' </summary>
	Public Col As Window

	Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Load(Me, "")

		' The task is not awaited, so Window_Loaded returns while loading is still running.
		Dim t = Fill_Intruder_Log
	End Sub

	Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Save(Me, "")
		Close()
	End Sub

#Region "Load / Save  / Refresh Data"

	Private Sub LoadData()
		Try
			' In remote-slave mode it first asks the sync server for intruder-log data and passes
			' the last intruder-log update time.
			If Sys.DStore.Config.Is_Remote_Slave_Tool Then CType(Sys.TMD_Server, SyncClientHandler).Get_Data(Sync.eDataExchange.Intruder_Log, Sys.DStore.Config.LastUpdate_Intruder_Log)
			intruder_log_col = Intruder_Log_DataAccess.GetAll_s
		Catch ex As Exception
			Log_Exception(ex, "Error attempting to LoadData", "")
		End Try
	End Sub

	''' <summary>
	''' The worker thread writes this field and the UI thread reads it in onDataComplete, which is
	''' queued only after the write.
	''' </summary>
	Private intruder_log_col As IEnumerable(Of BaseEntity)

	Public Function Fill_Intruder_Log() As Task
		Mouse.OverrideCursor = Cursors.Wait
		txtOverlay.Visibility = Visibility.Visible
		Panel.SetZIndex(txtOverlay, 1000)
		Return Task.Factory.StartNew(Sub()
										 Try
											 LoadData()
										 Catch ex As Exception
											 Log_Exception(ex, "Error attempting to load the Intruder Log", "")
										 Finally
											 ' It sits in Finally so the cursor and overlay are
											 ' reset even when loading throws.
											 dataComplete()
										 End Try
									 End Sub)

	End Function

	Private Delegate Sub dataInvoke()
	Public Sub dataComplete()
		Try
			Dim d As New dataInvoke(AddressOf onDataComplete)
			' Controls may only be touched on the UI thread, so the reset is queued there at
			' Render priority.
			Dispatcher.BeginInvoke(DispatcherPriority.Render, d)

		Catch ex As Exception

		End Try
	End Sub

	Private Sub onDataComplete()
		Mouse.OverrideCursor = Nothing
		txtOverlay.Visibility = Visibility.Hidden
		Panel.SetZIndex(txtOverlay, 0)
		' If LoadData failed, this field keeps its previous value, which is Nothing on the first
		' load, so the grid stays empty.
		dtgIntruderLog.ItemsSource = intruder_log_col
	End Sub

#End Region

	Private Sub MnuWarpTo_OnClick(sender As Object, e As RoutedEventArgs)
		If Col Is Nothing Then Exit Sub
		Try
			If dtgIntruderLog.SelectedItem IsNot Nothing Then
				' The structure is looked up by the entry's Intruded_Structure_ID, and its
				' playfield and coordinates become the warp target.
				Dim intruded_structure As clsStructure = Structure_DataAccess.GetEntity_s(CType(dtgIntruderLog.SelectedItem, clsIntruder_Log).Intruded_Structure_ID)

				' The own player is the one warped, using the ID from Config.Own_Player_ID, and
				' the coordinates are passed in NS, Height, EW order.
				Player_Edit.Player_Edit.WarpTo(Sys.DStore.Config.Own_Player_ID, intruded_structure.Playfield, intruded_structure.Coordinates.NS, intruded_structure.Coordinates.Height, intruded_structure.Coordinates.EW, True, "Function was called from Intruder Log.")

			End If
		Catch ex As Exception
			Log_Exception(ex, NameOf(MnuWarpTo_OnClick))
		End Try
	End Sub

	Private Sub MnuImpersonate_OnClick(sender As Object, e As RoutedEventArgs)
		If Col Is Nothing Then Exit Sub
		Try
			If dtgIntruderLog.SelectedItem IsNot Nothing Then
				Dim AllianceMember As clsPlayer = Sys.DStore.Player_Col.Find_SteamID(CType(dtgIntruderLog.SelectedItem, clsIntruder_Log).Player_ID)
				' Impersonates the logged intruder, found by the entry's Player_ID, in the
				' impersonation window the main window opens for it (keep mode, not Single).
				Dim newForm As New NewName With {.player = AllianceMember, .[Single] = False, .Owner = Col}
				newForm.Show()
			End If
		Catch ex As Exception

		End Try
	End Sub
End Class
End Namespace
