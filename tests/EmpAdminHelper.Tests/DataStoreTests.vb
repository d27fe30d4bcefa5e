Imports EmpAdminHelper
Imports Xunit

''' <summary>DataStore's collections: window sizes through the store, the player lookups and removal.</summary>
<Collection("Store")>
Public Class DataStoreTests
    Inherits TempStore

    ''' <summary>
    ''' Normal comes first and so is 0, which means a new FakeWindow starts Normal.
    ''' </summary>
    Public Enum FakeState
        Normal
        Minimized
        Maximized
    End Enum

    ''' <summary>Stands in for a window: the properties WindowSize_Col reads and sets late-bound.</summary>
    Public Class FakeWindow
        ''' <summary>
        ''' Any object works here if its properties have these names, because WindowSize_Col reaches
        ''' them late-bound. Width and Height start at 100, so a size that was never loaded is easy
        ''' to spot.
        ''' </summary>
        Public Property Left As Double
        Public Property Top As Double
        Public Property Width As Double = 100
        Public Property Height As Double = 100
        Public Property WindowState As FakeState
    End Class

    ''' <summary>
    ''' Load must come before Save. A DataStore that was never loaded writes nothing, as the test
    ''' below relies on.
    ''' </summary>
    Private Shared Function Loaded() As DataStore
        Dim ds As New DataStore
        ds.Load()
        Return ds
    End Function

    ''' <summary>
    ''' Builds a player who is online by default. Private_ID is Id Mod 1000, so 76561001 gives 1,
    ''' which Find_PrivateID(1) finds. NS fills the first coordinate, which the distance tests vary.
    ''' </summary>
    Private Shared Function P(Id As Long, Name As String, Optional Online As Boolean = True, Optional Faction As Integer = 0,
                              Optional Playfield As String = "Alpha", Optional NS As Integer = 0) As clsPlayer
        Return New clsPlayer With {.Id = Id, .Private_ID = CInt(Id Mod 1000), .Name = Name, .Online = Online, .Faction_ID = Faction,
                                   .Playfield = Playfield, .Coordinates = New clsCoordinates(NS, 0, 0)}
    End Function

    <Fact>
    Public Sub WindowSize_Remembered_Through_Store()
        Dim ds = Loaded()
        ' The second Save under "A" replaces the first, so only two entries remain: "A" and the
        ' one saved without a name. Top was left at 0 in the second Save, and it loads back as 0.
        ds.WindowSize_Col.Save(New FakeWindow With {.Left = 1, .Top = 2, .Width = 300, .Height = 200, .WindowState = FakeState.Maximized}, "A")
        ds.WindowSize_Col.Save(New FakeWindow With {.Left = 5, .Width = 310, .Height = 210, .WindowState = FakeState.Maximized}, "A")
        ds.WindowSize_Col.Save(New FakeWindow With {.Left = 9, .WindowState = FakeState.Minimized})
        ds.Save()
        ' If this Save wrote anything, it could overwrite the sizes that ds has just stored.
        Call New DataStore().Save() ' never loaded: writes nothing

        Dim ds2 = Loaded()
        Assert.Equal(2, ds2.WindowSize_Col.Count)
        Dim w As New FakeWindow
        ds2.WindowSize_Col.Load(w, "A")
        Assert.Equal({5.0, 0, 310, 210}, {w.Left, w.Top, w.Width, w.Height})
        Assert.Equal(FakeState.Maximized, w.WindowState)
        Dim Other As New FakeWindow With {.Left = 7}
        ' With an unknown name, Load leaves the window as it was, so Left stays 7.
        ds2.WindowSize_Col.Load(Other, "B")
        Assert.Equal(7.0, Other.Left)
        Dim m As New FakeWindow
        ' The entry saved without a name is read back with "". Its Minimized state returns as
        ' Normal while Left is restored.
        ds2.WindowSize_Col.Load(m, "")
        Assert.Equal(9.0, m.Left)
        Assert.Equal(FakeState.Normal, m.WindowState)
    End Sub

    <Fact>
    Public Sub Player_Lookups()
        Dim c As New clsPlayer_Col From {P(76561001, "Alice"), P(76561002, "Bob")}
        ' Find_Name matches case exactly, so "bob" misses "Bob". Every miss returns a player whose
        ' IsEmpty is set.
        Assert.Equal("Bob", c.Find_SteamID(76561002).Name)
        Assert.Equal("Alice", c.Find_PrivateID(1).Name)
        Assert.Equal(76561002L, c.Find_Name("Bob").Id)
        Assert.True(c.Find_SteamID(5).IsEmpty)
        Assert.True(c.Find_PrivateID(99).IsEmpty)
        Assert.True(c.Find_Name("bob").IsEmpty)
    End Sub

    <Fact>
    Public Sub Find_UniqueName_Rules()
        ' Max, Maxine and Marta all begin with "ma". Moritz is offline. Tom and tom are the same
        ' name when case is ignored, as the "MAX" lookup shows it is.
        Dim c As New clsPlayer_Col From {P(1, "Max"), P(2, "Maxine"), P(3, "Marta"), P(4, "Moritz", False), P(5, "Tom"), P(6, "tom")}
        Dim Unique As Boolean = False
        Assert.Equal(1L, c.Find_UniqueName("MAX", Unique, True, True).Id) ' an exact name wins over longer ones
        Assert.True(Unique)
        Assert.Equal(3L, c.Find_UniqueName("mar", Unique, True, True).Id)
        Assert.True(Unique)
        Assert.True(c.Find_UniqueName("ma", Unique, True, True).IsEmpty)
        Assert.False(Unique)
        Assert.True(c.Find_UniqueName("Tom", Unique, True, True).IsEmpty) ' two with this name
        Assert.False(Unique)
        ' Unique stays True here: finding nothing is not an ambiguity.
        Assert.True(c.Find_UniqueName("mar", Unique, True, False).IsEmpty) ' beginnings only with StartOfName
        Assert.True(Unique)
        Assert.True(c.Find_UniqueName("Moritz", Unique, True, True).IsEmpty) ' offline
        Assert.Equal(4L, c.Find_UniqueName("Moritz", Unique, False, True).Id)
    End Sub

    <Fact>
    Public Sub Get_OnlineAndCloseBy_Distance_And_Flags()
        ' Me is in faction 7, Mate in faction 7, Other in faction 8, and AtLimit has no faction.
        ' Only the NS coordinate varies, so the distance is just the NS difference. AtLimit at 100
        ' is inside the range 100, so the limit counts as reached, not exceeded.
        Dim Me1 = P(1, "Me", Faction:=7)
        Dim c As New clsPlayer_Col From {Me1, P(2, "AtLimit", NS:=100), P(3, "TooFar", NS:=101), P(4, "Offline", False),
                                         P(5, "ElseWhere", Playfield:="Beta"), P(6, "Mate", Faction:=7, NS:=-50), P(7, "Other", Faction:=8)}
        Dim Names = Function(l As List(Of clsPlayer)) l.Select(Function(x) x.Name).OrderBy(Function(x) x).ToArray()
        ' A temp copy of the player works as the center as well. The last argument decides whether
        ' the center player is included: Me appears only with True.
        Assert.Equal({"AtLimit", "Mate", "Me", "Other"}, Names(c.Get_OnlineAndCloseBy(Me1.ToPlayerTemp(), 100, True, True)))
        Assert.Equal({"AtLimit", "Mate", "Other"}, Names(c.Get_OnlineAndCloseBy(Me1, 100, True, False)))
        ' The enemy list also drops the same faction, so Mate goes while Other and AtLimit, with
        ' no faction, stay. Offline and ElseWhere are left out of every list.
        Assert.Equal({"AtLimit", "Other"}, Names(c.Get_OnlineAndCloseBy_Enemy(Me1, 100)))
        Assert.Equal({"AtLimit", "Mate", "Me", "Other", "TooFar"}, Names(c.Get_OnlineAndCloseBy(Me1, 101, True, True)))
    End Sub

    <Fact>
    Public Sub RemoveCompletely_Deletes_Player_And_Logs()
        Dim ds = Loaded()
        ' The players are saved first so they exist as stored rows. Player 11 gets a log and an
        ' activity row, and player 12 gets only a log.
        ds.Player_Col.AddRange({P(11, "Gone"), P(12, "Stays")})
        ds.Save()
        Using da As New Player_Log_DataAccess
            da.Add(New clsPlayer_Log With {.Player_ID = 11})
            da.Add(New clsPlayer_Log With {.Player_ID = 12}, True)
        End Using
        Using da As New PlayerActivity_DataAccess
            da.Add(New clsPlayerActivity With {.Player_ID = 11}, True)
        End Using

        ' RemoveCompletely takes 11 out of the collection and deletes its log and activity rows,
        ' while 12's log stays. The later Save must not bring player 11 back, and it must store
        ' the new name of 12.
        ds.Player_Col.RemoveCompletely(11)
        Assert.True(ds.Player_Col.Find_SteamID(11).IsEmpty)
        ds.Player_Col.Find_SteamID(12).Name = "Renamed"
        ds.Save()

        Dim ds2 = Loaded()
        Assert.Equal({"Renamed"}, ds2.Player_Col.Select(Function(x) x.Name))
        Assert.Equal({12L}, Player_Log_DataAccess.GetAll_s().Select(Function(x) x.Player_ID))
        Assert.Empty(PlayerActivity_DataAccess.GetAll_s())
    End Sub
End Class
