' Runs the game backup behind an optional wait label and wait cursor, either blocking on the
' caller's thread (Run_Backup) or on a worker task (Backup_Async). Both refuse and return False
' when FTP is active or no backup path is configured, without touching the label or the cursor.
' Both write one log line before and one after Backup_Game. The label is raised to Z-index 1000
' while waiting and dropped back to 0 afterwards.
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
Public Module BackupUI
    Public Function Run_Backup(Optional ByRef sFile As String = "", Optional bShowWait As Boolean = True, Optional bBackupOption As Boolean = True, Optional lblWait As Label = Nothing) As Boolean
        Log.Log(GB.I(10352))
        Dim bSuccess As Boolean = False
        ' An active FTP setting or an empty Backup_Path returns False before any UI change.
        If Sys.Sys.DStore.Config.FTP_Active Then
            bSuccess = False
        ElseIf Sys.Sys.DStore.Config.Backup_Path = "" Then
            bSuccess = False
        Else
            Try
                If lblWait IsNot Nothing And bShowWait Then
                    lblWait.Visibility = Visibility.Visible
                    Panel.SetZIndex(lblWait, 1000)
                    lblWait.Content = GB.I(10397)

                    Dim jAction As Action = Sub()
                                                lblWait.UpdateLayout()
                                            End Sub
                    ' Invoking at Render priority on the application dispatcher gives the label a
                    ' chance to be laid out and shown before Backup_Game blocks this thread.
                    Sys.Sys.AppDispatcher.Invoke(jAction, System.Windows.Threading.DispatcherPriority.Render)
                End If
            Catch ex As Exception
                ' A failure while showing the label is only logged; the backup still runs.
                Log.Log_Exception(ex, GB.I(10476))
            End Try

            If bShowWait Then Mouse.OverrideCursor = Cursors.Wait
            ' Runs on the caller's thread, so the window stays unresponsive until the backup
            ' returns.
            bSuccess = Backup.Backup.Backup_Game(sFile, bBackupOption)
            If lblWait IsNot Nothing And bShowWait Then
                lblWait.Visibility = Visibility.Hidden
                Panel.SetZIndex(lblWait, 0)
            End If
            Log.Log(GB.I(10525))
            If bShowWait Then Mouse.OverrideCursor = Nothing
        End If
        Return bSuccess
    End Function

    ''' <summary>
    ''' Run_Backup on a worker task: the same checks and the same wait label, but Backup_Game runs off the window's
    ''' thread; the label and the wait cursor are cleared on the window's dispatcher when it ended. The task
    ''' gives Backup_Game's result. sFile is the backup name handed to Backup_Game (the name it picks is not
    ''' given back, as the caller has gone on by then).
    ''' </summary>
    Public Function Backup_Async(Optional sFile As String = "", Optional bShowWait As Boolean = True, Optional bBackupOption As Boolean = True, Optional lblWait As Label = Nothing) As Task(Of Boolean)
        Log.Log(GB.I(10352))
        ' Same refusal as Run_Backup, given back as an already completed task of False.
        If Sys.Sys.DStore.Config.FTP_Active OrElse Sys.Sys.DStore.Config.Backup_Path = "" Then
            Return Task.FromResult(False)
        End If
        Try
            If lblWait IsNot Nothing And bShowWait Then
                lblWait.Visibility = Visibility.Visible
                Panel.SetZIndex(lblWait, 1000)
                lblWait.Content = GB.I(10397)
            End If
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(10476))
        End Try
        If bShowWait Then Mouse.OverrideCursor = Cursors.Wait

        ' Captured on the calling thread before Task.Run, because CurrentDispatcher inside the
        ' worker would belong to the worker thread instead.
        Dim oDispatcher As Dispatcher = Dispatcher.CurrentDispatcher
        Return Task.Run(Function()
                            Dim bSuccess As Boolean = False
                            Try
                                ' An exception is logged and the task's result stays False.
                                bSuccess = Backup.Backup.Backup_Game(sFile, bBackupOption)
                            Catch ex As Exception
                                Log.Log_Exception(ex, GB.I(10476))
                            Finally
                                ' BeginInvoke only posts the reset, so the task may complete and
                                ' log before the label is actually hidden.
                                oDispatcher.BeginInvoke(Sub()
                                                            If lblWait IsNot Nothing And bShowWait Then
                                                                lblWait.Visibility = Visibility.Hidden
                                                                Panel.SetZIndex(lblWait, 0)
                                                            End If
                                                            If bShowWait Then Mouse.OverrideCursor = Nothing
                                                        End Sub)
                            End Try
                            Log.Log(GB.I(10525))
                            Return bSuccess
                        End Function)
    End Function
End Module
End Namespace
