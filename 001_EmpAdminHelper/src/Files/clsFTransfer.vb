Imports System.IO

''' <summary>
''' Brings the game's files between the game host and the tool (Sys.FTransfer): a player's file, all players' files, the
''' dedicated yaml and GameOptions.yaml; keeps a saved copy of a player's file in the tool and puts it back.
''' A player's files are those in the players folder (Sys.Pfad_Player) whose name without its extension is the player's
''' Steam ID.
''' Without Config.FTP_Active the game's files are on this machine: Pfad_Player and Pfad_GameDat are the game's own folders,
''' so a download or upload has nothing to move and only checks that the file is there.
''' With FTP_Active, Game_Path is the tool's copy of the game folder, and the FTP/FTPS/SFTP login (Server_IP:FTP_Port, as
''' FtpConType says) starts in the game folder on the host: a file's remote path is its path under Game_Path, with "/"
''' between the folders (so Save_Game_Path's players are at "SaveDirectory/Games/GameName/Players/" on the host, the
''' dedicated yaml and GameOptions.yaml at the login folder itself). Each call opens its own connection, tries again
''' FTP_Retry times after a failure and closes it.
''' A failure is logged as a warning at once when the call says so (ReportNow), else kept until HandleFehler.
''' </summary>
Public Class clsFTransfer

    Private ReadOnly m_Fehler As New List(Of String)

    Private Shared ReadOnly Property Config As clsConfig
        Get
            Return Sys.Sys.DStore.Config
        End Get
    End Property

    ''' <summary>The tool's saved copies of player files (SavePlayer, LoadSavedPlayer), beside its stores.</summary>
    Private Shared ReadOnly Property Pfad_SavedPlayer As String
        Get
            Return Path.Combine(BaseDatabaseContext.DataFolder, "Saved_Player") & Path.DirectorySeparatorChar
        End Get
    End Property

#Region "Players"
    ''' <summary>
    ''' Brings the player's file into Pfad_Player (with FTP from the host); with Save a copy is also kept as SavePlayer does,
    ''' so LoadSavedPlayer can put this state back. False when the player has no file or the transfer failed.
    ''' </summary>
    Public Function Download_Player(ID As Long, Save As Boolean, ReportNow As Boolean) As Boolean
        If Not Fetch_Player(ID, ReportNow) Then Return False
        If Save Then Return Copy_PlayerFiles(ID, Sys.Sys.Pfad_Player, Pfad_SavedPlayer, ReportNow)
        Return True
    End Function

    ''' <summary>Brings the player's file from Pfad_Player to the game (with FTP to the host).</summary>
    Public Function Upload_Player(ID As Long, ReportNow As Boolean) As Boolean
        Dim Files = PlayerFiles(Sys.Sys.Pfad_Player, ID)
        If Files.Count = 0 Then Return Fehler(String.Format("Upload player {0}: no file in {1}", ID, Sys.Sys.Pfad_Player), ReportNow)
        If Not Config.FTP_Active Then Return True
        Return Remote(Sub(R)
                          For Each F In Files
                              R.Upload(F, RemotePath(F))
                          Next
                      End Sub, "Upload player " & ID, ReportNow)
    End Function

    ''' <summary>Deletes the player's file in the game (with FTP on the host and its copy in Pfad_Player).</summary>
    Public Function Delete_Player(ID As Long, ReportNow As Boolean) As Boolean
        Try
            If Config.FTP_Active Then
                Dim Folder = Sys.Sys.Pfad_Player
                If Not Remote(Sub(R)
                                  For Each Name In R.List(RemotePath(Folder)).Where(Function(x) IsPlayerFile(x, ID))
                                      R.Delete(RemotePath(Folder & Name))
                                  Next
                              End Sub, "Delete player " & ID, ReportNow) Then Return False
            End If
            For Each F In PlayerFiles(Sys.Sys.Pfad_Player, ID)
                File.Delete(F)
            Next
            Return True
        Catch ex As Exception
            Return Fehler("Delete player " & ID & ": " & ex.Message, ReportNow)
        End Try
    End Function

    ''' <summary>Keeps a copy of the player's current file in the tool (with FTP it is downloaded first).</summary>
    Public Function SavePlayer(ID As Long) As Boolean
        If Not Fetch_Player(ID, True) Then Return False
        Return Copy_PlayerFiles(ID, Sys.Sys.Pfad_Player, Pfad_SavedPlayer, True)
    End Function

    ''' <summary>Puts the saved copy of the player's file back into the game (with FTP also on the host).</summary>
    Public Function LoadSavedPlayer(ID As Long) As Boolean
        If PlayerFiles(Pfad_SavedPlayer, ID).Count = 0 Then Return Fehler("Load saved player " & ID & ": no saved file", True)
        If Not Copy_PlayerFiles(ID, Pfad_SavedPlayer, Sys.Sys.Pfad_Player, True) Then Return False
        Return Upload_Player(ID, True)
    End Function

    ''' <summary>Brings every player's file into Pfad_Player (with FTP from the host).</summary>
    Public Function Download_AllPlayer(ReportNow As Boolean) As Boolean
        Dim Folder = Sys.Sys.Pfad_Player
        If Not Config.FTP_Active Then
            If Directory.Exists(Folder) Then Return True
            Return Fehler("Download all players: no folder " & Folder, ReportNow)
        End If
        Return Remote(Sub(R)
                          For Each Name In R.List(RemotePath(Folder))
                              Download(R, Folder & Name)
                          Next
                      End Sub, "Download all players", ReportNow)
    End Function

    ''' <summary>Without FTP: True when the player has a file. With FTP: downloads the player's files from the host.</summary>
    Private Function Fetch_Player(ID As Long, ReportNow As Boolean) As Boolean
        Dim Folder = Sys.Sys.Pfad_Player
        If Not Config.FTP_Active Then
            If PlayerFiles(Folder, ID).Count > 0 Then Return True
            Return Fehler(String.Format("Download player {0}: no file in {1}", ID, Folder), ReportNow)
        End If
        Return Remote(Sub(R)
                          Dim Names = R.List(RemotePath(Folder)).Where(Function(x) IsPlayerFile(x, ID)).ToList()
                          If Names.Count = 0 Then Throw New FileNotFoundException("no file on the host")
                          For Each Name In Names
                              Download(R, Folder & Name)
                          Next
                      End Sub, "Download player " & ID, ReportNow)
    End Function

    ''' <summary>Replaces the player's files in ToFolder by those in FromFolder.</summary>
    Private Function Copy_PlayerFiles(ID As Long, FromFolder As String, ToFolder As String, ReportNow As Boolean) As Boolean
        Try
            Directory.CreateDirectory(ToFolder)
            For Each F In PlayerFiles(ToFolder, ID)
                File.Delete(F)
            Next
            For Each F In PlayerFiles(FromFolder, ID)
                File.Copy(F, ToFolder & Path.GetFileName(F), True)
            Next
            Return True
        Catch ex As Exception
            Return Fehler(String.Format("Copy player {0} to {1}: {2}", ID, ToFolder, ex.Message), ReportNow)
        End Try
    End Function

    Private Shared Function IsPlayerFile(Name As String, ID As Long) As Boolean
        Return Path.GetFileNameWithoutExtension(Name) = ID.ToString()
    End Function

    Private Shared Function PlayerFiles(Folder As String, ID As Long) As List(Of String)
        If Folder = "" OrElse Not Directory.Exists(Folder) Then Return New List(Of String)
        Return Directory.GetFiles(Folder).Where(Function(x) IsPlayerFile(Path.GetFileName(x), ID)).ToList()
    End Function
#End Region

#Region "Game folder"
    ''' <summary>Brings the dedicated yaml (Config.Dedicated in Pfad_GameDat) to the game (with FTP to the host).</summary>
    Public Function Upload_DedicatedYaml(ReportNow As Boolean) As Boolean
        Return Upload_GameFile(Sys.Sys.Pfad_GameDat & Config.Dedicated, ReportNow)
    End Function

    ''' <summary>Brings GameOptions.yaml in Pfad_GameDat to the game (with FTP to the host).</summary>
    Public Function Upload_GameOptions(ReportNow As Boolean) As Boolean
        Return Upload_GameFile(Sys.Sys.Pfad_GameDat & clsDedicated.GameOptionsFile, ReportNow)
    End Function

    Private Function Upload_GameFile(FileName As String, ReportNow As Boolean) As Boolean
        If Not File.Exists(FileName) Then Return Fehler("Upload: no file " & FileName, ReportNow)
        If Not Config.FTP_Active Then Return True
        Return Remote(Sub(R) R.Upload(FileName, RemotePath(FileName)), "Upload " & Path.GetFileName(FileName), ReportNow)
    End Function
#End Region

#Region "Errors"
    ''' <summary>Logs the failures kept since the last call as one warning, and forgets them.</summary>
    Public Sub HandleFehler()
        Dim Text As String
        SyncLock m_Fehler
            If m_Fehler.Count = 0 Then Exit Sub
            Text = String.Join(Environment.NewLine, m_Fehler)
            m_Fehler.Clear()
        End SyncLock
        Log.Log("File transfer failed:" & Environment.NewLine & Text, Log.eTyp.Warning, "FTransfer")
    End Sub

    ''' <summary>Logs the failure now, or keeps it for HandleFehler; always False.</summary>
    Private Function Fehler(Text As String, ReportNow As Boolean) As Boolean
        If ReportNow Then
            Log.Log(Text, Log.eTyp.Warning, "FTransfer")
        Else
            SyncLock m_Fehler
                m_Fehler.Add(Text)
            End SyncLock
        End If
        Return False
    End Function
#End Region

#Region "Host"
    ''' <summary>The host's path of a file or folder under Game_Path: relative to the login folder, "/" between folders.</summary>
    Private Shared Function RemotePath(LocalPath As String) As String
        Dim Root = Path.GetFullPath(Sys.Sys.Pfad_GameDat)
        Dim Full = Path.GetFullPath(LocalPath)
        If Not Full.StartsWith(Root, StringComparison.OrdinalIgnoreCase) Then Throw New IOException(LocalPath & " is not in the game folder " & Root)
        Return Full.Substring(Root.Length).Replace(Path.DirectorySeparatorChar, "/"c).Replace("\"c, "/"c)
    End Function

    ''' <summary>Downloads next to the file first, so a broken transfer leaves the old file as it was.</summary>
    Private Shared Sub Download(R As IRemote, LocalFile As String)
        Dim Part = LocalFile & ".part"
        Directory.CreateDirectory(Path.GetDirectoryName(LocalFile))
        R.Download(RemotePath(LocalFile), Part)
        File.Copy(Part, LocalFile, True)
        File.Delete(Part)
    End Sub

    ''' <summary>Runs Work on a new connection, 1 + FTP_Retry times at most until it succeeds.</summary>
    Private Function Remote(Work As Action(Of IRemote), What As String, ReportNow As Boolean) As Boolean
        Dim LastError As String = ""
        For Attempt = 0 To Math.Max(0, Config.FTP_Retry)
            Try
                Using R = Connect()
                    Work(R)
                End Using
                Return True
            Catch ex As Exception
                LastError = ex.Message
            End Try
        Next
        Return Fehler(What & ": " & LastError, ReportNow)
    End Function

    Private Shared Function Connect() As IRemote
        If Config.FtpConType = eFtpDataConnectionType.SFTP Then Return New SftpRemote(Config)
        Return New FtpRemote(Config)
    End Function

    ''' <summary>One connection to the host.</summary>
    Private Interface IRemote
        Inherits IDisposable
        Sub Download(RemoteFile As String, LocalFile As String)
        Sub Upload(LocalFile As String, RemoteFile As String)
        Sub Delete(RemoteFile As String)
        ''' <summary>The names of the files in a folder.</summary>
        Function List(RemoteFolder As String) As List(Of String)
    End Interface

    ''' <summary>
    ''' FTP, with the data connection Active or Passive as FtpConType says. FTP_Old keeps to plain FTP; otherwise the
    ''' connection is secured with TLS when the host offers it (the host's certificate is taken as it is).
    ''' </summary>
    Private NotInheritable Class FtpRemote
        Implements IRemote

        Private ReadOnly m_Client As FluentFTP.FtpClient

        Public Sub New(C As clsConfig)
            m_Client = New FluentFTP.FtpClient(If(C.Server_IP, ""), If(C.FTP_Benutzer, ""), If(C.FTP_PW, ""), C.FTP_Port)
            With m_Client.Config
                .DataConnectionType = If(C.FtpConType = eFtpDataConnectionType.Active, FluentFTP.FtpDataConnectionType.AutoActive, FluentFTP.FtpDataConnectionType.AutoPassive)
                .EncryptionMode = If(C.FTP_Old, FluentFTP.FtpEncryptionMode.None, FluentFTP.FtpEncryptionMode.Auto)
                .ValidateAnyCertificate = True
                If C.FTP_Timeout > 0 Then
                    .ConnectTimeout = C.FTP_Timeout * 1000
                    .ReadTimeout = C.FTP_Timeout * 1000
                    .DataConnectionConnectTimeout = C.FTP_Timeout * 1000
                    .DataConnectionReadTimeout = C.FTP_Timeout * 1000
                End If
            End With
            m_Client.Connect()
        End Sub

        Public Sub Download(RemoteFile As String, LocalFile As String) Implements IRemote.Download
            If m_Client.DownloadFile(LocalFile, RemoteFile, FluentFTP.FtpLocalExists.Overwrite) <> FluentFTP.FtpStatus.Success Then
                Throw New IOException("download of " & RemoteFile & " failed")
            End If
        End Sub

        Public Sub Upload(LocalFile As String, RemoteFile As String) Implements IRemote.Upload
            If m_Client.UploadFile(LocalFile, RemoteFile, FluentFTP.FtpRemoteExists.Overwrite) <> FluentFTP.FtpStatus.Success Then
                Throw New IOException("upload of " & RemoteFile & " failed")
            End If
        End Sub

        Public Sub Delete(RemoteFile As String) Implements IRemote.Delete
            m_Client.DeleteFile(RemoteFile)
        End Sub

        Public Function List(RemoteFolder As String) As List(Of String) Implements IRemote.List
            Return m_Client.GetListing(RemoteFolder).Where(Function(x) x.Type = FluentFTP.FtpObjectType.File).Select(Function(x) x.Name).ToList()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Client.Dispose()
        End Sub
    End Class

    ''' <summary>SFTP (port 22 when FTP_Port is 0); the host's key is taken as it is.</summary>
    Private NotInheritable Class SftpRemote
        Implements IRemote

        Private ReadOnly m_Client As Renci.SshNet.SftpClient

        Public Sub New(C As clsConfig)
            m_Client = New Renci.SshNet.SftpClient(If(C.Server_IP, ""), If(C.FTP_Port > 0, C.FTP_Port, 22), If(C.FTP_Benutzer, ""), If(C.FTP_PW, ""))
            If C.FTP_Timeout > 0 Then
                m_Client.ConnectionInfo.Timeout = TimeSpan.FromSeconds(C.FTP_Timeout)
                m_Client.OperationTimeout = TimeSpan.FromSeconds(C.FTP_Timeout)
            End If
            m_Client.Connect()
        End Sub

        Public Sub Download(RemoteFile As String, LocalFile As String) Implements IRemote.Download
            Using Stream = File.Create(LocalFile)
                m_Client.DownloadFile(RemoteFile, Stream)
            End Using
        End Sub

        Public Sub Upload(LocalFile As String, RemoteFile As String) Implements IRemote.Upload
            Using Stream = File.OpenRead(LocalFile)
                m_Client.UploadFile(Stream, RemoteFile, True)
            End Using
        End Sub

        Public Sub Delete(RemoteFile As String) Implements IRemote.Delete
            m_Client.DeleteFile(RemoteFile)
        End Sub

        Public Function List(RemoteFolder As String) As List(Of String) Implements IRemote.List
            Return m_Client.ListDirectory(RemoteFolder).Where(Function(x) x.IsRegularFile).Select(Function(x) x.Name).ToList()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Client.Dispose()
        End Sub
    End Class
#End Region
End Class
