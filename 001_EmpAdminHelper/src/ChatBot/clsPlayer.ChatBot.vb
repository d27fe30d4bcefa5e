''' <summary>The player's state for the chat bot.</summary>
Partial Public Class clsPlayer

    ''' <summary>The commands the chat bot is to carry out for the player, in order; not stored.</summary>
    Public ReadOnly Property Chatbot_TodoList As New List(Of clsChatBotTodo)

    ''' <summary>The player may reset himself (chat bot): PlayerRestartPauseInHours have passed since his last reset.</summary>
    Public ReadOnly Property CanRestart As Boolean
        Get
            Return Now >= Next_Restart
        End Get
    End Property

    ''' <summary>The hours (rounded up) until CanRestart; 0 when it is already allowed.</summary>
    Public ReadOnly Property HoursTillNextRestart As Integer
        Get
            Return Math.Max(0, CInt(Math.Ceiling((Next_Restart - Now).TotalHours)))
        End Get
    End Property

    Private ReadOnly Property Next_Restart As Date
        Get
            Return Letzte_Reset.AddHours(Sys.DStore.Config.PlayerRestartPauseInHours)
        End Get
    End Property
End Class
