Imports System.IO
Imports System.IO.Compression
Imports System.Windows
Imports EmpAdminHelper

Namespace A
''' <summary>
''' Logs to mail (the main window's button of that name): lists the tool's log files (the Log folder beside the
''' program, newest first) and packs the chosen ones (all when none is chosen) into one zip file in the temp folder,
''' then opens that folder, so the file can be attached to a mail. The tool has no mail settings, so it sends
''' nothing itself.
''' </summary>
Public Class wdSendMailLogs

    Private ReadOnly Property LogFolder As String
        Get
            Return Sys.Pfad_Program & "Log"
        End Get
    End Property

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        If Directory.Exists(LogFolder) Then
            lstLogs.ItemsSource = Directory.GetFiles(LogFolder).Select(Function(f) Path.GetFileName(f)).OrderByDescending(Function(f) f).ToList()
        End If
    End Sub

    Private Sub btnPack_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim Names As List(Of String) = lstLogs.SelectedItems.Cast(Of String)().ToList()
            If Names.Count = 0 AndAlso lstLogs.ItemsSource IsNot Nothing Then Names = lstLogs.ItemsSource.Cast(Of String)().ToList()
            If Names.Count = 0 Then Exit Sub

            Directory.CreateDirectory(Sys.Pfad_Temp)
            Dim ZipName As String = Sys.Pfad_Temp & "EAH_Logs_" & Now.ToString("yyyyMMdd_HHmmss") & ".zip"
            Using Zip As ZipArchive = ZipFile.Open(ZipName, ZipArchiveMode.Create)
                For Each Name As String In Names
                    ' Shared reading, as the tool may be writing today's log.
                    Using Source As New FileStream(Path.Combine(LogFolder, Name), FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
                          Target As Stream = Zip.CreateEntry(Name).Open()
                        Source.CopyTo(Target)
                    End Using
                Next
            End Using

            Process.Start(Sys.Pfad_Temp)
        Catch ex As Exception
            Log.Log_Exception(ex, "wdSendMailLogs", "")
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Title)
        End Try
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Close()
    End Sub

End Class
End Namespace
