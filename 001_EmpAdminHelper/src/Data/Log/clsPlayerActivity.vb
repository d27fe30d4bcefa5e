''' <summary>
''' A change of one of a player's values (playfield, online, faction, name...): the value before and after.
''' </summary>
Public Class clsPlayerActivity
    Inherits BaseEntity

    Public Property DateT As Date
    ''' <summary>The player's Steam ID.</summary>
    Public Property Player_ID As Long
    Public Property Activity As ePlayerActivityType
    Public Property Before As String = ""
    Public Property After As String = ""

    ''' <summary>True for the stand-in returned when no entry was found.</summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Player_ID = 0
        End Get
    End Property
End Class

Public Class PlayerActivity_DataAccess
    Inherits BaseStatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsPlayerActivity)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsPlayerActivity)
        Using da As New PlayerActivity_DataAccess
            Return da.Items(Of clsPlayerActivity)().ToList()
        End Using
    End Function

    ''' <summary>The activities of one player (Steam ID), oldest first.</summary>
    Public Shared Function GetID_s(Player_ID As Long) As List(Of clsPlayerActivity)
        Using da As New PlayerActivity_DataAccess
            Return da.Items(Of clsPlayerActivity)().Where(Function(x) x.Player_ID = Player_ID).OrderBy(Function(x) x.DateT).ToList()
        End Using
    End Function

    ''' <summary>The player's latest playfield change (warp); an empty entry (IsEmpty) when he has none.</summary>
    Public Shared Function Get_LastWarp_s(Player_ID As Long) As clsPlayerActivity
        Using da As New PlayerActivity_DataAccess
            Return If(da.Items(Of clsPlayerActivity)().Where(Function(x) x.Player_ID = Player_ID AndAlso x.Activity = ePlayerActivityType.Playfield).
                          OrderByDescending(Function(x) x.DateT).FirstOrDefault(), New clsPlayerActivity)
        End Using
    End Function

    ''' <summary>
    ''' What the warp rescue checks: the player's playfield and online changes from his latest warp on,
    ''' newest first (the warp itself last); empty when he never warped.
    ''' </summary>
    Public Shared Function Get_LastWarpIssueData_s(Player_ID As Long) As List(Of clsPlayerActivity)
        Using da As New PlayerActivity_DataAccess
            Dim Rows = da.Items(Of clsPlayerActivity)().Where(Function(x) x.Player_ID = Player_ID AndAlso (x.Activity = ePlayerActivityType.Playfield OrElse x.Activity = ePlayerActivityType.Online)).
                          OrderByDescending(Function(x) x.DateT).ToList()
            Dim LastWarp = Rows.FindIndex(Function(x) x.Activity = ePlayerActivityType.Playfield)
            Return Rows.Take(LastWarp + 1).ToList()
        End Using
    End Function

    ''' <summary>
    ''' Writes what the server tells of the player before the caller takes it over: going on- or offline, another
    ''' playfield (Before: the old one, After: the new one) and another name, which is taken over at once. A playfield
    ''' or name not given ("") or not known before is no change.
    ''' </summary>
    Public Shared Sub Add_Changes_s(Player As clsPlayer, Online As Boolean, Playfield As String, Name As String)
        Dim Rows As New List(Of clsPlayerActivity)
        Dim Change = Sub(Activity As ePlayerActivityType, Before As String, After As String)
                         If Trim(Before) <> "" AndAlso Trim(After) <> "" AndAlso Trim(Before) <> Trim(After) Then
                             Rows.Add(New clsPlayerActivity With {.DateT = Now, .Player_ID = Player.Id, .Activity = Activity, .Before = Trim(Before), .After = Trim(After)})
                         End If
                     End Sub
        Change(ePlayerActivityType.Online, Player.Online.ToString(), Online.ToString())
        Change(ePlayerActivityType.Playfield, Player.Playfield, Playfield)
        Change(ePlayerActivityType.Name, Player.Name, Name)
        If Rows.Count = 0 Then Exit Sub
        If Rows.Any(Function(x) x.Activity = ePlayerActivityType.Name) Then Player.Name = Trim(Name)
        Write(New PlayerActivity_DataAccess, Rows)
    End Sub

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsPlayerActivity)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsPlayerActivity)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsPlayerActivity)(Function(x) x.DateT, FromDate)
    End Function
End Class
