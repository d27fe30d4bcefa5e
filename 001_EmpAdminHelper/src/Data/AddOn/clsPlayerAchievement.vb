''' <summary>
''' One achievement of one player: Achievement is the achievement's Key, Achieved whether he reached it.
''' </summary>
Public Class clsPlayerAchievement
    Inherits BaseEntity

    ''' <summary>
    ''' Needed for the New constraint on EntityTable(Of T), which a store table of this class
    ''' requires, and for building rows when they are read back from the store.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Id stays 0 here, so the next SaveChanges inserts the row and gives it its Id.
    ''' </summary>
    Public Sub New(SteamID As Long, Player_Name As String, Achievement As Long, Achievement_Name As String, Achieved As Boolean)
        Me.SteamID = SteamID
        Me.Player_Name = Player_Name
        Me.Achievement = Achievement
        Me.Achievement_Name = Achievement_Name
        Me.Achieved = Achieved
    End Sub

    Public Property SteamID As Long
    Public Property Player_Name As String
    Public Property Achievement As Long
    Public Property Achievement_Name As String
    Public Property Achieved As Boolean
End Class

Public Class PlayerAchievement_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsPlayerAchievement)
        End Get
    End Property
End Class
