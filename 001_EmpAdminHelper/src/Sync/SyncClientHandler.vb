Imports System.Threading
Imports EmpAdminHelper.Sync

''' <summary>
''' A slave tool's Sys.TMD_Server. Besides the connection to the server-side mod (its base, used with
''' Direct_Connect), it keeps a second connection: to the master tool at Sync_IP:Sync_Port, logged in with Sync_PW.
''' Through it the slave fetches the master's data (Get_Data, Request_Config, ReloadData) and the shared calls of
''' Synchronization reach the master. A lost connection is made again on the next call. What the master sends on its
''' own (the changes of other slaves or of the master) is stored as a Get_Data answer is.
''' All settings come from Sys.DStore.Config.
''' </summary>
Public Class SyncClientHandler
    Inherits TMD_ServerConnection

    Private Const Source As String = "Sync"

    Private m_Channel As SyncChannel
    Private ReadOnly m_ConnectLock As New Object

    ''' <summary>The master's config, as Request_Config fetched it or the master last sent it (the settings window edits it).</summary>
    Public Property Master_Config As clsConfig

    Private Shared ReadOnly Property Config As clsConfig
        Get
            Return Sys.DStore.Config
        End Get
    End Property

    ''' <summary>
    ''' Connects to the master and logs in (the rights it grants go to GrantedAccessLevel), and with Direct_Connect to
    ''' the mod; open connections are closed first. True when the master let this tool in.
    ''' </summary>
    Public Overrides Function Connect() As Boolean
        If Config.Direct_Connect Then MyBase.Connect() Else Disconnect()
        Return Channel(True) IsNot Nothing
    End Function

    ''' <summary>Logs out from the master and closes both connections.</summary>
    Public Overrides Sub Disconnect()
        Dim Old = Interlocked.Exchange(m_Channel, Nothing)
        If Old IsNot Nothing Then
            Old.Send(SCmd.Sync_LogOut, 0, Nothing)
            Old.Close()
        End If
        MyBase.Disconnect()
    End Sub

    ''' <summary>The logged-in connection to the master; when there is none, one is made if Connect is set (else Nothing).</summary>
    Private Function Channel(Connect As Boolean) As SyncChannel
        Dim Current = m_Channel
        If Current IsNot Nothing AndAlso Current.IsOpen Then Return Current
        If Not Connect Then Return Nothing
        Dim Refusal As String = ""
        SyncLock m_ConnectLock
            Current = m_Channel
            If Current IsNot Nothing AndAlso Current.IsOpen Then Return Current
            Dim Answer As ModPackage = Nothing
            Current = SyncChannel.LogIn(Config.Sync_IP, Config.Sync_Port, Config.Sync_PW, Config.Mod_WaitForAnswerTimeout, AddressOf Receive_Master, Answer, Refusal)
            If Current IsNot Nothing Then
                Config.GrantedAccessLevel = CType(CInt(Answer.GetData(Of PLong)().pLng), eSlaveRights)
                m_Channel = Current
            End If
        End SyncLock
        ' Logged outside the lock: a warning reaches the error callback, which sends errors through this connection.
        If Current Is Nothing Then Log.Log("Master at " & Config.Sync_IP & ":" & Config.Sync_Port & ": " & Refusal, Log.eTyp.Warning, Source)
        Return Current
    End Function

    ''' <summary>
    ''' Sends to the master. With Connect: connecting first when needed, then waiting for its answer (Ok when it took
    ''' the message). Without: only over an open connection and without waiting (Ok when sent).
    ''' </summary>
    Friend Function Send_Master(Cmd As SCmd, Data As Object, Connect As Boolean) As eTCPAntwortResult
        Dim Answer As ModPackage = Nothing
        If Connect Then Return Request_Master(Cmd, Data, Answer)
        Dim Current = Channel(False)
        Return If(Current IsNot Nothing AndAlso Current.Send(Cmd, 0, Data), eTCPAntwortResult.Ok, eTCPAntwortResult.Error)
    End Function

    ''' <summary>A request to the master, waiting Mod_WaitForAnswerTimeout seconds for the answer.</summary>
    Private Function Request_Master(Cmd As SCmd, Data As Object, ByRef Answer As ModPackage) As eTCPAntwortResult
        Dim Current = Channel(True)
        If Current Is Nothing Then Return eTCPAntwortResult.Error
        Return Current.Request(Cmd, Data, Config.Mod_WaitForAnswerTimeout, Answer)
    End Function

    ''' <summary>What the master sends on its own: its config, rows changed elsewhere, players and factions, the end of the connection.</summary>
    Private Sub Receive_Master(Channel As SyncChannel, Package As ModPackage)
        Dim Exchange As eDataExchange
        If Package.Cmd = SCmd.Sync_Event_Config Then
            Master_Config = Synchronization.Config_FromMessage(Package)
        ElseIf Package.Cmd = SCmd.Sync_Event_Close Then
            Channel.Close()
        ElseIf Package.Cmd = SCmd.Sync_Event_PlayerExchange Then
            Dim Rows = clsMasterEntity.FromMessage(Package)
            OnUiThread(Sub() SyncData.Apply(Sys.DStore.Player_Col, Rows))
        ElseIf Package.Cmd = SCmd.Sync_Event_FactionExchange Then
            SyncData.Store_Factions(clsMasterEntity.FromMessage(Package))
        ElseIf SyncData.ExchangeCmds.TryGetValue(Package.Cmd, Exchange) Then
            Store_Data(Exchange, clsMasterEntity.FromMessage(Package))
        End If
    End Sub

    ''' <summary>
    ''' Rows of the master: the chat bot options become Sys.tempChatBotOption and the autominers Sys.tempAM (for
    ''' editing); the rest goes into the stores (by Id) and sets the kind's LastUpdate mark.
    ''' </summary>
    Private Shared Sub Store_Data(Exchange As eDataExchange, Rows As List(Of clsMasterEntity))
        Select Case Exchange
            Case eDataExchange.ChatBotOption
                Dim Col As New clsChatBotOption_Col
                Col.AddRange(Rows.Select(Function(x) x.ToEntity(Of clsChatBotOption)()))
                Sys.tempChatBotOption = Col
            Case eDataExchange.Autominer
                Sys.tempAM = Rows.Select(Function(x) x.ToEntity(Of clsAutoMiner)()).ToList()
            Case Else
                SyncData.Store(Exchange, Rows, Config)
        End Select
    End Sub

    ''' <summary>
    ''' Fetches from the master the rows of the kind: of the logs and statistics those dated after FromDate, of the
    ''' other tables all. Ok when they were stored; Error when the master has no such data or cannot be reached.
    ''' </summary>
    Public Overrides Function Get_Data(Exchange As eDataExchange, Optional FromDate As Date = Nothing) As eTCPAntwortResult
        Dim Answer As ModPackage = Nothing
        Dim Result = Request_Master(SCmd.Sync_Request_Data, New DataExchange_Request(Exchange, FromDate), Answer)
        If Result = eTCPAntwortResult.Ok Then Store_Data(Exchange, clsMasterEntity.FromMessage(Answer))
        Return Result
    End Function

    ''' <summary>Fetches the master's timetable into Sys.tempTimeTable for editing.</summary>
    Public Overrides Function Request_TimeTable() As eTCPAntwortResult
        Dim Answer As ModPackage = Nothing
        Dim Result = Request_Master(SCmd.Sync_Request_TimeTable, Nothing, Answer)
        If Result = eTCPAntwortResult.Ok Then Sys.tempTimeTable = Synchronization.TimeTable_FromMessage(Answer)
        Return Result
    End Function

    ''' <summary>Fetches the master's config into Master_Config.</summary>
    Public Function Request_Config() As eTCPAntwortResult
        Dim Answer As ModPackage = Nothing
        Dim Result = Request_Master(SCmd.Sync_Request_Config, Nothing, Answer)
        If Result = eTCPAntwortResult.Ok Then Master_Config = Synchronization.Config_FromMessage(Answer)
        Return Result
    End Function

    ''' <summary>
    ''' Fetches every kind kept in the stores again: the logs and statistics since FromDate, the tables whole; the master
    ''' sends its players and factions first.
    ''' </summary>
    Public Sub ReloadData(FromDate As Date)
        If Channel(True) Is Nothing Then Exit Sub
        Dim Answer As ModPackage = Nothing
        Request_Master(SCmd.Sync_ReloadData, Nothing, Answer)
        For Each Exchange In SyncData.Stored
            Dim Result = Get_Data(Exchange, FromDate)
            If Result <> eTCPAntwortResult.Ok Then Log.Log("Reload of " & Exchange.ToString() & " from the master: " & Result.ToString(), Log.eTyp.Information, Source)
        Next
    End Sub
End Class
