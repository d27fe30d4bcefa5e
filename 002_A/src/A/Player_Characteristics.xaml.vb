' Dialog for a player's characteristics: it restores and clamps its saved window size, uses the
' Player field as its data context, saves the size when closed by either button, and lets a first
' click into a text field focus it without placing the caret.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper

Namespace A
Partial Public Class Player_Characteristics

#Region "Properties"

    ''' <summary>
    ''' Must be assigned before the window loads, because Window_Loaded copies it into DataContext
    ''' only once.
    ''' </summary>
    Public Player As clsPlayer
#End Region

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")

        ' Clamps the restored size, e.g. a saved 600 by 550 becomes 630 by 500.
        If Me.Width < 630 Then Me.Width = 630
        If Me.Height > 500 Then Me.Height = 500

        DataContext = Player
    End Sub

    Private Sub btnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")

        Me.DialogResult = False
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")

        Me.DialogResult = True
    End Sub

    Private Sub Txt_SelectAll(sender As Object, e As RoutedEventArgs)
        ' sender is typed Object, so SelectAll is a late-bound call resolved at run time.
        If sender IsNot Nothing Then sender.SelectAll()
    End Sub

    Private Sub Txt_SelectivelyIgnoreMouseButton(sender As Object, e As MouseButtonEventArgs)
        ' Allow to select all text on click
        If sender IsNot Nothing Then
            ' Marking an unfocused click handled stops it from placing the caret, so a select-all
            ' on focus is not undone.
            If Not sender.IsKeyboardFocusWithin Then
                e.Handled = True
                sender.Focus()
            End If
        End If
    End Sub

End Class
End Namespace
