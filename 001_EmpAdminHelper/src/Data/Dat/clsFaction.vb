''' <summary>
''' A faction of the server. Id is the faction's id in the game.
''' </summary>
Public Class clsFaction
    Inherits BaseEntity

    Public Property Abreviation As String

    ''' <summary>True for the empty faction that lookups return when nothing was found.</summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Id = 0
        End Get
    End Property
End Class
