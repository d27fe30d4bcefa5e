' Builds a tree of family-share groups: every player flagged IsFamilyShare goes into the
' OtherAccounts list of an entry for the account that owns it. Load_Data runs on load, before the
' saved window size is applied, and OK saves the size and closes. Owner entries come from the
' collection being built, and a new one is made and added only when the lookup returns an entry
' with ID 0.
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class wdFamShare_Stats

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Load_Data()
        Sys.DStore.WindowSize_Col.Load(Me, "")
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Close()
    End Sub


    Public Sub Load_Data()
        Sys.DStore.Player_Col.Check_FamShareAmount()
        Dim _col As New clsPlayer_FamilyShare_Statistic_Col


        For Each _pl In Sys.DStore.Player_Col
            If _pl.IsFamilyShare = True Then
                ' With only Case Else, the body runs for every family-share player.
                Select Case True
                    Case Else
                        ' Looks in the collection being built, which holds the owner entries added
                        ' earlier in this loop.
                        Dim masterVersion = _col.Find_Master(_pl.Owner_SteamID)

                        '-- get / create Master
                        If masterVersion.ID = 0 Then
                            ' An ID of 0 here means the owner is not a known player, so a
                            ' placeholder named by GB.I(29608) stands in. Its ID is the owner's
                            ' SteamID, and its faction and origin keep their defaults.
                            Dim newMasterAccount As clsPlayer =
                                Sys.DStore.Player_Col.Find_SteamID(_pl.Owner_SteamID)

                            '-- create dummy account
                            If newMasterAccount.ID = 0 Then
                                '-- create placeholder for Master
                                newMasterAccount = New clsPlayer
                                newMasterAccount.ID = _pl.Owner_SteamID
                                newMasterAccount.Name = GB.I(29608)
                            End If

                            ' The entry takes its ID, name, faction abbreviation and origin from
                            ' the known player or the placeholder.
                            masterVersion = New clsPlayer_FamilyShare_Statistic
                            masterVersion.ID = newMasterAccount.ID
                            masterVersion.Name = newMasterAccount.Name
                            masterVersion.Faction = newMasterAccount.Faction_Abrev
                            masterVersion.Origin = newMasterAccount.Origin

                            _col.Add(masterVersion)
                        End If
                        '-- get / create Shared account
                        Dim alt = New clsPlayer_FamilyShare_Statistic
                        ' The shared account becomes only a child of its owner's entry and is not
                        ' added to the collection itself.
                        alt.ID = _pl.ID
                        alt.Name = _pl.Name
                        alt.Faction = _pl.Faction_Abrev
                        alt.Origin = _pl.Origin

                        masterVersion.OtherAccounts.Add(alt)
                End Select
            End If
        Next

        ' Each call builds a new collection, so calling Load_Data again replaces the grid's rows
        ' rather than adding to them.
        dtgDaten.ItemsSource = _col
    End Sub

End Class
End Namespace
