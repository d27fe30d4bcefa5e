Imports System.IO
Imports EmpAdminHelper
Imports Xunit

''' <summary>
''' The Log and Stat stores' queries, against a fresh store folder per test.
''' </summary>
<Collection("Store")>
Public Class LogStoreTests
    Inherits TempStore

    ''' <summary>
    ''' Adds every given row through the given access and saves them with a single SaveChanges. The
    ''' Using block then disposes that access, so callers pass a new access and must not use it
    ''' afterwards. With no rows, only SaveChanges runs.
    ''' </summary>
    Private Shared Sub Store(Of T As BaseEntity)(da As BaseDataAccess, ParamArray Rows As T())
        Using da
            For Each r In Rows
                da.Add(r)
            Next
            da.SaveChanges()
        End Using
    End Sub

    ''' <summary>Every Log/Stat access: latest date, rows since a date, Remove_Old, on the entity's own date.</summary>
    <Fact>
    Public Sub LatestAndRemoveOld_UseEachEntitysDate()
        ' Each entry maps an entity type to a factory rather than an instance, because one access
        ' is disposed halfway through each round and a second, fresh one is needed to read back
        ' the rows that stayed.
        Dim Accesses As New Dictionary(Of Type, Func(Of BaseDataAccess)) From {
            {GetType(clsChat), Function() New Chat_DataAccess}, {GetType(clsChatBot_Log), Function() New ChatBot_Log_DataAccess},
            {GetType(clsPlayer_Log), Function() New Player_Log_DataAccess}, {GetType(clsPlayerWarning_Log), Function() New PlayerWarning_Log_DataAccess},
            {GetType(clsPlayfield_Log), Function() New Playfield_Log_DataAccess}, {GetType(clsEntity_Coordinates_Log), Function() New Entity_Coordinates_Log_DataAccess},
            {GetType(clsIntruder_Log), Function() New Intruder_Log_DataAccess}, {GetType(clsPlayerActivity), Function() New PlayerActivity_DataAccess},
            {GetType(clsFactionActivity), Function() New FactionActivity_DataAccess}, {GetType(clsStatistics_Dedi), Function() New Statistics_Dedi_DataAccess},
            {GetType(clsStatistics_Playfield), Function() New Statistics_Playfield_DataAccess}, {GetType(clsAllianceDifference), Function() New AllianceDifference_DataAccess}}
        For Each kv In Accesses
            ' Only clsStatistics_Dedi keeps its date in EventTime; every other type here uses
            ' DateT. Reading the property by reflection lets one loop set and read dates on all
            ' twelve types.
            Dim DateProp = kv.Key.GetProperty(If(kv.Key Is GetType(clsStatistics_Dedi), "EventTime", "DateT"))
            ' Declared As Object, so Get_LatestDate, Get_Latest and Remove_Old are bound late, by
            ' name, on each concrete access at run time.
            Dim da As Object = kv.Value.Invoke()
            ' On an empty store the latest date is expected to be Date.MinValue.
            Assert.Equal(Date.MinValue, da.Get_LatestDate())
            ' Worked case: rows at 10 days, 2 days and 1 hour ago. Get_Latest(now minus 3 days)
            ' should give the 2-day and 1-hour rows. Remove_Old(5) should drop only the 10-day row
            ' and leave those same two.
            For Each d In {Now.AddDays(-10), Now.AddDays(-2), Now.AddHours(-1)}
                Dim e As BaseEntity = Activator.CreateInstance(kv.Key)
                DateProp.SetValue(e, d)
                da.Add(e)
            Next
            da.SaveChanges()
            ' A 5-second tolerance is needed because this Now is read later than the Now used to
            ' build the rows.
            Assert.Equal(Now.AddHours(-1), CDate(da.Get_LatestDate()), TimeSpan.FromSeconds(5))
            Assert.Equal(2, CType(da.Get_Latest(Now.AddDays(-3)), IEnumerable(Of BaseEntity)).Count())
            Assert.True(da.Remove_Old(5))
            ' Disposed here, so the rows left after Remove_Old are read back through a new access
            ' from the same factory.
            da.Dispose()
            Using again As BaseDataAccess = kv.Value.Invoke()
                Dim Left = again.GetAll.Cast(Of BaseEntity)().Select(Function(x) CDate(DateProp.GetValue(x))).ToList()
                Assert.Equal(2, Left.Count)
                ' The type name is the failure message, so a failure names the entity whose date
                ' was not used.
                Assert.True(Left.All(Function(x) x > Now.AddDays(-5)), kv.Key.Name)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub CoordinatesLog_ByEntityId_AndArea()
        ' Entity 7 has two rows on A: (0,0,0) now and (300,0,400) a minute earlier. Entity 8 is on
        ' A at (300,0,401). Entity 9 is at the origin but on B.
        Store(New Entity_Coordinates_Log_DataAccess,
              New clsEntity_Coordinates_Log With {.ID = 7, .DateT = Now, .Playfield = "A", .Coordinates = New clsCoordinates(0, 0, 0)},
              New clsEntity_Coordinates_Log With {.ID = 7, .DateT = Now.AddMinutes(-1), .Playfield = "A", .Coordinates = New clsCoordinates(300, 0, 400)},
              New clsEntity_Coordinates_Log With {.ID = 8, .DateT = Now, .Playfield = "A", .Coordinates = New clsCoordinates(300, 0, 401)},
              New clsEntity_Coordinates_Log With {.ID = 9, .DateT = Now, .Playfield = "B", .Coordinates = New clsCoordinates(0, 0, 0)})
        Dim Mine = Entity_Coordinates_Log_DataAccess.GetID_s(7)
        Assert.Equal(2, Mine.Count)
        ' The constructor's third value is EW, so 400 marks the row written a minute earlier. The
        ' test expects rows oldest first.
        Assert.Equal(400, Mine(0).EW)   ' oldest first
        ' Both rows share entity ID 7 yet are expected to have different BaseEntity Ids, so each
        ' logged position is its own stored row.
        Assert.NotEqual(CType(Mine(0), BaseEntity).Id, CType(Mine(1), BaseEntity).Id)
        ' Worked case, radius 500 around the origin on A. Entity 7's row at (300,0,400) lies
        ' exactly 500 away and is expected to be included. Entity 8's row, one unit further at
        ' 401, is expected to be left out. Entity 9 is expected to be excluded by its playfield.
        Dim Near = Entity_Coordinates_Log_DataAccess.GetArea_s(New clsCoordinates(0, 0, 0), "A", 500)
        Assert.Equal({7L, 7L}, Near.Select(Function(x) x.ID).ToArray())
    End Sub

    <Fact>
    Public Sub Warnings_OfPlayerAndHisFaction_NotOfFactionNone()
        ' Player 1 has no faction (0), player 2 is in faction 5, and player 3 also has faction 0.
        Store(New PlayerWarning_Log_DataAccess,
              New clsPlayerWarning_Log With {.Player_ID = 1, .Faction_ID = 0, .DateT = Now},
              New clsPlayerWarning_Log With {.Player_ID = 2, .Faction_ID = 5, .DateT = Now},
              New clsPlayerWarning_Log With {.Player_ID = 3, .Faction_ID = 0, .DateT = Now})
        ' Player 1 with faction 5 gives player 1's own row plus player 2's faction row, so 2. With
        ' faction 0 only player 1's row comes back, so player 3 is not matched through faction 0.
        Assert.Equal(2, PlayerWarning_Log_DataAccess.GetID_s(1, 5).Count)
        Assert.Single(PlayerWarning_Log_DataAccess.GetID_s(1, 0))
    End Sub

    <Fact>
    Public Sub PlayfieldLog_AddAndByPlayer()
        ' Add_s is expected to return 1 for the single row it wrote.
        Assert.Equal(1, Playfield_Log_DataAccess.Add_s(New clsPlayfield_Log With {.Player_ID = 4, .DateT = Now, .Playfield = "A"}))
        Playfield_Log_DataAccess.Add_s(New clsPlayfield_Log With {.Player_ID = 5, .DateT = Now, .Playfield = "B"})
        Assert.Equal("A", Playfield_Log_DataAccess.GetID_s(4).Single().Playfield)
    End Sub

    <Fact>
    Public Sub PlayerActivity_LastWarpAndItsIssueData()
        ' Before any activity, the last warp is an empty result rather than Nothing, and the issue
        ' data is an empty list.
        Assert.True(PlayerActivity_DataAccess.Get_LastWarp_s(1).IsEmpty)
        Assert.Empty(PlayerActivity_DataAccess.Get_LastWarpIssueData_s(1))
        ' Player 1 has two playfield changes (X to A, then A to B), then a Credits row, then an
        ' Online row. Player 2 has a later warp that must not be picked for player 1.
        Store(New PlayerActivity_DataAccess,
              New clsPlayerActivity With {.Player_ID = 1, .DateT = Now.AddMinutes(-30), .Activity = ePlayerActivityType.Playfield, .Before = "X", .After = "A"},
              New clsPlayerActivity With {.Player_ID = 1, .DateT = Now.AddMinutes(-10), .Activity = ePlayerActivityType.Playfield, .Before = "A", .After = "B"},
              New clsPlayerActivity With {.Player_ID = 1, .DateT = Now.AddMinutes(-5), .Activity = ePlayerActivityType.Credits},
              New clsPlayerActivity With {.Player_ID = 1, .DateT = Now.AddMinutes(-4), .Activity = ePlayerActivityType.Online},
              New clsPlayerActivity With {.Player_ID = 2, .DateT = Now, .Activity = ePlayerActivityType.Playfield, .Before = "C", .After = "D"})
        Dim Warp = PlayerActivity_DataAccess.Get_LastWarp_s(1)
        Assert.Equal("B", Warp.After)
        Dim Issue = PlayerActivity_DataAccess.Get_LastWarpIssueData_s(1)
        ' The issue data is expected newest first: the Online row after the last warp, then that
        ' warp itself. The Credits row and the earlier X to A warp are left out.
        Assert.Equal({ePlayerActivityType.Online, ePlayerActivityType.Playfield}, Issue.Select(Function(x) x.Activity).ToArray())
        Assert.Equal("A", Issue(1).Before)
        ' GetID_s counts all four of player 1's rows, whatever their activity type, and none of
        ' player 2's.
        Assert.Equal(4, PlayerActivity_DataAccess.GetID_s(1).Count)
    End Sub
End Class
