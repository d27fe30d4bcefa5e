' Collects devlog options and premarked players and structures, then builds the devlog on a worker
' thread. Window_Loaded binds the form to DevLogs and fills the premarked objects and the backup
' list. Create_DevLogs shows a wait overlay and runs DevLogs_Thread in the background. That thread
' fills FileName_DevLogs and ErrorMsg, then always hands control back to the UI thread through
' endprogress. There Progress_EndCall either shows the errors or opens the result dialog with the
' file name.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper

Namespace A
Public Class DevLogCreateWindow

    ''' <summary>
    ''' The window's DataContext, so the options on the form are read and written through it.
    ''' </summary>
    Dim DevLogs As New clsDevlogs()

    ''' <summary>
    ''' Written by the worker thread and read on the UI thread only after the worker has finished;
    ''' Create_DevLogs resets it for each run.
    ''' </summary>
    Dim ErrorMsg As String = ""
    Dim Structures As New clsStructure_Col
    Dim Players As New clsPlayer_Col
    ''' <summary>
    ''' Set by Build_DevLogs on the worker thread and handed to the result dialog.
    ''' </summary>
    Dim FileName_DevLogs As String = ""

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        Me.DataContext = DevLogs

        If Sys.DStore.Config.FTP_Active Then
            Dim B = MsgBox(GB.I(30336), MsgBoxStyle.Exclamation, Title)
        End If

        Fill_PremarkedObjects()
        Fill_Backup()
    End Sub

    Private Sub Fill_Backup()
        Try
            ' With FTP active no local backup list is filled; Window_Loaded has already shown a
            ' warning.
            If Sys.DStore.Config.FTP_Active Then Exit Sub

            If Not IO.Directory.Exists(Sys.DStore.Config.Backup_Path) Then
                Dim B = MsgBox(GB.I(30590), MsgBoxStyle.Exclamation, Title)
                DevLogs.Backup = False
                Exit Sub
            End If

            ' Sorting and then reversing lists the folder names in descending order.
            Dim pDirectories() As String = IO.Directory.GetDirectories(Sys.DStore.Config.Backup_Path)
            Array.Sort(pDirectories)
            Array.Reverse(pDirectories)

            ' This fixed first entry comes before the backup names, so each backup's index in the
            ' combo box is one higher than in pDirectories.
            cmbBackup.Items.Add(GB.I(30663))

            For Each sBackup As String In pDirectories
                Dim nr As Integer = cmbBackup.Items.Add(IO.Path.GetFileName(sBackup))

            Next

        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(30670), "")
        End Try
    End Sub
    Private Sub Fill_PremarkedObjects()
        Try
            Dim Player As clsPlayer
            Dim [Structure] As clsStructure

            Dim Premarked_Objects_Player As String = ""
            Dim Premarked_Objects_Structure As String = ""

            DevLogs.Premarked_Objects_Show = ""

            ' Each player or structure found for a mark goes into Players or Structures, which
            ' Build_DevLogs passes to DevLog, and its name is added to the text shown on the form.
            For Each Marked In Sys.DStore.DevLogMark_Col
                Select Case Marked.Entity
                    Case eEntities.Player
                        Player = Sys.DStore.Player_Col.Find_SteamID(Marked.ID)
                        Players.Add(Player)
                        Premarked_Objects_Player &= Player.Name & GB.I(30715)
                    Case eEntities.Structures
                        [Structure] = Structure_DataAccess.GetEntity_s(Marked.ID)
                        Structures.Add([Structure])
                        Premarked_Objects_Structure &= [Structure].Name & GB.I(30715)
                End Select
            Next
            If Premarked_Objects_Player <> "" Then DevLogs.Premarked_Objects_Show &= GB.I(30720) & Premarked_Objects_Player & Environment.NewLine
            If Premarked_Objects_Structure <> "" Then DevLogs.Premarked_Objects_Show &= GB.I(30737) & Premarked_Objects_Structure


        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(30762), "")
        End Try
    End Sub

    Private Sub btnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        If Sys.DStore.DevLogMark_Col.Count > 0 Then
            If MsgBox(GB.I(30825), MsgBoxStyle.YesNo, Title) = MsgBoxResult.Yes Then
                Sys.DStore.DevLogMark_Col.Clear()
            End If
        End If
        Me.Close()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        ' The returned task is not awaited; Progress_EndCall reports the outcome.
        Dim test = Create_DevLogs()
    End Sub
    Private Delegate Sub ProgressEndCallback()
    Public Function Create_DevLogs() As Task
        ErrorMsg = ""
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        ' Raises the overlay above the other controls while the worker runs; Progress_EndCall
        ' lowers it again.
        Panel.SetZIndex(txtOverlay, 1000)

        Return Task.Factory.StartNew(AddressOf DevLogs_Thread)
    End Function
    Private Sub Build_DevLogs()
        Dim A As DevLog
        A = New DevLog(DevLogs, Structures, Players)
        FileName_DevLogs = A.Create_DevLogs
    End Sub
    Private Sub DevLogs_Thread()
        Try
            Build_DevLogs()
        Catch ex As Exception
            Log.Log_Exception(ex, "Erstellen der DevLogs.", "")
            ErrorMsg &= ex.ToString & Environment.NewLine
        Finally

            ' Runs on success and on failure, so the cursor and overlay are always restored.
            endprogress()
        End Try
    End Sub

    Sub endprogress()
        Try
            Dim asd As New ProgressEndCallback(AddressOf Progress_EndCall)
            ' The worker cannot touch UI elements, so the cleanup is queued on the window's
            ' dispatcher.
            Dim Disp = Me.Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Render, asd)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Progress_EndCall()
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)


        ' If any error was collected, it is shown and the result dialog does not open.
        If ErrorMsg <> "" Then
            Dim B = MsgBox(GB.I(30942) & Environment.NewLine & ErrorMsg, MsgBoxStyle.Exclamation, Title)
            Exit Sub
        End If

        Dim Dlg As New wdSR_Letzten_Bericht_Infos With {.FileName = Me.FileName_DevLogs, .Owner = Me}
        Dim A = Dlg.ShowDialog
    End Sub

End Class
End Namespace
