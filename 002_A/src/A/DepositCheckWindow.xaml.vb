' Lists deposit check results in a grid grouped by one property, loading them off the UI thread.
' Window_Loaded restores the window size and calls Reload_Anzeige, which shows a wait cursor and
' overlay and starts _Laden_Thread on a task. That task fills Deposits, and its Finally always
' calls Update_Form, which queues Daten_Anzeigen on the dispatcher to bind the grid and remove the
' overlay. Context-menu handlers act on the selected row: warp the own player there, save its
' coordinates, or wipe that playfield's POIs and reload.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper
Imports EmpAdminHelper.Functions.DepositCheck
Imports EmpAdminHelper.WipePlayfield

Namespace A
Public Class DepositCheckWindow


    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)

        Sys.DStore.WindowSize_Col.Load(Me, "")

        Call Reload_Anzeige()


    End Sub


    ''' <summary>
    ''' Written by the background task and read by Daten_Anzeigen on the UI thread; the dispatcher
    ''' hop in Update_Form keeps the read after the write.
    ''' </summary>
    Private Deposits As List(Of clsDepositCheck)

#Region "Reload"

    Public Function Reload_Anzeige() As Task

        'Lade Thread
        System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait
        ' The overlay is raised to z-index 1000 so it covers the grid while loading;
        ' Daten_Anzeigen lowers it back to 0.
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)

        ' The returned task ends when loading ends, but the overlay is removed later by the queued
        ' Daten_Anzeigen, not by task completion.
        Return Task.Factory.StartNew(AddressOf _Laden_Thread)

    End Function

    Private Sub _Laden_Thread()

        Try
            'Laden

            _Laden()

        Catch ex As Exception
            Log_Exception(ex, GB.L(612), "")
        Finally
            'Fertig geladen
            Update_Form()
        End Try

    End Sub
    Private Sub _Laden()

        Try

            ' On failure Deposits keeps its previous list, or Nothing on the first load.
            Deposits = DepositCheck.GetDeposits("")

        Catch ex As Exception
            Log_Exception(ex, GB.L(613), "")
        End Try

    End Sub
    Private Delegate Sub Laden_Fertig()
    Public Sub Update_Form()

        Try

            Dim D As New Laden_Fertig(AddressOf Daten_Anzeigen)

            ' _Laden_Thread runs on a pool thread, and WPF controls may only be touched from their
            ' dispatcher thread, so the display step is queued rather than called. Nothing waits
            ' on O.
            Dim O As DispatcherOperation = Me.Dispatcher.BeginInvoke(DispatcherPriority.Render, D)

        Catch ex As Exception

        End Try

    End Sub
    Private Sub Daten_Anzeigen()

        'Cursor definitiv auf standard 
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)

        'Daten anzeigen
        dtgDaten.ItemsSource = Deposits

        Dim Col As CollectionView = CollectionViewSource.GetDefaultView(dtgDaten.ItemsSource)
        ' With no list (the first load failed) there is no view to group.
        If Col Is Nothing Then Exit Sub

        ' Clearing first keeps repeated reloads from stacking a second grouping on the same
        ' default view.
        Col.GroupDescriptions.Clear()
        Col.GroupDescriptions.Add(New PropertyGroupDescription(GB.L(614)))

    End Sub

#End Region

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)

        Sys.DStore.WindowSize_Col.Save(Me, "")

        Me.Close()

    End Sub

    Private Sub mnuWarpTo_Click(sender As Object, e As RoutedEventArgs)
        Try

            ' Each menu handler does nothing without a selected row, and this one swallows any
            ' exception silently.
            If dtgDaten.SelectedItem Is Nothing = False Then

                Dim DC As clsDepositCheck = DirectCast(dtgDaten.SelectedItem, clsDepositCheck)

                ' Coordinates go in NS, Height, EW order, the same order used for the saved
                ' coordinates below.
                Player_Edit.WarpTo(Sys.DStore.Config.Own_Player_ID, DC.Playfield, DC.Coordinates.NS, DC.Coordinates.Height, DC.Coordinates.EW, True, GB.L(1165))

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuSaveCoordinates_Click(sender As Object, e As RoutedEventArgs)
        Try

            If dtgDaten.SelectedItem Is Nothing = False Then

                Dim DC As clsDepositCheck = DirectCast(dtgDaten.SelectedItem, clsDepositCheck)

                Sys.Saved_Coordinates = New clsSaved_Coordinates(DC.Playfield, DC.Coordinates.NS, DC.Coordinates.Height, DC.Coordinates.EW, DC.Deposit & GB.L(615) & DC.Playfield & GB.L(616))

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuResetPlayfield_Click(sender As Object, e As RoutedEventArgs)
        Try

            If dtgDaten.SelectedItem Is Nothing = False Then

                Dim DC As clsDepositCheck = DirectCast(dtgDaten.SelectedItem, clsDepositCheck)

                ' Answering No leaves before anything is wiped.
                If MsgBox(GB.L(617) & DC.Playfield & GB.L(618), MsgBoxStyle.YesNo, Me.Title) = MsgBoxResult.No Then Exit Sub

                Call Playfields_Wipe(DC.Playfield, eWipeOption.POIs)

                ' Reloads so the grid reflects the wiped playfield.
                Call Reload_Anzeige()

            End If

        Catch ex As Exception
            Log_Exception(ex, NameOf(mnuResetPlayfield_Click))
        End Try
    End Sub
End Class
End Namespace
