Imports DSharpPlus

''' <summary>
''' The chat bridge to Discord (Sys.Discord): a bot made from Config.Discord_Token posts chat lines to the public channel
''' (Discord_Public_Channel) or the admin channel (Discord_Admin_Channel). Nothing is posted without a token, before
''' Connect or after DeInit, nor to a channel id 0.
''' Filters (ChatMessage): a line starting with one of DiscordIgnoreChatStartingWith ("," or ";" between them) is posted
''' nowhere; the public channel only gets lines every player sees (no faction, alliance, private or moderator lines) and the
''' automatic lines (server, info, alert, chat bot answers) only with SendAutoChatToDiscord; the admin channel gets every
''' line except faction chat with DiscordAdminChannelIgnoreFactionChat.
''' A failed post is only written to the log file: as a warning it would reach the window, which posts warnings to the
''' admin channel again.
''' </summary>
Public Class clsDiscord

    Private m_Client As DiscordClient

    Private Shared ReadOnly Property Config As clsConfig
        Get
            Return Sys.Sys.DStore.Config
        End Get
    End Property

    ''' <summary>Connects the bot (again, after DeInit); without a token nothing happens.</summary>
    Public Sub Connect()
        DeInit()
        If String.IsNullOrEmpty(Config.Discord_Token) Then Exit Sub
        Try
            Dim Client As New DiscordClient(New DiscordConfiguration With {.Token = Config.Discord_Token})
            m_Client = Client
            Client.ConnectAsync().ContinueWith(Sub(t) If t.IsFaulted Then Log.Log("Discord connect: " & t.Exception.GetBaseException().Message, Log.eTyp.Information, "Discord"))
        Catch ex As Exception
            Log.Log("Discord connect: " & ex.Message, Log.eTyp.Information, "Discord")
        End Try
    End Sub

    ''' <summary>Disconnects the bot (waits 5 seconds at most).</summary>
    Public Sub DeInit()
        Dim Client = m_Client
        m_Client = Nothing
        If Client Is Nothing Then Exit Sub
        Try
            Client.DisconnectAsync().Wait(5000)
        Catch ex As Exception
        End Try
        Client.Dispose()
    End Sub

    ''' <summary>Posts the chat line to the admin or the public channel, unless a filter holds it back.</summary>
    Public Sub ChatMessage(Chat As clsChat, ToAdminChannel As Boolean)
        Dim Client = m_Client
        If Client Is Nothing OrElse Chat Is Nothing Then Exit Sub
        Dim C = Config
        Dim Channel As ULong = If(ToAdminChannel, C.Discord_Admin_Channel, C.Discord_Public_Channel)
        If Channel = 0 Then Exit Sub

        Dim Text As String = If(Chat.Text, "")
        For Each Prefix In If(C.DiscordIgnoreChatStartingWith, "").Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
            If Prefix.Trim() <> "" AndAlso Text.StartsWith(Prefix.Trim(), StringComparison.Ordinal) Then Exit Sub
        Next
        If ToAdminChannel Then
            If C.DiscordAdminChannelIgnoreFactionChat AndAlso Chat.Reciever = eChatReciever.Faction Then Exit Sub
        Else
            Select Case Chat.Reciever
                Case eChatReciever.Faction, eChatReciever.Alliance, eChatReciever.Player, eChatReciever.MOD
                    Exit Sub
            End Select
            Select Case Chat.Type
                Case eChat_Type.Server, eChat_Type.Info, eChat_Type.Alert, eChat_Type.ChatBot_Server
                    If Not C.SendAutoChatToDiscord Then Exit Sub
            End Select
        End If

        Dim Line As String = Text
        If Chat.Name <> "" Then Line = Chat.Name & ": " & Line
        If Chat.Faction <> "" Then Line = "[" & Chat.Faction & "] " & Line
        Try
            Client.SendMessageAsync(Channel, Line).ContinueWith(Sub(t) If t.IsFaulted Then Log.Log("Discord post: " & t.Exception.GetBaseException().Message, Log.eTyp.Information, "Discord"))
        Catch ex As Exception
            Log.Log("Discord post: " & ex.Message, Log.eTyp.Information, "Discord")
        End Try
    End Sub

End Class
