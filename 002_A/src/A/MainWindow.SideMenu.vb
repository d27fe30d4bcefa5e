' Handles the main window's player-grid context menu and side-menu buttons. Player commands read
' the selected clsPlayer rows of dtgPlayer and send changes over the telnet connection for online
' players, through Player_Edit for offline ones, or through Sys.TMD_Server when direct connect is
' on. The server start, stop and restart buttons branch on Config.Sync_Type: standalone or server
' instances queue a timetable action locally, while client instances must pass
' Sys.IsMajorFunctionTimeoutOk and then forward a request through Synchronization. Several buttons
' refuse to act while the FTP listener is active. The list-update checkbox switches
' Sys.ListUpdatesEnabled together with the grid sources and an overlay, and the other buttons open
' tool windows owned by this window.
Imports System.Windows
Imports System.Windows.Controls
Imports EmpAdminHelper

Namespace A


Partial Public Class MainWindow
    Inherits Window


#Region "Fields"

    Private _Faction_Member_is_Online As Boolean
    Private _Faction_Selected As Long


#End Region

#Region "Properties"

#End Region

#Region "Methods"

#Region "Functions"

    ''' <summary>
    ''' Changes the faction of every selected player in one pass. The user confirms, picks a change
    ''' type, then picks a target faction, and leaving any of these steps ends the handler before
    ''' any player is touched. Errors are logged rather than rethrown.
    ''' </summary>
    Private Sub MnuChangeFaction_OnClickon_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If Me.dtgPlayer.SelectedItems Is Nothing = False Then


                ' Select Case True runs the first Case whose condition is True, so with an empty
                ' selection nothing happens and no prompt appears.
                Select Case True

                    Case Me.dtgPlayer.SelectedItems.Count > 0

                        Select Case MsgBox("You_want_tochangethefactionformember" & dtgPlayer.SelectedItems.Count & "Player", MsgBoxStyle.YesNo)

                            Case MsgBoxResult.Yes

                                Dim Nr_out As Boolean = False
                                ' GUI_EditValue sets Nr_out to True when no value was accepted,
                                ' and the handler then returns before any faction is chosen.
                                Dim faction As eFactionChange = GUI_EditValue(Me, eEditValue.Factionchange, "Changefaction", "Pleasetranfertherightfaction", Nr_out)
                                If Nr_out = True Then Exit Sub

                                Dim FacID As Long = FactionSelect.SelectFaction()
                                ' A zero or negative ID means no faction was picked, so no player
                                ' is changed.
                                If FacID <= 0 Then Exit Sub
                                'Change Faction
                                Dim FactionAbrev = Faction_DataAccess.GetEntity_s(FacID).Abreviation
                                Dim myplayer As clsPlayer
                                ' A VB For loop reads its upper bound only once, so the check
                                ' below stops the loop if the selection gets shorter while players
                                ' are being changed.
                                For ip = 0 To dtgPlayer.SelectedItems.Count - 1
                                    If ip >= dtgPlayer.SelectedItems.Count Then
                                        Exit For
                                    End If
                                    myplayer = CType(dtgPlayer.SelectedItems(ip), clsPlayer)

                                    ' An online player is changed live over telnet by Private_ID.
                                    ' An offline player is edited through Player_Edit, but only
                                    ' when this instance is not a remote slave tool; a remote
                                    ' slave tool only logs an error and moves on to the next
                                    ' player.
                                    If myplayer.Online Then
                                        Sys.Telnet_Con.Change_Faction_Player(FactionAbrev, myplayer.Private_ID, faction)
                                    Else
                                        'Offline
                                        If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                                            Log.Log("Command_Slavetool_NoDirectPlayerfacChange", Log.eTyp.Error, "", False)
                                        Else
                                            Player_Edit.ChangeFaction_Offline(myplayer, FacID)
                                        End If
                                    End If

                                Next
                        End Select

                End Select
            End If
        Catch ex As Exception
            Log.Log_Exception(ex, "MenuChangeFaction_OnClick_This_funktion_doesnt_work_on_slavetools", "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the role of the single selected player. The player's Role property only changes when
    ''' the telnet command reports success, so a failed send leaves the grid showing the old role.
    ''' </summary>
    Private Sub MnuSetRole_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If Me.dtgPlayer.SelectedItem Is Nothing = False Then
                Dim thisplayer As clsPlayer = Me.dtgPlayer.SelectedItem

                Dim Nr_out As Boolean = False
                Dim role As ePlayerRole = GUI_EditValue(Me, eEditValue.PlayerRole, "desired_Role", "Pleasechooserole", Nr_out)
                If Nr_out = True Then Exit Sub

                ' A False return from Change_Player_Role ends the handler without touching
                ' thisplayer.Role.
                If Not Sys.Telnet_Con.Change_Player_Role(thisplayer.ID, role) Then Exit Sub
                ' The local Role is updated only after the telnet command was sent.
                thisplayer.Role = role
            End If

        Catch ex As Exception
            Log.Log_Exception(ex, NameOf(MnuSetRole_OnClick))

        End Try
    End Sub

    ''' <summary>
    ''' Resets a PDA chapter for the selected player through the TMD server. This needs both direct
    ''' connect and an online player; if either is missing, the same notice is shown. Exceptions are
    ''' swallowed.
    ''' </summary>
    Private Sub mnuResetPDAChapter_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Me.dtgPlayer.SelectedItem Is Nothing = False Then
                Dim thisplayer As clsPlayer = Me.dtgPlayer.SelectedItem
                ' The two message boxes below show the same text: one covers a missing direct
                ' connection, the other an offline player.
                If Sys.DStore.Config.Direct_Connect Then
                    If thisplayer.Online Then

                        Dim chapter As Integer = 0
                        Dim wd As New wdTextEingabe
                        With wd
                            .Title = "Enter your Chapter Nr"
                            .Owner = Me
                            ' A cancelled dialog sends no reset. If Text_Feld cannot convert to
                            ' Integer, the exception is caught below and no reset is sent.
                            If .ShowDialog() <> True Then Exit Sub
                            chapter = .Text_Feld
                        End With

                        ' The chapter sent is whatever number the dialog returned, for example 3
                        ' if the user typed 3. The starting value of 0 is replaced before this
                        ' line is reached.
                        Sys.TMD_Server.ResetPDAChapter(thisplayer, chapter)

                    Else
                        Dim res = MsgBox("With_Directconnection_it_is_possible_to_make_this", MsgBoxStyle.Exclamation)
                    End If
                Else
                    Dim res = MsgBox("With_Directconnection_it_is_possible_to_make_this", MsgBoxStyle.Exclamation)
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Opens the faction reputation dialog for the selected player, with the same direct-connect
    ''' and online checks as the PDA chapter reset.
    ''' </summary>
    Private Sub MnuChangeFactionReputation_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Me.dtgPlayer.SelectedItem Is Nothing = False Then
                Dim thisplayer As clsPlayer = Me.dtgPlayer.SelectedItem
                If Sys.DStore.Config.Direct_Connect Then
                    If thisplayer.Online Then

                        ' The player is assigned before ShowDialog so the dialog already has its
                        ' target when it opens; ShowDialog blocks this handler until the dialog
                        ' closes.
                        Dim WD_Rep As New wdSetPlayerFactionRep
                        WD_Rep.Player = thisplayer
                        WD_Rep.ShowDialog()

                    Else
                        Dim res = MsgBox("With_Directconnection_it_is_possible_to_make_this", MsgBoxStyle.Exclamation)
                    End If
                Else
                    Dim res = MsgBox("With_Directconnection_it_is_possible_to_make_this", MsgBoxStyle.Exclamation)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Calls Player_Edit.SetHealth with False as its second argument; MnuGodMode_OnClick differs
    ''' only in passing True there.
    ''' </summary>
    Private Sub MnuHeal_OnClick(sender As Object, e As RoutedEventArgs)
        If Me.dtgPlayer.SelectedItem Is Nothing Then
        Else
            Dim thisplayer As clsPlayer = Me.dtgPlayer.SelectedItem
            Player_Edit.SetHealth(thisplayer, False, True)
        End If
    End Sub

    Private Sub MnuGodMode_OnClick(sender As Object, e As RoutedEventArgs)
        If Me.dtgPlayer.SelectedItem Is Nothing Then
        Else
            Dim thisplayer As clsPlayer = Me.dtgPlayer.SelectedItem
            Player_Edit.SetHealth(thisplayer, True, True)
        End If
    End Sub

    Private Sub mnuDevLogMark_Click(sender As Object, e As RoutedEventArgs)
        If Me.dtgPlayer.SelectedItem Is Nothing Then
        Else
            ' SelectedItem is typed as Object, so the ID member is resolved at run time. The entry
            ' is keyed by the Player entity type and that ID.
            Sys.DStore.DevLogMark_Col.AddIfNotExists(eEntities.Player, Me.dtgPlayer.SelectedItem.ID)
        End If
    End Sub

    Private Sub mnuDevLogCreate_Click(sender As Object, e As RoutedEventArgs)
        Dim wd As New DevLogCreateWindow With {.Owner = Me}
        wd.Show()
    End Sub


    ''' <summary>
    ''' A double-click on any row opens the details of the selected player.
    ''' </summary>
    Private Sub DataGridRow_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)

        OpenPlayerDetails()

    End Sub

    Private Sub Hyperlink_RequestNavigate(sender As Object, e As System.Windows.Navigation.RequestNavigateEventArgs)
        ' The link's absolute URI is handed to the operating system to open. Marking the event
        ' handled stops the hyperlink from also navigating itself.
        Process.Start(e.Uri.AbsoluteUri)
        e.Handled = True
    End Sub


#End Region

#Region "Side Menue"

#Region "Game Server"

#Region "Config"
    ''' <summary>
    ''' Checking the box shows row details for the selected row only and loads their content;
    ''' unchecking collapses them again without reloading anything.
    ''' </summary>
    Private Sub ChbPlayerDetails_OnChecked(sender As Object, e As RoutedEventArgs)

        dtgPlayer.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.VisibleWhenSelected
        PlayerDetails_Load()

    End Sub
    Private Sub ChbPlayerDetails_OnUnchecked(sender As Object, e As RoutedEventArgs)

        dtgPlayer.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.Collapsed

    End Sub

#End Region

    Private Sub chbTurnOffUpdate_Checked(sender As Object, e As RoutedEventArgs)
        StopListUpdates()
    End Sub
    ''' <summary>
    ''' Pauses the live lists: clears the flag, detaches both grids from their sources so they show
    ''' nothing, switches the telnet view to private chat, and shows an overlay above the grids.
    ''' chbTurnOffUpdate_Unchecked undoes each of these steps.
    ''' </summary>
    Private Sub StopListUpdates()
        Sys.ListUpdatesEnabled = False
        dtgPlayer.ItemsSource = Nothing
        dtgPlayfield.ItemsSource = Nothing
        ctTelnet.ZeigeChat_Private()

        labOverlayNoListUpdates.Visibility = Visibility.Visible
        ' A Z-index of 499 lifts the overlay above its sibling controls so it covers the empty
        ' grids; the uncheck handler sets it back to 0.
        Panel.SetZIndex(labOverlayNoListUpdates, 499)

        chbTurnOffUpdate.Background = New Media.SolidColorBrush(Media.Colors.Red)
        chbTurnOffUpdate.FontWeight = FontWeights.Bold
    End Sub


    Private Sub chbTurnOffUpdate_Unchecked(sender As Object, e As RoutedEventArgs)
        ' The flag is set back to True before the two asynchronous reloads start, which fill the
        ' grids whose ItemsSource was set to Nothing when updates stopped.
        Sys.ListUpdatesEnabled = True

        PlayerListUpdate_Async()
        PlayfieldsListUpdate_Async()
        ctTelnet.ZeigeChat_Server()


        labOverlayNoListUpdates.Visibility = Visibility.Hidden
        Panel.SetZIndex(labOverlayNoListUpdates, 0)


        chbTurnOffUpdate.Background = New Media.SolidColorBrush(Media.Colors.Transparent)
        chbTurnOffUpdate.FontWeight = FontWeights.Normal
    End Sub


    Private Sub BtnShowLogs_OnClick(sender As Object, e As RoutedEventArgs)
        Try

            ' Setting Owner keeps the tool window above the main window and closes it together
            ' with the main window. Show does not block, so several tool windows can be open at
            ' once.
            Dim wd As New PlayfieldLogWindow With {.Owner = Me}
            wd.Show()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtnDuplicateStructures_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim wd As New wdDuplicateStructeRetriever With {.Owner = Me}
            wd.Show()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnShowStructLogs_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim wd As New wdStructLogAnzeigen With {.Owner = Me}
            wd.Show()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnEntity_Coordinates_Log_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim wd As New wdEntityCordLogAnzeigen With {.Owner = Me}
            wd.Show()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnAchievements_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim wd As New wdAchievements_Auswahl With {.Owner = Me}
            wd.Show()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnPlayerAchievements_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim wd As New wdPlayerAchievements_Auswahl With {.Owner = Me}
            wd.Show()

        Catch ex As Exception

        End Try

    End Sub


    Private Sub BtnFactions_OnClick(sender As Object, e As RoutedEventArgs)
        ' Single is set to True when FactionSelect is opened as a plain window from here, unlike
        ' the FactionSelect.SelectFaction call in the faction change menu.
        Dim wd As New FactionSelect With {.[Single] = True}
        wd.Owner = Me
        wd.Show()
    End Sub

    Private Sub btnItemConverter_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim wd As New DataMigrationWindow
            wd.Owner = Me
            wd.Show()

        Catch ex As Exception
            Log.Log_Exception(ex, "btnItemConverter_Click_", "")
        End Try

    End Sub

    Private Sub btnOrigin_Click(sender As Object, e As RoutedEventArgs)
        Dim wd As New wdOrigin_Mode
        wd.Owner = Me
        wd.Show()
    End Sub

    Private Sub btnIntegrityCheck_Click(sender As Object, e As RoutedEventArgs)
        ' Unlike the other tool windows, this one gets no Owner, so it is not tied to the main
        ' window.
        Dim ui = New Win_IntegrityCheck
        ui.Show()
    End Sub

    Private Sub btnSendLogs_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim wd As New wdSendMailLogs With {.Owner = Me}
            wd.Show()

        Catch ex As Exception
            Log.Log_Exception(ex, "btnSendLogs_Click_", "")
        End Try
    End Sub


    Private Sub btnPlayerFamShareStats_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim wd As New wdFamShare_Stats With {.Owner = Me}
            wd.Show()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnPlayerSecondAccount_Click(sender As Object, e As RoutedEventArgs)
        Try


            Dim wd As New wdSuspicious_Accounts With {.Owner = Me}
            wd.Show()
        Catch ex As Exception

        End Try
    End Sub


    Private Sub btnPlayerExploitCheck_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim wd As New wdExploit_Detection With {.Owner = Me}
            wd.Show()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtnStructureLimit_Warning_OnClick(sender As Object, e As RoutedEventArgs)
        Dim wd As New HistoryNeutral With {.Owner = Me}
        wd.Show()
    End Sub

    Private Sub BtnOfflineJobs_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            Dim wd As New wdOffline_Jobs
            wd.Owner = Me
            wd.Show()

        Catch ex As Exception
            Log.Log_Exception(ex, "btnOfflineJobs_Click_", "")
        End Try
    End Sub


    ''' <summary>
    ''' Queues a stop only while telnet is connected. Standalone and server instances set the
    ''' internal StopServerCrashcount timetable action; a client asks the master instead, after
    ''' passing the function timeout gate.
    ''' </summary>
    Private Sub BtnStopServer_OnClick(sender As Object, e As RoutedEventArgs)
        If Sys.Telnet_Con.IsConnected = False Then
            MsgBox("The_gameserver_must_be_online")
            Exit Sub
        End If

        Dim result As MsgBoxResult = MsgBox("Youwanttostopthegameserverforthetime", MsgBoxStyle.YesNo)

        If result = MsgBoxResult.Yes Then
            Select Case Sys.DStore.Config.Sync_Type
                Case eSyncType.None, eSyncType.Server
                    Log.Log("Servercommand_Stop_Server_now", Log.eTyp.General, "", False)

                    Sys.Timers.Set_TimeTable_InternalActions(eTimetableAction.StopServerCrashcount, "", "", Nothing)

                Case eSyncType.Client
                    ' A False result from the timeout gate cancels the request silently, after the
                    ' user has already confirmed.
                    If Sys.IsMajorFunctionTimeoutOk = False Then Exit Sub
                    Synchronization.Request_ServerOption(Sync.eServerOption.StopServer)

            End Select
        End If


    End Sub


    ''' <summary>
    ''' Refused while the FTP listener is active. With telnet connected, it queues
    ''' RestartServerCrashcount locally or, on a client, asks the master. With telnet not connected,
    ''' two confirmations lead to a one-shot StartGame entry one second from now, because a restart
    ''' is not possible then.
    ''' </summary>
    Private Sub BtnRestartServer_OnClick(sender As Object, e As RoutedEventArgs)

        If Sys.DStore.Config.FTP_Active Then
            Dim res = MsgBox("FTP_Listener_is_activated", MsgBoxStyle.Information)
            Exit Sub
        End If

        If Sys.Telnet_Con.IsConnected Then

            Dim result As MsgBoxResult = MsgBox("Youwanttorestartthegameserverfortime", MsgBoxStyle.YesNo)

            If result = MsgBoxResult.Yes Then
                Select Case Sys.DStore.Config.Sync_Type
                    Case eSyncType.None, eSyncType.Server
                        Log.Log("Servercommand_Restart_Server_later", Log.eTyp.General, "", False)

                        Sys.Timers.Set_TimeTable_InternalActions(eTimetableAction.RestartServerCrashcount, "", "", Nothing)

                    Case eSyncType.Client
                        If Sys.IsMajorFunctionTimeoutOk = False Then Exit Sub
                        Synchronization.Request_ServerOption(Sync.eServerOption.RestartServer)

                End Select
            End If
        Else
            Dim result2 As MsgBoxResult = MsgBox("Must_be_online_onlytimetableelement_spawn", MsgBoxStyle.YesNo)
            If result2 = MsgBoxResult.Yes Then


                Dim result3 As MsgBoxResult = MsgBox("Startsequencefinished_After_startupadddedicated", MsgBoxStyle.YesNo)

                If result3 = MsgBoxResult.Yes Then
                    ' Now.AddSeconds(1) schedules the start one second after this click, for
                    ' example at 12:00:01 for a click at 12:00:00.
                    Sys.DStore.Timetable_Col.Add(New clsTimetable(eTimetable_Wiederholung.Einmalig, eTimetableAction.StartGame, "", Now.AddSeconds(1), "GameStart", "", Nothing))
                End If

            End If
        End If

    End Sub


    ''' <summary>
    ''' Emergency stop: instead of the crash-count action used by BtnStopServer_OnClick, a one-shot
    ''' StopServer timetable entry is queued one second ahead, or EmergencyShutDown is requested on
    ''' a client.
    ''' </summary>
    Private Sub BtnStopServerNow_OnClick(sender As Object, e As RoutedEventArgs)
        If Sys.Telnet_Con.IsConnected = False Then
            Dim res = MsgBox("The_gameserver_must_be_online")
            Exit Sub
        End If

        Dim result As MsgBoxResult = MsgBox("Youwanttocrashtheservernow", MsgBoxStyle.YesNo)

        If result = MsgBoxResult.Yes Then
            Select Case Sys.DStore.Config.Sync_Type
                Case eSyncType.None, eSyncType.Server
                    Log.Log("Servercommand_emergencyshutdown_over_timetable", Log.eTyp.General, "", False)

                    Dim jobtimer As New clsTimetable(eTimetable_Wiederholung.Einmalig, eTimetableAction.StopServer, "", Now.AddSeconds(1), "GameStart", "", Nothing)
                    Sys.DStore.Timetable_Col.Add(jobtimer)

                Case eSyncType.Client
                    If Sys.IsMajorFunctionTimeoutOk = False Then Exit Sub
                    Synchronization.Request_ServerOption(Sync.eServerOption.EmergencyShutDown)

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Telnet is checked before the FTP listener, so with both conditions failing, the user sees
    ''' the offline message. A one-shot CrashAndRestartServer entry is queued one second ahead, or
    ''' EmergencyRestartServer is requested on a client.
    ''' </summary>
    Private Sub BtnRestartServerNow_OnClick(sender As Object, e As RoutedEventArgs)

        If Sys.Telnet_Con.IsConnected = False Then
            Dim res = MsgBox("The_gameserver_must_be_online_for_thisfunktion")
            Exit Sub
        End If

        If Sys.DStore.Config.FTP_Active Then
            Dim res2 = MsgBox("FTP_Listener_is_activated", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim result As MsgBoxResult = MsgBox("Youwanttocrashandrestarttheservernow", MsgBoxStyle.YesNo)

        If result = MsgBoxResult.Yes Then
            Select Case Sys.DStore.Config.Sync_Type
                Case eSyncType.None, eSyncType.Server

                    Log.Log("Servercommand_emergencyshutdown_and_restart", Log.eTyp.General, "", False)
                    Dim jobtimer2 As New clsTimetable(eTimetable_Wiederholung.Einmalig, eTimetableAction.CrashAndRestartServer, "", Now.AddSeconds(1), "GameStart", "", Nothing)
                    Sys.DStore.Timetable_Col.Add(jobtimer2)

                Case eSyncType.Client
                    If Sys.IsMajorFunctionTimeoutOk = False Then Exit Sub
                    Synchronization.Request_ServerOption(Sync.eServerOption.EmergencyRestartServer)

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Starts the game server. Only non-slave tools check for an already running local game server,
    ''' and a positive check ends the handler with a message. Confirmation then queues StartGame
    ''' locally or sends StartServer to the master.
    ''' </summary>
    Private Sub BtnStartServer_OnClick(sender As Object, e As RoutedEventArgs)

        If Sys.DStore.Config.FTP_Active Then
            Dim res = MsgBox("FTP_Listener_is_activated", MsgBoxStyle.Information)
            Exit Sub
        End If

        If Sys.DStore.Config.Is_Slave_Tool = False Then


            If Funktionen.CheckGameRunning() Then
                Dim Meldung As String = "PleaseCloseGameServerfromwindowsdekstop)"
                Dim result = MsgBox(Meldung)
                Exit Sub
            End If
        End If

        Dim result2 As MsgBoxResult = MsgBox("youwanttostartthegameserver", MsgBoxStyle.YesNo)

        If result2 = MsgBoxResult.Yes Then
            Select Case Sys.DStore.Config.Sync_Type
                Case eSyncType.None, eSyncType.Server

                    Sys.DStore.Timetable_Col.Add(New clsTimetable(eTimetable_Wiederholung.Einmalig, eTimetableAction.StartGame, "", Now.AddSeconds(1), "GameStart", "", Nothing))

                Case eSyncType.Client
                    If Sys.IsMajorFunctionTimeoutOk = False Then Exit Sub
                    Synchronization.Request_ServerOption(Sync.eServerOption.StartServer)

            End Select
        End If
    End Sub

    Private Sub btnItemEingabe_Click(sender As Object, e As RoutedEventArgs)


        ' The wdItem_Edit constructor gets True as its only argument.
        Dim wd As New wdItem_Edit(True)
        wd.Owner = Me
        wd.Show()
    End Sub

#End Region

#Region "Master Slave Sync Control"

    ''' <summary>
    ''' A starter port of 0 counts as not configured and stops here with a message. Without a
    ''' Starter_Service instance, the click does nothing.
    ''' </summary>
    Private Sub btnStartMaster_Click(sender As Object, e As RoutedEventArgs)

        If Sys.DStore.Config.SyncStarter_Port = 0 Then
            Dim res = MsgBox("Starter_Port_Not_Defined", MsgBoxStyle.OkOnly, Me.Title)
            Exit Sub
        End If

        If Sys.Starter_Service IsNot Nothing Then
            Sys.Starter_Service.StartTool()
        End If
    End Sub


#End Region

#Region "UserCreatedEntries"

#Region "Config"
    Private Sub btnEntities_Click(sender As Object, e As RoutedEventArgs)

        ' Requests the playfield entity list from the TMD server and then only shows a notice;
        ' nothing else here uses the result.
        Sys.TMD_Server.GetPlayfield_Entity_List()

        Dim res = MsgBox("Entity_in_Arbeit", MsgBoxStyle.OkOnly, Me.Title)

    End Sub

    Private Sub btnEvents_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim wd As New wdEventeditor With {.Owner = Me}
            wd.Show()

        Catch ex As Exception

        End Try

    End Sub
#End Region

#End Region

    ''' <summary>
    ''' ShowDialog blocks until the settings window closes, so the data-context refresh below runs
    ''' after any settings change and updates the bound values.
    ''' </summary>
    Private Sub btnEinstellungen_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim wd As New Win_Eah_Settings With {.Owner = Me}
            With wd
                .ShowDialog()
            End With

            MainWindowDataContext.Refresh()

        Catch ex As Exception
            Log.Log_Exception(ex, "btnEinstellungen_Click_", "")
        End Try
    End Sub

    Private Sub btnConfigMaster_Click(sender As Object, e As RoutedEventArgs)

        ' Only a client instance can edit the master's configuration. It opens the same settings
        ' window with IsServerConfig set, and the main data context is refreshed afterwards.
        If Sys.DStore.Config.Sync_Type <> eSyncType.Client Then
            MsgBox("Eah_masterserver", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        With New Win_Eah_Settings With {.Owner = Me, .IsServerConfig = True}
            .ShowDialog()
        End With

        MainWindowDataContext.Refresh()

    End Sub
    ''' <summary>
    ''' The timeout gate is checked before the confirmation, so a blocked call shows no prompt at
    ''' all.
    ''' </summary>
    Private Sub btnRestartMaster_Click(sender As Object, e As RoutedEventArgs)
        If Sys.IsMajorFunctionTimeoutOk = False Then Exit Sub

        Dim result As MsgBoxResult = MsgBox("Wartm_RestartEmpAdmin_Server", MsgBoxStyle.YesNo)

        If result = MsgBoxResult.Yes Then
            Synchronization.Request_RestartTool()
        End If

    End Sub

    Private Sub btnDedicatedConfig_Click(sender As Object, e As RoutedEventArgs)

        ' The Boolean returned by ReloadSetDedicated is kept in Work and not used further in this
        ' handler.
        Dim Work As Boolean = ReloadSetDedicated()

    End Sub
    Private Sub btnGameOptionsConfig_Click(sender As Object, e As RoutedEventArgs)

        ReloadGameOptions()

    End Sub

    ''' <summary>
    ''' A slave tool that is not a sync client returns without any message; every other
    ''' configuration opens the cross-server dialog.
    ''' </summary>
    Private Sub btnCrossServer_Config_Click(sender As Object, e As RoutedEventArgs)
        If Sys.DStore.Config.Is_Slave_Tool = True Then
            If Sys.DStore.Config.Sync_Type <> eSyncType.Client Then
                Exit Sub
            End If
        End If

        With New wdCrossServerEAH With {.Owner = Me}
            .ShowDialog()
        End With

    End Sub

    Private Sub btnAdminProfile_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim ui = New NewAdminProfile() With {.Owner = Me}
            ui.ShowDialog()
            ' The ItemsSource is set again after the profile dialog closes so the combo box reads
            ' AdminProfile_Col anew, including any profile added in the dialog.
            cmbAdminProfile.ItemsSource = Sys.DStore.AdminProfile_Col

        Catch ex As Exception

        End Try

    End Sub

    Private Sub BtnChatBot_OnClick(sender As Object, e As RoutedEventArgs)

        ' Same check as the cross-server button, except that a refused slave tool sees a message.
        If Sys.DStore.Config.Is_Slave_Tool Then
            If Sys.DStore.Config.Sync_Type <> eSyncType.Client Then
                MsgBox("Chatbot_is_only_on_Masterserver", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        End If

        Dim wd As New wdDiscordHelper_TMD With {.Owner = Me}
        wd.ShowDialog()

    End Sub

    Private Sub BtnPlayfields_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            ' While the FTP listener is active the playfield window is not opened.
            If Sys.DStore.Config.FTP_Active Then
                Dim res = MsgBox("FTP_Listener_is_activated")
                Exit Sub
            End If

            With New wdPlayfields With {.Owner = Me}
                .Show()
            End With


        Catch ex As Exception

        End Try


    End Sub


    Private Sub BtnChatBotLog_OnClick(sender As Object, e As RoutedEventArgs)
        Dim ns = New wdChatBotLog With {.Owner = Me}
        ns.Show()
    End Sub


#End Region

#End Region

End Class

End Namespace
