Imports System.IO

''' <summary>The cleanup of the players' old backup files: the main window runs it at its start, the timetable as Player_Cleanup.</summary>
Public Module PlayerFile_Cleanup

    ''' <summary>How the copies end that the tool leaves beside a player's file: Copy_File's backups, broken downloads.</summary>
    Private ReadOnly BackupEndings As String() = {".bak", ".part"}

    ''' <summary>
    ''' Removes the players' backup files older than Config.KeepBackupForDays days (0: none is removed): in the save
    ''' game's players folder (Sys.Pfad_Player) the copies the tool leaves beside the players' files (names ending in
    ''' .bak, as Copy_File keeps them, or .part, from a broken download), and the tool's saved copies of player files
    ''' (clsFTransfer's Saved_Player beside the stores). The players' files themselves stay. Returns the number removed.
    ''' </summary>
    Public Function Player_Cleanup() As Integer
        Dim Config = Sys.Sys.DStore.Config
        If Config.KeepBackupForDays <= 0 Then Return 0
        Dim Limit = Now.AddDays(-Config.KeepBackupForDays)
        Dim Candidates As New List(Of FileInfo)
        If Config.Save_Game_Path <> "" AndAlso Directory.Exists(Sys.Sys.Pfad_Player) Then
            Candidates.AddRange(New DirectoryInfo(Sys.Sys.Pfad_Player).GetFiles().
                                Where(Function(f) BackupEndings.Any(Function(e) f.Name.EndsWith(e, StringComparison.OrdinalIgnoreCase))))
        End If
        If Directory.Exists(clsFTransfer.SavedPlayer_Folder) Then Candidates.AddRange(New DirectoryInfo(clsFTransfer.SavedPlayer_Folder).GetFiles())

        Dim Count = 0
        For Each F In Candidates.Where(Function(x) x.LastWriteTime < Limit)
            Try
                F.Delete()
                Count += 1
            Catch ex As Exception
                Log.Log("Player cleanup: " & F.FullName & " not removed (" & ex.Message & ")", Log.eTyp.Warning, "Player_Cleanup")
            End Try
        Next
        Log.Log("Player cleanup: " & Count & " old backup files of players removed", Log.eTyp.Information, "Player_Cleanup")
        Return Count
    End Function
End Module

Partial Public Class clsFTransfer

    ''' <summary>The folder of the tool's saved copies of player files (for the cleanup).</summary>
    Friend Shared ReadOnly Property SavedPlayer_Folder As String
        Get
            Return Pfad_SavedPlayer
        End Get
    End Property
End Class
