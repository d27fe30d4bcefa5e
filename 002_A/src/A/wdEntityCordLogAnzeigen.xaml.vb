' Shows coordinate log entities. It lists all of them, or only those for Area_SearchAround within
' SearchAround_MaxDistance when Coordinates is set before the window loads. Get_Info covers the
' window with a wait cursor and overlay, then runs WebRequest on a background task. WebRequest
' calls Load_Request, which fills the shared Entities field. endprogress then queues
' Progress_EndCall on the UI dispatcher, which binds the results and removes the overlay.
Imports System.Resources
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper

Namespace A
Public Class wdEntityCordLogAnzeigen

	Dim Entities As IEnumerable(Of BaseEntity)
	Public Coordinates As clsCoordinates = Nothing
	Public Area_SearchAround As String = ""

	Public SearchAround_MaxDistance As Integer = 500

	Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Load(Me, "")
		If Coordinates IsNot Nothing Then
			Title = $"{SearchAround_MaxDistance} around {Area_SearchAround} ({Coordinates.ToText})"
			labSearchAround_MaxDistance.Visibility = Visibility.Visible
			txtSearchAround_MaxDistance.Visibility = Visibility.Visible
			btnSearchAround_MaxDistance.Visibility = Visibility.Visible
			txtSearchAround_MaxDistance.Text = SearchAround_MaxDistance
		End If

		' The returned task is not awaited; completion is signalled through endprogress instead.
		Dim LoadTask = Get_Info()
	End Sub

	Public Function Get_Info() As Task
		Mouse.OverrideCursor = Cursors.Wait
		txtOverlay.Visibility = Visibility.Visible
		Panel.SetZIndex(txtOverlay, 1000)

		Return Task.Factory.StartNew(AddressOf WebRequest)
	End Function

	Private Sub Load_Request()
		Try

			If Sys.DStore.Config.Is_Remote_Slave_Tool Then
				Dim Result = CType(Sys.TMD_Server, SyncClientHandler).Get_Data(Sync.eDataExchange.Coordinates_Log, Sys.DStore.Config.LastUpdate_Coordinates_Log)
			End If


			If Coordinates Is Nothing Then
				Entities = Entity_Coordinates_Log_DataAccess.GetAll_s
			Else
				Entities = Entity_Coordinates_Log_DataAccess.GetArea_s(Coordinates, Area_SearchAround, SearchAround_MaxDistance)
			End If

		Catch ex As Exception
			' A failed load is only logged, so Entities keeps its previous value, which is Nothing
			' on the first load.
			Log.Log_Exception(ex, "innerhalb des Loadrequest.", "")
		End Try
	End Sub
	Private Delegate Sub ProgressEndCallback()

	Private Sub WebRequest()
		Try
			Load_Request()
		Catch ex As Exception
			Log.Log_Exception(ex, GB.I(31453), "")
		Finally

			' This sits in Finally so the cursor and overlay are restored even when loading
			' throws.
			endprogress()
		End Try
	End Sub

	Public Sub endprogress()
		Try
			Dim asd As New ProgressEndCallback(AddressOf Progress_EndCall)
			' Controls are updated through the dispatcher because this runs on the worker thread.
			Dim Disp = Me.Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Render, asd)
		Catch ex As Exception

		End Try
	End Sub

	Private Sub Progress_EndCall()
		cntCoordinateLog.DataContext = Entities
		cntCoordinateLog.Distance = SearchAround_MaxDistance
		Mouse.OverrideCursor = Nothing
		txtOverlay.Visibility = Visibility.Hidden
		Panel.SetZIndex(txtOverlay, 0)
	End Sub

	Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Save(Me, "")
		Me.Close()
	End Sub

	Private Sub btnSearchAround_MaxDistance_Click(sender As Object, e As RoutedEventArgs)
		Try
			' Non-numeric or failing input falls back to 500; for example "750" gives 750 and
			' "abc" gives 500.
			SearchAround_MaxDistance = 500
			If IsNumeric(txtSearchAround_MaxDistance.Text) Then
				SearchAround_MaxDistance = Val(txtSearchAround_MaxDistance.Text)
			End If

		Catch ex As Exception
			SearchAround_MaxDistance = 500

		End Try
		Get_Info()
	End Sub
End Class
End Namespace
