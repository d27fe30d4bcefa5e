Imports System.Collections.ObjectModel

''' <summary>
''' An online player as the main window's playfield grid shows him: a copy of his player's identity,
''' faction and playfield (CopyFrom).
''' </summary>
Public Class clsOnlinePlayer
    Inherits ObservableClass

    ''' <summary>The player's Steam ID; 0 for the new entry that Find_SteamID returns when he is not in the list.</summary>
    Public Property ID As Long
    Public Property Private_ID As Integer
    Public Property Name As String
    Public Property Faction_Abrev As String
    Public Property Playfield As String
    ''' <summary>The number of the player's structures (as CopyFrom found it).</summary>
    Public Property Struc As Integer

    ''' <summary>The player's name as the playfield grid shows it.</summary>
    Public ReadOnly Property DisplayName As String
        Get
            Return If(Name, "")
        End Get
    End Property

    ''' <summary>The player's PDA characters (row details of the playfield grid).</summary>
    Public Property PDACharacters_Col As New ObservableCollection(Of clsPDACharacter)

    ''' <summary>Takes the player's values; Notify tells a grid showing the entry to read them again.</summary>
    Public Sub CopyFrom(Player As clsPlayer, Notify As Boolean)
        ID = Player.Id
        Private_ID = Player.Private_ID
        Name = Player.Name
        Faction_Abrev = Player.Faction_Abrev
        Playfield = Player.Playfield
        Struc = Structure_DataAccess.Get_PlayerStructures_Count_s(Player, False, False, False)
        If Notify Then OnPropertyChanged(String.Empty)
    End Sub
End Class

''' <summary>A PDA character of an online player, as the row details of the playfield grid show it.</summary>
Public Class clsPDACharacter
    Public Property PDA_ID As Integer
    Public Property Name As String
    Public Property LastCheck As Date
    Public Property Level As Integer
    Public Property Exp As Integer
    Public Property Platin As Integer
    Public Property Male As Boolean
End Class

''' <summary>The players online now (Sys.DStore.OnlinePlayer_Col), kept up to date by the console's player events.</summary>
Public Class clsOnlinePlayer_Col
    Inherits List(Of clsOnlinePlayer)

    ''' <summary>The entry of this player, or a new entry with ID 0 (not added to the list).</summary>
    Public Function Find_SteamID(SteamID As Long) As clsOnlinePlayer
        Return If(Me.FirstOrDefault(Function(x) x.ID = SteamID), New clsOnlinePlayer)
    End Function

    ''' <summary>
    ''' The entries the playfield grid shows, sorted by playfield and name: those with a name and a playfield
    ''' (the same rule as the console's online count).
    ''' </summary>
    Public Function GetSortFilter_Playfield() As List(Of clsOnlinePlayer)
        Return Me.Where(Function(x) x.Name <> "" AndAlso x.Playfield <> "").OrderBy(Function(x) x.Playfield).ThenBy(Function(x) x.Name).ToList()
    End Function
End Class
