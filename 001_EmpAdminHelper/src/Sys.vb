Imports System.IO

Namespace Sys
    ''' <summary>
    ''' The running tool: its data, connections, folders and start.
    ''' </summary>
    Public Module Sys
        Public DStore As DataStore

        ''' <summary>The warnings and errors not yet seen in the window.</summary>
        Public LastException_Col As New List(Of EAH_Exception)

        ''' <summary>The window's error callback, handed to Init_Tool.</summary>
        Private m_ErrorCallback As Action(Of List(Of EAH_Exception))

        ''' <summary>A position remembered to paste into another window.</summary>
        Public Saved_Coordinates As clsSaved_Coordinates

        ''' <summary>False while a long list update runs, so the lists are not refreshed in between.</summary>
        Public Property ListUpdatesEnabled As Boolean = True

        ''' <summary>True while the game's dedicated server runs.</summary>
        Public Property GameIsRunning As Boolean

        ''' <summary>Hands a warning or error to the window (through the error callback), else keeps it in LastException_Col.</summary>
        Friend Sub ReportError(Typ As Log.eTyp, Text As String)
            Dim Entry As New EAH_Exception With {.Typ = Typ, .Text = Text}
            Dim Callback = m_ErrorCallback
            If Callback IsNot Nothing Then
                Callback(New List(Of EAH_Exception) From {Entry})
            Else
                SyncLock LastException_Col
                    LastException_Col.Add(Entry)
                End SyncLock
            End If
        End Sub

        Public Function GetTranslation(Entry As eTranslation_Entry) As String
            Return LookupText(Entry.ToString())
        End Function

        Public Function GetEnumDescription(Value As Object) As String
            Return EnumTypeConverter.GetEnumDescription(CType(Value, [Enum]))
        End Function

        ''' <summary>False for Nothing and for a grid's placeholder row of a new item.</summary>
        Public Function IsRealItem(Item As Object) As Boolean
            Return Item IsNot Nothing AndAlso Item.ToString() <> "{NewItemPlaceholder}"
        End Function

        ''' <summary>"True"/"False" as written by the exports, or a number (0 is False).</summary>
        Public Function blnFromString(Text As String) As Boolean
            Dim Result As Boolean
            If Boolean.TryParse(Trim(Text), Result) Then Return Result
            Return Val(Text) <> 0
        End Function

        ''' <summary>The date or time in a text; Date.MinValue when there is none.</summary>
        Public Function GetDateOfString(Text As String) As Date
            Dim Result As Date
            If Date.TryParse(Text, Result) Then Return Result
            Return Date.MinValue
        End Function

        ''' <summary>The program's folder, ending with a separator.</summary>
        Public ReadOnly Property Pfad_Program As String
            Get
                Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            End Get
        End Property

        ''' <summary>The tool's own files (translations, events, templates), ending with a separator.</summary>
        Public ReadOnly Property Path_Config As String
            Get
                Return Pfad_Program & "Config" & Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property Pfad_Temp As String
            Get
                Return Pfad_Program & "Temp" & Path.DirectorySeparatorChar
            End Get
        End Property
        ''' <summary>The window's dispatcher; lists the windows bind to are changed through it.</summary>
        Public AppDispatcher As System.Windows.Threading.Dispatcher

        ''' <summary>The console's private list: the players' private chat lines as they come in (TMD_ServerConnection).</summary>
        Public tempChat_Col As New clsChat_Col

        ''' <summary>The master's chat bot options, fetched for editing on a slave.</summary>
        Public Property tempChatBotOption As clsChatBotOption_Col

        ''' <summary>The master's timetable, fetched for editing on a slave.</summary>
        Public Property tempTimeTable As clsTimetable_Col

        ''' <summary>The master's autominers, fetched for editing on a slave.</summary>
        Public Property tempAM As List(Of clsAutoMiner)

        ''' <summary>The dedicated server's console; the console window (or Connect) opens it.</summary>
        Public Telnet_Con As New Telnet

        ''' <summary>The connection to the server-side mod (made in Init_Tool).</summary>
        Public TMD_Server As TMD_ServerConnection

        ''' <summary>On a slave: asks the starter service on the master's machine to start the master tool.</summary>
        Public Starter_Service As clsStarterService

        ''' <summary>On a slave: the master's config, fetched by SyncClientHandler.Request_Config for editing.</summary>
        Public ReadOnly Property tempConfig As clsConfig
            Get
                Dim Slave = TryCast(TMD_Server, SyncClientHandler)
                Return If(Slave Is Nothing, Nothing, Slave.Master_Config)
            End Get
        End Property

        Public Sub Exchange_Config(Config As clsConfig, Action As clsMasterEntity.eSync_Action, FromClient As Integer)
            Synchronization.Exchange_Config(Config, Action, FromClient)
        End Sub

        ''' <summary>The events the server console window listens to.</summary>
        Public Property IUIEvents As New UIEventInterface

        ''' <summary>(Re)connects the console of the dedicated server and, with Direct_Connect, the mod connection (a slave: its master).</summary>
        Public Sub Connect()
            Telnet_Con.Connect()
            If DStore.Config.Direct_Connect OrElse DStore.Config.Is_Slave_Tool Then TMD_Server.Connect()
        End Sub

        ''' <summary>
        ''' Asks for the online players: without Direct_Connect the console lists them (read by the console's
        ''' Telnet_Ergebnis_Extraction); then evGetOnlinePlayer lets the window reload the rest.
        ''' </summary>
        Public Sub GetOnlinePlayer()
            If Not DStore.Config.Direct_Connect AndAlso Telnet_Con.IsConnected Then Telnet_Con.Send_Command(Telnet.CMD_Players)
            IUIEvents.GetOnlinePlayer()
        End Sub

        ''' <summary>The in-game chat bot; it answers only while Config.ChatBotOn is set.</summary>
        Public ChatBot As ChatBot

        ''' <summary>The clock of the timetable, the offline jobs and the periodic checks.</summary>
        Public Timers As EAH_Timer

        ''' <summary>Moves the game's files between the game host and the tool.</summary>
        Public FTransfer As New clsFTransfer

        ''' <summary>The chat bridge to Discord.</summary>
        Public Discord As New clsDiscord

        ''' <summary>The file names of the inventory templates in Pfad_Inventory (GameFile.InventoryTemplates).</summary>
        Public Function GetInventoryTemplates() As List(Of String)
            Return GameFile.InventoryTemplates()
        End Function

        Public Function Copy_File(FromFolder As String, ToFolder As String, FileName As String, Backup As Boolean, NewName As String) As Boolean
            Return FileCopyHelper.Copy_File(FromFolder, ToFolder, FileName, Backup, NewName)
        End Function

        ''' <summary>Held open while this instance runs; a second instance cannot open it.</summary>
        Private m_InstanceLock As FileStream

        Private m_LastMajorFunction As Date = Date.MinValue

        ''' <summary>
        ''' True, and marks the time, when the last major function (a request to the master or the server) is at least
        ''' Mod_WaitForAnswerTimeout seconds ago; False while its answer may still come.
        ''' </summary>
        Public ReadOnly Property IsMajorFunctionTimeoutOk As Boolean
            Get
                If Now < m_LastMajorFunction.AddSeconds(DStore.Config.Mod_WaitForAnswerTimeout) Then Return False
                m_LastMajorFunction = Now
                Return True
            End Get
        End Property

        ''' <summary>The tool's stores (the SQLite files), ending with a separator.</summary>
        Public ReadOnly Property Path_Data As String
            Get
                Return Pfad_Program & "TME_Data" & Path.DirectorySeparatorChar
            End Get
        End Property

        ''' <summary>The game's folder, which holds the dedicated yaml and GameOptions.yaml.</summary>
        Public ReadOnly Property Pfad_GameDat As String
            Get
                Return WithSeparator(DStore.Config.Game_Path)
            End Get
        End Property

        ''' <summary>The players' files of the running save game.</summary>
        Public ReadOnly Property Pfad_Player As String
            Get
                Return DStore.Config.Save_Game_Path & "Players" & Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property Path_Backup As String
            Get
                Return WithSeparator(DStore.Config.Backup_Path)
            End Get
        End Property

        ''' <summary>The inventory templates (XML).</summary>
        Public ReadOnly Property Pfad_Inventory As String
            Get
                Return Path_Config & "Inventory" & Path.DirectorySeparatorChar
            End Get
        End Property

        ''' <summary>The item pictures (DevName.jpg).</summary>
        Public ReadOnly Property Pfad_Items As String
            Get
                Return Path_Config & "Items" & Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property Pfad_StructureTemplates As String
            Get
                Return Path_Config & "StructureTemplates" & Path.DirectorySeparatorChar
            End Get
        End Property

        Private Function WithSeparator(Folder As String) As String
            If String.IsNullOrEmpty(Folder) OrElse Folder.EndsWith("\") OrElse Folder.EndsWith("/") Then Return Folder
            Return Folder & Path.DirectorySeparatorChar
        End Function

        ''' <summary>
        ''' Starts the tool: makes its folders, opens the stores and loads the data. AnotherInstanceRunning is set when
        ''' another instance holds the stores (this one then saves nothing). Errors go to ErrorCallback; False when the
        ''' tool cannot start.
        ''' </summary>
        Public Function Init_Tool(ByRef AnotherInstanceRunning As Boolean, ErrorCallback As Action(Of List(Of EAH_Exception))) As Boolean
            m_ErrorCallback = ErrorCallback
            Try
                For Each Folder In {Pfad_Program & "Log", Path_Config, Pfad_Temp, Path_Data, CrossServer_Warp.Path_Import}
                    Directory.CreateDirectory(Folder)
                Next
                BaseDatabaseContext.DataFolder = Path_Data
                If m_InstanceLock Is Nothing Then
                    Try
                        m_InstanceLock = New FileStream(Path_Data & "EAH.lock", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
                    Catch ex As IOException
                    End Try
                End If
                AnotherInstanceRunning = m_InstanceLock Is Nothing
                DStore = New DataStore
                DStore.Load()
                If Not AnotherInstanceRunning Then DStore.Config.Save()
                If DStore.Config.Is_Slave_Tool Then
                    TMD_Server = New SyncClientHandler
                    Starter_Service = New clsStarterService
                Else
                    TMD_Server = New TMD_ServerConnection
                End If
                Dim Msg As String = ""
                DStore.Reload_DedicatedYaml(Msg)
                DStore.Reload_GameOptions(Msg)
                ChatBot = New ChatBot
                If DStore.Config.Is_Master_Tool AndAlso Not New Synchronization().Start() Then Log.Log("Sync listener not started on port " & DStore.Config.Sync_Port, Log.eTyp.Warning, "Init_Tool")
                Discord.Connect()
                Timers = New EAH_Timer
                If Not AnotherInstanceRunning Then Timers.Start_Global()
                Return True
            Catch ex As Exception
                Log.Log_Exception(ex, "Init_Tool")
                Return False
            End Try
        End Function

        ''' <summary>Stops the tool; with SaveData its data is written back (not by a second instance).</summary>
        Public Sub DeInit(SaveData As Boolean)
            Try
                If Timers IsNot Nothing Then Timers.Stop_Global()
                Telnet_Con.Disconnect()
                If Synchronization.Master IsNot Nothing Then Synchronization.Master.Stop()
                If Starter_Service IsNot Nothing Then Starter_Service.Dispose()
                Starter_Service = Nothing
                If ChatBot IsNot Nothing Then ChatBot.Dispose()
                ChatBot = Nothing
                If TMD_Server IsNot Nothing Then TMD_Server.Dispose()
                TMD_Server = Nothing
                Discord.DeInit()
                If DStore IsNot Nothing Then
                    If SaveData AndAlso m_InstanceLock IsNot Nothing Then DStore.Save()
                    DStore.Dispose()
                End If
            Catch ex As Exception
                Log.Log_Exception(ex, "DeInit")
            Finally
                If m_InstanceLock IsNot Nothing Then m_InstanceLock.Dispose()
                m_InstanceLock = Nothing
                m_ErrorCallback = Nothing
            End Try
        End Sub

        ''' <summary>Stores a changed player; a master sends him to its slaves.</summary>
        Public Sub ExChangePlayer(Player As clsPlayer)
            If Not DStore.Player_DA.GetAll.Cast(Of clsPlayer)().Contains(Player) Then DStore.Player_DA.Add(Player)
            DStore.Player_DA.SaveChanges()
            Synchronization.Exchange_Players({Player})
        End Sub

        ''' <summary>Asks for a file to open (or, with Save, to write); "" when cancelled.</summary>
        Public Function FileDialog(Title As String, Folder As String, Filter As String, MustExist As Boolean, FileName As String, Save As Boolean) As String
            Using Dialog As System.Windows.Forms.FileDialog = If(Save, CType(New System.Windows.Forms.SaveFileDialog, System.Windows.Forms.FileDialog), New System.Windows.Forms.OpenFileDialog)
                Dialog.Title = Title
                Dialog.InitialDirectory = Folder
                Dialog.Filter = Filter
                Dialog.CheckFileExists = MustExist
                Dialog.FileName = FileName
                If Dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then Return Dialog.FileName
            End Using
            Return ""
        End Function

        ''' <summary>Asks for a folder; "" when cancelled.</summary>
        Public Function FolderDialog(Title As String, Folder As String, NewFolder As Boolean) As String
            Using Dialog As New System.Windows.Forms.FolderBrowserDialog With {.Description = Title, .SelectedPath = Folder, .ShowNewFolderButton = NewFolder}
                If Dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then Return Dialog.SelectedPath
            End Using
            Return ""
        End Function
    End Module
End Namespace
