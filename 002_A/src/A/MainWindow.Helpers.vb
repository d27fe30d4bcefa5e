Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
''' <summary>
''' The main window's own members that its handlers call and no file held: the player grid's details, search and
''' selection, the value and text prompts, the list refreshes after a pause or a reload, the language and the
''' inventory edit of the top menu.
''' </summary>
Partial Public Class MainWindow
    Inherits Window

    ''' <summary>The work Automation hands to the window's dispatcher (Automation_Execute).</summary>
    Private Delegate Sub AutomationWork()

#Region "Player grid"

    ''' <summary>Row details were switched on: the selected player's playfield log and activities are loaded for them.</summary>
    Private Sub PlayerDetails_Load()
        LoadOnlinePlayer()
    End Sub

    ''' <summary>
    ''' A new player was selected (Selected_Player_ID holds his ID): his inventory is shown in the inventory list, and with row
    ''' details on his logs are loaded.
    ''' </summary>
    Private Sub ShowSelectedPlayer()
        Dim Spieler As clsPlayer = TryCast(dtgPlayer.SelectedItem, clsPlayer)
        lstInventar.ItemsSource = If(Spieler Is Nothing, Nothing, Spieler.Inventar_Col)
        LoadOnlinePlayer()
    End Sub

    ''' <summary>A double click on a player opens his logs (the same window as the menu "Logs").</summary>
    Private Sub OpenPlayerDetails()
        mnuLogs_Click(Me, New RoutedEventArgs())
    End Sub

    ''' <summary>
    ''' Selects the player with the ID in Selected_Player_ID (set from the playfield grid) in the player grid and scrolls to him. Selected_Player_ID is
    ''' already his ID, so the selection change does not show his details: ShowSelectedPlayer runs here.
    ''' </summary>
    Private Sub Select_Player_ID()
        For Each Item In dtgPlayer.Items
            Dim Spieler As clsPlayer = TryCast(Item, clsPlayer)
            If Spieler IsNot Nothing AndAlso Spieler.ID = Selected_Player_ID Then
                dtgPlayer.SelectedItem = Spieler
                dtgPlayer.ScrollIntoView(Spieler)
                ShowSelectedPlayer()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Searches the player grid for the text entered with Ctrl+F (kept in LastSearchText, so F3 searches on).</summary>
    Private Sub FindPlayer()
        _SearchPlayer = LastSearchText
        PlayerSearch()
    End Sub

    ''' <summary>
    ''' After a ban or a player refresh without Direct_Connect the admin config (bans) is read again and the player
    ''' list refreshed.
    ''' </summary>
    Private Sub ReloadAdminConfig(Refresh_Players As Boolean)
        Read_Admin_Config(Refresh_Players)
    End Sub

    ''' <summary>
    ''' Edits the selected player's inventory in his file: he is kicked (he waits on the loading screen), his file is
    ''' fetched and read, the items are edited in the item list window, and on OK the file is written back and sent.
    ''' </summary>
    Private Sub EditPlayerInventory()
        Try
            If dtgPlayer.SelectedItem Is Nothing Then Exit Sub
            Dim Spieler As clsPlayer = CType(dtgPlayer.SelectedItem, clsPlayer)

            If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                Log.Log("A remote slave tool cannot edit a player's file.", Log.eTyp.Warning, "", False)
                Exit Sub
            End If
            If MsgBox("The player will be kicked to edit his inventory. Go on?", MsgBoxStyle.YesNo, Me.Title) <> MsgBoxResult.Yes Then Exit Sub

            Sys.Telnet_Con.Player_KickAndWait(Spieler, "Inventory edit")
            If Not Sys.FTransfer.Download_Player(Spieler.ID, False, True) Then
                Log.Log("The player's file could not be fetched.", Log.eTyp.Warning, "", False)
                Exit Sub
            End If

            Dim Meldung As String = ""
            Dim Bin As New clsBinary_File(New IO.FileInfo(Sys.Pfad_Player & Spieler.ID & GB.I(2370)))
            If Bin.Read_Datei(Meldung) Then
                Dim FromFile As New clsPlayer
                FromFile.FromBinary(Bin, False)
                Dim Win As New Window_Item_Selector With {.Owner = Me, .Inventar = FromFile.Inventar_Col}
                If Win.ShowDialog() Then
                    If Not Player_Edit.Upload_PlayerChange(FromFile, Bin, Meldung, "", False, False, True) Then
                        Log.Log("The player's file could not be written: " & Meldung, Log.eTyp.Warning, "", False)
                    End If
                End If
            Else
                Log.Log("The player's file could not be read: " & Meldung, Log.eTyp.Warning, "", False)
            End If

            ' The list shows what the file holds now.
            GameFile.LoadPlayer_Binary(Spieler.ID)
            ShowSelectedPlayer()
        Catch ex As Exception
            Log.Log_Exception(ex, "EditPlayerInventory", "")
        End Try
    End Sub

#End Region

#Region "Row details"

    ''' <summary>The PDA character last selected in the row details of the playfield grid (Remove PDA takes it out).</summary>
    Private _SelectedPDACharacter As clsPDACharacter

    ''' <summary>"Empty" in a player's row details: his produce list is cleared and he is stored.</summary>
    Private Sub Btn_EmptyProduceItemList_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim Spieler As clsPlayer = TryCast(CType(sender, FrameworkElement).DataContext, clsPlayer)
            If Spieler Is Nothing Then Exit Sub
            Spieler.ProduceItemList = New List(Of String)
            Sys.ExChangePlayer(Spieler)
        Catch ex As Exception
            Log.Log_Exception(ex, "Btn_EmptyProduceItemList_Click", "")
        End Try
    End Sub

    ''' <summary>A PDA character was selected in an online player's row details.</summary>
    Private Sub dtg_Player_PDACharacters_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        _SelectedPDACharacter = TryCast(CType(sender, DataGrid).SelectedItem, clsPDACharacter)
    End Sub

    ''' <summary>The online player whose row details hold the PDA grid the menu was opened on.</summary>
    Private Function PDA_MenuPlayer(sender As Object) As clsOnlinePlayer
        Dim Menu As ContextMenu = TryCast(CType(sender, MenuItem).Parent, ContextMenu)
        If Menu Is Nothing OrElse Menu.PlacementTarget Is Nothing Then Return Nothing
        Return TryCast(CType(Menu.PlacementTarget, FrameworkElement).DataContext, clsOnlinePlayer)
    End Function

    ''' <summary>"Add PDA": a new PDA character is added to the row's online player.</summary>
    Private Sub mnuEditPDAs_Add_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim Spieler As clsOnlinePlayer = PDA_MenuPlayer(sender)
            If Spieler Is Nothing Then Exit Sub
            Spieler.PDACharacters_Col.Add(New clsPDACharacter)
        Catch ex As Exception
            Log.Log_Exception(ex, "mnuEditPDAs_Add_Click", "")
        End Try
    End Sub

    ''' <summary>"Remove PDA": the selected PDA character is removed from the row's online player.</summary>
    Private Sub mnuEditPDAs_Remove_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim Spieler As clsOnlinePlayer = PDA_MenuPlayer(sender)
            If Spieler Is Nothing OrElse _SelectedPDACharacter Is Nothing Then Exit Sub
            If Spieler.PDACharacters_Col.Remove(_SelectedPDACharacter) Then _SelectedPDACharacter = Nothing
        Catch ex As Exception
            Log.Log_Exception(ex, "mnuEditPDAs_Remove_Click", "")
        End Try
    End Sub

#End Region

#Region "Prompts"

    ''' <summary>
    ''' Asks for a value of the kind What (its names in a choice box). Cancel is set when the box was closed without
    ''' choosing; the value is returned as the kind's enum.
    ''' </summary>
    Private Function GUI_EditValue(Owner As Window, What As eEditValue, Title As String, Text As String, ByRef Cancel As Boolean) As Object
        Dim Values As Array = Nothing
        Select Case What
            Case eEditValue.Factionchange
                Values = [Enum].GetValues(GetType(eFactionChange))
            Case eEditValue.PlayerRole
                Values = [Enum].GetValues(GetType(ePlayerRole))
        End Select
        If Values Is Nothing Then
            Cancel = True
            Return Nothing
        End If

        Dim Names As New List(Of String)
        For Each Value In Values
            Names.Add(Value.ToString())
        Next
        Dim Index As Integer = wdEingabe_Combo.Request(Owner, Names, 0, Title & " - " & Text, "", Cancel)
        If Cancel OrElse Index < 0 Then
            Cancel = True
            Return Nothing
        End If
        Return Values.GetValue(Index)
    End Function

    ''' <summary>Asks for the reason the kicked players are shown; Nothing when the dialog was cancelled.</summary>
    Private Function Get_KickReason() As String
        Dim Eingabe As New wdTextEingabe With {.Owner = Me, .Title = "Kick reason"}
        If Eingabe.ShowDialog() <> True Then Return Nothing
        Return Eingabe.Text_Feld
    End Function

    ''' <summary>
    ''' Another instance holds the stores: this one loads no player files and saves nothing. The admin is told so.
    ''' </summary>
    Private Function WarnAnotherInstance() As Boolean
        MsgBox("Another instance of the tool is running: this one saves no data.", MsgBoxStyle.Exclamation, Me.Title)
        Return True
    End Function

#End Region

#Region "List updates"

    ''' <summary>
    ''' Fills the playfield grid (grouped by playfield) and the console's counts on the application dispatcher; with
    ''' Reload the grid is rebuilt even when no reload was asked for since.
    ''' </summary>
    Private Function Fill_Playfields_Async(Reload As Boolean) As System.Threading.Tasks.Task
        If Reload Then _reloadPlayfieldList = True
        Return Task.Factory.StartNew(AddressOf UpdatePlayfieldList)
    End Function

    ''' <summary>The list updates run again: the player grid gets its list back (and the selection asked for).</summary>
    Private Function PlayerListUpdate_Async() As System.Threading.Tasks.Task
        Return Task.Factory.StartNew(Sub() Sys.AppDispatcher.Invoke(AddressOf Reload_Player_List, DispatcherPriority.Render))
    End Function

    ''' <summary>The list updates run again: the playfield grid is rebuilt.</summary>
    Private Function PlayfieldsListUpdate_Async() As System.Threading.Tasks.Task
        Return Fill_Playfields_Async(True)
    End Function

    ''' <summary>After the player files were read again, the player grid shows the players' new values.</summary>
    Private Sub ImportPlayerContent()
        Reload_Player_List()
        If dtgPlayer.ItemsSource IsNot Nothing Then dtgPlayer.Items.Refresh()
    End Sub

    ''' <summary>
    ''' The reload of Reload_All on a worker: the data is fetched from the server (the players' files, or with
    ''' Direct_Connect / on a remote slave the server's lists), then Automation reads it in on the window's thread.
    ''' </summary>
    Private Sub Automation_Dispatcher()
        Try
            Load_Data_From_Server()
        Catch ex As Exception
            Log.Log_Exception(ex, "Automation_Dispatcher", "")
        End Try
        Automation()
    End Sub

#End Region

#Region "Top menu"

    ''' <summary>The language the chat lines are translated into: German.</summary>
    Private Sub MnuChangeLanguageDe_Click(sender As Object, e As RoutedEventArgs)
        SetLanguage(eTranslation.German)
    End Sub

    ''' <summary>The language the chat lines are translated into: English.</summary>
    Private Sub MnuChangeLanguageEng_Click(sender As Object, e As RoutedEventArgs)
        SetLanguage(eTranslation.English)
    End Sub

    Private Sub SetLanguage(Language As eTranslation)
        Try
            Sys.DStore.Config.Translation = Language
            Sys.DStore.Config.Save()
            MainWindowDataContext.Refresh()
        Catch ex As Exception
            Log.Log_Exception(ex, "SetLanguage", "")
        End Try
    End Sub

#End Region

End Class
End Namespace
