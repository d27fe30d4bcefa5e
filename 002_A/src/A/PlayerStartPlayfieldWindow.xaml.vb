' Lets the user pick a player's start playfield in a dialog. The caller sets Player before showing
' the window, which binds to it, and the select button writes the picker's choice straight into
' Player.Playfield_Start. Both buttons save the window's size and position, and only DialogResult
' tells the caller which button was pressed.
Imports System.Data.Common
Imports System.Windows
Imports System.Windows.Interop
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys

Namespace A
Partial Public Class PlayerStartPlayfieldWindow
    Public Player As clsPlayer
    ''' <summary>
    ''' Read once when the window is created, so playfields added later appear only in a new window.
    ''' </summary>
    Private Playfields As List(Of String) = Playfield_DataAccess.GetPlayfields_s

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        Me.DataContext = Player
    End Sub

    Private Sub btnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        'Positionsspeicherung
        DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = False
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        'Positionsspeicherung
        DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = True
    End Sub

    Private Sub btnSelectPlayfield_Click(sender As Object, e As RoutedEventArgs)
        ' The current start playfield is passed in as the preselected entry.
        Player.Playfield_Start = PlayfieldSelectWindow.Select(Me, Playfields, Player.Playfield_Start)
    End Sub
End Class
End Namespace
