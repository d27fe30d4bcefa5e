''' <summary>
''' The events the server console listens to (Sys.IUIEvents): connection and game state, chat, and the online
''' players and playfields. The connections and timers raise them through the methods of the same name without
''' the "ev"; the console's handlers move their work to the UI thread themselves.
''' </summary>
Public Class UIEventInterface

    ''' <summary>The online players were asked for; the console then reloads all data.</summary>
    Public Event evGetOnlinePlayer()
    Public Event evReload_Playfield_List()
    ''' <summary>A playfield runs in more than one process (its name), or "" when none does any more.</summary>
    Public Event evSetDuplicate_Process(Process As String)
    ''' <summary>The number of online players changed.</summary>
    Public Event evSetOnlinePlayers()
    ''' <summary>The number of loaded playfields changed.</summary>
    Public Event evSetOnlinePlayfields()
    Public Event evUpdateChat(Chat As clsChat)
    ''' <summary>The console connection was opened or closed (Telnet.IsConnected changed).</summary>
    Public Event evUpdateStatusConnection()
    ''' <summary>Sys.GameIsRunning changed.</summary>
    Public Event evUpdateStatusGameRunning()

    Public Sub GetOnlinePlayer()
        RaiseEvent evGetOnlinePlayer()
    End Sub

    Public Sub Reload_Playfield_List()
        RaiseEvent evReload_Playfield_List()
    End Sub

    Public Sub SetDuplicate_Process(Process As String)
        RaiseEvent evSetDuplicate_Process(Process)
    End Sub

    Public Sub SetOnlinePlayers()
        RaiseEvent evSetOnlinePlayers()
    End Sub

    Public Sub SetOnlinePlayfields()
        RaiseEvent evSetOnlinePlayfields()
    End Sub

    Public Sub UpdateChat(Chat As clsChat)
        RaiseEvent evUpdateChat(Chat)
    End Sub

    Public Sub UpdateStatusConnection()
        RaiseEvent evUpdateStatusConnection()
    End Sub

    Public Sub UpdateStatusGameRunning()
        RaiseEvent evUpdateStatusGameRunning()
    End Sub
End Class
