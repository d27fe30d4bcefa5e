' Lists the subfolders of the configured backup path in a combo box, highest name first, and turns
' the chosen folder into the path left in NewPlayfield for the caller to read after the window
' closes. If the path is missing or listing fails, the window closes during loading, and
' NewPlayfield stays empty unless a folder is chosen.
Imports System.IO
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class PlayfieldBackupSelectWindow
    Public ParentWindow As Window
    Public OrgPlayfield As String = ""
    Public NewPlayfield As String = ""

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")

        If BackupList() = False Then
            Me.Close()
        End If
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")

        Me.Close()
    End Sub

    Private Function BackupList() As Boolean
        BackupList = False
        Try

            If Directory.Exists(Sys.DStore.Config.Backup_Path) = False Then
                MsgBox(GB.I(18217), MsgBoxStyle.OkOnly, Title)
                BackupList = False
                Exit Function
            End If

            Dim list = Directory.GetDirectories(Sys.DStore.Config.Backup_Path)

            ' An ascending string sort followed by a reverse gives descending order, so sibling
            ' folders a, c, b are listed c, b, a.
            Array.Sort(list)
            Array.Reverse(list)

            For Each _dir In list
                cmbBackup.Items.Add(Path.GetFileName(_dir))
            Next
            BackupList = True
        Catch ex As Exception
            Log.Log_Exception(ex, NameOf(BackupList))
        End Try
    End Function

    Private Sub CmbBackup_OnSelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        Try
            ' An empty selection changes nothing. A folder that has disappeared since listing
            ' shows a message and leaves NewPlayfield as it was.
            If cmbBackup.SelectedValue <> "" Then
                Select Case Directory.Exists(Sys.DStore.Config.Backup_Path & GB.I(15440) & cmbBackup.SelectedValue)
                    Case False
                        MsgBox(GB.I(18290), MsgBoxStyle.OkOnly, Title)
                        Exit Sub
                End Select

                NewPlayfield = Sys.DStore.Config.Backup_Path & cmbBackup.SelectedValue & GB.I(22261)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
