Imports System.Windows
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys
Namespace A
''' <summary>
''' Interaktionslogik für wdEditGameOptions.xaml
''' </summary>
Public Class wdEditGameOptions
    ''' <summary>
    ''' The caller must set this before ShowDialog. If it is Nothing, the dialog returns False at
    ''' once.
    ''' </summary>
    Public GameOptions As WELLEVAN.EAH_GameOptions

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")

        If GameOptions Is Nothing Then
            Me.DialogResult = False
            Exit Sub
        End If

        ' The view binds to GameConfig itself, not to GameOptions.
        Me.DataContext = GameOptions.GameConfig

        ' The label text depends on DStore.Dedicated_Config, not on GameOptions. For example, with
        ' a missing game path, a CustomScenario set and an empty ScenarioPath, the label gets
        ' 12072.
        If IO.Directory.Exists(DStore.Config.Game_Path) = True Then
            txtGameConfigLocation.Text = GB.I(11897)
        Else

            If DStore.Dedicated_Config.GameConfig.CustomScenario = "" Then
                txtGameConfigLocation.Text = GB.I(11948)
            Else
                ' The empty-CustomScenario case is handled above, so only the ScenarioPath test
                ' decides here.
                If DStore.Dedicated_Config.GameConfig.CustomScenario <> "" And DStore.Dedicated_Config.GameConfig.ScenarioPath <> "" Then
                    txtGameConfigLocation.Text = GB.I(11989)
                Else
                    txtGameConfigLocation.Text = GB.I(12072)
                End If
            End If

            End If
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me, "")

        Me.DialogResult = True
    End Sub
End Class
End Namespace
