' Edits autominer records in a grid through a DataGridEditor backed by Autominer_DataAccess and
' guarded by a lock on the wdAutoMiner table. On load the window restores its size, builds the
' editor and calls LoadData, which raises LoadValues so Col_OnReload can supply the records. The
' buttons save, remove all records or refresh owner names, and each path ends by closing the
' window or reloading the grid.
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class Autominer_Edit

	Private acc As Autominer_DataAccess
	Private Const LockTableName As String = "wdAutoMiner"

	Private WithEvents dtgEdit As DataGridEditor
	''' <summary>
	''' Zero means all records; any other value is passed to GetPlayer and shown in the title.
	''' Window_Loaded reads it, so it must be set before the window loads.
	''' </summary>
	Public ShowOnlyPlayer As Long = 0

	Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Load(Me, "")

		acc = New Autominer_DataAccess
		' acc has to exist first because the editor is handed it here.
		dtgEdit = New DataGridEditor(Me, acc, LockTableName, dtgAutoMiner, txtOverlay)

		' CheckLock runs in every case, and the grid becomes read-only when it fails or when the
		' tool is a remote slave.
		If Not dtgEdit.CheckLock() OrElse Sys.DStore.Config.Is_Remote_Slave_Tool Then
			dtgAutoMiner.IsReadOnly = True
			dtgEdit.CanEdit = False
		End If

		If ShowOnlyPlayer <> 0 Then
			Set_Title()
		End If

		Dim res = dtgEdit.LoadData()
	End Sub

	Private Sub Set_Title(Optional Extra As String = "")
		Title = "Show Autominer for selected Player"
		If ShowOnlyPlayer <> 0 Then
			' With ShowOnlyPlayer = 42 the title becomes "Show Autominer for selected Player -
			' 42".
			Title = Title & " - " & CStr(ShowOnlyPlayer)
		End If
	End Sub

#Region "Load / Save  / Refresh Data"
	''' <summary>
	''' Success is passed ByRef so the editor learns the load worked.
	''' </summary>
	Private Sub Col_OnReload(ByRef Success As Boolean) Handles dtgEdit.LoadValues
		If Sys.DStore.Config.Is_Remote_Slave_Tool Then
			' In remote-slave mode the records come through the sync server and are then read from
			' Sys.tempAM, so the ShowOnlyPlayer filter is not applied.
			Dim res = CType(Sys.TMD_Server, SyncClientHandler).Get_Data(Sync.eDataExchange.Autominer, Nothing)
			dtgEdit.Data = Sys.tempAM
			Success = True
			Exit Sub
		End If
		If ShowOnlyPlayer <> 0 Then
			dtgEdit.Data = acc.GetPlayer(ShowOnlyPlayer)
		Else
			dtgEdit.Data = acc.GetAll
		End If
		Success = True
	End Sub
#End Region

	Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
		Sys.DStore.WindowSize_Col.Save(Me, "")
		dtgEdit.SaveChanges()
		Close()
	End Sub

	Private Sub Window_Closed(sender As Object, e As EventArgs)
		dtgEdit.Unload()

		' Setting a WithEvents field to Nothing detaches its LoadValues handler.
		dtgEdit = Nothing
	End Sub

	Private Sub btnRemoveAll_Click(sender As Object, e As RoutedEventArgs)
		' CanEdit is False when the lock failed or the tool is a remote slave.
		If dtgEdit.CanEdit = False Then Exit Sub
		If MsgBox("Remove all Entries?", MsgBoxStyle.YesNo, Title) <> MsgBoxResult.Yes Then Exit Sub

		' RemoveAll goes through acc and not the editor, so the grid is reloaded afterwards.
		Dim res = acc.RemoveAll()

		Dim t = dtgEdit.LoadData
	End Sub

	Private Sub btnCheckNames_Click(sender As Object, e As RoutedEventArgs)
		If Sys.DStore.Config.Is_Slave_Tool Then
			Exit Sub 'no need to access data!
		End If
		If dtgEdit.CanEdit = False Then Exit Sub

		If MsgBox("Gather latest player names from database? This will change entries under certain conditions!", MsgBoxStyle.YesNo, Title) <> MsgBoxResult.Yes Then Exit Sub

		Dim Name As String = ""
		' A name is only overwritten when the owner ID is nonzero and the lookup returns a
		' non-empty name, so records with no match keep their stored name.
		For Each rec As clsAutoMiner In acc.GetAll
			If rec.Owner_ID <> 0 Then
				Name = Sys.DStore.Player_Col.Find_SteamID(rec.Owner_ID).Name
				If Name <> "" Then rec.Owner_Name = Name
			End If
		Next

		acc.SaveChanges()

		dtgEdit.LoadData()
	End Sub
End Class
End Namespace
