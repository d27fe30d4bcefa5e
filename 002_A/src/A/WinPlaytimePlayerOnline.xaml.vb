' Code-behind for a player statistics grid whose context-menu handlers act on the selected
' clsStatistic_Player rows through their Player. Depending on the handler, they unban, edit,
' activate, ban or delete players, or open a Steam profile. Each handler exits early when nothing
' is selected, and the destructive ones ask for confirmation first. Fenster must be set beforehand
' to become the owner of the edit and ban dialogs.
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Partial Public Class WinPlaytimePlayerOnline

    ''' <summary>
    ''' Owner window passed to PlayerEditWindow and Window_Ban_Duration_Select. It stays Nothing
    ''' unless the caller assigns it.
    ''' </summary>
    Public Fenster As Windows.Window = Nothing

    ''' <summary>
    ''' Column 1 takes the value. With fewer than two columns the index throws and the value is
    ''' only stored.
    ''' </summary>
    Public Property FullColumnVisible As Windows.Visibility
        Get
            Return _FullColumnVisible
        End Get
        Set(value As Windows.Visibility)
            _FullColumnVisible = value
            Try
                dtgStatistic.Columns.Item(1).Visibility = value
            Catch ex As Exception

            End Try
        End Set
    End Property
    Dim _FullColumnVisible As Windows.Visibility


    ''' <summary>
    ''' With exactly one selected row, the copied row is cut down to the current cell: if the
    ''' current column has DisplayIndex 2, only item 2 is kept. Other selection counts copy the
    ''' whole row, and any exception is swallowed.
    ''' </summary>
    Private Sub dtgStatistic_CopyingRowClipboardContent(sender As Object, e As Windows.Controls.DataGridRowClipboardEventArgs)
        Try
            If dtgStatistic.SelectedItems IsNot Nothing Then
                Select Case dtgStatistic.SelectedItems.Count
                    Case 1
                        Dim i As Windows.Controls.DataGridClipboardCellContent = e.ClipboardRowContent.Item(dtgStatistic.CurrentCell.Column.DisplayIndex)
                        e.ClipboardRowContent.Clear()
                        e.ClipboardRowContent.Add(i)
                    Case Else
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuUnBan_Click(sender As Object, e As RoutedEventArgs)
        If dtgStatistic.SelectedItem Is Nothing Then Exit Sub
        If MsgBox("Are you sure to unban the selected players?", vbYesNo) = vbYes Then
            ' The loop's upper bound is evaluated once, so the check below stops it if the
            ' selection shrinks while players are being unbanned.
            For i As Integer = 0 To dtgStatistic.SelectedItems.Count - 1
                If i >= dtgStatistic.SelectedItems.Count Then Exit For
                Dim x As clsPlayer = DirectCast(dtgStatistic.SelectedItems.Item(i), clsStatistic_Player).Player
                Sys.Sys.Telnet_Con.UnBan_Player(x.ID)
                ' The unban is sent over telnet first. Then the store's own instance, found by the
                ' same ID, gets BanedUntil one minute in the past and Baned cleared.
                x = Sys.Sys.DStore.Player_Col.Find_SteamID(x.ID)
                x.BanedUntil = Now.AddMinutes(-1)
                x.Baned = False
            Next
        End If
    End Sub

    Private Sub mnuChangePlayerInGame_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgStatistic.SelectedItem Is Nothing Then Exit Sub
            PlayerEditWindow.ShowDialog(DirectCast(dtgStatistic.SelectedItem, clsStatistic_Player).Player, Fenster)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnuActivate_Click(sender As Object, e As RoutedEventArgs)
        If dtgStatistic.SelectedItem Is Nothing Then Exit Sub
        If MsgBox("Are you sure you want to activate the selected players?", vbYesNo) = vbYes Then
            ' A single data-access context stamps Letzte_Aenderung on every selected player's
            ' entity. SaveChanges then commits them all at once, and the context is disposed
            ' afterwards.
            Using dataAccess = New Player_DataAccess()
                Dim x As clsPlayer
                For i As Integer = 0 To dtgStatistic.SelectedItems.Count - 1
                    If i >= dtgStatistic.SelectedItems.Count Then Exit For
                    x = DirectCast(dtgStatistic.SelectedItems.Item(i), clsStatistic_Player).Player
                    DirectCast(dataAccess.GetEntity(x.ID), clsPlayer).Letzte_Aenderung = Now
                Next
                dataAccess.SaveChanges()
            End Using
            MsgBox("To use the player again on the server, you must be online on the server when restarting.", MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub mnuSteamProfile_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgStatistic.SelectedItem Is Nothing Then Exit Sub
            ' Builds the profile URL from the player ID and lets the OS open it; failures are
            ' swallowed.
            Dim con As Process = Process.Start("http://steamcommunity.com/profiles/" & DirectCast(dtgStatistic.SelectedItem, clsStatistic_Player).Player.ID)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnuDeleteCompletely_Click(sender As Object, e As RoutedEventArgs)
        If dtgStatistic.SelectedItem Is Nothing Then Exit Sub
        If MsgBox("WARNING: Really delete all data?", vbYesNo) = vbYes Then
            Try
                ' Only SelectedItem is removed, even when several rows are selected. On failure
                ' the exception is logged and the success message is skipped.
                Sys.Sys.DStore.Player_Col.RemoveCompletely(DirectCast(dtgStatistic.SelectedItem, clsStatistic_Player).Player.ID)
            Catch ex As Exception
                Log.Log_Exception(ex, NameOf(mnuDeleteCompletely_Click))
                Exit Sub
            End Try
            MsgBox("Successfully deleted.", MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub mnuBan_Click(sender As Object, e As RoutedEventArgs)
        If dtgStatistic.SelectedItem Is Nothing Then Exit Sub
        If MsgBox("Are you sure you to ban the selected players?", vbYesNo) = vbYes Then
            Dim Win As New Window_Ban_Duration_Select With {.Owner = Me.Fenster}
            ' If the duration picker is cancelled or closed, nothing is banned.
            If Win.ShowDialog() <> True Then Exit Sub
            ' Only SelectedItem is banned, using the combo box text as the duration.
            Player_Edit.Player_Edit.BanPlayer(DirectCast(dtgStatistic.SelectedItem, clsStatistic_Player).Player.ID, Win.cmbBanDuration.Text)
            Win = Nothing
        End If
    End Sub

End Class
End Namespace
