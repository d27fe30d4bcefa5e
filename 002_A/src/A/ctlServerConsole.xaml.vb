' Server console panel: it sends typed commands and chat lines over the shared Telnet connection,
' shows the chat grid in server or private mode, and keeps the status labels current (online
' players, playfields, connection picture, connect button colour, duplicate process and memory).
' Init must run first, because assigning IUIEvents and Telnet_Con from Sys is what attaches their
' Handles clauses. Raw Telnet text goes from Recieve_Data into a Telnet_Ergebnis_Extraction, which
' is built at BeforeConnect only when Direct_Connect is off. Its player and count events are moved
' onto the window's thread with Sys.AppDispatcher.Invoke, and the panel reports changes to its
' host through its own events. The chat target lives in MainWindowDataContext, and the search text
' in AktSearch is kept between Ctrl+F and F3.
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports EmpAdminHelper
Imports Sys = EmpAdminHelper.Sys.Sys
Imports Translation = EmpAdminHelper.Translation.Translation

Namespace A
Public Class ctlServerConsole

    ''' <summary>
    ''' Has the same signature as Passe_an, the callback handed to the alerts window.
    ''' </summary>
    Public Delegate Sub AddChatDelegate(Chat As clsChat)

    ''' <summary>
    ''' Raised here only with AskMe = False, from OnGetOnlinePlayer on the window's thread.
    ''' </summary>
    Public Event Download_All(AskMe As Boolean)

    ''' <summary>
    ''' Raised by OnTelnetSetPlayer_Sync only when a player's online state or playfield actually
    ''' changed.
    ''' </summary>
    Public Event Reload_Player_List()
    ''' <summary>
    ''' Raised for every SetPlayer action except Leave_Server, and again whenever IUIEvents reports
    ''' evReload_Playfield_List.
    ''' </summary>
    Public Event Reload_Playfield_List()
    ''' <summary>
    ''' Forwarded unchanged from the extractor without the dispatcher, so handlers run on the thread
    ''' that raised it.
    ''' </summary>
    Public Event EmergencyWarp(Player As clsPlayer)
    Public Event SelectPlayer(Player As clsPlayer)
    ''' <summary>
    ''' Like EmergencyWarp, this is passed on from the extractor on the raising thread, not the
    ''' window's thread.
    ''' </summary>
    Public Event ServerRestart(Message As String)

    ''' <summary>
    ''' Exists only if Direct_Connect was off at a BeforeConnect. It is kept across reconnects and
    ''' dropped by Deinit, and assigning it attaches or detaches its Handles clauses.
    ''' </summary>
    Private WithEvents Ergebnis_Extraction As Telnet_Ergebnis_Extraction

    Private WithEvents IUIEvents As UIEventInterface
    Public WithEvents Telnet_Con As Telnet


#Region "Dock"


    ''' <summary>
    ''' Binds the grid to the server chat collection, so the panel starts in server-chat mode.
    ''' </summary>
    Public Sub Init()

        dtgChat.ItemsSource = Sys.DStore.Chat_Col

        ' ----------------------------
        ' Callback Funktionen speichern

        IUIEvents = Sys.IUIEvents
        Telnet_Con = Sys.Telnet_Con

    End Sub

    ''' <summary>
    ''' Disconnects and drops the extractor. Its handlers detach with it, and the next BeforeConnect
    ''' builds a new one if Direct_Connect is off.
    ''' </summary>
    Public Sub Deinit()
        Telnet_Con.Disconnect()

        Ergebnis_Extraction = Nothing

    End Sub

#End Region

#Region "Command"
    Private Sub BtnSend_OnClick(sender As Object, e As RoutedEventArgs)
        ' The command goes out exactly as typed; the result is not checked and the box is cleared
        ' either way.
        Dim iErg = Telnet_Con.Send_Command(txtCommand.Text)
        txtCommand.Text = ""
    End Sub

#End Region

#Region "Bar"
    Private Sub BtnConnect_OnClick(sender As Object, e As RoutedEventArgs)
        ' Clicks that fail Sys's timeout gate are ignored. Connect_2 runs synchronously on the
        ' window's thread, so the button stays disabled while it runs.
        If Sys.IsMajorFunctionTimeoutOk Then
            btnConnect.IsEnabled = False

            Connect_2()

            btnConnect.IsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs the same connect on a task. Failures are caught and logged inside, and the success line
    ''' is logged only after Connect_2 returns.
    ''' </summary>
    Public Function Connect_Wait() As Task
        Return Task.Factory.StartNew(
            Sub()
                Try
                    Connect_2()
                    Log.Log(GB.I(11681), Log.eTyp.Log, "", False)
                Catch ex As Exception
                    Log.Log_Exception(ex, GB.I(11718), "")
                End Try
            End Sub)
    End Function


    Sub Connect_2()
        ' Both connect paths, the button and Connect_Wait, end here.
        Sys.Connect()
    End Sub

    Public Sub OnTelnetBeforeConnect() Handles Telnet_Con.BeforeConnect

        ' alle Variablen für eine neue Verbindung zurück setzen

        If Ergebnis_Extraction Is Nothing Then
            ' The extractor is created lazily and only without Direct_Connect; with
            ' Direct_Connect, incoming Telnet text is not parsed by this panel.
            If Not Sys.DStore.Config.Direct_Connect Then Ergebnis_Extraction = New Telnet_Ergebnis_Extraction
        End If

        ' alle Variablen für eine neue Verbindung zurück setzen
        If Ergebnis_Extraction IsNot Nothing Then

            ' An extractor that already exists is reused; only its flood state is reset for the
            ' new connection.
            Ergebnis_Extraction.ClearTelnetFlood()

        End If
    End Sub


#End Region

#Region "Online-Player"


    Private Sub BtnGetOnlinePlayers_OnClick(sender As Object, e As RoutedEventArgs)
        If Sys.IsMajorFunctionTimeoutOk Then
            ' The button stays disabled until the host calls EnableGetOnlinePlayerButton.
            btnGetOnlinePlayers.IsEnabled = False
            Sys.GetOnlinePlayer()
        End If
    End Sub

#End Region

#Region "Chat"
    Private Sub BtnSend_Chat_OnClick(sender As Object, e As RoutedEventArgs)
        Chat()
    End Sub


    Private Sub BtnAlerts_OnClick(sender As Object, e As RoutedEventArgs)
        ' Alerts only work in server-chat mode. The window gets the grid's current source and
        ' Passe_an, which marshals its calls onto the window's thread.
        If Sys.ListUpdatesEnabled Then
            Dim wd As New wdChatallarme With {
                .delegate_AddChat = AddressOf Passe_an
            }
            wd.Update_ChatList(dtgChat.ItemsSource)
            wd.Show()
        End If
    End Sub


#End Region

#Region "Help"
    Private Sub BtnComandHelp_OnClick(sender As Object, e As RoutedEventArgs)
        Dim wd As New wdTextAnzeige With {
            .Title = GB.I(10566),
            .Text_Feld = Commands_Telnet.TelnetHelp
        }
        wd.Show()
    End Sub
#End Region

#Region "Chat-Param"


    Private Sub btnClearChatTo_Click(sender As Object, e As RoutedEventArgs)
        ' ID 0 and an empty faction make Chat send with no receiver and without the faction flag.
        MainWindowDataContext.ChatToPlayer_EntityID = 0
        MainWindowDataContext.ChatToFaction = ""
        MainWindowDataContext.ChatToPlayer_Name = GB.I(10597)
    End Sub


    ''' <summary>
    ''' Set by the highlight toggle; when True, Chat sends with high priority.
    ''' </summary>
    Private bIsHigh As Boolean = False

    Private Sub btnHighlight_Chat_Click(sender As Object, e As RoutedEventArgs)
        ' The picture is chosen from the state before the flip, so the first click (state False)
        ' shows the second picture.
        If bIsHigh Then
            imgHighlightChat.Source = Picture(GB.I(10604))
        Else
            imgHighlightChat.Source = Picture(GB.I(10711))
        End If

        bIsHigh = Not bIsHigh


    End Sub

    Private Sub dtgChat_ToolTipOpening(sender As object, e As ToolTipEventArgs)
        Try
            ' sender is typed Object, so currentitem is resolved late-bound at run time.
            If sender.currentitem IsNot Nothing Then
                Dim ch = CType(sender.currentitem, clsChat)

                ' The translation is fetched once, on the first tooltip, and stored on the chat
                ' item; later tooltips and searches reuse it. Errors are swallowed so the tooltip
                ' still opens.
                If ch.Translation = "" Then
                    ch.Translation= Translation.GetTranslation(ch.Text)
                End If

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuChatTo_Click(sender As Object, e As RoutedEventArgs)


        ' Only in server-chat mode. The target is the player named in the first selected cell's
        ' row, and the faction is cleared so the line goes to that player.
        If Sys.ListUpdatesEnabled Then
            If dtgChat.SelectedCells.Count > 0 Then
                Dim ch As clsChat = dtgChat.SelectedCells(0).Item
                'Spieler suchen
                Dim Spieler = Sys.DStore.Player_Col.Find_Name(ch.Name)

                MainWindowDataContext.ChatToPlayer_EntityID = Spieler.Private_ID
                MainWindowDataContext.ChatToPlayer_Name = Spieler.Name
                MainWindowDataContext.ChatToFaction = ""
            End If
        End If


    End Sub

    Private Sub mnuChatToFaction_Click(sender As Object, e As RoutedEventArgs)

        ' Name and faction both get the faction abbreviation. The non-empty ChatToFaction turns on
        ' Chat's faction flag, while the entity ID still names the player.
        If Sys.ListUpdatesEnabled Then
            If dtgChat.SelectedCells.Count > 0 Then
                Dim ch As clsChat = dtgChat.SelectedCells(0).Item
                'Spieler suchen
                Dim Spieler = Sys.DStore.Player_Col.Find_Name(ch.Name)

                MainWindowDataContext.ChatToPlayer_EntityID = Spieler.Private_ID
                MainWindowDataContext.ChatToPlayer_Name = Spieler.Faction_Abrev
                MainWindowDataContext.ChatToFaction = Spieler.Faction_Abrev

            End If
        End If

    End Sub

    Private Sub mnuChatClearList_Click(sender As Object, e As RoutedEventArgs)
        ' Only in private mode. The grid is detached before the temporary list is cleared and then
        ' bound again, so it shows the emptied list.
        If Not Sys.ListUpdatesEnabled Then
            dtgChat.ItemsSource = Nothing
            Sys.tempChat_Col.Clear
            dtgChat.ItemsSource = Sys.tempChat_Col
        End If
    End Sub

#End Region

#Region "Eingabe"

    Private Sub TxtSay_OnKeyUp(sender As Object, e As KeyEventArgs)
        ' Return sends the chat line, just as the send button does.
        If e.Key = Key.Return Or e.Key = Key.Return Then
            Chat()
        End If
    End Sub

    Private Sub TxtCommand_OnKeyUp(sender As Object, e As KeyEventArgs)
        ' Same send-and-clear as BtnSend_OnClick, triggered by Return.
        If e.Key = Key.Return Or e.Key = Key.Return Then
            Dim iErg = Telnet_Con.Send_Command(txtCommand.Text)
            txtCommand.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Builds one chat send from the panel state: the receiver is looked up by private ID only when
    ''' an ID is set, otherwise it is Nothing. The faction flag is True when ChatToFaction is
    ''' non-empty, and the sender name is the own player (found by Config.Own_Player_ID) plus a
    ''' suffix. Example: after mnuChatToFaction, both the receiver and the faction flag are set.
    ''' </summary>
    Private Sub Chat()
        Dim Empfänger As clsPlayer = Nothing
        Dim Text = ""

        If MainWindowDataContext.ChatToPlayer_EntityID <> 0 Then
            Empfänger = Sys.DStore.Player_Col.Find_PrivateID(MainWindowDataContext.ChatToPlayer_EntityID)
        End If

        ' Priority is medium unless the highlight toggle is on.
        Dim prio=eIngameMessagePrio.medium
        If bIsHigh Then prio = eIngameMessagePrio.high

        Telnet_Con.Chat(Empfänger, Text + txtSay.Text, GB.I(10830), MainWindowDataContext.ChatToFaction<>"",prio,False,Sys.DStore.Player_Col.Find_SteamID(Sys.DStore.Config.Own_Player_ID).Name + GB.I(10843))
        txtSay.Text = ""
    End Sub

#End Region

#Region "Events"

    Public Sub EnableGetOnlinePlayerButton()
        ' Counterpart to BtnGetOnlinePlayers_OnClick, which disables this button.
        btnGetOnlinePlayers.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Shows the players and playfields in the game again in the status line (online count; the playfield count
    ''' from the server's list with Direct_Connect, else from the processes). The main window calls it after a
    ''' reload of all data and with each playfield-list update of the timer, on the window's thread.
    ''' </summary>
    Public Sub Control_Player_in_Game()
        OnSetOnlineCount()
        If Sys.DStore.Config.Direct_Connect Then
            OnSetOnlinePlayfieldCount()
        Else
            UpdatePlayfieldLabel()
        End If
    End Sub

    Private Sub OnTelnetRecieve_Data(Data As String) Handles Telnet_Con.Recieve_Data
        ' With no extractor (Direct_Connect), incoming text is dropped here.
        If Ergebnis_Extraction IsNot Nothing Then Ergebnis_Extraction.SetErgebnis(Data)
    End Sub

    Private Sub OnTelnetSetPlayer(SteamID As Long, Online As Boolean, Playfield As String,
                                  LogAction As ePlayfieldLogAction, OnlineCount As Integer, tempPlayerName As String) Handles Ergebnis_Extraction.SetPlayer
        ' Invoke blocks the raising thread until the update has run on the window's thread, so
        ' successive SetPlayer reports are applied one at a time and in order.
        Sys.AppDispatcher.Invoke(
            Sub()
                Call OnTelnetSetPlayer_Sync(SteamID, Online, Playfield, LogAction, OnlineCount, tempPlayerName)
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub

    ''' <summary>
    ''' Applies one player report to the data store. It updates online state, name and playfield,
    ''' writes playfield log rows, queues the daily MOTD, keeps OnlinePlayer_Col in step, refreshes
    ''' the counters and raises the reload events. Any exception is logged, and the rest of that
    ''' report is skipped.
    ''' </summary>
    Private Sub OnTelnetSetPlayer_Sync(SteamID As Long, Online As Boolean, sPlayfield As String,
                                       LogAction As ePlayfieldLogAction, OnlineCount As Integer, tempPlayerName As String)

        Try
            Dim bPlayfieldChange = False

            ' Reports without a SteamID are ignored entirely.
            If SteamID = 0 Then
                Return
            End If

            Dim Added As Boolean = False
            Dim PlayerChanged As Boolean = False

            ' ------------------------
            ' Spieler anhand der SteamID finden
            Dim P As clsPlayer = Sys.DStore.Player_Col.Find_SteamID(SteamID)
            Dim OP As clsOnlinePlayer = Sys.DStore.OnlinePlayer_Col.Find_SteamID(SteamID)

            ' An online entry whose ID is 0 is not yet in OnlinePlayer_Col; it is added further
            ' down if the player is online.
            If OP.ID = 0 Then
                Added = True
            End If

            ' Spielerstatus changed
            If Not P.Online = Online Then
                PlayerChanged = True
            End If

            ' ---------------
            ' Daten im DM setzen
            P.Online = Online
            ' A stored name is never replaced; the name from the report only fills a blank one.
            If (Trim(P.Name) = "") And (Not Trim(tempPlayerName) = "") Then
                P.Name = Trim(tempPlayerName)
            End If

            ' bei playfieldaufrufen das Playfield eintragen
            If Not (sPlayfield = "") Then
                ' wenn Playfield geändert wurde Get Ergebnis bereits raus gesetzt

                If Not (P.Playfield = sPlayfield) Then

                    PlayerChanged = True

                    ' bei players get ergebnis mit Playfield "" ignorieren
                    If Not (P.Playfield = "") Then
                        ' The row records the previous playfield with action Enter_Server, taking
                        ' the player's death count and coordinates before P.Playfield is
                        ' overwritten.
                        Dim lg As New clsPlayfield_Log With {
                            .Action = ePlayfieldLogAction.Enter_Server,
                            .DateT = Now()
                        }
                        lg.Player_ID = P.ID
                        lg.Name = P.Name
                        lg.Faction = P.Faction_Abrev
                        lg.Playfield = P.Playfield
                        lg.Death = P.Tode
                        lg.Recent_Death = P.Recent_Death
                        ' Recent_Death is consumed by the first log row that copies it, so it is
                        ' reported only once.
                        P.Recent_Death = False
                        lg.Coordinates = P.Coordinates
                        Dim iErg = Playfield_Log_DataAccess.Add_s(lg)
                    End If

                End If
                P.Playfield = sPlayfield
            End If


            ' Enter and leave actions log the reported playfield, using the SteamID as Player_ID.
            ' Example: with Recent_Death True and a move from A to B reported as Enter_Playfield,
            ' the A row gets True and this B row gets False.
            Select Case LogAction
                Case ePlayfieldLogAction.Enter_Playfield,
                     ePlayfieldLogAction.Leave_Playfield
                    Dim lg As New clsPlayfield_Log With {
                        .Action = LogAction
                    }
                    lg.DateT = Now()
                    lg.Player_ID = SteamID
                    lg.Name = P.Name
                    lg.Faction = P.Faction_Abrev
                    lg.Playfield = sPlayfield
                    lg.Death = P.Tode
                    lg.Recent_Death = P.Recent_Death
                    P.Recent_Death = False
                    lg.Coordinates = P.Coordinates
                    Dim iErg = Playfield_Log_DataAccess.Add_s(lg)
                Case Else

            End Select

            ' Motd :)
            If LogAction = ePlayfieldLogAction.Enter_Playfield Then
                If Not Sys.DStore.Config.MOTD = "" Then
                    ' The MOTD goes out at most once per day-of-month value. Entries on day 5 and
                    ' then day 6 both get it, but a second entry on day 5 does not.
                    If Not P.LastMotD = Now.Day Then
                        P.LastMotD = Now.Day

                        Dim iCount = 0
                        ' AddNew fills iCount, which is then passed as the last argument of the
                        ' offline chat job.
                        clsOfflineJob_Parameter_Col.AddNew(eIngameMessagePrio.medium, iCount)

                        Dim iErg = Offline_Job_DataAccess.Add_s(New clsOffline_Job(P.Private_ID, "", eOffline_Job_Action.Chat, String.Format(GB.I(10860), P.Name, Replace(Sys.DStore.Config.MOTD, GB.I(10879), P.Name)), 30, GB.I(10904), iCount))
                    End If
                End If
            End If


            ' Offline players are removed only if they were already listed; an offline report for
            ' an unknown player changes nothing. Online players get a fresh copy of P, and new
            ' ones are added.
            If Not P.Online Then
                If Not Added Then
                    Sys.DStore.OnlinePlayer_Col.Remove(OP)
                End If
            Else
                If Added And P.Online Then
                    OP.CopyFrom(P, True)
                    Sys.DStore.OnlinePlayer_Col.Add(OP)
                Else
                    OP.CopyFrom(P, True)
                End If
            End If


            ' ----------------------------
            ' Die Anzahl der aktuell Online-Player (vom Server) setzen
            If OnlineCount > 0 Then
                OnSetOnlineCount(OnlineCount)
            Else
                OnSetOnlineCount(Sys.DStore.OnlinePlayer_Col.Where(Function(onl) onl.Name <> "" And onl.Playfield <> "").Count)

                UpdatePlayfieldLabel()

            End If

            ' Player auf der Playfieldliste setzen (sollte nur beim Start und beim SetPLayfield atifreten)

            If Not LogAction = ePlayfieldLogAction.Leave_Server Then

                RaiseEvent Reload_Playfield_List()

            End If

            If PlayerChanged Then
                RaiseEvent Reload_Player_List()
            End If

        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(10917), "")
        End Try

    End Sub

    Private Sub OnTelnetSetOnlinePlayers(OnlineCount As Integer) Handles Ergebnis_Extraction.SetOnlinePlayers

        ' Blocks the raising thread until the label is set on the window's thread.
        Sys.AppDispatcher.Invoke(
            Sub()
                ' -----------------------
                ' Die Anzahl der aktuell Online-Player (vom Server) setzen
                Call OnSetOnlineCount(OnlineCount)
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub

    Private Sub OnGetOnlinePlayer() Handles IUIEvents.evGetOnlinePlayer
        ' Turns the UI event into Download_All(False) on the window's thread.
        Sys.AppDispatcher.Invoke(
            Sub()
                RaiseEvent Download_All(False)
            End Sub, Windows.Threading.DispatcherPriority.Render)

    End Sub

    Private Sub OnEmergencyWarp(Player As clsPlayer) Handles Ergebnis_Extraction.EmergencyWarp

        RaiseEvent EmergencyWarp(Player)

    End Sub

    Private Sub OnTelnetServerRestart(Message As String) Handles Ergebnis_Extraction.ServerRestart

        RaiseEvent ServerRestart(Message)

    End Sub

    Private Sub OnUpdateStatusConnection() Handles IUIEvents.evUpdateStatusConnection
        Sys.AppDispatcher.Invoke(
            Sub()
                Call Set_Connection_Picture()
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub


    Private Sub OnUpdateStatusGameRunning() Handles IUIEvents.evUpdateStatusGameRunning
        Sys.AppDispatcher.Invoke(
            Sub()
                Call Set_ConnectButton_Color()
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub


    Private Sub OnUpdateChat(Chat As clsChat) Handles IUIEvents.evUpdateChat
        Sys.AppDispatcher.Invoke(
            Sub()
                Call Set_ListUpdate(Chat)
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub


    Private Sub Passe_an(Chat As clsChat)

        Sys.AppDispatcher.Invoke(
            Sub()
                Call Update_Temp_List(Chat)
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub

    Private Sub OnReload_Playfield_List() Handles IUIEvents.evReload_Playfield_List
        Sys.AppDispatcher.Invoke(
            Sub()
                RaiseEvent Reload_Playfield_List()
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub


    Private Sub OnSetOnlinePlayers() Handles IUIEvents.evSetOnlinePlayers
        Sys.AppDispatcher.Invoke(
            Sub()
                Call OnSetOnlineCount()
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub

    Private Sub OnSetOnlinePlayfields() Handles IUIEvents.evSetOnlinePlayfields
        Sys.AppDispatcher.Invoke(
            Sub()
                Call OnSetOnlinePlayfieldCount()
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub


    ''' <summary>
    ''' One handler serves both the UI events and the extractor, and both reach the label through
    ''' the dispatcher.
    ''' </summary>
    Private Sub OnSetDuplicate_Process(Process As String) Handles IUIEvents.evSetDuplicate_Process, Ergebnis_Extraction.SetDuplicate_Process
        Sys.AppDispatcher.Invoke(
            Sub()
                Call Set_DuplicateProcess(Process)
            End Sub, Windows.Threading.DispatcherPriority.Render)
    End Sub

    ' Runs on the window's thread only: the extractor's SetOnlinePlayers (raised on the reading thread) reaches it
    ' through OnTelnetSetOnlinePlayers.
    Private Sub OnSetOnlineCount(Optional Count As Integer = 0)
        Try

            SyncLock Sys.TMD_Server.OnlinePlayerIds
                ' The shown number comes from the first positive source: the server's online ID
                ' list, then the Count argument, then the filtered collection. Example: an empty
                ' ID list with Count 7 shows 7; with both 0, the filter's count is shown.
                txtWhoOnline.Text = GB.I(10958) & If(Sys.TMD_Server.OnlinePlayerIds.Count > 0, Sys.TMD_Server.OnlinePlayerIds.Count, If(Count > 0, Count, Sys.DStore.OnlinePlayer_Col.GetSortFilter_Playfield().Count)) & GB.I(10979)
            End SyncLock
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(10982), "")
        End Try
    End Sub

    ''' <summary>
    ''' A non-empty process name turns the label red; an empty one resets it to white. Either way,
    ''' the playfield label and the memory line are refreshed too.
    ''' </summary>
    Private Sub Set_DuplicateProcess(ProcessName As String)
        Try
            If Not (ProcessName = "") Then

                labDuplicateProcess.Background = New SolidColorBrush(Colors.Red)
                labDuplicateProcess.Text = GB.I(11035) + ProcessName

            Else
                labDuplicateProcess.Background = New SolidColorBrush(Colors.White)
                labDuplicateProcess.Text = ""
            End If

            ' Statistics wird hier nur alle 10 s aktiualisiert ?!
            UpdatePlayfieldLabel()

            ' Sums each process's Memory divided by 1000. Example: 500000 and 250000 give 750
            ' before formatting.
            labStats.Text = GB.I(11096) + Format(Sys.DStore.Prozess_Col.Sum(Function(p) p.Memory / 1000), GB.I(11107)) + GB.I(11112)


        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(11119), "")
        End Try

    End Sub

    Private Sub UpdatePlayfieldLabel()
		' With Direct_Connect, labPf is left to OnSetOnlinePlayfieldCount. Here it counts
		' processes with a non-empty playfield under a lock on the collection; three processes
		' with one blank playfield show 2.
		If Not Sys.DStore.Config.Direct_Connect Then

			SyncLock Sys.DStore.Prozess_Col
				labPf.Text = GB.I(11180) & Sys.DStore.Prozess_Col.Where(Function(p) p.Playfield <> "").Count
			End SyncLock

		End If

	End Sub

    ''' <summary>
    ''' Shows the size of the server's playfield list; the Count argument does not affect the text.
    ''' </summary>
    Private Sub OnSetOnlinePlayfieldCount(Optional Count As Integer = 0)

        ' Online Count in der Statusbar setzen (die Zahl die bie Download All oder Who gesetzt hat)
        labPf.Text = GB.I(11180) & Sys.TMD_Server.OnlinePlayfields.Count()

    End Sub


    ''' <summary>
    ''' Only scrolls to the reported chat; nothing happens when the chat or the grid source is
    ''' Nothing.
    ''' </summary>
    Private Sub Update_Temp_List(Chat As clsChat)
        Try
            If Chat Is Nothing Then Exit Sub

            ' irgendwie ein Hack der die t ITProchat-Collectio refresht, vermutlich netter iee schreiben, aber dazu reicht es grad nicht aufzudröseln 
            If dtgChat.ItemsSource Is Nothing Then Exit Sub
            dtgChat.ScrollIntoView(Chat)

        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(11189), "")
        End Try
    End Sub

    Private Sub Set_Connection_Picture()

        ' The picture follows the connection state at the time of the event.
        If Telnet_Con.IsConnected Then
            imgConnection.Source = Picture(GB.I(11222))
        Else
            imgConnection.Source = Picture(GB.I(11321))
        End If

    End Sub

    ''' <summary>
    ''' The pictures' addresses are hidden texts (GB.I), which the program does not ship: an address that is not
    ''' an absolute URI gives no picture, instead of an error on the thread that reported the change.
    ''' </summary>
    Private Shared Function Picture(Address As String) As ImageSource
        Dim Location As Uri = Nothing
        If Not Uri.TryCreate(Address, UriKind.Absolute, Location) Then Return Nothing
        Return New BitmapImage(Location)
    End Function

    Private Sub Set_ConnectButton_Color()

        ' Green while the game runs, orange-red otherwise.
        If Sys.GameIsRunning Then
            btnConnect.Background = New SolidColorBrush(Colors.DarkGreen)
        Else
            btnConnect.Background = New SolidColorBrush(Colors.OrangeRed)
        End If

    End Sub


    ''' <summary>
    ''' In server mode, it rebinds the grid if needed and autoscrolls. In private mode, only private
    ''' messages and PMs from others are shown, and every temporary item is refreshed; other chat
    ''' types are ignored there.
    ''' </summary>
    Private Sub Set_ListUpdate(Chat As clsChat)
        Try
            If Sys.ListUpdatesEnabled Then
                If dtgChat.ItemsSource Is Nothing Then dtgChat.ItemsSource = Sys.DStore.Chat_Col
                If chbAutoScroll.IsChecked Then dtgChat.ScrollIntoView(Chat)
            Else
                If Chat.Type = eChat_Type.Private OrElse Chat.Type = eChat_Type.PM_From_Other Then
                    If dtgChat.ItemsSource Is Nothing Then dtgChat.ItemsSource = Sys.tempChat_Col
                    If chbAutoScroll.IsChecked Then dtgChat.ScrollIntoView(Chat)

                    'Translation setzen
                    For Each ch In Sys.tempChat_Col
                        ch.Refresh()
                    Next
                End If

            End If

        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(11426), "")
        End Try
    End Sub

    ''' <summary>
    ''' Set_Contextmenu reads Sys.ListUpdatesEnabled, so the flag must already have its new value
    ''' when these switch methods are called.
    ''' </summary>
    Public Sub ZeigeChat_Server()
        dtgChat.ItemsSource = Sys.DStore.Chat_Col
        Set_Contextmenu()
    End Sub

    Public Sub ZeigeChat_Private()
        dtgChat.ItemsSource = Sys.tempChat_Col
        Set_Contextmenu()
    End Sub

    Private Sub Set_Contextmenu()
        mnuChatClearList.IsEnabled = Not Sys.ListUpdatesEnabled
        mnuChatTo.IsEnabled = Sys.ListUpdatesEnabled
    End Sub

#End Region

#Region "Find"

    ''' <summary>
    ''' Persists between Ctrl+F and F3 presses; an empty text makes FindWhoList do nothing.
    ''' </summary>
    Dim AktSearch As String = ""
    ''' <summary>
    ''' Ctrl+F asks for a new text and searches at once. F3 repeats the search from the current
    ''' selection with the last text, and the dialog result is not checked.
    ''' </summary>
    Private Sub DtgChat_OnKeyDown(sender As Object, e As KeyEventArgs)

        If e.Key = Key.F Then
            If (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then
                Dim wd As New wdTextEingabe
                Dim erg = wd.ShowDialog()
                AktSearch = wd.Text_Feld
                wd = Nothing
                FindWhoList()
                Exit Sub
            End If
        End If

        If e.Key = Key.F3 Then
            FindWhoList()
        End If
    End Sub

    Private Sub dtgChat_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)

        Try
            If dtgChat.SelectedCells.Count >= 0 Then
                ' Raises SelectPlayer with the player named in the first selected row; any
                ' exception, such as an empty selection, is swallowed.
                RaiseEvent SelectPlayer(Sys.DStore.Player_Col.Find_Name(CType(dtgChat.SelectedCells(0).Item, clsChat).Name))
            End If

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Searches from the row after the selection to the end, then wraps to rows 0 through
    ''' iStartZeile (at most the last row), so the selected row is checked last. Example: 10 rows
    ''' with row 4 selected gives 5–9, then 0–5. A scan stops at the first item Sys.IsRealItem rejects.
    ''' </summary>
    Private Sub FindWhoList()

        Dim iStartZeile As Integer = 0
        Dim iCell = 0
        If Not AktSearch = "" Then
            Try

                If dtgChat.SelectedCells.Count > 0 Then
                    ' If the selected item is not found, RowFromItem returns the index where its
                    ' scan ended. Example: 10 rows give 10 and a start of 11, so the first loop is
                    ' skipped and the wrap pass checks rows 0–9.
                    iStartZeile = RowFromItem(dtgChat.SelectedCells(0).Item) + 1
                End If


                For iRow = iStartZeile To dtgChat.Items.Count - 1
                    Dim Item = dtgChat.ItemsSource(iRow)
                    If Not Sys.IsRealItem(Item) Then
                        Exit For
                    Else
                        If CheckItem(dtgChat.ItemsSource(iRow), AktSearch, iCell) Then
                            ' iCell from CheckItem picks the column of the cell that is selected
                            ' and focused.
                            dtgChat.CurrentCell = New DataGridCellInfo(dtgChat.Items(iRow), dtgChat.Columns(iCell))
                            dtgChat.SelectedCells.Clear()
                            dtgChat.SelectedCells.Add(dtgChat.CurrentCell)
                            dtgChat.ScrollIntoView(dtgChat.Items(iRow))
                            Exit Sub
                        End If

                    End If
                Next

                ' With no selection the start is 0, the first loop has already covered every row,
                ' and no wrap pass is needed.
                If iStartZeile > 0 Then

                    For iRow = 0 To Math.Min(iStartZeile, dtgChat.Items.Count - 1)
                        Dim Item = dtgChat.ItemsSource(iRow)
                        If Not Sys.IsRealItem(Item) Then
                            Exit For
                        Else
                            If CheckItem(dtgChat.ItemsSource(iRow), AktSearch, iCell) Then
                                dtgChat.CurrentCell = New DataGridCellInfo(dtgChat.Items(iRow), dtgChat.Columns(iCell))
                                dtgChat.SelectedCells.Clear()
                                dtgChat.SelectedCells.Add(dtgChat.CurrentCell)
                                dtgChat.ScrollIntoView(dtgChat.Items(iRow))
                                Exit Sub
                            End If

                        End If
                    Next

                End If

                ' Reached only when neither pass found a match.
                Dim iErg = MsgBox(GB.I(11467), MsgBoxStyle.Information, GB.I(11512))

            Catch ex As Exception
                Dim iErg = MsgBox(GB.I(11527) + ex.Message, MsgBoxStyle.Exclamation, GB.I(11512))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Compares by reference, not by value. When nothing matches, the result is the stopping index:
    ''' the first rejected item's index, or Items.Count after a full pass.
    ''' </summary>
    Private Function RowFromItem(Item As clsChat) As Integer

        Dim RowCount As Integer
        For RowCount = 0 To dtgChat.Items.Count - 1
            Dim WhoItem = dtgChat.ItemsSource(RowCount)
            If Not Sys.IsRealItem(WhoItem) Then
                Exit For
            End If

            If WhoItem Is Item Then
                Return RowCount
            End If
        Next
        Return RowCount
    End Function


    ''' <summary>
    ''' Case-insensitive substring test on faction, name, text and translation. Later matches
    ''' overwrite iCell, so the column chosen is the last field that matched: 1 faction, 2 name, 3
    ''' text or translation. Example: "AB" in both name and text gives 3. The numbers index
    ''' dtgChat.Columns.
    ''' </summary>
    Private Function CheckItem(Item As clsChat, Suchtext As String, ByRef iCell As Integer) As Boolean
        Dim bErg = False
        iCell = 0
        Dim bTranslationErledigt = False

        If Not Item Is Nothing Then
            Suchtext = Suchtext.ToUpper
            If Item.Faction.ToUpper.Contains(Suchtext) Then
                bErg = True
                iCell = 1
            End If
            If Item.Name.ToUpper.Contains(Suchtext) Then
                bErg = True
                iCell = 2
            End If
            If Item.Text.ToUpper.Contains(Suchtext) Then
                bErg = True
                iCell = 3
            End If

            If Item.Translation.ToUpper.Contains(Suchtext) Then
                bErg = True
                iCell = 3
            End If


        End If
        Return bErg
    End Function
#End Region


End Class

End Namespace
