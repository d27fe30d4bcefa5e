' Context-menu and button handlers for the player grid (dtgPlayer, rows of clsPlayer) and the
' playfield grid (dtgPlayfield, rows of clsOnlinePlayer) in the main window. Each handler reads
' the current selection and hands it to a shared service on Sys (file transfer, the telnet
' connection, the TMD server), to Backup or Player_Edit, or opens a child window owned by this
' window. Handlers that move, delete, save or load player files log a warning and stop when the
' tool runs as a remote slave. The warp handler instead sends live server commands for online
' players when Direct_Connect is set. Most handlers catch exceptions so that a failed action
' leaves the window usable.
Imports System.Windows
Imports System.Windows.Controls
Imports EmpAdminHelper

Namespace A
Partial Public Class MainWindow
    Inherits Window

    Private P As Boolean
    ''' <summary>
    ''' Steam ID of the playfield row picked in Select_Player, stored just before Select_Player_ID
    ''' is called.
    ''' </summary>
    Private Selected_Player_ID As Long

    ''' <summary>
    ''' Replaces the own player's file in the creative game directory with a fresh copy of the
    ''' selected player's file, so the own character takes on that player's data. It needs a nonzero
    ''' Own_Player_ID and an existing Creative_Game_Dir. Paths are built by plain concatenation
    ''' (directory &amp; ID &amp; suffix), so the directory string must already end with a
    ''' separator.
    ''' </summary>
    Private Sub mnuUsePlayerInCreative_Click(sender As Object, e As RoutedEventArgs)
        If Sys.DStore.Config.Own_Player_ID = 0 Or Not IO.Directory.Exists(Sys.DStore.Config.Creative_Game_Dir) Then
            Dim r = MsgBox(GB.I(48490), MsgBoxStyle.Information)
        Else
            Try
                If dtgPlayer.SelectedItem IsNot Nothing Then
                    If MsgBox(GB.I(48626), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                            Log.Log(GB.I(48846), eTyp.Warning, "", False)
                        Else
                            ' The download must succeed first so that Sys.Pfad_Player holds a
                            ' current copy to copy from. If it fails, only a warning is logged and
                            ' the creative file is left untouched.
                            If Not Sys.FTransfer.Download_Player(DirectCast(dtgPlayer.SelectedItem, clsPlayer).ID, False, True) Then
                                Log.Log(GB.I(48971), eTyp.Warning, "", False)
                            Else
                                ' File.Copy without the overwrite flag throws when the target
                                ' exists, so any old file for the own ID is deleted first.
                                If IO.File.Exists(Sys.DStore.Config.Creative_Game_Dir & Sys.DStore.Config.Own_Player_ID & GB.I(2370)) = True Then IO.File.Delete(Sys.DStore.Config.Creative_Game_Dir & Sys.DStore.Config.Own_Player_ID & GB.I(2370))
                                IO.File.Copy(Sys.Pfad_Player & DirectCast(dtgPlayer.SelectedItem, clsPlayer).ID & GB.I(2370), Sys.DStore.Config.Creative_Game_Dir & Sys.DStore.Config.Own_Player_ID & GB.I(2370))
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Log.Log_Exception(ex, NameOf(mnuUsePlayerInCreative_Click))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Permanently deletes every selected player after two separate Yes answers. Each player is
    ''' kicked and waited for before its file is deleted.
    ''' </summary>
    Private Sub mnuDeleteMarked_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItems IsNot Nothing Then
                Select Case MsgBox(GB.I(49197), MsgBoxStyle.YesNo)

                    Case MsgBoxResult.Yes
                        If MsgBox(GB.I(49335), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            If Sys.DStore.Config.Is_Remote_Slave_Tool = True Then
                                Log.Log(GB.I(49493), eTyp.Warning, "", False)
                                Exit Sub
                            Else
                                ' VB evaluates the For upper bound only once. The guard on the
                                ' next line re-reads Count so the loop ends early if the selection
                                ' shrinks while players are kicked and deleted.
                                For i As Integer = 0 To dtgPlayer.SelectedItems.Count - 1
                                    If i >= dtgPlayer.SelectedItems.Count Then Exit For
                                    Sys.Telnet_Con.Player_KickAndWait(DirectCast(dtgPlayer.SelectedItems(i), clsPlayer), GB.I(49616))
                                    ' SelectedItems(i) is an Object here, so .ID is resolved at
                                    ' run time rather than through the clsPlayer cast used on the
                                    ' line above.
                                    Dim r = Sys.FTransfer.Delete_Player(dtgPlayer.SelectedItems(i).ID, False)
                                Next

                            End If
                            ' Runs once after all deletions have been attempted, not once per
                            ' player.
                            Sys.FTransfer.HandleFehler()
                        End If

                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Passes a prefix string followed by the selected player's ID to Process.Start, which hands it
    ''' to the shell's default handler.
    ''' </summary>
    Private Sub mnuSteamProfile_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem IsNot Nothing Then
                Dim r = Process.Start(GB.I(3691) & DirectCast(dtgPlayer.SelectedItem, clsPlayer).ID)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets a private chat target on the telnet control's data context: the entity ID and name of
    ''' the selected player. ChatToFaction is cleared so that no faction target from an earlier
    ''' choice remains.
    ''' </summary>
    Private Sub mnuChatTo_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem IsNot Nothing Then
                ctTelnet.MainWindowDataContext.ChatToPlayer_EntityID = DirectCast(dtgPlayer.SelectedItem, clsPlayer).Private_ID
                ctTelnet.MainWindowDataContext.ChatToPlayer_Name = DirectCast(dtgPlayer.SelectedItem, clsPlayer).Name
                ctTelnet.MainWindowDataContext.ChatToFaction = ""
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same as mnuChatTo_Click, but takes the target from the playfield grid's online-player row.
    ''' </summary>
    Private Sub mnuChatToPf_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayfield.SelectedItem IsNot Nothing Then
                ctTelnet.MainWindowDataContext.ChatToPlayer_EntityID = DirectCast(dtgPlayfield.SelectedItem, clsOnlinePlayer).Private_ID
                ctTelnet.MainWindowDataContext.ChatToPlayer_Name = DirectCast(dtgPlayfield.SelectedItem, clsOnlinePlayer).Name
                ctTelnet.MainWindowDataContext.ChatToFaction = ""
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Faction chat: the entity ID still comes from the selected player, while both the display
    ''' name and ChatToFaction get the faction abbreviation. ChatToFaction is non-empty here, unlike
    ''' the two player-chat handlers.
    ''' </summary>
    Private Sub mnuChatToFaction_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem IsNot Nothing Then
                ctTelnet.MainWindowDataContext.ChatToPlayer_EntityID = DirectCast(dtgPlayer.SelectedItem, clsPlayer).Private_ID
                ctTelnet.MainWindowDataContext.ChatToPlayer_Name = DirectCast(dtgPlayer.SelectedItem, clsPlayer).Faction_Abrev
                ctTelnet.MainWindowDataContext.ChatToFaction = DirectCast(dtgPlayer.SelectedItem, clsPlayer).Faction_Abrev
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Faction-chat variant that takes its target from the playfield grid.
    ''' </summary>
    Private Sub mnuChatToFactionPf_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayfield.SelectedItem IsNot Nothing Then
                ctTelnet.MainWindowDataContext.ChatToPlayer_EntityID = DirectCast(dtgPlayfield.SelectedItem, clsOnlinePlayer).Private_ID
                ctTelnet.MainWindowDataContext.ChatToPlayer_Name = DirectCast(dtgPlayfield.SelectedItem, clsOnlinePlayer).Faction_Abrev
                ctTelnet.MainWindowDataContext.ChatToFaction = DirectCast(dtgPlayfield.SelectedItem, clsOnlinePlayer).Faction_Abrev
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub MnuImpersonate_OnClick(sender As Object, e As RoutedEventArgs)
        If dtgPlayer.SelectedItem IsNot Nothing Then
            Impersonate_Player(DirectCast(dtgPlayer.SelectedItem, clsPlayer))
        End If
    End Sub
    ''' <summary>
    ''' Same as MnuImpersonate_OnClick, but passes Single = True to the NewName window.
    ''' </summary>
    Private Sub MnuImpersonateOverwrite_OnClick(sender As Object, e As RoutedEventArgs)
        If dtgPlayer.SelectedItem IsNot Nothing Then
            Impersonate_Player(DirectCast(dtgPlayer.SelectedItem, clsPlayer), True)
        End If
    End Sub

    ''' <summary>
    ''' The playfield grid holds clsOnlinePlayer rows, so the full clsPlayer is looked up in
    ''' Player_Col by Steam ID before impersonating.
    ''' </summary>
    Private Sub MnuImpersonatePf_OnClick(sender As Object, e As RoutedEventArgs)
        If dtgPlayfield.SelectedItem IsNot Nothing Then
            Impersonate_Player(Sys.DStore.Player_Col.Find_SteamID(DirectCast(dtgPlayfield.SelectedItem, clsOnlinePlayer).ID))
        End If
    End Sub

    ''' <summary>
    ''' Asks a two-part Yes/No question, then opens the NewName window non-modally with the player
    ''' and the Single flag. Show returns at once, so all further work happens in that window.
    ''' </summary>
    Sub Impersonate_Player(Player As clsPlayer, Optional [Single] As Boolean = False)
        If MsgBox(GB.I(49721) & Environment.NewLine & GB.I(49814), MsgBoxStyle.YesNo) = MsgBoxResult.No Then
            Exit Sub
        End If
        Dim newForm As New NewName
        With newForm
            .player = Player
            .[Single] = [Single]
            .Owner = Me
            .Show()
        End With
    End Sub

    ''' <summary>
    ''' Opens the alliance comparison window. It needs no grid selection.
    ''' </summary>
    Private Sub btnAllianceDifferences_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim newForm As New AllianceDifferencesWindow
            newForm.Owner = Me
            newForm.Show()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Opens the statistics window, seeded with the selected player's Steam ID as its starting
    ''' player.
    ''' </summary>
    Private Sub MnuPlayerStatistics_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem IsNot Nothing Then
                Dim newForm As New PlayerStatisticsWindow
                newForm.Initial_Player_ID = DirectCast(dtgPlayer.SelectedItem, clsPlayer).ID
                newForm.Owner = Me
                newForm.Show()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the dossier window for the selected player, passing the whole clsPlayer object rather
    ''' than an ID.
    ''' </summary>
    Private Sub mnuLogs_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem Is Nothing Then Exit Sub
            Dim newForm As New PlayerDossierWindow()
            newForm.Owner = Me
            newForm.Player = DirectCast(dtgPlayer.SelectedItem, clsPlayer)
            newForm.Show()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Warps the own player (Own_Player_ID) to the selected player's playfield and position.
    ''' Coordinates are passed in the order NS, Height, EW.
    ''' </summary>
    Private Sub MnuWarpToPlayer_OnClick(sender As Object, e As RoutedEventArgs)
        If dtgPlayer.SelectedItem IsNot Nothing Then
            With DirectCast(dtgPlayer.SelectedItem, clsPlayer)
                Player_Edit.WarpTo(Sys.DStore.Config.Own_Player_ID, .Playfield, .Coordinates.NS, .Coordinates.Height, .Coordinates.EW, True, GB.I(1165))
            End With
        End If
    End Sub
    ''' <summary>
    ''' The reverse of MnuWarpToPlayer: moves the selected player to the own player's current
    ''' playfield and position.
    ''' </summary>
    Private Sub mnuWarpToMe_Click(sender As Object, e As RoutedEventArgs)
        If dtgPlayer.SelectedItem IsNot Nothing Then
            Dim mom = DirectCast(dtgPlayer.SelectedItem, clsPlayer)
            Dim mepl As clsPlayer = Sys.DStore.Player_Col.Find_SteamID(Sys.DStore.Config.Own_Player_ID)
            ' Stops when the own Steam ID is not found in Player_Col, because there is no position
            ' to warp to.
            If mepl.IsEmpty Then Exit Sub
            Player_Edit.WarpTo(mom.ID, mepl.Playfield, mepl.Coordinates.NS, mepl.Coordinates.Height, mepl.Coordinates.EW, True, GB.I(1165))
        End If
    End Sub

    ''' <summary>
    ''' Moves all selected players to one target chosen in PlayerWarpWindow. Online players are
    ''' moved with live server commands when Direct_Connect is on. Otherwise each player is kicked,
    ''' downloaded, edited in the binary save and uploaded again.
    ''' </summary>
    Private Sub MnuWarpPlayer_OnClick(sender As Object, e As RoutedEventArgs)
        Dim NewP As New clsPlayer
        Dim Bin As clsBinary_File
        Dim FI As String = ""
        Dim NewFrom As PlayerWarpWindow
        ' Scratch object that carries the target location. The dialog's result is read back from
        ' Center afterwards, so the window writes its choice into this object.
        Dim Center As New clsPlayer

        Try
            If dtgPlayer.SelectedItem IsNot Nothing Then
                ' With exactly one player selected, the dialog starts at that player's current
                ' location. With several, Center starts empty.
                If dtgPlayer.SelectedItems.Count = 1 Then
                    With DirectCast(dtgPlayer.SelectedItem, clsPlayer)
                        Center.Private_ID = .Private_ID
                        Center.Faction_ID = .Faction_ID
                        Center.Playfield = .Playfield
                        Center.Coordinates = .Coordinates
                    End With

                End If
                NewFrom = New PlayerWarpWindow
                NewFrom.Player = Center
                NewFrom.Owner = Me
                Dim b = NewFrom.ShowDialog
                If Not b Then Exit Sub
                ' An empty target playfield means there is nothing to warp to, so no player is
                ' touched.
                If Center.Playfield = "" Then Exit Sub
                For Each P As clsPlayer In dtgPlayer.SelectedItems
                    If Sys.DStore.Config.Direct_Connect And P.Online Then
                        If Not P.Online Then
                            Dim r = MsgBox(GB.I(49980), MsgBoxStyle.Information)
                            Exit Sub
                        End If

                        ' The optional start-planet change is sent to the server and also set on
                        ' the local object, so the grid shows it without a reload.
                        If NewFrom.chbSetStartPlanet.IsChecked Then
                            P.Playfield_Start = Center.Playfield
                            Dim r = Sys.TMD_Server.Set_PlayerInfos_Playfield_Start(P.Private_ID, Center.Playfield)
                        End If

                        ' On the same playfield only the position changes. A different playfield
                        ' needs a playfield change that also carries the coordinates.
                        If Center.Playfield = P.Playfield Then
                            Dim r = Sys.TMD_Server.Player_SetPosition(P.Private_ID, Center.Coordinates, Nothing, 10)
                        Else
                            Dim r = Sys.TMD_Server.Player_ChangePlayerfield(P.Private_ID, Center.Playfield, Center.Coordinates, Nothing, 10, True)
                        End If

                    Else
                        ' Offline path: the player's save must be edited as a file, which a remote
                        ' slave cannot do.
                        If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                            Log.Log(GB.I(50057), eTyp.Warning, "", False)
                            Exit Sub
                        Else
                            ' The kick message is built from two text pieces around the configured
                            ' Kick_WaitSeconds.
                            Sys.Telnet_Con.Player_KickAndWait(P, GB.I(50176) & Sys.DStore.Config.Kick_WaitSeconds & GB.I(50241))
                            ' A failed first download stops the whole loop, so players later in
                            ' the selection are not processed.
                            If Not Sys.FTransfer.Download_Player(P.ID, False, True) Then
                                Log.Log(GB.I(50260), eTyp.Warning, "", False)
                                Exit Sub
                            Else
                                Dim b2 = Sys.FTransfer.Download_Player(P.ID, True, False)
                                If Trim(Center.Playfield) = "" Then Exit Sub
                                ' Opens the downloaded binary save from Sys.Pfad_Player. FI is
                                ' then passed to Read_Datei, to Upload_PlayerChange and to the
                                ' warning text.
                                Bin = New clsBinary_File(New IO.FileInfo(Sys.Pfad_Player & P.ID & GB.I(2370)))
                                If Bin.Read_Datei(FI) Then
                                    Dim Player As New clsPlayer
                                    ' Rebuilds a player from the binary, sets only its coordinates
                                    ' to the target, and uploads it with the target playfield and
                                    ' the dialog's start-planet checkbox value.
                                    Dim r2 = Player.FromBinary(Bin, False)
                                    Player.Coordinates = Center.Coordinates
                                    Dim r = Player_Edit.Upload_PlayerChange(Player, Bin, FI, Center.Playfield, NewFrom.chbSetStartPlanet.IsChecked.Value, False, False)
                                    If Not r Then
                                        Log.Log(GB.I(50480) & FI, eTyp.Warning, "", False)

                                    End If

                                Else
                                    Log.Log(GB.I(50480) & FI, eTyp.Warning, "", False)
                                End If

                            End If
                            ' Reloads this player's binary after its offline handling, so the
                            ' local data matches the file.
                            GameFile.LoadPlayer_Binary(P.ID)
                        End If
                    End If
                Next

            End If
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(50495), "")
        End Try
    End Sub
    Private Sub mnuSaveCoordinates_Click(sender As Object, e As RoutedEventArgs)
        SavePlayerCoordinates()

    End Sub

    Private Sub btnSaveCoordinatePlayer_Click(sender As Object, e As RoutedEventArgs)
        SavePlayerCoordinates()
    End Sub

    ''' <summary>
    ''' Stores the selected player's location in the single Sys.Saved_Coordinates slot, replacing
    ''' the previous entry. The label is a text prefix plus the player's name. CLng rounds halves to
    ''' even, so an NS of 12.5 is stored as 12 and 13.5 as 14.
    ''' </summary>
    Private Sub SavePlayerCoordinates()
        Try
            If dtgPlayer.SelectedItem IsNot Nothing Then
                With DirectCast(dtgPlayer.SelectedItem, clsPlayer)
                    Sys.Saved_Coordinates = New clsSaved_Coordinates(.Playfield, CLng(.Coordinates.NS), CLng(.Coordinates.Height), CLng(.Coordinates.EW), GB.I(50528) & .Name)
                End With

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Asks the file-transfer service to save a copy of each selected player. There is no
    ''' confirmation, and each call's result is ignored.
    ''' </summary>
    Private Sub MnuSavePlayer_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItems IsNot Nothing Then
                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    Log.Log(GB.I(50543), eTyp.Warning, "", False)
                Else
                    For Each P As clsPlayer In dtgPlayer.SelectedItems
                        Dim r = Sys.FTransfer.SavePlayer(P.ID)
                    Next

                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' After one confirmation, restores each selected player from its saved copy. It then reloads
    ''' that player's binary so the game data reflects the restored file.
    ''' </summary>
    Private Sub MnuLoadSavedPlayer_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItems IsNot Nothing Then

                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    Log.Log(GB.I(50662), eTyp.Warning, "", False)
                Else
                    If MsgBox(GB.I(50781), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        For Each P As clsPlayer In dtgPlayer.SelectedItems
                            Sys.FTransfer.LoadSavedPlayer(P.ID)
                            GameFile.LoadPlayer_Binary(P.ID)
                        Next
                    End If

                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Asks an online player's client to send its recent logs. This works only over Direct_Connect;
    ''' offline players and non-direct connections get the same message.
    ''' </summary>
    Private Sub mnuRequestClientLogs_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem IsNot Nothing Then
                Dim P As clsPlayer = dtgPlayer.SelectedItem
                If Sys.DStore.Config.Direct_Connect Then
                    If P.Online Then

                        ' Default log count shown in the input box is 1.
                        Dim LogNum As Integer = 1
                        Dim wd As New wdTextEingabe
                        wd.Owner = Me
                        wd.Text_Feld = LogNum
                        wd.Title = GB.I(50890)
                        Dim r = wd.ShowDialog()
                        If r <> True Then Exit Sub
                        ' The entered text is converted to Integer. A non-numeric entry makes this
                        ' conversion throw, the Catch absorbs it, and nothing is sent.
                        LogNum = wd.Text_Feld
                        Sys.TMD_Server.Set_PlayerInfos_SendLastLogs(P.Private_ID, LogNum)
                    Else
                        Dim r = MsgBox(GB.I(50963), MsgBoxStyle.Exclamation)
                    End If
                Else
                    Dim r = MsgBox(GB.I(50963), MsgBoxStyle.Exclamation)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Kicks only the single focused player, even when several rows are selected.
    ''' </summary>
    Private Sub MnuKick_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayer.SelectedItem IsNot Nothing Then
                If MsgBox(GB.I(51018), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Dim Reason As String = Get_KickReason()
                    ' A Nothing reason from Get_KickReason cancels the kick.
                    If Reason IsNot Nothing Then Sys.Telnet_Con.Kick_Player(DirectCast(dtgPlayer.SelectedItem, clsPlayer).ID, Reason)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Kicks everyone through the telnet connection after a Yes answer and a non-Nothing reason. It
    ''' needs no selection.
    ''' </summary>
    Private Sub MnuKickAll_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If MsgBox(GB.I(51097), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Dim Reason As String = Get_KickReason()
                If Reason IsNot Nothing Then Sys.Telnet_Con.Kick_All(Reason)
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Unloads the playfield the selected player is on.
    ''' </summary>
    Private Sub MnuUnloadPlayfield_OnClick(sender As Object, e As RoutedEventArgs)
        If dtgPlayer.SelectedItem IsNot Nothing Then
            Unload_Playfield(DirectCast(dtgPlayer.SelectedItem, clsPlayer).Playfield)
        End If
    End Sub
    Private Sub MnuUnloadPlayfieldPf_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayfield.SelectedItem IsNot Nothing Then
                Unload_Playfield(DirectCast(dtgPlayfield.SelectedItem, clsOnlinePlayer).Playfield)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shared by both unload handlers. An empty playfield name is ignored. Otherwise the
    ''' confirmation text includes the name before the telnet unload is sent.
    ''' </summary>
    Private Sub Unload_Playfield(P As String)
        Try
            If P <> "" Then
                If MsgBox(GB.I(51174) & P & GB.I(4978), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Sys.Telnet_Con.Unload_Playfield(P, 1)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub DtgPlayfield_OnMouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        Select_Player()
    End Sub
    Private Sub MnuSelectPlayerPf_OnClick(sender As Object, e As RoutedEventArgs)
        Select_Player()
    End Sub

    ''' <summary>
    ''' Shared by double-click and menu selection. It records the playfield row's Steam ID in
    ''' Selected_Player_ID, then calls Select_Player_ID, which works from that field.
    ''' </summary>
    Private Sub Select_Player()
        Try
            If dtgPlayfield.SelectedItem Is Nothing Then
                Exit Sub
            Else
                Selected_Player_ID = DirectCast(dtgPlayfield.SelectedItem, clsOnlinePlayer).ID
            End If
            Select_Player_ID()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens a non-modal map window for the playfield of the selected online player.
    ''' </summary>
    Private Sub MnuPlayfieldMapPf_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            If dtgPlayfield.SelectedItem Is Nothing Then
                Exit Sub
            End If

            Dim newForm As New PlayfieldMapWindow()
            newForm.PFName = DirectCast(dtgPlayfield.SelectedItem, clsOnlinePlayer).Playfield
            newForm.Owner = Me
            newForm.Show()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Backs up structures by the player's Private_ID, the entity ID, not the Steam ID. There is no
    ''' remote-slave check or confirmation here.
    ''' </summary>
    Private Sub mnuBackupPlayerStructures_Click(sender As Object, e As RoutedEventArgs)
        If dtgPlayer.SelectedItem IsNot Nothing Then
            Dim r = Backup.Backup_Structures_Player(DirectCast(dtgPlayer.SelectedItem, clsPlayer).Private_ID)
        End If
    End Sub

    Private Sub mnuBackupFactionStructures_Click(sender As Object, e As RoutedEventArgs)
        If dtgPlayer.SelectedItem IsNot Nothing Then
            ' A Faction_ID of 0 means the player has no faction, so only an information box is
            ' shown and no backup is made.
            If DirectCast(dtgPlayer.SelectedItem, clsPlayer).Faction_ID = 0 Then
                Dim r = MsgBox(GB.I(51263), MsgBoxStyle.Information, Title)
            Else
                Dim r = Backup.Backup_Structures_Faction(DirectCast(dtgPlayer.SelectedItem, clsPlayer).Faction_ID)
            End If
        End If
    End Sub
End Class
End Namespace
