''' <summary>
''' A list of players: Sys.DStore.Player_Col holds every known player (loaded from the Dat store by DataStore.Load),
''' the chat bot and the windows make their own lists with New. The lookups return an empty player (IsEmpty)
''' instead of Nothing.
''' </summary>
Partial Public Class clsPlayer_Col
    Inherits List(Of clsPlayer)

    ''' <summary>The open access of the Dat store the players came from (DataStore.Player_DA); Nothing for a plain list.</summary>
    Friend Property DataAccess As Player_DataAccess

    Public Function Find_SteamID(SteamID As Long) As clsPlayer
        Return If(Me.FirstOrDefault(Function(x) x.Id = SteamID), New clsPlayer)
    End Function

    Public Function Find_PrivateID(PrivateID As Integer) As clsPlayer
        Return If(Me.FirstOrDefault(Function(x) x.Private_ID = PrivateID), New clsPlayer)
    End Function

    ''' <summary>The player with exactly this name (as a chat line shows it).</summary>
    Public Function Find_Name(Name As String) As clsPlayer
        Return If(Me.FirstOrDefault(Function(x) x.Name = Name), New clsPlayer)
    End Function

    ''' <summary>
    ''' The player a name typed in the chat means, case ignored: the player with exactly this name, or, with
    ''' StartOfName and no exact match, the player whose name begins with it. OnlyOnline: online players only.
    ''' When several players fit, Unique is set False and the empty player comes back.
    ''' </summary>
    Public Function Find_UniqueName(Name As String, ByRef Unique As Boolean, OnlyOnline As Boolean, StartOfName As Boolean) As clsPlayer
        Unique = True
        Dim Candidates = Me.Where(Function(x) x.Name IsNot Nothing AndAlso (Not OnlyOnline OrElse x.Online)).ToList()
        Dim Found = Candidates.Where(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)).ToList()
        If Found.Count = 0 AndAlso StartOfName Then
            Found = Candidates.Where(Function(x) x.Name.StartsWith(If(Name, ""), StringComparison.OrdinalIgnoreCase)).ToList()
        End If
        If Found.Count > 1 Then Unique = False
        Return If(Found.Count = 1, Found(0), New clsPlayer)
    End Function

    ''' <summary>The members of a faction.</summary>
    Public Function Get_Faction(Faction_ID As Integer) As List(Of clsPlayer)
        Return Me.Where(Function(x) x.Faction_ID = Faction_ID).ToList()
    End Function

    ''' <summary>
    ''' The online players on the player's playfield within MaxDistance of him (straight-line distance).
    ''' WithFaction: his faction's members too; WithSelf: the player himself too (found by his Steam ID, so a
    ''' ToPlayerTemp copy works).
    ''' </summary>
    Public Function Get_OnlineAndCloseBy(Player As clsPlayer, MaxDistance As Integer, WithFaction As Boolean, WithSelf As Boolean) As List(Of clsPlayer)
        Return Me.Where(Function(x) x.Online AndAlso x.Playfield = Player.Playfield AndAlso
                            (WithSelf OrElse x.Id <> Player.Id) AndAlso
                            (WithFaction OrElse Player.Faction_ID = 0 OrElse x.Faction_ID <> Player.Faction_ID) AndAlso
                            clsCoordinates.Get_Distance(Player.Coordinates, x.Coordinates) <= MaxDistance).ToList()
    End Function

    ''' <summary>The other online players nearby that are not in the player's faction.</summary>
    Public Function Get_OnlineAndCloseBy_Enemy(Player As clsPlayer, MaxDistance As Integer) As List(Of clsPlayer)
        Return Get_OnlineAndCloseBy(Player, MaxDistance, False, False)
    End Function

    ''' <summary>
    ''' Deletes a player and his history: takes him out of the list, deletes his row in the Dat store and his
    ''' entries in the player logs of the Log store (player log, activities, playfield log, chat bot log, warnings).
    ''' </summary>
    Public Sub RemoveCompletely(SteamID As Long)
        RemoveAll(Function(x) x.Id = SteamID)
        If DataAccess IsNot Nothing Then
            DataAccess.Remove(SteamID, True)
        Else
            Using da As New Player_DataAccess
                da.Remove(SteamID, True)
            End Using
        End If
        RemoveRows(Of clsPlayer_Log)(New Player_Log_DataAccess, Function(x) x.Player_ID = SteamID)
        RemoveRows(Of clsPlayerActivity)(New PlayerActivity_DataAccess, Function(x) x.Player_ID = SteamID)
        RemoveRows(Of clsPlayfield_Log)(New Playfield_Log_DataAccess, Function(x) x.Player_ID = SteamID)
        RemoveRows(Of clsChatBot_Log)(New ChatBot_Log_DataAccess, Function(x) x.Player_ID = SteamID)
        RemoveRows(Of clsPlayerWarning_Log)(New PlayerWarning_Log_DataAccess, Function(x) x.Player_ID = SteamID)
    End Sub

    Private Shared Sub RemoveRows(Of T As BaseEntity)(da As BaseDataAccess, Match As Func(Of T, Boolean))
        Using da
            For Each Entry In da.GetAll.OfType(Of T)().Where(Match).ToList()
                da.Remove(Entry, False)
            Next
            da.SaveChanges()
        End Using
    End Sub
End Class
