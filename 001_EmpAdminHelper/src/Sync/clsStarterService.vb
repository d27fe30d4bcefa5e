Imports EmpAdminHelper.Sync
Imports EmpAdminHelper.SyncStarter

''' <summary>
''' The starter service (Sys.Starter_Service), which starts the master tool on its machine when asked by a slave.
''' StartTool is the slave's side: it logs in at Sync_IP:SyncStarter_Port with Sync_PW and sends
''' Sync_Request_StartTool. Listen is the side on the master's machine: it listens on SyncStarter_Port, lets in a
''' login with the sync password and this version, and answers Sync_Request_StartTool by running StartAction
''' (Sync_Event_Ok, or Sync_Event_Error when that failed). The settings come from the store's config.
''' </summary>
Public Class clsStarterService
    Implements IDisposable

    Private Const Source As String = "Starter"
    ''' <summary>The tool's program, in the program folder.</summary>
    Private Const ProgramFile As String = "EmpAdminHelper.exe"

    Private ReadOnly m_Store As DataStore
    Private m_Listener As SyncListener

    ''' <summary>What Listen does for Sync_Request_StartTool: start the tool's program (a test puts its own action here).</summary>
    Public Property StartAction As Action = Sub() Process.Start(Sys.Pfad_Program & ProgramFile)

    ''' <summary>The service for the store's config (Nothing: Sys.DStore).</summary>
    Public Sub New(Optional Store As DataStore = Nothing)
        m_Store = Store
    End Sub

    Private ReadOnly Property Config As clsConfig
        Get
            Return If(m_Store, Sys.DStore).Config
        End Get
    End Property

    ''' <summary>Asks the starter service at Sync_IP:SyncStarter_Port to start the master tool; True when it did.</summary>
    Public Function StartTool() As Boolean
        Dim Answer As ModPackage = Nothing, Refusal As String = ""
        Dim Channel = SyncChannel.LogIn(Config.Sync_IP, Config.SyncStarter_Port, Config.Sync_PW, Config.Mod_WaitForAnswerTimeout, Nothing, Answer, Refusal)
        If Channel Is Nothing Then
            Log.Log("Starter service at " & Config.Sync_IP & ":" & Config.SyncStarter_Port & ": " & Refusal, Log.eTyp.Warning, Source)
            Return False
        End If
        Try
            Dim Result = Channel.Request(CType(SStarterCmd.Sync_Request_StartTool, SCmd), Nothing, Config.Mod_WaitForAnswerTimeout, Answer)
            If Result <> eTCPAntwortResult.Ok Then
                Log.Log("The starter service did not start the tool (" & Result.ToString() & ")", Log.eTyp.Warning, Source)
                Return False
            End If
            Log.Log("The starter service started the tool", Log.eTyp.Information, Source)
            Return True
        Finally
            Channel.Send(SCmd.Sync_LogOut, 0, Nothing)
            Channel.Close()
        End Try
    End Function

    ''' <summary>Listens on SyncStarter_Port (a running listener is stopped first); False when the port cannot be opened.</summary>
    Public Function Listen() As Boolean
        [Stop]()
        Dim Listener As New SyncListener(Config.SyncStarter_Port, Function() Config.Sync_PW, Nothing, AddressOf Receive, Source)
        If Not Listener.Start() Then Return False
        m_Listener = Listener
        Return True
    End Function

    Private Sub Receive(Channel As SyncChannel, Package As ModPackage)
        If CType(Package.Cmd, SStarterCmd) <> SStarterCmd.Sync_Request_StartTool Then
            Channel.Send(SCmd.Sync_Event_Error, Package.RequestNo, New PString("not served: " & CInt(Package.Cmd)))
            Exit Sub
        End If
        Try
            StartAction.Invoke()
            Log.Log("Tool started for " & Channel.ID, Log.eTyp.Information, Source)
            Channel.Send(SCmd.Sync_Event_Ok, Package.RequestNo, Nothing)
        Catch ex As Exception
            Log.Log("The tool could not be started: " & ex.Message, Log.eTyp.Warning, Source)
            Channel.Send(SCmd.Sync_Event_Error, Package.RequestNo, New PString(ex.Message))
        End Try
    End Sub

    ''' <summary>Stops listening.</summary>
    Public Sub [Stop]()
        Dim Listener = m_Listener
        m_Listener = Nothing
        If Listener IsNot Nothing Then Listener.Stop()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub
End Class
