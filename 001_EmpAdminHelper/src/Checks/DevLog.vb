Imports System.IO
Imports Newtonsoft.Json

''' <summary>What the dev-log window shows: the marked objects as text, and whether backups can be chosen.</summary>
Public Class clsDevlogs
    Inherits ObservableClass

    Private m_Premarked_Objects_Show As String = ""
    Private m_Backup As Boolean = True

    Public Property Premarked_Objects_Show As String
        Get
            Return m_Premarked_Objects_Show
        End Get
        Set(value As String)
            m_Premarked_Objects_Show = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>The players and structures marked for the dev log (Sys.DStore.DevLogMark_Col), as the window lists them.</summary>
    Public ReadOnly Property Premarked_Objects As clsDevLogMark_Col
        Get
            Return Sys.Sys.DStore.DevLogMark_Col
        End Get
    End Property

    ''' <summary>False when the backup folder is missing.</summary>
    Public Property Backup As Boolean
        Get
            Return m_Backup
        End Get
        Set(value As Boolean)
            m_Backup = value
            OnPropertyChanged()
        End Set
    End Property
End Class

''' <summary>
''' Builds a dev log: one file holding the marked players and structures with everything the stores log about
''' them, to hand to the developers.
''' </summary>
Public Class DevLog
    Private ReadOnly m_DevLogs As clsDevlogs
    Private ReadOnly m_Structures As clsStructure_Col
    Private ReadOnly m_Players As clsPlayer_Col

    Public Sub New(DevLogs As clsDevlogs, Structures As clsStructure_Col, Players As clsPlayer_Col)
        m_DevLogs = DevLogs
        m_Structures = Structures
        m_Players = Players
    End Sub

    ''' <summary>
    ''' Writes the dev log (JSON) into the temp folder and returns its path. Each player comes with his player log,
    ''' activities, playfield log, chat bot log and warnings; each structure with its log, activities and
    ''' coordinate log. Empty entries (marked objects no longer known) are left out.
    ''' </summary>
    Public Function Create_DevLogs() As String
        Dim Content = New With {
            .Created = Now,
            .Players = m_Players.Where(Function(p) p IsNot Nothing AndAlso Not p.IsEmpty).Select(Function(p) New With {
                .ID = p.Id, .Player = p, .Player_Log = Player_Log_DataAccess.GetID_s(p.Id), .Activities = PlayerActivity_DataAccess.GetID_s(p.Id),
                .Playfield_Log = Playfield_Log_DataAccess.GetID_s(p.Id), .ChatBot_Log = ChatBot_Log_DataAccess.GetID_s(p.Id),
                .Warnings = PlayerWarning_Log_DataAccess.GetID_s(p.Id, p.Faction_ID)}).ToList(),
            .Structures = m_Structures.Where(Function(s) s IsNot Nothing AndAlso Not s.IsEmpty).Select(Function(s) New With {
                .ID = s.Id, .Structure = s, .Structure_Log = Structure_Log_DataAccess.GetID_s(s.Id),
                .Activities = StructureActivity_DataAccess.GetID_s(s.Id), .Coordinate_Log = Entity_Coordinates_Log_DataAccess.GetID_s(s.Id)}).ToList()}
        Directory.CreateDirectory(Sys.Sys.Pfad_Temp)
        Dim FileName As String = Sys.Sys.Pfad_Temp & "DevLogs_" & Now.ToString("yyyyMMdd_HHmmss") & ".json"
        File.WriteAllText(FileName, JsonConvert.SerializeObject(Content, Formatting.Indented))
        Return FileName
    End Function
End Class
