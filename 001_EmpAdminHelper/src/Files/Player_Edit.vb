Imports Eleon.Modding

Namespace Player_Edit
    ''' <summary>
    ''' Changes to players. An online player with Direct_Connect is changed live through the server connection
    ''' (Sys.TMD_Server); otherwise the player's file is edited: he is kicked (Sys.Telnet_Con.Player_KickAndWait), his
    ''' file is brought (Sys.FTransfer.Download_Player), read (clsBinary_File, clsPlayer.FromBinary), changed, written and
    ''' sent back (Upload_PlayerChange), and read again into Player_Col (GameFile.LoadPlayer_Binary). A remote slave tool
    ''' edits no files: it only logs a warning.
    ''' </summary>
    Public Module Player_Edit

        ''' <summary>How long a live move waits for the server's answer.</summary>
        Private Const MoveWaitSeconds As Integer = 10

        Private ReadOnly Property Config As clsConfig
            Get
                Return Sys.DStore.Config
            End Get
        End Property

        ''' <summary>
        ''' Writes the player's values into Bin (ToBinary) and Bin into its file, and sends it to the game (Upload_Player).
        ''' Playfield: the playfield he is put on ("" keeps his). SetStartPlayfield: that playfield becomes his start
        ''' playfield too. Save: a copy of the file as it was is kept first (FTransfer.SavePlayer), for LoadSavedPlayer.
        ''' ReportNow: a failed upload is logged at once, else kept for FTransfer.HandleFehler. False, with the reason
        ''' in Meldung, when the file could not be written or sent.
        ''' </summary>
        Public Function Upload_PlayerChange(Player As clsPlayer, Bin As clsBinary_File, ByRef Meldung As String, Playfield As String,
                                            SetStartPlayfield As Boolean, Save As Boolean, ReportNow As Boolean) As Boolean
            If Trim(Playfield) <> "" Then Player.Playfield = Playfield
            If SetStartPlayfield Then Player.Playfield_Start = Player.Playfield
            If Save Then Sys.FTransfer.SavePlayer(Player.Id)
            Player.ToBinary(Bin)
            If Not Bin.Write_Datei(Meldung) Then Return False
            If Not Sys.FTransfer.Upload_Player(Player.Id, ReportNow) Then
                Meldung = "Upload of player " & Player.Id & " failed"
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' The file way (see the module): Change edits the player read from the file (and may set fields of Bin), then
        ''' the file goes back with the player put on Playfield ("" keeps his). Player_Col is read again even when it
        ''' failed. False (and a warning) when it failed.
        ''' </summary>
        Private Function Edit_PlayerFile(Player As clsPlayer, Reason As String, Playfield As String, Change As Action(Of clsPlayer, clsBinary_File)) As Boolean
            If Config.Is_Remote_Slave_Tool Then
                Log.Log(Reason & ": a remote slave tool cannot edit player files", Log.eTyp.Warning, "Player_Edit")
                Return False
            End If
            Sys.Telnet_Con.Player_KickAndWait(Player, Reason)
            If Not Sys.FTransfer.Download_Player(Player.Id, False, True) Then Return False
            Dim Meldung As String = "no player file"
            Dim Ok As Boolean = False
            Dim F = GameFile.PlayerFile(Player.Id)
            If F IsNot Nothing Then
                Dim Bin As New clsBinary_File(F)
                If Bin.Read_Datei(Meldung) Then
                    Dim FromFile As New clsPlayer
                    FromFile.FromBinary(Bin, False)
                    Change(FromFile, Bin)
                    Ok = Upload_PlayerChange(FromFile, Bin, Meldung, Playfield, False, False, True)
                End If
            End If
            If Not Ok Then Log.Log(Reason & " of player " & Player.Id & " failed: " & Meldung, Log.eTyp.Warning, "Player_Edit")
            If Ok Then Player_Log_DataAccess.Add_s(Player.Id, ePlayerLog_Type.Info, Reason & " (player file)")
            GameFile.LoadPlayer_Binary(Player.Id)
            Return Ok
        End Function

        ''' <summary>
        ''' Moves the player (by Steam ID) to the position (NS, Height, EW) on the playfield: live when he is online and
        ''' Direct_Connect is set (on his playfield by position, else by playfield change, the playfield loaded first),
        ''' else through his file. With WriteLog the move is logged with LogText. False when he is unknown or the move
        ''' failed.
        ''' </summary>
        Public Function WarpTo(SteamID As Long, Playfield As String, NS As Integer, Height As Integer, EW As Integer,
                               Optional WriteLog As Boolean = False, Optional LogText As String = "") As Boolean
            Dim Player = Sys.DStore.Player_Col.Find_SteamID(SteamID)
            If Player.IsEmpty Then
                Log.Log("Warp: no player " & SteamID, Log.eTyp.Warning, "Player_Edit")
                Return False
            End If
            Dim Target As New clsCoordinates(NS, Height, EW)
            Dim Ok As Boolean
            If Config.Direct_Connect AndAlso Player.Online Then
                Dim Result As eTCPAntwortResult
                If Player.Playfield = Playfield Then
                    Result = Sys.TMD_Server.Player_SetPosition(Player.Private_ID, Target, Nothing, MoveWaitSeconds)
                Else
                    Result = Sys.TMD_Server.Player_ChangePlayerfield(Player.Private_ID, Playfield, Target, Nothing, MoveWaitSeconds, True)
                End If
                Ok = Result = eTCPAntwortResult.Ok
            Else
                Ok = Edit_PlayerFile(Player, "Warp", Playfield, Sub(P, Bin) P.Coordinates = Target)
            End If
            If WriteLog Then
                Log.Log(String.Format("Warp of {0} ({1}) to {2} {3}{4}: {5}", Player.Name, SteamID, Playfield, Target.ToText,
                                      If(Ok, "", " failed"), LogText), Log.eTyp.Information, "Player_Edit")
                If Ok Then Player_Log_DataAccess.Add_s(SteamID, ePlayerLog_Type.Info, "Warp to " & Playfield & " " & Target.ToText & ": " & LogText)
            End If
            Return Ok
        End Function

        ''' <summary>
        ''' Bans the player (by Steam ID) through the console for the duration as the duration dialog gives it ("2 Tage":
        ''' its number counts days). A known player is marked Baned until then. False when the command was not sent.
        ''' </summary>
        Public Function BanPlayer(SteamID As Long, Duration As String) As Boolean
            Dim Sent = Sys.Telnet_Con.Send_Command(Telnet.CMD_Ban & " " & SteamID & " " & Telnet.Quote(Duration))
            If Not Sent Then Return False
            Player_Log_DataAccess.Add_s(SteamID, ePlayerLog_Type.Ban, Duration)
            Dim Player = Sys.DStore.Player_Col.Find_SteamID(SteamID)
            If Not Player.IsEmpty Then
                Player.Baned = True
                Player.BanedUntil = Now.AddDays(Val(Duration))
            End If
            Return True
        End Function

        ''' <summary>Heals the online player and switches god mode (GodMode) on or off; False when the server did not take it.</summary>
        Public Function SetHealth(Player As clsPlayer, GodMode As Boolean, ReportNow As Boolean) As Boolean
            Dim Ok = Sys.TMD_Server.Player_SetHealth(Player.Private_ID, GodMode) = eTCPAntwortResult.Ok
            If Not Ok AndAlso ReportNow Then Log.Log("Health of " & Player.Name & " not set", Log.eTyp.Warning, "SetHealth")
            Return Ok
        End Function

        ''' <summary>
        ''' Gives the online player the items: straight into his inventory, or with ExchangeWindow through the exchange
        ''' window. False when the server did not take them.
        ''' </summary>
        Public Function BuyItem(Player As clsPlayer, Items As clsItem_Fillup_Col, ExchangeWindow As Boolean, ReportNow As Boolean) As Boolean
            Dim Result As eTCPAntwortResult
            If ExchangeWindow Then
                Dim Col As New clsInventar_Col
                Col.AddRange(Items.Select(Function(x) New clsInventar With {.Item_ID = x.Item_ID, .Menge = x.Menge}))
                Result = Sys.TMD_Server.Player_ItemExchange_SecurityPush(Player.Private_ID, Col, eMod_Comands.Give_Item_To_Player, "", "", "")
            Else
                Result = Sys.TMD_Server.Player_AddItem(Player.Private_ID, Items)
            End If
            If Result <> eTCPAntwortResult.Ok AndAlso ReportNow Then Log.Log("Items for " & Player.Name & " not given", Log.eTyp.Warning, "BuyItem")
            Return Result = eTCPAntwortResult.Ok
        End Function

        ''' <summary>
        ''' Gives the player the items and the money through his file (the way without the mod connection): each item
        ''' goes into a slot no item holds (those that find none are left out), the money is added to his credits.
        ''' False when it failed.
        ''' </summary>
        Public Function GiveItems_Offline(Player As clsPlayer, Items As clsItem_Fillup_Col, Credits As Double) As Boolean
            Return Edit_PlayerFile(Player, "Items", "",
                                   Sub(P, Bin)
                                       Dim Free = Enumerable.Range(1, clsInventar_Col.SlotCount).Except(P.Inventar_Col.Where(Function(x) x.Item_ID <> 0).Select(Function(x) x.Platz)).ToList()
                                       For i = 0 To Math.Min(Items.Count, Free.Count) - 1
                                           Dim Platz = Free(i)
                                           P.Inventar_Col.RemoveAll(Function(x) x.Platz = Platz)
                                           P.Inventar_Col.Add(New clsInventar With {.Platz = Platz, .Item_ID = Items(i).Item_ID, .Menge = Items(i).Menge})
                                       Next
                                       Bin.Value(eSp_Aufbau.Credits) = CDbl(Bin.Value(eSp_Aufbau.Credits)) + Credits
                                   End Sub)
        End Function

        ''' <summary>
        ''' Puts an offline player into the faction (its id) through his file: faction id and group (a player faction)
        ''' are set; Player then shows the faction. False when it failed.
        ''' </summary>
        Public Function ChangeFaction_Offline(Player As clsPlayer, FactionID As Long) As Boolean
            Dim Ok = Edit_PlayerFile(Player, "Faction change", "",
                                     Sub(P, Bin)
                                         P.Faction_ID = CInt(FactionID)
                                         Bin.Value(eSp_Aufbau.FactionGroup) = CByte(FactionGroup.Faction)
                                         Bin.Value(eSp_Aufbau.FactionGroup_2) = CByte(FactionGroup.Faction)
                                     End Sub)
            If Ok Then Sys.DStore.Player_Col.Find_SteamID(Player.Id).Check_Faction()
            Return Ok
        End Function

        ''' <summary>
        ''' Gives the player a new start in the background: he is kicked and his file is deleted (the game makes a new
        ''' player at his next login); Letzte_Reset is set. False (and a warning) on a remote slave tool or when the file
        ''' could not be deleted.
        ''' </summary>
        Public Function GiveRestart_Async(Player As clsPlayer) As Task(Of Boolean)
            Return Task.Run(Function()
                                Try
                                    If Config.Is_Remote_Slave_Tool Then
                                        Log.Log("Restart: a remote slave tool cannot edit player files", Log.eTyp.Warning, "Player_Edit")
                                        Return False
                                    End If
                                    Sys.Telnet_Con.Player_KickAndWait(Player, "Restart")
                                    If Not Sys.FTransfer.Delete_Player(Player.Id, True) Then Return False
                                    Player.Letzte_Reset = Now
                                    Player.Inventar_Col = New clsInventar_Col
                                    Log.Log("Restart given to " & Player.Name & " (" & Player.Id & ")", Log.eTyp.Information, "Player_Edit")
                                    Player_Log_DataAccess.Add_s(Player.Id, ePlayerLog_Type.Info, "Restart")
                                    Return True
                                Catch ex As Exception
                                    Log.Log_Exception(ex, "Restart of player " & Player.Id, "Player_Edit")
                                    Return False
                                End Try
                            End Function)
        End Function

        ''' <summary>
        ''' The emergency warp of a player who logged in (the console's EmergencyWarp): a player with a Forced_Playfield is
        ''' moved there (position 0 / 0 / 0) after EmergencyLogInWarp_KickIn seconds, in the background, and his
        ''' Forced_Playfield is cleared once that worked. A player without one is left alone.
        ''' </summary>
        Public Function EmergencyWarp(Player As clsPlayer) As Task
            If Player Is Nothing OrElse Trim(Player.Forced_Playfield) = "" Then Return Task.FromResult(False)
            Return Task.Run(Sub()
                                Try
                                    Threading.Thread.Sleep(Math.Max(0, Config.EmergencyLogInWarp_KickIn) * 1000)
                                    If WarpTo(Player.Id, Player.Forced_Playfield, 0, 0, 0, True, "Emergency warp") Then Player.Forced_Playfield = ""
                                Catch ex As Exception
                                    Log.Log_Exception(ex, "Emergency warp of player " & Player.Id, "Player_Edit")
                                End Try
                            End Sub)
        End Function
    End Module
End Namespace
