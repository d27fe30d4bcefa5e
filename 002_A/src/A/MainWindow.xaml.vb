' Code-behind for the tool's main window. On load it initializes the tool, binds the player and
' playfield grids to Sys.DStore collections, builds the title from the sync settings and starts
' Telnet. On closing it tears Telnet and Sys down at most once, with LoadFinished as the gate
' between the two. Errors travel from Init_Tool's callback through ReportErrors and AddErrors into
' Sys.LastException_Col, which the error expander shows and empties. The context-menu handlers act
' on the dtgPlayer selection and, when Direct_Connect is off, follow a ban change with
' ReloadAdminConfig.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.IO
Imports System.Threading.Tasks

Imports EmpAdminHelper
Imports EmpAdminHelper.GameFile
Imports EmpAdminHelper.Player_Edit

Namespace A
Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Filled from the Ctrl+F dialog and never cleared, so F3 later runs FindPlayer again while the
    ''' same text is still stored.
    ''' </summary>
    Private LastSearchText As String
    ''' <summary>
    ''' Becomes True only as the last statement of Window_Loaded, and MainWindow_OnClosing sets it
    ''' back to False before its cleanup.
    ''' </summary>
    Private LoadFinished As Boolean

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)

        ' Must be set before Init_Tool, because the error callback ReportErrors and the backup handler Global_Timer_DoBackup go
        ' through Sys.AppDispatcher.
        Sys.AppDispatcher = Application.Current.Dispatcher

        ' Handed to Init_Tool and read afterwards: False leads to backup cleanup and player
        ' loading, True leads to the instance warning.
        Dim Another_Tool_Instance_Is_Running_Flag As Boolean = False

        Log.Log(GB.I(43938))

        ' On failure the window closes with LoadFinished still False, so OnClosing skips the cleanup.
        If Sys.Init_Tool(Another_Tool_Instance_Is_Running_Flag, AddressOf ReportErrors) = False Then
            Me.Close() : Exit Sub
        End If

        Me.Title = GB.I(44017)

        ' Telnet is initialized here, well before Connect_Wait is started further down in this
        ' method.
        ctTelnet.Init()
        ' RestartTool is attached only when a synchronization master exists; otherwise no restart
        ' request can reach this window.
        If Synchronization.Master IsNot Nothing Then AddHandler Synchronization.Master.RestartTool_Requested, AddressOf RestartTool

        If Not Another_Tool_Instance_Is_Running_Flag Then
            'Bereinigung für alte Backupdateien
            If Directory.Exists(Sys.Pfad_Player) Then
                'Spielverz. vorhanden
                If Directory.Exists(Sys.DStore.Config.Save_Game_Path & GB.I(44056)) Then
                    Log.Log(GB.I(44073))
                    Player_Cleanup()
                    If Sys.DStore.Config.Is_Master_Tool Then
                        Log.Log(GB.I(44124))
                        ' The last argument is a point in time 24 hours before now; loading at
                        ' 10:00 passes 10:00 of the previous day.
                        LoadPlayers_Binary("", True, True, Now.AddDays(-1))


                    End If

                End If
            End If

        End If
        ' WarnAnotherInstance runs only when another instance is running; backup cleanup and player loading are
        ' skipped then.
        If Another_Tool_Instance_Is_Running_Flag Then
            Dim Erfolg As Boolean = WarnAnotherInstance()
        End If


        ' The grids get the collections themselves, so later changes to those collections reach
        ' the grids through binding.
        dtgPlayer.ItemsSource = Sys.DStore.Player_Col
        dtgPlayfield.ItemsSource = Sys.DStore.OnlinePlayer_Col.GetSortFilter_Playfield
        ' The count is written into the label once, at load time; nothing in this method refreshes
        ' it.
        labPlayer.Content = GB.I(44173) & Sys.DStore.Player_Col.Count

        MainWindowDataContext.Refresh()

        ' The task is not awaited, so the rest of the loading runs while the playfields are still
        ' being filled.
        Dim TA As Task = Fill_Playfields_Async(True)

        ' Global_Timer carries the Handles clauses below, so this assignment attaches CloseTool,
        ' DoBackup and both TimetableChange handlers to Sys.Timers.
        Global_Timer = Sys.Timers


        ' Only the local and remote sync types add a title suffix; for a remote type it depends on
        ' whether this tool is the slave.
        Select Case Sys.DStore.Config.Sync_Type
            Case eSyncType.eLocal

                Me.Title &= GB.I(11757)

            Case eSyncType.eRemote
                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    Me.Title &= GB.I(44200)
                Else
                    Me.Title &= GB.I(44231)

                End If
        End Select

        ' The server name is appended last, between two fixed texts.
        Me.Title &= GB.I(9741) & Sys.DStore.Config.Server_Name & GB.I(10979)


        Log.Log(GB.I(44260))
        ' Fehlerfeld initialisieren
        MarkLatestErrors()

        Log.Log(GB.I(44299))
        ' Not awaited, so the window finishes loading without waiting for the Telnet connection.
        Dim TTelnet As Task = ctTelnet.Connect_Wait()

        Log.Log(GB.I(44322))

        'Fensterposition vom letzten mal wieder herstellen
        Sys.DStore.WindowSize_Col.Load(Me, GB.I(44355))

        ' The combo box takes its items from AdminProfile_Col and its data context from Config, so
        ' its selection binds against Config.
        cmbAdminProfile.DataContext = Sys.DStore.Config
        cmbAdminProfile.ItemsSource = Sys.DStore.AdminProfile_Col

        ' Only a True setting changes the check box; False leaves it in its XAML state.
        If Sys.DStore.Config.StartWithoutListupdate Then
            Me.chbTurnOffUpdate.IsChecked = True
        End If


        Log.Log(GB.I(44394))
        ' An exception anywhere above leaves this False, and closing then skips the Telnet and Sys
        ' teardown.
        LoadFinished = True

    End Sub

    Private Sub Global_Timer_CloseTool() Handles Global_Timer.CloseTool
        ' Close raises MainWindow_OnClosing, which runs the usual teardown.
        Me.Close()

    End Sub

    ''' <summary>A slave asked this master tool to restart (raised on its connection): the window closes, the program starts again.</summary>
    Private Sub RestartTool()
        ' BeginInvoke moves the work to the window's thread; the window closes first, then the
        ' entry assembly is started again as a new process.
        Dispatcher.BeginInvoke(New Action(Sub()
                                              Me.Close()
                                              Process.Start(Reflection.Assembly.GetEntryAssembly().Location)
                                          End Sub))
    End Sub

    Private Sub MainWindow_OnClosing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, GB.I(44355))
        Log.Log(GB.I(44465))

        ' LoadFinished is False if loading stopped early (Init_Tool failed) or cleanup already ran, so Telnet
        ' and Sys.DeInit run at most once. The window position above is saved in either case.
        If LoadFinished = False Then
            'Bereits augeräumt
            Log.Log(GB.I(44484))
            Exit Sub
        End If

        LoadFinished = False


        ' The overlay and its text are put in front so the user sees a message while the blocking
        ' teardown below runs.
        Try
            Me.labOverlayNoListUpdates.Visibility = Visibility.Hidden
            Panel.SetZIndex(Me.labOverlayNoListUpdates, 0)
            Me.labOverlay.Visibility = Visibility.Visible
            Panel.SetZIndex(Me.labOverlay, 1000)
            Me.labOverlay.Content = GB.I(44513)
            ' Invoke at Render priority waits until the overlay has been drawn, before Telnet and
            ' Sys are shut down.
            Sys.AppDispatcher.Invoke(New Action(AddressOf Overlay_Refresh), System.Windows.Threading.DispatcherPriority.Render)

            ' The wait cursor stays on until it is reset after Sys.DeInit.
            Mouse.OverrideCursor = Cursors.Wait
        Catch ex As Exception
            Log_Exception(ex, GB.I(44610))

        End Try


        Try
            If Not ctTelnet Is Nothing Then
                ctTelnet.Deinit()
            End If

        Catch ex As Exception
            Log_Exception(ex, GB.I(44655))
        End Try


        ' Unlike the Telnet step, this call has no Try around it.
        Sys.DeInit(True)


        Mouse.OverrideCursor = Nothing
        Log.Log(GB.I(44688))

    End Sub

    Private Sub Window_Closed(sender As Object, e As System.EventArgs)
        ' The program ends with its main window, also when a window opened without owner (the integrity check)
        ' is still open.
        Application.Current.Shutdown()
    End Sub


    ''' <summary>
    ''' Error callback handed to Init_Tool. AddErrors touches controls, so it runs through the dispatcher;
    ''' Invoke waits for it before the errors are passed on to Synchronization. Any exception is
    ''' swallowed so the caller is not affected.
    ''' </summary>
    Private Sub ReportErrors(Fehlerliste As List(Of EAH_Exception))

        Try
            Sys.AppDispatcher.Invoke(Sub()
                                         Me.AddErrors(Fehlerliste)
                                     End Sub
                                     )

            ' Synchronization receives the same list that AddErrors has just stored.
            Synchronization.Exchange_Errors(Fehlerliste)
        Catch ex As Exception

        End Try
    End Sub


    Private Sub MarkLatestErrors()
        Try

            ' With an empty list nothing changes; only the expander's Expanded handler sets the
            ' colour back to white.
            If Sys.LastException_Col.Count > 0 Then

                Me.expLatestErrors.Background = New SolidColorBrush(Colors.Red)
                Me.txtbLatestErrors.Background = New SolidColorBrush(Colors.Red)

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub AddErrors(Fehlerliste As List(Of EAH_Exception))
        Try

            ' Each entry is stored; Warning and Error entries are also sent as a server chat
            ' message for MOD through Sys.Discord, other types are only stored.
            For Each Element In Fehlerliste
                Sys.LastException_Col.Add(Element)
                Select Case Element.Typ
                    Case Log.eTyp.Warning, Log.eTyp.Error
                        Sys.Discord.ChatMessage(clsChat.Create_ServerChat(Element.Text, eChatReciever.MOD, GB.I(44765)), True)

                End Select

            Next

            MarkLatestErrors()


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>Fehlerliste anzeigen</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ExpLatestErrors_OnExpanded(sender As Object, e As RoutedEventArgs)
        Try
            Me.dtgLastErrors.ItemsSource = Sys.LastException_Col.Where(Function(x) True) 'Wir färben die Liste neu und zeigen die Errors an

            ' Opening the expander counts as reading the errors, so the red marking is removed
            ' together with the list entries.
            Me.expLatestErrors.Background = New SolidColorBrush(Colors.White)
            Me.txtbLatestErrors.Background = New SolidColorBrush(Colors.White)

            ' Alle Fehler als gelesen markieren
            Sys.LastException_Col.Clear()

        Catch : End Try
    End Sub

    Private Sub ExpLatestErrors_OnCollapsed(sender As Object, e As RoutedEventArgs)
        ' Collapsing removes the grid's binding.
        Me.dtgLastErrors.ItemsSource = Nothing
    End Sub


    ''' <summary>
    ''' Each of the six section expanders collapses the other five when it opens, so at most one of
    ''' them stays open when the user opens them one after another.
    ''' </summary>
    Private Sub expFeatures_Expanded(sender As Object, e As RoutedEventArgs)
        Me.expStats.IsExpanded = False
        Me.expServer.IsExpanded = False
        Me.expMasterSlave.IsExpanded = False
        Me.expConfig.IsExpanded = False
        Me.expHelp.IsExpanded = False
    End Sub

    Private Sub expStats_Expanded(sender As Object, e As RoutedEventArgs)

        Me.expServer.IsExpanded = False
        Me.expFeatures.IsExpanded = False
        Me.expMasterSlave.IsExpanded = False
        Me.expConfig.IsExpanded = False
        Me.expHelp.IsExpanded = False

    End Sub

    Private Sub expServer_Expanded(sender As Object, e As RoutedEventArgs)
        Me.expStats.IsExpanded = False
        Me.expFeatures.IsExpanded = False
        Me.expMasterSlave.IsExpanded = False
        Me.expConfig.IsExpanded = False
        Me.expHelp.IsExpanded = False

    End Sub

    Private Sub expConfig_Expanded(sender As Object, e As RoutedEventArgs)
        Me.expStats.IsExpanded = False
        Me.expFeatures.IsExpanded = False
        Me.expServer.IsExpanded = False
        Me.expMasterSlave.IsExpanded = False
        Me.expHelp.IsExpanded = False

    End Sub

    Private Sub expMasterSlave_Expanded(sender As Object, e As RoutedEventArgs)
        Me.expStats.IsExpanded = False
        Me.expFeatures.IsExpanded = False
        Me.expServer.IsExpanded = False
        Me.expConfig.IsExpanded = False
        Me.expHelp.IsExpanded = False

    End Sub

    Private Sub ExpHelp_Expanded(sender As Object, e As RoutedEventArgs)
        Me.expStats.IsExpanded = False
        Me.expFeatures.IsExpanded = False
        Me.expServer.IsExpanded = False
        Me.expMasterSlave.IsExpanded = False
        Me.expConfig.IsExpanded = False
    End Sub

    ''' <summary>
    ''' Opening the information expander reattaches the timetable through the TimetableChange_End
    ''' handler.
    ''' </summary>
    Private Sub expInformation_Expanded(sender As Object, e As RoutedEventArgs)
        Global_Timer_TimetableChange_End()
    End Sub

    ''' <summary>
    ''' Collapsing calls the TimetableChange_Start handler, which detaches the timetable grid.
    ''' </summary>
    Private Sub expInformation_Collapsed(sender As Object, e As RoutedEventArgs)
        Global_Timer_TimetableChange_Start()
    End Sub
    ''' <summary>
    ''' The same handler runs when Global_Timer raises TimetableChange_Start, so the grid holds no
    ''' binding to Timetable_Col while that change runs.
    ''' </summary>
    Private Sub Global_Timer_TimetableChange_Start() Handles Global_Timer.TimetableChange_Start
        Me.dtgTimeTable.ItemsSource = Nothing
    End Sub

    Private Sub Global_Timer_TimetableChange_End() Handles Global_Timer.TimetableChange_End
        ' Reattached only if the expander is open; collapsing uses Global_Timer_TimetableChange_Start to detach it.
        If Me.expInformation.IsExpanded Then
            Me.dtgTimeTable.ItemsSource = Sys.DStore.Timetable_Col
        End If

    End Sub


    Private Sub dtgPlayer_OnKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        ' The modifier test masks only the Control bit, so Ctrl+Shift+F also opens the search
        ' dialog.
        If e.Key = Key.F Then
            If (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then
                'Suchfenster öffnen
                Dim Dia As New wdTextEingabe
                Dia.Owner = Me
                Dia.ShowDialog()
                ' LastSearchText is overwritten whatever the dialog returned, and stays set for F3.
                LastSearchText = Dia.Text_Feld
                Dia = Nothing
                Me.FindPlayer()
            End If
        End If

        ' F3 calls FindPlayer again without asking for new text.
        If e.Key = Key.F3 Then
            Me.FindPlayer()

        End If



    End Sub

    Private Sub dtgPlayer_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ' A cleared selection leaves the player details and the file-format warning unchanged.
            If dtgPlayer.SelectedItem Is Nothing Then Exit Sub

            ' Nothing happens when the same player ID is selected again, so ShowSelectedPlayer
            ' runs only on a real change of player.
            If Not Me.Selected_Player_ID = CType(dtgPlayer.SelectedItem, clsPlayer).ID Then
                Dim Spieler As clsPlayer = CType(dtgPlayer.SelectedItem, clsPlayer)
                Me.Selected_Player_ID = Spieler.ID

                Me.ShowSelectedPlayer()

                ' The format warning follows the newly selected player: visible only when its
                ' inventory is marked defective.
                If Spieler.Inventory_Defekt Then
                    txtFileFormatWrong.Visibility = Visibility.Visible
                Else
                    txtFileFormatWrong.Visibility = Visibility.Hidden
                End If



            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Invoke blocks until RunBackup has finished on the UI thread, so Erledigt is True only after the
    ''' backup call returned.
    ''' </summary>
    Private Sub Global_Timer_DoBackup(ByRef Erledigt As Boolean, Backup_Flag As Boolean) Handles Global_Timer.DoBackup
        Sys.AppDispatcher.Invoke(Sub()
                                     Me.RunBackup(Backup_Flag)
                                 End Sub
                                 )
        ' Erledigt is set only after Invoke has returned, which tells the timer's caller that the
        ' backup call has finished.
        Erledigt = True
    End Sub

    Private Sub RunBackup(Backup_Flag As Boolean)
        Dim R As String = ""

        ' labOverlay is passed along so Run_Backup can write its status into the main window's
        ' overlay.
        Dim Erfolg As Boolean = BackupUI.Run_Backup(R, True, Backup_Flag, Me.labOverlay)


    End Sub



    Private Sub dtgPlayer_CopyingRowClipboardContent(sender As Object, e As DataGridRowClipboardEventArgs)
        Try
            If Not dtgPlayer.SelectedItems Is Nothing Then
                ' Example: when one row is selected and the current cell is in the column with
                ' DisplayIndex 2, only the third field of that row is left for the clipboard. With
                ' several rows selected, every field is copied.
                If dtgPlayer.SelectedItems.Count = 1 Then 'nur wenn genau eine Zeile markiert ist, geben wir einen Namen aus

                    Dim item = e.ClipboardRowContent.Item(dtgPlayer.CurrentCell.Column.DisplayIndex) 'Holt die Clipboard-Kopie des richtigen Feldes ab
                    e.ClipboardRowContent.Clear() 'Die komplette Liste löschen
                    e.ClipboardRowContent.Add(item) ' Nur das richtige Feld wieder einfügen

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub


    Private Sub mnuRefreshP_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' A remote slave tool never refreshes players itself.
            If Sys.DStore.Config.Is_Remote_Slave_Tool Then Exit Sub
            If dtgPlayer.SelectedItem Is Nothing Then Exit Sub

            ' The refresh is not awaited, so ReloadAdminConfig below can run before it has
            ' finished.
            Dim Erfolg As Task = GameFile.Refresh_Player_Async(CType(dtgPlayer.SelectedItem, clsPlayer).ID)
            If Not Sys.DStore.Config.Direct_Connect Then
                ReloadAdminConfig(True)
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>Einen Bann entfernen</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuUnBan_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If dtgPlayer.SelectedItem Is Nothing Then Exit Sub

        If MsgBox(GB.I(3382), MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then

            ' The upper bound is fixed when the loop starts; the check below reads Count again on
            ' each pass, so the loop ends early if the selection has become smaller.
            For Index = 0 To dtgPlayer.SelectedItems.Count - 1

                If Index >= dtgPlayer.SelectedItems.Count Then Exit For

                Dim Spieler As clsPlayer = CType(dtgPlayer.SelectedItems(Index), clsPlayer)


                Sys.Telnet_Con.UnBan_Player(Spieler.ID)

                ' BanedUntil is set one minute in the past, so the local ban counts as expired at
                ' once, without waiting for the server.
                Spieler.BanedUntil = Now.AddMinutes(-1)
                Spieler.Baned = False


            Next

            If Not Sys.DStore.Config.Direct_Connect Then
                ReloadAdminConfig(True)
            End If
        End If
    End Sub

    Private Sub mnuBan_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        If dtgPlayer.SelectedItem Is Nothing Then Exit Sub

        If MsgBox(GB.I(4037), MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then


            Dim DurationDlg As New Window_Ban_Duration_Select
            DurationDlg.Owner = Me
            Dim x = DurationDlg.ShowDialog
            If x <> True Then Exit Sub
            Dim Erfolg As Boolean

            ' Only the first selected player (SelectedItem) is banned, unlike unban, which walks
            ' every selected row.
            Erfolg = Player_Edit.BanPlayer(CType(dtgPlayer.SelectedItem, clsPlayer).ID, DurationDlg.cmbBanDuration.Text)

            DurationDlg = Nothing

            If Not Sys.DStore.Config.Direct_Connect Then
                ReloadAdminConfig(True)
            End If

        End If


    End Sub

    Private Sub mnuManualBan_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try

            Dim TextEingabe As New wdTextEingabe
            Dim Angabe As Long = 0

            TextEingabe.Owner = Me
            TextEingabe.Title = GB.I(44778)
            Dim xx As Nullable(Of Boolean) = TextEingabe.ShowDialog()
            If xx <> True Then Exit Sub

            ' The text must parse as a whole Long; for example "12a" shows the error message and
            ' bans no one.
            If Not Long.TryParse(TextEingabe.Text_Feld, Angabe) Then
                MsgBox(GB.I(44851))
                Exit Sub
            End If

            ' The confirmation shows the parsed number after the question text.
            If MsgBox(GB.I(44976) & Angabe, MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then

                Dim DurationDlg As New Window_Ban_Duration_Select
                DurationDlg.Owner = Me
                Dim x = DurationDlg.ShowDialog
                If x <> True Then Exit Sub

                Player_Edit.BanPlayer(Angabe, DurationDlg.cmbBanDuration.Text)


                DurationDlg = Nothing

                If Not Sys.DStore.Config.Direct_Connect Then
                    ReloadAdminConfig(True)
                End If

            End If
        Catch : End Try
    End Sub

    ''' <summary>Toggle HinderAutoBan Status of current client.</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MnuHinderAutoBan_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem Is Nothing Then Exit Sub
            Dim Spieler As clsPlayer = CType(dtgPlayer.SelectedItem, clsPlayer)
            ' The flag is inverted locally and the changed player is then passed to
            ' Sys.ExChangePlayer.
            Spieler.HinderAutoBan = Not Spieler.HinderAutoBan
            Sys.ExChangePlayer(CType(dtgPlayer.SelectedItem, clsPlayer))

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>'rem' ruft den konsolenbefehl auf, der im textfeld steht. In diesem Fall soll der entfernte client seinen anderen austoßen.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuRemoteEx_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Try

            If dtgPlayer.SelectedItem Is Nothing Then Exit Sub

            Dim Spieler As clsPlayer = CType(dtgPlayer.SelectedItem, clsPlayer)

            ' Or evaluates both sides, and the kick needs both conditions: a direct connection and
            ' an online player.
            If Not Sys.DStore.Config.Direct_Connect Or Not Spieler.Online Then
                MsgBox(GB.I(45087), MsgBoxStyle.Information, Me.Title)
                Exit Sub
            End If


            Dim Eingabe As New wdTextEingabe
            Eingabe.Owner = Me

            ' The dialog is prefilled with a command built from the player's current client ID,
            ' and the user can edit it before confirming.
            Eingabe.Text_Feld = String.Format(GB.I(45190), Spieler.CurrentClientID)

            Eingabe.Title = GB.I(45251)

            ' Only OK, which returns True, sends the text as a console command; cancelling sends
            ' nothing.
            If Eingabe.ShowDialog Then
                Dim Erfolg As Boolean = Sys.TMD_Server.ConsoleCommand(Eingabe.Text_Feld)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuMute_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        If dtgPlayer.SelectedItem Is Nothing Then Exit Sub

        If MsgBox(GB.I(45296), MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
            Dim DurationDlg As New Window_Ban_Duration_Select
            DurationDlg.Owner = Me
            ' Like ban, mute acts on the first selected player only, while unmute loops over all
            ' selected rows.
            If DurationDlg.ShowDialog() <> True Then Exit Sub

            Dim Spieler As clsPlayer = CType(dtgPlayer.SelectedItem, clsPlayer)

            Dim Erfolg As Boolean = Sys.Telnet_Con.Mute_Player(Spieler.ID, DurationDlg.cmbBanDuration.Text)

            DurationDlg = Nothing

        End If
    End Sub


    Private Sub mnuUnMute_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        If dtgPlayer.SelectedItem Is Nothing Then Exit Sub

        If MsgBox(GB.I(45375), MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
            For Index = 0 To dtgPlayer.SelectedItems.Count - 1


                ' The check reads the selection count again on each pass, as in the unban loop.
                If Index >= dtgPlayer.SelectedItems.Count Then Exit For

                Dim Spieler As clsPlayer = CType(dtgPlayer.SelectedItems(Index), clsPlayer)


                Sys.Telnet_Con.UnMute_Player(Spieler.ID)

            Next
        End If

    End Sub


    Private Sub mnuRemember_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem Is Nothing Then Exit Sub
            Dim Spieler As clsPlayer = CType(dtgPlayer.SelectedItem, clsPlayer)
            ' The Remember flag is toggled and the changed player is handed to Sys.ExChangePlayer,
            ' in the same way as HinderAutoBan.
            Spieler.Remember = Not Spieler.Remember
            Sys.ExChangePlayer(CType(dtgPlayer.SelectedItem, clsPlayer))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuRestartP_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem Is Nothing Then Exit Sub
            If MsgBox(GB.I(45476), MsgBoxStyle.YesNo, Nothing) <> MsgBoxResult.Yes Then Exit Sub
            ' The restart runs in the background; its task is not awaited.
            Dim Result As Task = Player_Edit.GiveRestart_Async(CType(dtgPlayer.SelectedItem, clsPlayer))
        Catch
        End Try
    End Sub

    Private Sub mnuEditPlayerAchievements_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem Is Nothing Then Exit Sub
            Dim Win As New wdPlayerAchievements_Auswahl
            Win.Owner = Me
            Win.Player = CType(dtgPlayer.SelectedItem, clsPlayer)
            ' Show opens the window without blocking, with the main window as owner, so both can
            ' stay open together.
            Win.Show()

        Catch
        End Try
    End Sub

    Private Sub mnuResetAllPlayhours_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        If MsgBox(GB.I(45620), MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
            ' All players' play hours are reset only after a Yes answer.
            FreshStart.ResetAllPlayhours()
        End If

    End Sub


    Private Sub LstInventar_OnMouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Double-clicking the inventory list opens the same editor as the inventory menu entry.
        Me.EditPlayerInventory()

    End Sub
    Private Sub MnuEditOAM_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim M As New Autominer_Edit
            M.Owner = Me
            ' With no selected player, the cast throws and the empty Catch swallows it, so no
            ' window opens.
            M.ShowOnlyPlayer = CType(dtgPlayer.SelectedItem, clsPlayer).ID
            M.Show()
        Catch : End Try

    End Sub

    Private Sub mnuEditInventP_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        EditPlayerInventory()
    End Sub

End Class
End Namespace
