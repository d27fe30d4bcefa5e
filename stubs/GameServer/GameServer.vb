' Stand-in for the game's dedicated server: start/stop and its telnet-style console on 127.0.0.1.
' The server-side mod port lives in ModPort.vb (the same Partial Class).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports EmpAdminHelper
Imports Out = EmpAdminHelper.Telnet_Ergebnis_Extraction

''' <summary>
''' The stand-in server. Start opens the console and the mod port on 127.0.0.1 (port 0 picks a free one, see
''' TelnetListenPort / ModListenPort). The console asks for the password, then takes the command words of 001's
''' Telnet (one command a line), changes State and answers with the output lines 001's Telnet_Ergebnis_Extraction
''' reads. The Console* methods write player events to every logged-in console.
''' </summary>
Partial Public Class GameServer
    Implements IDisposable

    ''' <summary>What the server holds; set it, or load it with ServerState.Load, before or after Start.</summary>
    Public Property State As New ServerState
    ''' <summary>The port the console listens on (the one chosen when Start was given 0).</summary>
    Public ReadOnly Property TelnetListenPort As Integer
    Public ReadOnly Property Password As String

    Private m_TelnetListener As TcpListener
    ''' <summary>Every console connection; those logged in also have a writer in m_Consoles. Writes go under this lock.</summary>
    Private ReadOnly m_ConsoleClients As New List(Of TcpClient)
    Private ReadOnly m_Consoles As New List(Of StreamWriter)

    ''' <summary>Implemented in ModPort.vb: opens the mod port on 127.0.0.1.</summary>
    Partial Private Sub StartModPort(Port As Integer)
    End Sub
    ''' <summary>Implemented in ModPort.vb: closes the mod port.</summary>
    Partial Private Sub StopModPort()
    End Sub

    Public Sub Start(TelnetPort As Integer, ModPort As Integer, Password As String)
        _Password = Password
        m_TelnetListener = New TcpListener(IPAddress.Loopback, TelnetPort)
        m_TelnetListener.Start()
        _TelnetListenPort = CType(m_TelnetListener.LocalEndpoint, IPEndPoint).Port
        Dim Listener = m_TelnetListener
        Call New Thread(Sub() AcceptConsoles(Listener)) With {.IsBackground = True, .Name = "GameServer console"}.Start()
        StartModPort(ModPort)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_TelnetListener IsNot Nothing Then m_TelnetListener.Stop()
        m_TelnetListener = Nothing
        SyncLock m_Consoles
            For Each Client In m_ConsoleClients
                Client.Close()
            Next
            m_ConsoleClients.Clear()
            m_Consoles.Clear()
        End SyncLock
        StopModPort()
    End Sub

#Region "Console"
    Private Sub AcceptConsoles(Listener As TcpListener)
        Try
            Do
                Dim Client = Listener.AcceptTcpClient()
                SyncLock m_Consoles
                    m_ConsoleClients.Add(Client)
                End SyncLock
                Call New Thread(Sub() ServeConsole(Client)) With {.IsBackground = True, .Name = "GameServer console client"}.Start()
            Loop
        Catch ex As Exception
            ' Listener stopped (Dispose).
        End Try
    End Sub

    Private Sub ServeConsole(Client As TcpClient)
        Dim Writer As StreamWriter = Nothing
        Try
            Dim Stream = Client.GetStream()
            Dim Reader As New StreamReader(Stream, New UTF8Encoding(False))
            Writer = New StreamWriter(Stream, New UTF8Encoding(False)) With {.AutoFlush = True, .NewLine = vbCrLf}
            SyncLock m_Consoles
                Writer.WriteLine(Telnet.Password_Prompt)
            End SyncLock
            If Reader.ReadLine() <> Password Then
                SyncLock m_Consoles
                    Writer.WriteLine(Telnet.Login_Failed)
                End SyncLock
                Exit Try
            End If
            SyncLock m_Consoles
                Writer.WriteLine(Telnet.Login_Ok)
                m_Consoles.Add(Writer)
            End SyncLock
            Do
                Dim Line = Reader.ReadLine()
                If Line Is Nothing Then Exit Do
                Dim Answer = Execute(Line)
                SyncLock m_Consoles
                    For Each AnswerLine In Answer
                        Writer.WriteLine(AnswerLine)
                    Next
                End SyncLock
            Loop
        Catch ex As Exception
            ' Connection closed.
        Finally
            SyncLock m_Consoles
                If Writer IsNot Nothing Then m_Consoles.Remove(Writer)
                m_ConsoleClients.Remove(Client)
            End SyncLock
            Client.Close()
        End Try
    End Sub

    ''' <summary>Writes a line to every logged-in console.</summary>
    Public Sub ConsoleLine(Text As String)
        SyncLock m_Consoles
            For Each Writer In m_Consoles
                Try
                    Writer.WriteLine(Text)
                Catch ex As Exception
                End Try
            Next
        End SyncLock
    End Sub

    ''' <summary>Waits until a tool has logged in at the console; False after Seconds.</summary>
    Public Function WaitForConsole(Optional Seconds As Integer = 5) As Boolean
        Dim Until = Now.AddSeconds(Seconds)
        Do
            SyncLock m_Consoles
                If m_Consoles.Count > 0 Then Return True
            End SyncLock
            If Now > Until Then Return False
            Thread.Sleep(20)
        Loop
    End Function

    ''' <summary>The player logs in (Online set) and the consoles are told.</summary>
    Public Sub ConsoleLogin(Player As GsPlayer)
        SyncLock State.SyncRoot
            Player.Online = True
        End SyncLock
        ConsoleLine(Out.Out_Login & " " & Player.SteamID & " " & Telnet.Quote(Player.Name))
    End Sub

    ''' <summary>The player logs out (Online cleared) and the consoles are told.</summary>
    Public Sub ConsoleLogout(Player As GsPlayer)
        SyncLock State.SyncRoot
            Player.Online = False
        End SyncLock
        ConsoleLine(LogoutLine(Player))
    End Sub

    ''' <summary>The player leaves his playfield for another one, and the consoles are told both.</summary>
    Public Sub ConsoleChangePlayfield(Player As GsPlayer, Playfield As String)
        Dim Old As String
        SyncLock State.SyncRoot
            Old = Player.Playfield
            Player.Playfield = Playfield
        End SyncLock
        If Not String.IsNullOrEmpty(Old) Then ConsoleLine(Out.Out_LeavePlayfield & " " & Player.SteamID & " " & Telnet.Quote(Old))
        ConsoleLine(Out.Out_EnterPlayfield & " " & Player.SteamID & " " & Telnet.Quote(Playfield))
    End Sub

    Private Shared Function LogoutLine(Player As GsPlayer) As String
        Return Out.Out_Logout & " " & Player.SteamID & " " & Telnet.Quote(Player.Name)
    End Function

    ''' <summary>Runs one command line against State; returns the lines for the console that sent it.</summary>
    Private Function Execute(Line As String) As List(Of String)
        Dim Answer As New List(Of String)
        Dim Events As New List(Of String)
        Dim Args = Telnet_Ergebnis_Extraction.SplitArgs(Line)
        If Args.Count = 0 Then Return Answer

        SyncLock State.SyncRoot
            State.Commands.Add(Line)
            Dim Arg = Function(i As Integer) If(i < Args.Count, Args(i), "")
            Dim Kick = Sub(P As GsPlayer)
                           If P IsNot Nothing AndAlso P.Online Then
                               P.Online = False
                               Events.Add(LogoutLine(P))
                           End If
                       End Sub

            Select Case Args(0).ToLowerInvariant()
                Case Telnet.CMD_Players
                    Dim Online = State.Players.Where(Function(p) p.Online).ToList()
                    Answer.Add(Out.Out_OnlinePlayers & " " & Online.Count)
                    For Each P In Online
                        Answer.Add(Out.Out_Player & " " & P.SteamID & " " & P.EntityId & " " & Telnet.Quote(P.Name) & " " & Telnet.Quote(P.Playfield))
                    Next

                Case Telnet.CMD_Processes
                    ' One process per loaded playfield; a name listed twice runs twice.
                    Answer.Add(Out.Out_Processes & " " & State.Playfields.Count)
                    For i = 0 To State.Playfields.Count - 1
                        Answer.Add(Out.Out_Process & " " & (1000 + i) & " " & Telnet.Quote(State.Playfields(i)) & " 100000")
                    Next

                Case Telnet.CMD_Say
                    Dim Chat As New GsChatLine With {.Target = "all", .Recipient = "", .Prio = Arg(2), .Sender = Arg(3), .Text = Arg(4)}
                    If Arg(1).StartsWith(Telnet.Say_Faction) Then
                        Chat.Target = "faction"
                        Chat.Recipient = Arg(1).Substring(Telnet.Say_Faction.Length)
                    ElseIf Arg(1).StartsWith(Telnet.Say_Player) Then
                        Chat.Target = "player"
                        Chat.Recipient = Arg(1).Substring(Telnet.Say_Player.Length)
                    End If
                    State.Chat.Add(Chat)

                Case Telnet.CMD_Kick
                    State.Kicked.Add(Arg(1))
                    Kick(State.Players.FirstOrDefault(Function(p) p.SteamID = Arg(1)))

                Case Telnet.CMD_KickAll
                    For Each P In State.Players.Where(Function(x) x.Online).ToList()
                        State.Kicked.Add(P.SteamID)
                        Kick(P)
                    Next

                Case Telnet.CMD_Ban
                    State.Banned.Add(Arg(1))
                    Kick(State.Players.FirstOrDefault(Function(p) p.SteamID = Arg(1)))

                Case Telnet.CMD_UnBan
                    State.Banned.Remove(Arg(1))

                Case Telnet.CMD_Mute
                    State.Muted.Add(Arg(1))

                Case Telnet.CMD_UnMute
                    State.Muted.Remove(Arg(1))

                Case Telnet.CMD_Role
                    Dim P = State.Players.FirstOrDefault(Function(x) x.SteamID = Arg(1))
                    If P IsNot Nothing Then P.Role = Arg(2)

                Case Telnet.CMD_Faction
                    Dim F = State.Factions.FirstOrDefault(Function(x) x.Abbrev = Arg(2))
                    Dim P = State.Players.FirstOrDefault(Function(x) x.EntityId.ToString() = Arg(3))
                    If F IsNot Nothing AndAlso P IsNot Nothing Then
                        Select Case Arg(1)
                            Case eFactionChange.Allow.ToString() : P.FactionId = F.Id
                            Case eFactionChange.Remove_from.ToString() : If P.FactionId = F.Id Then P.FactionId = 0
                            Case eFactionChange.Delete_Faction.ToString()
                                State.Factions.Remove(F)
                                For Each Member In State.Players.Where(Function(x) x.FactionId = F.Id)
                                    Member.FactionId = 0
                                Next
                        End Select
                    End If

                Case Telnet.CMD_StructureFaction
                    Dim F = State.Factions.FirstOrDefault(Function(x) x.Abbrev = Arg(1))
                    Dim S = State.Structures.FirstOrDefault(Function(x) x.Id.ToString() = Arg(2))
                    If S IsNot Nothing Then
                        S.FactionId = If(F IsNot Nothing, F.Id, CInt(Val(Arg(1))))
                        S.OwnerId = 0
                    End If

                Case Telnet.CMD_StructurePrivate
                    Dim S = State.Structures.FirstOrDefault(Function(x) x.Id.ToString() = Arg(2))
                    If S IsNot Nothing Then S.OwnerId = CInt(Val(Arg(1)))

                Case Telnet.CMD_Unload
                    State.Playfields.Remove(Arg(1))

                Case Else
                    Answer.Add("Unknown command: " & Args(0))
            End Select
        End SyncLock

        For Each EventLine In Events
            ConsoleLine(EventLine)
        Next
        Return Answer
    End Function

#End Region
End Class
