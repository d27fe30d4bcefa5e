Partial Public Class clsPlayer_Col

    ''' <summary>
    ''' Marks the family-share accounts: a player is one when the owner of his copy of the game (Owner_SteamID,
    ''' told by the server at login) is another account. Returns how many there are.
    ''' </summary>
    Public Function Check_FamShareAmount() As Integer
        Dim Amount As Integer = 0
        For Each Player In Me
            Player.IsFamilyShare = Player.Owner_SteamID <> 0 AndAlso Player.Owner_SteamID <> Player.Id
            If Player.IsFamilyShare Then Amount += 1
        Next
        Return Amount
    End Function
End Class

''' <summary>An account in the family-share list: an owner (ID = Steam ID) with the accounts sharing his game.</summary>
Public Class clsPlayer_FamilyShare_Statistic
    Public Property ID As Long
    Public Property Name As String
    Public Property Faction As String
    Public Property Origin As Integer
    Public Property OtherAccounts As New List(Of clsPlayer_FamilyShare_Statistic)
End Class

''' <summary>The owners of the family-share list.</summary>
Public Class clsPlayer_FamilyShare_Statistic_Col
    Inherits List(Of clsPlayer_FamilyShare_Statistic)

    ''' <summary>The owner with this Steam ID, or a new entry with ID 0 (not added to the list).</summary>
    Public Function Find_Master(SteamID As Long) As clsPlayer_FamilyShare_Statistic
        Return If(Me.FirstOrDefault(Function(x) x.ID = SteamID), New clsPlayer_FamilyShare_Statistic)
    End Function
End Class
