''' <summary>The choice of the fresh-start window (the DataContext of FreshStartWindow).</summary>
Public Class clsFreshStart
    ''' <summary>What the new game wiped; all (the default) is a new save game.</summary>
    Public Property WipeType As eWipeOption = eWipeOption.all
End Class

''' <summary>
''' Fresh start: the tool forgets what belonged to the old game (DataStore.DoFreshStart). The settings, items, window sizes,
''' admin profiles, chat bot options, the logs, statistics and the add-ons' settings stay.
''' </summary>
Public Class FreshStart

    ''' <summary>Sets every player's play time to 0.</summary>
    Public Shared Sub ResetAllPlayhours()
        For Each Player In Sys.DStore.Player_Col
            Player.Playtime_Hours = 0
        Next
        Sys.DStore.Player_DA.SaveChanges()
    End Sub

    ''' <summary>
    ''' Resets Store as the wipe type says. all and player: every player's state in the game (entity id, place, faction,
    ''' home, start playfield, play time, deaths, survival kit; Letzte_Reset is now), the online list, the backpack
    ''' backups and the offline jobs. The structures the wipe takes (WipePlayfield.IsWiped) leave the Struct store.
    ''' all also empties the structure logs and activities, the playfields and the factions. deposit and terrain
    ''' change nothing.
    ''' </summary>
    Public Shared Sub Start(Store As DataStore, Options As clsFreshStart)
        Dim WipeType = If(Options Is Nothing, eWipeOption.all, Options.WipeType)
        Log.Log("Fresh start: " & WipeType.ToString(), Log.eTyp.Information, "FreshStart")

        If WipeType = eWipeOption.all OrElse WipeType = eWipeOption.player Then
            For Each Player In Store.Player_Col
                Reset_Player(Player)
            Next
            Store.Player_DA.SaveChanges()
            Store.OnlinePlayer_Col.Clear()
            Empty(New Backpack_Backup_DataAccess)
            Empty(New Offline_Job_DataAccess)
        End If

        Using da As New Structure_DataAccess
            For Each S In da.GetAll.Cast(Of clsStructure)().Where(Function(x) WipePlayfield.IsWiped(x, WipeType)).ToList()
                da.Remove(S, False)
            Next
            da.SaveChanges()
        End Using

        If WipeType = eWipeOption.all Then
            Empty(New Structure_Log_DataAccess)
            Empty(New StructureActivity_DataAccess)
            Empty(New Playfield_DataAccess)
            Empty(New Faction_DataAccess)
        End If
    End Sub

    Private Shared Sub Reset_Player(Player As clsPlayer)
        With Player
            .Private_ID = 0
            .Online = False
            .Playfield = ""
            .Coordinates = New clsCoordinates
            .Faction_ID = 0
            .Faction_Abrev = ""
            .Home_Structure = 0
            .Playfield_Start = ""
            .Forced_Playfield = ""
            .Playtime_Hours = 0
            .Tode = 0
            .Bonus_Given = New Date(1900, 1, 1)
            .Letzte_Reset = Now
        End With
    End Sub

    Private Shared Sub Empty(da As BaseDataAccess)
        Using da
            da.RemoveAll(True)
        End Using
    End Sub
End Class
