''' <summary>The parameters an offline job was added with (its Parameter_ID is the row's Id): the message priority.</summary>
Public Class clsOfflineJob_Parameter
    Inherits BaseEntity

    Public Property Prio As eIngameMessagePrio
End Class

''' <summary>The offline jobs' parameters, rows of the AddOn store beside the jobs.</summary>
Public Class clsOfflineJob_Parameter_Col
    Inherits List(Of clsOfflineJob_Parameter)

    ''' <summary>Stores new parameters with this priority; ID gets the id to give the job as its Parameter_ID.</summary>
    Public Shared Sub AddNew(Prio As eIngameMessagePrio, ByRef ID As Integer)
        Using Context As New EAH_AddOn_DatabaseContext
            Dim Parameter As New clsOfflineJob_Parameter With {.Prio = Prio}
            Context.Table(Of clsOfflineJob_Parameter)().Add(Parameter)
            Context.SaveChanges()
            ID = CInt(Parameter.Id)
        End Using
    End Sub

    ''' <summary>The parameters with this id, or Nothing.</summary>
    Friend Shared Function Get_Parameter(ID As Integer) As clsOfflineJob_Parameter
        If ID = 0 Then Return Nothing
        Using Context As New EAH_AddOn_DatabaseContext
            Return Context.Table(Of clsOfflineJob_Parameter)().List.FirstOrDefault(Function(x) x.Id = ID)
        End Using
    End Function

    ''' <summary>Removes the parameters with this id (after their job ran).</summary>
    Friend Shared Sub Remove_Parameter(ID As Integer)
        If ID = 0 Then Exit Sub
        Using Context As New EAH_AddOn_DatabaseContext
            Dim Table = Context.Table(Of clsOfflineJob_Parameter)()
            Dim Parameter = Table.List.FirstOrDefault(Function(x) x.Id = ID)
            If Parameter IsNot Nothing AndAlso Table.Remove(Parameter) Then Context.SaveChanges()
        End Using
    End Sub
End Class

''' <summary>
''' Runs the offline jobs (Offline_Job_DataAccess) of the players who are online, for EAH_Timer. A job belongs to the
''' player whose Steam ID (an Entity_ID above Integer.MaxValue) or entity id (Private_ID) it names. It runs
''' Delay_Seconds after the timer first saw it with its player online, and is then removed with its parameters; a job
''' whose player goes offline before waits for his next login. The jobs go through the server's console: none runs while it
''' is not connected, and one it did not take stays and is tried again. A job whose action is not carried out here stays
''' in the store untouched.
''' </summary>
Friend Class clsOfflineJob_Runner

    ''' <summary>How often the store is read for jobs of online players that no login announced.</summary>
    Private Const ScanSeconds As Integer = 10

    ''' <summary>Job id → when it may run.</summary>
    Private ReadOnly m_Due As New Dictionary(Of Long, Date)
    ''' <summary>Jobs whose action is not carried out here (reported once).</summary>
    Private ReadOnly m_NotRun As New HashSet(Of Long)
    Private m_LastScan As Date = Date.MinValue
    Private m_ScanNow As Boolean

    ''' <summary>A player came online: his jobs are looked for at the next run.</summary>
    Public Sub Player_Online()
        m_ScanNow = True
    End Sub

    ''' <summary>Runs the jobs that are due (called by the timer's tick); nothing while the console is not connected.</summary>
    Public Sub Run()
        If Not Sys.Sys.Telnet_Con.IsConnected Then Exit Sub
        If Not m_ScanNow AndAlso Now < m_LastScan.AddSeconds(ScanSeconds) AndAlso Not m_Due.Values.Any(Function(d) d <= Now) Then Exit Sub
        m_ScanNow = False
        m_LastScan = Now
        Dim Players = Sys.Sys.DStore.Player_Col

        Using da As New Offline_Job_DataAccess
            Dim Jobs = da.GetAll.Cast(Of clsOffline_Job)().ToList()
            For Each Id In m_Due.Keys.Where(Function(k) Not Jobs.Any(Function(j) j.Id = k)).ToList()
                m_Due.Remove(Id)
            Next

            For Each Job In Jobs
                If m_NotRun.Contains(Job.Id) Then Continue For
                Dim Player = Owner(Players, Job)
                If Player.IsEmpty OrElse Not Player.Online Then
                    m_Due.Remove(Job.Id)
                    Continue For
                End If
                Dim Due As Date
                If Not m_Due.TryGetValue(Job.Id, Due) Then
                    Due = Now.AddSeconds(Math.Max(0, Job.Delay_Seconds))
                    m_Due(Job.Id) = Due
                End If
                If Due > Now Then Continue For

                Dim Done = Execute(Job, Player)
                If Not Done.HasValue Then
                    m_NotRun.Add(Job.Id)
                    m_Due.Remove(Job.Id)
                    Log.Log("Offline job not carried out by the tool: " & Job.Action.ToString() & " for " & Player.Name, Log.eTyp.Information, "Offline_Job")
                ElseIf Done.Value Then
                    m_Due.Remove(Job.Id)
                    da.Remove(Job, True)
                    clsOfflineJob_Parameter_Col.Remove_Parameter(Job.Parameter_ID)
                    Log.Log("Offline job done: " & Job.Action.ToString() & " for " & Player.Name, Log.eTyp.Information, "Offline_Job")
                End If
            Next
        End Using
    End Sub

    ''' <summary>The player the job belongs to, or an empty player.</summary>
    Private Shared Function Owner(Players As clsPlayer_Col, Job As clsOffline_Job) As clsPlayer
        If Job.Entity_ID > Integer.MaxValue Then Return Players.Find_SteamID(Job.Entity_ID)
        If Job.Entity_ID <= 0 Then Return New clsPlayer
        Return Players.Find_PrivateID(CInt(Job.Entity_ID))
    End Function

    ''' <summary>Carries the job out: True when done, False when it could not be sent now, Nothing when the tool does not carry this action out.</summary>
    Private Shared Function Execute(Job As clsOffline_Job, Player As clsPlayer) As Boolean?
        Dim Con = Sys.Sys.Telnet_Con
        Select Case Job.Action
            Case eOffline_Job_Action.Message_Player
                Dim Parameter = clsOfflineJob_Parameter_Col.Get_Parameter(Job.Parameter_ID)
                Dim Prio = If(Parameter Is Nothing, eIngameMessagePrio.chatMessage, Parameter.Prio)
                Return Con.Chat(Player, Job.Text, "", False, Prio)

            Case eOffline_Job_Action.Change_Faction
                ' Text: the abbreviation of the faction the player joins.
                Return Con.Change_Faction_Player(Job.Text, Player.Private_ID, eFactionChange.Allow)

            Case eOffline_Job_Action.Remove_Faction
                If String.IsNullOrEmpty(Player.Faction_Abrev) Then Return True
                Return Con.Change_Faction_Player(Player.Faction_Abrev, Player.Private_ID, eFactionChange.Remove_from)

            Case Else
                ' Warp_Player, Player_SetPosition, GoToShip (Player_Edit), Spawn_Ship, Player_After_CSW, CheckCSW
                ' (CrossServer_Warp) and the structure jobs: their parameters and parts are not at hand here.
                Return Nothing
        End Select
    End Function
End Class
