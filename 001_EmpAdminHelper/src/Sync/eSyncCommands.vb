' Defines the numeric command codes carried by sync messages, together with the data-kind,
' server-option and server-state codes that go with them, and a starter-tool command set that
' reuses the sync log-in and status numbers. Game requests and events count up from 0, with jumps
' to 55 and 150. Chat and dialog start at 200, and the tool's own Sync_* messages start at 400.
' Because most members take implicit values, inserting or reordering a member renumbers every
' member after it up to the next explicit value.
Namespace Sync

''' <summary>
''' Unassigned members count up by one from the previous member, so Event_Playfield_Loaded is 0 and
''' Request_Load_Playfield reaches 52.
''' </summary>
Public Enum SCmd

    Event_Playfield_Loaded
    Event_Playfield_Unloaded

    Request_Playfield_List
    Event_Playfield_List

    Request_Playfield_Stats
    Event_Playfield_Stats

    Request_Dedi_Stats
    Event_Dedi_Stats

    Request_GlobalStructure_List
    Request_GlobalStructure_Update
    Event_GlobalStructure_List

    Request_Structure_Touch
    Request_Structure_BlockStatistics
    Event_Structure_BlockStatistics

    Event_Player_Connected
    Event_Player_Disconnected
    Event_Player_ChangedPlayfield
    Request_Player_Info
    Event_Player_Info
    Request_Player_List
    Event_Player_List
    Request_Player_GetInventory
    Request_Player_SetInventory
    Event_Player_Inventory
    Request_Player_AddItem
    Request_Player_Credits
    Request_Player_SetCredits
    Request_Player_AddCredits
    Event_Player_Credits

    Request_Blueprint_Finish
    Request_Blueprint_Resources
    Request_Player_ChangePlayerfield
    Request_Player_ItemExchange
    Event_Player_ItemExchange
    Request_Player_SetPlayerInfo
    Event_Player_DisconnectedWaiting

    Request_Entity_Teleport
    Request_Entity_ChangePlayfield
    Request_Entity_Destroy
    Request_Entity_PosAndRot
    Event_Entity_PosAndRot
    Event_Faction_Changed
    Request_Entity_Spawn
    Request_Get_Factions
    Event_Get_Factions

    Event_Statistics
    Request_NewEntityId
    Event_NewEntityId

    Request_AlliancesAll
    Event_AlliancesAll
    Request_AlliancesFaction
    Event_AlliancesFaction
    Request_Load_Playfield

    ''' <summary>
    ''' The explicit 55 skips 53 and 54, and the members after it continue from 56 up to
    ''' Event_GameEvent at 75.
    ''' </summary>
    Request_ConsoleCommand = 55

    Request_GetBannedPlayers
    Event_BannedPlayers

    Request_InGameMessage_SinglePlayer
    Request_InGameMessage_AllPlayers
    Request_InGameMessage_Faction
    Request_ShowDialog_SinglePlayer
    Event_DialogButtonIndex

    Event_Ok
    Event_Error

    Event_TraderNPCItemSold

    Request_Player_GetAndRemoveInventory
    Event_Player_GetAndRemoveInventory

    Request_Playfield_Entity_List
    Event_Playfield_Entity_List

    Request_Entity_Destroy2
    Request_Entity_Export
    Event_ConsoleCommand
    Request_Entity_SetName
    Event_PdaStateChange
    Event_GameEvent

    ''' <summary>
    ''' Request_StructuresFromDB stands alone at 150. Request_Chat restarts the count at 200, so
    ''' Event_Chat is 201 and Request_DialogAction is 202.
    ''' </summary>
    Request_StructuresFromDB = 150
    Request_Chat = 200
    Event_Chat
    Request_DialogAction

    ''' <summary>
    ''' Sync_Event_Ok is 400 and the log-in, log-out and close commands take 401 to 405; SStarterCmd
    ''' copies these six numbers.
    ''' </summary>
    Sync_Event_Ok = 400
    Sync_Event_Error
    Sync_LogIn
    Sync_LogInOk
    Sync_LogOut
    Sync_Event_Close

    ''' <summary>
    ''' The Sync_Event_*Exchange commands run from 406 to 431, and later members continue to
    ''' Sync_Run_TimeTable at 450. Their order differs from eDataExchange: Player_LogExchange is 419
    ''' here while Player_Log is 18 there, and Origin has no data kind. So no fixed offset converts
    ''' one enum into the other.
    ''' </summary>
    Sync_Event_Chat
    Sync_Event_PlayerExchange
    Sync_Event_FactionExchange
    Sync_Request_Data
    Sync_Event_PlayfieldExchange
    Sync_Event_AddOfflineJob
    Sync_Event_ItemExchange
    Sync_Event_AutominerExchange
    Sync_Event_PlayfieldLogExchange
    Sync_Event_StructureLogExchange
    Sync_Event_CombatLogExchange
    Sync_Event_ChatBotLogExchange
    Sync_Event_PlayerActivityExchange
    Sync_Event_Player_LogExchange
    Sync_Event_WarningsExchange
    Sync_Event_ErrorExchange
    Sync_Event_CoordinateLogExchange
    Sync_Event_ChatExchange
    Sync_Event_Statistics_DediExchange
    Sync_Event_Statistics_PlayfieldExchange
    Sync_Event_ChatBotOptionExchange
    Sync_Event_CrossServerWarp_ConfigExchange
    Sync_Event_OriginExchange
    Sync_Event_FactionActivityExchange
    Sync_Event_AchievementsExchange
    Sync_Event_PlayerAchievementsExchange

    Sync_Request_Config
    Sync_Event_Config

    Sync_Request_TimeTable
    Sync_Event_TimeTable

    Sync_Request_ServerState
    Sync_Event_ServerState
    Sync_Request_ServerOption

    Sync_Request_RestartTool
    Sync_ReloadData
    Sync_Request_RestartPlayer
    Sync_Request_Backup
    Sync_Request_BackupStructures

    Sync_ReloadData_Local

    Sync_Event_Chatbot_CheckChat

    Sync_Event_StructuresExchange
    Sync_Event_ReCheckConnection
    Sync_RestoreLastStructure
    Sync_CloneStructure

    Sync_Run_TimeTable
End Enum

''' <summary>
''' Starts at 1, so an unset value of 0 matches no member; the base kinds run from 1 to 22.
''' </summary>
Public Enum eDataExchange
    Playfield = 1

    AddOfflineJob

    Item
    Autominer

    PlayfieldLog
    StructureLog
    CombatLog
    ChatBotLog
    PlayerActivity
    PlayerWarnings
    [Error]
    CoordinateLog
    Chat
    Statistics_Dedi
    Statistics_Playfield
    ChatBotOption
    CrossServerWarp_Config
    Player_Log
    FactionActivity

    Structures
    Achievements
    PlayerAchievements

    ''' <summary>
    ''' The windows ask for the same data under these names. Each one is the member it equals, so a
    ''' request carries the same number whichever name the caller used.
    ''' </summary>
    Playfield_Log = PlayfieldLog
    ePlayfield_Log = PlayfieldLog
    Structure_Log = StructureLog
    ChatBot_Log = ChatBotLog
    eChatBot_Log = ChatBotLog
    ePlayerActivity = PlayerActivity
    PlayerWarning_Log = PlayerWarnings
    ePlayerWarning_Log = PlayerWarnings
    Coordinates_Log = CoordinateLog
    eCoordinates_Log = CoordinateLog
    ''' <summary>
    ''' The cross-server configuration window asks for its table (CrossServerWarp_Config) under
    ''' this name.
    ''' </summary>
    All_Files = CrossServerWarp_Config
    ePlayer_Log = Player_Log
    FactionActivityData = FactionActivity
    eFactionActivity = FactionActivity
    GetStructures = Structures
    Achievement = Achievements
    PlayerAchievement = PlayerAchievements

    ''' <summary>
    ''' The intruder log has no Sync_Event_*Exchange command of its own.
    ''' </summary>
    Intruder_Log = 23
End Enum

''' <summary>
''' Options run from 1 to 5 with no zero member, and each alias below shares its number, so
''' StopServer and [Stop] both carry 2.
''' </summary>
Public Enum eServerOption
    Start = 1
    [Stop] = 2
    Stop_Now = 3
    Restart = 4
    Restart_Now = 5

    ''' <summary>
    ''' The main window's server buttons send these names; each equals the option it stands for.
    ''' </summary>
    StartServer = Start
    StopServer = [Stop]
    EmergencyShutDown = Stop_Now
    RestartServer = Restart
    EmergencyRestartServer = Restart_Now
End Enum

''' <summary>
''' An unset value is 0, which is neither Stopped nor Running.
''' </summary>
Public Enum eServerState
    Stopped = 1
    Running = 2
End Enum

End Namespace


Namespace SyncStarter

''' <summary>
''' The shared members are set from Sync.SCmd, so both enums carry 400 to 405 for the same messages.
''' Sync_Request_StartTool takes the next number, 406, which in Sync.SCmd is Sync_Event_Chat, so the
''' number alone does not tell a starter command from a sync chat event.
''' </summary>
Public Enum SStarterCmd

    ' Global messages
    Sync_Event_Ok = Sync.SCmd.Sync_Event_Ok
    Sync_Event_Error = Sync.SCmd.Sync_Event_Error
    Sync_LogIn = Sync.SCmd.Sync_LogIn
    Sync_LogInOk = Sync.SCmd.Sync_LogInOk
    Sync_LogOut = Sync.SCmd.Sync_LogOut
    Sync_Event_Close = Sync.SCmd.Sync_Event_Close

    'Starter Tool
    Sync_Request_StartTool

End Enum

End Namespace
