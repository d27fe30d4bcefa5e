Imports WELLEVAN
Imports Xunit

Public Class SectorYamlTests

    ''' <summary>
    ''' One solar system with one sector and one playfield row. The row's four strings are
    ''' coordinates, name, type and origin. Doubled quotes keep the commas inside the coordinate
    ''' string.
    ''' </summary>
    Private Const OneSystem As String =
"GalaxyMode: false
Build: 1
Description: test
SolarSystems:
- Name: Alpha
  Coordinates: [10, 0, -5]
  Sectors:
  - Coordinates: [1, 2, 3]
    Color: 0.5, 1, 0
    Icon: circle
    SectorMapType: Planet
    Playfields:
    - [ ""0, 1, 0"", Home, Temperate, ""Alpha:2"" ]
    Allow: [ Human ]
"

    <Fact>
    Public Sub EditedSolarSystem_SurvivesWriteAndRead()
        Using f As New TempFile(OneSystem)
            Dim file = SectorYamlData.Deserialize(f.FullName)
            Dim system = EAH_SolarSystem.FromSolarSystem(file.SolarSystems(0))
            ' The lowercase "circle" in the YAML already maps to eSectorIcon.Circle before any
            ' edit.
            Assert.Equal(eSectorIcon.Circle, system.Sectors(0).Icon)
            system.Name = "Beta"
            system.Sectors(0).Coordinates = New EAH_Vector3(4, 5, 6)
            system.Sectors(0).Playfields(0).Name = "Base"
            ' The edited model only reaches the file once ToSolarSystem's result replaces the list
            ' entry; otherwise Serialize writes the original system.
            file.SolarSystems(0) = system.ToSolarSystem()
            SectorYamlData.Serialize(f.FullName, file)

            Dim back = EAH_SolarSystem.FromSolarSystem(SectorYamlData.Deserialize(f.FullName).SolarSystems(0))
            Assert.Equal("Beta", back.Name)
            Assert.Equal("10, 0, -5", back.Coordinates.ToString())
            Dim sector = back.Sectors(0)
            Assert.Equal("4, 5, 6", sector.Coordinates.ToString())
            Assert.Equal("0.5, 1, 0", sector.Color.ToString())
            Assert.Equal(eSectorIcon.Circle, sector.Icon)
            Assert.Equal(eSectorMapType.Planet, sector.SectorMapType)
            Assert.Equal("Human", sector.Allow(0).Value)
            ' ToPlayfield gives the row back as strings in the same order as the YAML:
            ' coordinates, name, type, origin.
            Assert.Equal({"0, 1, 0", "Base", "Temperate", "Alpha:2"}, sector.Playfields(0).ToPlayfield())
        End Using
    End Sub

    <Fact>
    Public Sub Deserialize_BareSectorList_FallsBackToSectors()
        ' The root is a bare sequence of sectors with no SolarSystems key.
        Using f As New TempFile("- Coordinates: [7, 8, 9]" & vbLf & "  Playfields:" & vbLf & "  - [ ""0, 0, 0"", Moon ]" & vbLf)
            Dim file = SectorYamlData.Deserialize(f.FullName)
            Assert.Null(file.SolarSystems)
            ' A sector with one playfield row named "Moon" reports that name as its own.
            Assert.Equal("Moon", EAH_Sector.FromSector(file.Sectors(0)).Name)
        End Using
    End Sub

    <Fact>
    Public Sub Sun_PinsCoordinatesBiomeOriginAndIcon_OnlyAsLastPlayfield()
        ' The only playfield is named "Sun", with its own coordinates, type "Rock" and origin
        ' "Alpha:2".
        Dim sector = EAH_Sector.FromSector(New SectorYamlData.SectorData With {
            .Coordinates = New List(Of Integer) From {5, 6, 7}, .Icon = "Star",
            .Playfields = New List(Of List(Of String)) From {New List(Of String) From {"1, 2, 3", "Sun", "Rock", "Alpha:2"}}})
        ' While the sun is the last playfield, ToSector ignores the stored values: the coordinates
        ' become 0/0/0, the icon "No", and the row "0, 0, 0", "Sun", "Sun", "".
        Dim data = sector.ToSector()
        Assert.Equal({0, 0, 0}, data.Coordinates)
        Assert.Equal("No", data.Icon)
        Assert.Equal({"0, 0, 0", "Sun", "Sun", ""}, data.Playfields(0))

        ' A second playfield after the sun ends that pinning, and the stored Star icon shows
        ' again.
        sector.Playfields.Add(EAH_Sector_Playfield.FromPlayfield(New List(Of String) From {"1, 1, 1", "Moon"}))
        Assert.False(sector.IsSun)
        Assert.Equal(eSectorIcon.Star, sector.Icon)
    End Sub

    <Fact>
    Public Sub Playfield_OriginSplitsIntoNameAndNumber()
        ' The origin "Alpha:2" splits at the colon into the name "Alpha" and the number 2; the
        ' setters rebuild it.
        Dim pf = EAH_Sector_Playfield.FromPlayfield(New List(Of String) From {"1, 2, 3", "Home", "Temperate", "Alpha:2"})
        Assert.Equal("Alpha", pf.Origin_Name)
        Assert.Equal(2, pf.Origin_Number)
        pf.Origin_Number = 5
        Assert.Equal("Alpha:5", pf.Origin)
        pf.Origin_Name = "Beta"
        Assert.Equal("Beta:5", pf.Origin)
        ' An empty name clears the whole origin and drops the number 5 as well.
        pf.Origin_Name = ""
        Assert.Equal("", pf.Origin)
    End Sub

End Class
