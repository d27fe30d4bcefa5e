' Lets the user fill in a structure entity that the caller assigns to Entity before showing the
' window; the window binds to it, offers blueprints from the game file and can copy the globally
' saved coordinates into it. With no blueprints it shows a message and closes itself, and on OK it
' adjusts ownership and returns DialogResult True.
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class InputWindow_StructureFile
    Public Entity As clsStructure
    ''' <summary>
    ''' Filled once when the window object is constructed, so the playfield picker shows the data as
    ''' it was at that moment.
    ''' </summary>
    Private PList As List(Of String) = Playfield_DataAccess.GetPlayfields_s

    Public ReadOnly Property Blueprint As String
        Get
            ' Guards reads made before the XAML controls exist, where an empty string stands for
            ' no choice.
            If cmbBlueprint Is Nothing Then Return ""
            Return cmbBlueprint.SelectedValue
        End Get
    End Property

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")

        cmbBlueprint.ItemsSource = GameFile.GameFile.GetBlueprints

        If cmbBlueprint.Items.Count = 0 Then
            MsgBox(GB.I(22695), MsgBoxStyle.OkOnly, Title)
            Me.Close()
            Exit Sub
        End If

        Me.DataContext = Entity

        If Sys.DStore.Config.Direct_Connect = False Then btnSelectPlayfield.IsEnabled = False
        If Sys.Saved_Coordinates Is Nothing Then
            btnLoadSavedCoordinates.IsEnabled = False
        Else
            btnLoadSavedCoordinates.Content = GB.I(22780) & Sys.Saved_Coordinates.Description
        End If
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        ' A confirmed entity never keeps Exploiter ownership; it is handed to player ownership
        ' with owner ID 0.
        If Entity.Owner_Typ = eOwnership.Exploiter Then
            Entity.Owner_Typ = eOwnership.Player
            Entity.Owner_ID = 0
        End If

        Sys.DStore.WindowSize_Col.Save(Me, "")

        Me.DialogResult = True
    End Sub

    Private Sub btnLoadSavedCoordinates_OnClick(sender As Object, e As RoutedEventArgs)
        If Sys.Saved_Coordinates Is Nothing = False Then
            ' The playfield is copied only in direct-connect mode, matching the disabled playfield
            ' button; the three coordinate parts are always copied.
            If Sys.DStore.Config.Direct_Connect Then
                Entity.Playfield = Sys.Saved_Coordinates.Playfield
            End If
            Entity.Coordinates.NS = Sys.Saved_Coordinates.Koord.NS
            Entity.Coordinates.Height = Sys.Saved_Coordinates.Koord.Height
            Entity.Coordinates.EW = Sys.Saved_Coordinates.Koord.EW

            Entity.Refresh_Coordinates()
        End If
    End Sub

    Private Sub Txt_SelectAll(sender As Object, e As RoutedEventArgs)
        If sender Is Nothing Then Exit Sub

        sender.SelectAll()
    End Sub

    Private Sub Txt_SelectivelyIgnoreMouseButton(sender As Object, e As Input.MouseButtonEventArgs)
        If sender Is Nothing Then Exit Sub
        ' A click on an unfocused box only gives it focus and is marked handled, so the mouse does
        ' not place the caret; members are called on the untyped sender through late binding.
        If Not sender.IsKeyboardFocusWithin Then
            e.Handled = True
            sender.Focus()
        End If
    End Sub

    Private Sub btnSelectPlayfield_Click(sender As Object, e As RoutedEventArgs)
        Entity.Playfield = PlayfieldSelectWindow.Select(Me, PList, Entity.Playfield)
    End Sub
End Class
End Namespace
