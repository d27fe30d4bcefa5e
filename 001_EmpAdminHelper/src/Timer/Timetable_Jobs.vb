''' <summary>
''' The timetable's actions on playfields, players and structures, for EAH_Timer. A list of playfields (an entry's
''' Parameter) is separated by commas, semicolons or line breaks.
''' </summary>
Friend NotInheritable Class Timetable_Jobs

    ''' <summary>The structure-limit check counts as the structure-limit window does: faction members active within these days.</summary>
    Private Const Limit_ActiveDays As Integer = 5

    Private Sub New()
    End Sub

    ''' <summary>The names of a list of playfields.</summary>
    Friend Shared Function Playfield_Names(List As String) As List(Of String)
        Return If(List, "").Split({","c, ";"c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(x) x.Trim()).Where(Function(x) x <> "").Distinct().ToList()
    End Function

    ''' <summary>A text with a value: in its {0}, or after it when it has none.</summary>
    Friend Shared Function WithValue(Text As String, Value As Object) As String
        Return If(Text.Contains("{0}"), String.Format(Text, Value), Text & " " & CStr(Value))
    End Function

    ''' <summary>A copy of Player_Col, taken under its lock.</summary>
    Private Shared Function Players() As List(Of clsPlayer)
        Dim Col = Sys.Sys.DStore.Player_Col
        SyncLock Col
            Return Col.ToList()
        End SyncLock
    End Function

    ''' <summary>
    ''' Toggle_PVPVE: each listed playfield changes between PvE and PvP in the Dat store (clsPlayfield.IsPVE, which the
    ''' structure limits and the chat bot read). The game keeps its own setting in its playfield files, which no part
    ''' of the tool writes. A playfield the store does not know is reported and skipped.
    ''' </summary>
    Friend Shared Sub Toggle_PVPVE(Playfields As String)
        Using da As New Playfield_DataAccess
            Dim Known = da.GetAll.OfType(Of clsPlayfield)().ToList()
            For Each Name In Playfield_Names(Playfields)
                Dim Playfield = Known.FirstOrDefault(Function(x) x.Name = Name)
                If Playfield Is Nothing Then
                    Log.Log("Toggle PvP/PvE: no playfield " & Name, Log.eTyp.Warning, "Timer")
                    Continue For
                End If
                Playfield.IsPVE = Not Playfield.IsPVE
                Log.Log("Toggle PvP/PvE: " & Name & " is now " & If(Playfield.IsPVE, "PvE", "PvP"), Log.eTyp.Information, "Timer")
            Next
            da.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Delete_Player_On_Playfield: each player whose playfield (as Player_Col knows it, online or not) is one of the
    ''' list gets a new start (Player_Edit.GiveRestart_Async: kicked when online, his file deleted, so the game makes
    ''' him anew at his next login).
    ''' </summary>
    Friend Shared Sub Delete_Player_On_Playfield(Playfields As String)
        Dim Names = Playfield_Names(Playfields)
        For Each P In Players().Where(Function(x) Names.Contains(x.Playfield))
            Player_Edit.GiveRestart_Async(P).Wait()
        Next
    End Sub

    ''' <summary>
    ''' WipeEmptyPlayfield: each listed playfield that is empty — no player of Player_Col is on it (online, or offline
    ''' where he left) and the Struct store holds no structure on it that a wipe of the players' structures would take —
    ''' is wiped whole (WipePlayfield, option all). The others are left alone.
    ''' </summary>
    Friend Shared Sub WipeEmptyPlayfield(Playfields As String)
        Dim Taken = Players().Select(Function(x) x.Playfield).ToList()
        Taken.AddRange(Structure_DataAccess.GetAll_s().Cast(Of clsStructure)().
                       Where(Function(s) Not s.Deleted AndAlso WipePlayfield.IsWiped(s, eWipeOption.player)).Select(Function(s) s.Playfield))
        For Each Name In Playfield_Names(Playfields)
            If Taken.Contains(Name) Then
                Log.Log("Wipe empty playfield: " & Name & " is not empty", Log.eTyp.Information, "Timer")
                Continue For
            End If
            Try
                WipePlayfield.Playfields_Wipe(Name, eWipeOption.all)
            Catch ex As Exception
                Log.Log("Wipe empty playfield " & Name & ": " & ex.Message, Log.eTyp.Warning, "Timer")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Auto_Playfield_StructureLimitCheck: the owners over the server-wide structure limits, counted as the
    ''' structure-limit window counts them (clsStructure_Limit_Sinn_Col.GetSinners_Total with faction members active
    ''' within 5 days, private structures too), are warned. Each gets a row in the player warnings (a faction's with its
    ''' id, a player's with his Steam ID; Text: the ePlayerWarning of the limit, then kind, PvE/PvP, count/limit), and the
    ''' warning (Structure_Limit_Warning_Structure with those values) goes to the faction's chat, or to the player when
    ''' he is online. No structure is taken here.
    ''' </summary>
    Friend Shared Sub StructureLimit_Check()
        Dim Sinners As New clsStructure_Limit_Sinn_Col
        Sinners.GetSinners_Total(Limit_ActiveDays, True)
        If Sinners.Count = 0 Then Exit Sub
        Dim Text = Sys.Sys.GetTranslation(eTranslation_Entry.Structure_Limit_Warning_Structure)
        Using da As New PlayerWarning_Log_DataAccess
            For Each S In Sinners
                Dim Faction = S.Owner_Typ = eOwnership.Faction
                Dim Player = If(Faction, New clsPlayer With {.Faction_ID = S.Owner_ID}, Sys.Sys.DStore.Player_Col.Find_PrivateID(S.Owner_ID))
                Dim Detail = String.Format("{0} {1} {2}/{3:0.##}", S.Struct_Type, If(S.PVP, "PvP", "PvE"), S.Count, S.Limit)
                da.Add(New clsPlayerWarning_Log With {.DateT = Now, .Player_ID = If(Faction, 0, Player.Id), .Faction_ID = If(Faction, S.Owner_ID, 0),
                                                      .Name = S.Name, .Text = Warning(S).ToString() & ": " & Detail})
                If Faction OrElse Player.Online Then Sys.Sys.Telnet_Con.Chat(Player, WithValue(Text, Detail), "", Faction, eIngameMessagePrio.high)
            Next
            da.SaveChanges()
        End Using
        Log.Log("Structure limit check: " & Sinners.Count & " owners over the limits warned", Log.eTyp.Information, "Timer")
    End Sub

    ''' <summary>The warning of the owner's limit: Control_{Faction|Private}_{PVE|PVP}_{Base|Cv|Sv|Hv}.</summary>
    Private Shared Function Warning(S As clsStructure_Limit_Sinn) As ePlayerWarning
        Dim Kind As String
        Select Case S.Struct_Type
            Case eStruct_Type.Base : Kind = "Base"
            Case eStruct_Type.CV : Kind = "Cv"
            Case eStruct_Type.SV : Kind = "Sv"
            Case Else : Kind = "Hv"
        End Select
        Dim Name = String.Format("Control_{0}_{1}_{2}", If(S.Owner_Typ = eOwnership.Faction, "Faction", "Private"), If(S.PVP, "PVP", "PVE"), Kind)
        Return CType([Enum].Parse(GetType(ePlayerWarning), Name), ePlayerWarning)
    End Function
End Class
