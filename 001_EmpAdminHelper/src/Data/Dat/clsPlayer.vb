Imports Newtonsoft.Json

''' <summary>
''' A player of the server. Id is the player's Steam ID; Private_ID is his entity id in the game.
''' </summary>
Partial Public Class clsPlayer
    Inherits BaseEntity

    Public Property Private_ID As Integer
    Public Property Name As String
    Public Property Playfield As String
    Public Property Coordinates As New clsCoordinates
    Public Property Online As Boolean
    Public Property Faction_ID As Integer
    Public Property Faction_Abrev As String

    ''' <summary>Rights of the player inside his faction.</summary>
    Public Property Faction_Rights As eFaction_Rights
    Public Property Role As ePlayerRole
    ''' <summary>Steam ID of the account owner when this account is a family-share account.</summary>
    Public Property Owner_SteamID As Long
    Public Property IsFamilyShare As Boolean
    Public Property Origin As Integer
    ''' <summary>Client id of the current connection.</summary>
    Public Property CurrentClientID As Integer

    Public Property Creation As Date
    ''' <summary>Date of the player's last reset.</summary>
    Public Property Letzte_Reset As Date
    ''' <summary>Date of the last change of the player's data.</summary>
    Public Property Letzte_Aenderung As Date
    Public Property Last_Activity As Date
    Public Property Online_Since As Date
    Public Property Last_Death As Date
    Public Property Last_Warp As Date
    Public Property Playtime_Hours As Integer
    ''' <summary>Number of deaths.</summary>
    Public Property Tode As Integer
    ''' <summary>Set on a death until the next playfield log entry took it over.</summary>
    Public Property Recent_Death As Boolean

    Public Property Baned As Boolean
    Public Property BanedUntil As Date
    Public Property HinderAutoBan As Boolean
    Public Property Remember As Boolean
    ''' <summary>The player's file could not be read.</summary>
    Public Property Inventory_Defekt As Boolean

    ''' <summary>Structure id of the player's home; 0 when none is set.</summary>
    Public Property Home_Structure As Long
    Public Property Playfield_Start As String
    Public Property Forced_Playfield As String
    Public Property Start_Offline_Jobs As Boolean
    ''' <summary>When the survival kit was given; the year 1900 means not yet.</summary>
    Public Property Bonus_Given As Date = New Date(1900, 1, 1)
    Public Property LastCbDestroy As Date
    Public Property LastCbGoToShip As Date
    ''' <summary>Day of the month the message of the day was last shown.</summary>
    Public Property LastMotD As Integer

    ''' <summary>The player's playfield log, loaded for display only (not stored with the player).</summary>
    <JsonIgnore>
    Public Property PlayfieldLog As IEnumerable
    ''' <summary>The player's activities, loaded for display only (not stored with the player).</summary>
    <JsonIgnore>
    Public Property PlayerActivity As IEnumerable

    ''' <summary>True for the empty player that lookups return when nothing was found.</summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Id = 0
        End Get
    End Property

    ''' <summary>A detached copy of the player (with its own coordinates) for queries.</summary>
    Public Function ToPlayerTemp() As clsPlayer
        Dim Copy = CType(MemberwiseClone(), clsPlayer)
        Copy.Coordinates = New clsCoordinates(Coordinates.NS, Coordinates.Height, Coordinates.EW)
        Copy.PropertyChangedEvent = Nothing
        Return Copy
    End Function

    ''' <summary>
    ''' Takes the abbreviation of the player's faction from the faction store; a faction that is no longer
    ''' there is removed from the player.
    ''' </summary>
    Public Sub Check_Faction()
        If Faction_ID = 0 Then
            Faction_Abrev = ""
            Exit Sub
        End If
        Dim Faction = Faction_DataAccess.GetEntity_s(Faction_ID)
        If Faction.IsEmpty Then
            Faction_ID = 0
            Faction_Abrev = ""
        Else
            Faction_Abrev = Faction.Abreviation
        End If
    End Sub
End Class
