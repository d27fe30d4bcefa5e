Imports System.IO

''' <summary>
''' The tool's log: one text file a day in the Log folder beside the program. Warnings and errors also go to the
''' tool's window (Sys.ReportError).
''' </summary>
Public Module Log

    Public Enum eTyp
        Information
        Warning
        [Error]
        Exclamation
        General
        Admin_Console
        INFO
        Log
    End Enum

    Private ReadOnly m_Lock As New Object

    Public Sub Log(Text As Object, Optional Typ As eTyp = eTyp.Information, Optional Source As String = "", Optional Detailed As Boolean = False)
        Dim Line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & Typ.ToString() & vbTab & CStr(Text)
        If Source <> "" Then Line &= vbTab & Source
        Try
            Dim Folder As String = Sys.Sys.Pfad_Program & "Log"
            SyncLock m_Lock
                Directory.CreateDirectory(Folder)
                File.AppendAllText(Path.Combine(Folder, "EAH_" & Now.ToString("yyyyMMdd") & ".log"), Line & Environment.NewLine)
            End SyncLock
        Catch ex As Exception
            Diagnostics.Trace.TraceError(Line)
        End Try
        If Typ = eTyp.Warning OrElse Typ = eTyp.Error Then Sys.Sys.ReportError(Typ, CStr(Text))
    End Sub

    Public Sub Log_Exception(ex As Exception, Optional Text As Object = "", Optional Source As String = "")
        Log(CStr(Text) & " " & ex.ToString(), eTyp.Error, Source)
    End Sub

End Module
