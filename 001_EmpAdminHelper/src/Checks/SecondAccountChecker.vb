Namespace SecondAccountChecker
    ''' <summary>
    ''' The second-account check (the suspicious accounts window). At login the server tells which account owns the
    ''' copy of the game a player uses (clsPlayer.Owner_SteamID); a family-shared account whose owner plays on the
    ''' server too is the owner's second account.
    ''' </summary>
    Public Module SecondAccountChecker

        ''' <summary>The known players whose owner account is another known player, sorted by owner and name.</summary>
        Public Function GetSecondAccounts() As List(Of clsPlayerLoginData)
            Dim Players = Sys.Sys.DStore.Player_Col
            Dim Result As New List(Of clsPlayerLoginData)
            For Each Player In Players.ToList()
                If Player.Owner_SteamID = 0 OrElse Player.Owner_SteamID = Player.Id Then Continue For
                Dim Owner = Players.Find_SteamID(Player.Owner_SteamID)
                If Owner.IsEmpty Then Continue For
                Result.Add(New clsPlayerLoginData With {.ID = Player.Id, .Name = Player.Name, .Owner_SteamID = Owner.Id, .Owner_Name = Owner.Name})
            Next
            Return Result.OrderBy(Function(x) x.Owner_Name).ThenBy(Function(x) x.Name).ToList()
        End Function
    End Module
End Namespace

''' <summary>A second account: the player (ID = Steam ID) and the owner account of his copy of the game.</summary>
Public Class clsPlayerLoginData
    Public Property ID As Long
    Public Property Name As String
    Public Property Owner_SteamID As Long
    Public Property Owner_Name As String
End Class
