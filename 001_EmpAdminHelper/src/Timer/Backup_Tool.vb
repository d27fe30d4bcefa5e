Imports System.IO

Namespace Backup
    Partial Module Backup

        ''' <summary>The folder in Backup_Path that holds the backups of the tool's own data.</summary>
        Public Const ToolFolder As String = "Tool"

        ''' <summary>
        ''' The timetable's Backup_Tool: copies the tool's data folder (its stores and saved copies; BaseDatabaseContext's
        ''' DataFolder, which Init_Tool points at Sys.Path_Data) into a new folder Backup_Path\Tool\&lt;time&gt; (NameFormat),
        ''' whose path comes back in BackupName. The instance lock (*.lock) is left out, and so is a folder of the data
        ''' folder that holds Backup_Path. As for the game: older tool backups than KeepBackupForDays days are removed first,
        ''' none is made on too little disk space. False, with a warning, when there is no backup folder or a file failed.
        ''' </summary>
        Public Function Backup_Tool(Optional ByRef BackupName As String = "") As Boolean
            Try
                Dim Source = BaseDatabaseContext.DataFolder
                If Config.Backup_Path = "" OrElse Not Directory.Exists(Source) Then
                    Log.Log("Tool backup: no backup folder or no data folder (" & Source & ")", Log.eTyp.Warning, "Backup")
                    Return False
                End If
                Dim Root = Sys.Path_Backup & ToolFolder & Path.DirectorySeparatorChar
                Remove_Old(Root)
                If Not Enough_DiskSpace(Sys.Path_Backup) Then Return False

                BackupName = Root & Now.ToString(NameFormat)
                Directory.CreateDirectory(BackupName)
                Dim Ok = True
                For Each F In Directory.GetFiles(Source).Where(Function(x) Not x.EndsWith(".lock", StringComparison.OrdinalIgnoreCase))
                    Try
                        File.Copy(F, Path.Combine(BackupName, Path.GetFileName(F)), True)
                    Catch ex As Exception
                        Log.Log("Tool backup: " & F & " not copied (" & ex.Message & ")", Log.eTyp.Information, "Backup")
                        Ok = False
                    End Try
                Next
                Dim Backups = Path.GetFullPath(Root)
                For Each D In Directory.GetDirectories(Source)
                    If Backups.StartsWith(Path.GetFullPath(D) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then Continue For
                    If Not Copy_Folder(D, Path.Combine(BackupName, Path.GetFileName(D)), "") Then Ok = False
                Next
                Log.Log("Backup of the tool's data into " & BackupName & If(Ok, "", " failed"), If(Ok, Log.eTyp.Information, Log.eTyp.Warning), "Backup")
                Return Ok
            Catch ex As Exception
                Log.Log_Exception(ex, "Backup of the tool's data", "Backup")
                Return False
            End Try
        End Function
    End Module
End Namespace
