Imports System.Windows.Controls
Imports EmpAdminHelper

Namespace A
Partial Public Class CB
    Inherits System.Windows.Window

#Region "Vars"

    'Vars to optimze update
    Private Global_TimerSet_Off As Boolean = False
    ''' <summary>
    ''' Keeps the last applied timer length so an unchanged setting can be recognised without
    ''' applying it again. It is 0 until a length is set.
    ''' </summary>
    Private Global_TimerSet_Length As Long = 0                      'current setting
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so members such as Length can be called on it
    ''' before it is first assigned.
    ''' </summary>
    Private Pointer_Telnt_String As String = ""

    Private Selected_Player_Mouse As Boolean = False
    ''' <summary>
    ''' Because this field is WithEvents, its Handles clauses fire only while a timer is assigned.
    ''' It is Nothing until then, and assigning a new timer unhooks those handlers from the old one
    ''' automatically.
    ''' </summary>
    Private WithEvents Global_Timer As EAH_Timer                    'Hier wird der Timer Typ deklariert
    Private isClosing As Boolean = False
#End Region

#Region "Controls"
    ''' <summary>
    ''' Every control is declared WithEvents so its handlers can use Handles clauses. Each field is
    ''' Nothing until InitializeComponent fills it.
    ''' </summary>
    Friend WithEvents grdMain As Grid
    Friend WithEvents labOverlay As Label
    Friend WithEvents mnuSetBluePrint As MenuItem
    Friend WithEvents mnuLoadTemplateInvent As MenuItem
    Friend WithEvents mnuChangePlayerInGameFile As MenuItem
    Friend WithEvents mnuEditOAM As MenuItem
    Friend WithEvents mnuEditPlayerInformation As MenuItem
    Friend WithEvents mnuEditPlayerAchievements As MenuItem
    Friend WithEvents mnuChangePlayerPrivateId As MenuItem
    Friend WithEvents mnuChangeFaction As MenuItem
    Friend WithEvents mnuSetExperience As MenuItem
    Friend WithEvents mnuSetRole As MenuItem
    Friend WithEvents mnuRemoteEx As MenuItem
    Friend WithEvents mnuGodMode As MenuItem
    Friend WithEvents mnuHeal As MenuItem
    Friend WithEvents mnuResetSurvival As MenuItem
    Friend WithEvents mnuUnloadPlayfield As MenuItem
    Friend WithEvents mnuResetPDAChapter As MenuItem
    Friend WithEvents mnuChangeFactionReputation As MenuItem
    Friend WithEvents mnuWarpPlayer As MenuItem
    Friend WithEvents mnuWarpToPlayer As MenuItem
    Friend WithEvents mnuWarpToMe As MenuItem
    Friend WithEvents mnuSaveCoordinates As MenuItem
    Friend WithEvents mnuImpersonate As MenuItem
    Friend WithEvents mnuImpersonateOverwrite As MenuItem
    Friend WithEvents mnuRestartP As MenuItem
    Friend WithEvents mnuDeleteMarked As MenuItem
    Friend WithEvents mnuResetAllPlayhours As MenuItem
    Friend WithEvents mnuBan As MenuItem
    Friend WithEvents mnuManualBan As MenuItem
    Friend WithEvents mnuUnBan As MenuItem
    Friend WithEvents mnuHinderAutoBan As MenuItem
    Friend WithEvents mnuKick As MenuItem
    Friend WithEvents mnuKickAll As MenuItem
    Friend WithEvents mnuMute As MenuItem
    Friend WithEvents mnuUnMute As MenuItem
    Friend WithEvents mnuChatTo As MenuItem
    Friend WithEvents mnuChatToFaction As MenuItem
    Friend WithEvents mnuSavePlayer As MenuItem
    Friend WithEvents mnuLoadSavedPlayer As MenuItem
    Friend WithEvents mnuRefreshP As MenuItem
    Friend WithEvents mnuUsePlayerInCreative As MenuItem
    Friend WithEvents mnuBackupPlayerStructures As MenuItem
    Friend WithEvents mnuBackupFactionStructures As MenuItem
    Friend WithEvents mnuLogs As MenuItem
    Friend WithEvents mnuPlayerStatistics As MenuItem
    Friend WithEvents mnuSteamProfile As MenuItem
    Friend WithEvents mnuRemember As MenuItem
    Friend WithEvents mnuDevLogMark As MenuItem
    Friend WithEvents mnuRequestClientLogs As MenuItem
    Friend WithEvents lstInventar As ListBox
    Friend WithEvents txtFileFormatWrong As TextBlock
    Friend WithEvents chbPlayerDetails As CheckBox
    Friend WithEvents expFeatures As Expander
    Friend WithEvents btnShowStatisticsPlayer As Button
    Friend WithEvents btnPlayfieldMap As Button
    Friend WithEvents btnFactions As Button
    Friend WithEvents btnOrigin As Button
    Friend WithEvents btnEvents As Button
    Friend WithEvents btnAutoMiner As Button
    Friend WithEvents btnItemEingabe As Button
    Friend WithEvents btnItemTemplateEditor As Button
    Friend WithEvents btnOfflineJobs As Button
    Friend WithEvents btnDepositCheck As Button
    Friend WithEvents btnCalculateAreaFile As Button
    Friend WithEvents btnAllianceDifferences As Button
    Friend WithEvents btnBoundingBoxCalc As Button
    Friend WithEvents btnItemConverter As Button
    Friend WithEvents btnAchievements As Button
    Friend WithEvents btnPlayerAchievements As Button
    Friend WithEvents expStats As Expander
    Friend WithEvents btnShowStructLogs As Button
    Friend WithEvents btnStructureActivity As Button
    Friend WithEvents btnPlayerLog As Button
    Friend WithEvents btnBackpackBackup As Button
    Friend WithEvents btnPlayerActivity As Button
    Friend WithEvents btnFactionActivity As Button
    Friend WithEvents btnPlayerFamShareStats As Button
    Friend WithEvents btnPlayerSecondAccount As Button
    Friend WithEvents btnIntruderLog As Button
    Friend WithEvents btnShowLogs As Button
    Friend WithEvents btnEntity_Coordinates_Log As Button
    Friend WithEvents btnChatBotLog As Button
    Friend WithEvents btnChatLog As Button
    Friend WithEvents btnPlayFacWarnings As Button
    Friend WithEvents btnStructureLimit_Warning As Button
    Friend WithEvents btnEntities As Button
    Friend WithEvents btnShowStatistics As Button
    Friend WithEvents btnShowStatisticsPlayfield As Button
    Friend WithEvents btnSendLogs As Button
    Friend WithEvents btnDuplicateStructures As Button
    Friend WithEvents expServer As Expander
    Friend WithEvents btnStartServer As Button
    Friend WithEvents btnStopServer As Button
    Friend WithEvents btnStopServerNow As Button
    Friend WithEvents btnRestartServer As Button
    Friend WithEvents btnRestartServerNow As Button
    Friend WithEvents btnBackup As Button
    Friend WithEvents btnBackup_Structures As Button
    Friend WithEvents btn_KillAllProcess As Button
    Friend WithEvents btnCleanupShips As Button
    Friend WithEvents btnIntegrityCheck As Button
    Friend WithEvents expConfig As Expander
    Friend WithEvents btnEinstellungen As Button
    Friend WithEvents btnDedicatedConfig As Button
    Friend WithEvents btnGameOptionsConfig As Button
    Friend WithEvents btnAdminProfile As Button
    Friend WithEvents btnCrossServer_Config As Button
    Friend WithEvents btnChatBot As Button
    Friend WithEvents btnTimetable As Button
    Friend WithEvents expMasterSlave As Expander
    Friend WithEvents btnConfigMaster As Button
    Friend WithEvents btnStartMaster As Button
    Friend WithEvents btnRestartMaster As Button
    Friend WithEvents btnTimetableMaster As Button
    Friend WithEvents btnReloadFromMaster As Button
    Friend WithEvents expHelp As Expander
    Friend WithEvents expInformation As Expander
    Friend WithEvents dtgTimeTable As DataGrid
    Friend WithEvents labPlayer As Label
    Friend WithEvents btnLicence As Button
    Friend WithEvents expLatestErrors As Expander
    Friend WithEvents txtbLatestErrors As TextBlock
    Friend WithEvents dtgLastErrors As DataGrid
    Friend WithEvents mnuUnloadPlayfieldPf As MenuItem
    Friend WithEvents mnuSelectPlayerPf As MenuItem
    Friend WithEvents mnuPlayfieldMapPf As MenuItem
    Friend WithEvents mnuImpersonatePf As MenuItem
    Friend WithEvents mnuChatToPf As MenuItem
    Friend WithEvents mnuChatToFactionPf As MenuItem
#End Region

    ''' <summary>
    ''' InitializeComponent loads the XAML and connects the named elements, so every control field
    ''' below stays Nothing until it returns. Any code that touches a control must run after this
    ''' call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
