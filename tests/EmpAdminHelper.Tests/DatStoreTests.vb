Imports System.IO
Imports EmpAdminHelper
Imports Xunit

''' <summary>The Dat store's entities and queries, against a fresh store folder per test.</summary>
<Collection("Store")>
Public Class DatStoreTests
    Inherits TempStore

    ''' <summary>
    ''' Only the last Add passes True, and that one call saves all five rows. Alpha and Beta are
    ''' planets of Alpha Orbit. Delta Orbit names Alpha Orbit but is no planet. Each of Alpha, Beta
    ''' and Gamma sets a different wipe field, so each field alone must put a playfield into the
    ''' auto-wipe list.
    ''' </summary>
    Private Shared Sub AddPlayfields()
        Using da As New Playfield_DataAccess
            da.Add(New clsPlayfield With {.Name = "Alpha", .IsPlanet = True, .Orbit_Name = "Alpha Orbit", .WipeStructureAfterHours = 24})
            da.Add(New clsPlayfield With {.Name = "Alpha Orbit"})
            da.Add(New clsPlayfield With {.Name = "Beta", .IsPlanet = True, .Orbit_Name = "Alpha Orbit", .WipeAfterHoursOnPlayfield = 5})
            da.Add(New clsPlayfield With {.Name = "Gamma", .IsPlanet = True, .Orbit_Name = "Gamma Orbit", .WipeStructureAfterNotTouchHours = 48})
            da.Add(New clsPlayfield With {.Name = "Delta Orbit", .Orbit_Name = "Alpha Orbit"}, True)
        End Using
    End Sub

    <Fact>
    Public Sub Playfield_Queries()
        AddPlayfields()
        ' The names come back sorted: Delta Orbit, added last, comes before Gamma.
        Assert.Equal({"Alpha", "Alpha Orbit", "Beta", "Delta Orbit", "Gamma"}, Playfield_DataAccess.GetPlayfields_s())
        Assert.Equal(24, Playfield_DataAccess.Find_Name_s("Alpha").WipeStructureAfterHours)
        ' A miss returns an empty clsPlayfield with Name Nothing, not Nothing itself, so callers
        ' can read its fields without a null check.
        Dim Missing = Playfield_DataAccess.Find_Name_s("Nowhere")
        Assert.NotNull(Missing)
        Assert.Null(Missing.Name)
        Assert.Equal({"Alpha", "Beta"}, Playfield_DataAccess.GetAll_Planets_s("Alpha Orbit").Select(Function(x) x.Name))
        Assert.Equal({"Alpha", "Beta", "Gamma"}, Playfield_DataAccess.GetAutoStructWipe_Playfields_s().Select(Function(x) x.Name))
    End Sub

    <Fact>
    Public Sub Playfield_Raus_And_RemoveAll()
        AddPlayfields()
        Using da As New Playfield_DataAccess
            ' Raus with False only marks the row. Beta stays listed until SaveChanges is called on
            ' the same instance.
            da.Raus("Beta", False)
            Assert.Contains("Beta", Playfield_DataAccess.GetPlayfields_s())
            da.SaveChanges()
        End Using
        Assert.DoesNotContain("Beta", Playfield_DataAccess.GetPlayfields_s())
        Assert.Equal(4, Playfield_DataAccess.GetPlayfields_s().Count)

        Using da As New Playfield_DataAccess
            ' RemoveAll reports True and takes effect without a separate SaveChanges.
            Assert.True(da.RemoveAll())
        End Using
        Assert.Empty(Playfield_DataAccess.GetPlayfields_s())
    End Sub

    <Fact>
    Public Sub Faction_Lookups_And_Delete()
        Using da As New Faction_DataAccess
            da.Add(New clsFaction With {.Id = 1000, .Abreviation = "ABC"})
            da.Add(New clsFaction With {.Id = 1001, .Abreviation = "XYZ"}, True)
        End Using
        ' Both lookups return an entity whose IsEmpty is set when nothing matches, never Nothing.
        Assert.Equal(1001L, Faction_DataAccess.Find_Abrev_s("XYZ").Id)
        Assert.True(Faction_DataAccess.Find_Abrev_s("QQQ").IsEmpty)
        Assert.Equal("ABC", Faction_DataAccess.GetEntity_s(1000).Abreviation)
        Assert.True(Faction_DataAccess.GetEntity_s(7).IsEmpty)

        Using da As New Faction_DataAccess
            ' With True the delete is written at once, and it removes only the faction with the
            ' given Id.
            da.WriteToDB_Delete(1000, True)
        End Using
        Assert.True(Faction_DataAccess.GetEntity_s(1000).IsEmpty)
        Assert.False(Faction_DataAccess.GetEntity_s(1001).IsEmpty)
    End Sub

    <Fact>
    Public Sub Item_GetAll_Aktiv_Only_Active()
        Using da As New Item_DataAccess
            da.Add(New clsItem With {.Id = 1, .Name = "Tool", .Aktiv = True})
            da.Add(New clsItem With {.Id = 2, .Name = "Old tool", .Aktiv = False})
            da.Add(New clsItem With {.Id = 3, .Name = "Lamp", .Aktiv = True}, True)
        End Using
        Using da As New Item_DataAccess
            Assert.Equal(3, da.GetAll.Cast(Of clsItem)().Count())
            ' GetAll_Aktiv drops the inactive item and keeps the others in Id order.
            Assert.Equal({1L, 3L}, da.GetAll_Aktiv.Cast(Of clsItem)().Select(Function(x) x.Id))
        End Using
    End Sub

    <Fact>
    Public Sub Player_Check_Faction()
        Using da As New Faction_DataAccess
            da.Add(New clsFaction With {.Id = 1000, .Abreviation = "ABC"}, True)
        End Using
        ' Check_Faction fills Faction_Abrev from the stored faction. For an Id with no stored
        ' faction it resets Faction_ID to 0 and the abbreviation to "", replacing the stale "OLD".
        Dim Member As New clsPlayer With {.Id = 76561198000000001, .Faction_ID = 1000}
        Member.Check_Faction()
        Assert.Equal("ABC", Member.Faction_Abrev)

        Dim Orphan As New clsPlayer With {.Id = 76561198000000002, .Faction_ID = 1002, .Faction_Abrev = "OLD"}
        Orphan.Check_Faction()
        Assert.Equal(0, Orphan.Faction_ID)
        Assert.Equal("", Orphan.Faction_Abrev)
    End Sub

    <Fact>
    Public Sub Player_Stored_Without_Display_Logs()
        Using da As New Player_DataAccess
            ' PlayfieldLog is set here but is not stored, so it reloads as Nothing. Bonus_Given is
            ' never set and reloads in the year 1900. The third coordinate argument is read back
            ' as EW.
            da.Add(New clsPlayer With {.Id = 76561198000000001, .Name = "Anna", .Coordinates = New clsCoordinates(1, 2, 3),
                   .PlayfieldLog = {"x"}}, True)
        End Using
        Using da As New Player_DataAccess
            Dim Anna = CType(da.GetEntity(76561198000000001), clsPlayer)
            Assert.Equal(1900, Anna.Bonus_Given.Year)
            Assert.Equal(3, Anna.Coordinates.EW)
            Assert.Null(Anna.PlayfieldLog)

            ' ToPlayerTemp copies the coordinates, so changing the copy's EW to 99 leaves Anna's
            ' at 3.
            Dim Temp = Anna.ToPlayerTemp
            Temp.Coordinates.EW = 99
            Assert.Equal(3, Anna.Coordinates.EW)
            Assert.Equal("Anna", Temp.Name)
        End Using
    End Sub
End Class
