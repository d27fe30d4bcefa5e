Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json

''' <summary>
''' The tool's config: one property per key of SetConfigValue, the flags derived from them, and the
''' load from and save to the Settings rows of the Dat store.
''' </summary>
Partial Public Class clsConfig

    ''' <summary>Encodes the four secrets on Save; SetConfigValue decodes them with it.</summary>
    Private Shared ReadOnly m_Crypto As New clsCrypto

#Region "Settings (the keys of SetConfigValue)"
    ''' <summary>
    ''' Like every String key, this is written through ToText. ToText turns Nothing into an empty
    ''' row value and passes any other text through unchanged.
    ''' </summary>
    Public Property Server_IP As String
    Public Property Overwrite_Telnet_IP As String
    ''' <summary>
    ''' Integer keys such as this one are written by ToText in the current culture. An Integer's
    ''' default text has no group separators, so a port of 4000 is stored as "4000" whatever culture
    ''' the machine uses.
    ''' </summary>
    Public Property Telnet_Port As Integer
    ''' <summary>
    ''' Held here in readable form. The m_Crypto encoding happens only in GetConfigValues, on the
    ''' value's way into the row, and the shown code never writes an encoded form back into this
    ''' property.
    ''' </summary>
    Public Property Telnet_PW As String
    ''' <summary>
    ''' API_IP and API_Port together decide Direct_Connect. Both a non-empty address and a port
    ''' other than 0 are needed, so clearing either one switches players back to the console route.
    ''' </summary>
    Public Property API_IP As String
    Public Property API_Port As Integer
    ''' <summary>The tool's part in the master/slave sync; Is_Master_Tool and the Is_*Slave_Tool flags follow from it.</summary>
    Public Property Sync_Type As eSyncType
    ''' <summary>
    ''' Sync_IP and Sync_Port are stored as plain values. The master and slave flags below come from
    ''' Sync_Type alone, not from these.
    ''' </summary>
    Public Property Sync_IP As String
    Public Property Sync_Port As Integer
    ''' <summary>Sync_PW is stored as plain text, not encoded. Load applies it before Sync_PW.</summary>
    Public Property Use_Plain_Sync_PW As Boolean
    ''' <summary>
    ''' Use_Plain_Sync_PW and Sync_PW are written in the same Save. Switching the flag and saving
    ''' therefore rewrites this row in the other form at once: unchanged with the flag on, through
    ''' m_Crypto.Encode with the flag off.
    ''' </summary>
    Public Property Sync_PW As String

    ''' <summary>
    ''' A Date key. ToText writes it in the invariant culture with seven fractional digits, so every
    ''' tick of the value is kept in the row on any machine culture.
    ''' </summary>
    Public Property Sync_LastUpdate As Date
    ''' <summary>Port of the starter service; 0 when none is configured.</summary>
    Public Property SyncStarter_Port As Integer
    Public Property FirstStart As Boolean
    Public Property FTP_Port As Integer
    Public Property FTP_Benutzer As String
    ''' <summary>
    ''' One of the four secrets GetConfigValues passes through m_Crypto.Encode before storing. The
    ''' value is handed to Encode as it stands, whether it is empty or Nothing.
    ''' </summary>
    Public Property FTP_PW As String
    ''' <summary>
    ''' FTP_Active alone makes Is_FTP_Or_Remote_Slave_Tool True, whatever Sync_Type is.
    ''' </summary>
    Public Property FTP_Active As Boolean
    Public Property FTP_Old As Boolean
    ''' <summary>
    ''' An enum key, so ToText stores its number, not its name. Renaming a member of
    ''' eFtpDataConnectionType leaves stored rows meaning the same; renumbering a member changes
    ''' what they mean.
    ''' </summary>
    Public Property FtpConType As eFtpDataConnectionType
    Public Property FTP_Timeout As Integer
    Public Property FTP_Retry As Integer
    ''' <summary>
    ''' Save_Game_Path builds the yaml's path as Game_Path &amp; Dedicated with no separator added.
    ''' A Game_Path of "C:\Srv\" with Dedicated "dedicated.yaml" gives "C:\Srv\dedicated.yaml",
    ''' while "C:\Srv" would give "C:\Srvdedicated.yaml". Game_Path is also the base for a relative
    ''' SaveDirectory.
    ''' </summary>
    Public Property Game_Path As String
    Public Property Backup_Path As String
    ''' <summary>File name of the dedicated server's yaml in the game folder.</summary>
    Public Property Dedicated As String
    ''' <summary>File name of the script that starts the dedicated server.</summary>
    Public Property DedicatedCMD As String
    Public Property Creative_Game_Dir As String
    ''' <summary>Steam ID of the admin's own player; 0 when none is set.</summary>
    Public Property Own_Player_ID As Long
    Public Property AutoBan As Boolean
    Public Property ChatBotOn As Boolean
    Public Property AllowToEdit As Boolean
    ''' <summary>
    ''' GameVersion and Translation, like every enum key, are stored as their numbers by ToText. The
    ''' same renaming and renumbering rule as for FtpConType holds for them.
    ''' </summary>
    Public Property GameVersion As eGameVersion
    Public Property Translation As eTranslation
    Public Property Kick_WaitSeconds As Integer
    Public Property Welcome_Message As String
    Public Property SwearWordFilterOn As Boolean
    Public Property KeepBackupForDays As Integer
    Public Property KeepBigDataForDays As Integer
    Public Property LooseEcAtDeath As Boolean
    Public Property Activate_AutoMiner As Boolean
    Public Property Activate_AM_Info As Boolean
    Public Property Activate_StructureControl As Boolean
    Public Property Activate_StructureControl_Class_Execution As Boolean
    Public Property Activate_FactionBot As Boolean
    Public Property Activate_FactionPlanetWarning As Boolean
    Public Property Activate_Coordinate_Logs As Boolean
    Public Property ActivateEmergencyWarp As Boolean
    Public Property ActivateEmergencyWarpOnLogin As Boolean
    Public Property TelnetFloodRestart As Boolean
    Public Property AutomaticRestart As Boolean
    Public Property Faction_Control_SetTo As String
    Public Property StructureControlExecution_WhenOffline As Boolean
    Public Property BeepOnChatAlert As Boolean
    Public Property Autominer_Buy As Integer
    Public Property Autominer_Sell As Integer
    Public Property Autominer_RareOreDivision As Integer
    Public Property Autominer_Iron As Integer
    Public Property Autominer_Magnesium As Integer
    Public Property Autominer_Cobalt As Integer
    Public Property Autominer_Silicon As Integer
    Public Property Autominer_Neo As Integer
    Public Property Autominer_Copper As Integer
    Public Property Autominer_Prom As Integer
    Public Property Autominer_Eres As Integer
    Public Property Autominer_Zas As Integer
    Public Property Autominer_Sathium As Integer
    Public Property Autominer_Gold As Integer
    Public Property Autominer_Blue_Crystal As Integer
    Public Property Autominer_Ice_Blocks As Integer
    Public Property Autominer_Titanium As Integer
    Public Property Autominer_Carbon As Integer
    Public Property Autominer_Mine_Minutes As Integer
    Public Property Autominer_Fuel_Minutes As Integer
    Public Property Autominer_Fuel_Item As Integer
    Public Property Autominer_Fuel_PerLevel As Integer
    Public Property Autominer_AllLevelCostSame As Boolean
    Public Property Autominer_CostPerWithdrawl_PVE As Integer
    Public Property Autominer_CostPerWithdrawl_PVP As Integer
    Public Property Autominer_CostPerOreWithdrawl_PVE As Integer
    Public Property Autominer_CostPerOreWithdrawl_PVP As Integer
    Public Property EntityCheckTicks As Integer
    Public Property TelnetCheck_Minutes As Integer
    Public Property AutoSave_Minutes As Integer
    Public Property DediStats_Minutes As Integer
    Public Property PlayfieldStats_Minutes As Integer
    Public Property PlayerReload_Seconds As Integer
    Public Property StructureReload_Minutes As Integer
    ''' <summary>
    ''' This is the only setting in this region with an initializer. A new clsConfig, and so Load
    ''' when the Settings rows lack this key, keeps 10 here. Every other Integer starts at 0, every
    ''' Boolean at False and every String at Nothing.
    ''' </summary>
    Public Property Mod_WaitForAnswerTimeout As Integer = 10
    Public Property Chat_Alerts As String
    Public Property Intruder_Log_Active As Boolean
    Public Property Master_ConfigPath As String
    ''' <summary>The sixteen structure limits are stored in the invariant culture (see SetConfigValue).</summary>
    Public Property MaxFactionBasePVE As Decimal
    Public Property MaxFactionBasePVP As Decimal
    Public Property MaxPlayerBasePVE As Decimal
    Public Property MaxPlayerBasePVP As Decimal

    Public Property MaxFactionCvPVE As Decimal
    Public Property MaxFactionCvPVP As Decimal
    Public Property MaxPlayerCvPVE As Decimal
    Public Property MaxPlayerCvPVP As Decimal

    Public Property MaxFactionSvPVE As Decimal
    Public Property MaxFactionSvPVP As Decimal
    Public Property MaxPlayerSvPVE As Decimal
    Public Property MaxPlayerSvPVP As Decimal

    Public Property MaxFactionHvPVE As Decimal
    Public Property MaxFactionHvPVP As Decimal
    Public Property MaxPlayerHvPVE As Decimal
    Public Property MaxPlayerHvPVP As Decimal

    ''' <summary>
    ''' The eight _Base limits are not among the sixteen written in the invariant culture.
    ''' GetConfigValues passes them as Decimal, and ToText converts them in the current culture. So
    ''' 2.5 is stored as "2,5" on a machine whose culture writes a decimal comma, and as "2.5" on
    ''' one that writes a point.
    ''' </summary>
    Public Property MaxFactionBasePVE_Base As Decimal
    Public Property MaxFactionBasePVP_Base As Decimal
    Public Property MaxFactionCvPVE_Base As Decimal
    Public Property MaxFactionCvPVP_Base As Decimal
    Public Property MaxFactionSvPVE_Base As Decimal
    Public Property MaxFactionSvPVP_Base As Decimal
    Public Property MaxFactionHvPVE_Base As Decimal
    Public Property MaxFactionHvPVP_Base As Decimal

    Public Property Survival_Money As Integer
    Public Property Detailed_Logs As Boolean

    Public Property Telnet_Flood_Amount As Integer
    Public Property FactionPlanetWarnings As Integer
    Public Property KickInactive As Boolean
    Public Property PublicStructureBugProtection As Boolean
    Public Property PublicStructureBugMinStructures As Integer
    Public Property EmergencyLogInWarp_KickIn As Integer

    Public Property AllowIntensiveChatbotCommandsEachSeconds As Integer
    Public Property FactionReload_Minutes As Integer
    Public Property CompleteFactionReload_Hours As Integer
    Public Property WipeTime_Hours As Integer

    Public Property Admin_Name As String

    ''' <summary>
    ''' The LastUpdate_ dates, like every Date key, go through ToText's fixed pattern. That pattern
    ''' writes no offset and no DateTimeKind, so only the clock reading of each value is kept in the
    ''' row.
    ''' </summary>
    Public Property LastUpdate_ChatBot_Log As Date
    Public Property LastUpdate_Coordinates_Log As Date
    Public Property LastUpdate_Intruder_Log As Date
    Public Property LastUpdate_PlayerActivity As Date
    Public Property LastUpdate_FactionActivity As Date
    Public Property LastUpdate_Player_Log As Date
    Public Property LastUpdate_PlayerWarning_Log As Date
    Public Property LastUpdate_Playfield_Log As Date
    Public Property LastUpdate_Statistics_Dedi As Date
    Public Property LastUpdate_Statistics_Playfield As Date
    Public Property LastUpdate_SteamID As Date
    Public Property LastUpdate_Structure_Log As Date

    Public Property SwearFilter_Words As String
    Public Property SwearFilter_MaxWarnings As Integer
    Public Property SwearFilter_OnlyGlobalChat As Boolean
    Public Property SwearFilter_IncreaseBanHour As Integer
    Public Property SwearFilter_WhiteList As String

    Public Property Log_ItemExchange As Boolean
    Public Property Connection_Logs As Boolean
    Public Property EAH_GUI As Boolean
    Public Property Activate_GoToShip As Boolean
    Public Property Activate_Offline_Protection As Boolean
    Public Property Activate_Profiling As Boolean
    Public Property Profiling_AtCPU As Integer
    Public Property Activate_CPU_AutoRestart As Boolean
    Public Property CPU_AutoRestart_At As Integer
    Public Property Use_Dedicated_CMD As Boolean

    Public Property ResetCbSurvivalOnCbReset As Boolean
    Public Property SetStructuresToPublicIfNotTouchedForHours As Integer
    Public Property ChatBotOnlyInFactionChat As Boolean
    Public Property Activate_CombatLog_Message As Boolean
    Public Property Activate_GetShipHere As Boolean
    Public Property Activate_GetShipDown As Boolean

    Public Property MinPauseBetweenStructureUpdate As Integer
    Public Property MaxStructureCheckEveryMinute As Integer
    Public Property CombatLog_OnlyInPVP As Boolean
    Public Property CombatLog_CheckAlliances As Boolean

    Public Property UploadBackupFolder As String
    Public Property Activate_BackpackBackup As Boolean
    Public Property UploadBackup_SameName As Boolean
    Public Property Activate_RAM_AutoRestart As Boolean
    Public Property RAM_AutoRestart_At As Integer
    Public Property Activate_Structure_ActivityLog As Boolean
    Public Property ReloadPlayerfileAfterLogout As Boolean

    Public Property MOTD As String
    ''' <summary>
    ''' Encoded by GetConfigValues with the same m_Crypto call, key, algorithm and count as
    ''' Telnet_PW and FTP_PW.
    ''' </summary>
    Public Property Discord_Token As String
    ''' <summary>
    ''' A ULong is neither a Date nor an enum, so ToText writes it through Convert.ToString as its
    ''' plain digits. Channel numbers above Long.MaxValue are therefore stored in full.
    ''' </summary>
    Public Property Discord_Public_Channel As ULong
    Public Property Discord_Admin_Channel As ULong
    Public Property CombatLog_IgnoreStarterPF As Boolean
    Public Property CombatLog_PlanetDistance As Integer
    Public Property CombatLog_OrbitDistance As Integer

    Public Property StructureLimit_Deletetion As Boolean
    Public Property StructureLimit_DeleteAfter_PVE As Integer
    Public Property StructureLimit_DeleteAfter_PVP As Integer
    Public Property UploadOnlyFullBackup As Boolean
    Public Property InternalServerName As String
    Public Property PlayerFreeRestarts As Integer
    Public Property PlayerRestartPauseInHours As Integer
    Public Property DiscordIngameColor As String
    Public Property SendAutoChatToDiscord As Boolean
    Public Property FactionMemberCalculationInMinutes As Integer
    Public Property ProtectWorldDatOnWipe As Boolean
    Public Property Activate_CBGoHome As Boolean
    Public Property Activate_Events As Boolean
    Public Property Check_Cheater As Boolean
    Public Property DiscordIgnoreChatStartingWith As String
    Public Property WaitForDslInSec As Integer
    Public Property Activate_WarpRescue As Boolean
    Public Property Activate_StackTraceLogs As Boolean

    Public Property CbDestroy_DelayInSeconds As Integer
    Public Property CbGoToShip_DelayInSeconds As Integer
    Public Property CombatLog_OfflineDiscordMessageEveryXMinutes As Integer
    Public Property Activate_ConsoleCommandProtection As Boolean
    Public Property IgnoreNonEAHRequests As Boolean
    Public Property ShowAutomatedServerMessages As Boolean
    Public Property ProximityAlertWhenStructureLargerBlocks As Integer
    Public Property ProximityAlert_OnlyCheckPoweredStructures As Boolean
    Public Property SupportAlertWords As String
    Public Property SupportText As String
    Public Property LastUpdate_Structures As Date
    Public Property LastSectorFileChange As Date
    Public Property DebugLogs As Boolean
    Public Property LastCheckedPfId As Integer

    Public Property Default_MaxStructuresOnPlayfield As Integer
    ''' <summary>Item ids the item check leaves out, separated by "," or ";" (see SetItemCheckExclusion_Items).</summary>
    Public Property ItemCheckExclusions As String
    Public Property WarnStructuresUnder10Blocks As Boolean
    Public Property MessageFadeoutTime As Integer
    Public Property Hoster As String

    Public Property DiscordToGameIgnoreChatStartingWith As String
    Public Property Autominer_MaxAmount_Level1 As Integer
    Public Property Autominer_MaxAmount_Level2 As Integer
    Public Property Autominer_MaxAmount_Level3 As Integer
    Public Property Autominer_MaxAmount_Level4 As Integer
    Public Property Autominer_MaxAmount_Level5 As Integer
    Public Property Autominer_MaxAmount_Level6 As Integer
    Public Property Autominer_MaxAmount_Level7 As Integer
    Public Property Autominer_MaxAmount_Level8 As Integer
    Public Property Autominer_MaxAmount_Level9 As Integer
    Public Property Autominer_MaxAmount_Level10 As Integer
    ''' <summary>
    ''' A System.Windows.Media.Color takes neither the Date nor the enum branch of ToText. It is
    ''' written as the text Convert.ToString gives it with the current culture. Main_TextColor is
    ''' stored the same way.
    ''' </summary>
    Public Property Main_Color As System.Windows.Media.Color
    Public Property Main_TextColor As System.Windows.Media.Color
    Public Property Default_Pve_Planet_MaxFactionCV As Integer
    Public Property Default_Pve_Planet_MaxFactionBase As Integer
    Public Property Default_Pve_Planet_MaxFactionSV As Integer
    Public Property Default_Pve_Planet_MaxFactionHV As Integer
    Public Property Default_Pve_Planet_MaxPlayerCV As Integer
    Public Property Default_Pve_Planet_MaxPlayerBase As Integer
    Public Property Default_Pve_Planet_MaxPlayerSV As Integer
    Public Property Default_Pve_Planet_MaxPlayerHV As Integer
    Public Property Default_Pve_Planet_MaxClassCV As Integer
    Public Property Default_Pve_Planet_MaxClassBase As Integer
    Public Property Default_Pve_Planet_MaxClassSV As Integer
    Public Property Default_Pve_Planet_MaxClassHV As Integer
    Public Property Default_Pve_Planet_MaxBlocksCV As Integer
    Public Property Default_Pve_Planet_MaxBlocksBase As Integer
    Public Property Default_Pve_Planet_MaxBlocksSV As Integer
    Public Property Default_Pve_Planet_MaxBlocksHV As Integer
    Public Property Default_Pve_Planet_MaxAllianceCV As Integer
    Public Property Default_Pve_Planet_MaxAllianceBase As Integer
    Public Property Default_Pve_Planet_MaxAllianceSV As Integer
    Public Property Default_Pve_Planet_MaxAllianceHV As Integer
    Public Property Default_Pvp_Planet_MaxFactionCV As Integer
    Public Property Default_Pvp_Planet_MaxFactionBase As Integer
    Public Property Default_Pvp_Planet_MaxFactionSV As Integer
    Public Property Default_Pvp_Planet_MaxFactionHV As Integer
    Public Property Default_Pvp_Planet_MaxPlayerCV As Integer
    Public Property Default_Pvp_Planet_MaxPlayerBase As Integer
    Public Property Default_Pvp_Planet_MaxPlayerSV As Integer
    Public Property Default_Pvp_Planet_MaxPlayerHV As Integer
    Public Property Default_Pvp_Planet_MaxClassCV As Integer
    Public Property Default_Pvp_Planet_MaxClassBase As Integer
    Public Property Default_Pvp_Planet_MaxClassSV As Integer
    Public Property Default_Pvp_Planet_MaxClassHV As Integer
    Public Property Default_Pvp_Planet_MaxBlocksCV As Integer
    Public Property Default_Pvp_Planet_MaxBlocksBase As Integer
    Public Property Default_Pvp_Planet_MaxBlocksSV As Integer
    Public Property Default_Pvp_Planet_MaxBlocksHV As Integer
    Public Property Default_Pvp_Planet_MaxAllianceCV As Integer
    Public Property Default_Pvp_Planet_MaxAllianceBase As Integer
    Public Property Default_Pvp_Planet_MaxAllianceSV As Integer
    Public Property Default_Pvp_Planet_MaxAllianceHV As Integer
    Public Property Default_Pve_Orbit_MaxFactionCV As Integer
    Public Property Default_Pve_Orbit_MaxFactionBase As Integer
    Public Property Default_Pve_Orbit_MaxFactionSV As Integer
    Public Property Default_Pve_Orbit_MaxFactionHV As Integer
    Public Property Default_Pve_Orbit_MaxPlayerCV As Integer
    Public Property Default_Pve_Orbit_MaxPlayerBase As Integer
    Public Property Default_Pve_Orbit_MaxPlayerSV As Integer
    Public Property Default_Pve_Orbit_MaxPlayerHV As Integer
    Public Property Default_Pve_Orbit_MaxClassCV As Integer
    Public Property Default_Pve_Orbit_MaxClassBase As Integer
    Public Property Default_Pve_Orbit_MaxClassSV As Integer
    Public Property Default_Pve_Orbit_MaxClassHV As Integer
    Public Property Default_Pve_Orbit_MaxBlocksCV As Integer
    Public Property Default_Pve_Orbit_MaxBlocksBase As Integer
    Public Property Default_Pve_Orbit_MaxBlocksSV As Integer
    Public Property Default_Pve_Orbit_MaxBlocksHV As Integer
    Public Property Default_Pve_Orbit_MaxAllianceCV As Integer
    Public Property Default_Pve_Orbit_MaxAllianceBase As Integer
    Public Property Default_Pve_Orbit_MaxAllianceSV As Integer
    Public Property Default_Pve_Orbit_MaxAllianceHV As Integer
    Public Property Default_Pvp_Orbit_MaxFactionCV As Integer
    Public Property Default_Pvp_Orbit_MaxFactionBase As Integer
    Public Property Default_Pvp_Orbit_MaxFactionSV As Integer
    Public Property Default_Pvp_Orbit_MaxFactionHV As Integer
    Public Property Default_Pvp_Orbit_MaxPlayerCV As Integer
    Public Property Default_Pvp_Orbit_MaxPlayerBase As Integer
    Public Property Default_Pvp_Orbit_MaxPlayerSV As Integer
    Public Property Default_Pvp_Orbit_MaxPlayerHV As Integer
    Public Property Default_Pvp_Orbit_MaxClassCV As Integer
    Public Property Default_Pvp_Orbit_MaxClassBase As Integer
    Public Property Default_Pvp_Orbit_MaxClassSV As Integer
    Public Property Default_Pvp_Orbit_MaxClassHV As Integer
    Public Property Default_Pvp_Orbit_MaxBlocksCV As Integer
    Public Property Default_Pvp_Orbit_MaxBlocksBase As Integer
    Public Property Default_Pvp_Orbit_MaxBlocksSV As Integer
    Public Property Default_Pvp_Orbit_MaxBlocksHV As Integer
    Public Property Default_Pvp_Orbit_MaxAllianceCV As Integer
    Public Property Default_Pvp_Orbit_MaxAllianceBase As Integer
    Public Property Default_Pvp_Orbit_MaxAllianceSV As Integer
    Public Property Default_Pvp_Orbit_MaxAllianceHV As Integer
    Public Property Check_ServerNotStarted_After_Minutes As Integer
    Public Property Activate_GoToShipOnPVP As Boolean
    Public Property GetShipHere_MaxRange_PvE As Integer
    Public Property GetShipHere_MaxRange_PvP As Integer
    Public Property GetShipHere_MaxRangeOrbit_Multiplier As Integer
    Public Property CbGoToShip_DelayBeforeExecutionInSeconds As Integer
    Public Property Server_Name As String
    Public Property UseOldBackup As Boolean
    Public Property StartWithoutListupdate As Boolean
    Public Property ThreadsForRoboCopy As Integer
    ''' <summary>
    ''' SlaveRights and GrantedAccessLevel are both eSlaveRights values and are both stored as
    ''' numbers. Of the two, only GrantedAccessLevel feeds ClientIsAtLeast_Administrator in the
    ''' shown code.
    ''' </summary>
    Public Property SlaveRights As eSlaveRights
    ''' <summary>The rights the master granted this slave tool.</summary>
    Public Property GrantedAccessLevel As eSlaveRights
    Public Property DiscordAdminChannelIgnoreFactionChat As Boolean
    Public Property UploadXStructureBackups As Integer
    Public Property Chatbot_CB_Reset_Enabled As Boolean
    Public Property MinDiskSpaceForBackups As Integer
#End Region

#Region "Derived"
    ''' <summary>The master of a sync; it owns the game server.</summary>
    Public ReadOnly Property Is_Master_Tool As Boolean
        Get
            ' Only the Server value makes the master. Every other Sync_Type value gives False
            ' here.
            Return Sync_Type = eSyncType.Server
        End Get
    End Property

    ''' <summary>A slave (Client, also named Slave_to_local_Database_Master_File).</summary>
    Public ReadOnly Property Is_Slave_Tool As Boolean
        Get
            ' Both slave kinds count here. A Slave_to_local_Database_Master_File tool is therefore
            ' a slave for ClientIsAtLeast_Administrator but not a remote slave. Any Sync_Type
            ' other than Server, Client and that one makes the tool neither master nor slave, and
            ' so gives it every right.
            Return Sync_Type = eSyncType.Client OrElse Sync_Type = eSyncType.Slave_to_local_Database_Master_File
        End Get
    End Property

    ''' <summary>The Client slave: its data comes from the master over the sync connection.</summary>
    Public ReadOnly Property Is_Remote_Slave_Tool As Boolean
        Get
            ' Narrower than Is_Slave_Tool because the local-file slave is left out. That slave's
            ' data does not come over the sync connection.
            Return Sync_Type = eSyncType.Client
        End Get
    End Property

    ''' <summary>The game's files are not at hand locally: they come by FTP or from the master.</summary>
    Public ReadOnly Property Is_FTP_Or_Remote_Slave_Tool As Boolean
        Get
            ' True for any tool with FTP_Active, and for every Client slave even with FTP off. A
            ' master, a stand-alone tool or a local-file slave without FTP gives False.
            Return FTP_Active OrElse Is_Remote_Slave_Tool
        End Get
    End Property

    ''' <summary>
    ''' A tool that is no slave has every right; a slave has what the master granted it, and the
    ''' rights of eSlaveRights fall in its order (All first).
    ''' </summary>
    Public ReadOnly Property ClientIsAtLeast_Administrator As Boolean
        Get
            ' Lower enum numbers mean more rights. All, Administrator and any value between them
            ' pass; a value after Administrator fails. For a master or a tool with no sync role,
            ' Not Is_Slave_Tool is already True, so OrElse never looks at GrantedAccessLevel.
            Return Not Is_Slave_Tool OrElse GrantedAccessLevel <= eSlaveRights.Administrator
        End Get
    End Property

    ''' <summary>
    ''' The connection to the server-side mod (API_IP:API_Port) is configured: players are then
    ''' changed live through it instead of through the telnet console and their files.
    ''' </summary>
    Public ReadOnly Property Direct_Connect As Boolean
        Get
            ' VB string comparison treats Nothing as "", so an API_IP that was never loaded counts
            ' as empty and gives False. An address with API_Port still 0 also gives False, because
            ' both halves must be set.
            Return API_IP <> "" AndAlso API_Port <> 0
        End Get
    End Property

    ''' <summary>
    ''' Folder of the running save game, ending with a separator: the SaveDirectory of the dedicated
    ''' yaml (Game_Path &amp; Dedicated; relative to Game_Path unless rooted), then "Games" and its
    ''' GameName. "" while that yaml cannot be read.
    ''' </summary>
    Public ReadOnly Property Save_Game_Path As String
        Get
            ' The yaml is read again only when its name or its time of writing changed.
            Dim FileName = Game_Path & Dedicated
            ' The stamp joins the path and the file's UTC write time in ticks, with 0 when the
            ' file does not exist. Changing Dedicated or Game_Path, or writing the yaml again,
            ' changes the stamp and forces a new read. A file that stays missing keeps the same
            ' stamp and is not tried again.
            Dim Stamp = FileName & "|" & If(File.Exists(FileName), File.GetLastWriteTimeUtc(FileName).Ticks, 0L)
            ' m_SaveGamePath_Of starts as Nothing and Stamp is never Nothing, so the first call
            ' after construction always reads the yaml.
            If Stamp <> m_SaveGamePath_Of Then
                Try
                    ' Deserialize gets the path even when File.Exists was False. Whatever it
                    ' throws, for a missing file or unreadable yaml, ends in the Catch below.
                    Dim Yaml = DedicatedYamlData.Deserialize(FileName)
                    ' Path.Combine drops Game_Path when SaveDirectory is rooted. For example,
                    ' Game_Path "D:\Srv\", SaveDirectory "Saves" and GameName "Alpha" give
                    ' "D:\Srv\Saves\Games\Alpha\", while SaveDirectory "E:\Saves" gives
                    ' "E:\Saves\Games\Alpha\". A Nothing part, or a missing ServerConfig or
                    ' GameConfig section, throws and lands in the Catch.
                    m_SaveGamePath = Path.Combine(Game_Path, Yaml.ServerConfig.SaveDirectory, "Games", Yaml.GameConfig.GameName) & Path.DirectorySeparatorChar
                Catch ex As Exception
                    ' Any failure leaves "", so callers have to treat an empty Save_Game_Path as
                    ' "no save game known".
                    m_SaveGamePath = ""
                End Try
                ' The stamp is stored after success and failure alike. A yaml that fails to read
                ' is therefore not read again on every call, only after its name or write time
                ' changes.
                m_SaveGamePath_Of = Stamp
            End If
            Return m_SaveGamePath
        End Get
    End Property
    ''' <summary>
    ''' Cached result of Save_Game_Path. It starts as "" and is replaced only inside that property's
    ''' getter.
    ''' </summary>
    Private m_SaveGamePath As String = ""
    ''' <summary>
    ''' The name-and-write-time stamp the cached path was computed for. Nothing means no read has
    ''' happened yet.
    ''' </summary>
    Private m_SaveGamePath_Of As String

    ''' <summary>Dedicated, under the name the settings window uses.</summary>
    <JsonIgnore>
    Public Property Dedicated_Yaml_File As String
        Get
            ' Both names read and write the same Dedicated value. JsonIgnore keeps this alias out
            ' of Newtonsoft serialization, so the value travels once, under Dedicated.
            Return Dedicated
        End Get
        Set(value As String)
            ' Setting the alias changes Dedicated, and with it the FileName that Save_Game_Path
            ' stamps on its next call.
            Dedicated = value
        End Set
    End Property

    ''' <summary>DedicatedCMD, under the name the settings window uses.</summary>
    <JsonIgnore>
    Public Property Dedicated_Cmd_File As String
        Get
            ' Both names share DedicatedCMD. As with Dedicated_Yaml_File, only the underlying
            ' property is serialized.
            Return DedicatedCMD
        End Get
        Set(value As String)
            ' Writes straight into DedicatedCMD; GetConfigValues stores it under that key.
            DedicatedCMD = value
        End Set
    End Property

    ''' <summary>The item ids of ItemCheckExclusions, as of the last SetItemCheckExclusion_Items.</summary>
    Public ReadOnly Property ItemCheckExclusion_Items As New List(Of Integer)

    ''' <summary>Refills ItemCheckExclusion_Items from ItemCheckExclusions; parts that are no number are left out.</summary>
    Public Sub SetItemCheckExclusion_Items()
        ' Cleared first so that repeated calls replace the list instead of appending to it. The
        ' list object itself stays the same, so holders of a reference see the new ids.
        ItemCheckExclusion_Items.Clear()
        ' Nothing counts as an empty string. Both "," and ";" separate ids, and empty pieces such
        ' as the one between ";;" are dropped before parsing.
        For Each Part In If(ItemCheckExclusions, "").Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim Id As Integer
            ' Trim removes the spaces around each piece. "12, 7;;abc; 30" gives 12, 7 and 30, with
            ' "abc" left out. Duplicates are kept, so "5,5" adds 5 twice.
            If Integer.TryParse(Part.Trim(), Id) Then ItemCheckExclusion_Items.Add(Id)
        Next
    End Sub
#End Region

#Region "Load and save"
    ''' <summary>
    ''' The config of the Settings rows, each applied through SetConfigValue (unknown keys do nothing, a
    ''' value that does not convert throws). Use_Plain_Sync_PW goes first, as Sync_PW depends on it.
    ''' No rows give the default config.
    ''' </summary>
    Public Shared Function Load() As clsConfig
        ' Starts from the defaults of a new clsConfig. Any key with no row keeps its default, for
        ' example Mod_WaitForAnswerTimeout at 10.
        Dim Config As New clsConfig
        ' The Using block disposes the data access even when SetConfigValue throws partway
        ' through. The exception still leaves Load, and no half-filled config is returned.
        Using Access As New Setting_DataAccess
            ' OrderBy is a stable sort, so only the Use_Plain_Sync_PW row moves to the front and
            ' all other rows keep the order GetAll returns. When a name has several rows, each is
            ' applied in that order and the last one applied wins.
            Dim Rows = Access.GetAll.Cast(Of clsSetting)().OrderBy(Function(x) If(x.Name = "Use_Plain_Sync_PW", 0, 1))
            For Each Row In Rows
                ' Each row goes through SetConfigValue, so converting and decoding, including of
                ' the Sync_PW secret, happen there and not in Load.
                Config.SetConfigValue(Row.Name, Row.Value)
            Next
        End Using
        ' Must come after the rows are applied, because it reads ItemCheckExclusions. Without this
        ' call ItemCheckExclusion_Items would stay empty after Load.
        Config.SetItemCheckExclusion_Items()
        ' The config is returned after its data access has been disposed, so nothing in it keeps
        ' the store open.
        Return Config
    End Function

    ''' <summary>
    ''' Writes every key into the Settings rows (rows of other names stay as they are). The secrets are
    ''' encoded as SetConfigValue decodes them; Sync_PW stays plain while Use_Plain_Sync_PW is on.
    ''' </summary>
    Public Sub Save()
        ' One data access serves the whole save, so reading, changing and adding rows all happen
        ' in a single SaveChanges.
        Using Access As New Setting_DataAccess
            ' A lookup, not a dictionary, because the store can hold several rows of one name;
            ' ToDictionary would throw on such duplicates. The lookup's default comparer is
            ' case-sensitive, so "server_ip" and "Server_IP" count as different keys.
            Dim Rows = Access.GetAll.Cast(Of clsSetting)().ToLookup(Function(x) x.Name)
            For Each Pair In GetConfigValues()
                ' Every value is turned into text before the row is touched, including the secrets
                ' GetConfigValues has already encoded and the sixteen limits it has already
                ' formatted.
                Dim Text As String = ToText(Pair.Value)
                ' Keys with existing rows update those rows in place; only keys absent from the
                ' store get a new row.
                If Rows.Contains(Pair.Key) Then
                    ' Every row of the name, so that no older duplicate wins on the next load.
                    For Each Row In Rows(Pair.Key)
                        ' All rows of one name receive the same text. Whichever of them Load
                        ' applies last then gives the same value.
                        Row.Value = Text
                    Next
                Else
                    ' A key added to GetConfigValues that has no row yet gets its row on the first
                    ' Save after that.
                    Access.Add(New clsSetting With {.Name = Pair.Key, .Value = Text})
                End If
            Next
            ' Changes and additions are written together by this single call at the end, after
            ' every key has been handled.
            Access.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' The text SetConfigValue turns back into the value: dates with all their digits, enums as their
    ''' number, everything else as the run-time conversion of the current culture reads it.
    ''' </summary>
    Private Shared Function ToText(Value As Object) As String
        ' Nothing becomes "", so an unset String key is stored as an empty row value rather than
        ' being skipped.
        If Value Is Nothing Then Return ""
        ' The pattern keeps all seven fractional digits in the invariant culture. A value 1234567
        ' ticks past a whole second therefore keeps ".1234567", and the text reads the same on
        ' machines of any culture.
        If TypeOf Value Is Date Then Return CDate(Value).ToString("yyyy-MM-ddTHH:mm:ss.fffffff", CultureInfo.InvariantCulture)
        ' An enum is tested before the general case, so it is stored as its number. An enum member
        ' whose value is 2 is stored as "2" whatever its name.
        If TypeOf Value Is [Enum] Then Return Convert.ToInt64(Value).ToString(CultureInfo.InvariantCulture)
        ' Everything else takes the current culture. Booleans become "True" or "False", Integers
        ' plain digits, and Decimals use the culture's decimal separator. The sixteen limits and
        ' the encoded secrets are already strings here and pass through unchanged.
        Return Convert.ToString(Value, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>Every key of SetConfigValue with the value to store, in its order.</summary>
    Private Function GetConfigValues() As Dictionary(Of String, Object)
        ' A Dictionary initializer throws on a repeated key, so a key listed twice makes every
        ' Save fail. Telnet_PW, FTP_PW, Discord_Token and, with Use_Plain_Sync_PW off, Sync_PW are
        ' all encoded with the same key, algorithm and count. These must stay equal to the ones
        ' SetConfigValue decodes with.
        Return New Dictionary(Of String, Object) From {
            {"Server_IP", Server_IP},
            {"Overwrite_Telnet_IP", Overwrite_Telnet_IP},
            {"Telnet_Port", Telnet_Port},
            {"Telnet_PW", m_Crypto.Encode(Telnet_PW, "<SERVER_KEY>", clsCrypto.ALGO.RIJNDAEL, 10)},
            {"API_IP", API_IP},
            {"API_Port", API_Port},
            {"Sync_Type", Sync_Type},
            {"Sync_IP", Sync_IP},
            {"Sync_Port", Sync_Port},
            {"Use_Plain_Sync_PW", Use_Plain_Sync_PW},
            {"Sync_PW", If(Use_Plain_Sync_PW, Sync_PW, m_Crypto.Encode(Sync_PW, "<SERVER_KEY>", clsCrypto.ALGO.RIJNDAEL, 10))},
            {"Sync_LastUpdate", Sync_LastUpdate},
            {"SyncStarter_Port", SyncStarter_Port},
            {"FirstStart", FirstStart},
            {"FTP_Port", FTP_Port},
            {"FTP_Benutzer", FTP_Benutzer},
            {"FTP_PW", m_Crypto.Encode(FTP_PW, "<SERVER_KEY>", clsCrypto.ALGO.RIJNDAEL, 10)},
            {"FTP_Active", FTP_Active},
            {"FTP_Old", FTP_Old},
            {"FtpConType", FtpConType},
            {"FTP_Timeout", FTP_Timeout},
            {"FTP_Retry", FTP_Retry},
            {"Game_Path", Game_Path},
            {"Backup_Path", Backup_Path},
            {"Dedicated", Dedicated},
            {"DedicatedCMD", DedicatedCMD},
            {"Creative_Game_Dir", Creative_Game_Dir},
            {"Own_Player_ID", Own_Player_ID},
            {"AutoBan", AutoBan},
            {"ChatBotOn", ChatBotOn},
            {"AllowToEdit", AllowToEdit},
            {"GameVersion", GameVersion},
            {"Translation", Translation},
            {"Kick_WaitSeconds", Kick_WaitSeconds},
            {"Welcome_Message", Welcome_Message},
            {"SwearWordFilterOn", SwearWordFilterOn},
            {"KeepBackupForDays", KeepBackupForDays},
            {"KeepBigDataForDays", KeepBigDataForDays},
            {"LooseEcAtDeath", LooseEcAtDeath},
            {"Activate_AutoMiner", Activate_AutoMiner},
            {"Activate_AM_Info", Activate_AM_Info},
            {"Activate_StructureControl", Activate_StructureControl},
            {"Activate_StructureControl_Class_Execution", Activate_StructureControl_Class_Execution},
            {"Activate_FactionBot", Activate_FactionBot},
            {"Activate_FactionPlanetWarning", Activate_FactionPlanetWarning},
            {"Activate_Coordinate_Logs", Activate_Coordinate_Logs},
            {"ActivateEmergencyWarp", ActivateEmergencyWarp},
            {"ActivateEmergencyWarpOnLogin", ActivateEmergencyWarpOnLogin},
            {"TelnetFloodRestart", TelnetFloodRestart},
            {"AutomaticRestart", AutomaticRestart},
            {"Faction_Control_SetTo", Faction_Control_SetTo},
            {"StructureControlExecution_WhenOffline", StructureControlExecution_WhenOffline},
            {"BeepOnChatAlert", BeepOnChatAlert},
            {"Autominer_Buy", Autominer_Buy},
            {"Autominer_Sell", Autominer_Sell},
            {"Autominer_RareOreDivision", Autominer_RareOreDivision},
            {"Autominer_Iron", Autominer_Iron},
            {"Autominer_Magnesium", Autominer_Magnesium},
            {"Autominer_Cobalt", Autominer_Cobalt},
            {"Autominer_Silicon", Autominer_Silicon},
            {"Autominer_Neo", Autominer_Neo},
            {"Autominer_Copper", Autominer_Copper},
            {"Autominer_Prom", Autominer_Prom},
            {"Autominer_Eres", Autominer_Eres},
            {"Autominer_Zas", Autominer_Zas},
            {"Autominer_Sathium", Autominer_Sathium},
            {"Autominer_Gold", Autominer_Gold},
            {"Autominer_Blue_Crystal", Autominer_Blue_Crystal},
            {"Autominer_Ice_Blocks", Autominer_Ice_Blocks},
            {"Autominer_Titanium", Autominer_Titanium},
            {"Autominer_Carbon", Autominer_Carbon},
            {"Autominer_Mine_Minutes", Autominer_Mine_Minutes},
            {"Autominer_Fuel_Minutes", Autominer_Fuel_Minutes},
            {"Autominer_Fuel_Item", Autominer_Fuel_Item},
            {"Autominer_Fuel_PerLevel", Autominer_Fuel_PerLevel},
            {"Autominer_AllLevelCostSame", Autominer_AllLevelCostSame},
            {"Autominer_CostPerWithdrawl_PVE", Autominer_CostPerWithdrawl_PVE},
            {"Autominer_CostPerWithdrawl_PVP", Autominer_CostPerWithdrawl_PVP},
            {"Autominer_CostPerOreWithdrawl_PVE", Autominer_CostPerOreWithdrawl_PVE},
            {"Autominer_CostPerOreWithdrawl_PVP", Autominer_CostPerOreWithdrawl_PVP},
            {"EntityCheckTicks", EntityCheckTicks},
            {"TelnetCheck_Minutes", TelnetCheck_Minutes},
            {"AutoSave_Minutes", AutoSave_Minutes},
            {"DediStats_Minutes", DediStats_Minutes},
            {"PlayfieldStats_Minutes", PlayfieldStats_Minutes},
            {"PlayerReload_Seconds", PlayerReload_Seconds},
            {"StructureReload_Minutes", StructureReload_Minutes},
            {"Mod_WaitForAnswerTimeout", Mod_WaitForAnswerTimeout},
            {"Chat_Alerts", Chat_Alerts},
            {"Intruder_Log_Active", Intruder_Log_Active},
            {"Master_ConfigPath", Master_ConfigPath},
            {"MaxFactionBasePVE", MaxFactionBasePVE.ToString(CultureInfo.InvariantCulture)},
            {"MaxFactionBasePVP", MaxFactionBasePVP.ToString(CultureInfo.InvariantCulture)},
            {"MaxPlayerBasePVE", MaxPlayerBasePVE.ToString(CultureInfo.InvariantCulture)},
            {"MaxPlayerBasePVP", MaxPlayerBasePVP.ToString(CultureInfo.InvariantCulture)},
            {"MaxFactionCvPVE", MaxFactionCvPVE.ToString(CultureInfo.InvariantCulture)},
            {"MaxFactionCvPVP", MaxFactionCvPVP.ToString(CultureInfo.InvariantCulture)},
            {"MaxPlayerCvPVE", MaxPlayerCvPVE.ToString(CultureInfo.InvariantCulture)},
            {"MaxPlayerCvPVP", MaxPlayerCvPVP.ToString(CultureInfo.InvariantCulture)},
            {"MaxFactionSvPVE", MaxFactionSvPVE.ToString(CultureInfo.InvariantCulture)},
            {"MaxFactionSvPVP", MaxFactionSvPVP.ToString(CultureInfo.InvariantCulture)},
            {"MaxPlayerSvPVE", MaxPlayerSvPVE.ToString(CultureInfo.InvariantCulture)},
            {"MaxPlayerSvPVP", MaxPlayerSvPVP.ToString(CultureInfo.InvariantCulture)},
            {"MaxFactionHvPVE", MaxFactionHvPVE.ToString(CultureInfo.InvariantCulture)},
            {"MaxFactionHvPVP", MaxFactionHvPVP.ToString(CultureInfo.InvariantCulture)},
            {"MaxPlayerHvPVE", MaxPlayerHvPVE.ToString(CultureInfo.InvariantCulture)},
            {"MaxPlayerHvPVP", MaxPlayerHvPVP.ToString(CultureInfo.InvariantCulture)},
            {"MaxFactionBasePVE_Base", MaxFactionBasePVE_Base},
            {"MaxFactionBasePVP_Base", MaxFactionBasePVP_Base},
            {"MaxFactionCvPVE_Base", MaxFactionCvPVE_Base},
            {"MaxFactionCvPVP_Base", MaxFactionCvPVP_Base},
            {"MaxFactionSvPVE_Base", MaxFactionSvPVE_Base},
            {"MaxFactionSvPVP_Base", MaxFactionSvPVP_Base},
            {"MaxFactionHvPVE_Base", MaxFactionHvPVE_Base},
            {"MaxFactionHvPVP_Base", MaxFactionHvPVP_Base},
            {"Survival_Money", Survival_Money},
            {"Detailed_Logs", Detailed_Logs},
            {"Telnet_Flood_Amount", Telnet_Flood_Amount},
            {"FactionPlanetWarnings", FactionPlanetWarnings},
            {"KickInactive", KickInactive},
            {"PublicStructureBugProtection", PublicStructureBugProtection},
            {"PublicStructureBugMinStructures", PublicStructureBugMinStructures},
            {"EmergencyLogInWarp_KickIn", EmergencyLogInWarp_KickIn},
            {"AllowIntensiveChatbotCommandsEachSeconds", AllowIntensiveChatbotCommandsEachSeconds},
            {"FactionReload_Minutes", FactionReload_Minutes},
            {"CompleteFactionReload_Hours", CompleteFactionReload_Hours},
            {"WipeTime_Hours", WipeTime_Hours},
            {"Admin_Name", Admin_Name},
            {"LastUpdate_ChatBot_Log", LastUpdate_ChatBot_Log},
            {"LastUpdate_Coordinates_Log", LastUpdate_Coordinates_Log},
            {"LastUpdate_Intruder_Log", LastUpdate_Intruder_Log},
            {"LastUpdate_PlayerActivity", LastUpdate_PlayerActivity},
            {"LastUpdate_FactionActivity", LastUpdate_FactionActivity},
            {"LastUpdate_Player_Log", LastUpdate_Player_Log},
            {"LastUpdate_PlayerWarning_Log", LastUpdate_PlayerWarning_Log},
            {"LastUpdate_Playfield_Log", LastUpdate_Playfield_Log},
            {"LastUpdate_Statistics_Dedi", LastUpdate_Statistics_Dedi},
            {"LastUpdate_Statistics_Playfield", LastUpdate_Statistics_Playfield},
            {"LastUpdate_SteamID", LastUpdate_SteamID},
            {"LastUpdate_Structure_Log", LastUpdate_Structure_Log},
            {"SwearFilter_Words", SwearFilter_Words},
            {"SwearFilter_MaxWarnings", SwearFilter_MaxWarnings},
            {"SwearFilter_OnlyGlobalChat", SwearFilter_OnlyGlobalChat},
            {"SwearFilter_IncreaseBanHour", SwearFilter_IncreaseBanHour},
            {"SwearFilter_WhiteList", SwearFilter_WhiteList},
            {"Log_ItemExchange", Log_ItemExchange},
            {"Connection_Logs", Connection_Logs},
            {"EAH_GUI", EAH_GUI},
            {"Activate_GoToShip", Activate_GoToShip},
            {"Activate_Offline_Protection", Activate_Offline_Protection},
            {"Activate_Profiling", Activate_Profiling},
            {"Profiling_AtCPU", Profiling_AtCPU},
            {"Activate_CPU_AutoRestart", Activate_CPU_AutoRestart},
            {"CPU_AutoRestart_At", CPU_AutoRestart_At},
            {"Use_Dedicated_CMD", Use_Dedicated_CMD},
            {"ResetCbSurvivalOnCbReset", ResetCbSurvivalOnCbReset},
            {"SetStructuresToPublicIfNotTouchedForHours", SetStructuresToPublicIfNotTouchedForHours},
            {"ChatBotOnlyInFactionChat", ChatBotOnlyInFactionChat},
            {"Activate_CombatLog_Message", Activate_CombatLog_Message},
            {"Activate_GetShipHere", Activate_GetShipHere},
            {"Activate_GetShipDown", Activate_GetShipDown},
            {"MinPauseBetweenStructureUpdate", MinPauseBetweenStructureUpdate},
            {"MaxStructureCheckEveryMinute", MaxStructureCheckEveryMinute},
            {"CombatLog_OnlyInPVP", CombatLog_OnlyInPVP},
            {"CombatLog_CheckAlliances", CombatLog_CheckAlliances},
            {"UploadBackupFolder", UploadBackupFolder},
            {"Activate_BackpackBackup", Activate_BackpackBackup},
            {"UploadBackup_SameName", UploadBackup_SameName},
            {"Activate_RAM_AutoRestart", Activate_RAM_AutoRestart},
            {"RAM_AutoRestart_At", RAM_AutoRestart_At},
            {"Activate_Structure_ActivityLog", Activate_Structure_ActivityLog},
            {"ReloadPlayerfileAfterLogout", ReloadPlayerfileAfterLogout},
            {"MOTD", MOTD},
            {"Discord_Token", m_Crypto.Encode(Discord_Token, "<SERVER_KEY>", clsCrypto.ALGO.RIJNDAEL, 10)},
            {"Discord_Public_Channel", Discord_Public_Channel},
            {"Discord_Admin_Channel", Discord_Admin_Channel},
            {"CombatLog_IgnoreStarterPF", CombatLog_IgnoreStarterPF},
            {"CombatLog_PlanetDistance", CombatLog_PlanetDistance},
            {"CombatLog_OrbitDistance", CombatLog_OrbitDistance},
            {"StructureLimit_Deletetion", StructureLimit_Deletetion},
            {"StructureLimit_DeleteAfter_PVE", StructureLimit_DeleteAfter_PVE},
            {"StructureLimit_DeleteAfter_PVP", StructureLimit_DeleteAfter_PVP},
            {"UploadOnlyFullBackup", UploadOnlyFullBackup},
            {"InternalServerName", InternalServerName},
            {"PlayerFreeRestarts", PlayerFreeRestarts},
            {"PlayerRestartPauseInHours", PlayerRestartPauseInHours},
            {"DiscordIngameColor", DiscordIngameColor},
            {"SendAutoChatToDiscord", SendAutoChatToDiscord},
            {"FactionMemberCalculationInMinutes", FactionMemberCalculationInMinutes},
            {"ProtectWorldDatOnWipe", ProtectWorldDatOnWipe},
            {"Activate_CBGoHome", Activate_CBGoHome},
            {"Activate_Events", Activate_Events},
            {"Check_Cheater", Check_Cheater},
            {"DiscordIgnoreChatStartingWith", DiscordIgnoreChatStartingWith},
            {"WaitForDslInSec", WaitForDslInSec},
            {"Activate_WarpRescue", Activate_WarpRescue},
            {"Activate_StackTraceLogs", Activate_StackTraceLogs},
            {"CbDestroy_DelayInSeconds", CbDestroy_DelayInSeconds},
            {"CbGoToShip_DelayInSeconds", CbGoToShip_DelayInSeconds},
            {"CombatLog_OfflineDiscordMessageEveryXMinutes", CombatLog_OfflineDiscordMessageEveryXMinutes},
            {"Activate_ConsoleCommandProtection", Activate_ConsoleCommandProtection},
            {"IgnoreNonEAHRequests", IgnoreNonEAHRequests},
            {"ShowAutomatedServerMessages", ShowAutomatedServerMessages},
            {"ProximityAlertWhenStructureLargerBlocks", ProximityAlertWhenStructureLargerBlocks},
            {"ProximityAlert_OnlyCheckPoweredStructures", ProximityAlert_OnlyCheckPoweredStructures},
            {"SupportAlertWords", SupportAlertWords},
            {"SupportText", SupportText},
            {"LastUpdate_Structures", LastUpdate_Structures},
            {"LastSectorFileChange", LastSectorFileChange},
            {"DebugLogs", DebugLogs},
            {"LastCheckedPfId", LastCheckedPfId},
            {"Default_MaxStructuresOnPlayfield", Default_MaxStructuresOnPlayfield},
            {"ItemCheckExclusions", ItemCheckExclusions},
            {"WarnStructuresUnder10Blocks", WarnStructuresUnder10Blocks},
            {"MessageFadeoutTime", MessageFadeoutTime},
            {"Hoster", Hoster},
            {"DiscordToGameIgnoreChatStartingWith", DiscordToGameIgnoreChatStartingWith},
            {"Autominer_MaxAmount_Level1", Autominer_MaxAmount_Level1},
            {"Autominer_MaxAmount_Level2", Autominer_MaxAmount_Level2},
            {"Autominer_MaxAmount_Level3", Autominer_MaxAmount_Level3},
            {"Autominer_MaxAmount_Level4", Autominer_MaxAmount_Level4},
            {"Autominer_MaxAmount_Level5", Autominer_MaxAmount_Level5},
            {"Autominer_MaxAmount_Level6", Autominer_MaxAmount_Level6},
            {"Autominer_MaxAmount_Level7", Autominer_MaxAmount_Level7},
            {"Autominer_MaxAmount_Level8", Autominer_MaxAmount_Level8},
            {"Autominer_MaxAmount_Level9", Autominer_MaxAmount_Level9},
            {"Autominer_MaxAmount_Level10", Autominer_MaxAmount_Level10},
            {"Main_Color", Main_Color},
            {"Main_TextColor", Main_TextColor},
            {"Default_Pve_Planet_MaxFactionCV", Default_Pve_Planet_MaxFactionCV},
            {"Default_Pve_Planet_MaxFactionBase", Default_Pve_Planet_MaxFactionBase},
            {"Default_Pve_Planet_MaxFactionSV", Default_Pve_Planet_MaxFactionSV},
            {"Default_Pve_Planet_MaxFactionHV", Default_Pve_Planet_MaxFactionHV},
            {"Default_Pve_Planet_MaxPlayerCV", Default_Pve_Planet_MaxPlayerCV},
            {"Default_Pve_Planet_MaxPlayerBase", Default_Pve_Planet_MaxPlayerBase},
            {"Default_Pve_Planet_MaxPlayerSV", Default_Pve_Planet_MaxPlayerSV},
            {"Default_Pve_Planet_MaxPlayerHV", Default_Pve_Planet_MaxPlayerHV},
            {"Default_Pve_Planet_MaxClassCV", Default_Pve_Planet_MaxClassCV},
            {"Default_Pve_Planet_MaxClassBase", Default_Pve_Planet_MaxClassBase},
            {"Default_Pve_Planet_MaxClassSV", Default_Pve_Planet_MaxClassSV},
            {"Default_Pve_Planet_MaxClassHV", Default_Pve_Planet_MaxClassHV},
            {"Default_Pve_Planet_MaxBlocksCV", Default_Pve_Planet_MaxBlocksCV},
            {"Default_Pve_Planet_MaxBlocksBase", Default_Pve_Planet_MaxBlocksBase},
            {"Default_Pve_Planet_MaxBlocksSV", Default_Pve_Planet_MaxBlocksSV},
            {"Default_Pve_Planet_MaxBlocksHV", Default_Pve_Planet_MaxBlocksHV},
            {"Default_Pve_Planet_MaxAllianceCV", Default_Pve_Planet_MaxAllianceCV},
            {"Default_Pve_Planet_MaxAllianceBase", Default_Pve_Planet_MaxAllianceBase},
            {"Default_Pve_Planet_MaxAllianceSV", Default_Pve_Planet_MaxAllianceSV},
            {"Default_Pve_Planet_MaxAllianceHV", Default_Pve_Planet_MaxAllianceHV},
            {"Default_Pvp_Planet_MaxFactionCV", Default_Pvp_Planet_MaxFactionCV},
            {"Default_Pvp_Planet_MaxFactionBase", Default_Pvp_Planet_MaxFactionBase},
            {"Default_Pvp_Planet_MaxFactionSV", Default_Pvp_Planet_MaxFactionSV},
            {"Default_Pvp_Planet_MaxFactionHV", Default_Pvp_Planet_MaxFactionHV},
            {"Default_Pvp_Planet_MaxPlayerCV", Default_Pvp_Planet_MaxPlayerCV},
            {"Default_Pvp_Planet_MaxPlayerBase", Default_Pvp_Planet_MaxPlayerBase},
            {"Default_Pvp_Planet_MaxPlayerSV", Default_Pvp_Planet_MaxPlayerSV},
            {"Default_Pvp_Planet_MaxPlayerHV", Default_Pvp_Planet_MaxPlayerHV},
            {"Default_Pvp_Planet_MaxClassCV", Default_Pvp_Planet_MaxClassCV},
            {"Default_Pvp_Planet_MaxClassBase", Default_Pvp_Planet_MaxClassBase},
            {"Default_Pvp_Planet_MaxClassSV", Default_Pvp_Planet_MaxClassSV},
            {"Default_Pvp_Planet_MaxClassHV", Default_Pvp_Planet_MaxClassHV},
            {"Default_Pvp_Planet_MaxBlocksCV", Default_Pvp_Planet_MaxBlocksCV},
            {"Default_Pvp_Planet_MaxBlocksBase", Default_Pvp_Planet_MaxBlocksBase},
            {"Default_Pvp_Planet_MaxBlocksSV", Default_Pvp_Planet_MaxBlocksSV},
            {"Default_Pvp_Planet_MaxBlocksHV", Default_Pvp_Planet_MaxBlocksHV},
            {"Default_Pvp_Planet_MaxAllianceCV", Default_Pvp_Planet_MaxAllianceCV},
            {"Default_Pvp_Planet_MaxAllianceBase", Default_Pvp_Planet_MaxAllianceBase},
            {"Default_Pvp_Planet_MaxAllianceSV", Default_Pvp_Planet_MaxAllianceSV},
            {"Default_Pvp_Planet_MaxAllianceHV", Default_Pvp_Planet_MaxAllianceHV},
            {"Default_Pve_Orbit_MaxFactionCV", Default_Pve_Orbit_MaxFactionCV},
            {"Default_Pve_Orbit_MaxFactionBase", Default_Pve_Orbit_MaxFactionBase},
            {"Default_Pve_Orbit_MaxFactionSV", Default_Pve_Orbit_MaxFactionSV},
            {"Default_Pve_Orbit_MaxFactionHV", Default_Pve_Orbit_MaxFactionHV},
            {"Default_Pve_Orbit_MaxPlayerCV", Default_Pve_Orbit_MaxPlayerCV},
            {"Default_Pve_Orbit_MaxPlayerBase", Default_Pve_Orbit_MaxPlayerBase},
            {"Default_Pve_Orbit_MaxPlayerSV", Default_Pve_Orbit_MaxPlayerSV},
            {"Default_Pve_Orbit_MaxPlayerHV", Default_Pve_Orbit_MaxPlayerHV},
            {"Default_Pve_Orbit_MaxClassCV", Default_Pve_Orbit_MaxClassCV},
            {"Default_Pve_Orbit_MaxClassBase", Default_Pve_Orbit_MaxClassBase},
            {"Default_Pve_Orbit_MaxClassSV", Default_Pve_Orbit_MaxClassSV},
            {"Default_Pve_Orbit_MaxClassHV", Default_Pve_Orbit_MaxClassHV},
            {"Default_Pve_Orbit_MaxBlocksCV", Default_Pve_Orbit_MaxBlocksCV},
            {"Default_Pve_Orbit_MaxBlocksBase", Default_Pve_Orbit_MaxBlocksBase},
            {"Default_Pve_Orbit_MaxBlocksSV", Default_Pve_Orbit_MaxBlocksSV},
            {"Default_Pve_Orbit_MaxBlocksHV", Default_Pve_Orbit_MaxBlocksHV},
            {"Default_Pve_Orbit_MaxAllianceCV", Default_Pve_Orbit_MaxAllianceCV},
            {"Default_Pve_Orbit_MaxAllianceBase", Default_Pve_Orbit_MaxAllianceBase},
            {"Default_Pve_Orbit_MaxAllianceSV", Default_Pve_Orbit_MaxAllianceSV},
            {"Default_Pve_Orbit_MaxAllianceHV", Default_Pve_Orbit_MaxAllianceHV},
            {"Default_Pvp_Orbit_MaxFactionCV", Default_Pvp_Orbit_MaxFactionCV},
            {"Default_Pvp_Orbit_MaxFactionBase", Default_Pvp_Orbit_MaxFactionBase},
            {"Default_Pvp_Orbit_MaxFactionSV", Default_Pvp_Orbit_MaxFactionSV},
            {"Default_Pvp_Orbit_MaxFactionHV", Default_Pvp_Orbit_MaxFactionHV},
            {"Default_Pvp_Orbit_MaxPlayerCV", Default_Pvp_Orbit_MaxPlayerCV},
            {"Default_Pvp_Orbit_MaxPlayerBase", Default_Pvp_Orbit_MaxPlayerBase},
            {"Default_Pvp_Orbit_MaxPlayerSV", Default_Pvp_Orbit_MaxPlayerSV},
            {"Default_Pvp_Orbit_MaxPlayerHV", Default_Pvp_Orbit_MaxPlayerHV},
            {"Default_Pvp_Orbit_MaxClassCV", Default_Pvp_Orbit_MaxClassCV},
            {"Default_Pvp_Orbit_MaxClassBase", Default_Pvp_Orbit_MaxClassBase},
            {"Default_Pvp_Orbit_MaxClassSV", Default_Pvp_Orbit_MaxClassSV},
            {"Default_Pvp_Orbit_MaxClassHV", Default_Pvp_Orbit_MaxClassHV},
            {"Default_Pvp_Orbit_MaxBlocksCV", Default_Pvp_Orbit_MaxBlocksCV},
            {"Default_Pvp_Orbit_MaxBlocksBase", Default_Pvp_Orbit_MaxBlocksBase},
            {"Default_Pvp_Orbit_MaxBlocksSV", Default_Pvp_Orbit_MaxBlocksSV},
            {"Default_Pvp_Orbit_MaxBlocksHV", Default_Pvp_Orbit_MaxBlocksHV},
            {"Default_Pvp_Orbit_MaxAllianceCV", Default_Pvp_Orbit_MaxAllianceCV},
            {"Default_Pvp_Orbit_MaxAllianceBase", Default_Pvp_Orbit_MaxAllianceBase},
            {"Default_Pvp_Orbit_MaxAllianceSV", Default_Pvp_Orbit_MaxAllianceSV},
            {"Default_Pvp_Orbit_MaxAllianceHV", Default_Pvp_Orbit_MaxAllianceHV},
            {"Check_ServerNotStarted_After_Minutes", Check_ServerNotStarted_After_Minutes},
            {"Activate_GoToShipOnPVP", Activate_GoToShipOnPVP},
            {"GetShipHere_MaxRange_PvE", GetShipHere_MaxRange_PvE},
            {"GetShipHere_MaxRange_PvP", GetShipHere_MaxRange_PvP},
            {"GetShipHere_MaxRangeOrbit_Multiplier", GetShipHere_MaxRangeOrbit_Multiplier},
            {"CbGoToShip_DelayBeforeExecutionInSeconds", CbGoToShip_DelayBeforeExecutionInSeconds},
            {"Server_Name", Server_Name},
            {"UseOldBackup", UseOldBackup},
            {"StartWithoutListupdate", StartWithoutListupdate},
            {"ThreadsForRoboCopy", ThreadsForRoboCopy},
            {"SlaveRights", SlaveRights},
            {"GrantedAccessLevel", GrantedAccessLevel},
            {"DiscordAdminChannelIgnoreFactionChat", DiscordAdminChannelIgnoreFactionChat},
            {"UploadXStructureBackups", UploadXStructureBackups},
            {"Chatbot_CB_Reset_Enabled", Chatbot_CB_Reset_Enabled},
            {"MinDiskSpaceForBackups", MinDiskSpaceForBackups}
        }
    End Function
#End Region

    ''' <summary>The yaml files in the game folder (names, or with FullPath whole paths), to choose the dedicated yaml from.</summary>
    Public Shared Function FillDediYaml(FullPath As Boolean) As List(Of String)
        ' Searches the folder in Sys.Sys.Pfad_GameDat, not Game_Path, so the choice offered
        ' follows that path.
        Return GameFolderFiles("*.yaml", FullPath)
    End Function

    ''' <summary>The start scripts in the game folder (names, or with FullPath whole paths).</summary>
    Public Shared Function FillDediCmd(FullPath As Boolean) As List(Of String)
        ' Same search as FillDediYaml, with the pattern for start scripts.
        Return GameFolderFiles("*.cmd", FullPath)
    End Function

    ''' <summary>
    ''' Shared by both fill functions. Only the top level of the folder is searched, because
    ''' GetFiles is called without a search option.
    ''' </summary>
    Private Shared Function GameFolderFiles(Pattern As String, FullPath As Boolean) As List(Of String)
        ' A missing folder gives an empty list instead of an exception from GetFiles.
        If Not Directory.Exists(Sys.Sys.Pfad_GameDat) Then Return New List(Of String)
        ' With FullPath False only the file names are returned. The sort uses the default string
        ' comparer, which compares in the current culture, on names or on whole paths alike.
        Return Directory.GetFiles(Sys.Sys.Pfad_GameDat, Pattern).Select(Function(f) If(FullPath, f, Path.GetFileName(f))).OrderBy(Function(f) f).ToList()
    End Function
End Class
