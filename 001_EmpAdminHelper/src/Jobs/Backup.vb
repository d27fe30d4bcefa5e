Imports System.IO
Imports System.Xml.Linq

Namespace Backup
    ''' <summary>
    ''' Backups into Config.Backup_Path (Sys.Path_Backup). A game backup is a copy of the running save game
    ''' (Config.Save_Game_Path) in a folder named by its time (NameFormat), directly in Backup_Path, where the backup
    ''' lists of the windows find it. A structure backup copies each structure's folder of the save game (SaveGame_Folder)
    ''' into Backup_Path\Structures\&lt;time&gt;\&lt;structure id&gt;, with the structure's values beside (clsStructure_XML's
    ''' Entity.xml, as XMLConverter writes them); with KeepLonger the time folder gets KeepLongerSuffix.
    ''' Before each backup the backups of its kind older than Config.KeepBackupForDays days (0: none) are removed: only
    ''' folders whose whole name is a time in NameFormat, so other folders and KeepLonger backups stay. No backup is
    ''' made while the drive of Backup_Path has less than Config.MinDiskSpaceForBackups GB free (0: no limit).
    ''' </summary>
    Public Module Backup

        ''' <summary>The name of a backup folder: the time it was made.</summary>
        Public Const NameFormat As String = "yyyy-MM-dd_HH-mm-ss"
        ''' <summary>Appended to the time of a structure backup that KeepBackupForDays does not remove.</summary>
        Public Const KeepLongerSuffix As String = "_KeepLonger"
        ''' <summary>The folder of the save game that a backup without content leaves out.</summary>
        Public Const ContentFolder As String = "Content"
        ''' <summary>The folder of the save game that holds one folder per structure, named by its id.</summary>
        Public Const SharedFolder As String = "Shared"

        Private ReadOnly Property Config As clsConfig
            Get
                Return Sys.DStore.Config
            End Get
        End Property

        ''' <summary>The structure's folder in the running save game, ending with a separator.</summary>
        Friend Function SaveGame_Folder(Id As Long) As String
            Return Config.Save_Game_Path & SharedFolder & Path.DirectorySeparatorChar & Id & Path.DirectorySeparatorChar
        End Function

        ''' <summary>
        ''' Copies the save game into a new backup folder, whose path comes back in BackupName. WithContent False leaves
        ''' the save game's ContentFolder out (the timetable's backup without content). False, with a warning, when there is
        ''' no backup folder or save game, too little disk space, or a file could not be copied.
        ''' </summary>
        Public Function Backup_Game(Optional ByRef BackupName As String = "", Optional WithContent As Boolean = True) As Boolean
            Try
                Dim Source = Config.Save_Game_Path
                If Config.Backup_Path = "" OrElse Source = "" OrElse Not Directory.Exists(Source) Then
                    Log.Log("Backup: no backup folder or no save game (" & Source & ")", Log.eTyp.Warning, "Backup")
                    Return False
                End If
                Remove_Old(Sys.Path_Backup)
                If Not Enough_DiskSpace(Sys.Path_Backup) Then Return False

                BackupName = Sys.Path_Backup & Now.ToString(NameFormat)
                Dim Ok = Copy_Folder(Source, BackupName, If(WithContent, "", ContentFolder))
                Log.Log("Backup of the save game into " & BackupName & If(Ok, "", " failed"), If(Ok, Log.eTyp.Information, Log.eTyp.Warning), "Backup")
                Return Ok
            Catch ex As Exception
                Log.Log_Exception(ex, "Backup of the save game", "Backup")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Backs up the structures of the playfield (those not deleted) into a new structure backup, whose path comes
        ''' back in BackupName. ReportNow: a failure is a warning for the window, else only logged.
        ''' </summary>
        Public Function Backup_Structures(Playfield As String, Optional ReportNow As Boolean = True, Optional ByRef BackupName As String = "", Optional KeepLonger As Boolean = False) As Boolean
            Return Backup_StructureList(Structure_DataAccess.Get_Playfield_s(Playfield), ReportNow, BackupName, KeepLonger)
        End Function

        ''' <summary>Backs up all structures (those not deleted) on a worker thread; the task gives the result.</summary>
        Public Function Backup_Structures_Async(KeepLonger As Boolean) As Task(Of Boolean)
            Return Task.Run(Function() Backup_StructureList(Structure_DataAccess.GetAll_s().Cast(Of clsStructure)(), False, "", KeepLonger))
        End Function

        ''' <summary>Backs up the player's private structures (Private_ID: his entity id).</summary>
        Public Function Backup_Structures_Player(Private_ID As Integer) As Boolean
            Return Backup_StructureList(Structure_DataAccess.GetAll_s().Cast(Of clsStructure)().Where(Function(s) s.Owner_Typ = eOwnership.Privat AndAlso s.Owner_ID = Private_ID), True, "", False)
        End Function

        ''' <summary>Backs up the structures of the faction.</summary>
        Public Function Backup_Structures_Faction(Faction_ID As Integer) As Boolean
            Return Backup_StructureList(Structure_DataAccess.GetAll_s().Cast(Of clsStructure)().Where(Function(s) s.Owner_Typ = eOwnership.Faction AndAlso s.Owner_ID = Faction_ID), True, "", False)
        End Function

        ''' <summary>
        ''' Copies the folders of the structures (deleted ones left out) into a new structure backup. True when every
        ''' structure's folder was copied; with no structure nothing is made.
        ''' </summary>
        Private Function Backup_StructureList(Structures As IEnumerable(Of clsStructure), ReportNow As Boolean, ByRef BackupName As String, KeepLonger As Boolean) As Boolean
            Dim Fehler = If(ReportNow, Log.eTyp.Warning, Log.eTyp.Information)
            Try
                Dim List = Structures.Where(Function(s) Not s.Deleted).ToList()
                If List.Count = 0 Then Return True
                If Config.Backup_Path = "" Then
                    Log.Log("Structure backup: no backup folder", Fehler, "Backup")
                    Return False
                End If
                Dim Root = Sys.Path_Backup & clsStructure_XML.StructureFolder & Path.DirectorySeparatorChar
                Remove_Old(Root)
                If Not Enough_DiskSpace(Sys.Path_Backup) Then Return False

                BackupName = Root & Now.ToString(NameFormat) & If(KeepLonger, KeepLongerSuffix, "")
                Dim Missing As New List(Of String)
                For Each S In List
                    Dim Source = SaveGame_Folder(S.Id)
                    Dim Target = Path.Combine(BackupName, S.Id.ToString())
                    If Directory.Exists(Source) AndAlso Copy_Folder(Source, Target, "") Then
                        Dim Entity As New XElement("Entity")
                        XMLConverter.IntoXML(S, Entity)
                        Entity.Save(Path.Combine(Target, clsStructure_XML.EntityFile))
                    Else
                        Missing.Add(S.Id & " " & S.Name)
                    End If
                Next
                If Missing.Count > 0 Then
                    Log.Log("Structure backup into " & BackupName & ": not copied: " & String.Join(", ", Missing), Fehler, "Backup")
                    Return False
                End If
                Log.Log("Structure backup of " & List.Count & " structures into " & BackupName, Log.eTyp.Information, "Backup")
                Return True
            Catch ex As Exception
                Log.Log("Structure backup: " & ex.Message, Fehler, "Backup")
                Return False
            End Try
        End Function

        ''' <summary>Removes the backups in Folder (named by their time in NameFormat) older than KeepBackupForDays days.</summary>
        Private Sub Remove_Old(Folder As String)
            If Config.KeepBackupForDays <= 0 OrElse Not Directory.Exists(Folder) Then Exit Sub
            Dim Limit = Now.AddDays(-Config.KeepBackupForDays)
            For Each Old In Directory.GetDirectories(Folder)
                Dim Made As Date
                If Date.TryParseExact(Path.GetFileName(Old), NameFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Made) AndAlso Made < Limit Then
                    Try
                        Directory.Delete(Old, True)
                        Log.Log("Backup removed: " & Old, Log.eTyp.Information, "Backup")
                    Catch ex As Exception
                        Log.Log("Backup not removed: " & Old & " (" & ex.Message & ")", Log.eTyp.Warning, "Backup")
                    End Try
                End If
            Next
        End Sub

        ''' <summary>False, with a warning, when the drive of Folder has less than MinDiskSpaceForBackups GB free.</summary>
        Private Function Enough_DiskSpace(Folder As String) As Boolean
            If Config.MinDiskSpaceForBackups <= 0 Then Return True
            Directory.CreateDirectory(Folder)
            Dim Free = New DriveInfo(Path.GetPathRoot(Path.GetFullPath(Folder))).AvailableFreeSpace
            If Free >= CLng(Config.MinDiskSpaceForBackups) * 1024L * 1024L * 1024L Then Return True
            Log.Log(String.Format("Backup: only {0} MB free on the drive of {1}, {2} GB needed", Free \ (1024L * 1024L), Folder, Config.MinDiskSpaceForBackups), Log.eTyp.Warning, "Backup")
            Return False
        End Function

        ''' <summary>Copies the folder with its subfolders (Skip: a subfolder of Source left out); False when a file failed.</summary>
        Friend Function Copy_Folder(Source As String, Target As String, Skip As String) As Boolean
            Dim Ok = True
            Directory.CreateDirectory(Target)
            For Each F In Directory.GetFiles(Source)
                Try
                    File.Copy(F, Path.Combine(Target, Path.GetFileName(F)), True)
                Catch ex As Exception
                    Log.Log("Backup: " & F & " not copied (" & ex.Message & ")", Log.eTyp.Information, "Backup")
                    Ok = False
                End Try
            Next
            For Each D In Directory.GetDirectories(Source)
                Dim Name = Path.GetFileName(D)
                If Skip <> "" AndAlso String.Equals(Name, Skip, StringComparison.OrdinalIgnoreCase) Then Continue For
                If Not Copy_Folder(D, Path.Combine(Target, Name), "") Then Ok = False
            Next
            Return Ok
        End Function
    End Module
End Namespace
