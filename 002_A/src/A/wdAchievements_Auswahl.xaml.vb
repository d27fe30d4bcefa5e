Imports System.Windows
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys

Namespace A
''' <summary>
''' Interaktionslogik für wdAchievements_Auswahl.xaml
''' </summary>
Public Class wdAchievements_Auswahl

    ''' <summary>
    ''' Created in Window_Loaded and handed to the DataGridEditor, which does the loading and
    ''' saving.
    ''' </summary>
    Dim Data_DA As Achievement_DataAccess
    Private Const LockTableName As String = "wdAchievements"
    Private WithEvents dtgEdit As DataGridEditor 'DataGridController

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        With DStore.WindowSize_Col
            .Load(Me)

            Data_DA = New Achievement_DataAccess
            dtgEdit = New DataGridEditor(Me, Data_DA, LockTableName, dtgDaten, txtOverlay)

            ' When CheckLock returns False, the grid becomes read-only and CanEdit is cleared, but
            ' LoadData still runs, so the rows are shown for viewing.
            If dtgEdit.CheckLock() = False Then
                dtgDaten.IsReadOnly = True
                dtgEdit.CanEdit = False
            End If

            dtgEdit.LoadData()
        End With
    End Sub

    ''' <summary>
    ''' The grid's data request (LoadValues, raised on the loading task before the rows are read): a remote slave first
    ''' fetches the achievements from its master.
    ''' </summary>
    Public Sub Refresh_dtgEdit(ByRef ret As Boolean) Handles dtgEdit.LoadValues
        If DStore.Config.Is_Remote_Slave_Tool = True Then
            ' DateTime.MinValue is passed instead of a last-update stamp, and ret is never set
            ' here.
            TMD_Server.Get_Data(Sync.eDataExchange.Achievement, DateTime.MinValue)
        End If
    End Sub


    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me, "")
        dtgEdit.SaveChanges()

        ' dtgEdit.Data is read here, before Close, because Window_Closed sets dtgEdit to Nothing.
        If DStore.Config.Is_Remote_Slave_Tool = True Then
            Synchronization.Exchange_Achievements(dtgEdit.Data, 0, 0)
        End If

        Me.Close()
    End Sub

    Private Sub Window_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' After this, dtgEdit is Nothing, so no handler may use it once the window has closed.
        dtgEdit.Unload()
        dtgEdit = Nothing
    End Sub
End Class
End Namespace
