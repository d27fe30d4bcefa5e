''' <summary>
''' An item of the game. Id is the item's id in the game.
''' </summary>
Public Class clsItem
    Inherits BaseEntity

    Public Property Name As String
    ''' <summary>The item's internal (developer) name.</summary>
    Public Property DevName As String
    Public Property Aktiv As Boolean
End Class
