' A WPF dialog for editing a structure record that is bound as the DataContext. Loading restores
' the saved window size and enables controls by configuration and saved-coordinate state, and
' accepting normalises ownership, saves the size and closes with DialogResult True.
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.Win32
Imports EmpAdminHelper

Namespace A
Partial Public Class BeliebigerStruktur
    ''' <summary>
    ''' Must be set before the window loads, because Window_Loaded binds it as the DataContext.
    ''' </summary>
    Public Entity As clsStructure
    Private Playfields As List(Of String) = Playfield_DataAccess.GetPlayfields_s
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, cns.SignOnly)
        Me.DataContext = Entity
        If Sys.DStore.Config.Direct_Connect = False Then btnSelectPlayfield.IsEnabled = False
        If Sys.Saved_Coordinates IsNot Nothing Then
            btnLoadSavedCoordinates.Content = GB.I(22780) & Sys.Saved_Coordinates.Description
        Else
            btnLoadSavedCoordinates.IsEnabled = False
        End If
    End Sub
    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        ' An unset ownership becomes no owner with ID 0 before the dialog closes.
        If Entity.Owner_Typ = eOwnership.Null Then
            Entity.Owner_Typ = eOwnership.Kein_Owner
            Entity.Owner_ID = 0
        End If
        Sys.DStore.WindowSize_Col.Save(Me, cns.SignOnly)
        Me.DialogResult = True
    End Sub
    Private Sub btnLoadSavedCoordinates_OnClick(sender As Object, e As RoutedEventArgs)
        If Sys.Saved_Coordinates IsNot Nothing Then
            ' The playfield is copied only in direct-connect mode, matching the picker being
            ' disabled otherwise.
            If Sys.DStore.Config.Direct_Connect = True Then Entity.Playfield = Sys.Saved_Coordinates.Playfield
            Entity.Coordinates.NS = Sys.Saved_Coordinates.Koord.NS
            Entity.Coordinates.Height = Sys.Saved_Coordinates.Koord.Height
            Entity.Coordinates.EW = Sys.Saved_Coordinates.Koord.EW
            Entity.Refresh_Coordinates()
        End If
    End Sub
    Private Sub Txt_SelectAll(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If sender IsNot Nothing Then sender.selectall()
    End Sub
    ''' <summary>
    ''' The first click on an unfocused box is marked handled and only gives it focus.
    ''' </summary>
    Private Sub Txt_SelectivelyIgnoreMouseButton(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If sender IsNot Nothing Then
            If Not sender.IsKeyboardFocusWithin Then
                e.Handled = True
                sender.Focus()
            End If
        End If
    End Sub
    Private Sub btnSelectPlayfield_Click(sender As Object, e As RoutedEventArgs)
        ' The picker receives the playfield list loaded when the window was built, and its result
        ' replaces the current playfield.
        Entity.Playfield = PlayfieldSelectWindow.Select(Me, Playfields, Entity.Playfield)
    End Sub
End Class
End Namespace
