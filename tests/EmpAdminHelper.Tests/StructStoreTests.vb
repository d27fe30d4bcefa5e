Imports System.IO
Imports Xunit

''' <summary>
''' Structure queries, structure log and activities, against a fresh store folder per test.
''' </summary>
<Collection("Store")>
Public Class StructStoreTests
    Inherits TempStore

    ' Private_ID 11, faction 500, on "Orbit" at 0/0/0.
    Private ReadOnly Player As New clsPlayer With {.Id = 1, .Private_ID = 11, .Faction_ID = 500, .Playfield = "Orbit", .Coordinates = New clsCoordinates(0, 0, 0)}

    ''' <summary>
    ''' NS sets only the first coordinate, so the distance from the player at 0/0/0 equals NS.
    ''' </summary>
    Private Shared Function S(Id As Long, Typ As eStruct_Type, Owner As eOwnership, OwnerId As Integer, Optional Playfield As String = "Orbit", Optional NS As Integer = 0, Optional Deleted As Boolean = False) As clsStructure
        Return New clsStructure With {.Id = Id, .Name = "S" & Id, .Typ = Typ, .Owner_Typ = Owner, .Owner_ID = OwnerId, .Playfield = Playfield, .Coordinates = New clsCoordinates(NS, 0, 0), .Deleted = Deleted, .LastVisited = Now}
    End Function

    Private Shared Sub Store(ParamArray Structures As clsStructure())
        Using da As New Structure_DataAccess
            For Each x In Structures
                da.Add(x)
            Next
            da.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Sorted ids make the asserts independent of the store's order.
    ''' </summary>
    Private Shared Function Ids(List As IEnumerable(Of clsStructure)) As Long()
        Return List.Select(Function(x) x.ID).OrderBy(Function(x) x).ToArray()
    End Function

    <Fact>
    Public Sub PlayerStructures_FollowOwnerRules_AndCounts()
        ' Player 11 is in faction 500. The rows mix own, other and Zirax owners, another
        ' playfield, and one deleted row.
        Store(S(101, eStruct_Type.CV, eOwnership.Privat, 11),
              S(102, eStruct_Type.Base, eOwnership.Faction, 500, "Planet"),
              S(103, eStruct_Type.SV, eOwnership.Privat, 12),
              S(104, eStruct_Type.Base, eOwnership.Faction, 501),
              S(105, eStruct_Type.Base, eOwnership.Zirax, 11),
              S(106, eStruct_Type.SV, eOwnership.Privat, 11, Deleted:=True))

        ' With False the list holds private rows of 11 and faction 500 rows on any playfield,
        ' deleted included. The Zirax row 105 is left out although its owner id is 11.
        Assert.Equal({101L, 102L, 106L}, Ids(Structure_DataAccess.Get_PlayerStructures_s(Player, False)))
        Assert.Equal({101L, 106L}, Ids(Structure_DataAccess.Get_PlayerStructures_s(Player, True)))
        ' This count of 2 covers 101 and 102 and skips the deleted 106. With the first flag True
        ' only private 101 is counted; with the last flag True, 106 is counted as well.
        Assert.Equal(2, Structure_DataAccess.Get_PlayerStructures_Count_s(Player, False, False, False))
        Assert.Equal(1, Structure_DataAccess.Get_PlayerStructures_Count_s(Player, True, False, False))
        Assert.Equal(3, Structure_DataAccess.Get_PlayerStructures_Count_s(Player, False, False, True))
        ' Every privately or faction owned row counts, whoever the owner is; the Zirax row 105
        ' does not.
        Assert.Equal({101L, 102L, 103L, 104L, 106L}, Ids(Structure_DataAccess.Get_AllPlayerStructures_s))
        ' A playfield query ignores owner and the deleted mark; only 102 on "Planet" is missing.
        Assert.Equal({101L, 103L, 104L, 105L, 106L}, Ids(Structure_DataAccess.Get_Playfield_s("Orbit")))

        ' The game's id is the row key; a missing id gives an empty structure.
        Dim Back = Structure_DataAccess.GetEntity_s(102)
        Assert.Equal("Planet", Back.Playfield)
        Assert.Equal(eOwnership.Faction, Back.Owner_Typ)
        Assert.True(Structure_DataAccess.GetEntity_s(999).IsEmpty)
    End Sub

    <Fact>
    Public Sub EnemyStructuresNearby_LeaveOutOwnFactionFarDeletedAndOtherPlayfields()
        Store(S(201, eStruct_Type.Base, eOwnership.Privat, 12, NS:=50),
              S(202, eStruct_Type.Base, eOwnership.Privat, 12, NS:=150),
              S(203, eStruct_Type.Base, eOwnership.Faction, 500, NS:=10),
              S(204, eStruct_Type.Base, eOwnership.Privat, 11, NS:=10),
              S(205, eStruct_Type.Base, eOwnership.Zirax, 0, NS:=20),
              S(206, eStruct_Type.Base, eOwnership.Privat, 12, "Planet", NS:=5),
              S(207, eStruct_Type.Base, eOwnership.Faction, 501, NS:=99, Deleted:=True))

        ' Within 100: 201 at 50 and Zirax 205 at 20. 202 is too far, 203 and 204 are the player's
        ' own, 206 is on another playfield, and 207 is deleted. The True flag drops 205.
        Assert.Equal({201L, 205L}, Ids(Structure_DataAccess.Get_EnemyStructures_Nearby_s(Player, 100, False)))
        Assert.Equal({201L}, Ids(Structure_DataAccess.Get_EnemyStructures_Nearby_s(Player, 100, True)))
    End Sub

    <Fact>
    Public Sub ShipsNearby_ChoosesKinds_AroundAnyPlayer()
        ' Other sits on "Planet" at 1000, so 303 at 1010 is 10 away from them.
        Dim Other As New clsPlayer With {.Id = 2, .Private_ID = 12, .Playfield = "Planet", .Coordinates = New clsCoordinates(1000, 0, 0)}
        Store(S(301, eStruct_Type.CV, eOwnership.Privat, 99, NS:=30),
              S(302, eStruct_Type.SV, eOwnership.Privat, 99, NS:=30),
              S(303, eStruct_Type.Hover, eOwnership.Privat, 99, "Planet", NS:=1010),
              S(304, eStruct_Type.Base, eOwnership.Privat, 99, NS:=1),
              S(305, eStruct_Type.CV, eOwnership.Privat, 99, NS:=500),
              S(306, eStruct_Type.CV, eOwnership.Privat, 99, "Planet", NS:=0))

        Dim Players As New List(Of clsPlayer) From {Player, Other}
        ' Across both calls the three flags pick SV, CV and hover in that order, and the base 304
        ' is never listed. Here 305 at 500 and 306 at 1000 from Other fall outside 100.
        Assert.Equal({301L, 303L}, Ids(Structure_DataAccess.Get_ShipsNearby_s(Players, 100, False, True, True)))
        Assert.Equal({301L, 302L, 305L, 306L}, Ids(Structure_DataAccess.Get_ShipsNearby_s(Players, 10000000, True, True, False)))
    End Sub

    <Fact>
    Public Sub Ignore_And_RemoveOld_TakeRowsOut()
        ' 402 is deleted and old, 403 alive and old, 404 deleted and recent, 401 alive and recent.
        Dim Old = S(402, eStruct_Type.CV, eOwnership.Privat, 11, Deleted:=True)
        Old.LastVisited = Now.AddDays(-10)
        Dim OldAlive = S(403, eStruct_Type.CV, eOwnership.Privat, 11)
        OldAlive.LastVisited = Now.AddDays(-10)
        Store(S(401, eStruct_Type.CV, eOwnership.Privat, 11), Old, OldAlive, S(404, eStruct_Type.CV, eOwnership.Privat, 11, Deleted:=True))

        Using da As New Structure_DataAccess
            ' Ignore takes 401 out once the changes are saved.
            da.Ignore(401, False)
            da.SaveChanges()
        End Using
        Using da As New Structure_DataAccess
            ' Remove_Old(5) takes out only rows that are both deleted and older than 5 days: 402.
            ' It keeps the old but live 403 and the recent 404.
            Assert.True(da.Remove_Old(5))
        End Using
        Assert.Equal({403L, 404L}, Ids(Structure_DataAccess.GetAll_s().Cast(Of clsStructure)()))
    End Sub

    <Fact>
    Public Sub StructureLog_GetID_ByStructure_AndRemoveOld()
        Using da As New Structure_Log_DataAccess
            ' ID 7 has a current row and one 30 days old. Remove_Old(7) drops only the old one,
            ' leaving two rows in all.
            da.Add(New clsStructure_Log With {.ID = 7, .DateT = Now, .Old_Playfield = "A", .New_Playfield = "B"})
            da.Add(New clsStructure_Log With {.ID = 7, .DateT = Now.AddDays(-30), .Old_Playfield = "B", .New_Playfield = "C"})
            da.Add(New clsStructure_Log With {.ID = 8, .DateT = Now})
            da.SaveChanges()
            Assert.True(da.Remove_Old(7))
        End Using

        Dim Log = Structure_Log_DataAccess.GetID_s(7)
        Assert.Equal("A", Log.Single().Old_Playfield)
        Assert.Equal(2, Structure_Log_DataAccess.GetAll_s().Count())
    End Sub

    <Fact>
    Public Sub StructureActivity_LatestSinceDate_ById_AndRemoveOld()
        Dim Day As New Date(2024, 5, 1)
        Using da As New StructureActivity_DataAccess
            ' An empty store reports Date.MinValue as its latest date.
            Assert.Equal(Date.MinValue, da.Get_LatestDate())
            da.Add(New clsStructureActivity With {.ID = 7, .DateT = Day, .Activity = eStructureActivityType.Warped})
            da.Add(New clsStructureActivity With {.ID = 7, .DateT = Day.AddHours(2), .Activity = eStructureActivityType.Destroyed})
            da.Add(New clsStructureActivity With {.ID = 8, .DateT = Day.AddHours(1), .Activity = eStructureActivityType.Touched})
            ' The saving Add also writes the three unsaved rows before it.
            da.Add(New clsStructureActivity With {.ID = 8, .DateT = Now, .Activity = eStructureActivityType.Spawned}, True)
        End Using

        Using da As New StructureActivity_DataAccess
            Assert.True(da.Get_LatestDate() > Day.AddHours(2))
            ' Get_Latest returns rows strictly after the date: the Warped row at exactly that day
            ' is left out.
            Assert.Equal(New eStructureActivityType() {eStructureActivityType.Touched, eStructureActivityType.Destroyed, eStructureActivityType.Spawned},
                         da.Get_Latest(Day).Cast(Of clsStructureActivity)().OrderBy(Function(x) x.DateT).Select(Function(x) x.Activity).ToArray())
            ' Only the row stamped now is younger than one day; every row on the fixed day goes.
            Assert.True(da.Remove_Old(1))
            Assert.Equal(eStructureActivityType.Spawned, CType(da.Get_Latest(Date.MinValue).Single(), clsStructureActivity).Activity)
        End Using
        Assert.Empty(StructureActivity_DataAccess.GetID_s(7))
        Assert.Single(StructureActivity_DataAccess.GetID_s(8))
    End Sub
End Class
