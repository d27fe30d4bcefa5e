' Lists the players in the Players collection, which the caller sets before the window loads, and
' lets the user ban the selected player. A ban needs a yes/no confirmation and a duration chosen
' in a modal dialog. BanPlayer is then called with the player's ID and the duration text.
' Accepting saves the window size and closes.
Imports System.Windows
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys
Imports EmpAdminHelper.Player_Edit

Namespace A
Public Class wdPlayer_List
    Public Players As clsPlayer_Col

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me)


        ' Clearing ItemsSource first makes the grid rebind and regenerate its columns even when Players
        ' is the same collection instance as before.
        dtgPlayer.ItemsSource = Nothing
        dtgPlayer.ItemsSource = Players
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me)
        Close()
    End Sub

    Private Sub MnuBan_OnClick(sender As Object, e As RoutedEventArgs)
        If Not dtgPlayer.SelectedItem Is Nothing Then
            If MsgBox(GB.I(4037), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                'Ban
                Dim wd As New Window_Ban_Duration_Select
                wd.Owner = Me
                Dim erg = wd.ShowDialog
                ' Cancelling the duration dialog stops the ban with no further call.
                If erg <> True Then Exit Sub

                BanPlayer(CType(dtgPlayer.SelectedItem, clsPlayer).ID, wd.cmbBanDuration.Text)

                wd = Nothing
            End If
        End If
    End Sub

End Class
End Namespace
