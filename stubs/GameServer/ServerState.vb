' Stand-in for the game's dedicated server: the state it holds (players, playfields, structures, chat, moderation lists).
Imports System.IO
Imports System.Xml.Serialization

''' <summary>One player as the dedicated server knows him.</summary>
Public Class GsPlayer
    Public SteamID As String
    Public EntityId As Integer
    Public Name As String
    Public FactionId As Integer
    Public Playfield As String
    Public X As Single
    Public Y As Single
    Public Z As Single
    Public Online As Boolean
    ''' <summary>The role as the console's role command sets it (an ePlayerRole name).</summary>
    Public Role As String = "Player"
    Public Credits As Double
End Class

''' <summary>One faction of the server.</summary>
Public Class GsFaction
    Public Id As Integer
    Public Abbrev As String
    Public Name As String
    ''' <summary>The ids of the factions allied with this one.</summary>
    Public Allies As New List(Of Integer)
End Class

''' <summary>One structure (base, ship...) of the server.</summary>
Public Class GsStructure
    Public Id As Integer
    Public Name As String
    ''' <summary>The type as the mod messages carry it (a number of the tool's eStruct_Type).</summary>
    Public Type As Integer
    Public FactionId As Integer
    ''' <summary>Entity id of the owning player when the structure is private, else 0.</summary>
    Public OwnerId As Integer
    Public Playfield As String
End Class

''' <summary>One chat line the server got or sent.</summary>
Public Class GsChatLine
    ''' <summary>"all", "faction" or "player".</summary>
    Public Target As String
    ''' <summary>Faction id or player entity id, empty for "all".</summary>
    Public Recipient As String
    ''' <summary>The priority word as sent (chatMessage, medium, high).</summary>
    Public Prio As String
    Public Sender As String
    Public Text As String
End Class

''' <summary>
''' The state of the stand-in server. Lists are public so tests and both ports read and change them;
''' lock <see cref="SyncRoot"/> when touching them from another thread.
''' </summary>
Public Class ServerState
    Public Players As New List(Of GsPlayer)
    Public Factions As New List(Of GsFaction)
    ''' <summary>Names of the loaded playfields.</summary>
    Public Playfields As New List(Of String)
    Public Structures As New List(Of GsStructure)
    Public Chat As New List(Of GsChatLine)
    ''' <summary>Steam IDs as the commands gave them.</summary>
    Public Kicked As New List(Of String)
    Public Banned As New List(Of String)
    Public Muted As New List(Of String)
    ''' <summary>Every console command line received after login, in order.</summary>
    Public Commands As New List(Of String)

    <XmlIgnore>
    Public ReadOnly SyncRoot As New Object

    ''' <summary>Finds a player by Steam ID, entity id or name.</summary>
    Public Function FindPlayer(Key As String) As GsPlayer
        SyncLock SyncRoot
            For Each P In Players
                If P.SteamID = Key OrElse P.EntityId.ToString = Key OrElse String.Equals(P.Name, Key, StringComparison.OrdinalIgnoreCase) Then Return P
            Next
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>Reads a state written by <see cref="Save"/> (XML).</summary>
    Public Shared Function Load(FileName As String) As ServerState
        Using FS As New FileStream(FileName, FileMode.Open, FileAccess.Read)
            Return DirectCast(New XmlSerializer(GetType(ServerState)).Deserialize(FS), ServerState)
        End Using
    End Function

    Public Sub Save(FileName As String)
        SyncLock SyncRoot
            Using FS As New FileStream(FileName, FileMode.Create, FileAccess.Write)
                Call New XmlSerializer(GetType(ServerState)).Serialize(FS, Me)
            End Using
        End SyncLock
    End Sub
End Class
