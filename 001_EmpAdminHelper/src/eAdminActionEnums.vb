' Declares the game-version and timetable action codes that the admin tool shows, with each enum
' tagged with EnumTypeConverter and each action carrying a Description label. The main and sub
' timetable enums share many actions, and every name they share has the same number in both. A
' stored number therefore keeps its name whichever list reads it.
Imports System.ComponentModel

''' <summary>
''' Unknown takes the default 0, so an unset value reads as Unknown, and V01 is 20.
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eVisibleGameVersion
    Unknown
    V01 = 20
End Enum

''' <summary>
''' The numbers are sparse and not in order (Wipe_Deposit 32 follows WipeEmptyPlayfield 49), so they
''' are fixed codes rather than positions. ServerStop_Auto 4, ServerRestart_Auto 5 and
''' Check_ServerNotStarted 55 exist only in this list.
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eVisibleMainTimetableAction
    <Description("Chat")> AutoChat = 0
    <Description("Save")> AutoSave = 1
    <Description("Load")> AutoLoad = 2
    <Description("Server Stop")> ServerStop_Auto = 4
    <Description("Restart")> ServerRestart_Auto = 5

    <Description("Telnet Connection Check")> TelnetConnect_Check = 8
    <Description("Structure Backup")> Backup_Auto_Structure = 17
    <Description("Shared Cleanup")> Shared_Cleanup_Auto = 18
    <Description("Total Structure Limit Check")> Auto_Playfield_StructureLimitCheck = 21
    <Description("Player Cleanup")> Player_Cleanup = 24
    <Description("Backup Tool")> Backup_Tool = 28
    <Description("Delete player on playfield")> Delete_Player_On_Playfield = 45
    <Description("Toggle Allow/Deny")> Toggle_AllowDeny = 46
    <Description("Run Shell")> Run_Shell = 47
    <Description("Wipe empty playfield")> WipeEmptyPlayfield = 49
    <Description("Wipe Deposit")> Wipe_Deposit = 32
    <Description("Wipe Ground")> Wipe_Ground = 38
    <Description("Wipe POI")> Wipe_POI = 36
    <Description("Wipe Player structures")> Wipe_PlayerStructures = 26
    <Description("Wipe all")> Wipe_All = 31

    <Description("Check Server not started")> Check_ServerNotStarted = 55
    <Description("Structure Backup Keep longer")> Backup_Auto_Structure_KeepLonger = 57

    ''' <summary>
    ''' Names no action; the timetable window passes it only for its type.
    ''' </summary>
    Undefined = 58

End Enum

''' <summary>
''' Adds actions the main list lacks: Backup_Auto 3, Backup_Auto_WithContent 50, Toggle_PVPVE 27,
''' Toggle_AllowCV 51, Delete_Old_Instances 53 and ClearTemplates 56. It has no member for 58, so
''' the main list's Undefined has no counterpart here.
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eVisibleSubTimetableAction
    <Description("Chat")> AutoChat = 0
    <Description("Save")> AutoSave = 1
    <Description("Load")> AutoLoad = 2
    <Description("Backup (no content)")> Backup_Auto = 3
    <Description("Backup full")> Backup_Auto_WithContent = 50
    <Description("Telnet Connection Check")> TelnetConnect_Check = 8
    <Description("Structure Backup")> Backup_Auto_Structure = 17
    <Description("Shared Cleanup")> Shared_Cleanup_Auto = 18
    <Description("Total Structure Limit Check")> Auto_Playfield_StructureLimitCheck = 21
    <Description("Player Cleanup")> Player_Cleanup = 24
    <Description("Toogle PVPVE")> Toggle_PVPVE = 27
    <Description("Backup Tool")> Backup_Tool = 28

    <Description("Wipe Deposit")> Wipe_Deposit = 32
    <Description("Wipe Ground")> Wipe_Ground = 38
    <Description("Wipe POI")> Wipe_POI = 36
    <Description("Wipe Player structures")> Wipe_PlayerStructures = 26
    <Description("Wipe all")> Wipe_All = 31

    <Description("Delete old instances")> Delete_Old_Instances = 53
    <Description("Clear Templates")> ClearTemplates = 56

    <Description("Delete player on playfield")> Delete_Player_On_Playfield = 45
    <Description("Toggle Allow/Deny")> Toggle_AllowDeny = 46
    <Description("Run Shell")> Run_Shell = 47
    <Description("Wipe empty playfield")> WipeEmptyPlayfield = 49

    <Description("Toggle AllowCV")> Toggle_AllowCV = 51
    <Description("Structure Backup Keep longer")> Backup_Auto_Structure_KeepLonger = 57
End Enum
