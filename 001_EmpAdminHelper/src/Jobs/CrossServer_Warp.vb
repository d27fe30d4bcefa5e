Imports System.IO
Imports System.IO.Compression
Imports Newtonsoft.Json

''' <summary>
''' Cross-server warp: a player (with his ships) leaves this server for another one. Start_Warp packs him and his ships
''' into one export file (a zip: WarpEntry with the player and the ships, and each ship's folder of the save game under
''' "Ships/&lt;id&gt;") and sends it to the destination's InPath: a folder (relative ones count from the program folder),
''' or ftp://user@host:port/folder/ (also ftps://, sftp://) with the destination's FTP_PW. The other server's tool reads
''' the files arriving in its own Path_Import with Import_Warps. Both sides keep the handled file in Path_Backup.
''' </summary>
Public Class CrossServer_Warp

    ''' <summary>The name of the warp description inside an export file.</summary>
    Public Const WarpEntry As String = "Warp.json"
    ''' <summary>The names of the export files start with it (then the Steam ID and the time) and end with ".zip".</summary>
    Public Const FilePrefix As String = "CSW_"
    ''' <summary>The name of the file FTP_Test_UploadFile sends.</summary>
    Public Const TestFileName As String = "CSW_Test.txt"
    ''' <summary>How far from the player his ships may be (as the chat bot's /CSW looks for them).</summary>
    Private Const ShipRange As Integer = 10000000

    ''' <summary>The folder this tool takes arriving warps from (the default InPath ".\Cross_Exports"), ending with a separator.</summary>
    Public Shared ReadOnly Property Path_Import As String
        Get
            Return Sys.Pfad_Program & "Cross_Exports" & Path.DirectorySeparatorChar
        End Get
    End Property

    ''' <summary>Sends a small test file to the destination's InPath; True when it arrived. ReportNow: a failure is a warning for the window.</summary>
    Public Shared Function FTP_Test_UploadFile(Config As clsCrossServer_Config, ReportNow As Boolean) As Boolean
        Try
            Directory.CreateDirectory(Sys.Pfad_Temp)
            Dim FileName = Sys.Pfad_Temp & TestFileName
            File.WriteAllText(FileName, "Test " & Now.ToString("s"))
            Send(Config, FileName)
            Log.Log("Cross-server warp " & Config.Warp_Name & ": test file sent to " & Config.InPath, Log.eTyp.Information, "CrossServer_Warp")
            Return True
        Catch ex As Exception
            Log.Log("Cross-server warp " & Config.Warp_Name & ": test file not sent to " & Config.InPath & " (" & ex.Message & ")", If(ReportNow, Log.eTyp.Warning, Log.eTyp.Information), "CrossServer_Warp")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Warps the player to the destination Warp_Name: with his ships near him (CV and HV he owns; none with Ship_Less,
    ''' at least one without), which leave this server. The export goes to the destination, a copy to Path_Backup, then
    ''' the ships are destroyed here, the player and the destination get Last_Warp and the player is kicked (CSW_Kick).
    ''' False, with nothing changed, when the destination is not ready, no ship is found or the file cannot be sent.
    ''' </summary>
    Public Shared Function Start_Warp(Player As clsPlayer, Warp_Name As String, Ship_Less As Boolean) As Boolean
        Dim Config = CrossServer_Config_DataAccess.Find_Name_s(Warp_Name)
        If Not Config.IsReady Then Return Failed(Player, Warp_Name, eTranslation_Entry.CSW_DestinationNotFound)

        Dim Ships As New List(Of clsStructure)
        If Not Ship_Less Then
            Ships = Structure_DataAccess.Get_ShipsNearby_s({Player}, ShipRange, False, True, True).Where(Function(s) s.BelongsTo(Player)).ToList()
            If Ships.Count = 0 Then Return Failed(Player, Warp_Name, eTranslation_Entry.CSW_NoStructureFound)
            ' The ships can only leave through the mod.
            If Sys.TMD_Server Is Nothing OrElse Not Sys.TMD_Server.IsConnected Then Return Failed(Player, Warp_Name, eTranslation_Entry.CSW_Fail)
        End If

        Dim FileName As String
        Try
            FileName = Write_Export(Config, Player, Ships)
            Send(Config, FileName)
        Catch ex As Exception
            Log.Log("Cross-server warp " & Warp_Name & ": " & ex.Message, Log.eTyp.Warning, "CrossServer_Warp")
            Return Failed(Player, Warp_Name, eTranslation_Entry.CSW_Fail)
        End Try
        Keep_InBackup(FileName)
        File.Delete(FileName)

        For Each S In Ships
            Sys.TMD_Server.Entity_Destroy(CInt(S.Id), S.Playfield)
        Next
        Player.Last_Warp = Now
        Dim Stored = Sys.DStore.Player_Col.Find_SteamID(Player.Id)
        If Not Stored.IsEmpty Then
            Stored.Last_Warp = Player.Last_Warp
            Sys.ExChangePlayer(Stored)
        End If
        Using da As New CrossServer_Config_DataAccess
            Dim Row = TryCast(da.GetEntity(Config.Id), clsCrossServer_Config)
            If Row IsNot Nothing Then
                Row.Last_Warp = Now
                da.SaveChanges()
            End If
        End Using
        Sys.Telnet_Con.Kick_Player(Player.Id, Sys.GetTranslation(eTranslation_Entry.CSW_Kick))
        Log.Log("Cross-server warp " & Warp_Name & ": " & Player.Name & " with " & Ships.Count & " ships sent to " & Config.InPath, Log.eTyp.Information, "CrossServer_Warp")
        Return True
    End Function

    ''' <summary>
    ''' Takes the warps arrived in Path_Import: the player (added when unknown) gets the destination playfield as his
    ''' Forced_Playfield, his ships are spawned there (from their folders in the file) owned by him, and the file moves to
    ''' Path_Backup. A file that cannot be taken stays for the next call. Returns the number taken.
    ''' </summary>
    Public Shared Function Import_Warps() As Integer
        If Not Directory.Exists(Path_Import) Then Return 0
        Dim Count As Integer
        For Each FileName In Directory.GetFiles(Path_Import, FilePrefix & "*.zip").OrderBy(Function(x) x)
            Try
                Dim Folder = Sys.Pfad_Temp & "CSW" & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(FileName) & Path.DirectorySeparatorChar
                If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
                ZipFile.ExtractToDirectory(FileName, Folder)
                Arrive(JsonConvert.DeserializeObject(Of clsCrossServer_WarpFile)(File.ReadAllText(Folder & WarpEntry)), Folder)
                Keep_InBackup(FileName)
                File.Delete(FileName)
                Count += 1
            Catch ex As Exception
                Log.Log_Exception(ex, "Cross-server warp: " & FileName & " not taken", "CrossServer_Warp")
            End Try
        Next
        Return Count
    End Function

    Private Shared Sub Arrive(Warp As clsCrossServer_WarpFile, Folder As String)
        Dim Player = Sys.DStore.Player_Col.Find_SteamID(Warp.SteamID)
        If Player.IsEmpty Then
            Player = New clsPlayer With {.Id = Warp.SteamID, .Name = Warp.Player_Name, .Creation = Now}
            Sys.DStore.Player_Col.Add(Player)
        End If
        If Warp.Ships.Count > 0 Then
            If Sys.TMD_Server Is Nothing OrElse Not Sys.TMD_Server.LoadPlayfieldAndWait(Warp.PF_In) Then Throw New IOException("playfield " & Warp.PF_In & " not loaded")
            For Each Ship In Warp.Ships
                Dim ShipFolder = Folder & "Ships" & Path.DirectorySeparatorChar & Ship.Id & Path.DirectorySeparatorChar
                Dim S As New clsStructure With {.Name = Ship.Name, .Typ = Ship.Typ, .Playfield = Warp.PF_In, .Coordinates = Ship.Coordinates,
                                                .Rotation = Ship.Rotation, .Owner_Typ = eOwnership.Privat, .Owner_ID = Player.Private_ID}
                If Not Sys.TMD_Server.EntitySpawn(S, If(Directory.Exists(ShipFolder), ShipFolder, "")) Then Throw New IOException("ship " & Ship.Name & " not spawned")
            Next
        End If
        Player.Forced_Playfield = Warp.PF_In
        Player.Last_Warp = Now
        Sys.ExChangePlayer(Player)
        Log.Log("Cross-server warp " & Warp.Warp_Name & ": " & Warp.Player_Name & " arrives on " & Warp.PF_In & " with " & Warp.Ships.Count & " ships", Log.eTyp.Information, "CrossServer_Warp")
    End Sub

    ''' <summary>Packs the warp into Pfad_Temp; returns the file.</summary>
    Private Shared Function Write_Export(Config As clsCrossServer_Config, Player As clsPlayer, Ships As List(Of clsStructure)) As String
        Dim Name = FilePrefix & Player.Id & "_" & Now.ToString("yyyyMMdd_HHmmss")
        Dim Folder = Sys.Pfad_Temp & Name & Path.DirectorySeparatorChar
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Folder)
        Dim Warp As New clsCrossServer_WarpFile With {.Warp_Name = Config.Warp_Name, .PF_In = Config.PF_In, .Created = Now, .SteamID = Player.Id, .Player_Name = Player.Name}
        For Each S In Ships
            Warp.Ships.Add(New clsCrossServer_Ship With {.Id = S.Id, .Name = S.Name, .Typ = S.Typ, .Coordinates = S.Coordinates, .Rotation = S.Rotation})
            Dim Source = Backup.SaveGame_Folder(S.Id)
            If Directory.Exists(Source) AndAlso Not Backup.Copy_Folder(Source, Folder & "Ships" & Path.DirectorySeparatorChar & S.Id, "") Then Throw New IOException("ship " & S.Id & " not packed")
        Next
        File.WriteAllText(Folder & WarpEntry, JsonConvert.SerializeObject(Warp, Formatting.Indented))
        Dim FileName = Sys.Pfad_Temp & Name & ".zip"
        If File.Exists(FileName) Then File.Delete(FileName)
        ZipFile.CreateFromDirectory(Folder, FileName)
        Directory.Delete(Folder, True)
        Return FileName
    End Function

    ''' <summary>Puts the file into the destination's InPath (a folder, or an FTP/SFTP address); throws when it fails.</summary>
    Private Shared Sub Send(Config As clsCrossServer_Config, FileName As String)
        Dim InPath = Trim(Config.InPath)
        Dim Name = Path.GetFileName(FileName)
        Dim Address As Uri = Nothing
        If Not Uri.TryCreate(InPath, UriKind.Absolute, Address) OrElse Address.IsFile OrElse Address.IsUnc Then
            If InPath = "" Then Throw New IOException("no InPath")
            Dim Folder = Path.GetFullPath(Path.Combine(Sys.Pfad_Program, InPath.Replace("\"c, Path.DirectorySeparatorChar)))
            Directory.CreateDirectory(Folder)
            Dim Target = Path.Combine(Folder, Name)
            ' Written beside first, so the other tool never reads half a file.
            File.Copy(FileName, Target & ".part", True)
            If File.Exists(Target) Then File.Delete(Target)
            File.Move(Target & ".part", Target)
            Exit Sub
        End If

        ' The password is the destination's FTP_PW, never a part of the address.
        Dim User = Uri.UnescapeDataString(Address.UserInfo.Split(":"c)(0))
        Dim RemoteFile = Uri.UnescapeDataString(Address.AbsolutePath).TrimEnd("/"c) & "/" & Name
        Dim Timeout = Sys.DStore.Config.FTP_Timeout
        Select Case Address.Scheme.ToLowerInvariant()
            Case "sftp"
                Using Client As New Renci.SshNet.SftpClient(Address.Host, If(Address.Port > 0, Address.Port, 22), User, If(Config.FTP_PW, ""))
                    If Timeout > 0 Then Client.ConnectionInfo.Timeout = TimeSpan.FromSeconds(Timeout)
                    Client.Connect()
                    Using Stream = File.OpenRead(FileName)
                        Client.UploadFile(Stream, RemoteFile, True)
                    End Using
                End Using
            Case "ftp", "ftps"
                Using Client As New FluentFTP.FtpClient(Address.Host, User, If(Config.FTP_PW, ""), If(Address.Port > 0, Address.Port, 21))
                    If Address.Scheme.ToLowerInvariant() = "ftps" Then Client.Config.EncryptionMode = FluentFTP.FtpEncryptionMode.Explicit
                    Client.Config.ValidateAnyCertificate = True
                    If Timeout > 0 Then
                        Client.Config.ConnectTimeout = Timeout * 1000
                        Client.Config.ReadTimeout = Timeout * 1000
                    End If
                    Client.Connect()
                    If Client.UploadFile(FileName, RemoteFile, FluentFTP.FtpRemoteExists.Overwrite, True) <> FluentFTP.FtpStatus.Success Then Throw New IOException("upload of " & RemoteFile & " failed")
                End Using
            Case Else
                Throw New IOException("InPath " & InPath & " is neither a folder nor an ftp, ftps or sftp address")
        End Select
    End Sub

    ''' <summary>A copy of the file in Path_Backup (none without Backup_Path); a failure is only logged.</summary>
    Private Shared Sub Keep_InBackup(FileName As String)
        Try
            If Sys.DStore.Config.Backup_Path = "" Then Exit Sub
            Directory.CreateDirectory(Sys.Path_Backup)
            File.Copy(FileName, Sys.Path_Backup & Path.GetFileName(FileName), True)
        Catch ex As Exception
            Log.Log("Cross-server warp: no backup of " & FileName & " (" & ex.Message & ")", Log.eTyp.Warning, "CrossServer_Warp")
        End Try
    End Sub

    Private Shared Function Failed(Player As clsPlayer, Warp_Name As String, Reason As eTranslation_Entry) As Boolean
        Log.Log("Cross-server warp " & Warp_Name & " of " & Player.Name & ": " & Sys.GetTranslation(Reason), Log.eTyp.Information, "CrossServer_Warp")
        Return False
    End Function
End Class

''' <summary>The warp description inside an export file of CrossServer_Warp.</summary>
Friend Class clsCrossServer_WarpFile
    Public Property Warp_Name As String
    ''' <summary>The playfield the player arrives on (the destination's PF_In).</summary>
    Public Property PF_In As String
    Public Property Created As Date
    Public Property SteamID As Long
    Public Property Player_Name As String
    Public Property Ships As New List(Of clsCrossServer_Ship)
End Class

''' <summary>A ship in an export file; its folder of the save game is in the file under "Ships/&lt;Id&gt;".</summary>
Friend Class clsCrossServer_Ship
    Public Property Id As Long
    Public Property Name As String
    Public Property Typ As eStruct_Type
    Public Property Coordinates As clsCoordinates
    Public Property Rotation As clsRotation
End Class
