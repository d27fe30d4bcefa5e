' Edits a dedicated-server configuration that the caller assigns to Dedicated_Config before
' showing the dialog. Fields bind to it through DataContext, and the custom scenario combo is
' filled from the sub-folders of the game's custom-scenario folder. The chosen text is written
' back on accept.
Imports System.IO
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Partial Public Class wdEditDedicated
    Public Dedicated_Config As WELLEVAN.EAH_DedicatedConfig
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ' ____________________________ Me-Initialisierung __________________________________________________
        Sys.DStore.WindowSize_Col.Load(Me, cns.SignOnly)

        cmbCustomScenario.ItemsSource = GetCustomScenario_List()

        ' Without a configuration, the dialog closes at once with DialogResult False.
        If Dedicated_Config Is Nothing Then
            DialogResult = False
            Exit Sub
        End If

        Me.DataContext = Dedicated_Config

        cmbCustomScenario.Text = Dedicated_Config.GameConfig.CustomScenario
    End Sub
    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, cns.SignOnly)

        Dedicated_Config.GameConfig.CustomScenario = cmbCustomScenario.Text

        Me.DialogResult = True
    End Sub
    Private Function GetCustomScenario_List() As List(Of String)
        ' The empty first entry stands for no custom scenario, and it is the only entry when the
        ' folder is missing.
        Dim I As New List(Of String) From {""}
        If Not Directory.Exists(Sys.DStore.Config.Game_Path & cns.PathCustomScenario) Then Return I

        Dim DI As New DirectoryInfo(Sys.DStore.Config.Game_Path & cns.PathCustomScenario)

        For Each SubD In DI.GetDirectories
            I.Add(SubD.Name)
        Next
        Return I
    End Function
End Class
End Namespace
