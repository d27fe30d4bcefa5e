''' <summary>
''' An owner over a server-wide structure limit: a player (Owner_ID = his entity id) or a faction (its id) holding
''' Count structures of one kind on the PvE or PvP playfields where Limit are allowed.
''' </summary>
Public Class clsStructure_Limit_Sinn
    Public Property Owner_Typ As eOwnership
    Public Property Owner_ID As Integer
    Public Property Name As String
    Public Property Struct_Type As eStruct_Type
    Public Property PVP As Boolean
    Public Property Count As Integer
    Public Property Limit As Decimal
End Class

''' <summary>The owners over the server-wide structure limits (the structure-limit window).</summary>
Public Class clsStructure_Limit_Sinn_Col
    Inherits List(Of clsStructure_Limit_Sinn)

    ''' <summary>The kinds the limits are set for, with the part of the config names that stands for them.</summary>
    Private Shared ReadOnly Kinds As New Dictionary(Of eStruct_Type, String) From {
        {eStruct_Type.Base, "Base"}, {eStruct_Type.CV, "Cv"}, {eStruct_Type.SV, "Sv"}, {eStruct_Type.Hover, "Hv"}}

    ''' <summary>
    ''' Fills the list with the owners over the server-wide limits, counting the structures that are not deleted,
    ''' apart on PvE and PvP playfields (structures on playfields the store does not know are not counted).
    ''' A faction may hold MaxFaction{Kind}{PVE|PVP}_Base plus MaxFaction{Kind}{PVE|PVP} per member active
    ''' (online, or last active) within ActiveDays days; with WithPlayers, a player may hold MaxPlayer{Kind}{PVE|PVP}
    ''' privately. A limit of 0 means no limit.
    ''' </summary>
    Public Sub GetSinners_Total(ActiveDays As Integer, WithPlayers As Boolean)
        Clear()
        Dim Config = Sys.Sys.DStore.Config
        Dim Players = Sys.Sys.DStore.Player_Col.ToList()
        Dim Pvp As New Dictionary(Of String, Boolean)
        Using da As New Playfield_DataAccess
            For Each Playfield In da.GetAll.OfType(Of clsPlayfield)().Where(Function(p) p.Name IsNot Nothing)
                Pvp(Playfield.Name) = Not Playfield.IsPVE
            Next
        End Using
        Dim Counted = Structure_DataAccess.GetAll_s().OfType(Of clsStructure)().
            Where(Function(s) Not s.Deleted AndAlso Kinds.ContainsKey(s.Typ) AndAlso s.Playfield IsNot Nothing AndAlso Pvp.ContainsKey(s.Playfield) AndAlso
                      (s.Owner_Typ = eOwnership.Faction OrElse (WithPlayers AndAlso s.Owner_Typ = eOwnership.Privat))).
            GroupBy(Function(s) New With {Key s.Owner_Typ, Key s.Owner_ID, Key s.Typ, Key .PVP = Pvp(s.Playfield)})

        For Each Group In Counted
            Dim Mode As String = If(Group.Key.PVP, "PVP", "PVE")
            Dim Limit As Decimal
            Dim Name As String
            If Group.Key.Owner_Typ = eOwnership.Faction Then
                Dim Members = Players.Where(Function(p) p.Faction_ID = Group.Key.Owner_ID AndAlso (p.Online OrElse p.Last_Activity >= Now.AddDays(-ActiveDays))).Count()
                Dim PerMember = CDec(CallByName(Config, "MaxFaction" & Kinds(Group.Key.Typ) & Mode, CallType.Get))
                Dim Allowance = CDec(CallByName(Config, "MaxFaction" & Kinds(Group.Key.Typ) & Mode & "_Base", CallType.Get))
                If PerMember = 0 AndAlso Allowance = 0 Then Continue For
                Limit = Allowance + PerMember * Members
                Name = Faction_DataAccess.GetEntity_s(Group.Key.Owner_ID).Abreviation
            Else
                Limit = CDec(CallByName(Config, "MaxPlayer" & Kinds(Group.Key.Typ) & Mode, CallType.Get))
                If Limit = 0 Then Continue For
                Name = Players.FirstOrDefault(Function(p) p.Private_ID = Group.Key.Owner_ID)?.Name
            End If
            If Group.Count() <= Limit Then Continue For
            Add(New clsStructure_Limit_Sinn With {.Owner_Typ = Group.Key.Owner_Typ, .Owner_ID = Group.Key.Owner_ID, .Name = Name,
                .Struct_Type = Group.Key.Typ, .PVP = Group.Key.PVP, .Count = Group.Count(), .Limit = Limit})
        Next
        Sort(Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
    End Sub
End Class
