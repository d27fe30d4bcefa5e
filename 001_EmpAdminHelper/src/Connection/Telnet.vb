Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' The dedicated server's console over TCP (Sys.Telnet_Con): Connect logs in at Overwrite_Telnet_IP (or, when that
''' is empty, Server_IP) : Telnet_Port with Telnet_PW; afterwards every line the console writes goes to Recieve_Data
''' (on the reading thread), and the methods below send its commands.
''' </summary>
Public Class Telnet

#Region "The console's words"
    ' Every command is one line: the command word, then its arguments separated by blanks. An argument that may
    ' hold blanks is written in single quotes, a quote inside it doubled (Quote).

    ''' <summary>The first line the console writes after accepting the connection; the password follows as one line.</summary>
    Public Const Password_Prompt As String = "Password:"
    ''' <summary>The console's answer to the right password.</summary>
    Public Const Login_Ok As String = "Logged in."
    ''' <summary>The console's answer to a wrong password; it closes the connection then.</summary>
    Public Const Login_Failed As String = "Wrong password."

    ''' <summary>players — the console lists the online players (read by Telnet_Ergebnis_Extraction).</summary>
    Public Const CMD_Players As String = "players"
    ''' <summary>processes — the console lists the processes of the loaded playfields (read by Telnet_Ergebnis_Extraction).</summary>
    Public Const CMD_Processes As String = "processes"
    ''' <summary>say &lt;target&gt; &lt;prio&gt; '&lt;sender&gt;' '&lt;text&gt;' — target: all, f:&lt;faction id&gt; or p:&lt;entity id&gt;; prio: an eIngameMessagePrio name.</summary>
    Public Const CMD_Say As String = "say"
    Public Const Say_All As String = "all"
    Public Const Say_Faction As String = "f:"
    Public Const Say_Player As String = "p:"
    ''' <summary>kick &lt;steam id&gt; '&lt;reason&gt;'</summary>
    Public Const CMD_Kick As String = "kick"
    ''' <summary>kickall '&lt;reason&gt;'</summary>
    Public Const CMD_KickAll As String = "kickall"
    ''' <summary>ban &lt;steam id&gt; '&lt;duration&gt;'</summary>
    Public Const CMD_Ban As String = "ban"
    ''' <summary>unban &lt;steam id&gt;</summary>
    Public Const CMD_UnBan As String = "unban"
    ''' <summary>mute &lt;steam id&gt; '&lt;duration&gt;'</summary>
    Public Const CMD_Mute As String = "mute"
    ''' <summary>unmute &lt;steam id&gt;</summary>
    Public Const CMD_UnMute As String = "unmute"
    ''' <summary>role &lt;steam id&gt; &lt;ePlayerRole name&gt;</summary>
    Public Const CMD_Role As String = "role"
    ''' <summary>faction &lt;eFactionChange name&gt; '&lt;faction abbreviation&gt;' &lt;entity id&gt;</summary>
    Public Const CMD_Faction As String = "faction"
    ''' <summary>sfaction '&lt;faction&gt;' &lt;structure id&gt; '&lt;playfield&gt;'</summary>
    Public Const CMD_StructureFaction As String = "sfaction"
    ''' <summary>sprivate &lt;entity id of the new owner&gt; &lt;structure id&gt; '&lt;playfield&gt;'</summary>
    Public Const CMD_StructurePrivate As String = "sprivate"
    ''' <summary>unload '&lt;playfield&gt;' &lt;mode&gt;</summary>
    Public Const CMD_Unload As String = "unload"

    ''' <summary>How long Connect waits for the connection and each line of the login.</summary>
    Private Const LoginTimeoutSeconds As Integer = 10

    ''' <summary>The text as one argument of a command: in single quotes, a quote inside doubled.</summary>
    Public Shared Function Quote(Text As String) As String
        Return "'" & If(Text, "").Replace("'", "''") & "'"
    End Function
#End Region

    ''' <summary>Raised at the start of each Connect, before the connection is opened.</summary>
    Public Event BeforeConnect()
    ''' <summary>One line the console wrote, raised on the reading thread.</summary>
    Public Event Recieve_Data(Data As String)

    Private ReadOnly m_Lock As New Object
    Private m_Client As TcpClient
    Private m_Writer As StreamWriter
    Private m_ReadThread As Thread

    ''' <summary>True from a successful login until Disconnect or until the server closes the connection.</summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            SyncLock m_Lock
                Return m_Client IsNot Nothing
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Closes an open connection, raises BeforeConnect, then connects and logs in. False (and a warning in the log)
    ''' when the server cannot be reached or refuses the password.
    ''' </summary>
    Public Function Connect() As Boolean
        Disconnect()
        RaiseEvent BeforeConnect()

        Dim Config = Sys.Sys.DStore.Config
        Dim Host As String = If(Trim(Config.Overwrite_Telnet_IP) <> "", Trim(Config.Overwrite_Telnet_IP), Config.Server_IP)
        Dim Client As New TcpClient
        Try
            Dim Connecting = Client.BeginConnect(Host, Config.Telnet_Port, Nothing, Nothing)
            If Not Connecting.AsyncWaitHandle.WaitOne(LoginTimeoutSeconds * 1000) Then Throw New TimeoutException("no answer")
            Client.EndConnect(Connecting)
            Client.ReceiveTimeout = LoginTimeoutSeconds * 1000

            Dim Stream = Client.GetStream()
            Dim Reader As New StreamReader(Stream, New UTF8Encoding(False))
            Dim Writer As New StreamWriter(Stream, New UTF8Encoding(False)) With {.AutoFlush = True, .NewLine = vbCrLf}

            ' Lines before the prompt (a greeting) are skipped.
            Dim Deadline = Now.AddSeconds(LoginTimeoutSeconds)
            Dim Line = Reader.ReadLine()
            Do While Line IsNot Nothing AndAlso Trim(Line) <> Password_Prompt AndAlso Now < Deadline
                Line = Reader.ReadLine()
            Loop
            If Line Is Nothing OrElse Trim(Line) <> Password_Prompt Then Throw New IOException("no password prompt")

            Writer.WriteLine(Config.Telnet_PW)
            Line = Reader.ReadLine()
            If Line Is Nothing OrElse Trim(Line) <> Login_Ok Then
                Client.Close()
                Log.Log("Telnet: " & Host & ":" & Config.Telnet_Port & " refused the password", Log.eTyp.Warning)
                Return False
            End If

            Client.ReceiveTimeout = 0
            Dim ReadThread As New Thread(Sub() ReadLoop(Client, Reader)) With {.IsBackground = True, .Name = "Telnet"}
            SyncLock m_Lock
                m_Client = Client
                m_Writer = Writer
                m_ReadThread = ReadThread
            End SyncLock
            ReadThread.Start()
        Catch ex As Exception
            Client.Close()
            Log.Log("Telnet: no connection to " & Host & ":" & Config.Telnet_Port & " (" & ex.Message & ")", Log.eTyp.Warning)
            Return False
        End Try

        StatusChanged()
        Return True
    End Function

    ''' <summary>Closes the connection; does nothing when none is open.</summary>
    Public Sub Disconnect()
        Dim Client As TcpClient
        Dim ReadThread As Thread
        SyncLock m_Lock
            Client = m_Client
            ReadThread = m_ReadThread
            m_Client = Nothing
            m_Writer = Nothing
            m_ReadThread = Nothing
        End SyncLock
        If Client Is Nothing Then Exit Sub

        CloseClient(Client)
        If ReadThread IsNot Nothing AndAlso ReadThread IsNot Thread.CurrentThread Then ReadThread.Join(2000)
        StatusChanged()
    End Sub

    ''' <summary>Hands each line to Recieve_Data until the connection ends; a connection the server closed counts as disconnected.</summary>
    Private Sub ReadLoop(Client As TcpClient, Reader As StreamReader)
        Try
            Do
                Dim Line = Reader.ReadLine()
                If Line Is Nothing Then Exit Do
                Try
                    RaiseEvent Recieve_Data(Line)
                Catch ex As Exception
                    Log.Log_Exception(ex, "Telnet: handling a received line")
                End Try
            Loop
        Catch ex As Exception
            ' The connection was closed (by Disconnect or by the server).
        End Try

        Dim WasOpen As Boolean
        SyncLock m_Lock
            WasOpen = m_Client Is Client
            If WasOpen Then
                m_Client = Nothing
                m_Writer = Nothing
                m_ReadThread = Nothing
            End If
        End SyncLock
        If WasOpen Then
            CloseClient(Client)
            Log.Log("Telnet: the server closed the connection", Log.eTyp.Information)
            StatusChanged()
        End If
    End Sub

    Private Shared Sub CloseClient(Client As TcpClient)
        Try
            Client.Client.Shutdown(SocketShutdown.Both)
        Catch ex As Exception
        End Try
        Client.Close()
    End Sub

    Private Shared Sub StatusChanged()
        Dim Events = Sys.Sys.IUIEvents
        If Events IsNot Nothing Then Events.UpdateStatusConnection()
    End Sub

    ''' <summary>Sends one console command line; False (and a warning) when not connected or the line could not be written.</summary>
    Public Function Send_Command(Command As String) As Boolean
        SyncLock m_Lock
            If m_Writer IsNot Nothing Then
                Try
                    m_Writer.WriteLine(Command)
                    Return True
                Catch ex As Exception
                    Log.Log("Telnet: command not sent (" & ex.Message & "): " & Command, Log.eTyp.Warning)
                    Return False
                End Try
            End If
        End SyncLock
        Log.Log("Telnet: not connected, command not sent: " & Command, Log.eTyp.Warning)
        Return False
    End Function

    Private Function Send(ParamArray Parts As Object()) As Boolean
        Return Send_Command(String.Join(" ", Parts))
    End Function

    ''' <summary>
    ''' Writes Prefix &amp; Text in the game's chat: to all when Player is Nothing, else to the player's faction when
    ''' ToFaction is set, else to the player alone. Sender is the name the line carries as its sender ("" leaves it
    ''' to the server). The sixth argument is passed False by every caller and its meaning is not visible in the
    ''' code, so it changes nothing.
    ''' </summary>
    Public Function Chat(Player As clsPlayer, Text As String, Optional Sender As String = "", Optional ToFaction As Boolean = False,
                         Optional Prio As eIngameMessagePrio = eIngameMessagePrio.chatMessage, Optional Flag As Boolean = False,
                         Optional Prefix As String = "") As Boolean
        Dim Target As String
        If Player Is Nothing Then
            Target = Say_All
        ElseIf ToFaction Then
            Target = Say_Faction & Player.Faction_ID
        Else
            Target = Say_Player & Player.Private_ID
        End If
        Return Send(CMD_Say, Target, Prio.ToString(), Quote(Sender), Quote(Prefix & Text))
    End Function

    ''' <summary>Kicks the player with this Steam ID.</summary>
    Public Function Kick_Player(ID As Long, Reason As String) As Boolean
        Return Logged(Send(CMD_Kick, ID, Quote(Reason)), ID, ePlayerLog_Type.Kick, Reason)
    End Function

    ''' <summary>Kicks every online player.</summary>
    Public Function Kick_All(Reason As String) As Boolean
        Return Send(CMD_KickAll, Quote(Reason))
    End Function

    ''' <summary>
    ''' Kicks the player, and when he was online waits Config.Kick_WaitSeconds, so the server has written his file
    ''' before the caller works on it.
    ''' </summary>
    Public Function Player_KickAndWait(Player As clsPlayer, Reason As String) As Boolean
        Dim WasOnline = Player.Online
        If Not Kick_Player(Player.ID, Reason) Then Return False
        If WasOnline Then Thread.Sleep(Math.Max(0, Sys.Sys.DStore.Config.Kick_WaitSeconds) * 1000)
        Return True
    End Function

    Public Function UnBan_Player(ID As Long) As Boolean
        Return Logged(Send(CMD_UnBan, ID), ID, ePlayerLog_Type.Info, "Unban")
    End Function

    ''' <summary>Mutes the player with this Steam ID for the duration as the duration dialog gives it.</summary>
    Public Function Mute_Player(ID As Long, Duration As String) As Boolean
        Return Logged(Send(CMD_Mute, ID, Quote(Duration)), ID, ePlayerLog_Type.Info, "Mute " & Duration)
    End Function

    Public Function UnMute_Player(ID As Long) As Boolean
        Return Logged(Send(CMD_UnMute, ID), ID, ePlayerLog_Type.Info, "Unmute")
    End Function

    ''' <summary>A command on a player that was sent goes into the player log (Type, Text); gives Sent back.</summary>
    Private Shared Function Logged(Sent As Boolean, ID As Long, Type As ePlayerLog_Type, Text As String) As Boolean
        If Sent Then Player_Log_DataAccess.Add_s(ID, Type, Text)
        Return Sent
    End Function

    Public Function Change_Player_Role(ID As Long, Role As ePlayerRole) As Boolean
        Return Send(CMD_Role, ID, Role.ToString())
    End Function

    ''' <summary>Changes the faction membership of the online player with this entity id.</summary>
    Public Function Change_Faction_Player(FactionAbrev As String, Private_ID As Integer, Change As eFactionChange) As Boolean
        Return Send(CMD_Faction, Change.ToString(), Quote(FactionAbrev), Private_ID)
    End Function

    ''' <summary>Gives the structure to the faction (as the faction choice gives it).</summary>
    Public Function Change_Faction_Structure(Faction As String, Structure_ID As Long, Playfield As String) As Boolean
        Return Send(CMD_StructureFaction, Quote(Faction), Structure_ID, Quote(Playfield))
    End Function

    ''' <summary>Makes the structure private to the player with this entity id.</summary>
    Public Function Change_Faction_Structure_Private(Private_ID As Integer, Structure_ID As Long, Playfield As String) As Boolean
        Return Send(CMD_StructurePrivate, Private_ID, Structure_ID, Quote(Playfield))
    End Function

    ''' <summary>Unloads the playfield; Mode is passed on as the command gives it (the only caller passes 1).</summary>
    Public Function Unload_Playfield(Playfield As String, Mode As Integer) As Boolean
        Return Send(CMD_Unload, Quote(Playfield), Mode)
    End Function
End Class
