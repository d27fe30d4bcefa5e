''' <summary>
''' A player of the server. Id is the player's Steam ID; Private_ID is his entity id in the game.
''' </summary>
Public Class clsPlayer
    Inherits BaseEntity

    Public Property Private_ID As Integer
    Public Property Name As String
    Public Property Playfield As String
    Public Property Coordinates As New clsCoordinates
    Public Property Online As Boolean
    Public Property Faction_ID As Integer
    Public Property Faction_Abrev As String
End Class
