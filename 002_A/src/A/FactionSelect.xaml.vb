' Lets the user pick a faction from an editable grid and hands back its ID. SelectFaction opens
' the window modally. Window_Loaded wires the DataGridEditor to the wdFactions lock and loads the
' rows. The confirm button stores the chosen row's ID in PlayerID, saves edits and closes. Each
' row selection rebuilds the player statistics shown in cntPlayer.
Imports System.Windows
Imports System.Windows.Controls
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys

Namespace A
Public Class FactionSelect

    ''' <summary>
    ''' Holds the ID of the chosen faction row, not a player's, and stays 0 if no row was selected.
    ''' </summary>
    Public PlayerID As Long = 0
    ''' <summary>
    ''' When True, the confirm button closes the window itself instead of setting DialogResult.
    ''' </summary>
    Public [Single] As Boolean = False
    Private DataAccess As Faction_DataAccess
    Private Const LockTableName As String = "wdFactions"
    Private WithEvents dtgEdit As DataGridEditor
    Private Statistic_Player_Col As clsStatistic_Player_Col

    Public Shared Function SelectFaction() As Long
        Dim result As Long = 0
        Dim frm As New FactionSelect
        ' ShowDialog returns a nullable Boolean, and a window closed without DialogResult True
        ' counts as False here.
        If frm.ShowDialog() Then
            result = frm.PlayerID
        Else
            ' -1 marks a cancelled dialog, as distinct from 0, which is a confirm with no row
            ' selected.
            result = -1
        End If
        frm = Nothing
        Return result
    End Function

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        DataAccess = New Faction_DataAccess
        ' The editor takes DataAccess, so DataAccess has to be created first.
        dtgEdit = New DataGridEditor(Me, DataAccess, LockTableName, dtgFaction, txtOverlay)
        ' A lock held elsewhere, or a remote slave tool, makes the grid read-only (the test read the other way
        ' round: CheckLock is True when this window took the lock).
        If dtgEdit.CheckLock() = False OrElse DStore.Config.Is_Remote_Slave_Tool Then
            dtgFaction.IsReadOnly = True
            dtgEdit.CanEdit = False
        End If
        Dim r = dtgEdit.LoadData
        cntPlayer.Fenster = Me
        cntPlayer.FullColumnVisible = Visibility.Hidden
    End Sub

    Private Sub Window_Closed(sender As Object, e As EventArgs)
        ' Pending grid edits are saved before the editor reference is dropped.
        dtgEdit.Save_OnClosing()
        dtgEdit = Nothing
    End Sub

    Private Sub btnÜbernehmen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me, "")
        Try
            If dtgFaction.SelectedItem IsNot Nothing Then
                ' A failed cast is swallowed and leaves PlayerID unchanged.
                PlayerID = DirectCast(dtgFaction.SelectedItem, clsFaction).ID()
            End If
        Catch ex As Exception
        End Try
        ' Edits are saved whether or not a row was selected.
        dtgEdit.SaveChanges()
        If [Single] = True Then
            dtgFaction.ItemsSource = Nothing
            Me.Close()
        Else
            ' Setting DialogResult closes a modal window and makes ShowDialog return True.
            Me.DialogResult = True
        End If
    End Sub

    Private Sub dtgFaction_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            If dtgFaction.SelectedItem IsNot Nothing Then
                Refresh_PlayerGrid(DirectCast(dtgFaction.SelectedItem, clsFaction).ID)
                Me.cntPlayer.DataContext = Statistic_Player_Col
            Else
                Me.cntPlayer.DataContext = Nothing
            End If
        Catch ex As Exception
            'Do nothing
        End Try
    End Sub

    Private Sub Refresh_PlayerGrid(FactionID As Integer)
        Try
            ' A new collection is built on each call; if an exception occurs, the partly filled
            ' one stays and the caller still assigns it as DataContext.
            Statistic_Player_Col = New clsStatistic_Player_Col
            For Each _Player In DStore.Player_Col.Get_Faction(FactionID)
                Dim _Statistic_Player As New clsStatistic_Player
                _Statistic_Player.Player = _Player
                Statistic_Player_Col.Add(_Statistic_Player)
            Next
        Catch
        End Try
    End Sub

    Private Sub mnuRemoveFromlist_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' A read-only window (CanEdit False) saves nothing in SaveChanges, so it removes nothing either.
            If dtgEdit.CanEdit = False Then Exit Sub
            If dtgFaction.SelectedItems IsNot Nothing Then
                If MsgBox(GB.I(34323), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    ' The rows are read from a copy of the selection, because the selection can
                    ' shrink while rows are being deleted.
                    Dim Selected = dtgFaction.SelectedItems.Cast(Of Object).ToList()
                    For index As Integer = 0 To Selected.Count - 1
                        If index >= Selected.Count Then
                            Exit For
                        End If
                        DataAccess.WriteToDB_Delete(Selected(index).ID, False)
                    Next
                    ' The confirmation appears once, after all deletes.
                    MsgBox(GB.I(8280), MsgBoxStyle.Information)
                End If
            End If
        Catch
        End Try
    End Sub

End Class
End Namespace
