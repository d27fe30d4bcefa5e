' Edits the offline jobs in a grid through DataGridEditor, which guards the list with a table
' lock. Sys.Timers.CanStartOfflineJobs is false from load until Window_Closed. The grid is
' read-only when the lock is not held or the tool is a remote slave. On OK, each job without an
' entity name gets one looked up before the save. The context menu deletes the selected jobs after
' a confirmation and reloads the grid.
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class wdOffline_Jobs
    Private Offline_Job_DataAccess As EmpAdminHelper.Offline_Job_DataAccess
    Const LockTableName = "wdOffline_Job"

    Private WithEvents dtgEdit As DataGridEditor

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me)

        ' The flag is set back only in Window_Closed, so it stays off while the window is open,
        ' however the window is closed.
        Sys.Timers.CanStartOfflineJobs = False

        Me.Offline_Job_DataAccess = New Offline_Job_DataAccess()

        dtgEdit = New DataGridEditor(Me, Me.Offline_Job_DataAccess, LockTableName, dtgDaten, txtOverlay)

        ' When CanEdit is false, OK and the delete menu skip all saving and only the window size
        ' is kept.
        If dtgEdit.CheckLock() = False OrElse Sys.DStore.Config.Is_Remote_Slave_Tool = True Then
            dtgDaten.IsReadOnly = True
            dtgEdit.CanEdit = False
        End If

        Dim x = dtgEdit.LoadData
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me)

        If Me.Offline_Job_DataAccess IsNot Nothing Then
            If dtgEdit.CanEdit = True Then
                For Each i As clsOffline_Job In dtgEdit.Data
                    ' The ID's range picks the lookup: 3,000,000,000 lies above Integer.MaxValue
                    ' and is searched as a SteamID, while 5000 is searched as a structure and then
                    ' as a player's private ID.
                    If i.Entity_Name = "" Then
                        If i.Entity_ID > Integer.MaxValue Then
                            i.Entity_Name = Sys.DStore.Player_Col.Find_SteamID(i.Entity_ID).Name
                            ' Such an ID would fail the range check of the next block anyway.
                            Continue For
                        End If
                    End If

                    If i.Entity_Name = "" Then
                        If i.Entity_ID <= Integer.MaxValue Then
                            i.Entity_Name = Structure_DataAccess.GetEntity_s(i.Entity_ID).Name
                            If i.Entity_Name = "" Then
                                ' CInt cannot overflow here, because the ID was checked to be at
                                ' most Integer.MaxValue.
                                i.Entity_Name = Sys.DStore.Player_Col.Find_PrivateID(CInt(i.Entity_ID)).Name
                            End If
                        End If

                    End If

                Next

                ' Runs after the names are filled in, so the looked-up names are saved with the
                ' jobs.
                dtgEdit.SaveChanges()
            End If
        End If

        Me.Close()
    End Sub

    Private Sub Window_Closed(sender As Object, e As EventArgs)
        Sys.Timers.CanStartOfflineJobs = True
        ' Unload comes before the field is cleared, so the editor can release what it holds.
        dtgEdit.Unload()
        dtgEdit = Nothing
    End Sub

    Private Sub mnuRemoveFromlist_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Me.Offline_Job_DataAccess IsNot Nothing Then
                If dtgEdit.CanEdit = True Then
                    If dtgDaten.SelectedItems IsNot Nothing Then
                        If MsgBox("Wollen Sie die gewählten Aufträge löschen?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            ' The jobs are read from a copy, because removing them can shrink the selection.
                            Dim Selected = dtgDaten.SelectedItems.Cast(Of Object).ToList()
                            For i = 0 To Selected.Count - 1
                                If i >= Selected.Count Then Exit For ' Weil manchmal doch exit kurz vorher passiert sein kann
                                ' Each selected job is removed from the data access without
                                ' saving. The single SaveChanges below writes all the removals at
                                ' once, and LoadData then refreshes the grid.
                                Me.Offline_Job_DataAccess.Remove(Selected(i), False)
                            Next

                            Me.Offline_Job_DataAccess.SaveChanges()

                            Dim x = dtgEdit.LoadData
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' On an error the grid keeps its current rows.
            Log.Log_Exception(ex, NameOf(mnuRemoveFromlist_Click))
        End Try
    End Sub

End Class
End Namespace
