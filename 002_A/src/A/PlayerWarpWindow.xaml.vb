' Edits a player's playfield and coordinates in a dialog, showing the player's structures as
' possible targets. The window binds to the caller's Player. The user can choose a playfield, load
' the saved coordinates, or click a structure to copy its playfield and position into Player.
' Structures load in the background: Loaded starts the task, which shows the overlay and wait
' cursor on the UI thread, queries on a worker thread, and then always goes back through the
' Dispatcher to hide the overlay and bind the list.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys


Namespace A
Partial Public Class PlayerWarpWindow
    Public Player As clsPlayer
    Private PlayfieldString As List(Of String) = Playfield_DataAccess.GetPlayfields_s
    Private Property Structure_Col As IEnumerable(Of clsStructure)

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        ' A width under 500 counts as too narrow, so the window is widened to 1500.
        If Me.Width < 500 Then Me.Width = 1500

        Me.DataContext = Player
        ' The structure list's dialogs are owned by this window.
        cntStructures.ParentWindow = Me

        If Not Saved_Coordinates Is Nothing Then
            ' The button text gets the saved entry's description appended. With no saved
            ' coordinates, the button is disabled instead.
            btnLoadSavedCoordinates.Content = GB.I(22780) & Saved_Coordinates.Description
        Else
            btnLoadSavedCoordinates.IsEnabled = False
        End If
        ' The task is not awaited, so Loaded returns at once and the window stays responsive while
        ' structures load.
        Dim tskCalcStructures = Calc_Player_Structures
    End Sub

    ''' <summary>
    ''' Must run on the UI thread, because it sets the cursor and the overlay before the worker
    ''' starts.
    ''' </summary>
    Public Function Calc_Player_Structures() As Task
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        ' Raises the overlay above the other children while loading. It is reset to 0 once loading
        ' is done.
        Panel.SetZIndex(txtOverlay, 1500)
        Return Task.Factory.StartNew(Sub()
                                         Try
                                             Calc_Player_Structures_Load()
                                         Catch ex As Exception
                                             Log.Log_Exception(ex, GB.I(40583), "")
                                         Finally
                                             ' In Finally, so the overlay and cursor are cleared
                                             ' even when the load throws.
                                             Calc_Player_Structures_Load_Callback()
                                         End Try
                                     End Sub)
    End Function

    Private Sub Calc_Player_Structures_Load()
        Try
            ' Structures are queried only when Private_ID is set. Otherwise Structure_Col stays
            ' Nothing and the list is bound to Nothing.
            If Player.Private_ID Then
                Structure_Col = Structure_DataAccess.Get_PlayerStructures_s(Player.ToPlayerTemp, False)
            End If
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(40398), "")
        End Try
    End Sub

    Delegate Sub DonWindowLoad()
    Public Sub Calc_Player_Structures_Load_Callback()
        Try
            Dim DonWindowLoadInstance As New DonWindowLoad(AddressOf Calc_Player_Structures_Load_Don)
            ' This runs on the worker thread, so the UI update is queued to the window's
            ' dispatcher, the only thread allowed to touch its controls.
            Dispatcher.BeginInvoke(DispatcherPriority.Render, DonWindowLoadInstance)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Calc_Player_Structures_Load_Don()
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)
        cntStructures.DataContext = Structure_Col
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        'Positionsspeicherung
        DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = True
    End Sub

    Private Sub btnLoadSavedCoordinates_OnClick(sender As Object, e As RoutedEventArgs)
        If Not Saved_Coordinates Is Nothing Then
            ' Each coordinate component is copied separately, and Refresh_Coordinates is called
            ' after all three are set.
            Player.Playfield = Saved_Coordinates.Playfield
            Player.Coordinates.NS = Saved_Coordinates.Koord.NS
            Player.Coordinates.Height = Saved_Coordinates.Koord.Height
            Player.Coordinates.EW = Saved_Coordinates.Koord.EW
            Player.Refresh_Coordinates()
        End If

    End Sub

    Private Sub Txt_SelectAll(sender As Object, e As RoutedEventArgs)
        If Not sender Is Nothing Then
            ' The call is late-bound because sender is typed Object. It selects all text when the
            ' box gets focus.
            sender.SelectAll()
        End If
    End Sub

    Private Sub Txt_SelectivelyIgnoreMouseButton(sender As Object, e As MouseButtonEventArgs)
        If Not sender Is Nothing Then
            ' The first click on an unfocused box only focuses it, so the click does not place the
            ' caret and clear the select-all.
            If Not sender.IsKeyboardFocusWithin Then
                e.Handled = True
                sender.Focus()
            End If
        End If
    End Sub

    Private Sub btnSelectPlayfield_Click(sender As Object, e As RoutedEventArgs)
        Player.Playfield = PlayfieldSelectWindow.Select(Me, PlayfieldString, Player.Playfield)
    End Sub

    Private Sub cntStructures_SelectionChanged(Selected_Structure As clsStructure) Handles cntStructures.SelectionChanged
        ' A cleared selection arrives as Nothing and leaves the player's position unchanged.
        If Not Selected_Structure Is Nothing Then
            Player.Playfield = Selected_Structure.Playfield
            Player.Coordinates.NS = Selected_Structure.Coordinates.NS
            Player.Coordinates.Height = Selected_Structure.Coordinates.Height
            Player.Coordinates.EW = Selected_Structure.Coordinates.EW
            Player.Refresh_Coordinates()
        End If
    End Sub
End Class
End Namespace
