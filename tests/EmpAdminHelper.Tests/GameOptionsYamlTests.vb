Imports WELLEVAN
Imports Xunit

Public Class GameOptionsYamlTests

    ''' <summary>
    ''' Two blocks: SP with ProtectTime 1, and MP with ProtectTime 2 plus EnableTrading. The block
    ''' picked shows in ProtectTime.
    ''' </summary>
    Private Const TwoBlocks As String =
"Options:
- ValidFor: [ SP ]
  ProtectTime: 1
- ValidFor: [ MP ]
  ProtectTime: 2
  EnableTrading: GlobalVirtual
"

    <Fact>
    Public Sub EditedMPBlock_SurvivesWriteAndRead()
        Using f As New TempFile(TwoBlocks)
            ' ProtectTime 2 shows that the MP block was picked. GlobalVirtual in the file maps to
            ' TradingTypes.All.
            Dim opts = EAH_GameOptions.FromGameOptions(GameOptionsYamlData.Deserialize(f.FullName))
            Assert.Equal(2UI, opts.GameConfig.ProtectTime)
            Assert.Equal(TradingTypes.All, opts.GameConfig.EnableTrading)
            ' Keys missing from the file get the [DefaultValue] of Options_Data.
            Assert.Equal(200UI, opts.GameConfig.MaxStructures)

            ' Zeros and False: the values once re-appended as extra lines, which repeated keys.
            opts.GameConfig.ProtectTime = 0
            opts.GameConfig.AntiGriefDistancePvE = 0
            opts.GameConfig.DSLUnloadSecs = 0
            opts.GameConfig.GroundedStructureSpawn = False
            opts.GameConfig.DiffBpProdTime = DifficultySpeedExt.Instant
            GameOptionsYamlData.Serialize(f.FullName, opts.ToGameOptions())
            ' Fails if any key appears more than once in the written file.
            f.CheckKeysUnique()

            Dim back = EAH_GameOptions.FromGameOptions(GameOptionsYamlData.Deserialize(f.FullName)).GameConfig
            Assert.Contains("MP", back.ValidFor)
            Assert.Equal(0UI, back.ProtectTime)
            Assert.Equal(0, back.AntiGriefDistancePvE)
            Assert.Equal(300, back.AntiGriefDistancePvP)
            Assert.Equal(0, back.DSLUnloadSecs)
            Assert.False(back.GroundedStructureSpawn)
            Assert.Equal(DifficultySpeedExt.Instant, back.DiffBpProdTime)
            Assert.Equal(200UI, back.MaxStructures)
            ' The SP block that was not edited is written back unchanged.
            Dim sp = GameOptionsYamlData.Deserialize(f.FullName).Options.Single(Function(o) o.ValidFor.Contains("SP"))
            Assert.Equal(1, sp.ProtectTime)
        End Using
    End Sub

    <Fact>
    Public Sub PicksMPBlock_ElseFirstBlock_ElseDefaults()
        ' The first block has no ValidFor and DecayTime 1. The second is valid for SP and MP and
        ' has DecayTime 2.
        Dim data As New GameOptionsYamlData()
        data.Options.Add(New GameOptionsYamlData.Options_Data With {.ValidFor = Nothing, .DecayTime = 1})
        data.Options.Add(New GameOptionsYamlData.Options_Data With {.ValidFor = New HashSet(Of String) From {"SP", "MP"}, .DecayTime = 2})
        ' A block listing MP is preferred even when it is not first, so the result is 2.
        Assert.Equal(2UI, EAH_GameOptions.FromGameOptions(data).GameConfig.DecayTime)

        data.Options(1).ValidFor.Remove("MP")
        ' With no MP block left, the first block is used, so the result is 1.
        Assert.Equal(1UI, EAH_GameOptions.FromGameOptions(data).GameConfig.DecayTime)

        data.Options.Clear()
        ' With no blocks, the [DefaultValue] of DecayTime gives 24. Passing Nothing gives 0 rather
        ' than that default.
        Assert.Equal(24UI, EAH_GameOptions.FromGameOptions(data).GameConfig.DecayTime)
        Assert.Equal(0UI, EAH_GameOptions.FromGameOptions(Nothing).GameConfig.DecayTime)
    End Sub

    <Fact>
    Public Sub Serialize_SeveralBlocks_KeepsEachBlocksValues()
        Dim data As New GameOptionsYamlData()
        ' The SP block is set explicitly to zero and False. The MP block is given only ValidFor.
        data.Options.Add(New GameOptionsYamlData.Options_Data With {
            .ValidFor = New HashSet(Of String) From {"SP"}, .ProtectTime = 0, .GroundedStructureSpawn = False})
        data.Options.Add(New GameOptionsYamlData.Options_Data With {.ValidFor = New HashSet(Of String) From {"MP"}})
        Using f As New TempFile()
            GameOptionsYamlData.Serialize(f.FullName, data)
            Dim back = GameOptionsYamlData.Deserialize(f.FullName).Options
            Assert.Equal(0, back(0).ProtectTime)
            Assert.False(back(0).GroundedStructureSpawn)
            ' The MP block reads back 48 and True, so the SP block's zero and False do not carry
            ' over into it.
            Assert.Equal(48, back(1).ProtectTime)
            Assert.True(back(1).GroundedStructureSpawn)
        End Using
    End Sub

End Class
