' Tracks the own player's position over time and widens an axis-aligned bounding box around every
' position seen. Loading stops early with a message when no own player ID is configured, leaving
' SelectedPlayer Nothing so Start and the checks do nothing. Start seeds the box as a single point
' at the current coordinates and starts a 4-second timer; each tick, or Check Now, fetches fresh
' coordinates and pushes the From/To limits outward. BB is the DataContext, and closing the window
' stops and disposes the timer.
Imports System.Windows
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
Public Class Player_Coordinates_Track_BoundingBox
  

    Private SelectedPlayer As clsPlayer


    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a pool thread, not the UI thread.
    ''' </summary>
    Private WithEvents CheckTimer As New Timers.Timer

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)

        Sys.DStore.WindowSize_Col.Load(Me, "")

        If Sys.DStore.Config.Own_Player_ID = 0 Then

            Dim er As MsgBoxResult = MsgBox(GB.L(803), MsgBoxStyle.Information)

            Exit Sub

        End If
        SelectedPlayer = Sys.DStore.Player_Col.Find_SteamID(Sys.DStore.Config.Own_Player_ID)


        Me.DataContext = BB

    End Sub

    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
    End Sub

    Private Sub Window_Closed(sender As Object, e As EventArgs)
        Call StopTimer()

        CheckTimer.Dispose()
        CheckTimer = Nothing
    End Sub


    ''' <summary>
    ''' Created at field initialisation so it already exists when Window_Loaded assigns it as
    ''' DataContext; Start overwrites all six limits, discarding any earlier box.
    ''' </summary>
    Dim BB As New clsBoundingBox


    Private Sub btnStart_Click(sender As Object, e As RoutedEventArgs)

        If SelectedPlayer Is Nothing Then Exit Sub

        BB.OW_From = SelectedPlayer.Coordinates.EW
        BB.OW_To = SelectedPlayer.Coordinates.EW

        BB.Height_From = SelectedPlayer.Coordinates.Height
        BB.Height_To = SelectedPlayer.Coordinates.Height

        BB.NS_From = SelectedPlayer.Coordinates.NS
        BB.NS_To = SelectedPlayer.Coordinates.NS

        ' Interval is in milliseconds, so one check every 4 seconds.
        CheckTimer.Interval = 4000
        CheckTimer.Start()

    End Sub
    Private Sub StopTimer()

        If CheckTimer Is Nothing = False Then
            CheckTimer.Stop()
        End If

    End Sub

    Private Sub btnCheckNow_Click(sender As Object, e As RoutedEventArgs)

        _CheckCoords()

    End Sub

    Private Sub btnFinish_Click(sender As Object, e As RoutedEventArgs)

        Me.Close()

    End Sub

    Public Sub _CheckTimerElapsed() Handles CheckTimer.Elapsed

        ' Stopping during the check keeps a slow server round trip from overlapping the next tick;
        ' restarting afterwards puts the next tick 4 seconds after this check ends.
        Me.CheckTimer.Stop()

        _CheckCoords()

        Me.CheckTimer.Start()

    End Sub
    Private Sub _CheckCoords()

        If SelectedPlayer Is Nothing Then Exit Sub

        ' The comparisons below read SelectedPlayer.Coordinates directly after this call.
        Sys.TMD_Server.GetCoordinatesAndWait(SelectedPlayer.Private_ID, eTyp.INFO)

        ' Each axis only ever widens: with OW_From and OW_To at 100 and a new EW of 95, OW_From
        ' becomes 95 and OW_To stays 100.
        If SelectedPlayer.Coordinates.EW < BB.OW_From Then BB.OW_From = SelectedPlayer.Coordinates.EW
        If SelectedPlayer.Coordinates.EW > BB.OW_To Then BB.OW_To = SelectedPlayer.Coordinates.EW

        If SelectedPlayer.Coordinates.Height < BB.Height_From Then BB.Height_From = SelectedPlayer.Coordinates.Height
        If SelectedPlayer.Coordinates.Height > BB.Height_To Then BB.Height_To = SelectedPlayer.Coordinates.Height

        If SelectedPlayer.Coordinates.NS < BB.NS_From Then BB.NS_From = SelectedPlayer.Coordinates.NS
        If SelectedPlayer.Coordinates.NS > BB.NS_To Then BB.NS_To = SelectedPlayer.Coordinates.NS

    End Sub

#Region "AlleMarkieren"


    Private Sub Txt_SelectAll(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If sender Is Nothing = False Then

            ' sender is late-bound as Object, so SelectAll is resolved at run time on whatever
            ' control raised the event.
            sender.SelectAll()

        End If

    End Sub
    Private Sub Txt_SelectivelyIgnoreMouseButton(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        If sender Is Nothing = False Then

            ' A click on an unfocused box is swallowed and focus set instead, so the select-all on
            ' focus is not undone by the click placing the caret.
            If Not sender.IsKeyboardFocusWithin Then

                e.Handled = True

                sender.Focus()

            End If

        End If

    End Sub

#End Region

End Class
End Namespace
