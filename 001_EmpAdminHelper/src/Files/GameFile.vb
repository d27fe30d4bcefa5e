Imports System.IO
Imports System.Text
Imports WELLEVAN
Imports YamlDotNet.Serialization

Namespace GameFile
    ''' <summary>
    ''' The game's files the tool reads: the players' files (Sys.Pfad_Player, one a player, named by his Steam ID and
    ''' an extension) into Sys.DStore.Player_Col, the save game's faction file into the Faction store, the admin
    ''' config (roles and bans), the blueprints and the inventory templates; and the wipe of the save game.
    ''' </summary>
    Public Module GameFile

        ''' <summary>The save game's faction file in Save_Game_Path (layout at LoadGamedat_Binary).</summary>
        Public Const GamedatFile As String = "gamedat.bin"
        ''' <summary>The save game's folder of blueprints in Save_Game_Path.</summary>
        Public Const BlueprintFolder As String = "Blueprints"

        Private ReadOnly Property Config As clsConfig
            Get
                Return Sys.DStore.Config
            End Get
        End Property

#Region "Players"
        ''' <summary>The player's file in Pfad_Player (the newest when there are several); Nothing when he has none.</summary>
        Public Function PlayerFile(SteamID As Long) As FileInfo
            Return PlayerFiles().Where(Function(x) x.Key = SteamID).Select(Function(x) x.Value).FirstOrDefault()
        End Function

        ''' <summary>The players' files in Pfad_Player by Steam ID (for each the newest); empty without a save game.</summary>
        Private Function PlayerFiles() As Dictionary(Of Long, FileInfo)
            Dim Result As New Dictionary(Of Long, FileInfo)
            If Config.Save_Game_Path = "" OrElse Not Directory.Exists(Sys.Pfad_Player) Then Return Result
            For Each F In New DirectoryInfo(Sys.Pfad_Player).GetFiles().OrderBy(Function(x) x.LastWriteTimeUtc)
                Dim SteamID As Long
                If Long.TryParse(Path.GetFileNameWithoutExtension(F.Name), SteamID) Then Result(SteamID) = F
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Reads one player's file into his entry of Player_Col (a new entry for an unknown Steam ID); with SpareOnline an
        ''' online player takes only his inventory. A file that cannot be read sets Inventory_Defekt (the reason in Meldung).
        ''' </summary>
        Private Function LoadPlayer(F As FileInfo, SteamID As Long, SpareOnline As Boolean, ByRef Meldung As String) As clsPlayer
            Dim Bin As New clsBinary_File(F)
            Dim Ok = Bin.Read_Datei(Meldung)
            Dim P As clsPlayer
            SyncLock Sys.DStore.Player_Col
                P = Sys.DStore.Player_Col.Find_SteamID(SteamID)
                If P.IsEmpty Then
                    P = New clsPlayer With {.Id = SteamID, .Creation = Now}
                    Sys.DStore.Player_Col.Add(P)
                End If
            End SyncLock
            P.Inventory_Defekt = Not Ok
            If Ok Then P.FromBinary(Bin, SpareOnline AndAlso P.Online)
            Return P
        End Function

        ''' <summary>
        ''' Reads the players' files changed since Since (Date.MinValue: all) into Player_Col; online players take only their
        ''' inventory, their other values are live. With Activate_BackpackBackup each inventory read is kept as a backpack
        ''' backup (Backpack_Backup_DataAccess.Add_s: a state of a file kept before is not kept twice). A file that cannot
        ''' be read marks its player Inventory_Defekt; the reasons come back in Meldung (one a line), and with Report each
        ''' is also logged as a warning. With Save the players read are written to the Dat store at once. False when a file
        ''' could not be read or there is no players folder.
        ''' </summary>
        Public Function LoadPlayers_Binary(ByRef Meldung As String, Save As Boolean, Report As Boolean, Since As Date) As Boolean
            Meldung = ""
            If Config.Save_Game_Path = "" OrElse Not Directory.Exists(Sys.Pfad_Player) Then
                Meldung = "No players folder " & Sys.Pfad_Player
                Return False
            End If
            Dim Fehler As New List(Of String)
            Dim Read As New List(Of clsPlayer)
            Dim Backups As New List(Of clsBackpack_Backup)
            For Each Entry In PlayerFiles().Where(Function(x) x.Value.LastWriteTime >= Since)
                Dim Msg As String = ""
                Dim P = LoadPlayer(Entry.Value, Entry.Key, True, Msg)
                Read.Add(P)
                If P.Inventory_Defekt Then
                    Fehler.Add(Msg)
                    If Report Then Log.Log("Player file not readable: " & Msg, Log.eTyp.Warning, "GameFile")
                ElseIf Config.Activate_BackpackBackup Then
                    Backups.Add(clsBackpack_Backup.FromPlayer(P, Entry.Value))
                End If
            Next
            If Backups.Count > 0 Then Backpack_Backup_DataAccess.Add_s(Backups)
            If Save AndAlso Read.Count > 0 Then
                Dim DA = Sys.DStore.Player_DA
                Dim Stored = DA.GetAll.Cast(Of clsPlayer)().ToList()
                For Each P In Read.Except(Stored)
                    DA.Add(P)
                Next
                DA.SaveChanges()
            End If
            Meldung = String.Join(Environment.NewLine, Fehler)
            Return Fehler.Count = 0
        End Function

        ''' <summary>
        ''' Reads the player's file again into Player_Col, all its values (after an edit of the file, or a kick), and with
        ''' Activate_BackpackBackup keeps the inventory as a backpack backup; False, and a warning, when he has none or it
        ''' cannot be read (Inventory_Defekt is set then).
        ''' </summary>
        Public Function LoadPlayer_Binary(SteamID As Long) As Boolean
            Dim F = PlayerFile(SteamID)
            If F Is Nothing Then
                Log.Log("No player file of " & SteamID & " in " & Sys.Pfad_Player, Log.eTyp.Warning, "GameFile")
                Return False
            End If
            Dim Msg As String = ""
            Dim P = LoadPlayer(F, SteamID, False, Msg)
            If Not P.Inventory_Defekt Then
                If Config.Activate_BackpackBackup Then Backpack_Backup_DataAccess.Add_s({clsBackpack_Backup.FromPlayer(P, F)})
                Return True
            End If
            Log.Log("Player file not readable: " & Msg, Log.eTyp.Warning, "GameFile")
            Return False
        End Function

        ''' <summary>
        ''' Brings the player up to date in the background: an online player with Direct_Connect from the server (his
        ''' position and playfield), else from his file (downloaded first).
        ''' </summary>
        Public Function Refresh_Player_Async(SteamID As Long) As Task
            Return Task.Run(Sub()
                                Try
                                    Dim P = Sys.DStore.Player_Col.Find_SteamID(SteamID)
                                    If Config.Direct_Connect AndAlso P.Online Then
                                        Sys.TMD_Server.GetCoordinatesAndWait(P.Private_ID)
                                    ElseIf Sys.FTransfer.Download_Player(SteamID, False, False) Then
                                        LoadPlayer_Binary(SteamID)
                                    End If
                                Catch ex As Exception
                                    Log.Log_Exception(ex, "Refresh player " & SteamID, "GameFile")
                                End Try
                            End Sub)
        End Function
#End Region

#Region "Save game"
        ''' <summary>
        ''' Takes the factions of the save game's faction file (GamedatFile in Save_Game_Path) into the Faction store: new
        ''' ones are added, abbreviations updated, factions no longer in the file removed, and each of these goes into the
        ''' faction activities (Before / After: the abbreviation, "" for none). The file's layout (the tool's
        ''' own, as BinaryWriter writes it): Int32 count, then per faction Int32 id and a string abbreviation. False, with
        ''' the reason in Meldung, when it cannot be read.
        ''' </summary>
        Public Function LoadGamedat_Binary(ByRef Meldung As String) As Boolean
            Meldung = ""
            If Config.Save_Game_Path = "" Then
                Meldung = "No save game"
                Return False
            End If
            Dim FileName = Config.Save_Game_Path & GamedatFile
            Try
                Dim Factions As New Dictionary(Of Long, String)
                Using Reader As New BinaryReader(File.OpenRead(FileName), New UTF8Encoding(False))
                    Dim Count = Reader.ReadInt32()
                    If Count < 0 OrElse Count > Reader.BaseStream.Length Then Throw New InvalidDataException("a count beyond the end of the file")
                    For i = 1 To Count
                        Dim Id As Long = Reader.ReadInt32()
                        Factions(Id) = Reader.ReadString()
                    Next
                End Using
                Using DA As New Faction_DataAccess, Activities As New FactionActivity_DataAccess
                    Dim Activity = Sub(Id As Long, Before As String, After As String)
                                       If If(Before, "") <> If(After, "") Then Activities.Add(New clsFactionActivity With {.DateT = Now, .Faction_ID = CInt(Id), .Before = If(Before, ""), .After = If(After, "")})
                                   End Sub
                    Dim Known = DA.GetAll.Cast(Of clsFaction)().ToList()
                    For Each Faction In Known.Where(Function(x) Not Factions.ContainsKey(x.Id))
                        DA.Remove(Faction, False)
                        Activity(Faction.Id, Faction.Abreviation, "")
                    Next
                    For Each Entry In Factions
                        Dim Faction = Known.FirstOrDefault(Function(x) x.Id = Entry.Key)
                        If Faction Is Nothing Then
                            DA.Add(New clsFaction With {.Id = Entry.Key, .Abreviation = Entry.Value})
                            Activity(Entry.Key, "", Entry.Value)
                        Else
                            Activity(Entry.Key, Faction.Abreviation, Entry.Value)
                            Faction.Abreviation = Entry.Value
                        End If
                    Next
                    DA.SaveChanges()
                    Activities.SaveChanges()
                End Using
                Return True
            Catch ex As Exception
                Meldung = FileName & ": " & ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The admin config of the dedicated server: AdminConfigFile of the dedicated yaml (Game_Path &amp; Dedicated) in
        ''' its SaveDirectory; "" while that yaml cannot be read.
        ''' </summary>
        Private Function AdminConfigPath() As String
            Try
                Dim Yaml = DedicatedYamlData.Deserialize(Config.Game_Path & Config.Dedicated)
                Return Path.Combine(Config.Game_Path, Yaml.ServerConfig.SaveDirectory, Yaml.ServerConfig.AdminConfigFile)
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>The admin config file: the players with a role (Elevated) and the banned players (Banned).</summary>
        Friend Class AdminConfig_Yaml
            Public Property Elevated As New List(Of AdminConfig_Entry)
            Public Property Banned As New List(Of AdminConfig_Entry)
        End Class

        ''' <summary>A player in the admin config: Id his Steam ID; Permission his ePlayerRole (Elevated); Until the ban's end (Banned).</summary>
        Friend Class AdminConfig_Entry
            Public Property Id As Long
            Public Property Name As String
            Public Property Permission As Integer
            Public Property Until As Date
        End Class

        ''' <summary>
        ''' Sets the known players' Role and ban from the admin config (see AdminConfigPath): a player in Elevated gets his
        ''' Permission as role, the others Player; a player in Banned whose Until is still to come is Baned until then,
        ''' the others are not. False (nothing changed) when the file is not there or cannot be read.
        ''' </summary>
        Public Function LoadAdminConfig_File() As Boolean
            Dim FileName = AdminConfigPath()
            If FileName = "" OrElse Not File.Exists(FileName) Then Return False
            Dim Data As AdminConfig_Yaml
            Try
                Dim Deserializer = New DeserializerBuilder().IgnoreUnmatchedProperties().Build()
                Using Reader = File.OpenText(FileName)
                    Data = If(Deserializer.Deserialize(Of AdminConfig_Yaml)(Reader), New AdminConfig_Yaml)
                End Using
            Catch ex As Exception
                Log.Log("Admin config not readable: " & FileName & ": " & ex.Message, Log.eTyp.Warning, "GameFile")
                Return False
            End Try
            Dim Roles = If(Data.Elevated, New List(Of AdminConfig_Entry)).GroupBy(Function(x) x.Id).ToDictionary(Function(g) g.Key, Function(g) g.Last().Permission)
            Dim Bans = If(Data.Banned, New List(Of AdminConfig_Entry)).GroupBy(Function(x) x.Id).ToDictionary(Function(g) g.Key, Function(g) g.Last().Until)
            SyncLock Sys.DStore.Player_Col
                For Each P In Sys.DStore.Player_Col
                    Dim Permission As Integer
                    P.Role = If(Roles.TryGetValue(P.Id, Permission), CType(Permission, ePlayerRole), ePlayerRole.Player)
                    Dim Until As Date
                    P.Baned = Bans.TryGetValue(P.Id, Until) AndAlso Until > Now
                    If P.Baned Then P.BanedUntil = Until
                Next
            End SyncLock
            Return True
        End Function

        ''' <summary>The names (without extension) of the blueprints in the save game's BlueprintFolder, sorted; empty without it.</summary>
        Public ReadOnly Property GetBlueprints As List(Of String)
            Get
                Dim Folder = Config.Save_Game_Path & BlueprintFolder
                If Config.Save_Game_Path = "" OrElse Not Directory.Exists(Folder) Then Return New List(Of String)
                Return Directory.GetFiles(Folder).Select(Function(x) Path.GetFileNameWithoutExtension(x)).Distinct().
                    OrderBy(Function(x) x, StringComparer.OrdinalIgnoreCase).ToList()
            End Get
        End Property

        ''' <summary>Deletes the running save game (the folder Save_Game_Path); the server starts a new one. False (and a warning) when there is none.</summary>
        Public Function WipeSaveGame() As Boolean
            Dim Folder = Config.Save_Game_Path
            If Folder = "" OrElse Not Directory.Exists(Folder) Then
                Log.Log("Wipe save game: no save game folder " & Folder, Log.eTyp.Warning, "GameFile")
                Return False
            End If
            Try
                Directory.Delete(Folder, True)
                Log.Log("Save game wiped: " & Folder, Log.eTyp.Information, "GameFile")
                Return True
            Catch ex As Exception
                Log.Log_Exception(ex, "Wipe save game " & Folder, "GameFile")
                Return False
            End Try
        End Function
#End Region

        ''' <summary>The file names of the inventory templates (XML) in Sys.Pfad_Inventory, sorted; empty without that folder (Sys.GetInventoryTemplates).</summary>
        Public Function InventoryTemplates() As List(Of String)
            If Not Directory.Exists(Sys.Pfad_Inventory) Then Return New List(Of String)
            Return Directory.GetFiles(Sys.Pfad_Inventory).Select(Function(x) Path.GetFileName(x)).
                OrderBy(Function(x) x, StringComparer.OrdinalIgnoreCase).ToList()
        End Function
    End Module
End Namespace
