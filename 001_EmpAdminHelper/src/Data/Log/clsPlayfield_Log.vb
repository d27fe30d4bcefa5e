''' <summary>
''' A player entering or leaving a playfield or the server: who, where, his deaths at that moment.
''' </summary>
Public Class clsPlayfield_Log
    Inherits BaseEntity

    Public Property DateT As Date
    Public Property Action As ePlayfieldLogAction
    ''' <summary>The player's Steam ID.</summary>
    Public Property Player_ID As Long
    Public Property Name As String
    Public Property Faction As String
    Public Property Playfield As String
    Public Property Death As Integer
    Public Property Recent_Death As Boolean
    Public Property Coordinates As New clsCoordinates
End Class

Public Class Playfield_Log_DataAccess
    Inherits BaseLogDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsPlayfield_Log)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsPlayfield_Log)
        Using da As New Playfield_Log_DataAccess
            Return da.Items(Of clsPlayfield_Log)().ToList()
        End Using
    End Function

    ''' <summary>The entries of one player (Steam ID), oldest first.</summary>
    Public Shared Function GetID_s(Player_ID As Long) As List(Of clsPlayfield_Log)
        Using da As New Playfield_Log_DataAccess
            Return da.Items(Of clsPlayfield_Log)().Where(Function(x) x.Player_ID = Player_ID).OrderBy(Function(x) x.DateT).ToList()
        End Using
    End Function

    ''' <summary>Stores one entry at once; returns the number of rows written.</summary>
    Public Shared Function Add_s(Entry As clsPlayfield_Log) As Integer
        Using da As New Playfield_Log_DataAccess
            da.Add(Entry)
            Return da.SaveChanges()
        End Using
    End Function

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsPlayfield_Log)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsPlayfield_Log)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsPlayfield_Log)(Function(x) x.DateT, FromDate)
    End Function
End Class
