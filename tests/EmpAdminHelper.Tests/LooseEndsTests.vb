Imports System.IO
Imports System.Xml.Linq
Imports EmpAdminHelper.Sys
Imports WELLEVAN
Imports Xunit
Imports GS = GameServer

''' <summary>The 001 members the windows call: block statistics, item export, planet map, backpack backups, player refresh.</summary>
<Collection("Store")>
Public Class LooseEndsTests
    Inherits TempStore
    Implements IDisposable

    ''' <summary>
    ''' Every test gets a new DataStore in the shared Sys.DStore, which the code under test reads
    ''' its config and collections from.
    ''' </summary>
    Public Sub New()
        Sys.DStore = New DataStore
    End Sub

    ''' <summary>
    ''' Shadows hides the base Dispose. This one disposes the shared store and sets it to Nothing
    ''' before MyBase.Dispose, so no later test sees this test's store.
    ''' </summary>
    Public Shadows Sub Dispose() Implements IDisposable.Dispose
        Sys.DStore.Dispose()
        Sys.DStore = Nothing
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub BlockStatistics_StoredOnAnswer_ReplacedOnAgain_UnknownIsError()
        Using Server As New GS.GameServer, Tmd As New TMD_ServerConnection
            Server.State.Structures.Add(New GS.GsStructure With {.Id = 5000, .Playfield = "Alpha"})
            Server.StructureBlocks(5000) = New Dictionary(Of Integer, Integer) From {{403, 12}, {1128, 1}}
            ' Port 0 lets the system choose a free port. The tool's config is then pointed at
            ' whatever ModListenPort that turned out to be.
            Server.Start(0, 0, "pw")
            Sys.DStore.Config.API_IP = "127.0.0.1"
            Sys.DStore.Config.API_Port = Server.ModListenPort
            Sys.DStore.Config.Mod_WaitForAnswerTimeout = 5
            Assert.True(Tmd.Connect())

            ' The first answer for a structure is expected to report Success, and the block list
            ' is stored in the order the server sent it.
            Assert.Equal(eTCPAntwortResult.Success, Tmd.Structure_GetBlockStatistics(5000))
            Assert.Equal({"403=12", "1128=1"}, Sys.DStore.Structure_BlockStatistics_Col.Find(5000).Blocks.Select(Function(x) x.Key & "=" & x.Value))

            ' After the count changes, a second request reports Ok. Single shows the existing
            ' entry was replaced rather than a second one added.
            Server.StructureBlocks(5000)(403) = 11
            Assert.Equal(eTCPAntwortResult.Ok, Tmd.Structure_GetBlockStatistics(5000))
            Assert.Equal(11, Sys.DStore.Structure_BlockStatistics_Col.Single().Blocks(403))

            ' For a structure the server doesn't know, the result is Error. Find(5001) is expected
            ' to yield empty blocks, and the collection still holds one entry.
            Assert.Equal(eTCPAntwortResult.Error, Tmd.Structure_GetBlockStatistics(5001))
            Assert.Empty(Sys.DStore.Structure_BlockStatistics_Col.Find(5001).Blocks)
            Assert.Single(Sys.DStore.Structure_BlockStatistics_Col)
        End Using
    End Sub

    <Fact>
    Public Sub ItemExport_ReadsBackThroughXMLConverter_OnlyItems()
        ' The string in the middle is not a clsItem. To_XML is expected to write only the two
        ' items, and the name with angle brackets tests escaping.
        Dim Items As New List(Of Object) From {New clsItem With {.Id = 4096, .Name = "Drill <T2>", .DevName = "DrillT2", .Aktiv = True},
                                               "not an item", New clsItem With {.Id = 7, .Name = "Ore"}}
        Dim Doc As New XDocument(New XDeclaration("1.0", "utf-8", "yes"), clsItem_Col.To_XML(Items))
        ' Parsed back from text, so the escaping of "<T2>" is checked in both directions.
        Dim Root = XDocument.Parse(Doc.ToString()).Root
        Assert.Equal(clsItem_Col.ItemsXmlName, Root.Name.LocalName)
        Dim Back = Root.Elements(clsItem_Col.ItemXmlName).Select(Function(e)
                                                                      Dim It As New clsItem
                                                                      XMLConverter.FromXML(e, It, Nothing)
                                                                      Return String.Join("/", It.Id, It.Name, It.DevName, It.Aktiv)
                                                                  End Function)
        ' The second item was given no DevName or Aktiv, so they read back as an empty string and
        ' False.
        Assert.Equal({"4096/Drill <T2>/DrillT2/True", "7/Ore//False"}, Back)
    End Sub

    <Fact>
    Public Sub PlanetMap_GridOfTheMapWindow_AndAreaSquares()
        ' The map's loop: vertical lines at 500*I+250 for I = -8*P to 8*P; with P 1 these are 17, at EW -3750 to 4250.
        Dim P = clsCoordinates.PlanetSizeMultiplicator(1)
        Dim Lines = Enumerable.Range(-8 * P, 16 * P + 1).Select(Function(i) 500 * i + 250).ToList()
        Assert.Equal({17, -3750, 4250}, {Lines.Count, Lines.First(), Lines.Last()})
        ' Multiplier 0 gives the same value as 1, and 3 gives 3.
        Assert.Equal({1, 1, 3}, {clsCoordinates.PlanetSizeMultiplicator(0), P, clsCoordinates.PlanetSizeMultiplicator(3)})
        ' EW scales exactly with the multiplier (4000 to 12000), but NS does not (5500 to 8500).
        Assert.Equal({4000, 5500, 12000, 8500},
                     {clsCoordinates.GetMaxPlanetSize_EW(1), clsCoordinates.GetMaxPlanetSize_NS(1), clsCoordinates.GetMaxPlanetSize_EW(3), clsCoordinates.GetMaxPlanetSize_NS(3)})
        ' Squares lie between the lines: 249 is in square 0, 250 in square 1, -251 in square -1.
        Assert.Equal("0_-1", clsCoordinates.GetAreaFileName(New clsCoordinates(-251, 99, 249)))
        Assert.Equal("1_0", clsCoordinates.GetAreaFileName(New clsCoordinates(-250, 0, 250)))
    End Sub

    <Fact>
    Public Sub BackpackBackup_TakenWhenFileRead_OnlyOncePerFileState_OnlyWhenOn()
        ' The folder ends with a separator because the code builds file paths by appending names
        ' with &.
        Dim Game = Path.Combine(Folder, "Game") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Game)
        Sys.DStore.Config.Game_Path = Game
        Sys.DStore.Config.Dedicated = "d.yaml"
        ' A default dedicated YAML file is written where the config's Dedicated name points,
        ' before any player file is loaded.
        DedicatedYamlData.Serialize(Game & "d.yaml", New DedicatedYamlData())
        Directory.CreateDirectory(Sys.Pfad_Player)
        Dim Ann As New clsPlayer With {.Id = 76561, .Name = "Ann"}
        Ann.Inventar_Col.Add(New clsInventar With {.Platz = 1, .Item_ID = 10, .Menge = 2})
        ' The player file is named by the player's Id in Pfad_Player, which is where the loader
        ' reads it.
        Dim Bin As New clsBinary_File(New FileInfo(Sys.Pfad_Player & "76561.bin")), Msg = ""
        Ann.ToBinary(Bin)
        Assert.True(Bin.Write_Datei(Msg), Msg)

        Assert.True(GameFile.LoadPlayers_Binary(Msg, False, False, Date.MinValue))
        Assert.Empty(Backpack_Backup_DataAccess.GetAll_s()) ' Activate_BackpackBackup is off

        Sys.DStore.Config.Activate_BackpackBackup = True
        Assert.True(GameFile.LoadPlayers_Binary(Msg, False, False, Date.MinValue))
        Assert.True(GameFile.LoadPlayer_Binary(76561)) ' the same state of the file again: no second backup
        Dim B = Backpack_Backup_DataAccess.GetID_s(76561).Single()
        Assert.Equal(Bin.File.FullName, B.Backup_Pfad)
        Assert.Equal("1/10/2", String.Join(",", B.Inventar_Col.Select(Function(i) i.Platz & "/" & i.Item_ID & "/" & i.Menge)))

        ' Moving the last-write time forward counts as a new file state, so the next load is
        ' expected to take a second backup.
        File.SetLastWriteTime(Bin.File.FullName, Now.AddMinutes(1))
        Assert.True(GameFile.LoadPlayer_Binary(76561))
        Assert.Equal(2, Backpack_Backup_DataAccess.GetID_s(76561).Count)
    End Sub

    <Fact>
    Public Sub RefreshCoordinates_TellsTheViewsPlayfieldAndCoordinates()
        Dim P As New clsPlayer, Changed As New List(Of String)
        AddHandler P.PropertyChanged, Sub(s, e) Changed.Add(e.PropertyName)
        P.Playfield = "Beta"
        P.Refresh_Coordinates()
        ' The list covers both the assignment and the refresh: two notifications in total,
        ' Playfield before Coordinates.
        Assert.Equal({"Playfield", "Coordinates"}, Changed)
    End Sub
End Class
