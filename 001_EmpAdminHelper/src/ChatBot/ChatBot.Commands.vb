' Answers chat commands that players type when the chatbot is enabled, with a single If/ElseIf
' chain that tests the trimmed, lowercased text. Each branch checks config switches, player state,
' structure ownership and, for the heavier commands, CheckCanPlayerUseIntesiveCbComand. It then
' replies through Chatbot_Answer, shows a dialog through TMD_Server, shows a yes/no dialog and
' registers the pending command with Conversations, or passes the work to Doing. One reply object,
' Antwort, is built per message and shared by every branch. Branch order matters: an earlier
' StartsWith test takes every message it matches, and text that no branch matches goes to
' Chat_Answer.
Imports System.IO
Imports EmpAdminHelper.Sys

Partial Public Class ChatBot
    ''' <summary>
    ''' Entry point for one chat line. Chat.Sender becomes the acting player, and Player.Private_ID
    ''' addresses every dialog, so the sender must be resolved before this is called.
    ''' </summary>
    Public Sub CheckChatBot(Chat As clsChat)

        ' With the switch off the method returns without doing anything, and Chat_Answer is not
        ' reached either.
        If EnableChatBot Then
            ' This outer prefix test lowercases the text but does not trim it. A message with
            ' leading spaces therefore skips the whole chain, including the Chat_Answer fallback,
            ' while the inner tests do trim.
            If LCase(Chat.Text).StartsWith(Chr(47) & Chr(99)) Then

                ' One reply object is shared by every branch; each branch sets Text before calling
                ' Chatbot_Answer. The get-ship-here branch sets Text and sends twice in a row with
                ' this same object.
                Dim Antwort As New clsChat With {.DateT = Now, .Faction = Chr(45), .Name = Chr(45)}
                ' The sender's player record is used for identity (ID, Private_ID), state checks
                ' and updates such as LastCbDestroy and Home_Structure, which are written on this
                ' object.
                Dim Player = Chat.Sender

                ' Three exact forms open the help dialog. Trim and LCase run before the
                ' comparison, so surrounding spaces do not matter.
                If Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(122) Or Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) Or Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & "?" Then

                    ' Builds the help dialog row by row. Rows show in the order they are added,
                    ' and config switches decide which optional commands appear.
                    Dim Meldungen As New List(Of clsChatInfoMessage)
                    ' The configured server name is passed as the String.Format argument for the
                    ' literal. The last constructor argument is True on the heading rows and False
                    ' on the command rows.
                    Meldungen.Add(New clsChatInfoMessage(String.Format(Chr(67) & Chr(104) & Chr(97) & Chr(116) & Chr(98) & Chr(111) & Chr(116) & Chr(32) & Chr(105) & Chr(115) & Chr(32) & Chr(111) & Chr(112) & Chr(101) & Chr(114) & Chr(97) & Chr(116) & Chr(111) & Chr(114) & Chr(101) & Chr(100) & Chr(32) & Chr(98) & Chr(121) & Chr(32) & Chr(90) & Chr(97) & Chr(110) & Chr(100) & Chr(111) & Chr(114) & Chr(44) & Chr(32) & Chr(116) & Chr(104) & Chr(101) & Chr(32) & Chr(102) & Chr(111) & Chr(108) & Chr(108) & Chr(111) & Chr(119) & Chr(105) & Chr(110) & Chr(103) & Chr(32) & Chr(99) & Chr(111) & Chr(109) & Chr(109) & Chr(97) & Chr(110) & Chr(100) & Chr(115) & Chr(32) & Chr(97) & Chr(114) & Chr(101) & Chr(32) & Chr(97) & Chr(118) & Chr(97) & Chr(105) & Chr(108) & Chr(97) & Chr(98) & Chr(108) & Chr(101) & Chr(58), DStore.Config.Server_Name), "", "", True))
                    ' Second heading row, translated, with empty command and usage columns.
                    Meldungen.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_Header), "", "", True))
                    ' For command rows the first argument is the command text, the second a usage
                    ' sample (empty here) and the third the translated description.
                    Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(116), "", GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_Time_Description), False))

                    ' The reset entry is listed only when the same switch is on that the reset
                    ' branch further down checks before acting.
                    If DStore.Config.Chatbot_CB_Reset_Enabled Then
                        Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(114), "", GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_Reset_Description), False))
                    End If
                    '"/cs"
                    Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(115), "", GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_Survival_Description), False))

                    ' Listed only when the switch checked by the matching branch is on, so the
                    ' help never offers a command that would silently do nothing.
                    If DStore.Config.Activate_GetShipDown Then '/cgsd
                        Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(100), Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(100) & Chr(32) & Chr(91) & Chr(83) & Chr(116) & Chr(114) & Chr(117) & Chr(99) & Chr(116) & Chr(117) & Chr(114) & Chr(49) & Chr(33) & Chr(93), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_GetShipDown_Description), False))
                    End If

                    ' Same gating as above, using the switch that the get-ship-here branch checks.
                    If DStore.Config.Activate_GetShipHere Then
                        Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(104), Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(100) & Chr(32) & Chr(91) & Chr(83) & Chr(116) & Chr(114) & Chr(117) & Chr(99) & Chr(116) & Chr(117) & Chr(114) & Chr(49) & Chr(33) & Chr(93), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_GetShipHere_Description), False))
                    End If

                    ' When the go-to-ship feature is on, its description is formatted with the
                    ' cooldown in seconds. Otherwise a different description is listed, because
                    ' the branch still runs on PvE playfields that appear in a cross-server
                    ' config.
                    If DStore.Config.Activate_GoToShip Then
                        Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(103) & Chr(116) & Chr(115), Chr(47) & Chr(99) & Chr(103) & Chr(116) & Chr(115) & Chr(32) & Chr(91) & Chr(83) & Chr(116) & Chr(114) & Chr(117) & Chr(99) & Chr(116) & Chr(117) & Chr(114) & Chr(49) & Chr(33) & Chr(93), String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_GoToShip_Description), DStore.Config.CbGoToShip_DelayInSeconds), False))
                    Else
                        ' Alternative row for the switched-off case. It keeps the same command
                        ' text, so the command stays discoverable.
                        Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(103) & Chr(116) & Chr(115), Chr(47) & Chr(99) & Chr(103) & Chr(116) & Chr(115) & Chr(32) & Chr(91) & Chr(83) & Chr(116) & Chr(114) & Chr(117) & Chr(99) & Chr(116) & Chr(117) & Chr(114) & Chr(49) & Chr(33) & Chr(93), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_GoToShipCSW_Description), False))
                    End If
                    ' Warp rescue appears only when Activate_WarpRescue is set, matching the check
                    ' at the top of its branch.
                    If DStore.Config.Activate_WarpRescue Then
                        '/cwr ID
                        Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(119) & Chr(114), Chr(47) & Chr(99) & Chr(103) & Chr(116) & Chr(115) & Chr(32) & Chr(91) & Chr(83) & Chr(116) & Chr(114) & Chr(117) & Chr(99) & Chr(116) & Chr(117) & Chr(114) & Chr(49) & Chr(33) & Chr(93), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_WarpRescue_Description), False))
                    End If

                    ' The destroy command is always listed. The row after it has an empty command
                    ' column and carries the second half of the description, formatted with the
                    ' destroy cooldown.
                    Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(100) & Chr(101) & Chr(115) & Chr(116) & Chr(114), Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(100) & Chr(32) & Chr(91) & Chr(83) & Chr(116) & Chr(114) & Chr(117) & Chr(99) & Chr(116) & Chr(117) & Chr(114) & Chr(49) & Chr(33) & Chr(93), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_Destroy_Description), False))
                    ' Continuation row: empty first and second columns make it read as part of the
                    ' entry above.
                    Meldungen.Add(New clsChatInfoMessage("", "", String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_Destroy_Description2), DStore.Config.CbDestroy_DelayInSeconds), False))

                    ' The messaging commands below are listed without any config gate, matching
                    ' their branches, which also have none.
                    Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(119), Chr(47) & Chr(99) & Chr(116) & Chr(115) & Chr(32) & Chr(91) & Chr(77) & Chr(117) & Chr(115) & Chr(116) & Chr(101) & Chr(114) & Chr(112) & Chr(108) & Chr(97) & Chr(121) & Chr(101) & Chr(114) & Chr(32) & Chr(37) & Chr(64) & Chr(109) & Chr(121) & Chr(80) & Chr(108) & Chr(97) & Chr(121) & Chr(102) & Chr(105) & Chr(101) & Chr(108) & Chr(100) & Chr(64) & Chr(104) & Chr(101) & Chr(114) & Chr(101) & Chr(93), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_W_Description), False))
                    Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(102) & Chr(109), Chr(47) & Chr(99) & Chr(102) & Chr(109) & Chr(32) & Chr(91) & Chr(84) & Chr(101) & Chr(120) & Chr(116) & Chr(60) & Chr(33) & Chr(32) & Chr(124) & Chr(33) & Chr(32) & Chr(62) & Chr(93), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_FM_Description), False))

                    ' The two schedule commands take an optional day count, which their branches
                    ' parse and cap at 20.
                    Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(110) & Chr(119) & Chr(105) & Chr(112) & Chr(101), Chr(47) & Chr(99) & Chr(116), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_NextWipe_Description), False))
                    Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(119) & Chr(105) & Chr(112) & Chr(101), "", GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_Wipe_Description), False))
                    Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(110) & Chr(114), Chr(47) & Chr(99) & Chr(116), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_NextRestart_Description), False))


                    ' Offline-jobs toggle entry. Its branch flips a flag on every use.
                    Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(115) & Chr(106), "", GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_StartJobs_Description), False))

                    ' Set-home and go-home share the Activate_CBGoHome switch, so they appear or
                    ' disappear together.
                    If DStore.Config.Activate_CBGoHome Then
                        Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(115) & Chr(104), Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(100) & Chr(32) & Chr(91) & Chr(83) & Chr(116) & Chr(114) & Chr(117) & Chr(99) & Chr(116) & Chr(117) & Chr(114) & Chr(49) & Chr(33) & Chr(93), GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_SetHome_Description), False))
                    End If

                    If DStore.Config.Activate_CBGoHome Then
                        Meldungen.Add(New clsChatInfoMessage(Chr(47) & Chr(99) & Chr(103) & Chr(104), "", GetTranslation(eTranslation_Entry.Chatbot_CB_Commands_GoHome_Description), False))
                    End If

                    ' Server-defined extra commands from DStore.ChatBotOption_Col are appended
                    ' after the built-ins. Only entries with Active set are listed, and each gets
                    ' an empty usage column.
                    For Each Eintrag In DStore.ChatBotOption_Col
                        If Eintrag.Active Then
                            Meldungen.Add(New clsChatInfoMessage(Eintrag.Comand, "", Eintrag.Info, False))
                        End If
                    Next

                    ' The assembled rows are turned into dialog text with a title literal and
                    ' shown only to the sender.
                    TMD_Server.Player_ShowDialog_SinglePlayer(Player.Private_ID, clsChatInfoMessage.GetOutputMessagesFromList(Chr(47) & Chr(99) & Chr(122), Meldungen))

                ElseIf Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(97) Then

                    ' A cancel is offered only when commands are queued. The player's previous
                    ' conversation is removed first, so a stale yes/no dialog cannot be answered
                    ' against the new Cancel command.
                    If Player.Chatbot_TodoList.Count > 0 Then
                        Conversations.Remove_Conversation(Player.ID)
                        ' The question is formatted with the number of queued commands. Example:
                        ' three queued entries put 3 into the translated text.
                        TMD_Server.Player_ShowDialog_SinglePlayerCB_Yes_No(Player.Private_ID, String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_Cancel_Question), Player.Chatbot_TodoList.Count))
                        ' Cancel is registered after the dialog is shown. The player's answer is
                        ' handled later through Conversations, not here.
                        Conversations.Add_Comand(Player, eChatBotDoComand.Cancel, "", "")
                    Else
                        ' An empty queue gets a plain reply instead of a dialog.
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_Cancel_NoCommands)
                        Chatbot_Answer(Player, Antwort, False, False)
                    End If

                ElseIf Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(116) Then
                    '/ct
                    Antwort.Text = Chr(84) & Chr(105) & Chr(109) & Chr(101) & Chr(58) & Chr(32) & Now.ToString(Chr(72) & Chr(111) & Chr(117) & Chr(114) & Chr(58) & Chr(32) & Chr(37) & Chr(109) & Chr(32) & Chr(68) & Chr(100) & Chr(46), System.Globalization.CultureInfo.InvariantCulture)


                    ' The time text set above is formatted with InvariantCulture, so it does not
                    ' depend on the server's regional settings.
                    Chatbot_Answer(Player, Antwort, False, False)

                ElseIf Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(105) Then
                    '/ci

                    Dim Antworten As New List(Of clsChatInfoMessage)
                    ' Builds an info dialog about the sender: heading, start date, playtime, last
                    ' reset, private ID and two structure counts.
                    Antworten.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_Info_Header), "", "", True))
                    ' Creation and Letzte_Reset go through the same date pattern literal, so both
                    ' rows look alike.
                    Antworten.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_Info_Startdate), "", Format(Player.Creation, Chr(68) & Chr(100) & Chr(46) & Chr(32) & Chr(77) & Chr(77) & Chr(46) & Chr(32) & Chr(121) & Chr(121) & Chr(121) & Chr(121)), False))
                    ' Playtime_Hours is concatenated with a suffix literal and no number
                    ' formatting.
                    Antworten.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_Info_Playtime), "", Player.Playtime_Hours & Chr(32) & Chr(72), False))
                    Antworten.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_Info_LastReset), "", Format(Player.Letzte_Reset, Chr(68) & Chr(100) & Chr(46) & Chr(32) & Chr(77) & Chr(77) & Chr(46) & Chr(32) & Chr(121) & Chr(121) & Chr(121) & Chr(121)), False))
                    ' Shows Private_ID, the ID other branches use for whisper lookup and dialog
                    ' addressing, not Player.ID.
                    Antworten.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_Info_PlayerID), "", Player.Private_ID, False))
                    ' Both counts come from Get_PlayerStructures_Count_s on a temporary player
                    ' copy. Only the second argument differs: False here, True on the next row for
                    ' the playfield-limited count.
                    Antworten.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_Info_Structrues), "", Structure_DataAccess.Get_PlayerStructures_Count_s(Player.ToPlayerTemp, False, False, False), False))
                    Antworten.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_Info_StructruesPlayfield), "", Structure_DataAccess.Get_PlayerStructures_Count_s(Player.ToPlayerTemp, True, False, False), False))
                    ' Unlike the help dialog, no title literal is passed, so an empty string is
                    ' used.
                    TMD_Server.Player_ShowDialog_SinglePlayer(Player.Private_ID, clsChatInfoMessage.GetOutputMessagesFromList("", Antworten))
                ElseIf Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(113) Then
                    '/cq
                    If Player.Chatbot_TodoList.Count = 0 Then
                        ' The queue listing replies with True as the third Chatbot_Answer
                        ' argument, unlike most other replies here.
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_CQUE_Empty)
                        Chatbot_Answer(Player, Antwort, True, False)
                    Else
                        ' Builds one line per queued command from its enum description. Line feeds
                        ' inside a description are replaced with a separator literal, so each
                        ' command takes exactly one line.
                        Dim Todo_Text As String = ""

                        For Each Eintrag In Player.Chatbot_TodoList
                            ' Example: two queued commands give "descA" & LF & "descB" & LF, where
                            ' any LF inside a description has already been replaced.
                            Todo_Text = Todo_Text & Replace(GetEnumDescription(Eintrag.Comand), Chr(10), Chr(58) & Chr(32)) & Chr(10)
                        Next

                        ' The translated header is joined directly to the list with no separator,
                        ' so any spacing must come from the translation.
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_CQUE_YourList) & Todo_Text
                        Chatbot_Answer(Player, Antwort, True, False)
                    End If

                ElseIf Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(115) & Chr(106) Then
                    '/cjs
                    Player.Last_Activity = Now
                    ' Each use flips the flag, so sending the command twice returns to the
                    ' original state. Last_Activity is refreshed first.
                    Player.Start_Offline_Jobs = Not Player.Start_Offline_Jobs

                    ' The reply is chosen from the new value after the flip.
                    If Player.Start_Offline_Jobs Then
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_STARTJOBS_OpenJobs)
                    Else
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_STARTJOBS_OfflineJobs)
                    End If

                    ' The toggled value lives on the player object; nothing here saves it.
                    Chatbot_Answer(Player, Antwort, False, False)

                ElseIf Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(115) Then
                    '/cs

                    Doing(Player, eChatBotDoComand.CB_Start, False, "", "")

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(110) & Chr(119)) Then
                    '/cnw
                    If CheckCanPlayerUseIntesiveCbComand(Player, Antwort, 0) Then
                        ' Everything except the optional day count is removed by replacing the
                        ' prefix in the lowercased text and trimming. An empty or non-numeric
                        ' remainder falls back to 3 days.
                        Dim Days_Text As String = Trim(Replace(LCase(Chat.Text), Chr(47) & Chr(99) & Chr(110) & Chr(119), ""))
                        Dim Days As Integer = 0

                        If Days_Text <> "" Then
                            If IsNumeric(Days_Text) Then
                                ' Val returns a Double that is narrowed to Integer on assignment.
                                ' Example: "2.6" becomes 3, and "-1" stays -1, which keeps only
                                ' runs scheduled before yesterday.
                                Days = Val(Days_Text)
                            Else
                                Days = 3
                            End If
                        Else
                            Days = 3
                        End If

                        ' Any count above 20 becomes 0, which turns the date filter off entirely.
                        ' Example: "25" lists every upcoming wipe and reports 0 days in the info
                        ' row.
                        If Days > 20 Then Days = 0
                        ' Wipe schedule entries come from the timetable collection and are sorted
                        ' by NextRun below, soonest first.
                        Dim NextWipes = DStore.Timetable_Col.GetNextWipes

                        Dim Meldungen As New List(Of clsChatInfoMessage)
                        Meldungen.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_NextWipes_Title), "", "", True))

                        ' Ascending NextRun order means the dialog rows read chronologically.
                        For Each Eintrag In NextWipes.OrderBy(Function(x) x.NextRun)

                            If Days <> 0 Then
                                ' Skips entries at or after now plus Days. Example: with Days = 3,
                                ' a wipe in 2 days is shown, and one in exactly 3 days or later is
                                ' skipped.
                                If Now.AddDays(Days) <= Eintrag.NextRun Then Continue For
                            End If
                            ' Each row shows the run time string and the parameter list.
                            ' AddNewLineEveryFewPoints breaks the list every 5 items and the line
                            ' feeds are then turned into a separator literal, so the list stays on
                            ' one row.
                            Meldungen.Add(New clsChatInfoMessage("", "", String.Format(Chr(37) & Chr(32) & Chr(97) & Chr(109) & Chr(32) & Chr(60) & Chr(97) & Chr(60) & Chr(115) & Chr(116) & Chr(114) & Chr(111) & Chr(110) & Chr(103) & Chr(62) & Chr(37), Eintrag.Durchführung_Um_Str_Plus5Minutes, Replace(clsChatInfoMessage.AddNewLineEveryFewPoints(Eintrag.Parameter, 5), Chr(10), Chr(44) & Chr(32))), False))

                        Next

                        ' The title row is added before the loop, so the count is at least 1 here
                        ' and the dialog appears even when no wipe passes the filter.
                        If Meldungen.Count > 0 Then
                            ' A closing heading row reports the day window that was used, 0 when
                            ' the filter was off.
                            Meldungen.Add(New clsChatInfoMessage(String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_NextWipes_InfoDays), Days), "", "", True))
                            ' The dialog is shown with the translated title as its caption.
                            TMD_Server.Player_ShowDialog_SinglePlayer(Player.Private_ID, clsChatInfoMessage.GetOutputMessagesFromList("", Meldungen), , "", GetTranslation(eTranslation_Entry.Chatbot_CB_NextWipes_Title))
                        End If
                    End If

                ElseIf Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(110) & Chr(115) Then
                    '/cns
                    If CheckCanPlayerUseIntesiveCbComand(Player, Antwort, 0) Then
                        ' Predicts when each of the player's structures will be wiped
                        ' automatically. Zeitpunkt is taken once, so every deadline is measured
                        ' from the same instant.
                        Dim Playfields = Playfield_DataAccess.GetAutoStructWipe_Playfields_s
                        Dim Structures = Structure_DataAccess.Get_PlayerStructures_s(Player.ToPlayerTemp, True)
                        Dim Zeitpunkt = Now
                        Dim Deadlines As New List(Of clsStructure_Deadline)
                        Dim Antworten As New List(Of clsChatInfoMessage)

                        For Each [Structure] In Structures
                            ' Deleted structures are skipped and get no deadline row.
                            If [Structure].Deleted Then Continue For

                            'noch in TICKS
                            Dim Deadline_Ticks_Min As Long = 0
                            ' Per-playfield rules apply only when the structure's playfield is
                            ' among those returned for auto structure wipe. Other structures can
                            ' only get a deadline from the global WipeTime rule below.
                            Dim Playfield = Playfields.FirstOrDefault(Function(x) x.Name = [Structure].Playfield)

                            If Playfield IsNot Nothing Then
                                ' Rule 1: a fixed lifetime counted from Created_Date. Ticks_Left
                                ' is creation plus the hours, minus now.
                                If Playfield.WipeStructureAfterHours > 0 Then

                                    Dim Ticks_Left As Long = [Structure].Created_Date.AddHours(Playfield.WipeStructureAfterHours).Ticks - Zeitpunkt.Ticks

                                    ' An overdue deadline is clamped to 1 tick instead of 0,
                                    ' because 0 means no rule applies. This way overdue structures
                                    ' are still listed, and they show up as imminent.
                                    If Ticks_Left <= 0 Then Ticks_Left = 1

                                    ' Keeps the smallest remaining time across all rules. Example:
                                    ' 30 h by age and 5 h by not being visited gives 5 h.
                                    If Deadline_Ticks_Min <= 0 Or Ticks_Left < Deadline_Ticks_Min Then
                                        Deadline_Ticks_Min = Ticks_Left
                                    End If
                                End If

                                ' Rule 2: counts from LastVisited, so visiting the structure
                                ' pushes this deadline back.
                                If Playfield.WipeStructureAfterNotTouchHours > 0 Then

                                    Dim Ticks_Left As Long = [Structure].LastVisited.AddHours(Playfield.WipeStructureAfterNotTouchHours).Ticks - Zeitpunkt.Ticks

                                    If Ticks_Left <= 0 Then Ticks_Left = 1

                                    If Deadline_Ticks_Min <= 0 Or Ticks_Left < Deadline_Ticks_Min Then
                                        Deadline_Ticks_Min = Ticks_Left
                                    End If
                                End If

                                ' Rule 3: counts from the structure's Last_Warp, using the
                                ' playfield's hours-on-playfield limit.
                                If Playfield.WipeAfterHoursOnPlayfield > 0 Then
                                    Dim Ticks_Left As Long = [Structure].Last_Warp.AddHours(Playfield.WipeAfterHoursOnPlayfield).Ticks - Zeitpunkt.Ticks

                                    If Ticks_Left <= 0 Then Ticks_Left = 1

                                    If Deadline_Ticks_Min <= 0 Or Ticks_Left < Deadline_Ticks_Min Then
                                        Deadline_Ticks_Min = Ticks_Left
                                    End If
                                End If
                            End If

                            ' The game-wide WipeTime applies to every structure, also counted from
                            ' LastVisited, whether or not a playfield rule matched.
                            If DStore.GameOptions.GameConfig.WipeTime > 0 Then
                                Dim Ticks_Left As Long = [Structure].LastVisited.AddHours(DStore.GameOptions.GameConfig.WipeTime).Ticks - Zeitpunkt.Ticks

                                If Ticks_Left <= 0 Then Ticks_Left = 1

                                If Deadline_Ticks_Min <= 0 Or Ticks_Left < Deadline_Ticks_Min Then
                                    Deadline_Ticks_Min = Ticks_Left
                                End If
                            End If

                            ' A structure gets a row only if at least one rule gave it a deadline;
                            ' 0 here means none did.
                            If Deadline_Ticks_Min <> 0 Then
                                Deadlines.Add(New clsStructure_Deadline With {.Struct = [Structure], .DeadlineTicks = Deadline_Ticks_Min})
                            End If
                        Next

                        ' Soonest deadline first.
                        For Each Eintrag In Deadlines.OrderBy(Function(x) x.DeadlineTicks)
                            ' The remaining ticks are read as a DateTime counted from year 1, so
                            ' Day - 1, Hour and Minute give the parts. Example: 1 day 5 h 30 min
                            ' gives 0001-01-02 05:30, so Day - 1 = 1 and Hour = 5.
                            Dim Time_Left As New DateTime(Eintrag.DeadlineTicks)

                            ' Under one day and under one hour: zero minutes (including the 1-tick
                            ' overdue case) reports imminent deletion. Otherwise minutes are
                            ' reported; 45 minutes left gives Minute = 45.
                            If Time_Left.Day - 1 = 0 Then
                                If Time_Left.Hour = 0 Then
                                    If Time_Left.Minute = 0 Then
                                        Antworten.Add(New clsChatInfoMessage("", "", String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_NextStructureWipes_DeletionImminent), Eintrag.Struct.Playfield, Eintrag.Struct.Name, Eintrag.Struct.ID), False))
                                        Continue For
                                    End If

                                    Antworten.Add(New clsChatInfoMessage("", "", String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_NextStructureWipes_MinutesLeft), Eintrag.Struct.Playfield, Time_Left.Minute, Eintrag.Struct.Name, Eintrag.Struct.ID), False))
                                    Continue For
                                End If

                            End If

                            ' Everything else reports days and hours. Example: 5 h 10 min left
                            ' gives 0 days and 5 hours, because Hour is not 0.
                            Antworten.Add(New clsChatInfoMessage("", "", String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_NextStructureWipes_DaysLeft), Eintrag.Struct.Playfield, Time_Left.Day - 1, Time_Left.Hour, Eintrag.Struct.Name, Eintrag.Struct.ID), False))
                        Next

                        ' The dialog is shown with the translated title, both when rows exist and
                        ' when there are none.
                        If Antworten.Count > 0 Then
                            TMD_Server.Player_ShowDialog_SinglePlayer(Player.Private_ID, clsChatInfoMessage.GetOutputMessagesFromList("", Antworten), , "", GetTranslation(eTranslation_Entry.Chatbot_CB_NextStructureWipes_Title))
                        Else
                            ' With no deadlines, a single fixed literal row is shown instead of an
                            ' empty dialog.
                            Antworten.Add(New clsChatInfoMessage("", "", Chr(78) & Chr(111) & Chr(116) & Chr(104) & Chr(105) & Chr(110) & Chr(103) & Chr(32) & Chr(119) & Chr(105) & Chr(108) & Chr(108) & Chr(32) & Chr(98) & Chr(101) & Chr(32) & Chr(100) & Chr(101) & Chr(108) & Chr(101) & Chr(116) & Chr(101) & Chr(100) & Chr(46), False))
                            TMD_Server.Player_ShowDialog_SinglePlayer(Player.Private_ID, clsChatInfoMessage.GetOutputMessagesFromList("", Antworten), , "", GetTranslation(eTranslation_Entry.Chatbot_CB_NextStructureWipes_Title))
                        End If
                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(110) & Chr(114)) Then
                    '/cnr
                    If CheckCanPlayerUseIntesiveCbComand(Player, Antwort, 0) Then
                        ' Parsed like the wipe schedule above: an empty or non-numeric count
                        ' becomes 3, and anything above 20 becomes 0, meaning no filter.
                        Dim Days_Text As String = Trim(Replace(LCase(Chat.Text), Chr(47) & Chr(99) & Chr(110) & Chr(114), ""))
                        Dim Days As Integer = 0

                        If Days_Text <> "" Then
                            If IsNumeric(Days_Text) Then
                                Days = Val(Days_Text)
                            Else
                                Days = 3
                            End If
                        Else
                            Days = 3
                        End If

                        If Days > 20 Then Days = 0
                        ' Restart entries come from the timetable collection. The variable name is
                        ' reused from the wipe branch but holds restarts.
                        Dim NextWipes = DStore.Timetable_Col.GetNextRestarts

                        Dim Meldungen As New List(Of clsChatInfoMessage)
                        Meldungen.Add(New clsChatInfoMessage(GetTranslation(eTranslation_Entry.Chatbot_CB_NextRestarts_Title), "", "", True))

                        For Each Eintrag In NextWipes.OrderBy(Function(x) x.NextRun)

                            If Days <> 0 Then
                                If Now.AddDays(Days) <= Eintrag.NextRun Then Continue For
                            End If
                            ' Restart rows carry only the run time string, with no parameter list.
                            Meldungen.Add(New clsChatInfoMessage("", "", String.Format(Chr(95) & Chr(32) & Chr(97) & Chr(109) & Chr(32) & Chr(60) & Chr(97) & Chr(60) & Chr(115) & Chr(116) & Chr(114) & Chr(111) & Chr(110) & Chr(103) & Chr(62) & Chr(37), Eintrag.Durchführung_Um_Str_Plus5Minutes), False))
                        Next

                        ' As in the wipe listing, the title row guarantees a non-zero count, so
                        ' the dialog always opens.
                        If Meldungen.Count > 0 Then
                            Meldungen.Add(New clsChatInfoMessage(String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_NextRestarts_Info), Days), "", "", True))
                            TMD_Server.Player_ShowDialog_SinglePlayer(Player.Private_ID, clsChatInfoMessage.GetOutputMessagesFromList("", Meldungen), , "", GetTranslation(eTranslation_Entry.Chatbot_CB_NextRestarts_Title))
                        End If
                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(119) & Chr(32)) Then
                    '/cw <name> <mesage>
                    Dim Info = Split(Replace(Chat.Text, Chr(47) & Chr(99) & Chr(119) & Chr(32), "", , , CompareMethod.Text), Chr(32), 2)

                    ' A target and a message are required; Info(1) is the whole message after
                    ' the target.
                    If Info.Count < 2 Then
                        ' A missing message part gets the generic command error reply.
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_Command_Error)
                        Chatbot_Answer(Player, Antwort, False, False)
                    Else
                        ' A numeric target is looked up by private ID, and anything else by name.
                        ' Unique starts True and is checked after the lookup.
                        Dim OChatPlayer As clsPlayer = Nothing
                        Dim Unique As Boolean = True
                        If IsNumeric(Info(0)) Then
                            ' CInt converts the numeric text before the Private_ID lookup.
                            OChatPlayer = DStore.Player_Col.Find_PrivateID(CInt(Info(0)))
                        Else
                            ' Name lookup through Find_UniqueName, which can report an ambiguous
                            ' name through Unique.
                            OChatPlayer = DStore.Player_Col.Find_UniqueName(Info(0), Unique, True, True)
                        End If

                        ' Ambiguity is checked before not-found, so an ambiguous name never
                        ' reports the player as offline.
                        If Unique = False Then
                            Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_W_PlayernameNotUnique)
                            Chatbot_Answer(Player, Antwort, False, False)
                            Exit Sub
                        ElseIf OChatPlayer Is Nothing OrElse OChatPlayer.ID = 0 Then
                            Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_W_PlayerNotOnline)
                            Chatbot_Answer(Player, Antwort, False, False)
                            Exit Sub
                        End If

                        ' Only the target receives the message, prefixed with the translated
                        ' sender label and the sender's name. No confirmation goes back to the
                        ' sender.
                        Telnet_Con.Chat(OChatPlayer, GetTranslation(eTranslation_Entry.Chatbot_CB_W_From) & Chr(58) & Chr(32) & Player.Name & Chr(32) & Chr(40) & Info(1), , False, eIngameMessagePrio.chatMessage, False)
                    End If


                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(102) & Chr(109) & Chr(32)) Then
                    '/cfm
                    Dim Info = Replace(Chat.Text, Chr(47) & Chr(99) & Chr(102) & Chr(109) & Chr(32), "", , , CompareMethod.Text)

                    ' An empty message after the prefix is ignored without any reply.
                    If Info <> "" Then
                        ' Faction_ID 0 means the player has no faction; they get a hint instead.
                        If Player.Faction_ID = 0 Then
                            Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_FM_UseFactionChat)
                            Chatbot_Answer(Player, Antwort, True, False)
                        Else
                            ' The message text goes to Doing as the first string argument for a
                            ' faction chat.
                            Doing(Player, eChatBotDoComand.Faction_Chat, False, Info, "")
                        End If
                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(102) & Chr(119) & Chr(32)) Then
                    '/cfw <faction> <message>
                    Dim Info = Split(Replace(Chat.Text, Chr(47) & Chr(99) & Chr(102) & Chr(119) & Chr(32), "", , , CompareMethod.Text), Chr(32), 2)
                    ' The faction abbreviation and a message are required; as with whispers,
                    ' Info(1) is the whole message.
                    If Info.Count < 2 Then
                        ' Without both an abbreviation and a message, an error is replied and the
                        ' branch exits.
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_Command_Error)
                        Chatbot_Answer(Player, Antwort, False, False)

                        Exit Sub
                    End If

                    ' The faction is looked up by abbreviation; an unknown one comes back empty
                    ' rather than Nothing, as the IsEmpty check shows.
                    Dim OFaction = Faction_DataAccess.Find_Abrev_s(Info(0))

                    If OFaction.IsEmpty Then
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_FW_FactionUnknown)
                        Chatbot_Answer(Player, Antwort, True, False)
                    Else
                        ' Doing gets the abbreviation and the message separately.
                        Doing(Player, eChatBotDoComand.Faction_Whisper, False, Info(0), Info(1))
                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(114)) Or Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(114) & Chr(115)) Then
                    '/cr /crs

                    Conversations.Remove_Conversation(Player.ID)

                    ' The conversation above is removed even when reset is disabled, and a
                    ' disabled reset sends no reply at all.
                    If DStore.Config.Chatbot_CB_Reset_Enabled Then
                        ' A reset is refused while the player is in a faction.
                        If Player.Faction_ID <> 0 Then
                            Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_Reset_LeaveFactionFirst)
                            Chatbot_Answer(Player, Antwort, True, False)
                        Else

                            ' CanRestart gates the reset. When it is False, the reply gives
                            ' HoursTillNextRestart.
                            If Player.CanRestart Then
                                ' Yes/no first, then Reset is registered as the pending command,
                                ' the same order as for cancel.
                                TMD_Server.Player_ShowDialog_SinglePlayerCB_Yes_No(Player.Private_ID, GetTranslation(eTranslation_Entry.Chatbot_CB_Reset_OkQuestion))
                                Conversations.Add_Comand(Player, eChatBotDoComand.Reset, "", "")
                            Else
                                ' The wait time comes from the player object and is formatted into
                                ' the translation.
                                Antwort.Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_Reset_YouNeedtoWait), Player.HoursTillNextRestart)
                                Chatbot_Answer(Player, Antwort, False, False)
                            End If
                        End If

                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(100)) Then
                    '/cgsd
                    If DStore.Config.Activate_GetShipDown Then
                        ' The intensive-command check runs only when the feature is switched on.
                        If CheckCanPlayerUseIntesiveCbComand(Player, Antwort, 0) Then
                            ' Removes the prefix from the lowercased text and trims, leaving the
                            ' structure ID.
                            Dim Num = Trim(Replace(LCase(Chat.Text), Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(100), "", , , CompareMethod.Binary))

                            If IsNumeric(Num) Then
                                ' Requests the structure's coordinates and waits before the entity
                                ' is read, so the proximity check uses what the server just
                                ' returned.
                                TMD_Server.GetCoordinatesAndWait(CInt(Long.Parse(Num)), Log.eTyp.Information)
                                Dim Struct = Structure_DataAccess.GetEntity_s(Long.Parse(Num))

                                ' Needs the same playfield, a CV or SV type, and ownership by the
                                ' player. If any of these fails, nothing is replied.
                                If Struct.Playfield = Player.Playfield And (Struct.Typ = eStruct_Type.CV Or Struct.Typ = eStruct_Type.SV) And Struct.BelongsTo(Player) Then
                                    ' The player must be within 30 units of the ship on both the
                                    ' NS and EW axes. Example: player NS 100, ship NS 135 gives
                                    ' -35, so the player gets instructions with the ship's EW and
                                    ' NS.
                                    If Player.Coordinates.NS - Struct.Coordinates.NS > 30 Or Player.Coordinates.NS - Struct.Coordinates.NS < -30 Or Player.Coordinates.EW - Struct.Coordinates.EW > 30 Or Player.Coordinates.EW - Struct.Coordinates.EW < -30 Then
                                        Antwort.Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_GetShipDownInstructions), Struct.Coordinates.EW, Struct.Coordinates.NS)
                                        Chatbot_Answer(Player, Antwort, False, False)
                                    Else
                                        ' Close enough: the ID text is passed to Doing as the
                                        ' ship-down command.
                                        Doing(Player, eChatBotDoComand.Get_Ship_Down, False, Num, "")
                                    End If

                                End If
                            End If
                        End If

                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(115) & Chr(104)) Then
                    '/csh

                    If CheckCanPlayerUseIntesiveCbComand(Player, Antwort, 0) Then
                        ' Here the intensive check runs before the feature switch, unlike the
                        ' other gated branches.
                        If DStore.Config.Activate_CBGoHome Then
                            ' The structure ID is taken from the text after the prefix.
                            Dim Num = Trim(Replace(LCase(Chat.Text), Chr(47) & Chr(99) & Chr(115) & Chr(104), "", , , CompareMethod.Binary))

                            If IsNumeric(Num) Then
                                ' Nothing happens while the player is on an event playfield.
                                If Playfield_DataAccess.Find_Name_s(Player.Playfield).IsEventPlayfield = False Then
                                    TMD_Server.GetCoordinatesAndWait(CInt(Long.Parse(Num)), Log.eTyp.Information)
                                    Dim Struct = Structure_DataAccess.GetEntity_s(Long.Parse(Num))
                                    ' The playfield is looked up from the structure's location,
                                    ' not the player's, for the starter check.
                                    Dim Playfield = Playfield_DataAccess.Find_Name_s(Struct.Playfield)

                                    ' Homes cannot be set on a starter planet.
                                    If Playfield.StarterPlanet Then
                                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_SetHome_NotOnStarter)
                                        Chatbot_Answer(Player, Antwort, False, False)
                                    ElseIf Struct.Playfield <> Player.Playfield Then
                                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_SetHome_SamePlayfield)
                                        Chatbot_Answer(Player, Antwort, False, False)
                                    Else
                                        ' Only an active, non-empty Base or CV owned by the player
                                        ' can become home.
                                        If Not Struct.IsEmpty And Struct.Aktiv Then
                                            If Struct.Typ = eStruct_Type.Base Or Struct.Typ = eStruct_Type.CV Then
                                                If Struct.BelongsTo(Player) Then
                                                    ' Home_Structure is updated and then ExChangePlayer
                                                    ' is called before replying.
                                                    Player.Home_Structure = Struct.ID
                                                    ExChangePlayer(Player)

                                                    Antwort.Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_SetHome_Completed), Struct.Name, Struct.ID)
                                                    Chatbot_Answer(Player, Antwort, False, False)
                                                    Exit Sub
                                                End If
                                            End If
                                        End If

                                        ' Every failed check inside this block ends here with the
                                        ' same failure reply.
                                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_SetGoHome_Fail)
                                        Chatbot_Answer(Player, Antwort, False, False)
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(103) & Chr(104) Then
                    '/cgh
                    If DStore.Config.Activate_CBGoHome Then
                        ' Go-home has the same event-playfield restriction as set-home.
                        If CheckCanPlayerUseIntesiveCbComand(Player, Antwort, 0) Then
                            If Playfield_DataAccess.Find_Name_s(Player.Playfield).IsEventPlayfield = False Then
                                ' 0 means no home has been set.
                                If Player.Home_Structure = 0 Then
                                    Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_GoHome_NotSet)
                                    Chatbot_Answer(Player, Antwort, False, False)
                                Else
                                    ' Go-home is allowed only within two minutes of the last
                                    ' death. Example: a death 90 seconds ago passes, and one 3
                                    ' minutes ago gets the two-minute reply.
                                    If Player.Last_Death.AddMinutes(2) < Now Then
                                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_GoHome_2MinAfterdeath)
                                        Chatbot_Answer(Player, Antwort, False, False)
                                    Else
                                        ' Refreshes the home structure's coordinates before
                                        ' reading it, as set-home does.
                                        TMD_Server.GetCoordinatesAndWait(CInt(Player.Home_Structure), Log.eTyp.Information)
                                        Dim Struct = Structure_DataAccess.GetEntity_s(Player.Home_Structure)
                                        Dim Playfield = Playfield_DataAccess.Find_Name_s(Struct.Playfield)

                                        ' A home that is now on a starter planet is refused.
                                        If Playfield.StarterPlanet Then
                                            Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_GoHome_NotOnStarter)
                                            Chatbot_Answer(Player, Antwort, False, False)
                                        Else
                                            ' Rechecks the same conditions as set-home, because
                                            ' the structure may have changed since it was saved.
                                            If Not Struct.IsEmpty And Struct.Aktiv Then
                                                If Struct.Typ = eStruct_Type.Base Or Struct.Typ = eStruct_Type.CV Then
                                                    If Struct.BelongsTo(Player) Then
                                                        ' All checks passed: the go-home command goes to
                                                        ' Doing.
                                                        Doing(Player, eChatBotDoComand.CB_GoHome, False, "", "")
                                                        Exit Sub
                                                    End If
                                                End If
                                            End If

                                            ' If the home no longer qualifies, the player is told
                                            ' and Home_Structure is cleared on the player object,
                                            ' so the next attempt reports that no home is set.
                                            Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_SetGoHome_Fail)
                                            Chatbot_Answer(Player, Antwort, False, False)
                                            Player.Home_Structure = 0
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(104)) Then
                    '/cgsh
                    If DStore.Config.Activate_GetShipHere Then
                        ' The intensive check runs after the feature switch.
                        If CheckCanPlayerUseIntesiveCbComand(Player, Antwort, 0) Then
                            Dim Num = Trim(Replace(LCase(Chat.Text), Chr(47) & Chr(99) & Chr(103) & Chr(115) & Chr(104), "", , , CompareMethod.Binary))

                            ' A non-numeric ID makes the branch do nothing.
                            If IsNumeric(Num) Then
                                TMD_Server.GetCoordinatesAndWait(CInt(Long.Parse(Num)), Log.eTyp.Information)

                                Dim Struct = Structure_DataAccess.GetEntity_s(Long.Parse(Num))

                                ' An empty entity after the coordinate refresh gets a wait reply
                                ' instead of a failure.
                                If Struct.IsEmpty Then
                                    Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_GetShipHere_Wait)
                                    Chatbot_Answer(Player, Antwort, False, False)
                                ElseIf Struct.Playfield = Player.Playfield And (Struct.Typ = eStruct_Type.CV Or Struct.Typ = eStruct_Type.SV Or Struct.Typ = eStruct_Type.Hover) And Struct.BelongsTo(Player) Then
                                    Dim Playfield = Playfield_DataAccess.Find_Name_s(Player.Playfield)
                                    ' Both branches below assign MaxRange, so the range always
                                    ' comes from the PvE or PvP config value.
                                    Dim MaxRange As Integer = 200

                                    If Playfield.IsPVE Then
                                        MaxRange = DStore.Config.GetShipHere_MaxRange_PvE
                                    Else
                                        MaxRange = DStore.Config.GetShipHere_MaxRange_PvP
                                    End If

                                    If Playfield.IsPlanet = False Then
                                        ' Off-planet the range is multiplied. Example: a PvE range
                                        ' of 150 with a multiplier of 2 gives 300.
                                        MaxRange *= DStore.Config.GetShipHere_MaxRangeOrbit_Multiplier
                                    End If

                                    ' Too far away: the reply gives the allowed range and the
                                    ' ship's coordinates.
                                    If clsCoordinates.Get_Distance(Player.Coordinates, Struct.Coordinates) > MaxRange Then
                                        Antwort.Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_GetShipHere_GetCloser), MaxRange, Struct.Coordinates.ToText)
                                        Chatbot_Answer(Player, Antwort, False, False)
                                    Else
                                        Dim Text As String = ""

                                        ' Collects enemy structures within 100 units of the
                                        ' player, appending each name with its distance.
                                        For Each EnemyFound In Structure_DataAccess.Get_EnemyStructures_Nearby_s(Player.ToPlayerTemp, 100, True)
                                            Text &= String.Format(Chr(123) & Chr(48) & Chr(125) & Chr(32) & Chr(40) & Chr(123) & Chr(49) & Chr(125) & Chr(41), EnemyFound.Name, clsCoordinates.Get_Distance(Player.Coordinates, EnemyFound.Coordinates))
                                        Next

                                        ' If any enemy is nearby, two replies are sent through the
                                        ' same reply object (a translated notice, then the
                                        ' formatted list), and the ship is not moved.
                                        If Text <> "" Then
                                            Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_GetShipHere_CloseStructures), Text)
                                            Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_GetShipHere_NoCloseStructures)
                                            Chatbot_Answer(Player, Antwort, False, False)
                                            Antwort.Text = Text
                                            Chatbot_Answer(Player, Antwort, False, False)
                                            Exit Sub
                                        End If

                                        ' The completion reply is sent right after handing the
                                        ' command to Doing, not after it finishes.
                                        Doing(Player, eChatBotDoComand.Get_Ship_Here, False, Num, "")
                                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_GetShipHere_Completed)
                                        Chatbot_Answer(Player, Antwort, False, False)
                                    End If
                                Else
                                    ' Any other type, playfield or ownership mismatch gets one
                                    ' failure reply.
                                    Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_GetShipHere_Failed)
                                    Chatbot_Answer(Player, Antwort, False, False)
                                End If
                            End If
                        End If
                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(115) & Chr(116) & Chr(115)) Then

                    '/cgts

                    Dim Seconds_Wait As Integer = DStore.Config.AllowIntensiveChatbotCommandsEachSeconds

                    ' The rate limit is the larger of the configured intensive interval and the
                    ' pre-execution delay plus 5 seconds. Example: interval 30 and delay 40 give
                    ' 45.
                    If DStore.Config.CbGoToShip_DelayBeforeExecutionInSeconds + 5 > DStore.Config.AllowIntensiveChatbotCommandsEachSeconds Then
                        Seconds_Wait = DStore.Config.CbGoToShip_DelayBeforeExecutionInSeconds + 5
                    End If

                    ' The computed seconds are passed as the check's third argument.
                    If CheckCanPlayerUseIntesiveCbComand(Player, Antwort, Seconds_Wait) Then
                        Dim Playfield = Playfield_DataAccess.Find_Name_s(Player.Playfield)

                        ' On PvE with go-to-ship switched off, the command works only on
                        ' playfields named as PF_In or PF_Out in a cross-server config; anywhere
                        ' else it exits without a reply.
                        If Playfield.IsPVE Then
                            If DStore.Config.Activate_GoToShip = False Then
                                Dim AllCrossServers = CrossServer_Config_DataAccess.GetAll_s
                                Dim Found As Boolean = False

                                For Each Crossie In AllCrossServers

                                    If Crossie.PF_In = Player.Playfield Or Crossie.PF_Out = Player.Playfield Then
                                        Found = True
                                        Exit For
                                    End If
                                Next

                                If Found = False Then
                                    Exit Sub
                                End If
                            End If
                        End If

                        ' On PvP the command needs Activate_GoToShipOnPVP. The empty Then part
                        ' means nothing happens and nothing is replied.
                        If Playfield.IsPVE = False AndAlso DStore.Config.Activate_GoToShipOnPVP = False Then
                        Else

                            'Do it
                            Dim Num = Trim(Replace(LCase(Chat.Text), Chr(47) & Chr(99) & Chr(115) & Chr(116) & Chr(115), "", , , CompareMethod.Binary))

                            ' A non-numeric ID does nothing.
                            If IsNumeric(Num) Then
                                Dim Struct = Structure_DataAccess.GetEntity_s(Long.Parse(Num))

                                ' The target may be on the player's playfield or its orbit
                                ' playfield, must not be deleted, must be a CV, SV, Hover or Base,
                                ' and must belong to the player.
                                If ((Struct.Playfield = Player.Playfield Or Struct.Playfield = Playfield.Orbit_Name) And Struct.Deleted = False And (Struct.Typ = eStruct_Type.CV Or Struct.Typ = eStruct_Type.SV Or Struct.Typ = eStruct_Type.Hover Or Struct.Typ = eStruct_Type.Base) And Struct.BelongsTo(Player)) Then
                                    ' A per-player cooldown from LastCbGoToShip applies on top of
                                    ' the intensive-command check.
                                    If Player.LastCbGoToShip.AddSeconds(DStore.Config.CbGoToShip_DelayInSeconds) > Now Then
                                        Antwort.Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_GoToShip_WaitBetweenCommands), DStore.Config.CbGoToShip_DelayInSeconds)
                                        Chatbot_Answer(Player, Antwort, False, False)
                                    Else
                                        ' The timestamp is set before Doing runs, so the cooldown
                                        ' starts even if the move later fails.
                                        Player.LastCbGoToShip = Now
                                        Doing(Player, eChatBotDoComand.GoTo_Ship, False, Num, "")
                                    End If
                                Else
                                    ' Failed target checks get one generic reply.
                                    Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_GoToShip_Fail)
                                    Chatbot_Answer(Player, Antwort, False, False)
                                End If
                            End If
                        End If

                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(119) & Chr(114)) Then
                    '/cwr
                    If DStore.Config.Activate_WarpRescue Then

                        ' The ship ID is taken from the text after the prefix. A non-numeric
                        ' remainder does nothing.
                        Dim Num = Trim(Replace(LCase(Chat.Text), Chr(47) & Chr(99) & Chr(119) & Chr(114), "", , , CompareMethod.Binary))

                        If IsNumeric(Num) Then

                            ' Rescue is refused while the player is on a playfield listed in
                            ' Playfield_Planets.
                            If DStore.Playfield_Planets.ContainsKey(Player.Playfield) Then
                                Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_OnlyAfterWarp)
                                Chatbot_Answer(Player, Antwort, False, False)
                                Exit Sub
                            End If

                            ' Only within 7 minutes of Online_Since. Example: online for 10
                            ' minutes gets the reply about a disconnect being required.
                            If Player.Online_Since.AddMinutes(7) < Now Then
                                Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_OnlyAfterDisconnect)
                                Chatbot_Answer(Player, Antwort, False, False)
                                Exit Sub
                            End If

                            ' The last warp record tells which playfield the player came from.
                            Dim ALastWarp As clsPlayerActivity = PlayerActivity_DataAccess.Get_LastWarp_s(Player.ID)

                            Dim LastWarpCoords As String = ""

                            If ALastWarp.IsEmpty Then
                                Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_NoLastPlayfield)
                                Chatbot_Answer(Player, Antwort, False, False)
                                Exit Sub
                            End If

                            ' The side of the warp that is not the current playfield is taken as
                            ' the other playfield. LastWarpCoords holds that playfield name.
                            If ALastWarp.Before = Player.Playfield Then
                                LastWarpCoords = ALastWarp.After
                            Else
                                LastWarpCoords = ALastWarp.Before
                            End If

                            ' The other side must not be a planet either, so only warps between
                            ' non-planet playfields qualify.
                            If DStore.Playfield_Planets.ContainsKey(LastWarpCoords) Then
                                Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_OnlyAfterOrbitWarp)
                                Chatbot_Answer(Player, Antwort, False, False)
                                Exit Sub
                            End If

                            ' The ship is looked up after the playfield checks, and an empty
                            ' result gets its own reply.
                            Dim Aship As clsStructure = Structure_DataAccess.GetEntity_s(Long.Parse(Num))

                            If Aship.IsEmpty Then
                                Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_ShipUnknown)
                                Chatbot_Answer(Player, Antwort, False, False)
                                Exit Sub
                            End If

                            ' Deleted ships, types other than CV and SV, and ships not owned by
                            ' the player are refused with one reply.
                            If Aship.Deleted Or ((Aship.Typ <> eStruct_Type.CV And Aship.Typ <> eStruct_Type.SV) Or Aship.BelongsTo(Player) = False) Then
                                Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_ShipNotCorrect)
                                Chatbot_Answer(Player, Antwort, False, False)
                                Exit Sub
                            End If
                            Dim LogInAgain As Boolean = False

                            ' A ship already on the other playfield needs no loading. A ship on
                            ' neither playfield triggers the rescue load below.
                            If Aship.Playfield <> LastWarpCoords Then
                                'Warp rescue is required
                                If Aship.Playfield <> Player.Playfield Then
                                    Antwort.Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_WaitToFinish), LastWarpCoords)
                                    Chatbot_Answer(Player, Antwort, False, False)

                                    ' Loading costs a 60-second intensive check. If it is denied,
                                    ' the branch exits after the wait notice.
                                    If CheckCanPlayerUseIntesiveCbComand(Player, Antwort, 60) Then
                                        LogInAgain = True
                                        ' Loads the other playfield, forces a structure update for
                                        ' it and rereads the ship, so its playfield reflects the
                                        ' loaded state.
                                        TMD_Server.LoadPlayfieldAndWait(LastWarpCoords)
                                        TMD_Server.GetStructureUpdateAndWait_Forced(LastWarpCoords)
                                        Aship = Structure_DataAccess.GetEntity_s(Long.Parse(Num))

                                        ' After the reload the ship must be on one of the two
                                        ' playfields; otherwise the reply names all three
                                        ' playfields.
                                        If Aship.Playfield <> LastWarpCoords Then
                                            If Aship.Playfield <> Player.Playfield Then
                                                Antwort.Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_ShipOnWrongPlayfield), Aship.Playfield, LastWarpCoords, Player.Playfield)
                                                Chatbot_Answer(Player, Antwort, False, False)
                                                Exit Sub
                                            End If
                                        End If


                                    Else

                                        Exit Sub
                                    End If
                                End If
                            End If

                            ' The warp history is scanned to confirm the warp happened and that an
                            ' online event is present.
                            Dim PlayerActivities As List(Of clsPlayerActivity) = PlayerActivity_DataAccess.Get_LastWarpIssueData_s(Player.ID)

                            Dim IsOnline As Boolean = False
                            Dim IsWarped As Boolean = False

                            ' In the order returned, any Online entry sets IsOnline. Playfield
                            ' entries must be a warp between the two playfields in either
                            ' direction, and the first other playfield change stops the scan.
                            For Each Activity In PlayerActivities
                                If Activity.Activity = ePlayerActivityType.Online Then
                                    IsOnline = True
                                End If

                                If Activity.Activity = ePlayerActivityType.Playfield Then

                                    If Activity.Before = LastWarpCoords And Activity.After = Player.Playfield Then
                                        IsWarped = True
                                    ElseIf Activity.Before = Player.Playfield And Activity.After = LastWarpCoords Then
                                        IsWarped = True
                                    Else
                                        Exit For
                                    End If
                                End If
                            Next

                            ' A missing warp is reported before a missing online event.
                            If IsWarped = False Then
                                Antwort.Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_NotWarped), LastWarpCoords, Player.Playfield)
                                Chatbot_Answer(Player, Antwort, False, False)
                            ElseIf IsOnline = False Then
                                Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_NotDisconnected)
                                Chatbot_Answer(Player, Antwort, False, False)
                            Else
                                ' When the reload path already passed its 60-second check, the
                                ' 120-second check is skipped. Doing gets the ship ID and the
                                ' other playfield.
                                If LogInAgain = True OrElse CheckCanPlayerUseIntesiveCbComand(Player, Antwort, 120) Then
                                    Doing(Player, eChatBotDoComand.WarpRescue, False, Num, LastWarpCoords)
                                End If
                            End If
                        End If

                    End If

                ElseIf Trim(LCase(Chat.Text)).StartsWith(Chr(47) & Chr(99) & Chr(100) & Chr(101) & Chr(115) & Chr(116) & Chr(114)) Then
                    '/cdestr
                    Conversations.Remove_Conversation(Player.ID)

                    ' The conversation removed above clears any earlier pending confirmation
                    ' before a new destroy is offered. The structure ID is taken from the text
                    ' after the prefix.
                    Dim StructID = Trim(Replace(LCase(Chat.Text), Chr(47) & Chr(99) & Chr(100) & Chr(101) & Chr(115) & Chr(116) & Chr(114), "", , , CompareMethod.Binary))

                    If IsNumeric(StructID) Then

                        Dim AStructure = Structure_DataAccess.GetEntity_s(Long.Parse(StructID))

                        ' Allowed only on the player's playfield, for structures owned privately
                        ' by the player's Private_ID, or owned by the player's faction when the
                        ' player is Admin or Founder.
                        If Not (AStructure.Playfield = Player.Playfield And ((AStructure.Owner_Typ = eOwnership.Privat And AStructure.Owner_ID = Player.Private_ID) Or (AStructure.Owner_Typ = eOwnership.Faction And AStructure.Owner_ID = Player.Faction_ID And (Player.Faction_Rights = eFaction_Rights.Admin Or Player.Faction_Rights = eFaction_Rights.Founder)))) Then
                            Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_Destroy_OnlyYourShip)
                            Chatbot_Answer(Player, Antwort, False, False)
                            Exit Sub
                        End If

                        ' The playfield is looked up from the structure for the PvE check.
                        Dim AktPlayfield = Playfield_DataAccess.Find_Name_s(AStructure.Playfield)

                        If Not AktPlayfield.IsPve_ForFunctions Then
                            ' Outside PvE-for-functions, no online enemy may be near. The planet
                            ' radius is twice CombatLog_PlanetDistance (500 gives 1000), and orbit
                            ' uses CombatLog_OrbitDistance directly.
                            Dim CloseByEnemy = DStore.Player_Col.Get_OnlineAndCloseBy_Enemy(Player, IIf(AktPlayfield.IsPlanet, DStore.Config.CombatLog_PlanetDistance * 2, DStore.Config.CombatLog_OrbitDistance))

                            If CloseByEnemy.Count > 0 Then
                                Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_Destroy_NotAlone)
                                Chatbot_Answer(Player, Antwort, False, False)

                                Exit Sub
                            End If
                        End If

                        ' A per-player cooldown from LastCbDestroy.
                        If Player.LastCbDestroy.AddSeconds(DStore.Config.CbDestroy_DelayInSeconds) > Now Then
                            Antwort.Text = String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_Destroy_WaitXSeconds), DStore.Config.CbDestroy_DelayInSeconds)
                            Chatbot_Answer(Player, Antwort, False, False)
                        Else
                            ' The question names the structure type, name and ID.
                            TMD_Server.Player_ShowDialog_SinglePlayerCB_Yes_No(Player.Private_ID, String.Format(GetTranslation(eTranslation_Entry.Chatbot_CB_Destroy_OkQuestion), GetEnumDescription(AStructure.Typ), AStructure.Name, AStructure.ID))
                            ' The cooldown is stamped when the question is shown, so declining
                            ' still starts it.
                            Player.LastCbDestroy = Now
                            ' Destroy_Structure is registered with the ID text, to be run if the
                            ' player confirms.
                            Conversations.Add_Comand(Player, eChatBotDoComand.Destroy_Structure, StructID, "")
                        End If
                    End If

                ElseIf Trim(LCase(Chat.Text)) = Chr(47) & Chr(99) & Chr(115) & Chr(117) Then
                    '/csu

                    If DStore.Config.Survival_Money = 0 Then
                        ' With Survival_Money at 0, the package exists only if the inventory file
                        ' under Pfad_Inventory is present. Without it the command replies that the
                        ' package is off.
                        If File.Exists(Pfad_Inventory & Chr(99) & Chr(115) & Chr(117) & Chr(114) & Chr(46) & Chr(105) & Chr(110) & Chr(118)) = False Then
                            Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_Survival_Off)
                            Chatbot_Answer(Player, Antwort, False, False)
                            Exit Sub
                        End If
                    End If

                    ' A Bonus_Given year of 1900 marks that the package has not been given yet;
                    ' any other year counts as already given.
                    If Player.Bonus_Given.Year = 1900 Then
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_Survival_Completed)
                        Chatbot_Answer(Player, Antwort, False, False)
                        ' DoEverything is the inverse of Direct_Connect and is passed to Doing as
                        ' its third argument.
                        Dim DoEverything As Boolean = Not DStore.Config.Direct_Connect
                        ' The completion reply is sent before Doing is called.
                        Doing(Player, eChatBotDoComand.Full_Survival, DoEverything, "", "")
                    Else
                        ' Players who already received the package get this reply and nothing
                        ' else.
                        Antwort.Text = GetTranslation(eTranslation_Entry.Chatbot_CB_Survival_GotItAlready)
                        Chatbot_Answer(Player, Antwort, False, False)
                    End If

                Else
                    'Returns the information
                    Chat_Answer(Chat, Player)
                End If


            End If
        End If
    End Sub
End Class
