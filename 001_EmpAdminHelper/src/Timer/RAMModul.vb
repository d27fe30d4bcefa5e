''' <summary>
''' The short-named steps the main window's refresh and player-update helpers (Refresh_Step1 … 4,
''' Player_Update1 … 5, Player_UpdateInventar) hand to its dispatcher. Nothing calls those helpers and nothing
''' in the code tells what the steps do, so they change nothing; LF leaves Inventar as it was given.
''' </summary>
Public NotInheritable Class RAMModul

    Private Sub New()
    End Sub

    ''' <summary>Refresh step 1.</summary>
    Public Shared Sub TC()
    End Sub

    ''' <summary>Refresh step 2.</summary>
    Public Shared Sub FC()
    End Sub

    ''' <summary>Refresh step 3.</summary>
    Public Shared Sub QC()
    End Sub

    ''' <summary>Refresh step 4, first part.</summary>
    Public Shared Sub JC()
    End Sub

    ''' <summary>Refresh step 4, second part.</summary>
    Public Shared Sub OC()
    End Sub

    ''' <summary>Player update 1.</summary>
    Public Shared Sub DF(Player As clsPlayer)
    End Sub

    ''' <summary>The player's inventory update.</summary>
    Public Shared Sub LF(Player As clsPlayer, ByRef Inventar As clsInventar_Col)
    End Sub

    ''' <summary>Player update 2.</summary>
    Public Shared Sub HF(Player As clsPlayer)
    End Sub

    ''' <summary>Player update 3.</summary>
    Public Shared Sub BF(Player As clsPlayer)
    End Sub

    ''' <summary>Player update 4.</summary>
    Public Shared Sub JF(Player As clsPlayer)
    End Sub

    ''' <summary>Player update 5.</summary>
    Public Shared Sub [OF](Player As clsPlayer)
    End Sub
End Class
