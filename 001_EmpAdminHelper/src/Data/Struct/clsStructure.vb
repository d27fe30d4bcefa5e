Imports System.ComponentModel
Imports Newtonsoft.Json

''' <summary>
''' A structure (base, ship, ...) of the server. Id is its entity id in the game.
''' Owner_Typ Privat: Owner_ID is the owning player's Private_ID; Owner_Typ Faction: Owner_ID is the faction's id.
''' </summary>
Public Class clsStructure
    Inherits BaseEntity
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property Name As String
    Public Property Typ As eStruct_Type
    Public Property Playfield As String
    Public Property Coordinates As New clsCoordinates
    Public Property Rotation As New clsRotation
    Public Property Owner_Typ As eOwnership
    Public Property Owner_ID As Integer
    ''' <summary>Name of the owner, as shown to the admin.</summary>
    Public Property Owner As String
    ''' <summary>Powered on.</summary>
    Public Property Aktiv As Boolean
    ''' <summary>No longer in the game; the row is kept until Remove_Old.</summary>
    Public Property Deleted As Boolean
    Public Property Created_Date As Date
    ''' <summary>Last time a player was at the structure.</summary>
    Public Property LastVisited As Date
    Public Property Last_Warp As Date

    ''' <summary>The structure's log, loaded for display only (not stored with the structure).</summary>
    <JsonIgnore>
    Public Property StructureLog As List(Of clsStructure_Log)
    ''' <summary>The structure's coordinate log, loaded for display only.</summary>
    <JsonIgnore>
    Public Property CoordinateLog As IEnumerable
    ''' <summary>The structure's activities, loaded for display only.</summary>
    <JsonIgnore>
    Public Property ActivityLog As List(Of clsStructureActivity)

    ''' <summary>True for the empty structure that lookups return when nothing was found.</summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Id = 0
        End Get
    End Property

    ''' <summary>Owned privately by the player (his Private_ID) or by his faction.</summary>
    Public Function BelongsTo(Player As clsPlayer) As Boolean
        Return (Owner_Typ = eOwnership.Privat AndAlso Owner_ID = Player.Private_ID) OrElse
               (Owner_Typ = eOwnership.Faction AndAlso Player.Faction_ID <> 0 AndAlso Owner_ID = Player.Faction_ID)
    End Function

    ''' <summary>Tells the views that the coordinates were changed.</summary>
    Public Sub Refresh_Coordinates()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Coordinates)))
    End Sub
End Class

''' <summary>The structures in the Struct store.</summary>
Public Class Structure_DataAccess
    Inherits BaseStructDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsStructure)
        End Get
    End Property

    ''' <summary>All structures.</summary>
    Public Shared Function GetAll_s() As IEnumerable(Of BaseEntity)
        Using da As New Structure_DataAccess
            Return da.Items(Of clsStructure)().ToList()
        End Using
    End Function

    ''' <summary>The structure with this id, or an empty one (never Nothing).</summary>
    Public Shared Function GetEntity_s(Id As Long) As clsStructure
        Using da As New Structure_DataAccess
            Return If(CType(da.GetEntity(Id), clsStructure), New clsStructure)
        End Using
    End Function

    ''' <summary>The player's structures: his private ones, and unless OnlyPrivate those of his faction.</summary>
    Public Shared Function Get_PlayerStructures_s(Player As clsPlayer, OnlyPrivate As Boolean) As List(Of clsStructure)
        Using da As New Structure_DataAccess
            Return da.PlayerStructures(Player, OnlyPrivate).ToList()
        End Using
    End Function

    ''' <summary>
    ''' Counts the player's structures (as Get_PlayerStructures_s); OnlyPlayfield: only those on his playfield;
    ''' WithDeleted: deleted ones too.
    ''' </summary>
    Public Shared Function Get_PlayerStructures_Count_s(Player As clsPlayer, OnlyPlayfield As Boolean, OnlyPrivate As Boolean, WithDeleted As Boolean) As Integer
        Using da As New Structure_DataAccess
            Return da.PlayerStructures(Player, OnlyPrivate).Count(Function(s) (WithDeleted OrElse Not s.Deleted) AndAlso (Not OnlyPlayfield OrElse s.Playfield = Player.Playfield))
        End Using
    End Function

    ''' <summary>All structures owned by players (privately or by a player faction).</summary>
    Public Shared ReadOnly Property Get_AllPlayerStructures_s As List(Of clsStructure)
        Get
            Using da As New Structure_DataAccess
                Return da.Items(Of clsStructure)().Where(Function(s) s.Owner_Typ = eOwnership.Privat OrElse s.Owner_Typ = eOwnership.Faction).ToList()
            End Using
        End Get
    End Property

    ''' <summary>
    ''' The structures on the player's playfield within MaxDistance of him that belong neither to him nor to his
    ''' faction (deleted ones left out); OnlyPlayerOwned: only those owned by other players or player factions.
    ''' </summary>
    Public Shared Function Get_EnemyStructures_Nearby_s(Player As clsPlayer, MaxDistance As Integer, OnlyPlayerOwned As Boolean) As List(Of clsStructure)
        Using da As New Structure_DataAccess
            Return da.Items(Of clsStructure)().Where(Function(s) Not s.Deleted AndAlso s.Playfield = Player.Playfield AndAlso Not s.BelongsTo(Player) AndAlso
                (Not OnlyPlayerOwned OrElse s.Owner_Typ = eOwnership.Privat OrElse s.Owner_Typ = eOwnership.Faction) AndAlso
                clsCoordinates.Get_Distance(Player.Coordinates, s.Coordinates) <= MaxDistance).ToList()
        End Using
    End Function

    ''' <summary>The structures on a playfield.</summary>
    Public Shared Function Get_Playfield_s(Playfield As String) As List(Of clsStructure)
        Using da As New Structure_DataAccess
            Return da.Items(Of clsStructure)().Where(Function(s) s.Playfield = Playfield).ToList()
        End Using
    End Function

    ''' <summary>
    ''' The ships of the chosen kinds (SV, CV, HV) that are on the playfield of one of the players and within
    ''' MaxDistance of him (deleted ones left out).
    ''' </summary>
    Public Shared Function Get_ShipsNearby_s(Players As IEnumerable(Of clsPlayer), MaxDistance As Integer, SV As Boolean, CV As Boolean, HV As Boolean) As List(Of clsStructure)
        Using da As New Structure_DataAccess
            Return da.Items(Of clsStructure)().Where(Function(s) Not s.Deleted AndAlso
                ((SV AndAlso s.Typ = eStruct_Type.SV) OrElse (CV AndAlso s.Typ = eStruct_Type.CV) OrElse (HV AndAlso s.Typ = eStruct_Type.Hover)) AndAlso
                Players.Any(Function(p) s.Playfield = p.Playfield AndAlso clsCoordinates.Get_Distance(p.Coordinates, s.Coordinates) <= MaxDistance)).ToList()
        End Using
    End Function

    ''' <summary>Takes the structure out of the list (it comes back with the next full structure list); saves when Save is True.</summary>
    Public Sub Ignore(Id As Long, Save As Boolean)
        Remove(Id, Save)
    End Sub

    ''' <summary>Removes the deleted structures not visited for Days days.</summary>
    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Dim Limit = Now.AddDays(-Days)
        For Each s In Items(Of clsStructure)().Where(Function(x) x.Deleted AndAlso x.LastVisited < Limit).ToList()
            Remove(s, False)
        Next
        SaveChanges()
        Return True
    End Function

    Private Function PlayerStructures(Player As clsPlayer, OnlyPrivate As Boolean) As IEnumerable(Of clsStructure)
        Return Items(Of clsStructure)().Where(Function(s) If(OnlyPrivate, s.Owner_Typ = eOwnership.Privat AndAlso s.Owner_ID = Player.Private_ID, s.BelongsTo(Player)))
    End Function
End Class
