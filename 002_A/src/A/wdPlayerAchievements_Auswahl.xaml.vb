Imports System.Windows
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys

Namespace A
''' <summary>
''' Interaktionslogik für wdPlayerAchievements_Auswahl.xaml
''' </summary>
Public Class wdPlayerAchievements_Auswahl

    Dim PA_DA As PlayerAchievement_DataAccess
    Private Const LockTableName As String = "wdPlayerAchievements"
    Private WithEvents dtgEdit As DataGridEditor 'DataGridController

    Public Player As New clsPlayer

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        With DStore.WindowSize_Col
            .Load(Me)

            PA_DA = New PlayerAchievement_DataAccess
            dtgEdit = New DataGridEditor(Me, PA_DA, LockTableName, dtgDaten, txtOverlay)

            If dtgEdit.CheckLock() = False Then
                dtgDaten.IsReadOnly = True
                dtgEdit.CanEdit = False
            End If

            dtgEdit.LoadData()
        End With
    End Sub


    ''' <summary>
    ''' The grid's data request (LoadValues, raised on the loading task before the rows are read): a remote slave first
    ''' fetches the players' achievements from its master; with a player given, the grid gets only that player's rows.
    ''' </summary>
    Public Sub Refresh_dtgEdit(ByRef ret As Boolean) Handles dtgEdit.LoadValues
        If DStore.Config.Is_Remote_Slave_Tool = True Then
            TMD_Server.Get_Data(Sync.eDataExchange.PlayerAchievement, DateTime.MinValue)
        End If
        If Player.IsEmpty = False Then
            dtgEdit.Data = PA_DA.GetAll.Cast(Of clsPlayerAchievement)().Where(Function(i) i.SteamID = Player.ID).ToList()
            ret = True
        End If
    End Sub

    ''' <summary>
    ''' Adds a row for each achievement the player has none for: once the rows were loaded (DisplayValues, before the grid is
    ''' bound) and after a row was edited.
    ''' </summary>
    Public Sub WorldGroup_Changed(ByRef ret As Boolean) Handles dtgEdit.dtgData_RowChange_Finished, dtgEdit.DisplayValues
        If Player.IsEmpty = False Then
            Dim existAchi As List(Of clsPlayerAchievement) = dtgEdit.Data

            For Each Achi As clsAchievement In Achievement_DataAccess.GetAll_s()
                If existAchi.Any(Function(i) i.SteamID = Player.ID AndAlso i.Achievement = Achi.Key) = False Then
                    dtgEdit.Data.Add(New clsPlayerAchievement(Player.ID, Player.Name, Achi.Key, Achi.Name, False))
                End If
            Next
        End If
    End Sub


    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me, "")
        dtgEdit.SaveChanges()

        If DStore.Config.Is_Remote_Slave_Tool = True Then
            Synchronization.Exchange_PlayerAchievements(dtgEdit.Data, 0, 0)
        End If

        Me.Close()
    End Sub

    Private Sub Window_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        dtgEdit.Unload()
        dtgEdit = Nothing
    End Sub
End Class
End Namespace
