Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class ChoosePrivateWindow
    Public Player As New clsPlayer

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Returns the selected player when the dialog is confirmed, otherwise a new empty clsPlayer,
    ''' so callers never get Nothing.
    ''' </summary>
    Public Shared Function ChoosePlayer() As clsPlayer
        Dim ddFeld As New ChoosePrivateWindow
        If ddFeld.ShowDialog Then
            Return ddFeld.Player
        Else
            Return New clsPlayer
        End If
    End Function

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")

        dtgPlayer.ItemsSource = Sys.DStore.Player_Col
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' With no row selected, Player keeps its initial empty clsPlayer and OK still confirms.
            If dtgPlayer.SelectedItem IsNot Nothing Then
                Player = dtgPlayer.SelectedItem
            End If
        Catch ex As Exception

        End Try

        Sys.DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = True
    End Sub
End Class
End Namespace
