' Handles the main window's buttons, the telnet-control and timer events that refresh the player
' and playfield grids, the player search, and the reload automation. Most buttons open a non-modal
' tool window owned by this window, while the backup, reload and kill actions first check
' configuration flags and ask the user to confirm. SelectPlayer stores a pending player ID, and
' Reload_Player_List clears it once it selects the matching row. Reload_Playfield_List only raises
' a flag, which Update_Playfieldlist checks and clears on the global timer tick before it rebuilds
' the grouped playfield grid. Reload_All starts Automation_Task, which shows a wait cursor and
' disables the player grid; Automation_Execute is the code in this file that restores both.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper
Imports WELLEVAN

Namespace A
Partial Public Class MainWindow
    Inherits Window

#Region "Fields"

    ''' <summary>
    ''' Passed to FTransfer.Download_AllPlayer in Load_Data_From_Server; no code in this file
    ''' assigns it.
    ''' </summary>
    Private I_AM_WORKING As Boolean
    ''' <summary>
    ''' ID of a player to select after the next player-grid reload. UpdateSelectplayer sets it and
    ''' Reload_Player_List resets it to zero when it selects that row.
    ''' </summary>
    Private _gameSelectedIDAfterCompileFinished As Long
    ''' <summary>
    ''' Text that PlayerSearch looks for; an empty string makes PlayerSearch do nothing.
    ''' </summary>
    Private _SearchPlayer As String

#End Region

#Region "Methods"

#Region "Subs"

#Region "Public Subs"

#Region "Button - Events"
    ''' <summary>
    ''' Each of these handlers opens its tool window with Show, so it is not modal, and sets Owner
    ''' to this window so WPF keeps it above the main window and closes it when the main window
    ''' closes.
    ''' </summary>
    Private Sub btnPlayerActivity_Click(sender As Object, e As RoutedEventArgs)
        Dim _win As New PlayerActivityWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub btnFactionActivity_Click(sender As Object, e As RoutedEventArgs)
        Dim _win As New FactionActivityWindow With {
                .Owner = Me
            }
        _win.Show()
    End Sub

    Private Sub btnStructureActivity_Click(sender As Object, e As RoutedEventArgs)
        Dim _win As New StructureActivityWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub btnPlayerLog_Click(sender As Object, e As RoutedEventArgs)
        Dim _win As New PlayerLogWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub btnDepositCheck_Click(sender As Object, e As RoutedEventArgs)
        Dim _win As New DepositCheckWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub btnBackpackBackup_Click(sender As Object, e As RoutedEventArgs)
        Dim _win As New BackpackBackupWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnTimetable_OnClick(sender As Object, e As RoutedEventArgs)
        ' Stops the global timer while the modal timetable dialog is open. The Try/Catch lets
        ' Start_Global run even when the dialog throws, so the timer is always restarted.
        Global_Timer.Stop_Global()
        Try
            Dim _win As New TimeTableWindow With {
                .Owner = Me
            }
            Dim _erg = _win.ShowDialog()
        Catch ex As Exception
            Log.Log_Exception(ex, "Timetable")
        End Try
        Global_Timer.Start_Global()
    End Sub

    ''' <summary>
    ''' Opens the same dialog with blnTempShow set, but unlike BtnTimetable_OnClick it leaves the
    ''' global timer running.
    ''' </summary>
    Private Sub btnTimetableMaster_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim _win As New TimeTableWindow With {
                .Owner = Me,
                .blnTempShow = True
            }
            Dim _erg = _win.ShowDialog()
        Catch ex As Exception
            Log.Log_Exception(ex, "Timetable")
        End Try
    End Sub

    Private Sub btnReloadFromMaster_Click(sender As Object, e As RoutedEventArgs)
        ' Acts only in sync-client mode and when IsMajorFunctionTimeoutOk allows it; in that mode
        ' TMD_Server is used as a SyncClientHandler and asked to reload from the fixed date 1 Jan
        ' 1900.
        If Sys.DStore.Config.Sync_Type = eSyncType.Is_Client Then
            If Sys.IsMajorFunctionTimeoutOk Then
                CType(Sys.TMD_Server, SyncClientHandler).ReloadData(New Date(1900, 1, 1))
            End If
        End If
    End Sub

    Private Sub BtnBackup_OnClick(sender As Object, e As RoutedEventArgs)
        ' Refused outright while FTP_Active. After the user confirms, a remote slave tool requests
        ' the backup through Synchronization, which is also subject to the timeout check; any
        ' other setup runs the backup locally with labOverlay as its progress target.
        If Sys.DStore.Config.FTP_Active Then
            MsgBox("Backup function is disabled while sync is activated.", vbInformation)
        Else
            If MsgBox("Backup all datas?" & vbCrLf &
                      "" & vbCrLf &
                      "", vbYesNo) = MsgBoxResult.Yes Then
                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    If Sys.IsMajorFunctionTimeoutOk Then
                        Synchronization.Request_Backup()
                    End If
                Else
                    Dim _s As String = ""
                    BackupUI.Backup_Async(_s, True, True, labOverlay)
                End If
            End If
        End If
    End Sub

    Private Sub BtnShowStatistics_OnClick(sender As Object, e As RoutedEventArgs)
        Dim _win As New wdEchtzeitHistory_TMD With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub btnShowStatisticsPlayfield_Click(sender As Object, e As RoutedEventArgs)
        Dim _win As New PlayfieldStatisticsWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnShowStatisticsPlayer_OnClick(sender As Object, e As RoutedEventArgs)
        Dim _win As New PlayerStatisticsWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnBuildings_OnClick(sender As Object, e As RoutedEventArgs)
        ' Source is set to this window as well, which gives the overview a reference back to the
        ' main window.
        Dim _win As New StructureOverview With {
            .Source = Me,
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnLicence_OnClick(sender As Object, e As RoutedEventArgs)
        Dim _win As New wdTextAnzeige With {
            .Title = "Licence Agreement",
            .Text_Feld = Licence,
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnPlayfieldMap_OnClick(sender As Object, e As RoutedEventArgs)
        Dim _win As New PlayfieldMapWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnIntruderLog_OnClick(sender As Object, e As RoutedEventArgs)
        ' Col receives this window in the same way Source does for StructureOverview.
        Dim _win As New Intruder_Log_Viewer With {
            .Col = Me,
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub btnChatLog_Click(sender As Object, e As RoutedEventArgs)
        Dim _win As New wdChat With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnAutoMiner_OnClick(sender As Object, e As RoutedEventArgs)
        Dim _win As New Autominer_Edit With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnPlayFacWarnings_OnClick(sender As Object, e As RoutedEventArgs)
        Dim _win As New PlayerWarningsWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnBackup_Structures_OnClick(sender As Object, e As RoutedEventArgs)
        ' Uses the same gating as BtnBackup_OnClick, but calls the structure backup; the local
        ' path passes False.
        If Sys.DStore.Config.FTP_Active Then
            MsgBox("Backup function is disabled while sync is activated.", vbInformation)
        Else
            If MsgBox("Backup all structures?", vbYesNo) = MsgBoxResult.Yes Then
                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    If Sys.IsMajorFunctionTimeoutOk Then
                        Synchronization.Request_BackupStructures()
                    End If
                Else
                    Backup.Backup_Structures_Async(False)
                End If
            End If
        End If
    End Sub

    Private Sub BtnCleanupShips_OnClick(sender As Object, e As RoutedEventArgs)
        Dim _win As New CleanUp With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub btnCalculateAreaFile_Click(sender As Object, e As RoutedEventArgs)
        Dim _win As New AreaFileWindow With {
            .Owner = Me
        }
        _win.Show()
    End Sub

    Private Sub BtnBoundingBoxCalc_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim _win As New Player_Coordinates_Track_BoundingBox With {
                .Owner = Me
            }
            _win.Show()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btn_KillAllProcess_Click(sender As Object, e As RoutedEventArgs)
        ' Refused while FTP_Active; otherwise Funktionen.KillRunningGame runs only after two
        ' separate Yes answers.
        If Sys.DStore.Config.FTP_Active Then
            MsgBox("Function not reliable with acitve Synchronization." & vbCrLf &
                      "" & vbCrLf &
                      "Check your the timesync, multiple EAH on one server or other problems", vbInformation)
        Else
            If MsgBox("Kill all 'SERVER' processes?" & vbCrLf &
                      "This is a hard way to end the game." & vbCrLf &
                      "", vbYesNo) = MsgBoxResult.Yes Then
                If MsgBox("Please be sure that ALL players" & vbCrLf &
                          "have logged out of the game first" & vbCrLf &
                          "To prevent data corruption." & vbCrLf &
                          "", vbYesNo) = MsgBoxResult.Yes Then
                    Funktionen.KillRunningGame()
                End If
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Dispatcher.Invoke runs each loader on the UI thread and waits for it to finish, so
    ''' ImportPlayerContent is complete before LoadOnlinePlayer starts, even when this is called
    ''' from a worker thread.
    ''' </summary>
    Private Sub AktualisiereGrids()
        Application.Current.Dispatcher.Invoke(AddressOf ImportPlayerContent)
        Application.Current.Dispatcher.Invoke(AddressOf LoadOnlinePlayer)
    End Sub

#Region "Event Handler"


    ''' <summary>
    ''' Returns at once while Sys.ListUpdatesEnabled is off. Player_Col is bound only when the grid
    ''' has no source yet, so later calls keep the existing binding instead of rebinding.
    ''' </summary>
    Private Sub Reload_Player_List() Handles ctTelnet.Reload_Player_List
        Try
            If Not Sys.ListUpdatesEnabled Then Exit Sub

            If Sys.DStore.Config.Detailed_Logs Then Log.Log("Event, Reload Player Grid begin")

            If dtgPlayer.ItemsSource Is Nothing Then
                dtgPlayer.ItemsSource = Sys.DStore.Player_Col
            End If

            ' Zero means no player was requested. The ID is cleared once that player is selected,
            ' so later reloads keep the user's own selection.
            If _gameSelectedIDAfterCompileFinished <> 0 Then
                ' If the requested ID is not in the grid yet, the field keeps its value and a
                ' later reload tries again.
                For Each _playerEntry As clsPlayer In dtgPlayer.Items
                    If _playerEntry.ID = _gameSelectedIDAfterCompileFinished Then
                        dtgPlayer.SelectedItem = _playerEntry
                        dtgPlayer.ScrollIntoView(_playerEntry)
                        _gameSelectedIDAfterCompileFinished = 0
                    End If
                Next
            End If

            If Sys.DStore.Config.Detailed_Logs Then Log.Log("Event, Reload Player Grid end")
        Catch ex As Exception
            Log.Log_Exception(ex, "Reload_Player_List")
        End Try

    End Sub

    ''' <summary>
    ''' Set by Reload_Playfield_List and consumed by Update_Playfieldlist, so several reload events
    ''' between two timer ticks lead to a single grid rebuild.
    ''' </summary>
    Private _reloadPlayfieldList As Boolean


    Private Sub Reload_Playfield_List() Handles ctTelnet.Reload_Playfield_List
        Try
            If Not Sys.ListUpdatesEnabled Then Exit Sub

            _reloadPlayfieldList = True
        Catch ex As Exception
            Log.Log_Exception(ex, "Reload_Playfield_List")
        End Try
    End Sub

    Public Sub UpdatePlayfieldList() Handles Global_Timer.UpdatePlayfieldList
        ' Both calls use Invoke, so Update_Playfieldlist finishes on the application dispatcher
        ' before Control_Player_in_Game runs.
        Sys.AppDispatcher.Invoke(AddressOf Update_Playfieldlist, DispatcherPriority.Render)
        Sys.AppDispatcher.Invoke(AddressOf ctTelnet.Control_Player_in_Game, DispatcherPriority.Render)
    End Sub

    Public Sub Update_Playfieldlist()
        Try
            If Not _reloadPlayfieldList Then Exit Sub

            ' The flag is cleared before the rebuild, so a rebuild that throws is not retried
            ' until another Reload_Playfield_List event sets it again.
            _reloadPlayfieldList = False

            If Sys.DStore.Config.Detailed_Logs Then Log.Log("Event, Reload Playfield Grid begin")

            dtgPlayfield.ItemsSource = Sys.DStore.OnlinePlayer_Col.GetSortFilter_Playfield()
            ' Clearing before adding keeps exactly one Playfield grouping on the default view,
            ' whether the view is new or reused.
            Dim _view As CollectionView = CType(CollectionViewSource.GetDefaultView(dtgPlayfield.ItemsSource), CollectionView)
            _view.GroupDescriptions.Clear()
            _view.GroupDescriptions.Add(New PropertyGroupDescription("Playfield"))

            If Sys.DStore.Config.Detailed_Logs Then Log.Log("Event, Reload Playfield Grid end")
        Catch ex As Exception
            Log.Log_Exception(ex, "Reload_Playfield_List")
        End Try
    End Sub

    Private Sub UpdateSelectplayer(P As clsPlayer) Handles ctTelnet.SelectPlayer
        Try
            ' Zero is the "no pending selection" value of _gameSelectedIDAfterCompileFinished, so
            ' null players and ID 0 are ignored. Otherwise the grid reloads at once, and the row
            ' is selected if it is already present.
            If P Is Nothing OrElse P.ID = 0 Then Exit Sub

            _gameSelectedIDAfterCompileFinished = P.ID

            Reload_Player_List()
        Catch ex As Exception
            Log.Log_Exception(ex, "SelectPlayer")
        End Try
    End Sub


    Private Sub Emergency_Warp(P As clsPlayer) Handles ctTelnet.EmergencyWarp
        Player_Edit.EmergencyWarp(P)
    End Sub

    Private Sub ServerRestart(p As String) Handles ctTelnet.ServerRestart
        Game_Server.Restart(p)
    End Sub

    ''' <summary>
    ''' Returns Text_Feld whatever the dialog result is; _res is not checked.
    ''' </summary>
    Private Function FetchAliasName() As String
        Dim _win2 As New wdTextEingabe With {
            .Title = "Please enter the players Alias",
            .Owner = Me
        }
        Dim _res = _win2.ShowDialog()
        Return CStr(_win2.Text_Feld)
    End Function

    Public Sub LoadOnlinePlayer()
        Try

            If Sys.DStore.Config.Detailed_Logs Then Log.Log("begin load online player")

            ' Works only when a row is selected and row details show for the selected row. It
            ' fills that player's PlayfieldLog and PlayerActivity by ID so the details panel has
            ' data. Any exception is dropped without logging.
            If Not dtgPlayer.SelectedItem Is Nothing AndAlso dtgPlayer.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.VisibleWhenSelected Then
                With CType(dtgPlayer.SelectedItem, clsPlayer)
                    .PlayfieldLog = Playfield_Log_DataAccess.GetID_s(.ID)
                    .PlayerActivity = PlayerActivity_DataAccess.GetID_s(.ID)
                End With
            End If

            If Sys.DStore.Config.Detailed_Logs Then Log.Log("end load online player")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the user accepts the dialog and the save steps finish without an
    ''' exception. A remote slave tool returns False straight away, and so does a failed YAML
    ''' reload, after its message is shown.
    ''' </summary>
    Public Function ReloadSetDedicated() As Boolean
        Dim _erg As Boolean = False

        Try
            If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                _erg = False
                Exit Function
            End If

            Dim _win As New wdEditDedicated
            Dim _Msg As String = ""

            ' Rereads the dedicated YAML from disk first, so the dialog edits the current file
            ' contents and not older in-memory data.
            If Not Sys.DStore.Reload_DedicatedYaml(_Msg) Then
                MsgBox(_Msg, vbExclamation, Me.Title)
                Exit Function
            End If

            _win.Dedicated_Config = Sys.DStore.Dedicated_Config
            _win.Owner = Me
            If _win.ShowDialog() Then
                Try
                    Sys.DStore.Dedicated_Config = _win.Dedicated_Config

                    'Backup AutoSave-Dedi
                    Dim _i = Sys.Copy_File(Sys.Pfad_GameDat, Sys.Pfad_GameDat, Sys.DStore.Config.Dedicated, True, "")

                    Dim _bl = DedicatedYamlData.Serialize(Sys.Pfad_GameDat & Sys.DStore.Config.Dedicated, _win.Dedicated_Config.ToDedicatedConfig)
                    Sys.FTransfer.Upload_DedicatedYaml(True)

                    If Sys.GameIsRunning Then
                        MsgBox("Existing game not restarted!" & vbCrLf & vbCrLf &
                               "The new setting will take effect" & vbCrLf &
                               "with the next game restart.", vbInformation, Me.Title)
                    End If
                    MsgBox("File updated successfully!", vbInformation, Me.Title)
                    _erg = True
                Catch ex As Exception
                    Log.Log_Exception(ex, NameOf(ReloadSetDedicated))
                End Try
            End If
            ' Runs whether the dialog was accepted or cancelled, but is skipped by both early
            ' exits above.
            EmpyrionDataAccess_Controler.Init()
        Catch ex As Exception
            Log.Log_Exception(ex, "ReloadSetDedicated")
        End Try

        Return _erg
    End Function

    ''' <summary>
    ''' Follows the same flow as ReloadSetDedicated, with no remote-slave check and no Init call
    ''' afterwards.
    ''' </summary>
    Public Function ReloadGameOptions() As Boolean
        Dim _erg As Boolean = False

        Try


            Dim _win As New wdEditGameOptions
            Dim _Msg As String = ""

            If Not Sys.DStore.Reload_GameOptions(_Msg) Then
                MsgBox(_Msg, vbExclamation, Me.Title)
                Exit Function
            End If

            _win.GameOptions = Sys.DStore.GameOptions
            _win.Owner = Me
            If _win.ShowDialog() Then
                Try
                    Sys.DStore.GameOptions = _win.GameOptions

                    ' When GetGameOptionsPath(False) is empty, no file is backed up, written or
                    ' uploaded. The edited options still replace DStore.GameOptions, and success
                    ' is still reported.
                    If clsDedicated.GetGameOptionsPath(False) <> "" Then
                        Dim _i = Sys.Copy_File(Sys.Pfad_GameDat, Sys.Pfad_GameDat, "GameOptions.yaml", True, "")

                        Dim _bl = GameOptionsYamlData.Serialize(Sys.Pfad_GameDat & "GameOptions.yaml", _win.GameOptions.ToGameOptions)
                        Dim _bl3 = Sys.FTransfer.Upload_GameOptions(True)
                    End If
                    If Sys.GameIsRunning Then
                        MsgBox("Existing game not restarted!" & vbCrLf & vbCrLf &
                               "The new setting will take effect" & vbCrLf &
                               "with the next game restart.", vbInformation, Me.Title)
                    End If
                    MsgBox("File updated successfully!", vbInformation, Me.Title)
                    _erg = True
                Catch ex As Exception
                    Log.Log_Exception(ex, NameOf(ReloadGameOptions))
                End Try

            End If

        Catch ex As Exception
            Log.Log_Exception(ex, "ReloadGameOptions")
        End Try

        Return _erg
    End Function

#End Region


#End Region

#Region "Private Subs"

    ''' <summary>
    ''' Automation_Execute passes False and refreshes the grids through AktualisiereGrids instead.
    ''' </summary>
    Public Sub Read_Admin_Config(Optional Refresh_Players As Boolean = False)
        Try
            GameFile.LoadAdminConfig_File()
            If Refresh_Players Then Reload_Player_List()
        Catch ex As Exception
            Log.Log_Exception(ex, "Read_Admin_Config")
        End Try
    End Sub

    ''' <summary>
    ''' Searches forward from the row after the selection to the end, then wraps from row 0. With 10
    ''' rows and row 3 selected, the first pass checks 4 to 9 and the wrap checks 0 to 3. With no
    ''' selection, only 0 to 9 is checked. Each pass stops at the first item that Sys.IsRealItem
    ''' rejects.
    ''' </summary>
    Private Sub PlayerSearch()
        Dim If_From As Integer = 0
        Dim If_To As Integer = 0
        If _SearchPlayer <> String.Empty Then
            Try
                If dtgPlayer.SelectedIndex >= 0 Then
                    If_From = dtgPlayer.SelectedIndex + 1
                End If
                For _i As Integer = If_From To dtgPlayer.Items.Count - 1
                    If Sys.IsRealItem(dtgPlayer.Items(_i)) Then
                        If ContainsPlayerProp(dtgPlayer.Items(_i), _SearchPlayer) Then
                            dtgPlayer.SelectedIndex = _i
                            dtgPlayer.ScrollIntoView(dtgPlayer.SelectedItem)
                            Exit Sub
                        End If
                    Else
                        Exit For
                    End If
                Next

                If If_From > 0 Then
                    ' The wrap pass runs to the selected row inclusive; with one match, the same
                    ' row is found again.
                    For _i As Integer = 0 To If_From - 1
                        If Sys.IsRealItem(dtgPlayer.Items(_i)) Then
                            If ContainsPlayerProp(dtgPlayer.Items(_i), _SearchPlayer) Then
                                dtgPlayer.SelectedIndex = _i
                                dtgPlayer.ScrollIntoView(dtgPlayer.SelectedItem)
                                Exit Sub
                            End If
                        Else
                            Exit For
                        End If
                    Next
                End If

                Dim _erg = MsgBox("No more match for search pattern", MsgBoxStyle.Information, "EAH PlayerSearch")
            Catch ex As Exception
                MsgBox("Exception on searching the DedicatedServer: " & ex.Message, MsgBoxStyle.Exclamation, "EAH PlayerSearch")
            End Try
        End If
    End Sub

#End Region

#End Region

#Region "Functions"

#Region "Private Functions"
    ''' <summary>
    ''' Matches case-insensitively as a substring of Name, Faction_Abrev or Playfield, and treats a
    ''' null field as empty text. For example, "ab" becomes "AB", which is found in the name "ABEL".
    ''' A null player never matches.
    ''' </summary>
    Private Function ContainsPlayerProp(P As clsPlayer, Pattern As String) As Boolean
        Dim _erg As Boolean = False
        If P IsNot Nothing Then
            Pattern = Pattern.ToUpper()
            If If(P.Name, "").ToUpper().Contains(Pattern) Then
                _erg = True
            End If
            ' A whole-number pattern also matches the exact ID; for example "42" matches ID 42 and
            ' any name containing "42". Other text, such as "1.5", matches no ID.
            Dim Number As Long
            If Long.TryParse(Pattern, Number) AndAlso P.ID = Number Then
                _erg = True
            End If
            If If(P.Faction_Abrev, "").ToUpper().Contains(Pattern) Then
                _erg = True
            End If
            If If(P.Playfield, "").ToUpper().Contains(Pattern) Then
                _erg = True
            End If
        End If
        Return _erg
    End Function
#End Region

#End Region

#End Region

#Region "Automation"


    ''' <summary>
    ''' With SubDirty True, which is the default, the reload asks for confirmation first; False
    ''' starts it at once.
    ''' </summary>
    Private Sub Reload_All(Optional SubDirty As Boolean = True) Handles Global_Timer.Reload_All, ctTelnet.Download_All
        If Not SubDirty OrElse MsgBox("Reload online data from Game now?", vbYesNo) = MsgBoxResult.Yes Then
            Log.Log("Reload_all_Dispatcher beginn")
            Try
                ' Calling Automation_Task starts the work and returns the task without awaiting
                ' it, so "end" is logged while the load may still be running.
                Dim _load_task = Automation_Task
            Catch ex As Exception
                Log.Log_Exception(ex, "Reload_all_Dispatcher beginn")
            End Try
            Log.Log("Reload_all_Dispatcher end")
        End If
    End Sub

    ''' <summary>
    ''' Must be called on the UI thread, because it sets Mouse.OverrideCursor and dtgPlayer before
    ''' it hands Automation_Dispatcher to a background task. The wait cursor and disabled grid stay
    ''' in place until Automation_Execute resets them.
    ''' </summary>
    Public Function Automation_Task() As System.Threading.Tasks.Task
        Log.Log("reload all beginn")

        Mouse.OverrideCursor = Cursors.Wait

        dtgPlayer.IsEnabled = False

        Return Task.Factory.StartNew(AddressOf Automation_Dispatcher)
    End Function

    Private Sub Load_Data_From_Server()
        If Sys.DStore.Config.Detailed_Logs Then Log.Log("Event, Download All Data from Server, Start")

        ' Downloads the player files through FTransfer only when neither Direct_Connect nor
        ' Is_Remote_Slave_Tool is set; in either of those cases TMD_Server reloads instead. The
        ' download result is not checked.
        If Not Sys.DStore.Config.Direct_Connect AndAlso Not Sys.DStore.Config.Is_Remote_Slave_Tool Then
            'Download Server Files
            Dim _ok = Sys.FTransfer.Download_AllPlayer(I_AM_WORKING)
        Else
            Sys.TMD_Server.ReloadAll()
        End If

        If Sys.DStore.Config.Detailed_Logs Then Log.Log("Event, Download All Data from Server, End")
    End Sub


    Public Sub Automation()
        Try
            Dim _delegate As New AutomationWork(AddressOf Automation_Execute)
            ' BeginInvoke queues Automation_Execute on this window's dispatcher at Render priority
            ' and returns without waiting. An exception from queueing is dropped.
            Dim _operation = Dispatcher.BeginInvoke(DispatcherPriority.Render, _delegate)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Automation_Execute()
        Dim _erg As String = ""
        Dim _msg As String = ""

        Try
            Log.Log("Reload Data, Starting loading process...")

            ' Files are loaded only when neither Direct_Connect nor Is_Remote_Slave_Tool is set.
            ' Each load's non-empty message is appended to _erg as its own line.
            If Not Sys.DStore.Config.Direct_Connect Then
                If Not Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    GameFile.LoadGamedat_Binary(_msg)
                    If _msg <> "" Then _erg &= _msg & Environment.NewLine

                    ' Check_Faction runs on the players as they stand after LoadGamedat_Binary and
                    ' before LoadPlayers_Binary.
                    For Each _p In Sys.DStore.Player_Col
                        _p.Check_Faction()
                    Next

                    GameFile.LoadPlayers_Binary(_msg, False, False, Date.MinValue)
                    If _msg <> "" Then _erg &= _msg & Environment.NewLine
                    Read_Admin_Config(False)
                    AktualisiereGrids()

                End If
            End If
        Catch ex As Exception
            Log.Log_Exception(ex, "Automation")
        End Try

        ' These resets sit outside the Try, so the grid is re-enabled and the cursor restored even
        ' when the load throws.
        dtgPlayer.IsEnabled = True

        Mouse.OverrideCursor = Nothing

        ' All collected load messages are logged as one Exclamation entry.
        If Trim(_erg) <> "" Then Log.Log("Loading error: " & _erg, Log.eTyp.Exclamation)
        If Sys.DStore.Config.FTP_Active Then
            Sys.FTransfer.HandleFehler()
        End If


        ' The warning and cheater checks skip only Direct_Connect, so they also run for a remote
        ' slave tool, which skipped the file load above.
        If Not Sys.DStore.Config.Direct_Connect Then
            Log.Log("Reload Data, check warnings")
            For Each _p In Sys.DStore.Player_Col
                _p.CheckAndSet_Warnung()
            Next

            Log.Log("Reload Data, auto check cheater")
            Sys.DStore.Player_Col.AutoCheck_Cheater()
        End If

        ' Runs in every configuration, after the player data has been refreshed.
        ctTelnet.Control_Player_in_Game()
        ctTelnet.EnableGetOnlinePlayerButton()

        Log.Log("Reload Data, finished...")

    End Sub

#End Region

End Class
End Namespace
