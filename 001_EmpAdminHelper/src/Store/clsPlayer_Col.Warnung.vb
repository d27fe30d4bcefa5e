''' <summary>The players' warnings and the automatic cheater check (the main window and the settings window).</summary>
Partial Public Class clsPlayer_Col

    ''' <summary>
    ''' The automatic cheater check, run after the players' warnings were checked (clsPlayer.CheckAndSet_Warnung). Who
    ''' counts as a cheater and what is done to him (Check_Cheater, AutoBan, a player's HinderAutoBan) is not visible in
    ''' the code: the member does nothing.
    ''' </summary>
    Public Sub AutoCheck_Cheater()
    End Sub

    ''' <summary>
    ''' Resets the players' red counters (settings window). No player keeps such a counter, and what it counts is not
    ''' visible in the code: the member does nothing.
    ''' </summary>
    Public Sub ResetRedCounter()
    End Sub
End Class
