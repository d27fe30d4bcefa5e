' Handles the chat commands that begin with /CSW and lead players through a warp to another
' server. A bare /CSW opens a dialog listing the command syntax and every active destination the
' player may use. "/CSW name" runs a chain of checks: the destination exists and is ready, the
' player is allowed, the one-minute personal cooldown, the right playfield and the destination's
' own warp interval. It then lists the players and structures that would travel along, shows a
' yes/no dialog and records a pending CSW_Start command in Conversations. Any other text starting
' with /CSW goes to Check_WillWarp.
Partial Public Class ChatBot




    Public Sub CheckCSW(Chat As clsChat)

        If EnableChatBot = False Then Exit Sub

        ' The prefix test is case-insensitive because the text is upper-cased first, so "/csw" and
        ' "/Csw" both match.
        If UCase(Chat.Text).StartsWith("/CSW") Then

            Dim Temp_Chat As New clsChat
            Temp_Chat.DateT = Now
            Temp_Chat.Faction = "CSW"
            Temp_Chat.Name = "CSW"

            Dim Temp_Player As clsPlayer = Chat.Sender

            If Trim(UCase(Chat.Text)) = "/CSW" Or Trim(UCase(Chat.Text)) = "/CSW" Or Trim(UCase(Chat.Text)) = "/CSW" Then

                Dim ToSendText As New List(Of clsChatInfoMessage)

                ToSendText.Add(New clsChatInfoMessage(Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_Commands_Header), "", "", True))

                ToSendText.Add(New clsChatInfoMessage("/CSW n", Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_Commands_Destination), Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_Commands_Start_Description), False))
                ToSendText.Add(New clsChatInfoMessage("/CSWsl n", Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_Commands_Destination), Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_Commands_StartShipless_Description), False))

                For Each C As clsCrossServer_Config In CrossServer_Config_DataAccess.GetAll_s()

                    If C.IsActive Then

                        ' RestrictedTo is a semicolon-separated list of player IDs, and an empty
                        ' list means anyone may use it; with "12;45", player 45 sees the
                        ' destination and player 7 does not.
                        If C.RestrictedTo = "" OrElse Split(C.RestrictedTo, ";").Contains(CStr(Temp_Player.ID)) Then
                            ToSendText.Add(New clsChatInfoMessage("", "", C.Warp_Name & " >> " & C.PF_Out, False))
                        End If

                    End If

                Next

                Sys.TMD_Server.Player_ShowDialog_SinglePlayer(Temp_Player.Private_ID, clsChatInfoMessage.GetOutputMessagesFromList("/CSW", ToSendText), "CSW", "", "OK")

            ElseIf Trim(UCase(Chat.Text)).StartsWith("/CSW ") Then
                'Starts a new CSW

                Dim Ship_Less = UCase(Chat.Text).Contains("/SL")

                If Ship_Less Then
                    ' This changes Chat.Text itself, so the caller sees the upper-cased text with
                    ' "/SL" removed; the "/CSW " prefix is stripped next, and what is left is
                    ' looked up as the destination name.
                    Chat.Text = Replace(UCase(Chat.Text), "/SL", "")
                End If
                Dim CSW_Config As clsCrossServer_Config = CrossServer_Config_DataAccess.Find_Name_s(Replace(UCase(Chat.Text), "/CSW ", ""))

                If CSW_Config.IsEmpty Then
                    Temp_Chat.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_DestinationNotExisting)
                    SendChatToPlayer(Temp_Player, Temp_Chat, False, False)
                    Exit Sub
                End If

                If CSW_Config.IsReady = False Then
                    Temp_Chat.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_DestinationNotActive)
                    SendChatToPlayer(Temp_Player, Temp_Chat, False, False)
                    Exit Sub
                End If

                If CSW_Config.RestrictedTo <> "" Then
                    If Not Split(CSW_Config.RestrictedTo, ";").Contains(CStr(Temp_Player.ID)) Then
                        Temp_Chat.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_DestinationRestricted)
                        SendChatToPlayer(Temp_Player, Temp_Chat, False, False)
                        Exit Sub
                    End If
                End If

                ' Each player must wait one minute between warps; with Last_Warp at 12:00:00 and
                ' the time now 12:00:40, the check fails and the player is told to wait.
                If Temp_Player.Last_Warp.AddMinutes(1) > Now Then
                    ' The remaining ticks are put into a DateTime counted from DateTime.MinValue,
                    ' so 20 seconds left becomes 00:00:20 on the first day, and that value fills
                    ' the placeholder in the message.
                    Dim WaitTime As New DateTime((Temp_Player.Last_Warp.AddMinutes(1)).Ticks - Now.Ticks)
                    Temp_Chat.Text = String.Format(Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_NeedsWarmUp), WaitTime)
                    SendChatToPlayer(Temp_Player, Temp_Chat, False, False)
                    Exit Sub
                End If

                ' A warp can only start from the destination's outgoing playfield PF_Out; from
                ' anywhere else the player gets the wrong-orbit message naming that playfield.
                If Temp_Player.Playfield = CSW_Config.PF_Out Then

                    ' The destination also has its own interval: with WarpEverySeconds = 300 and
                    ' its Last_Warp at 12:00, a request at 12:03 gets the "already started" reply.
                    If CSW_Config.Last_Warp.AddSeconds(CSW_Config.WarpEverySeconds) < Now Then

                        Dim WarpWithOut As Boolean = False
                        ' Any pending conversation for this player is cleared before a new
                        ' CSW_Start command is registered at the end.
                        Conversations.Remove_Conversation(Temp_Player.ID)

                        'CSW InProgress

                        Sys.TMD_Server.GetCoordinatesAndWait(Temp_Player.Private_ID, Log.eTyp.Information)
                        ' Coordinates and structures are fetched and waited for before the
                        ' proximity searches below, which read player positions and structures.
                        Sys.TMD_Server.GetStructureUpdateAndWait(CSW_Config.PF_Out)


                        Temp_Chat.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_WarpStartQuestion)
                        SendChatToPlayer(Temp_Player, Temp_Chat, True, False)


                        WarpWithOut = False

                        'Check for other Players
                        Temp_Chat.Text = "Players On Board:"

                        Dim All_Players As New clsPlayer_Col

                        ' Only online players on the same playfield who also pass the
                        ' destination's restriction list are collected; they are the ones whose
                        ' nearby structures are checked next.
                        For Each P In Sys.DStore.Player_Col.Get_OnlineAndCloseBy(Temp_Player, 10000000, True, True)

                            If P.Playfield = Temp_Player.Playfield And P.Online Then

                                If CSW_Config.RestrictedTo = "" OrElse Split(CSW_Config.RestrictedTo, ";").Contains(CStr(P.ID)) Then

                                    WarpWithOut = True
                                    Temp_Chat.Text &= vbNewLine & " - " & P.Name

                                    All_Players.Add(P)
                                End If

                            End If

                        Next
                        If WarpWithOut Then SendChatToPlayer(Temp_Player, Temp_Chat, False, False)


                        'Check for Ships/Bases
                        Temp_Chat.Text = "Other Players Ships/Bases:"

                        WarpWithOut = False

                        ' Ships and bases near the collected players are listed; if none are
                        ' found, a normal warp stops here with the need-ship message, while a
                        ' shipless warp carries on.
                        For Each S In Structure_DataAccess.Get_ShipsNearby_s(All_Players, 10000000, False, True, True)
                            WarpWithOut = True

                            Temp_Chat.Text &= vbNewLine & " - [" & Sys.GetEnumDescription(S.Typ) & "] " & S.Name

                        Next
                        If WarpWithOut Then
                            SendChatToPlayer(Temp_Player, Temp_Chat, False, False)
                        Else
                            If Ship_Less = False Then
                                Temp_Chat.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_NeedShipToWarp)
                                SendChatToPlayer(Temp_Player, Temp_Chat, False, False)
                                Exit Sub
                            End If

                        End If


                        ' The translated question receives a newline as its {0} argument.
                        Dim Info As String = String.Format(Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_ReadyToWarpQuestion), System.Environment.NewLine)

                        Sys.TMD_Server.Player_ShowDialog_SinglePlayerCB_Yes_No(Temp_Player.Private_ID, Info)
                        ' The reply to the yes/no dialog is not handled here; this stores the warp
                        ' name and the command label ("/CSWSL" when shipless, else "/CSW") so the
                        ' pending CSW_Start can be carried out later.
                        Conversations.Add_Comand(Temp_Player, eChatBotDoComand.CSW_Start, CSW_Config.Warp_Name, IIf(Ship_Less, "/CSWSL", "/CSW"))

                    Else
                        Temp_Chat.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_AlreadyStarted)
                        SendChatToPlayer(Temp_Player, Temp_Chat, False, False)
                    End If

                Else

                    Temp_Chat.Text = String.Format(Sys.GetTranslation(eTranslation_Entry.Chatbot_CSW_WrongOrbit), CSW_Config.PF_Out)
                    SendChatToPlayer(Temp_Player, Temp_Chat, False, False)

                End If

            Else

                ' Any other text beginning with /CSW, without the space after it, is passed on to
                ' Check_WillWarp.
                Check_WillWarp(Chat, Temp_Player)

            End If


        End If


    End Sub


End Class
