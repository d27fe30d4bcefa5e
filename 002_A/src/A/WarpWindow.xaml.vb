' A modal dialog that edits the playfield and coordinates of a clsStructure, which the caller
' assigns to Item before showing it. Choosing a playfield is possible only in direct-connect mode.
' The saved-coordinates button copies Sys.Saved_Coordinates into Item, and Accept ends the dialog
' with a result of True.
Imports System.Windows
Imports EmpAdminHelper
Imports EmpAdminHelper.SL_Constant

Namespace A
Public Class WarpWindow
    Inherits System.Windows.Window

    Public Item As clsStructure


    ''' <summary>
    ''' This runs as a field initializer, so the playfield list is fetched when the window is
    ''' constructed, before Loaded fires.
    ''' </summary>
    Private aPlayfields As List(Of String) = Playfield_DataAccess.GetPlayfields_s()


    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.Sys.DStore.WindowSize_Col.Load(Me, "")
        Me.DataContext = Item
        If Not Sys.Sys.DStore.Config.Direct_Connect Then
            btnSelectPlayfield.IsEnabled = False
        End If
        If Not Sys.Sys.Saved_Coordinates Is Nothing Then
            ' The button caption is a localized prefix followed by the saved entry's description.
            btnLoadSavedCoordinates.Content = GB.I(22780) & Sys.Sys.Saved_Coordinates.Description
        Else
            btnLoadSavedCoordinates.IsEnabled = False
        End If
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)

        Sys.Sys.DStore.WindowSize_Col.Save(Me, "")

        ' Setting DialogResult closes the modal window and makes ShowDialog return True.
        Me.DialogResult = True

    End Sub

    Private Sub btnLoadSavedCoordinates_OnClick(sender As Object, e As RoutedEventArgs)
        If Not Sys.Sys.Saved_Coordinates Is Nothing Then
            ' The playfield is copied only in direct-connect mode, which matches the playfield
            ' selector being disabled otherwise.
            If Sys.Sys.DStore.Config.Direct_Connect Then
                Item.Playfield = Sys.Sys.Saved_Coordinates.Playfield
            End If
            ' Each component is copied into Item's existing coordinates object instead of
            ' assigning the saved object, so the two never share an instance.
            Item.Coordinates.NS = Sys.Sys.Saved_Coordinates.Koord.NS
            Item.Coordinates.Height = Sys.Sys.Saved_Coordinates.Koord.Height
            Item.Coordinates.EW = Sys.Sys.Saved_Coordinates.Koord.EW
            Item.Refresh_Coordinates()
        End If
    End Sub


#Region "SelectivelyAllTxt"

    Private Sub Txt_SelectAll(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If sender Is Nothing Then
        Else
            sender.SelectAll()
        End If

    End Sub
    Private Sub Txt_SelectivelyIgnoreMouseButton(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If sender Is Nothing Then
            Exit Sub
        End If
        If Not sender.IsKeyboardFocusWithin Then
            e.Handled = True
            sender.Focus()
        End If
    End Sub

#End Region

    Private Sub btnSelectPlayfield_Click(sender As Object, e As RoutedEventArgs)
        ' The current playfield is passed in as the preselection, and the returned value replaces
        ' it.
        Item.Playfield = PlayfieldSelectWindow.Select(Me, aPlayfields, Item.Playfield)
    End Sub
End Class
End Namespace
