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
''' player whose Steam ID (an Entity_ID above Integer.MaxValue) or entity id (Private_ID) it names; a structure job
''' (Destroy_Structure, Set_Faction_Structure, Set_Faction_Private_Structure, Set_Private_Structure_WhenPlayerOnline)
''' names the structure (its id in the Struct store) and belongs to its owner online (the private owner, or a member of
''' the owning faction), for the two private ones to the player Text names (Steam ID or entity id) when it names one.
''' A job runs Delay_Seconds after the timer first saw its player online, and is then removed with its parameters; a
''' job whose player goes offline before waits for his next login, one whose structure is gone waits for ever. The jobs
''' go through the server's console (and the mod for what only it does): none runs while the console is not connected,
''' and one that could not be done now is tried again ScanSeconds later; one that never can (the playfield, structure,
''' backup or faction it needs is not there) is dropped with a warning. A job whose action is not carried out here
''' stays in the store untouched. What the jobs do, and what their Text holds:
''' - Message_Player: the text, with the priority of its parameters. Change_Faction: the abbreviation of the faction.
''' - Warp_Player: "playfield" or "playfield;NS;Height;EW" (0 / 0 / 0 without a position). Player_SetPosition:
'''   "NS;Height;EW" on his playfield. GoToShip: a structure's id; he is put at its place. Player_After_CSW: the
'''   playfield ("" takes his Forced_Playfield, which a cross-server warp set, and clears it once he was moved). A move
'''   goes as Player_Edit.WarpTo goes: live through the mod with Direct_Connect (tried again when it failed), else
'''   through his file (he is kicked first; done whether it worked, so he is not kicked at each login).
''' - Spawn_Ship: the id of a structure with a structure backup; it is spawned from its newest backup (through the mod)
'''   at the player's place, owned by him. CheckCSW: the cross-server warps arrived are taken (Import_Warps).
''' - Destroy_Structure (through the mod); Set_Faction_Structure: to the faction Text names ("": Faction_Control_SetTo);
'''   Set_Faction_Private_Structure, Set_Private_Structure_WhenPlayerOnline: private to the job's player.
''' </summary>
Friend Class clsOfflineJob_Runner

    ''' <summary>How often the store is read for jobs of online players that no login announced, and a job that could not be done is tried again.</summary>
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

                Dim Done As Boolean?
                Try
                    Done = Execute(Job, Player)
                Catch ex As Exception
                    Log.Log_Exception(ex, "Offline job " & Job.Action.ToString() & " for " & Player.Name, "Offline_Job")
                    Done = False
                End Try
                If Not Done.HasValue Then
                    m_NotRun.Add(Job.Id)
                    m_Due.Remove(Job.Id)
                    Log.Log("Offline job not carried out by the tool: " & Job.Action.ToString() & " for " & Player.Name, Log.eTyp.Information, "Offline_Job")
                ElseIf Done.Value Then
                    m_Due.Remove(Job.Id)
                    da.Remove(Job, True)
                    clsOfflineJob_Parameter_Col.Remove_Parameter(Job.Parameter_ID)
                    Log.Log("Offline job done: " & Job.Action.ToString() & " for " & Player.Name, Log.eTyp.Information, "Offline_Job")
                Else
                    m_Due(Job.Id) = Now.AddSeconds(ScanSeconds)
                End If
            Next
        End Using
    End Sub

    Private Shared Function IsStructureJob(Action As eOffline_Job_Action) As Boolean
        Select Case Action
            Case eOffline_Job_Action.Destroy_Structure, eOffline_Job_Action.Set_Faction_Structure,
                 eOffline_Job_Action.Set_Faction_Private_Structure, eOffline_Job_Action.Set_Private_Structure_WhenPlayerOnline
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>The player with this Steam ID (above Integer.MaxValue) or entity id, or an empty player.</summary>
    Private Shared Function Find_Player(Players As clsPlayer_Col, ID As Long) As clsPlayer
        If ID > Integer.MaxValue Then Return Players.Find_SteamID(ID)
        If ID <= 0 Then Return New clsPlayer
        Return Players.Find_PrivateID(CInt(ID))
    End Function

    ''' <summary>The player the job belongs to (see the class), or an empty player.</summary>
    Private Shared Function Owner(Players As clsPlayer_Col, Job As clsOffline_Job) As clsPlayer
        If Not IsStructureJob(Job.Action) Then Return Find_Player(Players, Job.Entity_ID)
        Dim S = Structure_DataAccess.GetEntity_s(Job.Entity_ID)
        If S.IsEmpty OrElse S.Deleted Then Return New clsPlayer
        If Job.Action = eOffline_Job_Action.Set_Faction_Private_Structure OrElse Job.Action = eOffline_Job_Action.Set_Private_Structure_WhenPlayerOnline Then
            Dim Named = Find_Player(Players, CLng(Val(If(Job.Text, ""))))
            If Not Named.IsEmpty Then Return Named
        End If
        Return If(Players.ToList().FirstOrDefault(Function(p) p.Online AndAlso S.BelongsTo(p)), New clsPlayer)
    End Function

    ''' <summary>Carries the job out: True when done, False when it could not be done now, Nothing when the tool does not carry this action out.</summary>
    Private Shared Function Execute(Job As clsOffline_Job, Player As clsPlayer) As Boolean?
        Dim Con = Sys.Sys.Telnet_Con
        Dim Text = Trim(If(Job.Text, ""))
        Select Case Job.Action
            Case eOffline_Job_Action.Message_Player
                Dim Parameter = clsOfflineJob_Parameter_Col.Get_Parameter(Job.Parameter_ID)
                Dim Prio = If(Parameter Is Nothing, eIngameMessagePrio.chatMessage, Parameter.Prio)
                Return Con.Chat(Player, Job.Text, "", False, Prio)

            Case eOffline_Job_Action.Change_Faction
                Return Con.Change_Faction_Player(Job.Text, Player.Private_ID, eFactionChange.Allow)

            Case eOffline_Job_Action.Remove_Faction
                If String.IsNullOrEmpty(Player.Faction_Abrev) Then Return True
                Return Con.Change_Faction_Player(Player.Faction_Abrev, Player.Private_ID, eFactionChange.Remove_from)

            Case eOffline_Job_Action.Warp_Player
                Dim Parts = Text.Split(";"c)
                If Parts(0).Trim() = "" Then Return Dropped(Job, Player, "no playfield")
                Return Warp(Player, Parts(0).Trim(), Position(Parts, 1), Job)

            Case eOffline_Job_Action.Player_SetPosition
                Return Warp(Player, Player.Playfield, Position(Text.Split(";"c), 0), Job)

            Case eOffline_Job_Action.GoToShip
                Dim Ship = Structure_DataAccess.GetEntity_s(CLng(Val(Text)))
                If Ship.IsEmpty OrElse Ship.Deleted Then Return Dropped(Job, Player, "no structure " & Text)
                If Mod_Connected() AndAlso Sys.Sys.TMD_Server.GetCoordinatesAndWait(CInt(Ship.Id)) = eTCPAntwortResult.Ok Then Ship = Structure_DataAccess.GetEntity_s(Ship.Id)
                Return Warp(Player, Ship.Playfield, Ship.Coordinates, Job)

            Case eOffline_Job_Action.Player_After_CSW
                Dim Target = If(Text <> "", Text, Trim(If(Player.Forced_Playfield, "")))
                If Target = "" Then Return True
                Dim Moved As Boolean
                Dim Done = Warp(Player, Target, New clsCoordinates, Job, Moved)
                If Moved AndAlso Target = Trim(If(Player.Forced_Playfield, "")) Then Player.Forced_Playfield = ""
                Return Done

            Case eOffline_Job_Action.Spawn_Ship
                Dim Folder = clsStructure_XML.GetFolder(CLng(Val(Text)))
                If Folder = "" Then Return Dropped(Job, Player, "no backup of structure " & Text)
                If Not Mod_Connected() Then Return False
                Sys.Sys.TMD_Server.GetCoordinatesAndWait(Player.Private_ID)
                Dim Ship = clsStructure_XML.Load(Folder)
                Ship.Playfield = Player.Playfield
                Ship.Coordinates = New clsCoordinates(Player.Coordinates.NS, Player.Coordinates.Height, Player.Coordinates.EW)
                Ship.Owner_Typ = eOwnership.Privat
                Ship.Owner_ID = Player.Private_ID
                Return Sys.Sys.TMD_Server.EntitySpawn(Ship, Folder)

            Case eOffline_Job_Action.CheckCSW
                CrossServer_Warp.Import_Warps()
                Return True

            Case eOffline_Job_Action.Destroy_Structure
                Dim S = Structure_DataAccess.GetEntity_s(Job.Entity_ID)
                If Not Mod_Connected() Then Return False
                Return Sys.Sys.TMD_Server.Entity_Destroy(CInt(S.Id), S.Playfield)

            Case eOffline_Job_Action.Set_Faction_Structure
                Dim S = Structure_DataAccess.GetEntity_s(Job.Entity_ID)
                Dim Faction = If(Text <> "", Text, If(Sys.Sys.DStore.Config.Faction_Control_SetTo, ""))
                If Faction = "" Then Return Dropped(Job, Player, "no faction")
                Return Con.Change_Faction_Structure(Faction, S.Id, S.Playfield)

            Case eOffline_Job_Action.Set_Faction_Private_Structure, eOffline_Job_Action.Set_Private_Structure_WhenPlayerOnline
                Dim S = Structure_DataAccess.GetEntity_s(Job.Entity_ID)
                Return Con.Change_Faction_Structure_Private(Player.Private_ID, S.Id, S.Playfield)

            Case Else
                Return Nothing
        End Select
    End Function

    Private Shared Function Mod_Connected() As Boolean
        Return Sys.Sys.TMD_Server IsNot Nothing AndAlso Sys.Sys.TMD_Server.IsConnected
    End Function

    ''' <summary>NS, Height and EW from Parts(From) on; a missing or unreadable one is 0.</summary>
    Private Shared Function Position(Parts As String(), From As Integer) As clsCoordinates
        Dim Value = Function(i As Integer) If(From + i < Parts.Length, CInt(Val(Parts(From + i))), 0)
        Return New clsCoordinates(Value(0), Value(1), Value(2))
    End Function

    ''' <summary>
    ''' Moves the player as Player_Edit.WarpTo does (see the class): True when done, False to try again (a live move
    ''' failed or the mod is not connected). Moved: whether he was moved.
    ''' </summary>
    Private Shared Function Warp(Player As clsPlayer, Playfield As String, Target As clsCoordinates, Job As clsOffline_Job, Optional ByRef Moved As Boolean = False) As Boolean
        Dim Live = Sys.Sys.DStore.Config.Direct_Connect AndAlso Player.Online
        If Live AndAlso Not Mod_Connected() Then Return False
        Moved = Player_Edit.WarpTo(Player.Id, Playfield, Target.NS, Target.Height, Target.EW, True, "Offline job " & Job.Action.ToString())
        Return Moved OrElse Not Live
    End Function

    ''' <summary>A job that can never be done: a warning, and True, so it leaves the store.</summary>
    Private Shared Function Dropped(Job As clsOffline_Job, Player As clsPlayer, Reason As String) As Boolean
        Log.Log("Offline job " & Job.Action.ToString() & " for " & Player.Name & " dropped: " & Reason, Log.eTyp.Warning, "Offline_Job")
        Return True
    End Function
End Class
