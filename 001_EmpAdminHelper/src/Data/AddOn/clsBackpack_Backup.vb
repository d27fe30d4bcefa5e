Imports System.IO

''' <summary>
''' A backup of a player's inventory (toolbar and bag, as clsPlayer.Inventar_Col), kept with the row. GameFile takes
''' one whenever it reads a player's file while Activate_BackpackBackup is on: Time is the file's time of writing,
''' Backup_Pfad the file it was read from.
''' </summary>
Public Class clsBackpack_Backup
    Inherits BaseEntity

    Public Property Time As DateTime
    Public Property SteamID As Long
    Public Property Backup_Pfad As String
    ''' <summary>The inventory's slots at Time.</summary>
    Public Property Inventar_Col As New clsInventar_Col

    ''' <summary>A backup of the inventory the player's file F gave him (a copy: later changes of the player leave it).</summary>
    Friend Shared Function FromPlayer(Player As clsPlayer, F As FileInfo) As clsBackpack_Backup
        Return New clsBackpack_Backup With {.Time = F.LastWriteTime, .SteamID = Player.Id, .Backup_Pfad = F.FullName,
                                            .Inventar_Col = Player.Inventar_Col.CopyInto()}
    End Function
End Class

Public Class Backpack_Backup_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsBackpack_Backup)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsBackpack_Backup)
        Using da As New Backpack_Backup_DataAccess
            Return da.Items(Of clsBackpack_Backup)().ToList()
        End Using
    End Function

    ''' <summary>The backups of one player.</summary>
    Public Shared Function GetID_s(SteamID As Long) As List(Of clsBackpack_Backup)
        Using da As New Backpack_Backup_DataAccess
            Return da.Items(Of clsBackpack_Backup)().Where(Function(b) b.SteamID = SteamID).ToList()
        End Using
    End Function

    ''' <summary>
    ''' Stores the backups that are not stored yet: one of the same player with the same Time (the same state of his
    ''' file, read again) is left out.
    ''' </summary>
    Friend Shared Sub Add_s(Backups As IEnumerable(Of clsBackpack_Backup))
        Using da As New Backpack_Backup_DataAccess
            Dim Known As New HashSet(Of String)(da.Items(Of clsBackpack_Backup)().Select(Function(b) Key(b)))
            Dim Added = False
            For Each B In Backups
                If Not Known.Add(Key(B)) Then Continue For
                da.Add(B)
                Added = True
            Next
            If Added Then da.SaveChanges()
        End Using
    End Sub

    Private Shared Function Key(B As clsBackpack_Backup) As String
        Return B.SteamID & "|" & B.Time.ToUniversalTime().Ticks
    End Function
End Class
