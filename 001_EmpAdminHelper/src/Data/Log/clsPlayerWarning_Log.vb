''' <summary>
''' A warning given to a player or to his faction.
''' </summary>
Public Class clsPlayerWarning_Log
    Inherits BaseEntity

    Public Property DateT As Date
    ''' <summary>The player's Steam ID.</summary>
    Public Property Player_ID As Long
    Public Property Faction_ID As Integer
    Public Property Name As String
    Public Property Text As String
End Class

Public Class PlayerWarning_Log_DataAccess
    Inherits BaseLogDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsPlayerWarning_Log)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsPlayerWarning_Log)
        Using da As New PlayerWarning_Log_DataAccess
            Return da.Items(Of clsPlayerWarning_Log)().ToList()
        End Using
    End Function

    ''' <summary>
    ''' The warnings of one player (Steam ID) and those of his faction, oldest first; faction 0 (none)
    ''' matches no faction warning.
    ''' </summary>
    Public Shared Function GetID_s(Player_ID As Long, Faction_ID As Integer) As List(Of clsPlayerWarning_Log)
        Using da As New PlayerWarning_Log_DataAccess
            Return da.Items(Of clsPlayerWarning_Log)().Where(Function(x) x.Player_ID = Player_ID OrElse (Faction_ID <> 0 AndAlso x.Faction_ID = Faction_ID)).OrderBy(Function(x) x.DateT).ToList()
        End Using
    End Function

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsPlayerWarning_Log)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsPlayerWarning_Log)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsPlayerWarning_Log)(Function(x) x.DateT, FromDate)
    End Function
End Class
