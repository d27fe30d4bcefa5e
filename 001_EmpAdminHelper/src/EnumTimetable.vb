' Holds the timetable action kinds and repeat intervals, both bound to EnumTypeConverter, with
' Description attributes giving members their display text. eTimetableAction numbers its first ten
' members 0 to 9 by position and pins the rest with explicit values that are not in sorted order,
' so those members keep their numbers if the list is reordered. eTimetable_Wiederholung starts at
' 1, and its numbers are positions in the list, not minutes or hours. Each type ends with alias
' names that share a member's number and Description.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eTimetableAction
  <[Description]("Chat")> AutoChat
  <[Description]("Save")> AutoSave
  <[Description]("Load")> AutoLoad
  <[Description]("Backup (no content)")> Backup_Auto
    <[Description]("Server Stop")> ServerStop_Auto
    <[Description]("Restart")> ServerRestart_Auto
  <[Description]("Direct Server Start")> ServerStart_Direct
  <[Description]("Direct Message")> OneTimeMessage
  <[Description]("Telnet Connection Check")> TelnetConnect_Check
  ''' <summary>
  ''' This takes 9 by position and is the last implicit value. Every member after it has an explicit
  ''' number.
  ''' </summary>
  <[Description]("Direct Restart Server Subactions")> ServerRestartSubActions_Direct
  <[Description]("Direct Server Stop")> ServerStop_Direct = 10
  ''' <summary>
  ''' This explicit 35 is declared between 10 and 11, so Enum.GetValues and any sort by value place
  ''' it far from its neighbours here.
  ''' </summary>
  <[Description]("Direct Stop Server Subactions")> ServerStopSubActions_Direct = 35
  <[Description]("Direct Server Restart")> ServerRestart_Direct = 11
  <[Description]("Direct Kick All")> Kick_All_Direct = 12
  <[Description]("Player welcome")> Player_Welcome = 15
  <[Description]("Direct Unload All")> Unload_All_Direct = 16
  <[Description]("Structure Backup")> Backup_Auto_Structure = 17
  <[Description]("Shared Cleanup")> Shared_Cleanup_Auto = 18
  <[Description]("Total Structure Limit Check")> Auto_Playfield_StructureLimitCheck = 21
  <[Description]("Direct Load Game.dat")> Load_GameDat = 22
  <[Description]("Player Cleanup")> Player_Cleanup = 24
  <[Description]("Toogle PVPVE")> Toggle_PVPVE = 27
  <[Description]("Backup Tool")> Backup_Tool = 28
  <[Description]("Wipe Deposit")> Wipe_Deposit = 32
  ''' <summary>
  ''' Wipe_Ground 38, Wipe_POI 36 and Wipe_PlayerStructures 26 are out of numeric order. Even so,
  ''' among the members above the aliases, each number appears only once.
  ''' </summary>
  <[Description]("Wipe Ground")> Wipe_Ground = 38
  <[Description]("Wipe POI")> Wipe_POI = 36
  <[Description]("Wipe Player structures")> Wipe_PlayerStructures = 26
  <[Description]("Wipe all")> Wipe_All = 31
  <[Description]("Delete old instances")> Delete_Old_Instances = 53
  <[Description]("Delete player on playfield")> Delete_Player_On_Playfield = 45
  <[Description]("Toggle Allow/Deny")> Toggle_AllowDeny = 46
  <[Description]("Run Shell")> Run_Shell = 47
  <[Description]("Close Tool")> Close_Tool = 48
  <[Description]("Wipe empty playfield")> WipeEmptyPlayfield = 49
  <[Description]("Backup full")> Backup_Auto_WithContent = 50
  <[Description]("Toggle AllowCV")> Toggle_AllowCV = 51
  <[Description]("Game shutdown mode")> SetGameShutdownMode = 37
  ''' <summary>
  ''' ServerStopInX is the only action above the aliases without a Description attribute.
  ''' </summary>
  ServerStopInX = 39
  <[Description]("Check Server not started")> Check_ServerNotStarted = 55
  <[Description]("Clear Templates")> ClearTemplates = 56
  ''' <summary>
  ''' Numbers with no member, such as 13, 14, 19, 20 and 23, cast to unnamed values.
  ''' </summary>
  <[Description]("Backup Auto Structure Keep longer")> Backup_Auto_Structure_KeepLonger = 57
  ''' <summary>
  ''' The main window's server buttons use these names. Each equals the action it stands for and
  ''' carries its Description, so the text shown stays the same whichever name ToString picks.
  ''' </summary>
  <[Description]("Direct Server Start")> StartGame = ServerStart_Direct
  <[Description]("Direct Server Stop")> StopServer = ServerStop_Direct
  <[Description]("Direct Server Restart")> CrashAndRestartServer = ServerRestart_Direct
  ''' <summary>
  ''' StopServerCrashcount and RestartServerCrashcount share 35 and 9 with the two subaction
  ''' members. They do not share numbers with ServerStop_Direct or ServerRestart_Direct.
  ''' </summary>
  <[Description]("Direct Stop Server Subactions")> StopServerCrashcount = ServerStopSubActions_Direct
  <[Description]("Direct Restart Server Subactions")> RestartServerCrashcount = ServerRestartSubActions_Direct
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eTimetable_Wiederholung
  ''' <summary>
  ''' Values start at 1, so the default 0 of a new eTimetable_Wiederholung field is no member.
  ''' </summary>
  <[Description]("1 Minute")> One_Minute = 1
  <[Description]("2 Minutes")> Two_Minutes = 2
  <[Description]("3 Minutes")> Three_Minutes = 3
  ''' <summary>
  ''' The number is the list position, not the interval. Five_Minutes is 4 and Ten_Minutes is 5, so
  ''' the value cannot be read as a minute count.
  ''' </summary>
  <[Description]("5 Minutes")> Five_Minutes = 4
  <[Description]("10 Minutes")> Ten_Minutes = 5
  <[Description]("15 Minutes")> Fifteen_Minutes = 6
  <[Description]("20 Minutes")> Twenty_Minutes = 7
  <[Description]("30 Minutes")> Thirty_Minutes = 8
  <[Description]("45 Minutes")> FourtyFive_Minutes = 9
  <[Description]("1 Hour")> One_Hours = 10
  <[Description]("2 Hours")> Two_Hours = 11
  <[Description]("3 Hours")> Three_Hours = 12
  <[Description]("6 Hours")> Six_Hours = 13
  <[Description]("12 Hour")> Twelve_Hours = 14
  <[Description]("1 Day")> One_Day = 15
  ''' <summary>
  ''' From Daily_At on, members name a calendar rule rather than a fixed interval, and their
  ''' Description text ends with "at" where a time follows.
  ''' </summary>
  <[Description]("Daily at")> Daily_At = 16
  <[Description]("Every Monday at")> Every_Monday = 17
  <[Description]("Every Tuesday at")> Every_Tuesday = 18
  <[Description]("Every Wednesday at")> Every_Wednesday = 19
  <[Description]("Every Thursday at")> Every_Thursday = 20
  <[Description]("Every Friday at")> Every_Friday = 21
  <[Description]("Every Saturday at")> Every_Saturday = 22
  <[Description]("Every Sunday at")> Every_Sunday = 23
  <[Description]("Monthly")> Monthly = 24
  <[Description]("Specific Time")> Specific_Time = 25
  ''' <summary>
  ''' German names used by callers: Einmalig (once) is Specific_Time and Täglich (daily) is
  ''' Daily_At, each with the same Description.
  ''' </summary>
  <[Description]("Specific Time")> Einmalig = Specific_Time
  <[Description]("Daily at")> Täglich = Daily_At
End Enum
