Imports System.Threading

''' <summary>
''' The chat bot's worker and its answers. The worker (bgThread_Chatbot, started by New when Config.ChatBotOn is set)
''' listens to the mod connection (Sys.TMD_Server): its chat lines are queued in ChatBotChatQueue and the answers to the
''' bot's yes/no dialogs in AnswerQueue, and the worker takes both in order, so nothing of the bot runs on the
''' connection's reader thread (whose answers the bot's requests wait for). The commands players typed go through
''' CheckCSW (the cross-server warp) or CheckChatBot; the actions they start wait in the player's Chatbot_TodoList until
''' the worker carries them out (ChatBot.Doing.vb). Replies go to the game's chat through the console (Sys.Telnet_Con).
''' </summary>
Partial Public Class ChatBot
    Implements IDisposable

    ''' <summary>The cross-server warp's command: its lines go to CheckCSW (ChatBot.CrossServerWarp.vb), the others to CheckChatBot.</summary>
    Private Const CSW_Comand As String = "/CSW"

    ''' <summary>Answers to the bot's yes/no dialogs: the player's entity id and whether he said yes.</summary>
    Private ReadOnly AnswerQueue As New Queue(Of KeyValuePair(Of Integer, Boolean))
    ''' <summary>Set when something was queued, so the worker wakes at once.</summary>
    Private ReadOnly m_Wake As New AutoResetEvent(False)
    ''' <summary>The time each player (Steam ID) last used an intensive command.</summary>
    Private ReadOnly m_LastIntensive As New Dictionary(Of Long, Date)
    ''' <summary>The players whose Chatbot_TodoList holds commands.</summary>
    Private ReadOnly m_TodoPlayers As New List(Of clsPlayer)

    ''' <summary>How long the worker sleeps when nothing is queued, before it looks at the due commands again.</summary>
    Private Const IdleMilliseconds As Integer = 200

#Region "Worker"

    ''' <summary>The worker: takes the queued chat lines and answers and carries out the due commands until Dispose.</summary>
    Private Sub bgThread_Chatbot()
        ' The tool can end even when Dispose was not reached.
        Thread.CurrentThread.IsBackground = True
        Dim Server = Sys.TMD_Server
        If Server IsNot Nothing Then
            AddHandler Server.Chat_Received, AddressOf Chat_Received
            AddHandler Server.DialogAnswer_Yes_No, AddressOf DialogAnswer_Yes_No
        End If
        Try
            Do While bgThread_ServerFlag
                Dim Chat = Next_Chat()
                If Chat IsNot Nothing Then
                    Safe(Sub() Check_Chat(Chat), "chat line")
                    Continue Do
                End If
                Dim Answer As KeyValuePair(Of Integer, Boolean)? = Nothing
                SyncLock AnswerQueue
                    If AnswerQueue.Count > 0 Then Answer = AnswerQueue.Dequeue()
                End SyncLock
                If Answer.HasValue Then
                    Safe(Sub() Answer_Conversation(Answer.Value.Key, Answer.Value.Value), "dialog answer")
                    Continue Do
                End If
                Run_Todos()
                m_Wake.WaitOne(IdleMilliseconds)
            Loop
        Finally
            If Server IsNot Nothing Then
                RemoveHandler Server.Chat_Received, AddressOf Chat_Received
                RemoveHandler Server.DialogAnswer_Yes_No, AddressOf DialogAnswer_Yes_No
            End If
        End Try
    End Sub

    Private Function Next_Chat() As clsChat
        SyncLock ChatBotChatQueue
            If ChatBotChatQueue.Count = 0 Then Return Nothing
            Return ChatBotChatQueue.Dequeue()
        End SyncLock
    End Function

    Private Shared Sub Safe(Action As Action, What As String)
        Try
            Action()
        Catch ex As Exception
            Log.Log_Exception(ex, "Chat bot: " & What, "ChatBot")
        End Try
    End Sub

    ''' <summary>A chat line the mod connection received (on its reader thread): queued for the worker.</summary>
    Private Sub Chat_Received(Chat As clsChat)
        SyncLock ChatBotChatQueue
            ChatBotChatQueue.Enqueue(Chat)
        End SyncLock
        m_Wake.Set()
    End Sub

    ''' <summary>A player (entity id) answered a yes/no dialog (on the connection's reader thread): queued for the worker.</summary>
    Private Sub DialogAnswer_Yes_No(PlayerId As Integer, Yes As Boolean)
        SyncLock AnswerQueue
            AnswerQueue.Enqueue(New KeyValuePair(Of Integer, Boolean)(PlayerId, Yes))
        End SyncLock
        m_Wake.Set()
    End Sub

    ''' <summary>A line of a known player goes to the cross-server warp or to the chat commands; other lines are left alone.</summary>
    Private Sub Check_Chat(Chat As clsChat)
        If Chat.Sender Is Nothing OrElse Chat.Sender.IsEmpty Then Exit Sub
        If UCase(Chat.Text).StartsWith(CSW_Comand) Then
            CheckCSW(Chat)
        Else
            CheckChatBot(Chat)
        End If
    End Sub

    ''' <summary>Stops the worker (Sys.DeInit); the bot then answers nothing.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        EnableChatBot = False
        bgThread_ServerFlag = False
        m_Wake.Set()
        If bgThread_Server IsNot Nothing AndAlso bgThread_Server IsNot Thread.CurrentThread Then bgThread_Server.Join(5000)
    End Sub

#End Region

#Region "Answers"

    ''' <summary>A reply of the bot, as CheckChatBot makes it.</summary>
    Private Shared Function NewAnswer() As clsChat
        Return New clsChat With {.DateT = Now, .Faction = Chr(45), .Name = Chr(45)}
    End Function

    ''' <summary>
    ''' Writes Chat.Text (sender Chat.Name) to the player alone, or with ToAll (or without a player) into the chat of all.
    ''' Important sends it as a message of medium priority instead of a plain chat line. A chat line holds no line
    ''' break: each line of the text goes as a line of its own.
    ''' </summary>
    Public Sub SendChatToPlayer(Player As clsPlayer, Chat As clsChat, Important As Boolean, ToAll As Boolean)
        Dim Target = If(ToAll, Nothing, Player)
        Dim Prio = If(Important, eIngameMessagePrio.medium, eIngameMessagePrio.chatMessage)
        For Each Line In Split(Replace(If(Chat.Text, ""), vbCr, ""), vbLf)
            If Trim(Line) <> "" Then Sys.Telnet_Con.Chat(Target, Line, Chat.Name, False, Prio, False)
        Next
    End Sub

    ''' <summary>The bot's reply to the player who typed a command (SendChatToPlayer).</summary>
    Public Sub Chatbot_Answer(Player As clsPlayer, Antwort As clsChat, Important As Boolean, ToAll As Boolean)
        SendChatToPlayer(Player, Antwort, Important, ToAll)
    End Sub

    ''' <summary>A command no branch of CheckChatBot took: an active command the admin set up gets its answer, any other one the error text.</summary>
    Public Sub Chat_Answer(Chat As clsChat, Player As clsPlayer)
        Dim Text = Trim(Chat.Text)
        Dim Entry = Sys.DStore.ChatBotOption_Col.ToList().FirstOrDefault(Function(x) x.Active AndAlso String.Equals(Trim(x.Comand), Text, StringComparison.OrdinalIgnoreCase))
        Dim Antwort = NewAnswer()
        Antwort.Text = If(Entry IsNot Nothing, Entry.Answer, Sys.GetTranslation(eTranslation_Entry.Chatbot_Command_Error))
        Chatbot_Answer(Player, Antwort, False, False)
    End Sub

    ''' <summary>
    ''' Whether the player may use a command that loads the server now: Seconds (0: Config.AllowIntensiveChatbotCommandsEachSeconds)
    ''' must have passed since his last one. True stamps the time; False tells him (Antwort) how many seconds are left.
    ''' </summary>
    Public Function CheckCanPlayerUseIntesiveCbComand(Player As clsPlayer, Antwort As clsChat, Seconds As Integer) As Boolean
        If Seconds <= 0 Then Seconds = Sys.DStore.Config.AllowIntensiveChatbotCommandsEachSeconds
        Dim Last As Date
        SyncLock m_LastIntensive
            If m_LastIntensive.TryGetValue(Player.ID, Last) AndAlso Last.AddSeconds(Seconds) > Now Then
                Antwort.Text = String.Format(Sys.GetTranslation(eTranslation_Entry.Chatbot_CB_WaitBetweenCommands), CInt(Math.Ceiling((Last.AddSeconds(Seconds) - Now).TotalSeconds)))
            Else
                m_LastIntensive(Player.ID) = Now
                Return True
            End If
        End SyncLock
        Chatbot_Answer(Player, Antwort, False, False)
        Return False
    End Function

    ''' <summary>
    ''' A line of the cross-server warp that is neither the list nor a start: with a warp waiting for the player's yes he is
    ''' told to answer the dialog, else the line is a mistyped command.
    ''' </summary>
    Public Sub Check_WillWarp(Chat As clsChat, Player As clsPlayer)
        Dim Pending = Conversations.Find_Conversation(Player.ID)
        Dim Antwort = NewAnswer()
        Antwort.Text = Sys.GetTranslation(If(Pending IsNot Nothing AndAlso Pending.Comand = eChatBotDoComand.CSW_Start,
                                             eTranslation_Entry.Chatbot_Command_YesNo, eTranslation_Entry.Chatbot_Command_Error))
        SendChatToPlayer(Player, Antwort, False, False)
    End Sub

    ''' <summary>
    ''' The player (entity id) answered the bot's yes/no question: "yes" carries out the command recorded with it (Cancel
    ''' empties his list of commands), "no" drops it. Either way he is told; an answer with no open question gets the
    ''' unknown-yes text.
    ''' </summary>
    Private Sub Answer_Conversation(PlayerId As Integer, Yes As Boolean)
        Dim Player = Sys.DStore.Player_Col.Find_PrivateID(PlayerId)
        If Player.IsEmpty Then Exit Sub
        Dim Pending = Conversations.Find_Conversation(Player.ID)
        Conversations.Remove_Conversation(Player.ID)
        Dim Antwort = NewAnswer()
        If Pending Is Nothing Then
            Antwort.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_CB_YesUnknown)
        ElseIf Not Yes Then
            Antwort.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_Canceled)
        ElseIf Pending.Comand = eChatBotDoComand.Cancel Then
            SyncLock Player.Chatbot_TodoList
                Player.Chatbot_TodoList.Clear()
            End SyncLock
            Antwort.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_Canceled)
        Else
            Doing(Player, Pending.Comand, False, Pending.Param1, Pending.Param2)
            Exit Sub
        End If
        Chatbot_Answer(Player, Antwort, False, False)
    End Sub

#End Region
End Class
