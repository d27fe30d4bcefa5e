Imports System.IO

''' <summary>A process of the game: its id, the playfield it runs ("" while not known) and its memory.</summary>
Public Class clsProzess
    Public Property ID As Integer
    Public Property Name As String = ""
    Public Property Playfield As String = ""
    ''' <summary>Working set in kilobytes.</summary>
    Public Property Memory As Long
    ''' <summary>The share (percent) of the machine's processors the process used since it started.</summary>
    Public Property ProcessorTime As Double
    ''' <summary>The operating system's process (for KillRunningGame); Nothing for one the console listed.</summary>
    Friend Property Process As Process
End Class

''' <summary>
''' The game's processes (Sys.DStore.Prozess_Col). Lock the list itself while reading it. On the machine of the game
''' (no FTP, no remote slave) Check_Active_Prozess reads them from the operating system: the processes whose program
''' lies in the game folder (Config.Game_Path).
''' </summary>
Public Class clsProzess_Col
    Inherits List(Of clsProzess)

    ''' <summary>Reads the game's processes running now; tests put a list of their own here.</summary>
    Public Shared Property Read_Processes As Func(Of List(Of clsProzess)) = AddressOf Read_GameProcesses

    ''' <summary>
    ''' Replaces the list with the game's processes running now; a process already listed keeps its playfield. Does
    ''' nothing when the game runs on another machine.
    ''' </summary>
    Public Sub Check_Active_Prozess()
        If Sys.Sys.DStore.Config.Is_FTP_Or_Remote_Slave_Tool Then Exit Sub
        Dim Found = Read_Processes.Invoke()
        SyncLock Me
            For Each P In Found.Where(Function(x) x.Playfield = "")
                Dim Known = Me.FirstOrDefault(Function(x) x.ID = P.ID)
                If Known IsNot Nothing Then P.Playfield = Known.Playfield
            Next
            Clear()
            AddRange(Found)
        End SyncLock
    End Sub

    ''' <summary>The processes whose program file lies in the game folder.</summary>
    Private Shared Function Read_GameProcesses() As List(Of clsProzess)
        Dim Result As New List(Of clsProzess)
        Dim Folder = Sys.Sys.DStore.Config.Game_Path
        If String.IsNullOrEmpty(Folder) OrElse Not Directory.Exists(Folder) Then Return Result
        Folder = Path.GetFullPath(Sys.Sys.Pfad_GameDat)
        For Each P In Process.GetProcesses()
            Try
                If P.MainModule.FileName.StartsWith(Folder, StringComparison.OrdinalIgnoreCase) Then
                    Result.Add(New clsProzess With {.ID = P.Id, .Name = P.ProcessName, .Memory = P.WorkingSet64 \ 1024, .Process = P,
                        .ProcessorTime = P.TotalProcessorTime.TotalMilliseconds * 100 / Math.Max(1, (Now - P.StartTime).TotalMilliseconds) / Environment.ProcessorCount})
                    Continue For
                End If
            Catch ex As Exception
                ' A process of the system or of another user cannot be read; it is not the game's.
            End Try
            P.Dispose()
        Next
        Return Result
    End Function
End Class
