''' <summary>The warning check of a player (the main window runs it on every player after the players' files were read).</summary>
Partial Public Class clsPlayer

    ''' <summary>
    ''' Checks the player and sets his warning level (eWarnung). What is checked and which finding gives which level is
    ''' not visible in the code, and no player holds a level yet: the member does nothing.
    ''' </summary>
    Public Sub CheckAndSet_Warnung()
    End Sub
End Class
