''' <summary>A yes/no question the chat bot asked a player, and the command his "yes" carries out.</summary>
Public Class clsChatBotConversation
    ''' <summary>The player's Steam ID.</summary>
    Public Property Player_ID As Long
    Public Property Comand As eChatBotDoComand
    Public Property Param1 As String = ""
    Public Property Param2 As String = ""
End Class

''' <summary>The chat bot's open yes/no questions, at most one per player. Safe to use from several threads.</summary>
Public Class clsChatBotConversation_Col
    Inherits List(Of clsChatBotConversation)

    ''' <summary>Records the command the player's answer to the question just asked applies to; an older question of his is dropped.</summary>
    Public Sub Add_Comand(Player As clsPlayer, Comand As eChatBotDoComand, Param1 As String, Param2 As String)
        SyncLock Me
            RemoveAll(Function(x) x.Player_ID = Player.ID)
            Add(New clsChatBotConversation With {.Player_ID = Player.ID, .Comand = Comand, .Param1 = If(Param1, ""), .Param2 = If(Param2, "")})
        End SyncLock
    End Sub

    ''' <summary>Drops the player's (Steam ID) open question, so a later answer finds nothing to carry out.</summary>
    Public Sub Remove_Conversation(Player_ID As Long)
        SyncLock Me
            RemoveAll(Function(x) x.Player_ID = Player_ID)
        End SyncLock
    End Sub

    ''' <summary>The player's (Steam ID) open question, or Nothing.</summary>
    Friend Function Find_Conversation(Player_ID As Long) As clsChatBotConversation
        SyncLock Me
            Return Me.FirstOrDefault(Function(x) x.Player_ID = Player_ID)
        End SyncLock
    End Function
End Class
