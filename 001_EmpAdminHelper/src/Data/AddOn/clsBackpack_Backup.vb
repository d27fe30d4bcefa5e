''' <summary>
''' A backup of a player's backpack, taken at Time into the file Backup_Pfad.
''' </summary>
Public Class clsBackpack_Backup
    Inherits BaseEntity

    Public Property Time As DateTime
    Public Property SteamID As Long
    Public Property Backup_Pfad As String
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
End Class
