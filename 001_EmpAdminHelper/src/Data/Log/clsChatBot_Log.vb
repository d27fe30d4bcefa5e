''' <summary>
''' A chat-bot command a player used, and what came of it.
''' </summary>
Public Class clsChatBot_Log
    Inherits BaseEntity

    ''' <summary>
    ''' Timestamp that GetID_s sorts by and that the pruning and latest-date overrides below all
    ''' read.
    ''' </summary>
    Public Property DateT As Date
    ''' <summary>The player's Steam ID.</summary>
    Public Property Player_ID As Long
    Public Property Name As String
    Public Property Text As String
End Class

''' <summary>
''' Every shared method opens its own access object in a Using block, so each call gets a fresh
''' instance and disposes it before returning.
''' </summary>
Public Class ChatBot_Log_DataAccess
    Inherits BaseLogDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsChatBot_Log)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsChatBot_Log)
        Using da As New ChatBot_Log_DataAccess
            ' ToList runs the query while the instance is still open; the list is what survives
            ' disposal.
            Return da.Items(Of clsChatBot_Log)().ToList()
        End Using
    End Function

    ''' <summary>The entries of one player (Steam ID), oldest first.</summary>
    Public Shared Function GetID_s(Player_ID As Long) As List(Of clsChatBot_Log)
        Using da As New ChatBot_Log_DataAccess
            ' Matches on Steam ID; an unknown ID gives an empty list rather than Nothing.
            Return da.Items(Of clsChatBot_Log)().Where(Function(x) x.Player_ID = Player_ID).OrderBy(Function(x) x.DateT).ToList()
        End Using
    End Function

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsChatBot_Log)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsChatBot_Log)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsChatBot_Log)(Function(x) x.DateT, FromDate)
    End Function
End Class
