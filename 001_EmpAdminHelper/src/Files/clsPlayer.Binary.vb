Imports System.IO
Imports Newtonsoft.Json

''' <summary>The player's inventory and his values in his file of the game (clsBinary_File).</summary>
Partial Public Class clsPlayer

    ''' <summary>The slots of the toolbar (Platz 1 to 9); the bag follows.</summary>
    Private Const ToolbarSlots As Integer = 9

    ''' <summary>The player's inventory as his file holds it (toolbar, then bag); not kept in the store.</summary>
    <JsonIgnore>
    Public Property Inventar_Col As New clsInventar_Col

    ''' <summary>The player's credits as his file holds them (Credits); FromBinary reads them, ToBinary leaves them.</summary>
    Public Property CreditsGame As Double

    ''' <summary>
    ''' Takes the player's values from the file read into Bin: the Steam ID (the file's name), entity id, name, playfield,
    ''' start playfield, position (pos1), faction id and role, origin, deaths, played hours (TimePlayed, which ToBinary
    ''' does not write back) and the inventory (Toolbar then Backpack). OnlyInventory: only the inventory, so a player
    ''' whose values are live (online) keeps them. False when the file's name is no Steam ID (the Id then stays).
    ''' </summary>
    Public Function FromBinary(Bin As clsBinary_File, OnlyInventory As Boolean) As Boolean
        Dim SteamID As Long
        Dim IsSteamID = Long.TryParse(Path.GetFileNameWithoutExtension(Bin.File.Name), SteamID)
        If Not OnlyInventory Then
            If IsSteamID Then Id = SteamID
            Private_ID = CInt(Bin.Value(eSp_Aufbau.EntityId))
            Name = CStr(Bin.Value(eSp_Aufbau.PlayerName))
            Playfield = CStr(Bin.Value(eSp_Aufbau.PlayfieldName))
            Playfield_Start = CStr(Bin.Value(eSp_Aufbau.Start_PlayfieldName))
            Dim Pos = CType(Bin.Value(eSp_Aufbau.pos1), Integer())
            Coordinates.NS = Pos(0)
            Coordinates.Height = Pos(1)
            Coordinates.EW = Pos(2)
            Faction_ID = CInt(Bin.Value(eSp_Aufbau.FactionId))
            Faction_Rights = CType(CByte(Bin.Value(eSp_Aufbau.FactionRole)), eFaction_Rights)
            Origin = CInt(Bin.Value(eSp_Aufbau.Origin_ID))
            Tode = CInt(Bin.Value(eSp_Aufbau.Death))
            Playtime_Hours = CInt(Bin.Value(eSp_Aufbau.TimePlayed)) \ 3600
            CreditsGame = CDbl(Bin.Value(eSp_Aufbau.Credits))
        End If
        Dim Items As New clsInventar_Col
        Items.AddRange(CType(Bin.Value(eSp_Aufbau.Toolbar), clsInventar_Col).Select(Function(x) x.Copy()))
        Items.AddRange(CType(Bin.Value(eSp_Aufbau.Backpack), clsInventar_Col).Select(Function(x) x.Copy()))
        Inventar_Col = Items
        Return IsSteamID
    End Function

    ''' <summary>
    ''' Puts the values FromBinary takes (but the played hours) into Bin, for Bin.Write_Datei: the inventory's slots with
    ''' Platz 1 to 9 go to the Toolbar, the others to the Backpack. FactionID_2 is set with FactionId when the faction
    ''' changed. The other fields keep what was read.
    ''' </summary>
    Public Sub ToBinary(Bin As clsBinary_File)
        Bin.Value(eSp_Aufbau.EntityId) = Private_ID
        Bin.Value(eSp_Aufbau.PlayerName) = If(Name, "")
        Bin.Value(eSp_Aufbau.PlayfieldName) = If(Playfield, "")
        Bin.Value(eSp_Aufbau.Start_PlayfieldName) = If(Playfield_Start, "")
        Bin.Value(eSp_Aufbau.pos1) = New Integer() {Coordinates.NS, Coordinates.Height, Coordinates.EW}
        If CInt(Bin.Value(eSp_Aufbau.FactionId)) <> Faction_ID Then
            Bin.Value(eSp_Aufbau.FactionId) = Faction_ID
            Bin.Value(eSp_Aufbau.FactionID_2) = Faction_ID
        End If
        Bin.Value(eSp_Aufbau.FactionRole) = CByte(Faction_Rights)
        Bin.Value(eSp_Aufbau.Origin_ID) = Origin
        Bin.Value(eSp_Aufbau.Death) = Tode
        Dim Toolbar As New clsInventar_Col, Backpack As New clsInventar_Col
        For Each Item In Inventar_Col
            If Item.Platz >= 1 AndAlso Item.Platz <= ToolbarSlots Then Toolbar.Add(Item.Copy()) Else Backpack.Add(Item.Copy())
        Next
        Bin.Value(eSp_Aufbau.Toolbar) = Toolbar
        Bin.Value(eSp_Aufbau.Backpack) = Backpack
    End Sub
End Class
