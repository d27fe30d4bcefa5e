Imports System.ComponentModel

''' <summary>
''' Members have no explicit values, so each number is its position counted from zero. Adding,
''' removing or reordering a line renumbers every entry below it, which changes any key stored or
''' exchanged as a number.
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eTranslation_Entry
    ''' <summary>
    ''' No is 0, so a variable of this type that was never assigned reads as No.
    ''' </summary>
    No

    ''' <summary>
    ''' Blank lines between groups do not restart the count. Chatbot_Command_Error is 1, and
    ''' Chatbot_ADM_L1_Commands_Title further down is 14.
    ''' </summary>
    Chatbot_Command_Error
    ''' <summary>
    ''' Counting carries on from Chatbot_Command_Error, so this key is 2 and the general chatbot
    ''' messages run up to Chatbot_CurseWordBanWarning at 13; a key inserted anywhere in this group
    ''' moves every later key up by one.
    ''' </summary>
    Chatbot_Command_PlayerID_NotExisting
    Chatbot_Command_YesNo
    Chatbot_Command_InventoryCannotBeRead
    Chatbot_ShipID_Wrong
    Chatbot_Playfield_Wrong
    Chatbot_Coordinates_Wrong
    Chatbot_Canceled
    Chatbot_NotPossibleDueToCSW
    Chatbot_NotAllowedInGlobal
    Chatbot_DuplicatePlayerName
    Chatbot_CurseWordBan
    Chatbot_CurseWordBanWarning

    Chatbot_ADM_L1_Commands_Title
    Chatbot_ADM_L1_Commands_Header
    Chatbot_ADM_L1_Commands_PlayerIDs_Description
    Chatbot_ADM_L1_Commands_FindPlayer_Description
    Chatbot_ADM_L1_Commands_WarpTo_Description
    Chatbot_ADM_L1_Commands_WarpToPlayer_Description
    Chatbot_ADM_L1_Commands_WarpShipTo_Description

    ''' <summary>
    ''' The L2 admin block starts at 21, directly after
    ''' Chatbot_ADM_L1_Commands_WarpShipTo_Description at 20, and it holds three keys, 21 to 23, so
    ''' the in-game admin header below lands on 24.
    ''' </summary>
    Chatbot_ADM_L2_Commands_Header
    Chatbot_ADM_L2_Commands_Kick_Description
    Chatbot_ADM_L2_Commands_Ban_Description

    Chatbot_ADM_IngameAdmin_Commands_Header
    Chatbot_ADM_IngameAdmin_Commands_Server_Stop_Description
    Chatbot_ADM_IngameAdmin_Commands_Server_Restart_Description
    Chatbot_ADM_IngameAdmin_Commands_Server_Tool_Save_Description
    Chatbot_ADM_IngameAdmin_Commands_Server_Tool_Restart_Description

    ''' <summary>
    ''' The admin questions and confirmations take 29 to 36, ending with Chatbot_ADM_CantMoveBase;
    ''' the in-game admin block above ends at 28 with
    ''' Chatbot_ADM_IngameAdmin_Commands_Server_Tool_Restart_Description.
    ''' </summary>
    Chatbot_ADM_Kick_Question
    Chatbot_ADM_Ban_Question
    Chatbot_ADM_ServerStop_Confirmation
    Chatbot_ADM_Restart_Confirmation
    Chatbot_ADM_ToolSave_Confirmation
    Chatbot_ADM_ToolRestart_Confirmation
    Chatbot_ADM_WarpYou_Confirmation
    Chatbot_ADM_CantMoveBase

    ''' <summary>
    ''' The AM block runs from 37 here to 72 at Chatbot_AM_GetAll_OutOfMoney. A key added or removed
    ''' inside it shifts every key from 73 onward, LAST included, because nothing below carries an
    ''' explicit value.
    ''' </summary>
    Chatbot_AM_Commands_Title
    Chatbot_AM_Commands_Header
    Chatbot_AM_Commands_Info_Description
    Chatbot_AM_Commands_Buy_Description
    Chatbot_AM_Commands_Sell_Description
    Chatbot_AM_Commands_Get_Description
    Chatbot_AM_Commands_GetAll_Description
    Chatbot_AM_Commands_Fuel_Description
    Chatbot_AM_Commands_FuelAll_Description
    Chatbot_AM_Commands_Fee_Description
    Chatbot_AM_Commands_BuySell_Option
    Chatbot_AM_Commands_Get_Option
    Chatbot_AM_Commands_GetAll_Option
    Chatbot_AM_Commands_Fuel_Option
    Chatbot_AM_Info_Title
    Chatbot_AM_Info_Header
    Chatbot_AM_Info_Output
    Chatbot_AM_Info_DeactivatedInfo
    Chatbot_AM_NoAutominer
    Chatbot_AM_PricePerWithdrawl
    Chatbot_AM_PricePerOre
    Chatbot_AM_ItemCantBeMined
    Chatbot_AM_Buy_NoMoreUpgradesPossible
    Chatbot_AM_Buy_MissingCreditsForLevel
    Chatbot_AM_Buy_Confirmation
    Chatbot_AM_Sell_Confirmation
    Chatbot_AM_Fuel_Command_Error
    Chatbot_AM_Fuel_NoFuelFound
    Chatbot_AM_Fuel_NotEnoughFuel
    Chatbot_AM_Fuel_Completed
    Chatbot_AM_Get_OkQuestion
    Chatbot_AM_GetAll_Command_Error
    Chatbot_AM_GetAll_AutominerEmpty
    Chatbot_AM_GetAll_MissingCredits
    Chatbot_AM_GetAll_ConfirmationQuestion
    Chatbot_AM_GetAll_OutOfMoney

    ''' <summary>
    ''' The chatbot CSW keys run from 73 here to 85 at Chatbot_CSW_WrongOrbit. They are a separate
    ''' run from the CSW_ keys further down, which start at 211.
    ''' </summary>
    Chatbot_CSW_Commands_Header
    Chatbot_CSW_Commands_Destination
    Chatbot_CSW_Commands_Start_Description
    Chatbot_CSW_Commands_StartShipless_Description
    Chatbot_CSW_DestinationNotExisting
    Chatbot_CSW_DestinationNotActive
    Chatbot_CSW_DestinationRestricted
    Chatbot_CSW_NeedsWarmUp
    Chatbot_CSW_WarpStartQuestion
    Chatbot_CSW_NeedShipToWarp
    Chatbot_CSW_ReadyToWarpQuestion
    Chatbot_CSW_AlreadyStarted
    Chatbot_CSW_WrongOrbit

    ''' <summary>
    ''' The EV title is 86, and the command and list keys continue without a gap to
    ''' Chatbot_EV_List_EnrolledIn at 100; the blank line that follows adds nothing to the count.
    ''' </summary>
    Chatbot_EV_Commands_Title
    Chatbot_EV_Commands_Header
    Chatbot_EV_Commands_List_Description
    Chatbot_EV_Commands_Start_Description
    Chatbot_EV_Commands_Restart_Description
    Chatbot_EV_Commands_Exit_Description
    Chatbot_EV_List_Title
    Chatbot_EV_List_CurrentTime
    Chatbot_EV_List_NextEvents
    Chatbot_EV_List_Info1
    Chatbot_EV_List_Info2
    Chatbot_EV_List_InfoPos
    Chatbot_EV_List_Positions
    Chatbot_EV_List_RunningEvents
    Chatbot_EV_List_EnrolledIn

    ''' <summary>
    ''' The start checks take 101 to 109. For example, Chatbot_EV_Start_ItemsRequired is 107, which
    ''' is 101 plus its six places below this line.
    ''' </summary>
    Chatbot_EV_Start_EventDoesNotExist
    Chatbot_EV_Start_EventAlreadyStarted
    Chatbot_EV_Start_OnlyStartXMinutesBefore
    Chatbot_EV_Start_PositionDoesNotExist
    Chatbot_EV_Start_AlreadyInAnotherEvent
    Chatbot_EV_Start_CantReadInventory
    Chatbot_EV_Start_ItemsRequired
    Chatbot_EV_Start_ReallyWantToJoinQuestion
    Chatbot_EV_Start_ReallyWantToJoin_ExitCockpitInstruction

    ''' <summary>
    ''' The restart, exit and not-enrolled keys are 110 to 113, continuing straight from
    ''' Chatbot_EV_Start_ReallyWantToJoin_ExitCockpitInstruction at 109.
    ''' </summary>
    Chatbot_EV_Restart_EventNotRunning
    Chatbot_EV_Restart_ReallyQuestion
    Chatbot_EV_Exit_ReallyQuestion
    Chatbot_EV_NotEnrolledInAnyEvent

    ''' <summary>
    ''' Chatbot_EV_Spawn_Completed is 114 and Chatbot_EV_Spawn_Error is 115, which puts
    ''' Event_Information at 116 and the CB header below at 117.
    ''' </summary>
    Chatbot_EV_Spawn_Completed
    Chatbot_EV_Spawn_Error
    ''' <summary>
    ''' Event_Information sits in the chatbot event block without the Chatbot_ prefix. Its number
    ''' comes from this position, so moving it next to similar names would renumber everything after
    ''' it.
    ''' </summary>
    Event_Information

    ''' <summary>
    ''' The CB block starts at 117 and is the largest run of keys, ending at 210 with
    ''' Chatbot_CB_WaitBetweenCommands, so its last key is 117 plus 93.
    ''' </summary>
    Chatbot_CB_Commands_Header
    Chatbot_CB_Commands_Time_Description
    Chatbot_CB_Commands_Reset_Description
    Chatbot_CB_Commands_Survival_Description
    Chatbot_CB_Commands_GetShipDown_Description
    Chatbot_CB_Commands_GetShipHere_Description
    Chatbot_CB_Commands_GoToShip_Description
    Chatbot_CB_Commands_GoToShipCSW_Description
    Chatbot_CB_Commands_WarpRescue_Description
    Chatbot_CB_Commands_Destroy_Description
    Chatbot_CB_Commands_Destroy_Description2
    Chatbot_CB_Commands_W_Description
    Chatbot_CB_Commands_FM_Description
    Chatbot_CB_Commands_NextWipe_Description
    Chatbot_CB_Commands_Wipe_Description
    Chatbot_CB_Commands_NextRestart_Description
    Chatbot_CB_Commands_StartJobs_Description
    Chatbot_CB_Commands_SetHome_Description
    Chatbot_CB_Commands_GoHome_Description
    Chatbot_CB_Cancel_NoCommands
    Chatbot_CB_Cancel_Question
    Chatbot_CB_Start_PleaseWait
    Chatbot_CB_ShipMoved
    Chatbot_CB_GoToShip_Wait
    Chatbot_CB_WarpRescue_Completed
    Chatbot_CB_WarpShipTo_PlayfieldLoadError
    Chatbot_CB_WarpShipTo_Completed
    Chatbot_CB_Kick_Completed
    Chatbot_CB_Info_Header
    Chatbot_CB_Info_Startdate
    Chatbot_CB_Info_Playtime
    Chatbot_CB_Info_LastReset
    Chatbot_CB_Info_PlayerID
    ''' <summary>
    ''' This key is 150, and so is the one below it, 151. Changing the spelling of either name keeps
    ''' its number, but it changes the text form produced by ToString and the text that Enum.Parse
    ''' accepts, so any value stored by name would stop matching.
    ''' </summary>
    Chatbot_CB_Info_Structrues
    Chatbot_CB_Info_StructruesPlayfield
    Chatbot_CB_CQUE_Empty
    Chatbot_CB_CQUE_YourList
    Chatbot_CB_STARTJOBS_OpenJobs
    Chatbot_CB_STARTJOBS_OfflineJobs
    Chatbot_CB_NextWipes_Title
    Chatbot_CB_NextWipes_InfoDays
    Chatbot_CB_NextStructureWipes_Title
    Chatbot_CB_NextStructureWipes_DeletionImminent
    Chatbot_CB_NextStructureWipes_MinutesLeft
    Chatbot_CB_NextStructureWipes_DaysLeft
    Chatbot_CB_NextRestarts_Title
    Chatbot_CB_NextRestarts_Info
    Chatbot_CB_W_PlayernameNotUnique
    Chatbot_CB_W_PlayerNotOnline
    Chatbot_CB_W_From
    Chatbot_CB_FM_UseFactionChat
    Chatbot_CB_FW_FactionUnknown
    Chatbot_CB_Reset_LeaveFactionFirst
    Chatbot_CB_Reset_OkQuestion
    Chatbot_CB_Reset_YouNeedtoWait
    Chatbot_CB_GetShipDownInstructions
    Chatbot_CB_SetHome_NotOnStarter
    Chatbot_CB_SetHome_SamePlayfield
    Chatbot_CB_SetHome_Completed
    Chatbot_CB_SetGoHome_Fail
    Chatbot_CB_GoHome_NotSet
    Chatbot_CB_GoHome_2MinAfterdeath
    Chatbot_CB_GoHome_NotOnStarter
    Chatbot_CB_GetShipHere_Wait
    Chatbot_CB_GetShipHere_GetCloser
    Chatbot_CB_GetShipHere_CloseStructures
    Chatbot_CB_GetShipHere_NoCloseStructures
    Chatbot_CB_GetShipHere_Completed
    Chatbot_CB_GetShipHere_Failed
    Chatbot_CB_GoToShip_WaitBetweenCommands
    Chatbot_CB_GoToShip_Fail
    Chatbot_CB_WarpRescue_OnlyAfterWarp
    Chatbot_CB_WarpRescue_OnlyAfterDisconnect
    Chatbot_CB_WarpRescue_NoLastPlayfield
    Chatbot_CB_WarpRescue_OnlyAfterOrbitWarp
    Chatbot_CB_WarpRescue_ShipUnknown
    Chatbot_CB_WarpRescue_ShipNotCorrect
    Chatbot_CB_WarpRescue_WaitToFinish
    Chatbot_CB_WarpRescue_ShipOnWrongPlayfield
    Chatbot_CB_WarpRescue_NotWarped
    Chatbot_CB_WarpRescue_NotDisconnected
    Chatbot_CB_Destroy_OnlyYourShip
    Chatbot_CB_Destroy_NotAlone
    Chatbot_CB_Destroy_OkQuestion
    Chatbot_CB_Destroy_WaitXSeconds
    Chatbot_CB_Survival_Off
    Chatbot_CB_Survival_Completed
    Chatbot_CB_Survival_GotItAlready
    Chatbot_CB_YesUnknown
    Chatbot_CB_WaitAndMoveAfterCSW
    Chatbot_CB_FunctionNotAvailable
    Chatbot_CB_CbStartInfo1
    Chatbot_CB_CbStartInfo2
    Chatbot_CB_WaitBetweenCommands

    ''' <summary>
    ''' From here on the keys drop the Chatbot_ prefix, but the numbering continues unbroken from
    ''' the block above.
    ''' </summary>
    CSW_DestinationNotFound
    ''' <summary>
    ''' CSW_NoCSWFound is 212, one above CSW_DestinationNotFound at 211. This group ends at
    ''' Intruder_Info, which is 221.
    ''' </summary>
    CSW_NoCSWFound
    CSW_NoStructureFound
    CSW_DockedShipMissing
    CSW_Fail
    CSW_BuckleUp
    CSW_Kick
    CSW_LoggedOutToEarly
    EmergencyWarp_Info
    CB_Restart_Kick
    Intruder_Info

    ''' <summary>
    ''' The event welcome keys are 222 to 226, and Event_WillStartIn and Event_EndsIn after them are
    ''' 227 and 228.
    ''' </summary>
    Event_Welcome_AlreadyStarted
    Event_Welcome_WaitUntilStarts
    Event_Welcome_WaitUntilStartsThenWarped
    Event_Welcome_WaitUntilStartsThenWarped_IfShipsAllowed
    Event_WillStartInWithPos

    Event_WillStartIn
    Event_EndsIn

    ''' <summary>
    ''' The event refusal reasons take 229 to 236, from Event_NotEnoughPlayer to Event_PositionFull.
    ''' </summary>
    Event_NotEnoughPlayer
    Event_NoWinningItem
    Event_NoBaseToCapture
    Event_Full
    Event_FactionLimitReached
    Event_AllianceLimitReached
    Event_PositionUnknown
    Event_PositionFull

    ''' <summary>
    ''' The outcome keys are 237 to 240, so Event_Winner is 237 and Event_NoWinnerCaptureBaseNoOwner
    ''' is 240.
    ''' </summary>
    Event_Winner
    Event_NoWinner
    Event_NoWinnerCaptureBaseGone
    Event_NoWinnerCaptureBaseNoOwner

    ''' <summary>
    ''' The structure limit notices take 241 to 245, and Structure_Limit_StructurePvPveTaken closes
    ''' them at 245.
    ''' </summary>
    Structure_Limit_Leave
    Structure_Limit_SoonReached
    Structure_Limit_Warned
    Structure_Limit_StructureTaken
    Structure_Limit_StructurePvPveTaken

    ''' <summary>
    ''' The warning keys run from 246 here to 252 at Structure_Limit_Warning_TakenAfterXWarnings,
    ''' which makes LAST 253. Because the values from 0 to 252 have no gaps, LAST equals the number
    ''' of keys above it, and a loop from 0 to LAST - 1 visits each key once.
    ''' </summary>
    Structure_Limit_Warning_Structure
    Structure_Limit_Warning_Class
    Structure_Limit_Warning_Blocks
    Structure_Limit_Warning_PvPve
    Structure_Limit_Warning_Alliance
    Structure_Limit_Warning_TakenNext
    Structure_Limit_Warning_TakenAfterXWarnings
    ''' <summary>
    ''' LAST holds the highest value only while it stays the final member, so new keys go above it.
    ''' </summary>
    LAST
End Enum




''' <summary>
''' Values run No 0, Maybe 1, High 2, Extreme 3, NotSet 4. An unassigned variable therefore reads as
''' No, not NotSet.
''' </summary>
Public Enum eWarnung
    ''' <summary>
    ''' The levels rise in the order they are written, so comparing two values numerically ranks
    ''' them from No to Extreme. Swapping two of these lines would change every such comparison as
    ''' well as any level stored as a number.
    ''' </summary>
    No
    Maybe
    High
    Extreme
    ''' <summary>
    ''' NotSet has the largest value, so a numeric test such as level &gt;= High also matches
    ''' NotSet.
    ''' </summary>
    NotSet
End Enum
