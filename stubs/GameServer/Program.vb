' Stand-in for the game's dedicated server: its start of its own, so that the tool can be run against it.
Imports System.Threading
Imports Eleon
Imports EmpAdminHelper.Sync

''' <summary>
''' GameServer.exe TelnetPort ModPort Password [StateFile]: starts the stand-in on 127.0.0.1 with the state of the XML
''' file (as ServerState.Save writes it; without one the state is empty) and runs until it is ended (Ctrl+C). Lines typed
''' in its window act as the players: "chat &lt;entity id&gt; &lt;channel&gt; &lt;text&gt;" (a MsgChannel: Global, Faction,
''' Alliance, SinglePlayer) sends a chat line, "connect &lt;entity id&gt;" and "disconnect &lt;entity id&gt;" a player event.
''' </summary>
Module Program
    Private Const Usage As String = "chat <entity id> <Global|Faction|Alliance|SinglePlayer> <text> | connect <entity id> | disconnect <entity id>"

    Function Main(Args As String()) As Integer
        If Args.Length < 3 Then
            Console.Error.WriteLine("GameServer TelnetPort ModPort Password [StateFile]")
            Return 1
        End If
        Dim Server As New GameServer
        If Args.Length > 3 Then Server.State = ServerState.Load(Args(3))
        Server.Start(CInt(Args(0)), CInt(Args(1)), Args(2))
        Console.WriteLine("Console on 127.0.0.1:" & Server.TelnetListenPort & ", mod port on 127.0.0.1:" & Server.ModListenPort)
        Do
            Dim Line = Console.ReadLine()
            If Line Is Nothing Then Thread.Sleep(Timeout.Infinite)
            Dim Words = Line.Split({" "c}, 4, StringSplitOptions.RemoveEmptyEntries)
            Dim Player = If(Words.Length > 1, Server.State.FindPlayer(Words(1)), Nothing)
            Dim Channel As MsgChannel
            If Player Is Nothing Then
                Console.WriteLine("No such player. " & Usage)
            ElseIf Words(0) = "chat" AndAlso Words.Length = 4 AndAlso [Enum].TryParse(Words(2), True, Channel) Then
                Server.SendChat(Player.EntityId, Words(3), Channel)
            ElseIf Words(0) = "connect" Then
                Server.SendPlayerEvent(SCmd.Event_Player_Connected, Player)
            ElseIf Words(0) = "disconnect" Then
                Server.SendPlayerEvent(SCmd.Event_Player_Disconnected, Player)
            Else
                Console.WriteLine(Usage)
            End If
        Loop
    End Function
End Module
