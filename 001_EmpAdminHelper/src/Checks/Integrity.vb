Namespace Integrity
    ''' <summary>
    ''' The data integrity check of the stores (the integrity window): seven numbered steps, each a line with what it
    ''' found. Rows of the event add-on whose event no longer exists are removed; everything else is only reported.
    ''' </summary>
    Public Module Integrity

        ''' <summary>Runs the seven steps and returns their report, one block per step.</summary>
        Public Function Integrity_Check() As String
            Dim Report As New Text.StringBuilder
            Dim Players = Sys.Sys.DStore.Player_Col.ToList()

            Dim SameEntity = Players.Where(Function(p) p.Private_ID <> 0).GroupBy(Function(p) p.Private_ID).Where(Function(g) g.Count() > 1).
                SelectMany(Function(g) g).Select(Function(p) p.Name & " (" & p.Id & ")").ToList()
            Add(Report, "1. Players sharing an entity id", SameEntity)

            Dim Factions As New HashSet(Of Long)
            Using da As New Faction_DataAccess
                Factions.UnionWith(da.GetAll.OfType(Of clsFaction)().Select(Function(f) f.Id))
            End Using
            Add(Report, "2. Players whose faction is unknown", Players.Where(Function(p) p.Faction_ID <> 0 AndAlso Not Factions.Contains(p.Faction_ID)).
                Select(Function(p) p.Name & " (" & p.Faction_ID & ")").ToList())

            Using da As New Playfield_DataAccess
                Add(Report, "3. Playfields with the same name", da.GetAll.OfType(Of clsPlayfield)().GroupBy(Function(p) p.Name).
                    Where(Function(g) g.Count() > 1).Select(Function(g) g.Key).ToList())
            End Using

            Dim Known As New HashSet(Of Integer)(Players.Select(Function(p) p.Private_ID))
            Add(Report, "4. Private structures of unknown players", Structure_DataAccess.GetAll_s().OfType(Of clsStructure)().
                Where(Function(s) Not s.Deleted AndAlso s.Owner_Typ = eOwnership.Privat AndAlso Not Known.Contains(s.Owner_ID)).
                Select(Function(s) s.Name & " (" & s.Id & ")").ToList())

            Dim Events As New HashSet(Of Long)
            Using da As New Event_DataAccess
                Events.UnionWith(da.GetAll.OfType(Of clsEvent)().Select(Function(e) e.Key))
            End Using
            Add(Report, "5. Event applications of deleted events (removed)", RemoveOrphans(Of clsEvent_ApplicationData)(New Event_ApplicationData_DataAccess, Function(x) x.Event_ID, Events))
            Add(Report, "6. Event history of deleted events (removed)", RemoveOrphans(Of clsEvent_Historie)(New Event_Historie_DataAccess, Function(x) x.Event_ID, Events))
            Add(Report, "7. Event positions of deleted events (removed)", RemoveOrphans(Of clsEvent_Position)(New Event_Position_DataAccess, Function(x) x.Event_ID, Events))

            Return Report.ToString()
        End Function

        ''' <summary>A step's line with the number of findings, then one indented line per finding.</summary>
        Private Sub Add(Report As Text.StringBuilder, Title As String, Findings As List(Of String))
            Report.AppendLine(Title & ": " & Findings.Count)
            For Each Finding In Findings
                Report.AppendLine("   " & Finding)
            Next
        End Sub

        ''' <summary>Removes and saves the rows whose event is not in Events; returns their row ids.</summary>
        Private Function RemoveOrphans(Of T As BaseEntity)(da As BaseDataAccess, Event_ID As Func(Of T, Long), Events As HashSet(Of Long)) As List(Of String)
            Using da
                Dim Orphans = da.GetAll.OfType(Of T)().Where(Function(x) Not Events.Contains(Event_ID(x))).ToList()
                For Each Row In Orphans
                    da.Remove(Row, False)
                Next
                da.SaveChanges()
                Return Orphans.Select(Function(x) "Row " & x.Id & ", event " & Event_ID(x)).ToList()
            End Using
        End Function
    End Module
End Namespace
