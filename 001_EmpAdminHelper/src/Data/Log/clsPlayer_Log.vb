''' <summary>
''' Something that happened to a player (kick, ban, reward, autominer trade...), by type.
''' </summary>
Public Class clsPlayer_Log
    Inherits BaseEntity

    Public Property DateT As Date
    ''' <summary>The player's Steam ID.</summary>
    Public Property Player_ID As Long
    Public Property Name As String
    Public Property Type As ePlayerLog_Type
    Public Property Text As String
End Class

Public Class Player_Log_DataAccess
    Inherits BaseLogDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsPlayer_Log)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsPlayer_Log)
        Using da As New Player_Log_DataAccess
            Return da.Items(Of clsPlayer_Log)().ToList()
        End Using
    End Function

    ''' <summary>The entries of one player (Steam ID), oldest first.</summary>
    Public Shared Function GetID_s(Player_ID As Long) As List(Of clsPlayer_Log)
        Using da As New Player_Log_DataAccess
            Return da.Items(Of clsPlayer_Log)().Where(Function(x) x.Player_ID = Player_ID).OrderBy(Function(x) x.DateT).ToList()
        End Using
    End Function

    ''' <summary>Writes what the tool did to the player (Steam ID), with his name as Player_Col holds it.</summary>
    Public Shared Sub Add_s(Player_ID As Long, Type As ePlayerLog_Type, Text As String)
        Using da As New Player_Log_DataAccess
            da.Add(New clsPlayer_Log With {.DateT = Now, .Player_ID = Player_ID, .Name = Sys.DStore.Player_Col.Find_SteamID(Player_ID).Name, .Type = Type, .Text = Text}, True)
        End Using
    End Sub

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsPlayer_Log)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsPlayer_Log)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsPlayer_Log)(Function(x) x.DateT, FromDate)
    End Function
End Class
