' Edits the tool's settings: either the local DStore.Config or, with IsServerConfig, the server's
' config fetched over the sync connection and bound as tempConfig. IsServerConfig must be set
' before the window loads. Window_Loaded then picks the DataContext, fills the combo boxes and
' only at the end sets bLoading. The password, token and file buttons write to whichever config is
' shown, while several maintenance actions are refused for the server copy or for slave tools. On
' OK, Exchange_Config gets the server copy, or the local config on a master tool, and the item
' check exclusions are rebuilt.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports EmpAdminHelper
Imports EmpAdminHelper.ObjectExtension
Imports EmpAdminHelper.Sys.Sys
Namespace A
Partial Public Class Win_Eah_Settings
    Private bLoading As Boolean = False
    ''' <summary>
    ''' Set by the caller before showing the window. Window_Loaded clears it when no sync client is
    ''' connected or the server does not answer Ok.
    ''' </summary>
    Public IsServerConfig As Boolean = False
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        If IsServerConfig Then
            ' Editing the server's config needs a sync client connection; without one the admin
            ' gets a message and the window closes.
            If Not TypeOf TMD_Server Is SyncClientHandler Then
                Dim iResult = MsgBox(GB.I(24863))

                Me.Close()
                Exit Sub
            End If
            ' The flag is cleared on any answer but Ok, so nothing later treats this window as the
            ' server's.
            Dim Antwort As eTCPAntwortResult = DirectCast(TMD_Server, SyncClientHandler).Request_Config()
            If Antwort <> eTCPAntwortResult.Ok Then
                IsServerConfig = False
                Me.Close()
                Exit Sub
            End If

            ' From here the bound controls edit tempConfig. The title suffix and the orange
            ' background mark it as the server's copy; btnÜbernehmen_Click strips the same suffix
            ' before storing the window size.
            Me.DataContext = tempConfig
            Me.Title = Me.Title & GB.I(11757)
            Me.Background = New SolidColorBrush(Colors.Orange)
            If DStore.Config.Is_FTP_Or_Remote_Slave_Tool Then
                If Me.DataContext Is Nothing Then
                    Close()
                    Exit Sub
                End If

                ' Each combo box gets only the single name the server's config holds. DataContext
                ' is an Object, so these member reads are late-bound and work for either config.
                Dim CMB_List As New List(Of String)
                CMB_List.Add(Me.DataContext.Dedicated_Yaml_File)
                Me.cmbDedicatedYaml.ItemsSource = CMB_List
                Dim CMB_List_cmd As New List(Of String)
                CMB_List_cmd.Add(Me.DataContext.Dedicated_Cmd_File)
                Me.cmbDedicatedCMD.ItemsSource = CMB_List_cmd

                'my config has only one entry
                Me.cmbDedicatedYaml.Text = Me.DataContext.Dedicated_Yaml_File
                Me.cmbDedicatedCMD.Text = Me.DataContext.Dedicated_Cmd_File

            End If
        Else
            Me.DataContext = DStore.Config
            ' The lists come from clsConfig. In FTP or remote slave mode the stored names are then
            ' written into the editable text as well.
            cmbDedicatedYaml.ItemsSource = clsConfig.FillDediYaml(False)

            cmbDedicatedCMD.ItemsSource = clsConfig.FillDediCmd(False)
            If DStore.Config.Is_FTP_Or_Remote_Slave_Tool Then
                Me.cmbDedicatedYaml.Text = Me.DataContext.Dedicated_Yaml_File
                Me.cmbDedicatedCMD.Text = Me.DataContext.Dedicated_Cmd_File
            End If
        End If

        cmbAdminProfile.ItemsSource = DStore.AdminProfile_Col
        cmbGameVersion.ItemsSource = [Enum].GetValues(GetType(eGameVersion))
        ' Set last, so that ToggleButton_OnChecked ignores any check raised while the window
        ' loads.
        bLoading = True

    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)

        ' The window size is stored under the title with the server suffix removed.
        DStore.WindowSize_Col.Save(Me, Replace(Me.Title, GB.I(11757), ""))

        ' The combo texts are copied into the shown config through the late-bound DataContext, so
        ' names typed in FTP or remote slave mode are kept.
        If DStore.Config.Is_FTP_Or_Remote_Slave_Tool Then
            Me.DataContext.Dedicated_Yaml_File = Me.cmbDedicatedYaml.Text
            Me.DataContext.Dedicated_Cmd_File = Me.cmbDedicatedCMD.Text
        End If
        If DStore.Config.EAH_GUI = False Then
            Dim iResult = MsgBox(GB.I(25022))
        End If

        ' The server copy goes to Exchange_Config. A slave tool without a sync client connection
        ' only gets a message, and its bound edits stay local.
        If IsServerConfig Then
            Exchange_Config(tempConfig, 0, 0)
            Dim iResult = MsgBox(GB.I(25284))
        ElseIf DStore.Config.Is_Slave_Tool Then
            If Not TypeOf TMD_Server Is SyncClientHandler Then
                Dim iResult = MsgBox(GB.I(25516))
            End If
        End If

        ' This check is separate from the one above, so it also runs after a server-copy edit
        ' whenever this tool is a master.
        If DStore.Config.Is_Master_Tool Then
            Exchange_Config(DStore.Config, 0, 0)
        End If
        ' Runs on every OK, whichever config was edited.
        DStore.Config.SetItemCheckExclusion_Items()
        Me.Close()
    End Sub

    Private Sub chbModConnection_Click(sender As Object, e As RoutedEventArgs)
        Dim iResult = MsgBox(GB.I(25573))

    End Sub

    Private Sub btnPW_Telnet_Click(sender As Object, e As RoutedEventArgs)
        Dim PWD As New wdPassword
        Dim b = PWD.ShowDialog()
        If b <> True Then Exit Sub
        If Me.IsServerConfig Then
            tempConfig.Telnet_PW = PWD.Password
        Else
            DStore.Config.Telnet_PW = PWD.Password
        End If


    End Sub

    Private Sub BtnFreshStart_OnClick(sender As Object, e As RoutedEventArgs)
        ' Refused for the server copy and on slave tools. Otherwise the chosen clsFreshStart
        ' options reach DStore.DoFreshStart only after a second Yes.
        If IsServerConfig Or DStore.Config.Is_Slave_Tool Then
            Dim iResult = MsgBox(GB.I(25749), MsgBoxStyle.OkOnly, Me.Title)
            Exit Sub
        End If
        Dim wdFreshStart As New FreshStartWindow With {.Owner = Me}
        wdFreshStart.FreshStart = New clsFreshStart

        Dim b = wdFreshStart.ShowDialog()
        If b Then
            Dim Result = MsgBox(GB.I(25846), MsgBoxStyle.YesNo, GB.I(26138))
            If Result = MsgBoxResult.Yes Then

                DStore.DoFreshStart(wdFreshStart.FreshStart)

                Dim iResult = MsgBox(GB.I(26163), MsgBoxStyle.OkOnly, GB.I(26276))
            End If
        End If
    End Sub

    Private Sub btnWipeSaveGame_Click(sender As Object, e As RoutedEventArgs)
        ' Wiping is refused for the server copy and in FTP or remote slave mode; it is also
        ' refused while the game runs, and otherwise needs a Yes.
        If IsServerConfig Or DStore.Config.Is_FTP_Or_Remote_Slave_Tool Then
            Dim iResult = MsgBox(GB.I(25749), MsgBoxStyle.OkOnly, Me.Title)
        Else

            If GameIsRunning Then
                Dim iResult = MsgBox(GB.I(26299), MsgBoxStyle.OkOnly, Me.Title)
            Else
                Dim Result = MsgBox(GB.I(26354), MsgBoxStyle.YesNo, GB.I(26512))
                If Result = MsgBoxResult.Yes Then

                    EmpAdminHelper.GameFile.GameFile.WipeSaveGame()

                End If

            End If
        End If

    End Sub

    Private Sub btnResetRedCounter_Click(sender As Object, e As RoutedEventArgs)
        ' Only the server-copy edit is refused here; slave tools may reset the counters.
        If IsServerConfig = True Then
            Dim iResult = MsgBox(GB.I(25749), MsgBoxStyle.OkOnly, Me.Title)
            Exit Sub
        End If

        DStore.Player_Col.ResetRedCounter()

    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        ' Path colours are refreshed only for the local config; the server copy is left as it is.
        If Not IsServerConfig Then
            DStore.Config.RefreshPathCorrectColor()
        End If

    End Sub

    Private Sub btnSyncPW_Click(sender As Object, e As RoutedEventArgs)
        Dim PWD As New wdPassword
        Dim b = PWD.ShowDialog()
        If b <> True Then Exit Sub
        If Me.IsServerConfig Then
            tempConfig.Sync_PW = PWD.Password
        Else
            DStore.Config.Sync_PW = PWD.Password
        End If


    End Sub

    Private Sub btnResetCheckedPFID_Click(sender As Object, e As RoutedEventArgs)
        ' Always changes DStore.Config, even when the server copy is shown.
        DStore.Config.LastCheckedPfId = 0

        Dim iResult = MsgBox(GB.I(26541), MsgBoxStyle.OkOnly, Me.Title)
    End Sub

    Private Sub btnDropPfTable_Click(sender As Object, e As RoutedEventArgs)
        Dim Result = MsgBox(GB.I(26614) & Environment.NewLine & GB.I(26719), MsgBoxStyle.YesNo, Me.Title)
        If Result = MsgBoxResult.No Then
            Exit Sub
        End If

        ' Every playfield row is removed and saved in one access, then LastCheckedPfId is set to 0
        ' as in btnResetCheckedPFID_Click.
        Using Acces As New Playfield_DataAccess
            Dim B_OK = Acces.RemoveAll()
            Acces.SaveChanges()
        End Using

        DStore.Config.LastCheckedPfId = 0


        Dim iResult = MsgBox(GB.I(26877), MsgBoxStyle.OkOnly, Me.Title)
    End Sub

    Private Sub btnCheckCorruptPlayerFiles_Click(sender As Object, e As RoutedEventArgs)
        Dim Result = MsgBox(GB.I(26926), MsgBoxStyle.YesNo, Me.Title)


        ' Anything but No runs the check. LoadPlayers_Binary gets an empty server path and a
        ' cut-off of one day before now.
        If Result <> MsgBoxResult.No Then
            Dim strPath_Server As String = ""
            EmpAdminHelper.GameFile.GameFile.LoadPlayers_Binary(strPath_Server, False, True, Now.AddDays(-1))

            Dim iResult = MsgBox(GB.I(27017), MsgBoxStyle.OkOnly, Me.Title)
        End If


    End Sub

    ''' <summary>
    ''' Reads the lists of dedicated yaml files and start scripts in the game folder again (after the files were
    ''' brought over by FTP); the names typed or chosen stay. The server's config has only its own entries.
    ''' </summary>
    Private Sub BtnFTP_Refresh_OnClick(sender As Object, e As RoutedEventArgs)
        If IsServerConfig Then Exit Sub
        ' The typed texts are kept aside because assigning a new ItemsSource can change an
        ' editable combo box's text.
        Dim sYaml As String = cmbDedicatedYaml.Text
        Dim sCmd As String = cmbDedicatedCMD.Text
        cmbDedicatedYaml.ItemsSource = clsConfig.FillDediYaml(False)
        cmbDedicatedCMD.ItemsSource = clsConfig.FillDediCmd(False)
        cmbDedicatedYaml.Text = sYaml
        cmbDedicatedCMD.Text = sCmd
    End Sub

    ''' <summary>
    ''' The FTP switch (bound to FTP_Active) was turned on: as on loading in FTP mode, the combo boxes show the
    ''' file names of the config, which btnÜbernehmen_Click copies back.
    ''' </summary>
    Private Sub ToggleButton_OnChecked(sender As Object, e As RoutedEventArgs)
        ' Before loading has finished, or when no config is shown, the combo boxes are left
        ' untouched.
        If Not bLoading OrElse Me.DataContext Is Nothing Then Exit Sub
        Me.cmbDedicatedYaml.Text = Me.DataContext.Dedicated_Yaml_File
        Me.cmbDedicatedCMD.Text = Me.DataContext.Dedicated_Cmd_File
    End Sub

    Private Sub BtnPW_FTP_OnClick_Click(sender As Object, e As RoutedEventArgs)
        Dim PWD As New wdPassword
        Dim b = PWD.ShowDialog()
        If b <> True Then Exit Sub
        If Me.IsServerConfig Then
            tempConfig.FTP_PW = PWD.Password
        Else
            DStore.Config.FTP_PW = PWD.Password
        End If
    End Sub

    Private Sub btnCheckDatabase_Click(sender As Object, e As RoutedEventArgs)
        ' Vacuum_All runs only while the game is stopped and after a Yes.
        If GameIsRunning Then
            Dim iResult = MsgBox(GB.I(27096), MsgBoxStyle.OkOnly, Me.Title)
            Exit Sub
        End If
        Dim Result = MsgBox(GB.I(27217), MsgBoxStyle.YesNo, Me.Title)
        If Result = MsgBoxResult.No Then
            Exit Sub
        End If


        DB_Functions.Vacuum_All()


        Dim iResult2 = MsgBox(GB.I(27302), MsgBoxStyle.OkOnly, Me.Title)
    End Sub

    Private Sub btnSetDiscord_Token_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim PWD As New wdPassword
            PWD.Description = GB.I(27351)
            Dim b = PWD.ShowDialog()
            If b <> True Then Exit Sub
            ' As with the other password buttons, a cancelled dialog changes nothing, and the
            ' token goes to the config being shown.
            If Me.IsServerConfig Then
                tempConfig.Discord_Token = PWD.Password
            Else
                DStore.Config.Discord_Token = PWD.Password
            End If

        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(27378), "")
        End Try


    End Sub

    Private Sub btnReloadDiscord_Click(sender As Object, e As RoutedEventArgs)

        Try
            ' The connection is torn down before connecting again; a failure in either step is
            ' only logged.
            Discord.DeInit()
            Discord.Connect()
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(27409), "")
        End Try

    End Sub


End Class
End Namespace
