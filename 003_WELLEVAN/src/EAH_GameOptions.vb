' Maps one block of game options read through YamlIO to an editable settings object and writes it
' back. FromGameOptions picks one block from the read data: the first whose ValidFor holds "MP",
' else the first block, else a new one. It keeps both the whole read object and that block, then
' copies the block's fields into GameConfig. ToGameOptions later writes GameConfig back into that
' same block and returns the same read object, so the other blocks survive the round trip.
' GameConfig must be set before ToGameOptions runs, and it is the only part meant to be edited in
' between.
Imports YamlIO

''' <summary>
''' FromGameOptions is the only code here that sets m_Read and m_Block. An instance made with New,
''' with GameConfig assigned by hand, therefore saves into a brand-new data object holding one
''' block.
''' </summary>
Public Class EAH_GameOptions
    Inherits ObservableClass

    ''' <summary>
    ''' Nothing on a new instance until assigned. FromGameOptions always assigns it, even for a
    ''' Nothing input.
    ''' </summary>
    Public GameConfig As GameConfig_Options

    ''' <summary>The options read by FromGameOptions and the block GameConfig was taken from.</summary>
    Private m_Read As GameOptionsYamlData
    ''' <summary>
    ''' When the block came from the read list, this is that same list element, not a copy. When the
    ''' list was empty, it is a fresh block that is not in the list until ToGameOptions adds it.
    ''' </summary>
    Private m_Block As GameOptionsYamlData.Options_Data

    ''' <summary>
    ''' Each property here has a same-named field in Options_Data and is copied in both directions.
    ''' A property added here must be mapped in both ToGameOptions and FromGameOptions, or
    ''' it is dropped on save or never loaded.
    ''' </summary>
    Class GameConfig_Options
        Public Property PlayerSafeZoneHours As UInteger
        Public Property MaxSpawnedEnemies As UInteger
        Public Property ProtectTime As UInteger
        Public Property ProtectDelay As UInteger
        Public Property WipeTime As UInteger
        Public Property DecayTime As UInteger
        Public Property MaxStructures As UInteger
        Public Property AntiGriefDistancePvE As Integer
        Public Property AntiGriefDistancePvP As Integer
        Public Property AntiGriefOresDistance As UInteger
        Public Property AntiGriefOresZone As GameZones
        Public Property EnableTrading As TradingTypes
        Public Property DiffEscapePodContent As DifficultyTypeWithoutOff
        Public Property DiffPlayerProgression As DifficultySpeed
        Public Property DiffAmountOfOre As DifficultyYield
        Public Property DiffNumberOfDeposits As DifficultyAmount
        Public Property DiffDroneBaseAttack As DifficultyValue
        Public Property DiffDronePresence As DifficultyValue
        Public Property DiffAttackStrength As DifficultyType
        Public Property DiffConstrCraftTime As DifficultySpeedExt
        Public Property DiffBpProdTime As DifficultySpeedExt
        Public Property EnableUnlockCheckInBPF As Boolean
        Public Property EnableMaxBlockCount As Boolean
        Public Property EnableVolumeWeight As Boolean
        Public Property EnableCPUPoints As Boolean
        Public Property OriginDefault As String
        Public Property OriginAutoAlliance As Boolean
        Public Property OriginAccessOthers As Boolean
        Public Property AutoMinerDepletion As Boolean
        Public Property GroundedStructureSpawn As Boolean
        Public Property TurretUndergroundCheck As Boolean
        Public Property FriendlyFireInPvP As Boolean
        Public Property DiffDegradationSpeed As DifficultyValue
        Public Property DiffRadiationTemperature As DifficultyValue
        Public Property DiffFoodConsumption As DifficultyValue
        Public Property DiffOxygenConsumption As DifficultyValue
        Public Property DespawnEscapePod As Boolean
        Public Property RegeneratePOIs As Boolean
        Public Property FOWTransparency As Integer
        Public Property DSLUnloadSecs As Integer
        Public Property DSLDistancePlanet As Integer
        Public Property DSLDistanceSpace As Integer
        Public Property ForcePvP As Boolean
        Public Property OriginFactionStart As Boolean
        Public Property ThrustersNeedOpenSpace As Boolean
        Public Property UndergroundBpSpawn As UndergroundBpSpawnPermission
        Public Property ClientPrivacy As Boolean
        Public Property DiffPlayerBackpackDrop As BackpackDropMode
        Public Property DiffSpawnLocal As SpawnLocalMode
        Public Property CustomPlayerTab As String
        ''' <summary>
        ''' A reference type: both copy methods pass the same HashSet along, so adding to or
        ''' removing from it changes the block's set as well.
        ''' </summary>
        Public Property ValidFor As HashSet(Of String)
        Public Property EnableDecoKnockDown As Boolean
        Public Property DisableProximityLog As Boolean
    End Class

    ''' <summary>
    ''' Writes GameConfig into the block it was read from (a new block when none was read); the
    ''' other blocks read stay as they were. GameConfig must be assigned first, because every line
    ''' below reads through it.
    ''' </summary>
    Public Function ToGameOptions() As GameOptionsYamlData
        ' Returns the very object passed to FromGameOptions, so the caller's data is changed in
        ' place rather than copied. A new object is used only when nothing was read, for example
        ' after FromGameOptions(Nothing).
        Dim result As GameOptionsYamlData = If(m_Read, New GameOptionsYamlData)
        ' In the same way, the writes below land in the block already held in m_Read.Options. The
        ' list reflects them as each line runs, before this method returns.
        Dim oGameConfig As GameOptionsYamlData.Options_Data = If(m_Block, New GameOptionsYamlData.Options_Data)
        ' Copies the reference, so after saving, GameConfig and the block hold one and the same
        ' set.
        oGameConfig.ValidFor = Me.GameConfig.ValidFor

        ' Each assignment is independent, so their order does not matter. The grouping matches
        ' FromGameOptions line for line, which makes a property missing from one side easy to
        ' spot.
        oGameConfig.DecayTime = Me.GameConfig.DecayTime
        oGameConfig.WipeTime = Me.GameConfig.WipeTime
        oGameConfig.ProtectTime = Me.GameConfig.ProtectTime
        oGameConfig.ProtectDelay = Me.GameConfig.ProtectDelay
        oGameConfig.MaxStructures = Me.GameConfig.MaxStructures
        oGameConfig.AntiGriefDistancePvE = Me.GameConfig.AntiGriefDistancePvE
        oGameConfig.AntiGriefDistancePvP = Me.GameConfig.AntiGriefDistancePvP
        oGameConfig.AntiGriefOresDistance = Me.GameConfig.AntiGriefOresDistance
        oGameConfig.AntiGriefOresZone = Me.GameConfig.AntiGriefOresZone
        oGameConfig.EnableTrading = Me.GameConfig.EnableTrading
        oGameConfig.EnableMaxBlockCount = Me.GameConfig.EnableMaxBlockCount
        oGameConfig.EnableVolumeWeight = Me.GameConfig.EnableVolumeWeight
        oGameConfig.EnableCPUPoints = Me.GameConfig.EnableCPUPoints
        oGameConfig.EnableDecoKnockDown = Me.GameConfig.EnableDecoKnockDown

        oGameConfig.AutoMinerDepletion = Me.GameConfig.AutoMinerDepletion
        oGameConfig.GroundedStructureSpawn = Me.GameConfig.GroundedStructureSpawn
        oGameConfig.TurretUndergroundCheck = Me.GameConfig.TurretUndergroundCheck

        oGameConfig.OriginDefault = Me.GameConfig.OriginDefault
        oGameConfig.OriginAccessOthers = Me.GameConfig.OriginAccessOthers
        oGameConfig.OriginAutoAlliance = Me.GameConfig.OriginAutoAlliance
        oGameConfig.FriendlyFireInPvP = Me.GameConfig.FriendlyFireInPvP

        ' These values pass through as they are; no range check or clamping happens in either
        ' direction.
        oGameConfig.PlayerSafeZoneHours = Me.GameConfig.PlayerSafeZoneHours
        oGameConfig.MaxSpawnedEnemies = Me.GameConfig.MaxSpawnedEnemies
        oGameConfig.DespawnEscapePod = Me.GameConfig.DespawnEscapePod
        oGameConfig.RegeneratePOIs = Me.GameConfig.RegeneratePOIs
        oGameConfig.FOWTransparency = Me.GameConfig.FOWTransparency
        oGameConfig.DSLUnloadSecs = Me.GameConfig.DSLUnloadSecs
        oGameConfig.DSLDistancePlanet = Me.GameConfig.DSLDistancePlanet
        oGameConfig.DSLDistanceSpace = Me.GameConfig.DSLDistanceSpace
        oGameConfig.ForcePvP = Me.GameConfig.ForcePvP
        oGameConfig.OriginFactionStart = Me.GameConfig.OriginFactionStart
        oGameConfig.ThrustersNeedOpenSpace = Me.GameConfig.ThrustersNeedOpenSpace
        oGameConfig.UndergroundBpSpawn = Me.GameConfig.UndergroundBpSpawn
        oGameConfig.ClientPrivacy = Me.GameConfig.ClientPrivacy
        oGameConfig.DisableProximityLog = Me.GameConfig.DisableProximityLog

        ' The difficulty settings are copied the same way, with no mapping between levels.
        oGameConfig.DiffEscapePodContent = Me.GameConfig.DiffEscapePodContent
        oGameConfig.DiffPlayerProgression = Me.GameConfig.DiffPlayerProgression
        oGameConfig.DiffDegradationSpeed = Me.GameConfig.DiffDegradationSpeed
        oGameConfig.DiffPlayerBackpackDrop = Me.GameConfig.DiffPlayerBackpackDrop
        oGameConfig.DiffSpawnLocal = Me.GameConfig.DiffSpawnLocal
        oGameConfig.DiffFoodConsumption = Me.GameConfig.DiffFoodConsumption
        oGameConfig.DiffOxygenConsumption = Me.GameConfig.DiffOxygenConsumption
        oGameConfig.DiffRadiationTemperature = Me.GameConfig.DiffRadiationTemperature
        oGameConfig.DiffAmountOfOre = Me.GameConfig.DiffAmountOfOre
        oGameConfig.DiffNumberOfDeposits = Me.GameConfig.DiffNumberOfDeposits
        oGameConfig.DiffAttackStrength = Me.GameConfig.DiffAttackStrength
        oGameConfig.DiffDronePresence = Me.GameConfig.DiffDronePresence
        oGameConfig.DiffDroneBaseAttack = Me.GameConfig.DiffDroneBaseAttack
        oGameConfig.DiffConstrCraftTime = Me.GameConfig.DiffConstrCraftTime
        oGameConfig.DiffBpProdTime = Me.GameConfig.DiffBpProdTime
        oGameConfig.EnableUnlockCheckInBPF = Me.GameConfig.EnableUnlockCheckInBPF
        oGameConfig.CustomPlayerTab = Me.GameConfig.CustomPlayerTab

        ' The blocks that were not picked when reading are carried into the result unchanged.
        If Not result.Options.Contains(oGameConfig) Then result.Options.Add(oGameConfig)

        ' The same instance as m_Read whenever data was read, so callers holding the original see
        ' the changes too.
        Return result
    End Function

    ''' <summary>
    ''' Returns 0 when Value equals OffVal, otherwise Value unchanged. For example, (3, 3) gives 0,
    ''' (2, 3) gives 2, and (0, 3) gives 0.
    ''' </summary>
    Private Function EnumValueOrOff(ByVal Value As Integer, ByVal OffVal As Integer) As Integer
        If Value = OffVal Then Return 0
        Return Value
    End Function

    ''' <summary>
    ''' Always returns a new instance with GameConfig assigned, so ToGameOptions can be called on
    ''' the result straight away.
    ''' </summary>
    Public Shared Function FromGameOptions(GameOptions As GameOptionsYamlData) As EAH_GameOptions
        Dim oEAH_GameOptions As New EAH_GameOptions
        ' Assigned before the Nothing check, so even with no input GameConfig holds a
        ' GameConfig_Options whose properties have their type defaults: 0, False, or Nothing for
        ' the strings and ValidFor.
        oEAH_GameOptions.GameConfig = New GameConfig_Options

        ' With Nothing input, m_Read and m_Block stay Nothing. A later save then builds a single
        ' new block from GameConfig's defaults.
        If GameOptions IsNot Nothing Then
            Dim oGameConfig As GameOptionsYamlData.Options_Data
            ' Blocks whose ValidFor is Nothing are skipped rather than tested. For example, blocks
            ' [A {"SP"}, B Nothing, C {"MP","SP"}] pick C, while [A {"SP"}, B Nothing] fall
            ' through to A on the next line.
            oGameConfig = GameOptions.Options.Where(Function(x) x.ValidFor IsNot Nothing AndAlso x.ValidFor.Contains("MP")).FirstOrDefault()
            ' If no block is marked "MP", the first block in list order is used, whatever its
            ' ValidFor holds.
            If oGameConfig Is Nothing Then oGameConfig = GameOptions.Options.FirstOrDefault()
            ' Reached only when Options is empty. The new block is not added to GameOptions here;
            ' ToGameOptions appends it on save.
            If oGameConfig Is Nothing Then oGameConfig = New GameOptionsYamlData.Options_Data
            ' Both are kept so that saving can write into the chosen block and return the whole
            ' read object, including the blocks that were not picked.
            oEAH_GameOptions.m_Read = GameOptions
            oEAH_GameOptions.m_Block = oGameConfig

            ' Shares the block's set rather than copying it, so editing the set through GameConfig
            ' changes the read data at once, even without a save.
            oEAH_GameOptions.GameConfig.ValidFor = oGameConfig.ValidFor
            ' From here on, every property of GameConfig_Options is copied from the chosen block,
            ' matching the assignments in ToGameOptions.
            oEAH_GameOptions.GameConfig.DecayTime = oGameConfig.DecayTime
            oEAH_GameOptions.GameConfig.WipeTime = oGameConfig.WipeTime
            oEAH_GameOptions.GameConfig.ProtectTime = oGameConfig.ProtectTime
            oEAH_GameOptions.GameConfig.ProtectDelay = oGameConfig.ProtectDelay
            oEAH_GameOptions.GameConfig.MaxStructures = oGameConfig.MaxStructures
            oEAH_GameOptions.GameConfig.AntiGriefDistancePvE = oGameConfig.AntiGriefDistancePvE
            oEAH_GameOptions.GameConfig.AntiGriefDistancePvP = oGameConfig.AntiGriefDistancePvP
            oEAH_GameOptions.GameConfig.AntiGriefOresDistance = oGameConfig.AntiGriefOresDistance
            oEAH_GameOptions.GameConfig.AntiGriefOresZone = oGameConfig.AntiGriefOresZone
            oEAH_GameOptions.GameConfig.EnableTrading = oGameConfig.EnableTrading
            oEAH_GameOptions.GameConfig.EnableMaxBlockCount = oGameConfig.EnableMaxBlockCount
            oEAH_GameOptions.GameConfig.EnableVolumeWeight = oGameConfig.EnableVolumeWeight
            oEAH_GameOptions.GameConfig.EnableCPUPoints = oGameConfig.EnableCPUPoints
            oEAH_GameOptions.GameConfig.EnableDecoKnockDown = oGameConfig.EnableDecoKnockDown

            oEAH_GameOptions.GameConfig.AutoMinerDepletion = oGameConfig.AutoMinerDepletion
            oEAH_GameOptions.GameConfig.GroundedStructureSpawn = oGameConfig.GroundedStructureSpawn
            oEAH_GameOptions.GameConfig.TurretUndergroundCheck = oGameConfig.TurretUndergroundCheck

            oEAH_GameOptions.GameConfig.OriginDefault = oGameConfig.OriginDefault
            oEAH_GameOptions.GameConfig.OriginAccessOthers = oGameConfig.OriginAccessOthers
            oEAH_GameOptions.GameConfig.OriginAutoAlliance = oGameConfig.OriginAutoAlliance
            oEAH_GameOptions.GameConfig.FriendlyFireInPvP = oGameConfig.FriendlyFireInPvP

            ' Values such as hours, counts and distances arrive exactly as read; nothing here
            ' checks or limits them.
            oEAH_GameOptions.GameConfig.PlayerSafeZoneHours = oGameConfig.PlayerSafeZoneHours
            oEAH_GameOptions.GameConfig.MaxSpawnedEnemies = oGameConfig.MaxSpawnedEnemies
            oEAH_GameOptions.GameConfig.DespawnEscapePod = oGameConfig.DespawnEscapePod
            oEAH_GameOptions.GameConfig.RegeneratePOIs = oGameConfig.RegeneratePOIs
            oEAH_GameOptions.GameConfig.FOWTransparency = oGameConfig.FOWTransparency
            oEAH_GameOptions.GameConfig.DSLUnloadSecs = oGameConfig.DSLUnloadSecs
            oEAH_GameOptions.GameConfig.DSLDistancePlanet = oGameConfig.DSLDistancePlanet
            oEAH_GameOptions.GameConfig.DSLDistanceSpace = oGameConfig.DSLDistanceSpace
            oEAH_GameOptions.GameConfig.ForcePvP = oGameConfig.ForcePvP
            oEAH_GameOptions.GameConfig.OriginFactionStart = oGameConfig.OriginFactionStart
            oEAH_GameOptions.GameConfig.ThrustersNeedOpenSpace = oGameConfig.ThrustersNeedOpenSpace
            oEAH_GameOptions.GameConfig.UndergroundBpSpawn = oGameConfig.UndergroundBpSpawn
            oEAH_GameOptions.GameConfig.ClientPrivacy = oGameConfig.ClientPrivacy
            oEAH_GameOptions.GameConfig.DisableProximityLog = oGameConfig.DisableProximityLog

            ' The difficulty values are copied as they are, so GameConfig shows whatever level the
            ' block held, without conversion.
            oEAH_GameOptions.GameConfig.DiffEscapePodContent = oGameConfig.DiffEscapePodContent
            oEAH_GameOptions.GameConfig.DiffPlayerProgression = oGameConfig.DiffPlayerProgression
            oEAH_GameOptions.GameConfig.DiffDegradationSpeed = oGameConfig.DiffDegradationSpeed
            oEAH_GameOptions.GameConfig.DiffPlayerBackpackDrop = oGameConfig.DiffPlayerBackpackDrop
            oEAH_GameOptions.GameConfig.DiffSpawnLocal = oGameConfig.DiffSpawnLocal
            oEAH_GameOptions.GameConfig.DiffFoodConsumption = oGameConfig.DiffFoodConsumption
            oEAH_GameOptions.GameConfig.DiffOxygenConsumption = oGameConfig.DiffOxygenConsumption
            oEAH_GameOptions.GameConfig.DiffRadiationTemperature = oGameConfig.DiffRadiationTemperature
            oEAH_GameOptions.GameConfig.DiffAmountOfOre = oGameConfig.DiffAmountOfOre
            oEAH_GameOptions.GameConfig.DiffNumberOfDeposits = oGameConfig.DiffNumberOfDeposits
            oEAH_GameOptions.GameConfig.DiffAttackStrength = oGameConfig.DiffAttackStrength
            oEAH_GameOptions.GameConfig.DiffDronePresence = oGameConfig.DiffDronePresence
            oEAH_GameOptions.GameConfig.DiffDroneBaseAttack = oGameConfig.DiffDroneBaseAttack
            oEAH_GameOptions.GameConfig.DiffConstrCraftTime = oGameConfig.DiffConstrCraftTime
            oEAH_GameOptions.GameConfig.DiffBpProdTime = oGameConfig.DiffBpProdTime
            oEAH_GameOptions.GameConfig.EnableUnlockCheckInBPF = oGameConfig.EnableUnlockCheckInBPF
            ' This is the last copy. Once the input is not Nothing, GameConfig reflects only the
            ' chosen block; settings in the other blocks are never read into it.
            oEAH_GameOptions.GameConfig.CustomPlayerTab = oGameConfig.CustomPlayerTab

        End If 'Else nicht definiert
        ' default kommt jetzt vom game :)
        Return oEAH_GameOptions
    End Function

End Class
