''' <summary>
''' The tool's data in memory (Sys.DStore): the config, the collections the windows bind to, and the loaded game files.
''' Load fills the collections from the stores, Save writes them back (Sys.Init_Tool / Sys.DeInit).
''' </summary>
Public Class DataStore
    Implements IDisposable

    ''' <summary>The tool's settings (Settings rows of the Dat store).</summary>
    Public Property Config As New clsConfig

    ''' <summary>The game's GameOptions.yaml, as last read by Reload_GameOptions.</summary>
    Public Property GameOptions As EAH_GameOptions

    ''' <summary>The dedicated server's yaml (Config.Dedicated in the game folder), as last read by Reload_DedicatedYaml.</summary>
    Public Property Dedicated_Config As EAH_DedicatedConfig

    ''' <summary>Reads the dedicated yaml again; False with the reason in Msg when it cannot be read.</summary>
    Public Function Reload_DedicatedYaml(ByRef Msg As String) As Boolean
        Try
            Dedicated_Config = EAH_DedicatedConfig.FromDedicatedConfig(DedicatedYamlData.Deserialize(Sys.Sys.Pfad_GameDat & Config.Dedicated))
            Return True
        Catch ex As Exception
            Msg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Reads GameOptions.yaml again; False with the reason in Msg when it cannot be read.</summary>
    Public Function Reload_GameOptions(ByRef Msg As String) As Boolean
        Try
            GameOptions = EAH_GameOptions.FromGameOptions(GameOptionsYamlData.Deserialize(Sys.Sys.Pfad_GameDat & clsDedicated.GameOptionsFile))
            Return True
        Catch ex As Exception
            Msg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>The Dat store of the window sizes, chat bot options and admin profiles, open while the tool runs.</summary>
    Private ReadOnly m_Dat As New EAH_Dat_DatabaseContext
    Private m_Loaded As Boolean

    ''' <summary>The Dat store's players, open while the tool runs; its rows are the players of Player_Col.</summary>
    Public ReadOnly Property Player_DA As New Player_DataAccess
    Public ReadOnly Property Player_Col As New clsPlayer_Col
    Public ReadOnly Property OnlinePlayer_Col As New clsOnlinePlayer_Col
    Public ReadOnly Property WindowSize_Col As New clsWindowSize_Col
    Public ReadOnly Property Chat_Col As New clsChat_Col
    Public ReadOnly Property ChatBotOption_Col As New clsChatBotOption_Col
    Public ReadOnly Property Item_Col As New clsItem_Col
    Public ReadOnly Property AdminProfile_Col As New clsAdminProfile_Col
    Public ReadOnly Property DevLogMark_Col As New clsDevLogMark_Col
    ''' <summary>The timetable (rows of the Dat store), carried out by Sys.Timers.</summary>
    Public ReadOnly Property Timetable_Col As New clsTimetable_Col
    ''' <summary>The game's processes (Check_Active_Prozess).</summary>
    Public ReadOnly Property Prozess_Col As New clsProzess_Col
    ''' <summary>The block counts the server sent, one entry per structure asked for (TMD_Server.Structure_GetBlockStatistics).</summary>
    Public ReadOnly Property Structure_BlockStatistics_Col As New clsStructure_BlockStatistics_Col

    ''' <summary>The planets of the Dat store's playfields, by name (read from the store on each use).</summary>
    Public ReadOnly Property Playfield_Planets As Dictionary(Of String, clsPlayfield)
        Get
            Dim Planets As New Dictionary(Of String, clsPlayfield)
            Using da As New Playfield_DataAccess
                For Each Playfield In da.GetAll.Cast(Of clsPlayfield)().Where(Function(x) x.IsPlanet AndAlso x.Name IsNot Nothing)
                    Planets(Playfield.Name) = Playfield
                Next
            End Using
            Return Planets
        End Get
    End Property

    ''' <summary>The players active in the last 7 days with more than 500 hours of play.</summary>
    Public ReadOnly Property ActivePlayer As Integer
        Get
            Return Player_Col.Where(Function(x) x.Last_Activity >= Now.AddDays(-7) AndAlso x.Playtime_Hours > 500).Count()
        End Get
    End Property

    ''' <summary>The players who joined in the last 14 days.</summary>
    Public ReadOnly Property NewPlayer As Integer
        Get
            Return Player_Col.Where(Function(x) x.Creation >= Now.AddDays(-14)).Count()
        End Get
    End Property

    ''' <summary>Forgets what belonged to the old game, as the fresh-start window chose (FreshStart.Start).</summary>
    Public Sub DoFreshStart(Options As clsFreshStart)
        FreshStart.Start(Me, Options)
    End Sub

    ''' <summary>Reads Item_Col again from the Dat store (after the item list was edited).</summary>
    Public Sub ReloadItems()
        Using da As New Item_DataAccess
            Item_Col.Clear()
            Item_Col.AddRange(da.GetAll.Cast(Of clsItem)())
        End Using
    End Sub

    ''' <summary>Fills the config, players, items, chat bot options, admin profiles and window sizes from the stores.</summary>
    Public Sub Load()
        Config = clsConfig.Load()
        Player_Col.Clear()
        Player_Col.AddRange(Player_DA.GetAll.Cast(Of clsPlayer)())
        Player_Col.DataAccess = Player_DA
        ReloadItems()
        Fill(ChatBotOption_Col, m_Dat.Table(Of clsChatBotOption)())
        Fill(AdminProfile_Col, m_Dat.Table(Of clsAdminProfile)())
        Fill(WindowSize_Col, m_Dat.Table(Of clsWindowSize)())
        Fill(Timetable_Col, m_Dat.Table(Of clsTimetable)())
        m_Loaded = True
    End Sub

    ''' <summary>
    ''' Writes the players, chat bot options, admin profiles, window sizes and the config back: new entries are added, changed
    ''' ones updated, those no longer in their collection deleted. Items are edited in their own window and not
    ''' written here. Does nothing before Load, so an unloaded store is never emptied.
    ''' </summary>
    Public Sub Save()
        If Not m_Loaded Then Exit Sub
        Dim Stored = Player_DA.GetAll.Cast(Of clsPlayer)().ToList()
        For Each Player In Stored.Except(Player_Col).ToList()
            Player_DA.Remove(Player, False)
        Next
        For Each Player In Player_Col.Except(Stored).ToList()
            Player_DA.Add(Player)
        Next
        Player_DA.SaveChanges()
        WriteBack(ChatBotOption_Col, m_Dat.Table(Of clsChatBotOption)())
        WriteBack(AdminProfile_Col, m_Dat.Table(Of clsAdminProfile)())
        WriteBack(WindowSize_Col, m_Dat.Table(Of clsWindowSize)())
        WriteBack(Timetable_Col, m_Dat.Table(Of clsTimetable)())
        m_Dat.SaveChanges()
        Config.Save()
    End Sub

    ''' <summary>Closes the stores kept open while the tool runs.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Player_DA.Dispose()
        m_Dat.Dispose()
    End Sub

    Private Shared Sub Fill(Of T As {BaseEntity, New})(Col As List(Of T), Table As EntityTable(Of T))
        Col.Clear()
        Col.AddRange(Table.List)
    End Sub

    Private Shared Sub WriteBack(Of T As {BaseEntity, New})(Col As List(Of T), Table As EntityTable(Of T))
        For Each Entity In Table.List.Except(Col).ToList()
            Table.Remove(Entity)
        Next
        For Each Entity In Col.Except(Table.List).ToList()
            Table.Add(Entity)
        Next
    End Sub
End Class
