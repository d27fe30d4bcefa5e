Imports WELLEVAN
Imports Xunit

''' <summary>
''' Each test writes the YAML to a TempFile and reads it back through DedicatedYamlData and the EAH_
''' wrappers.
''' </summary>
Public Class DedicatedYamlTests

    <Fact>
    Public Sub EditedConfig_SurvivesWriteAndRead()
        Using f As New TempFile()
            ' A new file has Seed 0: written once, with no repeated "Seed" key.
            DedicatedYamlData.Serialize(f.FullName, New DedicatedYamlData())
            f.CheckKeysUnique()
            Dim cfg = EAH_DedicatedConfig.FromDedicatedConfig(DedicatedYamlData.Deserialize(f.FullName))
            ' A new DedicatedYamlData has the port 30000 and the Seed 0, and both survive the
            ' wrapper.
            Assert.Equal(30000UI, cfg.ServerConfig.Srv_Port)
            Assert.Equal(0UI, cfg.GameConfig.Seed)

            cfg.ServerConfig.Srv_Name = "Edited"
            cfg.ServerConfig.Srv_Public = False
            ' None is 0 while a new ServerConfigData holds All: lost if 0 were left out of the file.
            cfg.ServerConfig.AllowedBlueprints = AllowedBlueprints.None
            cfg.GameConfig.GameName = "World"
            cfg.GameConfig.Mode = GameModeId.Creative
            cfg.GameConfig.Seed = 4711
            ' The edits go out through ToDedicatedConfig and Serialize, then come back through
            ' Deserialize and FromDedicatedConfig.
            DedicatedYamlData.Serialize(f.FullName, cfg.ToDedicatedConfig())

            Dim back = EAH_DedicatedConfig.FromDedicatedConfig(DedicatedYamlData.Deserialize(f.FullName))
            Assert.Equal("Edited", back.ServerConfig.Srv_Name)
            Assert.False(back.ServerConfig.Srv_Public)
            Assert.Equal(AllowedBlueprints.None, back.ServerConfig.AllowedBlueprints)
            Assert.Equal("World", back.GameConfig.GameName)
            Assert.Equal(GameModeId.Creative, back.GameConfig.Mode)
            Assert.Equal(4711UI, back.GameConfig.Seed)
        End Using
    End Sub

    <Fact>
    Public Sub ServerConfig_TrimsAndCutsNameAndDescription_AndRaisesPingTo50()
        ' Loading goes through the setters: trimming must come before cutting.
        Dim cfg = EAH_ServerConfig.FromServerConfig(New DedicatedYamlData.ServerConfigData With {
            .Srv_Name = "  " & New String("n"c, 70) & "  ",
            .Srv_Description = "  " & New String("d"c, 130),
            .KickPlayerWithPing = 10})
        ' The name is 2+70+2 characters; trimmed it is 70, and cut it is 67. The description is
        ' 2+130; trimmed it is 130, and cut it is 127. A ping of 10 is raised to 50.
        Dim data = cfg.ToServerConfig()
        Assert.Equal(New String("n"c, 67), data.Srv_Name)
        Assert.Equal(New String("d"c, 127), data.Srv_Description)
        Assert.Equal(50, data.KickPlayerWithPing)

        ' A ping above 50 is kept as given, and a name set to Nothing reads back as "".
        cfg.KickPlayerWithPing = 60
        Assert.Equal(60UI, cfg.KickPlayerWithPing)
        cfg.Srv_Name = Nothing
        Assert.Equal("", cfg.Srv_Name)
    End Sub

    <Fact>
    Public Sub Deserialize_MissingFile_Throws()
        ' The path is never written. xUnit's Assert.Throws wants exactly Exception, so each reader
        ' must throw that base type and not a subtype.
        Dim missing = New TempFile().FullName
        Assert.Throws(Of Exception)(Function() DedicatedYamlData.Deserialize(missing))
        Assert.Throws(Of Exception)(Function() GameOptionsYamlData.Deserialize(missing))
        Assert.Throws(Of Exception)(Function() SectorYamlData.Deserialize(missing))
    End Sub

End Class
