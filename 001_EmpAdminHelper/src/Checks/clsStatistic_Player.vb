''' <summary>A row of the player statistics: the player, and his structures once they were filled in (StatsSet).</summary>
Public Class clsStatistic_Player
    Public Property Player As clsPlayer
    Public Property Structures As List(Of clsStructure)
    Public Property StatsSet As Boolean
End Class

''' <summary>The rows of the player statistics.</summary>
Public Class clsStatistic_Player_Col
    Inherits List(Of clsStatistic_Player)
End Class
