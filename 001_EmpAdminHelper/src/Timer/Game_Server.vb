Imports System.IO
Imports System.Threading

''' <summary>
''' The game's dedicated server as a whole. Start runs its start script (Config.Dedicated_Cmd_File in the game folder)
''' on this machine; Stop asks its console (Sys.Telnet_Con) to save and to stop; Restart does both, once the server is
''' down. Only one stop or restart runs at a time.
''' </summary>
Public NotInheritable Class Game_Server

    ''' <summary>save — the server writes the save game.</summary>
    Public Const CMD_Save As String = "save"
    ''' <summary>stop — the server ends; its console connection closes.</summary>
    Public Const CMD_Stop As String = "stop"

    ''' <summary>How long a stop may take until the console has closed and the game's processes have ended.</summary>
    Friend Const StopTimeoutSeconds As Integer = 300

    ''' <summary>Starts a program (the start script, a timetable's Run_Shell); tests put their own here, so nothing is started.</summary>
    Public Shared Property Start_Process As Func(Of ProcessStartInfo, Boolean) = AddressOf Process_Start

    ''' <summary>When Start last started the server.</summary>
    Friend Shared LastStart As Date = Date.MinValue

    Private Shared m_Busy As Integer

    Private Sub New()
    End Sub

    Private Shared Function Process_Start(Info As ProcessStartInfo) As Boolean
        Using P = Process.Start(Info)
        End Using
        Return True
    End Function

    ''' <summary>Runs the start script in the game folder; False, with a warning, when there is none or the game runs elsewhere.</summary>
    Public Shared Function Start() As Boolean
        Dim Config = Sys.Sys.DStore.Config
        If Config.Is_FTP_Or_Remote_Slave_Tool Then
            Log.Log("Server start: the game does not run on this machine", Log.eTyp.Warning, "Game_Server")
            Return False
        End If
        Dim Script = Sys.Sys.Pfad_GameDat & Config.Dedicated_Cmd_File
        If String.IsNullOrEmpty(Config.Dedicated_Cmd_File) OrElse Not File.Exists(Script) Then
            Log.Log("Server start: no start script " & Script, Log.eTyp.Warning, "Game_Server")
            Return False
        End If
        Try
            If Not Start_Process.Invoke(New ProcessStartInfo(Script) With {.WorkingDirectory = Sys.Sys.Pfad_GameDat, .UseShellExecute = True}) Then Return False
            LastStart = Now
            Log.Log("Server started: " & Script, Log.eTyp.General, "Game_Server")
            Return True
        Catch ex As Exception
            Log.Log("Server start: " & Script & " (" & ex.Message & ")", Log.eTyp.Warning, "Game_Server")
            Return False
        End Try
    End Function

    ''' <summary>Asks the console to save and to stop (connecting first when needed); False when it cannot be reached.</summary>
    Public Shared Function [Stop]() As Boolean
        Dim Con = Sys.Sys.Telnet_Con
        If Not Con.IsConnected AndAlso Not Con.Connect() Then
            Log.Log("Server stop: the console cannot be reached", Log.eTyp.Warning, "Game_Server")
            Return False
        End If
        Con.Send_Command(CMD_Save)
        If Not Con.Send_Command(CMD_Stop) Then Return False
        Log.Log("Server stop sent", Log.eTyp.General, "Game_Server")
        Return True
    End Function

    ''' <summary>Stops the server and starts it again once it is down, on a worker thread (the task).</summary>
    Public Shared Function Restart(Reason As String) As Task
        Log.Log("Server restart: " & Reason, Log.eTyp.General, "Game_Server")
        Return Task.Run(Sub() Stop_And_Start(Nothing, True))
    End Function

    ''' <summary>
    ''' Runs Up (Nothing: nothing) while the server is still up, stops it, waits until it is down, runs Down (Nothing:
    ''' nothing) and with StartAgain starts it. A server that was down already is only started. False, with a warning,
    ''' when it did not go down or another stop runs.
    ''' </summary>
    Friend Shared Function Stop_And_Start(Down As Action, StartAgain As Boolean, Optional Up As Action = Nothing) As Boolean
        If Interlocked.Exchange(m_Busy, 1) = 1 Then
            Log.Log("Server stop: another stop or restart is running", Log.eTyp.Warning, "Game_Server")
            Return False
        End If
        Try
            If Up IsNot Nothing Then Up()
            Dim Sent = [Stop]()
            If Not WaitForStop(If(Sent, StopTimeoutSeconds, 0)) Then
                Log.Log("Server stop: the server is still running", Log.eTyp.Warning, "Game_Server")
                Return False
            End If
            If Down IsNot Nothing Then Down()
            Return Not StartAgain OrElse Start()
        Catch ex As Exception
            Log.Log_Exception(ex, "Server stop", "Game_Server")
            Return False
        Finally
            Interlocked.Exchange(m_Busy, 0)
        End Try
    End Function

    ''' <summary>Waits (Seconds at most) until the console has closed and no game process runs.</summary>
    Private Shared Function WaitForStop(Seconds As Integer) As Boolean
        Dim Until = Now.AddSeconds(Seconds)
        Do
            If Not Sys.Sys.Telnet_Con.IsConnected AndAlso Not Funktionen.CheckGameRunning() Then Return True
            If Now >= Until Then Return False
            Thread.Sleep(1000)
        Loop
    End Function
End Class
