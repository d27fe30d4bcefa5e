' Shows one player's dossier by loading that player's logs, activity, structures and backpack
' backups on a background task and then binding them to the window's child controls. Load_Data
' shows a wait overlay, and Run fills the private collection properties. Refresh_UI then posts
' Show_Data to the dispatcher, which hides the overlay and sets each control's DataContext. The
' collections are the only state shared between the worker thread and the UI thread. The saved
' window size is keyed by the title without the player-name suffix.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
Public Class PlayerDossierWindow
    Public StartItem As clsStart_Item
    Public Player As clsPlayer = Nothing
    ''' <summary>
    ''' Written by Run on the worker thread and read by Show_Data on the UI thread. A collection
    ''' stays Nothing if Run throws before reaching its assignment.
    ''' </summary>
    Private Property PlayerActivity_Col As IEnumerable(Of clsPlayerActivity)
    Private Property FactionActivity_Col As IEnumerable(Of clsFactionActivity)
    Private Property PlayfieldLog_Col As IEnumerable(Of clsPlayfield_Log)
    Private Property CoordinateLog_Col As IEnumerable(Of clsEntity_Coordinates_Log)
    Private Property WarningLogs_Col As IEnumerable(Of clsPlayerWarning_Log)
    Private Property ChatBotLogs_Col As IEnumerable(Of clsChatBot_Log)
    Private Property Structure_Col As IEnumerable(Of clsStructure)
    Private Property Player_Log_Col As IEnumerable(Of clsPlayer_Log)
    Private Property Backpack_Backup_Col As IEnumerable(Of clsBackpack_Backup)

    Private Delegate Sub DoRefresh_UI()

    ''' <summary>
    ''' The size is restored before the title gets the player suffix, so the key is the bare title.
    ''' This matches the key that btnÜbernehmen_Click rebuilds when saving. Without a Player,
    ''' nothing is loaded.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, Title)
        If Player IsNot Nothing Then
            ' The structure list's dialogs are owned by this window.
            cntStructures.ParentWindow = Me
            cntStructures.StartItem = StartItem
            Title = Title & GB.I(29256) & Player.Name
            ' The task is not awaited, because Load_Data logs its own exceptions.
            Dim _task = Load_Data()
        End If
    End Sub

    ''' <summary>
    ''' This touches controls before starting the task, so it must be called on the UI thread. The
    ''' Finally block ensures Refresh_UI runs even if Run throws, so the overlay is always cleared.
    ''' </summary>
    Public Function Load_Data() As Task

        Mouse.OverrideCursor = Cursors.Wait : txtOverlay.Visibility = Visibility.Visible : Panel.SetZIndex(txtOverlay, 1000)

        Return Task.Factory.StartNew(Sub()
                                         Try
                                             Run()
                                         Catch ex As Exception
                                             Log_Exception(ex, GB.I(29425), "")
                                         Finally
                                             Refresh_UI()
                                         End Try
                                     End Sub)
    End Function

    ''' <summary>
    ''' Assumes Player is set. Any exception aborts the remaining queries, and the collections not
    ''' yet assigned keep their previous values.
    ''' </summary>
    Private Sub Run()
        Try
            If Sys.DStore.Config.Is_Remote_Slave_Tool = True Then
                ' Select Case True with only Case Else always runs its block. Each Get_Data call
                ' asks for one log type since its stored last-update time, and the returned
                ' results are not inspected.
                Select Case True
                    Case Else
                        Dim _eTCP_Result As eTCPAntwortResult

                        _eTCP_Result = CType(Sys.TMD_Server, SyncClientHandler) _
                                     .Get_Data(Sync.eDataExchange.ePlayfield_Log,
                                               Sys.DStore.Config.LastUpdate_Playfield_Log)
                        _eTCP_Result = CType(Sys.TMD_Server, SyncClientHandler) _
                                     .Get_Data(Sync.eDataExchange.ePlayerActivity,
                                               Sys.DStore.Config.LastUpdate_PlayerActivity)
                        _eTCP_Result = CType(Sys.TMD_Server, SyncClientHandler) _
                                     .Get_Data(Sync.eDataExchange.eFactionActivity,
                                               Sys.DStore.Config.LastUpdate_FactionActivity)
                        _eTCP_Result = CType(Sys.TMD_Server, SyncClientHandler) _
                                     .Get_Data(Sync.eDataExchange.eCoordinates_Log,
                                               Sys.DStore.Config.LastUpdate_Coordinates_Log)

                        _eTCP_Result = CType(Sys.TMD_Server, SyncClientHandler) _
                                                .Get_Data(Sync.eDataExchange.ePlayerWarning_Log,
                                                          Sys.DStore.Config.LastUpdate_PlayerWarning_Log)

                        _eTCP_Result = CType(Sys.TMD_Server, SyncClientHandler) _
                                                .Get_Data(Sync.eDataExchange.eChatBot_Log,
                                                          Sys.DStore.Config.LastUpdate_ChatBot_Log)

                        _eTCP_Result = CType(Sys.TMD_Server, SyncClientHandler) _
                                                .Get_Data(Sync.eDataExchange.ePlayer_Log,
                                                           Sys.DStore.Config.LastUpdate_Player_Log)

                End Select
            End If
            PlayfieldLog_Col = Playfield_Log_DataAccess.GetID_s(Player.ID)
            PlayerActivity_Col = PlayerActivity_DataAccess.GetID_s(Player.ID)
            ' Faction activity is looked up by the player's Faction_ID and coordinates by
            ' Private_ID, while most other logs use Player.ID.
            FactionActivity_Col = FactionActivity_DataAccess.GetID_s(Player.Faction_ID)
            CoordinateLog_Col = Entity_Coordinates_Log_DataAccess.GetID_s(Player.Private_ID)
            ' Warning logs are queried with both the player ID and the faction ID.
            WarningLogs_Col = PlayerWarning_Log_DataAccess.GetID_s(Player.ID, Player.Faction_ID)
            ChatBotLogs_Col = ChatBot_Log_DataAccess.GetID_s(Player.ID)
            Structure_Col = Structure_DataAccess.Get_PlayerStructures_s(Player.ToPlayerTemp(), False)
            Player_Log_Col = Player_Log_DataAccess.GetID_s(Player.ID)
            Backpack_Backup_Col = Backpack_Backup_DataAccess.GetID_s(Player.ID)

        Catch ex As Exception
            Log_Exception(ex, GB.I(29267), "")
        End Try

    End Sub
    ''' <summary>
    ''' Safe to call from the worker thread because it only posts Show_Data to this window's
    ''' dispatcher at Render priority.
    ''' </summary>
    Public Sub Refresh_UI()
        Try
            Dim _callBack As DoRefresh_UI = New DoRefresh_UI(AddressOf Show_Data)
            Dispatcher.BeginInvoke(DispatcherPriority.Render, _callBack)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, so touching the cursor, the overlay and the DataContexts here does
    ''' not cross threads.
    ''' </summary>
    Private Sub Show_Data()
        Mouse.OverrideCursor = Nothing : txtOverlay.Visibility = Visibility.Hidden : Panel.SetZIndex(txtOverlay, 0)
        cntPlayfield_Log.DataContext = PlayfieldLog_Col
        cntPlayerActivity.DataContext = PlayerActivity_Col
        cntCoordinateLog.DataContext = CoordinateLog_Col
        cntWarningLogs.DataContext = WarningLogs_Col
        cntChatBotLogs.DataContext = ChatBotLogs_Col

        cntStructures.DataContext = Structure_Col

        cntPlayerLog.DataContext = Player_Log_Col

        cntBackpack_Backup.DataContext = Backpack_Backup_Col

    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        ' Removes the text from GB.I(29256) plus the player name from the title, so the size is
        ' saved under the same key Window_Loaded used. Player?.Name tolerates a window opened
        ' without a player.
        Sys.DStore.WindowSize_Col.Save(Me, Replace(Title, GB.I(29256) & Player?.Name, ""))
        Close()
    End Sub
End Class

End Namespace
