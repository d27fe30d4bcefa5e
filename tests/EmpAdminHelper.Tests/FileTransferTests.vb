Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports DSharpPlus
Imports EmpAdminHelper.Sys
Imports WELLEVAN
Imports Xunit

''' <summary>Sys.FTransfer's player and game files (local game, and FTP without a host), Copy_File, Sys.Discord's channels and filters.</summary>
<Collection("Store")>
Public Class FileTransferTests
    Inherits TempStore

    ''' <summary>
    ''' Ends with a separator because the paths are built by joining strings, as in Game &amp;
    ''' "Saves" and Players &amp; "42.bin".
    ''' </summary>
    Private ReadOnly Game As String = Path.Combine(Folder, "Game") & Path.DirectorySeparatorChar
    Private ReadOnly Players As String

    ''' <summary>
    ''' Sys.DStore and LastException_Col are shared, so each test installs a new DataStore that
    ''' points at the local Game folder. A default dedicated.yaml is written there before
    ''' Sys.Pfad_Player is read. The error list is cleared under its own lock.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Game)
        Sys.DStore = New DataStore
        Sys.DStore.Config.Game_Path = Game
        Sys.DStore.Config.Dedicated = "dedicated.yaml"
        DedicatedYamlData.Serialize(Game & "dedicated.yaml", New DedicatedYamlData())
        Players = Sys.Pfad_Player
        Directory.CreateDirectory(Players)
        SyncLock Sys.LastException_Col
            Sys.LastException_Col.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Takes the collected error texts and clears them under the same lock, so each call returns
    ''' only what came in since the last one.
    ''' </summary>
    Private Function Warnings() As List(Of String)
        SyncLock Sys.LastException_Col
            Dim l = Sys.LastException_Col.Select(Function(x) x.Text).ToList()
            Sys.LastException_Col.Clear()
            Return l
        End SyncLock
    End Function

    <Fact>
    Public Sub PlayerFile_Local_DownloadSaveRestoreUploadDelete()
        Assert.StartsWith(Game & "Saves", Players)
        ' 420.bin checks that the file actions for 42 never touch a file whose name merely begins
        ' with 42.
        File.WriteAllText(Players & "42.bin", "before")
        File.WriteAllText(Players & "420.bin", "other")
        Dim T As New clsFTransfer

        ' Local game: the file is already where the callers read it.
        Assert.True(T.Download_Player(42, False, True))
        ' SavePlayer keeps a copy, so the "edited" file that is uploaded is replaced with "before"
        ' by LoadSavedPlayer.
        Assert.True(T.SavePlayer(42))
        File.WriteAllText(Players & "42.bin", "edited")
        Assert.True(T.Upload_Player(42, True))
        Assert.True(T.LoadSavedPlayer(42))
        Assert.Equal("before", File.ReadAllText(Players & "42.bin"))

        ' Download with Save keeps the current state for LoadSavedPlayer.
        File.WriteAllText(Players & "42.bin", "warped")
        ' The second argument True makes the download keep a copy, so "broken" is replaced with
        ' "warped".
        Assert.True(T.Download_Player(42, True, False))
        File.WriteAllText(Players & "42.bin", "broken")
        Assert.True(T.LoadSavedPlayer(42))
        Assert.Equal("warped", File.ReadAllText(Players & "42.bin"))

        Assert.True(T.Delete_Player(42, False))
        Assert.False(File.Exists(Players & "42.bin"))
        Assert.Equal("other", File.ReadAllText(Players & "420.bin"))
        Assert.True(T.Download_AllPlayer(False))
        Assert.Empty(Warnings())
    End Sub

    <Fact>
    Public Sub Failures_KeptUntilHandleFehler_UnlessReportedNow()
        Dim T As New clsFTransfer
        ' With the last argument False, failures are only collected. HandleFehler reports them
        ' together as one warning and then forgets them, so a second call reports nothing.
        Assert.False(T.Download_Player(7, False, False))
        Assert.False(T.Upload_Player(8, False))
        Assert.Empty(Warnings())
        T.HandleFehler()
        Dim w = Warnings().Single()
        Assert.Contains("Download player 7", w)
        Assert.Contains("Upload player 8", w)
        T.HandleFehler()
        Assert.Empty(Warnings())

        ' With True the download reports its failure at once, and LoadSavedPlayer does the same,
        ' which makes two warnings.
        Assert.False(T.Download_Player(7, True, True))
        Assert.False(T.LoadSavedPlayer(7))
        Assert.Equal(2, Warnings().Count)
    End Sub

    <Fact>
    Public Sub GameYaml_Local_UploadNeedsTheFile()
        Dim T As New clsFTransfer
        ' dedicated.yaml exists because the constructor wrote it. GameOptions.yaml is missing
        ' until the next step writes it.
        Assert.True(T.Upload_DedicatedYaml(True))
        Assert.False(T.Upload_GameOptions(True))
        File.WriteAllText(Game & "GameOptions.yaml", "x")
        Assert.True(T.Upload_GameOptions(True))
    End Sub

    <Fact>
    Public Sub Ftp_NoHost_FailsAfterTheRetries()
        ' Binding to port 0 gets a free port, and stopping the listener leaves nothing there, so
        ' every connection is refused. A timeout of 2 and one retry keep the loop short.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        With Sys.DStore.Config
            .FTP_Active = True : .Server_IP = "127.0.0.1" : .FTP_Port = Port : .FTP_Old = True
            .FTP_Benutzer = "u" : .FTP_PW = "p"
            .FTP_Timeout = 2 : .FTP_Retry = 1
        End With
        File.WriteAllText(Players & "42.bin", "local")
        Dim T As New clsFTransfer
        For Each Typ In {eFtpDataConnectionType.Passive, eFtpDataConnectionType.SFTP}
            Sys.DStore.Config.FtpConType = Typ
            Assert.False(T.Download_Player(42, False, False))
            Assert.False(T.Upload_Player(42, False))
            Assert.False(T.Delete_Player(42, False))
        Next
        ' The failed download and delete leave the local file as it was. HandleFehler folds all
        ' six failures into one warning.
        Assert.Equal("local", File.ReadAllText(Players & "42.bin"))
        T.HandleFehler()
        Assert.Single(Warnings())
    End Sub

    <Fact>
    Public Sub CopyFile_KeepsABackup_BeforeOverwriting()
        File.WriteAllText(Game & "a.yaml", "old")
        ' Copying a file onto itself with True first keeps the old content in a.yaml_<suffix>.bak.
        Assert.True(FileCopyHelper.Copy_File(Game, Game, "a.yaml", True, ""))
        Dim Bak = Directory.GetFiles(Game, "a.yaml_*.bak").Single()
        Assert.Equal("old", File.ReadAllText(Bak))

        Dim Other = Path.Combine(Folder, "Other") & Path.DirectorySeparatorChar
        ' The Other folder does not exist yet, and the copy still succeeds under the new name
        ' b.yaml. A missing source gives False.
        Assert.True(FileCopyHelper.Copy_File(Game, Other, "a.yaml", False, "b.yaml"))
        Assert.Equal("old", File.ReadAllText(Other & "b.yaml"))
        Assert.False(FileCopyHelper.Copy_File(Game, Other, "missing.yaml", True, ""))
    End Sub

    Private Shared Function Line(Text As String, Optional Reciever As eChatReciever = eChatReciever.Global,
                                 Optional Type As eChat_Type = eChat_Type.Normal) As clsChat
        ' The sender Ann of faction FA appears in each post as "[FA] Ann: text".
        Return New clsChat With {.Text = Text, .Name = "Ann", .Faction = "FA", .Reciever = Reciever, .Type = Type}
    End Function

    <Fact>
    Public Sub Discord_PostsToTheChannel_WhenConnected()
        ' The posted record lives beyond each client, so it is cleared before the channels are
        ' counted.
        DiscordClient.ClearPosted()
        With Sys.DStore.Config
            .Discord_Token = "t" : .Discord_Public_Channel = 11 : .Discord_Admin_Channel = 22
        End With
        Dim D As New clsDiscord
        ' Messages before Connect and after DeInit are not posted. With True the server chat goes
        ' to the admin channel 22 as "EAH: disk full".
        D.ChatMessage(Line("early"), False)
        D.Connect()
        D.ChatMessage(Line("hello"), False)
        D.ChatMessage(clsChat.Create_ServerChat("disk full", eChatReciever.MOD, "EAH"), True)
        D.DeInit()
        D.ChatMessage(Line("late"), False)
        Assert.Equal({"[FA] Ann: hello"}, DiscordClient.Posted(11))
        Assert.Equal({"EAH: disk full"}, DiscordClient.Posted(22))

        ' With no token Connect does not connect, so the public channel still holds only "hello".
        Sys.DStore.Config.Discord_Token = ""
        D.Connect()
        D.ChatMessage(Line("no token"), False)
        Assert.Single(DiscordClient.Posted(11))
    End Sub

    <Fact>
    Public Sub Discord_Filters()
        DiscordClient.ClearPosted()
        With Sys.DStore.Config
            .Discord_Token = "t" : .Discord_Public_Channel = 11 : .Discord_Admin_Channel = 22
            ' The prefixes are split at ";" and trimmed to "/" and "!cb". In the public channel
            ' every line is dropped: the prefixed ones, the faction and alliance chat, and the
            ' server chat. The admin channel drops the prefixed lines and, under the flag, the
            ' faction chat, but it keeps the alliance and server lines.
            .DiscordIgnoreChatStartingWith = "/; !cb" : .DiscordAdminChannelIgnoreFactionChat = True
        End With
        Dim D As New clsDiscord
        D.Connect()
        For Each Admin In {False, True}
            D.ChatMessage(Line("/help"), Admin)
            D.ChatMessage(Line("!cb home"), Admin)
            D.ChatMessage(Line("faction", eChatReciever.Faction), Admin)
            D.ChatMessage(Line("ally", eChatReciever.Alliance), Admin)
            D.ChatMessage(Line("auto", Type:=eChat_Type.Server), Admin)
        Next
        Assert.Empty(DiscordClient.Posted(11))
        Assert.Equal({"[FA] Ann: ally", "[FA] Ann: auto"}, DiscordClient.Posted(22))

        ' SendAutoChatToDiscord lets server chat reach the public channel. With the faction flag
        ' cleared, faction chat reaches the admin channel.
        Sys.DStore.Config.SendAutoChatToDiscord = True
        Sys.DStore.Config.DiscordAdminChannelIgnoreFactionChat = False
        D.ChatMessage(Line("auto", Type:=eChat_Type.Server), False)
        D.ChatMessage(Line("faction", eChatReciever.Faction), True)
        Assert.Equal({"[FA] Ann: auto"}, DiscordClient.Posted(11))
        Assert.Equal("[FA] Ann: faction", DiscordClient.Posted(22).Last())
        D.DeInit()
    End Sub
End Class
