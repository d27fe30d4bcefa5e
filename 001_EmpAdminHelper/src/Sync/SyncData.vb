Imports EmpAdminHelper.Sync
Imports SyncAction = EmpAdminHelper.clsMasterEntity.eSync_Action

''' <summary>
''' Where the data of each eDataExchange kind is kept, for the sync: its data access, its entity class, the date of a
''' row (for the logs and statistics) and the config's LastUpdate mark of the kind. The chat bot options are not
''' here: the master keeps them in DStore.ChatBotOption_Col. Combat log and errors have no store.
''' </summary>
Friend NotInheritable Class SyncData

    Private Class Kind
        Public Access As Func(Of BaseDataAccess)
        Public EntityType As Type
        Public DateOf As Func(Of BaseEntity, Date)
        Public Mark As Action(Of clsConfig, Date)
    End Class

    Private Shared Function NewKind(Of T As BaseEntity)(Access As Func(Of BaseDataAccess), Optional DateOf As Func(Of T, Date) = Nothing,
                                                  Optional Mark As Action(Of clsConfig, Date) = Nothing) As Kind
        Return New Kind With {.Access = Access, .EntityType = GetType(T), .Mark = Mark,
                              .DateOf = If(DateOf Is Nothing, Nothing, Function(x As BaseEntity) DateOf(CType(x, T)))}
    End Function

    Private Shared ReadOnly Kinds As New Dictionary(Of eDataExchange, Kind) From {
        {eDataExchange.Playfield, NewKind(Of clsPlayfield)(Function() New Playfield_DataAccess)},
        {eDataExchange.AddOfflineJob, NewKind(Of clsOffline_Job)(Function() New Offline_Job_DataAccess)},
        {eDataExchange.Item, NewKind(Of clsItem)(Function() New Item_DataAccess)},
        {eDataExchange.Autominer, NewKind(Of clsAutoMiner)(Function() New Autominer_DataAccess)},
        {eDataExchange.PlayfieldLog, NewKind(Of clsPlayfield_Log)(Function() New Playfield_Log_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_Playfield_Log = d)},
        {eDataExchange.StructureLog, NewKind(Of clsStructure_Log)(Function() New Structure_Log_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_Structure_Log = d)},
        {eDataExchange.ChatBotLog, NewKind(Of clsChatBot_Log)(Function() New ChatBot_Log_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_ChatBot_Log = d)},
        {eDataExchange.PlayerActivity, NewKind(Of clsPlayerActivity)(Function() New PlayerActivity_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_PlayerActivity = d)},
        {eDataExchange.PlayerWarnings, NewKind(Of clsPlayerWarning_Log)(Function() New PlayerWarning_Log_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_PlayerWarning_Log = d)},
        {eDataExchange.CoordinateLog, NewKind(Of clsEntity_Coordinates_Log)(Function() New Entity_Coordinates_Log_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_Coordinates_Log = d)},
        {eDataExchange.Chat, NewKind(Of clsChat)(Function() New Chat_DataAccess, Function(x) x.DateT)},
        {eDataExchange.Statistics_Dedi, NewKind(Of clsStatistics_Dedi)(Function() New Statistics_Dedi_DataAccess, Function(x) x.EventTime, Sub(c, d) c.LastUpdate_Statistics_Dedi = d)},
        {eDataExchange.Statistics_Playfield, NewKind(Of clsStatistics_Playfield)(Function() New Statistics_Playfield_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_Statistics_Playfield = d)},
        {eDataExchange.CrossServerWarp_Config, NewKind(Of clsCrossServer_Config)(Function() New CrossServer_Config_DataAccess)},
        {eDataExchange.Player_Log, NewKind(Of clsPlayer_Log)(Function() New Player_Log_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_Player_Log = d)},
        {eDataExchange.FactionActivity, NewKind(Of clsFactionActivity)(Function() New FactionActivity_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_FactionActivity = d)},
        {eDataExchange.Structures, NewKind(Of clsStructure)(Function() New Structure_DataAccess, Mark:=Sub(c, d) c.LastUpdate_Structures = d)},
        {eDataExchange.Achievements, NewKind(Of clsAchievement)(Function() New Achievement_DataAccess)},
        {eDataExchange.PlayerAchievements, NewKind(Of clsPlayerAchievement)(Function() New PlayerAchievement_DataAccess)},
        {eDataExchange.Intruder_Log, NewKind(Of clsIntruder_Log)(Function() New Intruder_Log_DataAccess, Function(x) x.DateT, Sub(c, d) c.LastUpdate_Intruder_Log = d)}}

    ''' <summary>The kinds kept in the stores, which a slave's ReloadData fetches (the autominers only go to Sys.tempAM).</summary>
    Public Shared ReadOnly Property Stored As IEnumerable(Of eDataExchange)
        Get
            Return Kinds.Keys.Where(Function(x) x <> eDataExchange.Autominer)
        End Get
    End Property

    ''' <summary>The commands that carry a list of rows (clsMasterEntity) of a kind, sent by Exchange_*.</summary>
    Public Shared ReadOnly ExchangeCmds As New Dictionary(Of SCmd, eDataExchange) From {
        {SCmd.Sync_Event_PlayfieldExchange, eDataExchange.Playfield},
        {SCmd.Sync_Event_AchievementsExchange, eDataExchange.Achievements},
        {SCmd.Sync_Event_PlayerAchievementsExchange, eDataExchange.PlayerAchievements},
        {SCmd.Sync_Event_ChatBotOptionExchange, eDataExchange.ChatBotOption}}

    ''' <summary>
    ''' The rows of the kind for a slave: of the logs and statistics those their data access gives as newer than
    ''' FromDate (Get_Latest), of the structure log those dated after FromDate, of the other tables all. Nothing for a
    ''' kind without a store.
    ''' </summary>
    Public Shared Function Read(Exchange As eDataExchange, FromDate As Date) As List(Of clsMasterEntity)
        Dim Kind As Kind = Nothing
        If Not Kinds.TryGetValue(Exchange, Kind) Then Return Nothing
        Using da As BaseDataAccess = Kind.Access()
            Dim Rows As IEnumerable(Of BaseEntity)
            If TypeOf da Is BaseLogDataAccess Then
                Rows = DirectCast(da, BaseLogDataAccess).Get_Latest(FromDate)
            ElseIf TypeOf da Is BaseStatDataAccess Then
                Rows = DirectCast(da, BaseStatDataAccess).Get_Latest(FromDate)
            Else
                Rows = da.GetAll.Cast(Of BaseEntity)()
                If Kind.DateOf IsNot Nothing Then Rows = Rows.Where(Function(x) Kind.DateOf(x) > FromDate)
            End If
            Return Rows.Select(Function(x) clsMasterEntity.FromEntity(x, SyncAction.Update_Or_Insert)).ToList()
        End Using
    End Function

    ''' <summary>
    ''' Stores rows of the kind that came from the other side (see Apply) and, when Config is given, sets the kind's
    ''' LastUpdate mark: to the date of the newest row received (unchanged when none came), or to now for a kind whose
    ''' rows carry no date. False for a kind without a store.
    ''' </summary>
    Public Shared Function Store(Exchange As eDataExchange, Rows As List(Of clsMasterEntity), Config As clsConfig) As Boolean
        Dim Kind As Kind = Nothing
        If Not Kinds.TryGetValue(Exchange, Kind) Then Return False
        Store(Kind, Rows, Config)
        Return True
    End Function

    ''' <summary>The factions the master sends (with the players, at login and reload), stored as Store stores a kind's rows.</summary>
    Public Shared Sub Store_Factions(Rows As List(Of clsMasterEntity))
        Store(NewKind(Of clsFaction)(Function() New Faction_DataAccess), Rows, Nothing)
    End Sub

    Private Shared Sub Store(Kind As Kind, Rows As List(Of clsMasterEntity), Config As clsConfig)
        Dim Newest = Date.MinValue
        Using da As BaseDataAccess = Kind.Access()
            For Each Row In Rows
                Dim Entity = If(Row.Id = 0, Nothing, da.GetEntity(Row.Id))
                If Row.Action = SyncAction.Delete Then
                    If Entity IsNot Nothing Then da.Remove(Entity, False)
                    Continue For
                End If
                If Entity Is Nothing Then
                    Entity = Row.ToEntity(Kind.EntityType)
                    da.Add(Entity)
                Else
                    Row.CopyTo(Entity)
                End If
                If Kind.DateOf IsNot Nothing AndAlso Kind.DateOf(Entity) > Newest Then Newest = Kind.DateOf(Entity)
            Next
            da.SaveChanges()
        End Using
        If Config IsNot Nothing AndAlso Kind.Mark IsNot Nothing Then
            If Kind.DateOf Is Nothing Then
                Kind.Mark(Config, Now)
            ElseIf Newest > Date.MinValue Then
                Kind.Mark(Config, Newest)
            End If
        End If
    End Sub

    ''' <summary>Applies rows to a collection the same way: update or add by Id (Id 0 adds), or remove.</summary>
    Public Shared Sub Apply(Of T As BaseEntity)(Col As List(Of T), Rows As List(Of clsMasterEntity))
        SyncLock Col
            For Each Row In Rows
                Dim Id = Row.Id
                Dim Entity = If(Id = 0, Nothing, Col.FirstOrDefault(Function(x) x.Id = Id))
                If Row.Action = SyncAction.Delete Then
                    If Entity IsNot Nothing Then Col.Remove(Entity)
                ElseIf Entity Is Nothing Then
                    Col.Add(Row.ToEntity(Of T)())
                Else
                    Row.CopyTo(Entity)
                End If
            Next
        End SyncLock
    End Sub
End Class
