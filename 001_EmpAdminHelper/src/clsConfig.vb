Partial Public Class clsConfig
    Inherits BaseEntity

    ''' <summary>
    ''' Applies one stored key/value pair to the matching property. Value arrives untyped, and
    ''' each plain assignment converts it at run time to that property's type. A value that
    ''' cannot be converted to that type throws here instead of being skipped. A key with no
    ''' matching Case falls through the Select with no effect, so unknown keys in stored data
    ''' are ignored.
    ''' </summary>
    Private Sub SetConfigValue(Eintrag As String, Value As Object)

        ' val is shared by all the limit cases below. Each limit is assigned only when its own
        ' TryParse succeeds, so a failed parse never passes on a value left from an earlier
        ' key. Decimal holds values such as 0.1 exactly, without binary floating-point
        ' rounding.
        Dim val As Decimal
        ' Matching uses the exact key text. Under the default binary comparison, a key that
        ' differs only in letter case matches no Case and is dropped without notice. The same
        ' happens to a new setting that is saved but has no Case added here.
        Select Case Eintrag
            ' Each single-line case converts Value straight to the property's type. A Nothing
            ' value becomes that type's default, such as 0 or False, or stays Nothing for a string
            ' property, instead of throwing. If the same key is applied twice, the later call
            ' overwrites the earlier value.
            Case "Server_IP" : Server_IP = Value
            ' No case here compares Overwrite_Telnet_IP with Server_IP. Each is stored on its own,
            ' and neither assignment depends on whether the other key has been applied yet.
            Case "Overwrite_Telnet_IP" : Overwrite_Telnet_IP = Value
            ' The Select applies no range check, so a port of 0 or a negative number is stored as
            ' given. A number too large for the property's type throws an overflow during the
            ' conversion instead of being clipped.
            Case "Telnet_Port" : Telnet_Port = Value
            ' The stored telnet password is encrypted and is decoded here with the same key,
            ' algorithm and numeric argument used for every other secret in this method.
            ' Whatever writes these values must encode with matching arguments, or the decoded
            ' text will not be the original password.
            Case "Telnet_PW" : Telnet_PW = m_Crypto.Decode(Value, "<SERVER_KEY>", clsCrypto.ALGO.RIJNDAEL, 10)
            ' The API endpoint pair is independent of the telnet pair above, and setting one never
            ' touches the other.
            Case "API_IP" : API_IP = Value
            Case "API_Port" : API_Port = Value
            ' Sync_Type is stored as given. This method does not use it to decide how the other
            ' Sync_ keys are read, because only Use_Plain_Sync_PW affects another case.
            Case "Sync_Type" : Sync_Type = Value
            Case "Sync_IP" : Sync_IP = Value
            Case "Sync_Port" : Sync_Port = Value
            ' Sync_PW below depends on this flag, so this key has to be applied before Sync_PW
            ' in any load order.
            Case "Use_Plain_Sync_PW" : Use_Plain_Sync_PW = Value
            ' Sync_PW is the only key whose handling reads another property. Every other case
            ' depends on Value alone, so for those keys the value one call assigns does not depend
            ' on which other keys were applied before it.
            Case "Sync_PW"
                ' This branch reads Use_Plain_Sync_PW as it stands when Sync_PW arrives, so
                ' the loader must deliver Use_Plain_Sync_PW first. If Sync_PW comes earlier,
                ' the flag still holds its previous or default value. A plain password may
                ' then be run through Decode, or an encrypted one kept as it is.
                If Use_Plain_Sync_PW Then
                    ' In plain mode the stored text is used as the password exactly as given,
                    ' with no decoding.
                    Sync_PW = Value
                Else
                    ' With the plain flag off, the stored value is treated as encrypted and
                    ' decoded with the same arguments as the other secrets.
                    Sync_PW = m_Crypto.Decode(Value, "<SERVER_KEY>", clsCrypto.ALGO.RIJNDAEL, 10)
                End If

            ' Where the target property is numeric or a date and Value arrives as text, the
            ' run-time conversion parses that text under the current culture. Text written under
            ' one regional format can then read differently, or throw, under another.
            Case "Sync_LastUpdate" : Sync_LastUpdate = Value
            Case "SyncStarter_Port" : SyncStarter_Port = Value
            ' This call sets only the one property named by Eintrag. A setting absent from the
            ' stored data keeps whatever value it held before loading.
            Case "FirstStart" : FirstStart = Value
            ' Of the FTP settings, only FTP_PW goes through Decode. The port and user name are
            ' taken exactly as stored.
            Case "FTP_Port" : FTP_Port = Value
            Case "FTP_Benutzer" : FTP_Benutzer = Value
            ' Like Telnet_PW, the FTP password is stored encrypted and decoded on load with
            ' the shared arguments.
            Case "FTP_PW" : FTP_PW = m_Crypto.Decode(Value, "<SERVER_KEY>", clsCrypto.ALGO.RIJNDAEL, 10)
            Case "FTP_Active" : FTP_Active = Value
            Case "FTP_Old" : FTP_Old = Value
            Case "FtpConType" : FtpConType = Value
            ' Timeout and retry counts have no lower bound here, so zero or a negative value is
            ' stored unchanged.
            Case "FTP_Timeout" : FTP_Timeout = Value
            Case "FTP_Retry" : FTP_Retry = Value
            ' Paths are assigned exactly as stored, with no trimming, normalising or check that
            ' the folder exists.
            Case "Game_Path" : Game_Path = Value
            Case "Backup_Path" : Backup_Path = Value
            ' Dedicated, DedicatedCMD and Use_Dedicated_CMD further down are three separate keys,
            ' and none of their cases reads the others.
            Case "Dedicated" : Dedicated = Value
            Case "DedicatedCMD" : DedicatedCMD = Value
            Case "Creative_Game_Dir" : Creative_Game_Dir = Value
            Case "Own_Player_ID" : Own_Player_ID = Value
            Case "AutoBan" : AutoBan = Value
            Case "ChatBotOn" : ChatBotOn = Value
            Case "AllowToEdit" : AllowToEdit = Value
            ' GameVersion and Translation are kept as given. No case here compares them with
            ' anything.
            Case "GameVersion" : GameVersion = Value
            Case "Translation" : Translation = Value
            ' The value is taken as a raw count with no unit conversion. The same holds for the
            ' other Seconds, Minutes, Hours and Days keys below.
            Case "Kick_WaitSeconds" : Kick_WaitSeconds = Value
            Case "Welcome_Message" : Welcome_Message = Value
            Case "SwearWordFilterOn" : SwearWordFilterOn = Value
            Case "KeepBackupForDays" : KeepBackupForDays = Value
            Case "KeepBigDataForDays" : KeepBigDataForDays = Value
            Case "LooseEcAtDeath" : LooseEcAtDeath = Value
            Case "Activate_AutoMiner" : Activate_AutoMiner = Value
            Case "Activate_AM_Info" : Activate_AM_Info = Value
            Case "Activate_StructureControl" : Activate_StructureControl = Value
            Case "Activate_StructureControl_Class_Execution" : Activate_StructureControl_Class_Execution = Value
            Case "Activate_FactionBot" : Activate_FactionBot = Value
            Case "Activate_FactionPlanetWarning" : Activate_FactionPlanetWarning = Value
            Case "Activate_Coordinate_Logs" : Activate_Coordinate_Logs = Value
            Case "ActivateEmergencyWarp" : ActivateEmergencyWarp = Value
            Case "ActivateEmergencyWarpOnLogin" : ActivateEmergencyWarpOnLogin = Value
            Case "TelnetFloodRestart" : TelnetFloodRestart = Value
            Case "AutomaticRestart" : AutomaticRestart = Value
            Case "Faction_Control_SetTo" : Faction_Control_SetTo = Value
            Case "StructureControlExecution_WhenOffline" : StructureControlExecution_WhenOffline = Value
            Case "BeepOnChatAlert" : BeepOnChatAlert = Value
            ' Buy and sell are stored separately, and nothing here enforces any relation between
            ' them, such as one being larger than the other.
            Case "Autominer_Buy" : Autominer_Buy = Value
            Case "Autominer_Sell" : Autominer_Sell = Value
            Case "Autominer_RareOreDivision" : Autominer_RareOreDivision = Value
            ' The fifteen ore keys from Iron to Carbon each set only their own property. Loading
            ' one ore never changes another, and an ore whose key is not in the stored data keeps
            ' its previous value.
            Case "Autominer_Iron" : Autominer_Iron = Value
            Case "Autominer_Magnesium" : Autominer_Magnesium = Value
            Case "Autominer_Cobalt" : Autominer_Cobalt = Value
            Case "Autominer_Silicon" : Autominer_Silicon = Value
            Case "Autominer_Neo" : Autominer_Neo = Value
            Case "Autominer_Copper" : Autominer_Copper = Value
            Case "Autominer_Prom" : Autominer_Prom = Value
            Case "Autominer_Eres" : Autominer_Eres = Value
            Case "Autominer_Zas" : Autominer_Zas = Value
            Case "Autominer_Sathium" : Autominer_Sathium = Value
            Case "Autominer_Gold" : Autominer_Gold = Value
            Case "Autominer_Blue_Crystal" : Autominer_Blue_Crystal = Value
            Case "Autominer_Ice_Blocks" : Autominer_Ice_Blocks = Value
            Case "Autominer_Titanium" : Autominer_Titanium = Value
            Case "Autominer_Carbon" : Autominer_Carbon = Value
            ' Mine and fuel durations are separate settings, so changing one here never adjusts
            ' the other.
            Case "Autominer_Mine_Minutes" : Autominer_Mine_Minutes = Value
            Case "Autominer_Fuel_Minutes" : Autominer_Fuel_Minutes = Value
            Case "Autominer_Fuel_Item" : Autominer_Fuel_Item = Value
            Case "Autominer_Fuel_PerLevel" : Autominer_Fuel_PerLevel = Value
            Case "Autominer_AllLevelCostSame" : Autominer_AllLevelCostSame = Value
            ' The PVE and PVP withdrawal costs are distinct properties. If both modes should cost
            ' the same, the same value must be stored under both keys.
            Case "Autominer_CostPerWithdrawl_PVE" : Autominer_CostPerWithdrawl_PVE = Value
            Case "Autominer_CostPerWithdrawl_PVP" : Autominer_CostPerWithdrawl_PVP = Value
            Case "Autominer_CostPerOreWithdrawl_PVE" : Autominer_CostPerOreWithdrawl_PVE = Value
            Case "Autominer_CostPerOreWithdrawl_PVP" : Autominer_CostPerOreWithdrawl_PVP = Value
            ' These interval keys are assigned as stored, and a zero or negative interval is not
            ' rejected here.
            Case "EntityCheckTicks" : EntityCheckTicks = Value
            Case "TelnetCheck_Minutes" : TelnetCheck_Minutes = Value
            Case "AutoSave_Minutes" : AutoSave_Minutes = Value
            Case "DediStats_Minutes" : DediStats_Minutes = Value
            Case "PlayfieldStats_Minutes" : PlayfieldStats_Minutes = Value
            Case "PlayerReload_Seconds" : PlayerReload_Seconds = Value
            Case "StructureReload_Minutes" : StructureReload_Minutes = Value
            Case "Mod_WaitForAnswerTimeout" : Mod_WaitForAnswerTimeout = Value
            Case "Chat_Alerts" : Chat_Alerts = Value
            Case "Intruder_Log_Active" : Intruder_Log_Active = Value
            ' Master_ConfigPath is stored as text only. This method does not open or read the file
            ' it names.
            Case "Master_ConfigPath" : Master_ConfigPath = Value
            ' All sixteen structure limits below follow one pattern: parse as Decimal in the
            ' invariant culture and assign only on success. The result therefore does not
            ' depend on the regional number format of the machine doing the loading.
            Case "MaxFactionBasePVE"
                ' Two worked cases for the NumberStyles.Number parse below. "1e3" fails because
                ' exponents are not allowed, and "$5" fails because currency symbols are not
                ' allowed. In both cases the property keeps its old value.
                val = 0
                ' NumberStyles.Number with the invariant culture accepts a leading or trailing
                ' sign, surrounding spaces, a dot as decimal point and a comma as thousands
                ' separator. So "1,250.5" gives 1250.5, while "12,5" reads as 125 rather than
                ' 12.5. If parsing fails, for example on an empty or null value, TryParse
                ' returns False and MaxFactionBasePVE keeps whatever it held before.
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxFactionBasePVE = val
            ' A number beyond Decimal's range, roughly 7.9 × 10^28, also fails the parse. An
            ' oversized limit therefore leaves the property as it was instead of throwing.
            Case "MaxFactionBasePVP"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxFactionBasePVP = val
            ' Player and faction limits are separate properties, so loading MaxPlayerBasePVE never
            ' fills MaxFactionBasePVE, or the reverse.
            Case "MaxPlayerBasePVE"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxPlayerBasePVE = val
            Case "MaxPlayerBasePVP"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxPlayerBasePVP = val

            ' The Cv, Sv and Hv groups repeat the Base pattern exactly: faction then player, each
            ' for PVE and PVP. That makes four keys per group and sixteen in all.
            Case "MaxFactionCvPVE"
                val = 0
                ' Because val is Decimal, a value such as 12.5 parses in full. Whether the
                ' fraction survives depends on the type of the property it is assigned to, since
                ' this assignment converts val to that type.
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxFactionCvPVE = val
            Case "MaxFactionCvPVP"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxFactionCvPVP = val
            Case "MaxPlayerCvPVE"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxPlayerCvPVE = val
            Case "MaxPlayerCvPVP"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxPlayerCvPVP = val

            Case "MaxFactionSvPVE"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxFactionSvPVE = val
            Case "MaxFactionSvPVP"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxFactionSvPVP = val
            Case "MaxPlayerSvPVE"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxPlayerSvPVE = val
            Case "MaxPlayerSvPVP"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxPlayerSvPVP = val

            ' Only limits listed in this parsed block get the culture-independent handling. A
            ' limit added among the plain cases instead would use the run-time conversion.
            Case "MaxFactionHvPVE"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxFactionHvPVE = val
            Case "MaxFactionHvPVP"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxFactionHvPVP = val
            Case "MaxPlayerHvPVE"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxPlayerHvPVE = val
            Case "MaxPlayerHvPVP"
                val = 0
                If Decimal.TryParse(Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, val) Then MaxPlayerHvPVP = val


            ' Unlike the limits above, these _Base values skip the invariant parse and go
            ' through the plain run-time conversion. Their result can therefore depend on the
            ' value's type and the current culture, and an unconvertible value throws instead
            ' of being ignored.
            Case "MaxFactionBasePVE_Base" : MaxFactionBasePVE_Base = Value
            ' All eight _Base keys are faction limits, two per structure group. No player limit
            ' has a _Base key in this Select.
            Case "MaxFactionBasePVP_Base" : MaxFactionBasePVP_Base = Value
            Case "MaxFactionCvPVE_Base" : MaxFactionCvPVE_Base = Value
            Case "MaxFactionCvPVP_Base" : MaxFactionCvPVP_Base = Value
            Case "MaxFactionSvPVE_Base" : MaxFactionSvPVE_Base = Value
            Case "MaxFactionSvPVP_Base" : MaxFactionSvPVP_Base = Value
            Case "MaxFactionHvPVE_Base" : MaxFactionHvPVE_Base = Value
            Case "MaxFactionHvPVP_Base" : MaxFactionHvPVP_Base = Value

            ' Survival_Money is stored as converted, with no lower or upper bound applied here.
            Case "Survival_Money" : Survival_Money = Value
            Case "Detailed_Logs" : Detailed_Logs = Value


            ' Telnet_Flood_Amount and TelnetFloodRestart are loaded by separate cases that do not
            ' read each other, so either may arrive first.
            Case "Telnet_Flood_Amount" : Telnet_Flood_Amount = Value
            Case "FactionPlanetWarnings" : FactionPlanetWarnings = Value
            Case "KickInactive" : KickInactive = Value
            Case "PublicStructureBugProtection" : PublicStructureBugProtection = Value
            ' This count is stored whatever PublicStructureBugProtection holds, so it is kept even
            ' while that flag is off.
            Case "PublicStructureBugMinStructures" : PublicStructureBugMinStructures = Value
            Case "EmergencyLogInWarp_KickIn" : EmergencyLogInWarp_KickIn = Value

            ' These interval keys use the plain conversion. If a property is integral, a
            ' fractional text value is rounded to a whole number by that conversion, with halves
            ' going to the even neighbour, rather than truncated.
            Case "AllowIntensiveChatbotCommandsEachSeconds" : AllowIntensiveChatbotCommandsEachSeconds = Value
            Case "FactionReload_Minutes" : FactionReload_Minutes = Value
            Case "CompleteFactionReload_Hours" : CompleteFactionReload_Hours = Value
            ' WipeTime_Hours is stored as given, and no check is made here against the current
            ' time or any other setting.
            Case "WipeTime_Hours" : WipeTime_Hours = Value

            Case "Admin_Name" : Admin_Name = Value

            ' The twelve LastUpdate_ keys each hold their own marker and load independently. If
            ' these properties are dates, their text is parsed under the current culture, so a
            ' timestamp written under one regional format may read back differently or throw.
            Case "LastUpdate_ChatBot_Log" : LastUpdate_ChatBot_Log = Value
            Case "LastUpdate_Coordinates_Log" : LastUpdate_Coordinates_Log = Value
            Case "LastUpdate_Intruder_Log" : LastUpdate_Intruder_Log = Value
            Case "LastUpdate_PlayerActivity" : LastUpdate_PlayerActivity = Value
            Case "LastUpdate_FactionActivity" : LastUpdate_FactionActivity = Value
            Case "LastUpdate_Player_Log" : LastUpdate_Player_Log = Value
            Case "LastUpdate_PlayerWarning_Log" : LastUpdate_PlayerWarning_Log = Value
            Case "LastUpdate_Playfield_Log" : LastUpdate_Playfield_Log = Value
            Case "LastUpdate_Statistics_Dedi" : LastUpdate_Statistics_Dedi = Value
            Case "LastUpdate_Statistics_Playfield" : LastUpdate_Statistics_Playfield = Value
            Case "LastUpdate_SteamID" : LastUpdate_SteamID = Value
            Case "LastUpdate_Structure_Log" : LastUpdate_Structure_Log = Value

            ' The whole word list arrives as one value and is assigned unchanged, with no
            ' splitting, trimming or case folding here. SwearFilter_WhiteList further down is
            ' handled the same way.
            Case "SwearFilter_Words" : SwearFilter_Words = Value
            Case "SwearFilter_MaxWarnings" : SwearFilter_MaxWarnings = Value
            Case "SwearFilter_OnlyGlobalChat" : SwearFilter_OnlyGlobalChat = Value
            Case "SwearFilter_IncreaseBanHour" : SwearFilter_IncreaseBanHour = Value
            Case "SwearFilter_WhiteList" : SwearFilter_WhiteList = Value

            Case "Log_ItemExchange" : Log_ItemExchange = Value
            Case "Connection_Logs" : Connection_Logs = Value
            Case "EAH_GUI" : EAH_GUI = Value
            Case "Activate_GoToShip" : Activate_GoToShip = Value
            Case "Activate_Offline_Protection" : Activate_Offline_Protection = Value
            Case "Activate_Profiling" : Activate_Profiling = Value
            ' Profiling_AtCPU, CPU_AutoRestart_At and RAM_AutoRestart_At are thresholds stored
            ' without any range check, so 0 or any large number is accepted here.
            Case "Profiling_AtCPU" : Profiling_AtCPU = Value
            Case "Activate_CPU_AutoRestart" : Activate_CPU_AutoRestart = Value
            Case "CPU_AutoRestart_At" : CPU_AutoRestart_At = Value
            Case "Use_Dedicated_CMD" : Use_Dedicated_CMD = Value

            Case "ResetCbSurvivalOnCbReset" : ResetCbSurvivalOnCbReset = Value
            Case "SetStructuresToPublicIfNotTouchedForHours" : SetStructuresToPublicIfNotTouchedForHours = Value
            Case "ChatBotOnlyInFactionChat" : ChatBotOnlyInFactionChat = Value
            Case "Activate_CombatLog_Message" : Activate_CombatLog_Message = Value
            Case "Activate_GetShipHere" : Activate_GetShipHere = Value
            Case "Activate_GetShipDown" : Activate_GetShipDown = Value

            Case "MinPauseBetweenStructureUpdate" : MinPauseBetweenStructureUpdate = Value
            Case "MaxStructureCheckEveryMinute" : MaxStructureCheckEveryMinute = Value
            Case "CombatLog_OnlyInPVP" : CombatLog_OnlyInPVP = Value
            Case "CombatLog_CheckAlliances" : CombatLog_CheckAlliances = Value

            ' The folder text is kept exactly as stored, with no trailing separator added or
            ' removed.
            Case "UploadBackupFolder" : UploadBackupFolder = Value
            Case "Activate_BackpackBackup" : Activate_BackpackBackup = Value
            Case "UploadBackup_SameName" : UploadBackup_SameName = Value
            Case "Activate_RAM_AutoRestart" : Activate_RAM_AutoRestart = Value
            Case "RAM_AutoRestart_At" : RAM_AutoRestart_At = Value
            Case "Activate_Structure_ActivityLog" : Activate_Structure_ActivityLog = Value
            Case "ReloadPlayerfileAfterLogout" : ReloadPlayerfileAfterLogout = Value

            ' MOTD is stored as given, including any line breaks or surrounding spaces in the
            ' stored text.
            Case "MOTD" : MOTD = Value
            ' The Discord token is stored encrypted like the passwords. Changing the key or
            ' algorithm in one of these calls without changing the encoding side makes that
            ' secret unreadable on the next load.
            Case "Discord_Token" : Discord_Token = m_Crypto.Decode(Value, "<SERVER_KEY>", clsCrypto.ALGO.RIJNDAEL, 10)
            ' The Discord channel keys use plain assignment. Only the token is passed through
            ' Decode.
            Case "Discord_Public_Channel" : Discord_Public_Channel = Value
            Case "Discord_Admin_Channel" : Discord_Admin_Channel = Value
            Case "CombatLog_IgnoreStarterPF" : CombatLog_IgnoreStarterPF = Value
            ' Planet and orbit distances are separate keys, and nothing here checks that one is
            ' larger than the other.
            Case "CombatLog_PlanetDistance" : CombatLog_PlanetDistance = Value
            Case "CombatLog_OrbitDistance" : CombatLog_OrbitDistance = Value

            ' Matching is literal, so stored data must use exactly this key text for the value to
            ' load.
            Case "StructureLimit_Deletetion" : StructureLimit_Deletetion = Value
            Case "StructureLimit_DeleteAfter_PVE" : StructureLimit_DeleteAfter_PVE = Value
            Case "StructureLimit_DeleteAfter_PVP" : StructureLimit_DeleteAfter_PVP = Value
            Case "UploadOnlyFullBackup" : UploadOnlyFullBackup = Value
            Case "InternalServerName" : InternalServerName = Value
            ' PlayerFreeRestarts and PlayerRestartPauseInHours are loaded by separate cases, and
            ' neither is checked against the other.
            Case "PlayerFreeRestarts" : PlayerFreeRestarts = Value
            Case "PlayerRestartPauseInHours" : PlayerRestartPauseInHours = Value
            ' DiscordIngameColor goes through the plain conversion, unlike Main_Color and
            ' Main_TextColor, which are parsed by ColorConverter.
            Case "DiscordIngameColor" : DiscordIngameColor = Value
            Case "SendAutoChatToDiscord" : SendAutoChatToDiscord = Value
            Case "FactionMemberCalculationInMinutes" : FactionMemberCalculationInMinutes = Value
            Case "ProtectWorldDatOnWipe" : ProtectWorldDatOnWipe = Value
            Case "Activate_CBGoHome" : Activate_CBGoHome = Value
            Case "Activate_Events" : Activate_Events = Value
            Case "Check_Cheater" : Check_Cheater = Value
            ' This key and DiscordToGameIgnoreChatStartingWith further down are separate settings,
            ' so each can be set without affecting the other.
            Case "DiscordIgnoreChatStartingWith" : DiscordIgnoreChatStartingWith = Value
            Case "WaitForDslInSec" : WaitForDslInSec = Value
            Case "Activate_WarpRescue" : Activate_WarpRescue = Value
            Case "Activate_StackTraceLogs" : Activate_StackTraceLogs = Value

            ' These delays are stored as given. A value of 0 is accepted and not replaced by any
            ' minimum.
            Case "CbDestroy_DelayInSeconds" : CbDestroy_DelayInSeconds = Value
            Case "CbGoToShip_DelayInSeconds" : CbGoToShip_DelayInSeconds = Value
            Case "CombatLog_OfflineDiscordMessageEveryXMinutes" : CombatLog_OfflineDiscordMessageEveryXMinutes = Value
            Case "Activate_ConsoleCommandProtection" : Activate_ConsoleCommandProtection = Value
            Case "IgnoreNonEAHRequests" : IgnoreNonEAHRequests = Value
            Case "ShowAutomatedServerMessages" : ShowAutomatedServerMessages = Value
            Case "ProximityAlertWhenStructureLargerBlocks" : ProximityAlertWhenStructureLargerBlocks = Value
            Case "ProximityAlert_OnlyCheckPoweredStructures" : ProximityAlert_OnlyCheckPoweredStructures = Value
            ' SupportAlertWords and SupportText are assigned whole, with no splitting or trimming.
            Case "SupportAlertWords" : SupportAlertWords = Value
            Case "SupportText" : SupportText = Value
            ' These two markers sit apart from the twelve LastUpdate_ keys above but load by the
            ' same plain conversion.
            Case "LastUpdate_Structures" : LastUpdate_Structures = Value
            Case "LastSectorFileChange" : LastSectorFileChange = Value
            Case "DebugLogs" : DebugLogs = Value
            ' Unlike the plain assignments around it, this key checks IsNumeric first. A
            ' non-numeric, empty or null value sets LastCheckedPfId to 0 instead of failing
            ' the conversion. For example, "abc" gives 0 and "42" gives 42.
            Case "LastCheckedPfId" : If IsNumeric(Value) Then LastCheckedPfId = Value Else LastCheckedPfId = 0

            ' Default_MaxStructuresOnPlayfield is a single value. The per-area Default_ keys
            ' further down are separate properties, and their cases do not read it.
            Case "Default_MaxStructuresOnPlayfield" : Default_MaxStructuresOnPlayfield = Value
            Case "ItemCheckExclusions" : ItemCheckExclusions = Value
            Case "WarnStructuresUnder10Blocks" : WarnStructuresUnder10Blocks = Value
            Case "MessageFadeoutTime" : MessageFadeoutTime = Value
            Case "Hoster" : Hoster = Value

            Case "DiscordToGameIgnoreChatStartingWith" : DiscordToGameIgnoreChatStartingWith = Value
            ' The ten level caps are independent keys. Nothing here requires a higher level to
            ' allow more than a lower one, and a level whose key is absent keeps its earlier
            ' value.
            Case "Autominer_MaxAmount_Level1" : Autominer_MaxAmount_Level1 = Value
            Case "Autominer_MaxAmount_Level2" : Autominer_MaxAmount_Level2 = Value
            Case "Autominer_MaxAmount_Level3" : Autominer_MaxAmount_Level3 = Value
            Case "Autominer_MaxAmount_Level4" : Autominer_MaxAmount_Level4 = Value
            Case "Autominer_MaxAmount_Level5" : Autominer_MaxAmount_Level5 = Value
            Case "Autominer_MaxAmount_Level6" : Autominer_MaxAmount_Level6 = Value
            Case "Autominer_MaxAmount_Level7" : Autominer_MaxAmount_Level7 = Value
            Case "Autominer_MaxAmount_Level8" : Autominer_MaxAmount_Level8 = Value
            Case "Autominer_MaxAmount_Level9" : Autominer_MaxAmount_Level9 = Value
            Case "Autominer_MaxAmount_Level10" : Autominer_MaxAmount_Level10 = Value
            ' ConvertFromString accepts WPF colour names and hex forms, for example "Red",
            ' "#FF0000", or "#80FF0000" with the alpha byte first. An unrecognised string
            ' throws instead of leaving the current colour unchanged.
            Case "Main_Color" : Main_Color = System.Windows.Media.ColorConverter.ConvertFromString(Value)
            ' Same conversion as Main_Color, so the stored text must be a colour name or one
            ' of the hex forms.
            Case "Main_TextColor" : Main_TextColor = System.Windows.Media.ColorConverter.ConvertFromString(Value)
            ' The eighty Default_ keys that follow form a grid: PVE and PVP, planet and orbit,
            ' each with Faction, Player, Class, Blocks and Alliance limits for CV, Base, SV and
            ' HV. All of them use the plain conversion, not the invariant parse used for the Max
            ' limits above.
            Case "Default_Pve_Planet_MaxFactionCV" : Default_Pve_Planet_MaxFactionCV = Value
            Case "Default_Pve_Planet_MaxFactionBase" : Default_Pve_Planet_MaxFactionBase = Value
            Case "Default_Pve_Planet_MaxFactionSV" : Default_Pve_Planet_MaxFactionSV = Value
            Case "Default_Pve_Planet_MaxFactionHV" : Default_Pve_Planet_MaxFactionHV = Value
            Case "Default_Pve_Planet_MaxPlayerCV" : Default_Pve_Planet_MaxPlayerCV = Value
            Case "Default_Pve_Planet_MaxPlayerBase" : Default_Pve_Planet_MaxPlayerBase = Value
            Case "Default_Pve_Planet_MaxPlayerSV" : Default_Pve_Planet_MaxPlayerSV = Value
            Case "Default_Pve_Planet_MaxPlayerHV" : Default_Pve_Planet_MaxPlayerHV = Value
            Case "Default_Pve_Planet_MaxClassCV" : Default_Pve_Planet_MaxClassCV = Value
            Case "Default_Pve_Planet_MaxClassBase" : Default_Pve_Planet_MaxClassBase = Value
            Case "Default_Pve_Planet_MaxClassSV" : Default_Pve_Planet_MaxClassSV = Value
            Case "Default_Pve_Planet_MaxClassHV" : Default_Pve_Planet_MaxClassHV = Value
            Case "Default_Pve_Planet_MaxBlocksCV" : Default_Pve_Planet_MaxBlocksCV = Value
            Case "Default_Pve_Planet_MaxBlocksBase" : Default_Pve_Planet_MaxBlocksBase = Value
            Case "Default_Pve_Planet_MaxBlocksSV" : Default_Pve_Planet_MaxBlocksSV = Value
            Case "Default_Pve_Planet_MaxBlocksHV" : Default_Pve_Planet_MaxBlocksHV = Value
            Case "Default_Pve_Planet_MaxAllianceCV" : Default_Pve_Planet_MaxAllianceCV = Value
            Case "Default_Pve_Planet_MaxAllianceBase" : Default_Pve_Planet_MaxAllianceBase = Value
            Case "Default_Pve_Planet_MaxAllianceSV" : Default_Pve_Planet_MaxAllianceSV = Value
            Case "Default_Pve_Planet_MaxAllianceHV" : Default_Pve_Planet_MaxAllianceHV = Value
            ' Same five kinds and four structure types as the PVE planet block, but stored in
            ' separate PVP properties. Setting one mode never fills the other.
            Case "Default_Pvp_Planet_MaxFactionCV" : Default_Pvp_Planet_MaxFactionCV = Value
            Case "Default_Pvp_Planet_MaxFactionBase" : Default_Pvp_Planet_MaxFactionBase = Value
            Case "Default_Pvp_Planet_MaxFactionSV" : Default_Pvp_Planet_MaxFactionSV = Value
            Case "Default_Pvp_Planet_MaxFactionHV" : Default_Pvp_Planet_MaxFactionHV = Value
            Case "Default_Pvp_Planet_MaxPlayerCV" : Default_Pvp_Planet_MaxPlayerCV = Value
            Case "Default_Pvp_Planet_MaxPlayerBase" : Default_Pvp_Planet_MaxPlayerBase = Value
            Case "Default_Pvp_Planet_MaxPlayerSV" : Default_Pvp_Planet_MaxPlayerSV = Value
            Case "Default_Pvp_Planet_MaxPlayerHV" : Default_Pvp_Planet_MaxPlayerHV = Value
            Case "Default_Pvp_Planet_MaxClassCV" : Default_Pvp_Planet_MaxClassCV = Value
            Case "Default_Pvp_Planet_MaxClassBase" : Default_Pvp_Planet_MaxClassBase = Value
            Case "Default_Pvp_Planet_MaxClassSV" : Default_Pvp_Planet_MaxClassSV = Value
            Case "Default_Pvp_Planet_MaxClassHV" : Default_Pvp_Planet_MaxClassHV = Value
            Case "Default_Pvp_Planet_MaxBlocksCV" : Default_Pvp_Planet_MaxBlocksCV = Value
            Case "Default_Pvp_Planet_MaxBlocksBase" : Default_Pvp_Planet_MaxBlocksBase = Value
            Case "Default_Pvp_Planet_MaxBlocksSV" : Default_Pvp_Planet_MaxBlocksSV = Value
            Case "Default_Pvp_Planet_MaxBlocksHV" : Default_Pvp_Planet_MaxBlocksHV = Value
            Case "Default_Pvp_Planet_MaxAllianceCV" : Default_Pvp_Planet_MaxAllianceCV = Value
            Case "Default_Pvp_Planet_MaxAllianceBase" : Default_Pvp_Planet_MaxAllianceBase = Value
            Case "Default_Pvp_Planet_MaxAllianceSV" : Default_Pvp_Planet_MaxAllianceSV = Value
            Case "Default_Pvp_Planet_MaxAllianceHV" : Default_Pvp_Planet_MaxAllianceHV = Value
            ' The orbit defaults are independent of the planet defaults. An orbit value is not
            ' derived from its planet counterpart here.
            Case "Default_Pve_Orbit_MaxFactionCV" : Default_Pve_Orbit_MaxFactionCV = Value
            Case "Default_Pve_Orbit_MaxFactionBase" : Default_Pve_Orbit_MaxFactionBase = Value
            Case "Default_Pve_Orbit_MaxFactionSV" : Default_Pve_Orbit_MaxFactionSV = Value
            Case "Default_Pve_Orbit_MaxFactionHV" : Default_Pve_Orbit_MaxFactionHV = Value
            Case "Default_Pve_Orbit_MaxPlayerCV" : Default_Pve_Orbit_MaxPlayerCV = Value
            Case "Default_Pve_Orbit_MaxPlayerBase" : Default_Pve_Orbit_MaxPlayerBase = Value
            Case "Default_Pve_Orbit_MaxPlayerSV" : Default_Pve_Orbit_MaxPlayerSV = Value
            Case "Default_Pve_Orbit_MaxPlayerHV" : Default_Pve_Orbit_MaxPlayerHV = Value
            Case "Default_Pve_Orbit_MaxClassCV" : Default_Pve_Orbit_MaxClassCV = Value
            Case "Default_Pve_Orbit_MaxClassBase" : Default_Pve_Orbit_MaxClassBase = Value
            Case "Default_Pve_Orbit_MaxClassSV" : Default_Pve_Orbit_MaxClassSV = Value
            Case "Default_Pve_Orbit_MaxClassHV" : Default_Pve_Orbit_MaxClassHV = Value
            Case "Default_Pve_Orbit_MaxBlocksCV" : Default_Pve_Orbit_MaxBlocksCV = Value
            Case "Default_Pve_Orbit_MaxBlocksBase" : Default_Pve_Orbit_MaxBlocksBase = Value
            Case "Default_Pve_Orbit_MaxBlocksSV" : Default_Pve_Orbit_MaxBlocksSV = Value
            Case "Default_Pve_Orbit_MaxBlocksHV" : Default_Pve_Orbit_MaxBlocksHV = Value
            Case "Default_Pve_Orbit_MaxAllianceCV" : Default_Pve_Orbit_MaxAllianceCV = Value
            Case "Default_Pve_Orbit_MaxAllianceBase" : Default_Pve_Orbit_MaxAllianceBase = Value
            Case "Default_Pve_Orbit_MaxAllianceSV" : Default_Pve_Orbit_MaxAllianceSV = Value
            Case "Default_Pve_Orbit_MaxAllianceHV" : Default_Pve_Orbit_MaxAllianceHV = Value
            Case "Default_Pvp_Orbit_MaxFactionCV" : Default_Pvp_Orbit_MaxFactionCV = Value
            Case "Default_Pvp_Orbit_MaxFactionBase" : Default_Pvp_Orbit_MaxFactionBase = Value
            Case "Default_Pvp_Orbit_MaxFactionSV" : Default_Pvp_Orbit_MaxFactionSV = Value
            Case "Default_Pvp_Orbit_MaxFactionHV" : Default_Pvp_Orbit_MaxFactionHV = Value
            Case "Default_Pvp_Orbit_MaxPlayerCV" : Default_Pvp_Orbit_MaxPlayerCV = Value
            Case "Default_Pvp_Orbit_MaxPlayerBase" : Default_Pvp_Orbit_MaxPlayerBase = Value
            Case "Default_Pvp_Orbit_MaxPlayerSV" : Default_Pvp_Orbit_MaxPlayerSV = Value
            Case "Default_Pvp_Orbit_MaxPlayerHV" : Default_Pvp_Orbit_MaxPlayerHV = Value
            Case "Default_Pvp_Orbit_MaxClassCV" : Default_Pvp_Orbit_MaxClassCV = Value
            Case "Default_Pvp_Orbit_MaxClassBase" : Default_Pvp_Orbit_MaxClassBase = Value
            Case "Default_Pvp_Orbit_MaxClassSV" : Default_Pvp_Orbit_MaxClassSV = Value
            Case "Default_Pvp_Orbit_MaxClassHV" : Default_Pvp_Orbit_MaxClassHV = Value
            Case "Default_Pvp_Orbit_MaxBlocksCV" : Default_Pvp_Orbit_MaxBlocksCV = Value
            Case "Default_Pvp_Orbit_MaxBlocksBase" : Default_Pvp_Orbit_MaxBlocksBase = Value
            Case "Default_Pvp_Orbit_MaxBlocksSV" : Default_Pvp_Orbit_MaxBlocksSV = Value
            Case "Default_Pvp_Orbit_MaxBlocksHV" : Default_Pvp_Orbit_MaxBlocksHV = Value
            Case "Default_Pvp_Orbit_MaxAllianceCV" : Default_Pvp_Orbit_MaxAllianceCV = Value
            Case "Default_Pvp_Orbit_MaxAllianceBase" : Default_Pvp_Orbit_MaxAllianceBase = Value
            Case "Default_Pvp_Orbit_MaxAllianceSV" : Default_Pvp_Orbit_MaxAllianceSV = Value
            Case "Default_Pvp_Orbit_MaxAllianceHV" : Default_Pvp_Orbit_MaxAllianceHV = Value
            ' Check_ServerNotStarted_After_Minutes is stored as given, and a value of 0 is not
            ' rejected here.
            Case "Check_ServerNotStarted_After_Minutes" : Check_ServerNotStarted_After_Minutes = Value
            Case "Activate_GoToShipOnPVP" : Activate_GoToShipOnPVP = Value
            Case "GetShipHere_MaxRange_PvE" : GetShipHere_MaxRange_PvE = Value
            Case "GetShipHere_MaxRange_PvP" : GetShipHere_MaxRange_PvP = Value
            ' The orbit range multiplier goes through the plain conversion, like the two range
            ' keys before it. If its property is integral, a text value such as "1.5" is rounded
            ' to a whole number rather than kept as a fraction.
            Case "GetShipHere_MaxRangeOrbit_Multiplier" : GetShipHere_MaxRangeOrbit_Multiplier = Value
            Case "CbGoToShip_DelayBeforeExecutionInSeconds" : CbGoToShip_DelayBeforeExecutionInSeconds = Value
            Case "Server_Name" : Server_Name = Value
            Case "UseOldBackup" : UseOldBackup = Value
            Case "StartWithoutListupdate" : StartWithoutListupdate = Value
            Case "ThreadsForRoboCopy" : ThreadsForRoboCopy = Value
            Case "SlaveRights" : SlaveRights = Value
            ' SlaveRights and GrantedAccessLevel are stored as converted from the stored data, and
            ' this method applies no bound or check to them.
            Case "GrantedAccessLevel" : GrantedAccessLevel = Value
            Case "DiscordAdminChannelIgnoreFactionChat" : DiscordAdminChannelIgnoreFactionChat = Value
            Case "UploadXStructureBackups" : UploadXStructureBackups = Value
            Case "Chatbot_CB_Reset_Enabled" : Chatbot_CB_Reset_Enabled = Value
            ' Select Case tests the cases in order and stops at the first match. Where a Case sits
            ' therefore has no effect, unless two Cases share a string, in which case only the
            ' first of them would ever run.
            Case "MinDiskSpaceForBackups" : MinDiskSpaceForBackups = Value
        End Select

    End Sub
End Class
