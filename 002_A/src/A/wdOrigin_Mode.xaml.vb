Imports System.Windows
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys

Namespace A
''' <summary>
''' Interaktionslogik für wdOrigin_Mode.xaml
''' </summary>
Public Class wdOrigin_Mode

    Public Playfield As clsPlayfield

    Dim Data_DA As Origin_DataAccess
    Private Const LockTableName As String = "wdOrigins"
    WithEvents dtgEdit As DataGridEditor

#Region "WPF Window-Events"

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        With DStore.WindowSize_Col
            .Load(Me)

            Data_DA = New Origin_DataAccess
            ' The editor ties the data access, the lock name wdOrigins, the grid and the overlay
            ' together; all later calls in this window go through it.
            dtgEdit = New DataGridEditor(Me, Data_DA, LockTableName, dtgDaten, txtOverlay)

            ' When CheckLock returns False, the grid is still loaded, but it is shown read-only
            ' with editing turned off.
            If dtgEdit.CheckLock() = False Then
                dtgDaten.IsReadOnly = True
                dtgEdit.CanEdit = False
            End If

            dtgEdit.LoadData()
        End With
    End Sub

    Private Sub Window_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        dtgEdit.Unload()
        dtgEdit = Nothing
    End Sub



    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        ' The window size is saved first, then the grid's changes, and only then does the window
        ' close.
        DStore.WindowSize_Col.Save(Me, "")
        dtgEdit.SaveChanges()

        Me.Close()
    End Sub

#End Region

End Class
End Namespace
