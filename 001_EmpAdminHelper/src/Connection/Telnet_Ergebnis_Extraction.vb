''' <summary>
''' Reads the lines of the server console (SetErgebnis, one line or several) and raises what they tell: players
''' online and where, the online count, a playfield running twice, a warp at login, and a restart when the console
''' floods. The server console creates one at BeforeConnect unless Direct_Connect is set.
''' </summary>
Public Class Telnet_Ergebnis_Extraction

#Region "The console's output lines"
    ' Values that may hold blanks are written in single quotes, a quote inside doubled (Telnet.Quote).

    ''' <summary>"Online players: &lt;n&gt;", the answer to Telnet.CMD_Players; n Out_Player lines follow.</summary>
    Public Const Out_OnlinePlayers As String = "Online players:"
    ''' <summary>"Player: &lt;steam id&gt; &lt;entity id&gt; '&lt;name&gt;' '&lt;playfield&gt;'"</summary>
    Public Const Out_Player As String = "Player:"
    ''' <summary>"Login: &lt;steam id&gt; '&lt;name&gt;'"</summary>
    Public Const Out_Login As String = "Login:"
    ''' <summary>"Logout: &lt;steam id&gt; '&lt;name&gt;'"</summary>
    Public Const Out_Logout As String = "Logout:"
    ''' <summary>"Enter playfield: &lt;steam id&gt; '&lt;playfield&gt;'"</summary>
    Public Const Out_EnterPlayfield As String = "Enter playfield:"
    ''' <summary>"Leave playfield: &lt;steam id&gt; '&lt;playfield&gt;'"</summary>
    Public Const Out_LeavePlayfield As String = "Leave playfield:"
    ''' <summary>"Playfield processes: &lt;n&gt;", the answer to Telnet.CMD_Processes; n Out_Process lines follow.</summary>
    Public Const Out_Processes As String = "Playfield processes:"
    ''' <summary>"Process: &lt;process id&gt; '&lt;playfield&gt;' &lt;memory&gt;"</summary>
    Public Const Out_Process As String = "Process:"
#End Region

    ''' <summary>The number of online players the server gave.</summary>
    Public Event SetOnlinePlayers(OnlineCount As Integer)
    ''' <summary>
    ''' A player's state: Playfield "" keeps the known one; OnlineCount is the count of the list the line belongs to,
    ''' else 0; tempPlayerName is the name the server gave ("" when the line has none).
    ''' </summary>
    Public Event SetPlayer(SteamID As Long, Online As Boolean, Playfield As String,
                           LogAction As ePlayfieldLogAction, OnlineCount As Integer, tempPlayerName As String)
    ''' <summary>A known player logged in while ActivateEmergencyWarp and ActivateEmergencyWarpOnLogin are set.</summary>
    Public Event EmergencyWarp(Player As clsPlayer)
    ''' <summary>The console repeated one line Telnet_Flood_Amount times while TelnetFloodRestart is set; raised once until ClearTelnetFlood.</summary>
    Public Event ServerRestart(Message As String)
    ''' <summary>After a process list: the first playfield that runs in more than one process, or "" when none does.</summary>
    Public Event SetDuplicate_Process(Process As String)

    Private m_PlayersLeft As Integer
    Private m_OnlineCount As Integer
    Private ReadOnly m_ListedPlayers As New HashSet(Of Long)

    Private m_ProcessesLeft As Integer
    Private ReadOnly m_ProcessPlayfields As New List(Of String)

    Private m_LastLine As String
    Private m_Repeats As Integer
    Private m_FloodReported As Boolean

    ''' <summary>Forgets the flood count, so a flood is reported again (at each new connection).</summary>
    Public Sub ClearTelnetFlood()
        m_LastLine = Nothing
        m_Repeats = 0
        m_FloodReported = False
    End Sub

    ''' <summary>Takes what the console wrote: one line or several.</summary>
    Public Sub SetErgebnis(Data As String)
        If Data Is Nothing Then Exit Sub
        For Each Line In Data.Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
            Try
                CheckFlood(Line)
                ReadLine(Trim(Line))
            Catch ex As Exception
                Log.Log_Exception(ex, "Telnet output: " & Line)
            End Try
        Next
    End Sub

    Private Sub CheckFlood(Line As String)
        If Line = m_LastLine Then
            m_Repeats += 1
        Else
            m_LastLine = Line
            m_Repeats = 1
        End If
        Dim Config = Sys.Sys.DStore.Config
        If Config.Telnet_Flood_Amount > 0 AndAlso m_Repeats >= Config.Telnet_Flood_Amount AndAlso Not m_FloodReported Then
            m_FloodReported = True
            Log.Log("Telnet flood: " & m_Repeats & " x " & Line, Log.eTyp.Warning)
            If Config.TelnetFloodRestart Then RaiseEvent ServerRestart("Telnet flood: " & Line)
        End If
    End Sub

    Private Sub ReadLine(Line As String)
        Dim Args As List(Of String)
        Dim SteamID As Long

        If Line.StartsWith(Out_OnlinePlayers) Then
            m_OnlineCount = CInt(Val(Line.Substring(Out_OnlinePlayers.Length)))
            m_PlayersLeft = m_OnlineCount
            m_ListedPlayers.Clear()
            RaiseEvent SetOnlinePlayers(m_OnlineCount)
            If m_PlayersLeft = 0 Then SetUnlistedOffline()

        ElseIf Line.StartsWith(Out_Player) Then
            Args = SplitArgs(Line.Substring(Out_Player.Length))
            If Args.Count < 4 OrElse Not Long.TryParse(Args(0), SteamID) Then Exit Sub
            Dim InList = m_PlayersLeft > 0
            Set_Player(SteamID, True, Args(3), ePlayfieldLogAction.Refresh, If(InList, m_OnlineCount, 0), Args(2))
            If InList Then
                m_ListedPlayers.Add(SteamID)
                m_PlayersLeft -= 1
                If m_PlayersLeft = 0 Then SetUnlistedOffline()
            End If

        ElseIf Line.StartsWith(Out_Login) Then
            Args = SplitArgs(Line.Substring(Out_Login.Length))
            If Args.Count < 1 OrElse Not Long.TryParse(Args(0), SteamID) Then Exit Sub
            Set_Player(SteamID, True, "", ePlayfieldLogAction.Enter_Server, 0, If(Args.Count > 1, Args(1), ""))
            Dim Config = Sys.Sys.DStore.Config
            If Config.ActivateEmergencyWarp AndAlso Config.ActivateEmergencyWarpOnLogin Then
                Dim Player = Sys.Sys.DStore.Player_Col.Find_SteamID(SteamID)
                If Not Player.IsEmpty Then RaiseEvent EmergencyWarp(Player)
            End If

        ElseIf Line.StartsWith(Out_Logout) Then
            Args = SplitArgs(Line.Substring(Out_Logout.Length))
            If Args.Count < 1 OrElse Not Long.TryParse(Args(0), SteamID) Then Exit Sub
            Set_Player(SteamID, False, "", ePlayfieldLogAction.Leave_Server, 0, If(Args.Count > 1, Args(1), ""))

        ElseIf Line.StartsWith(Out_EnterPlayfield) OrElse Line.StartsWith(Out_LeavePlayfield) Then
            Dim Enter = Line.StartsWith(Out_EnterPlayfield)
            Args = SplitArgs(Line.Substring(If(Enter, Out_EnterPlayfield, Out_LeavePlayfield).Length))
            If Args.Count < 2 OrElse Not Long.TryParse(Args(0), SteamID) Then Exit Sub
            Set_Player(SteamID, True, Args(1), If(Enter, ePlayfieldLogAction.Enter_Playfield, ePlayfieldLogAction.Leave_Playfield), 0, "")

        ElseIf Line.StartsWith(Out_Processes) Then
            m_ProcessesLeft = CInt(Val(Line.Substring(Out_Processes.Length)))
            m_ProcessPlayfields.Clear()
            If m_ProcessesLeft = 0 Then RaiseEvent SetDuplicate_Process("")

        ElseIf Line.StartsWith(Out_Process) AndAlso m_ProcessesLeft > 0 Then
            Args = SplitArgs(Line.Substring(Out_Process.Length))
            m_ProcessPlayfields.Add(If(Args.Count > 1, Args(1), ""))
            m_ProcessesLeft -= 1
            If m_ProcessesLeft = 0 Then
                Dim Duplicate = m_ProcessPlayfields.Where(Function(p) p <> "").GroupBy(Function(p) p).FirstOrDefault(Function(g) g.Count() > 1)
                RaiseEvent SetDuplicate_Process(If(Duplicate Is Nothing, "", Duplicate.Key))
            End If
        End If
    End Sub

    ''' <summary>Writes the changes of a known player that the line tells (PlayerActivity_DataAccess.Add_Changes_s), then raises SetPlayer.</summary>
    Private Sub Set_Player(SteamID As Long, Online As Boolean, Playfield As String, LogAction As ePlayfieldLogAction, OnlineCount As Integer, Name As String)
        Dim P = Sys.Sys.DStore.Player_Col.Find_SteamID(SteamID)
        If Not P.IsEmpty Then PlayerActivity_DataAccess.Add_Changes_s(P, Online, Playfield, Name)
        RaiseEvent SetPlayer(SteamID, Online, Playfield, LogAction, OnlineCount, Name)
    End Sub

    ''' <summary>After a complete player list: the players the tool holds online who are not in it have left.</summary>
    Private Sub SetUnlistedOffline()
        Dim Gone = Sys.Sys.DStore.Player_Col.Where(Function(p) p.Online AndAlso Not m_ListedPlayers.Contains(p.Id)).Select(Function(p) p.Id).ToList()
        For Each SteamID In Gone
            Set_Player(SteamID, False, "", ePlayfieldLogAction.Leave_Server, m_OnlineCount, "")
        Next
    End Sub

    ''' <summary>The blank-separated values of a line; a value in single quotes may hold blanks, a doubled quote is one quote.</summary>
    Public Shared Function SplitArgs(Text As String) As List(Of String)
        Dim Args As New List(Of String)
        Dim i = 0
        Do While i < Text.Length
            If Text(i) = " "c Then
                i += 1
            ElseIf Text(i) = "'"c Then
                Dim Value As New System.Text.StringBuilder
                i += 1
                Do While i < Text.Length
                    If Text(i) = "'"c Then
                        If i + 1 < Text.Length AndAlso Text(i + 1) = "'"c Then
                            Value.Append("'"c)
                            i += 2
                        Else
                            i += 1
                            Exit Do
                        End If
                    Else
                        Value.Append(Text(i))
                        i += 1
                    End If
                Loop
                Args.Add(Value.ToString())
            Else
                Dim Start = i
                Do While i < Text.Length AndAlso Text(i) <> " "c
                    i += 1
                Loop
                Args.Add(Text.Substring(Start, i - Start))
            End If
        Loop
        Return Args
    End Function
End Class
