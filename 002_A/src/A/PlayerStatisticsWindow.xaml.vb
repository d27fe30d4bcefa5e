' Shows one statistics row per stored player in a grid and can preselect a player by ID. On load
' it restores the window's size, builds the rows, binds the grid, selects Initial_Player_ID if
' given, and enables administrator-only menu items. Structure counts are not loaded with the rows;
' they are filled only when the user asks. Statistic_Players is replaced with a new collection on
' each rebuild, so every rebuild is followed by binding the grid again.
Imports System.Data.Common
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interop
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys

Namespace A
Partial Public Class PlayerStatisticsWindow
    Private Statistic_Players As New clsStatistic_Player_Col
    Public Initial_Player_ID As Long

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        ' The grid's dialogs (player edit, ban duration) are owned by this window.
        cntPlayer.Fenster = Me
        Fill_StatisticsCollection()

        cntPlayer.DataContext = Statistic_Players

        ' Zero means no preselection. The loop does not stop at a match, so if two rows share the
        ' ID, the last one stays selected.
        If Not Initial_Player_ID = 0 Then
            For Each Player_Match As clsStatistic_Player In Statistic_Players
                If Player_Match.Player.ID = Initial_Player_ID Then
                    cntPlayer.dtgStatistic.SelectedItem = Player_Match
                    cntPlayer.dtgStatistic.ScrollIntoView(Player_Match)
                End If
            Next
        End If

        ' Both menu items stay disabled unless the client is at least an administrator.
        cntPlayer.mnuDeleteCompletely.IsEnabled = DStore.Config.ClientIsAtLeast_Administrator
        cntPlayer.mnuChangePlayerInGame.IsEnabled = DStore.Config.ClientIsAtLeast_Administrator
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        'Positionsspeicherung
        DStore.WindowSize_Col.Save(Me, "")
        Me.Close()
    End Sub

    Private Sub Fill_StatisticsCollection()
        Try
            Statistic_Players = New clsStatistic_Player_Col
            ' Pending player changes are saved before all players are read, so the rows come from
            ' the saved state.
            DStore.Player_DA.SaveChanges()
            For Each FoundPlayer As BaseEntity In DStore.Player_DA.GetAll
                Dim Statistic_Player As New clsStatistic_Player
                Statistic_Player.Player = DirectCast(FoundPlayer, clsPlayer)
                Statistic_Players.Add(Statistic_Player)
            Next
        Catch ex As Exception
            ' A failure is only logged, and the collection keeps the rows added before the
            ' exception.
            Log.Log_Exception(ex, NameOf(Fill_StatisticsCollection))
        End Try

    End Sub

    Private Sub btnCheckSteamFamilyShare_Click(sender As Object, e As RoutedEventArgs)
        ' After the family-share check, the rows are rebuilt and rebound so the grid shows the new
        ' data.
        DStore.Player_Col.Check_FamShareAmount()
        Fill_StatisticsCollection()
        cntPlayer.DataContext = Statistic_Players
    End Sub

    Private Sub btnFillStatistics_Click(sender As Object, e As RoutedEventArgs)
        Mouse.OverrideCursor = Cursors.Wait

        For Each Stat As clsStatistic_Player In Statistic_Players
            With Stat
                ' Each player's structures are queried one by one, and StatsSet marks the row as
                ' filled.
                .Structures = Structure_DataAccess.Get_PlayerStructures_s(.Player.ToPlayerTemp, True)
                Stat.StatsSet = True
            End With
        Next

        Mouse.OverrideCursor = Nothing
        ' The rows do not notify, so the grid is emptied first to show the filled counts.
        cntPlayer.DataContext = Nothing
        cntPlayer.DataContext = Statistic_Players
    End Sub
End Class

End Namespace
