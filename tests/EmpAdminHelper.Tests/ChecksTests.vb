Imports EmpAdminHelper.Functions.DepositCheck
Imports Xunit

''' <summary>The checks (deposits, exploits, second accounts, family share, integrity, structure limits), the server
''' suggestions, the structure activity log and the event exit.</summary>
<Collection("Store")>
Public Class ChecksTests
    Inherits TempStore

    ''' <summary>
    ''' Each test starts with a fresh DataStore.
    ''' </summary>
    Public Sub New()
        Sys.Sys.DStore = New DataStore
    End Sub

    ''' <summary>
    ''' Put adds every row, calls SaveChanges, and disposes the access object it is given, so
    ''' callers pass a new one.
    ''' </summary>
    Private Shared Sub Put(da As BaseDataAccess, ParamArray Rows As BaseEntity())
        Using da
            For Each Row In Rows
                da.Add(Row)
            Next
            da.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' By default the structure is private, has owner 0 and is not deleted.
    ''' </summary>
    Private Shared Function S(Id As Long, Typ As eStruct_Type, Playfield As String, Optional Owner As eOwnership = eOwnership.Privat,
                              Optional OwnerId As Integer = 0, Optional Deleted As Boolean = False) As clsStructure
        Return New clsStructure With {.Id = Id, .Typ = Typ, .Playfield = Playfield, .Owner_Typ = Owner, .Owner_ID = OwnerId, .Deleted = Deleted}
    End Function

    ''' <summary>
    ''' Private_ID is Id + 10, so players 1 and 2 are entities 11 and 12, the owner ids used for the
    ''' structures below; Last_Activity lies DaysAgo days back.
    ''' </summary>
    Private Shared Function P(Id As Long, Optional Owner As Long = 0, Optional Faction As Integer = 0, Optional DaysAgo As Integer = 0) As clsPlayer
        Return New clsPlayer With {.Id = Id, .Private_ID = CInt(Id + 10), .Name = "P" & Id, .Owner_SteamID = Owner, .Faction_ID = Faction,
                                   .Last_Activity = Now.AddDays(-DaysAgo)}
    End Function

    <Fact>
    Public Sub Deposits_AreTheAsteroidsNotDeleted()
        ' Only asteroid and "au" types count as deposits: the CV does not, and the deleted
        ' asteroid is left out.
        Put(New Structure_DataAccess, S(1, eStruct_Type.Iron_Asteroid, "B"), S(2, eStruct_Type.CV, "A"),
            S(3, eStruct_Type.au, "A"), S(4, eStruct_Type.Cobalt_Asteroid, "A", Deleted:=True))
        ' An empty playfield name means all playfields, and the result is ordered by playfield: A
        ' comes before B although B was added first.
        Assert.Equal({"A au", "B Iron_Asteroid"}, DepositCheck.GetDeposits("").Select(Function(d) d.Playfield & " " & d.Deposit).ToArray())
        Assert.Equal("Iron_Asteroid", DepositCheck.GetDeposits("B").Single().Deposit)
    End Sub

    <Fact>
    Public Sub Exploits_AreTheStructureLimitExploitEntries()
        ' Player 7 has two exploit entries and player 8 only a kick, so a single result is
        ' expected, with count 2 and the text of the newer entry.
        Put(New Player_Log_DataAccess, New clsPlayer_Log With {.Player_ID = 7, .Type = ePlayerLog_Type.StructurelimitExploit, .DateT = Now.AddDays(-1), .Text = "old"},
            New clsPlayer_Log With {.Player_ID = 7, .Type = ePlayerLog_Type.StructurelimitExploit, .DateT = Now, .Text = "new"},
            New clsPlayer_Log With {.Player_ID = 8, .Type = ePlayerLog_Type.Kick, .DateT = Now})
        Dim Found = PlayerExploitChecker.PlayerExploitChecker.CheckExploits().Single()
        Assert.Equal({7L, 2L}, {Found.ID, Found.Count})
        Assert.Equal("new", Found.Text)
    End Sub

    <Fact>
    Public Sub SecondAccounts_AndFamilyShare_FollowTheOwnerAccount()
        ' 2 shares the game of 1 (known); 3 of an account not on the server; 4 owns his own copy.
        Sys.Sys.DStore.Player_Col.AddRange({P(1), P(2, 1), P(3, 99), P(4, 4)})
        ' Only player 2 counts as a second account, because its owner, player 1, is on the server;
        ' player 3's owner 99 is not.
        Dim Second = SecondAccountChecker.SecondAccountChecker.GetSecondAccounts().Single()
        Assert.Equal({2L, 1L}, {Second.ID, Second.Owner_SteamID})
        Assert.Equal("P1", Second.Owner_Name)

        ' Players 2 and 3 play on another account's copy and count as family share; player 1
        ' (owner 0) and player 4 (his own owner) do not.
        Assert.Equal(2, Sys.Sys.DStore.Player_Col.Check_FamShareAmount())
        Assert.Equal({2L, 3L}, Sys.Sys.DStore.Player_Col.Where(Function(x) x.IsFamilyShare).Select(Function(x) x.Id).ToArray())
        Dim Col As New clsPlayer_FamilyShare_Statistic_Col From {New clsPlayer_FamilyShare_Statistic With {.ID = 1}}
        Assert.Same(Col(0), Col.Find_Master(1))
        ' An unknown master id gives an entry with ID 0 rather than Nothing.
        Assert.Equal(0L, Col.Find_Master(99).ID)
    End Sub

    <Fact>
    Public Sub Sinners_OverTheServerWideLimits()
        With Sys.Sys.DStore.Config
            .MaxPlayerCvPVE = 1
            .MaxFactionBasePVP_Base = 1
            .MaxFactionBasePVP = 1
        End With
        ' Faction 5: two members active within 5 days, a third within 10: 1 + 1 per member bases on PvP playfields.
        Sys.Sys.DStore.Player_Col.AddRange({P(1, Faction:=5), P(2, Faction:=5, DaysAgo:=3), P(3, Faction:=5, DaysAgo:=9)})
        Put(New Playfield_DataAccess, New clsPlayfield With {.Name = "Pve", .IsPVE = True}, New clsPlayfield With {.Name = "Pvp"})
        Put(New Structure_DataAccess, S(1, eStruct_Type.CV, "Pve", OwnerId:=11), S(2, eStruct_Type.CV, "Pve", OwnerId:=11),
            S(3, eStruct_Type.CV, "Pve", OwnerId:=12), S(4, eStruct_Type.CV, "Pvp", OwnerId:=12), S(5, eStruct_Type.CV, "Nowhere", OwnerId:=12),
            S(6, eStruct_Type.Base, "Pvp", eOwnership.Faction, 5), S(7, eStruct_Type.Base, "Pvp", eOwnership.Faction, 5),
            S(8, eStruct_Type.Base, "Pvp", eOwnership.Faction, 5), S(10, eStruct_Type.Base, "Pvp", eOwnership.Faction, 5), S(9, eStruct_Type.Base, "Pve", eOwnership.Faction, 5))

        Dim Col As New clsStructure_Limit_Sinn_Col
        Col.GetSinners_Total(5, True)
        ' Faction 5 has 4 bases on the PvP playfield against a limit of 3 (base 1 plus 2 recent
        ' members), and entity 11 has 2 CVs on the PvE playfield against a limit of 1. The base on
        ' Pve and the CV on an unknown playfield are not counted.
        Assert.Equal({"F 5 Base True 4 3", "P 11 CV False 2 1"},
                     Col.Select(Function(x) String.Join(" ", If(x.Owner_Typ = eOwnership.Faction, "F", "P"), x.Owner_ID, x.Struct_Type, x.PVP, x.Count, CInt(x.Limit))).OrderBy(Function(x) x).ToArray())
        ' With 10 days all three members count, so the faction limit under the rule above is 4,
        ' and its four PvP bases are no longer over it.
        Col.GetSinners_Total(10, False)
        Assert.Empty(Col)
    End Sub

    <Fact>
    Public Sub AddStructureActivity_WritesWhenSwitchedOnOrForced()
        ' With the log switched off and no force flag, nothing is written.
        Structure_Activity.Structure_Activity.AddStructureActivity(42, eStructureActivityType.Warped, "off")
        Assert.Empty(StructureActivity_DataAccess.GetID_s(42))
        ' A forced entry is written even while the log is off, with player 11 and faction 5.
        Structure_Activity.Structure_Activity.AddStructureActivity(42, eStructureActivityType.Destroyed, "forced", 11, 5, True)
        Sys.Sys.DStore.Config.Activate_Structure_ActivityLog = True
        Structure_Activity.Structure_Activity.AddStructureActivity(42, eStructureActivityType.Touched, "on")
        Dim Rows = StructureActivity_DataAccess.GetID_s(42)
        ' The rows come back in the order they were written; the entry made after switching on has
        ' player 0 and faction 0.
        Assert.Equal({"forced 11 5", "on 0 0"}, Rows.Select(Function(x) x.Text & " " & x.Player_ID & " " & x.Faction_ID).ToArray())
        Assert.Equal(eStructureActivityType.Destroyed, Rows(0).Activity)
    End Sub

    <Fact>
    Public Sub Suggestions_FromTheServerSamples()
        ' An empty sample list gives a result whose Valid is False.
        Assert.False(clsStatistics_Dedi_Col.Get_Suggestions(New List(Of BaseEntity)).Valid)
        Dim R = clsStatistics_Dedi_Col.Get_Suggestions({New clsStatistics_Dedi With {.ProcessorTime = 60, .MemoryUsedMB = 1000, .ActivePlayer = 1, .PlayfieldCount = 4},
                                                        New clsStatistics_Dedi With {.ProcessorTime = 90, .MemoryUsedMB = 3000, .ActivePlayer = 5, .PlayfieldCount = 4}})
        Assert.True(R.Valid)
        ' The averages are (60+90)/2 = 75 for CPU, (1000+3000)/2 = 2000 for memory and (1+5)/2 = 3
        ' for players; 3 players over 4 playfields gives 0.75.
        Assert.Equal({75, 90, 2000, 3000, 3, 5, 0.75}, {R.CPU_Average, R.MaxCPU, R.MemoryAverage, R.MaxMemory, R.PlayerAverage, R.MaxPlayer, R.PlayerPerPlayfieldAverage})
        Assert.Equal(2, R.Suggestions.Count)
        ' One quiet sample gives no suggestion.
        R = clsStatistics_Dedi_Col.Get_Suggestions({New clsStatistics_Dedi With {.ProcessorTime = 20, .ActivePlayer = 4, .PlayfieldCount = 2}})
        Assert.Empty(R.Suggestions)
    End Sub

    <Fact>
    Public Sub Integrity_RemovesOrphanEventRows_AndReportsDuplicates()
        ' Event 1 exists, but the application of event 2 has no event, and two playfields share
        ' one name.
        Put(New Event_DataAccess, New clsEvent With {.Key = 1})
        Put(New Event_ApplicationData_DataAccess, New clsEvent_ApplicationData With {.Event_ID = 1}, New clsEvent_ApplicationData With {.Event_ID = 2})
        Put(New Playfield_DataAccess, New clsPlayfield With {.Name = "Twice"}, New clsPlayfield With {.Name = "Twice"})
        Dim Report = Integrity.Integrity.Integrity_Check()
        Assert.Contains("3. Playfields with the same name: 1", Report)
        Assert.Contains("5. Event applications of deleted events (removed): 1", Report)
        Using da As New Event_ApplicationData_DataAccess
            ' Only the application of the existing event 1 is left.
            Assert.Equal(1L, da.GetAll.OfType(Of clsEvent_ApplicationData)().Single().Event_ID)
        End Using
    End Sub

    <Fact>
    Public Sub ExitRequest_RemovesThePlayersApplications()
        Put(New Event_ApplicationData_DataAccess, New clsEvent_ApplicationData With {.Event_ID = 1, .Player_ID = 7},
            New clsEvent_ApplicationData With {.Event_ID = 2, .Player_ID = 7}, New clsEvent_ApplicationData With {.Event_ID = 1, .Player_ID = 8})
        Using History As New Event_Historie_DataAccess
            ' With the third argument False no row goes; with True both rows of player 7 are
            ' removed and player 8's row stays.
            Events_EAH.Player_ExitRequest(History, P(7), False, False)
            Assert.Equal(3, Event_Count())
            Events_EAH.Player_ExitRequest(History, P(7), True, False)
        End Using
        Assert.Equal(1, Event_Count())
    End Sub

    <Fact>
    Public Sub DevLog_WritesTheMarkedObjectsWithTheirLogs()
        Put(New Structure_Log_DataAccess, New clsStructure_Log With {.ID = 9, .New_Name = "Renamed"})
        ' One structure (id 9) has a log row and the other is blank, with id 0; the file name of
        ' the written log is returned.
        Dim FileName = New DevLog(New clsDevlogs, New clsStructure_Col From {S(9, eStruct_Type.CV, "A"), New clsStructure},
                                  New clsPlayer_Col From {P(1)}).Create_DevLogs()
        Try
            Dim Text = IO.File.ReadAllText(FileName)
            Assert.Contains("""P1""", Text)
            Assert.Contains("""Renamed""", Text)
            ' Splitting on the quoted name counts its occurrences: exactly one log block, for
            ' structure 9.
            Assert.Single(Text.Split({"""Structure_Log"""}, StringSplitOptions.None).Skip(1))
        Finally
            ' The log file is deleted even when an assertion fails.
            IO.File.Delete(FileName)
        End Try
    End Sub

    ''' <summary>
    ''' A fresh access object counts the application rows left in the store.
    ''' </summary>
    Private Shared Function Event_Count() As Integer
        Using da As New Event_ApplicationData_DataAccess
            Return da.GetAll.OfType(Of clsEvent_ApplicationData)().Count()
        End Using
    End Function
End Class
