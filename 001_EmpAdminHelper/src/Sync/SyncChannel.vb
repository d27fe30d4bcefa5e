Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports EmpAdminHelper.Sync

''' <summary>
''' One TCP connection between two copies of the tool (master and slave, or a slave and the starter service), in the
''' framing of ModPackage. Requests carry a number of their own; the answer carries the same number and goes to the
''' waiting request. Everything else (requests of the other side, and messages it sends on its own with number 0)
''' goes to the receive action on the reader thread.
''' </summary>
Friend Class SyncChannel
    Implements IDisposable

    ''' <summary>Seconds a connection attempt may take.</summary>
    Private Const ConnectTimeoutSeconds As Integer = 5

    Public ReadOnly Client As TcpClient
    Private ReadOnly m_Stream As NetworkStream
    Private ReadOnly m_WriteLock As New Object
    Private m_LastRequestNo As Integer
    Private ReadOnly m_Waiting As New Dictionary(Of Integer, Waiter)
    Private m_Closed As Integer

    ''' <summary>The listener's number for this connection (counting from 1).</summary>
    Public Property Number As Integer
    ''' <summary>The other side's name from its login.</summary>
    Public Property ID As String = ""
    Public Property LoggedIn As Boolean

    Private Class Waiter
        Public ReadOnly Done As New ManualResetEventSlim(False)
        ''' <summary>The answer; Nothing when the connection ended first.</summary>
        Public Answer As ModPackage
    End Class

    Public Sub New(Client As TcpClient)
        Me.Client = Client
        m_Stream = Client.GetStream()
    End Sub

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return m_Closed = 0
        End Get
    End Property

    ''' <summary>Connects to Host:Port; Nothing (with the reason in Failure) when that fails.</summary>
    Public Shared Function Open(Host As String, Port As Integer, ByRef Failure As String) As SyncChannel
        Dim Client As New TcpClient
        Try
            If Not Client.ConnectAsync(Host, Port).Wait(TimeSpan.FromSeconds(ConnectTimeoutSeconds)) Then Throw New TimeoutException()
        Catch ex As Exception
            Client.Close()
            Failure = "no connection to " & Host & ":" & Port & ": " & If(ex.InnerException, ex).Message
            Return Nothing
        End Try
        Return New SyncChannel(Client)
    End Function

    ''' <summary>
    ''' Connects to Host:Port and logs in with the password: LogInData carries this machine's name, the time, the check
    ''' (Synchronization.LogIn_Check) and the version. Gives the channel with the LogInOk message in Answer, or Nothing
    ''' with the reason in Refusal. OnReceive gets what the other side sends on its own.
    ''' </summary>
    Public Shared Function LogIn(Host As String, Port As Integer, Password As String, WaitSeconds As Integer,
                                 OnReceive As Action(Of SyncChannel, ModPackage), ByRef Answer As ModPackage, ByRef Refusal As String) As SyncChannel
        Dim Channel = Open(Host, Port, Refusal)
        If Channel Is Nothing Then Return Nothing
        Channel.Start(OnReceive)
        Dim Time = Date.UtcNow, ID = Environment.MachineName
        Dim Data As New LogInData(Time, ID, Synchronization.LogIn_Check(ID, Time, Password), Global.A.GlobalSettings.CompatibleVersion)
        Dim Result = Channel.Request(SCmd.Sync_LogIn, Data, WaitSeconds, Answer)
        If Result = eTCPAntwortResult.Ok AndAlso Answer.Cmd = SCmd.Sync_LogInOk Then
            Channel.LoggedIn = True
            Return Channel
        End If
        Refusal = If(Answer IsNot Nothing AndAlso Answer.Cmd = SCmd.Sync_Event_Error, Answer.GetData(Of PString)().pstr, "no login answer (" & Result.ToString() & ")")
        Channel.Close()
        Return Nothing
    End Function

    ''' <summary>Starts the reader thread; OnClosed runs once the connection has ended.</summary>
    Public Sub Start(OnReceive As Action(Of SyncChannel, ModPackage), Optional OnClosed As Action(Of SyncChannel) = Nothing)
        Call New Thread(Sub() ReadLoop(OnReceive, OnClosed)) With {.IsBackground = True, .Name = "Sync"}.Start()
    End Sub

    Private Sub ReadLoop(OnReceive As Action(Of SyncChannel, ModPackage), OnClosed As Action(Of SyncChannel))
        Try
            Do
                Dim Package = ModPackage.Read(m_Stream)
                If Package Is Nothing Then Exit Do
                If Answered(Package) OrElse OnReceive Is Nothing Then Continue Do
                Try
                    OnReceive(Me, Package)
                Catch ex As Exception
                    Log.Log_Exception(ex, "Sync " & Package.Cmd.ToString())
                End Try
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Log.Log_Exception(ex, "Sync: unreadable message")
        End Try
        Close()
        If OnClosed IsNot Nothing Then OnClosed(Me)
    End Sub

    ''' <summary>Hands an answer to the request waiting for it; False when no request waits for its number.</summary>
    Private Function Answered(Package As ModPackage) As Boolean
        If Package.RequestNo = 0 Then Return False
        Dim W As Waiter = Nothing
        SyncLock m_Waiting
            If Not m_Waiting.TryGetValue(Package.RequestNo, W) Then Return False
        End SyncLock
        W.Answer = Package
        W.Done.Set()
        Return True
    End Function

    ''' <summary>Writes one message (RequestNo 0: one sent on its own); False when the connection is gone.</summary>
    Public Function Send(Cmd As SCmd, RequestNo As Integer, Data As Object) As Boolean
        If Not IsOpen Then Return False
        Try
            SyncLock m_WriteLock
                Call New ModPackage(Cmd, RequestNo, Data).Write(m_Stream)
            End SyncLock
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
            Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a request and waits WaitSeconds for its answer: Ok (the answer in Answer), Error for Sync_Event_Error or
    ''' a lost connection, NoAnswer when the time ran out.
    ''' </summary>
    Public Function Request(Cmd As SCmd, Data As Object, WaitSeconds As Integer, ByRef Answer As ModPackage) As eTCPAntwortResult
        Dim W As New Waiter
        Dim No = Interlocked.Increment(m_LastRequestNo)
        SyncLock m_Waiting
            m_Waiting(No) = W
        End SyncLock
        Try
            If Not Send(Cmd, No, Data) Then Return eTCPAntwortResult.Error
            If Not W.Done.Wait(TimeSpan.FromSeconds(Math.Max(WaitSeconds, 0))) Then Return eTCPAntwortResult.NoAnswer
            Answer = W.Answer
            Return If(Answer Is Nothing OrElse Answer.Cmd = SCmd.Sync_Event_Error, eTCPAntwortResult.Error, eTCPAntwortResult.Ok)
        Finally
            SyncLock m_Waiting
                m_Waiting.Remove(No)
            End SyncLock
        End Try
    End Function

    ''' <summary>Closes the connection; requests still waiting end as Error.</summary>
    Public Sub Close()
        If Interlocked.Exchange(m_Closed, 1) = 1 Then Exit Sub
        Client.Close()
        SyncLock m_Waiting
            For Each W In m_Waiting.Values
                W.Done.Set()
            Next
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub
End Class

''' <summary>
''' The listening side of the sync (the master at Sync_Port, the starter service at SyncStarter_Port): it accepts
''' connections on every address of the machine. A new connection must log in first (within LogInTimeoutSeconds):
''' a Sync_LogIn with the right check and version gets Sync_LogInOk (with the data LogInOk gives for the connection), anything else
''' Sync_Event_Error and the end of the connection. After the login, Sync_LogOut and Sync_Event_Close end it, and
''' every other message goes to the receive action (on the connection's reader thread).
''' </summary>
Friend Class SyncListener
    Private Const LogInTimeoutSeconds As Integer = 10

    Private ReadOnly m_Port As Integer
    Private ReadOnly m_Password As Func(Of String)
    Private ReadOnly m_LogInOk As Func(Of SyncChannel, Object)
    Private ReadOnly m_Receive As Action(Of SyncChannel, ModPackage)
    Private ReadOnly m_Source As String
    Private m_Listener As TcpListener
    Private ReadOnly m_Channels As New List(Of SyncChannel)
    Private m_LastNumber As Integer

    Public Sub New(Port As Integer, Password As Func(Of String), LogInOk As Func(Of SyncChannel, Object), Receive As Action(Of SyncChannel, ModPackage), Source As String)
        m_Port = Port
        m_Password = Password
        m_LogInOk = LogInOk
        m_Receive = Receive
        m_Source = Source
    End Sub

    ''' <summary>Starts listening; False when the port cannot be opened.</summary>
    Public Function Start() As Boolean
        Dim Listener As New TcpListener(IPAddress.Any, m_Port)
        Try
            Listener.Start()
        Catch ex As SocketException
            Log.Log("Cannot listen on port " & m_Port & ": " & ex.Message, Log.eTyp.Warning, m_Source)
            Return False
        End Try
        m_Listener = Listener
        Call New Thread(Sub() AcceptLoop(Listener)) With {.IsBackground = True, .Name = m_Source & " listener"}.Start()
        Return True
    End Function

    Private Sub AcceptLoop(Listener As TcpListener)
        Try
            Do
                Dim Client = Listener.AcceptTcpClient()
                Client.ReceiveTimeout = LogInTimeoutSeconds * 1000
                Dim Channel As New SyncChannel(Client) With {.Number = Interlocked.Increment(m_LastNumber)}
                SyncLock m_Channels
                    m_Channels.Add(Channel)
                End SyncLock
                Channel.Start(AddressOf Receive, AddressOf Closed)
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
        End Try
    End Sub

    Private Sub Closed(Channel As SyncChannel)
        SyncLock m_Channels
            m_Channels.Remove(Channel)
        End SyncLock
        If Channel.LoggedIn Then Log.Log(Channel.ID & " disconnected", Log.eTyp.Information, m_Source)
    End Sub

    Private Sub Receive(Channel As SyncChannel, Package As ModPackage)
        If Channel.LoggedIn Then
            If Package.Cmd = SCmd.Sync_LogOut OrElse Package.Cmd = SCmd.Sync_Event_Close Then
                Channel.Close()
            Else
                m_Receive(Channel, Package)
            End If
            Exit Sub
        End If

        Dim Refusal As String = "log in first"
        Dim ID As String = ""
        If Package.Cmd = SCmd.Sync_LogIn Then
            Dim Data = Package.GetData(Of LogInData)()
            ID = Data.ID
            Refusal = Synchronization.LogIn_Refusal(Data, m_Password())
        End If
        If Refusal <> "" Then
            Log.Log("Login of " & ID & " refused: " & Refusal, Log.eTyp.Warning, m_Source)
            Channel.Send(SCmd.Sync_Event_Error, Package.RequestNo, New PString(Refusal))
            Channel.Close()
            Exit Sub
        End If
        Channel.ID = ID
        Channel.LoggedIn = True
        Channel.Client.ReceiveTimeout = 0
        Channel.Send(SCmd.Sync_LogInOk, Package.RequestNo, If(m_LogInOk Is Nothing, Nothing, m_LogInOk(Channel)))
        Log.Log(ID & " logged in", Log.eTyp.Information, m_Source)
    End Sub

    ''' <summary>The connections that have logged in.</summary>
    Public Function LoggedIn() As List(Of SyncChannel)
        SyncLock m_Channels
            Return m_Channels.Where(Function(x) x.LoggedIn AndAlso x.IsOpen).ToList()
        End SyncLock
    End Function

    ''' <summary>Stops listening; every connection gets Sync_Event_Close and is closed.</summary>
    Public Sub [Stop]()
        If m_Listener IsNot Nothing Then m_Listener.Stop()
        m_Listener = Nothing
        Dim Channels As List(Of SyncChannel)
        SyncLock m_Channels
            Channels = m_Channels.ToList()
        End SyncLock
        For Each Channel In Channels
            If Channel.LoggedIn Then Channel.Send(SCmd.Sync_Event_Close, 0, Nothing)
            Channel.Close()
        Next
    End Sub
End Class
