''' <summary>
''' A playfield of the server: its kind (planet/orbit, PvE/PvP), its position, and its structure limits and
''' wipe settings.
''' </summary>
Public Class clsPlayfield
    Inherits BaseEntity

    Public Property Name As String
    Public Property PlanetSize As Integer
    Public Property IsPlanet As Boolean
    Public Property IsPVE As Boolean
    ''' <summary>Whether the chat bot functions treat the playfield as PvE.</summary>
    Public Property IsPve_ForFunctions As Boolean
    Public Property IsEventPlayfield As Boolean
    Public Property StarterPlanet As Boolean
    ''' <summary>Name of the orbit playfield that belongs to this planet.</summary>
    Public Property Orbit_Name As String
    Public Property BelongsToOrigin As Integer

    ''' <summary>Position in the galaxy.</summary>
    Public Property NS As Integer
    Public Property Height As Integer
    Public Property EW As Integer

    ''' <summary>Hours after creation after which a structure is wiped (0 = never).</summary>
    Public Property WipeStructureAfterHours As Integer
    ''' <summary>Hours without a visit after which a structure is wiped (0 = never).</summary>
    Public Property WipeStructureAfterNotTouchHours As Integer
    ''' <summary>Hours after the structure's last warp onto the playfield after which it is wiped (0 = never).</summary>
    Public Property WipeAfterHoursOnPlayfield As Integer

    Public Property MaxStructures As Integer
    Public Property StructureControlCheck_EveryMinutes As Integer
    Public Property StructureControlCheck_MaxWarnings As Integer

    Public Property MaxFactionBase As Integer
    Public Property MaxFactionCV As Integer
    Public Property MaxFactionSV As Integer
    Public Property MaxFactionHV As Integer
    Public Property MaxPlayerBase As Integer
    Public Property MaxPlayerCV As Integer
    Public Property MaxPlayerSV As Integer
    Public Property MaxPlayerHV As Integer
    Public Property MaxClassBase As Integer
    Public Property MaxClassCV As Integer
    Public Property MaxClassSV As Integer
    Public Property MaxClassHV As Integer
    Public Property MaxBlocksBase As Integer
    Public Property MaxBlocksCV As Integer
    Public Property MaxBlocksSV As Integer
    Public Property MaxBlocksHV As Integer
    Public Property MaxAllianceBase As Integer
    Public Property MaxAllianceCV As Integer
    Public Property MaxAllianceSV As Integer
    Public Property MaxAllianceHV As Integer
End Class
