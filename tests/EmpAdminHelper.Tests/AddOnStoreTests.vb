Imports System.IO
Imports Xunit

''' <summary>
''' The queries of the add-on store, run against a fresh store folder for each test.
''' </summary>
<Collection("Store")>
Public Class AddOnStoreTests
    Inherits TempStore

    ''' <summary>
    ''' Two destinations are stored through one access object, and only the last Add of the batch
    ''' passes True; the count at the end shows that both rows reached the store.
    ''' </summary>
    <Fact>
    Public Sub CrossServer_FindName_IgnoresCase_AndGivesEmptyWhenMissing()
        Using da As New CrossServer_Config_DataAccess
            da.Add(New clsCrossServer_Config With {.Warp_Name = "Alpha", .IsActive = True, .PF_In = "In", .PF_Out = "Out"})
            da.Add(New clsCrossServer_Config With {.Warp_Name = "Beta", .IsActive = True, .PF_Out = "Out"}, True)
        End Using

        ' The key has surrounding spaces and a different case, yet "Alpha" is found, so
        ' Find_Name_s trims the key and ignores case when comparing.
        Dim Alpha = CrossServer_Config_DataAccess.Find_Name_s(" ALPHA ")
        Assert.False(Alpha.IsEmpty)
        Assert.Equal("Alpha", Alpha.Warp_Name)
        ' Alpha has both PF_In and PF_Out set, and that makes it ready.
        Assert.True(Alpha.IsReady)
        ' Without the arrival playfield a destination is not ready.
        Assert.False(CrossServer_Config_DataAccess.Find_Name_s("beta").IsReady)
        ' An unknown name gives an entry whose IsEmpty is True rather than Nothing, so callers
        ' test IsEmpty without a null check.
        Assert.True(CrossServer_Config_DataAccess.Find_Name_s("Gamma").IsEmpty)
        Assert.Equal(2, CrossServer_Config_DataAccess.GetAll_s().Count)
    End Sub

    ''' <summary>
    ''' Two miners of one owner and one of another; GetPlayer must return just the first owner's
    ''' two.
    ''' </summary>
    <Fact>
    Public Sub Autominer_GetPlayer_FiltersByOwner_AndRemoveAllEmptiesStore()
        Using da As New Autominer_DataAccess
            da.Add(New clsAutoMiner With {.Owner_ID = 76561198000000001, .Mining_Item = 1})
            da.Add(New clsAutoMiner With {.Owner_ID = 76561198000000001, .Mining_Item = 2})
            da.Add(New clsAutoMiner With {.Owner_ID = 76561198000000002, .Mining_Item = 3}, True)
        End Using
        ' A second access object reads the rows, so they must have been kept by the first block
        ' and not only held in that object.
        Using da As New Autominer_DataAccess
            ' GetPlayer promises no order, so the items are sorted before being compared with {1,
            ' 2}.
            Assert.Equal({1, 2}, da.GetPlayer(76561198000000001).Select(Function(a) a.Mining_Item).OrderBy(Function(i) i))
            Assert.True(da.RemoveAll())
        End Using
        ' A third access object checks that RemoveAll reached the store and not only its own view.
        Using da As New Autominer_DataAccess
            Assert.Empty(da.GetAll)
        End Using
    End Sub

    ''' <summary>
    ''' Keys come from Write, not from the caller: both events start with key 0 and each Write must
    ''' give a nonzero key that no other event has.
    ''' </summary>
    <Fact>
    Public Sub Event_WriteGivesKey_PositionsByEvent_RemoveEventKeepsOthers()
        Dim E1 As New clsEvent, E2 As New clsEvent
        Using da As New Event_DataAccess, pos As New Event_Position_DataAccess
            da.Write(E1, True)
            da.Write(E2, True)
            Assert.NotEqual(0L, E1.Key)
            Assert.NotEqual(E1.Key, E2.Key)
            ' Two positions belong to E1 and one to E2, so Get_Event_s(E1.Key) must find exactly
            ' 2.
            pos.Write(New clsEvent_Position With {.Event_ID = E1.Key}, False)
            pos.Write(New clsEvent_Position With {.Event_ID = E1.Key}, False)
            pos.Write(New clsEvent_Position With {.Event_ID = E2.Key}, True)
        End Using
        Assert.Equal(2, Event_Position_DataAccess.Get_Event_s(E1.Key).Count)

        Using h As New Event_Historie_DataAccess, a As New Event_ApplicationData_DataAccess
            h.Add(New clsEvent_Historie With {.Event_ID = E1.Key})
            h.Add(New clsEvent_Historie With {.Event_ID = E2.Key}, True)
            a.Add(New clsEvent_ApplicationData With {.Event_ID = E1.Key, .Player_ID = 5})
            a.Add(New clsEvent_ApplicationData With {.Event_ID = E2.Key, .Player_ID = 6}, True)
            ' Remove_Event on the history and on the application data must take only E1's rows and
            ' leave E2's.
            h.Remove_Event(E1.Key)
            a.Remove_Event(E1.Key)
        End Using
        Using h As New Event_Historie_DataAccess, a As New Event_ApplicationData_DataAccess
            ' Single() fails if more or fewer than one row is left, so this also checks that
            ' exactly one row remains.
            Assert.Equal(E2.Key, h.GetAll.Cast(Of clsEvent_Historie)().Single().Event_ID)
            Assert.Equal(6L, a.GetAll.Cast(Of clsEvent_ApplicationData)().Single().Player_ID)
        End Using
    End Sub

    <Fact>
    Public Sub Backpack_GetID_FiltersBySteamID_AndOfflineJobAddIsStored()
        Using da As New Backpack_Backup_DataAccess
            da.Add(New clsBackpack_Backup With {.SteamID = 11, .Backup_Pfad = "a"})
            da.Add(New clsBackpack_Backup With {.SteamID = 12, .Backup_Pfad = "b"})
            da.Add(New clsBackpack_Backup With {.SteamID = 11, .Backup_Pfad = "c"}, True)
        End Using
        ' SteamID 11 owns two backups ("a" and "c"); they are sorted because GetID_s promises no
        ' order.
        Assert.Equal({"a", "c"}, Backpack_Backup_DataAccess.GetID_s(11).Select(Function(b) b.Backup_Pfad).OrderBy(Function(s) s))
        Assert.Equal(3, Backpack_Backup_DataAccess.GetAll_s().Count)

        ' Add_s returns True on success and opens its own access, so the job is read back through
        ' a new object.
        Assert.True(Offline_Job_DataAccess.Add_s(New clsOffline_Job(7, "", eOffline_Job_Action.Message_Player, "Hi", 30, "", 1)))
        Using da As New Offline_Job_DataAccess
            Dim Job = da.GetAll.Cast(Of clsOffline_Job)().Single()
            Assert.Equal("Hi", Job.Text)
            Assert.Equal(eOffline_Job_Action.Message_Player, Job.Action)
        End Using
    End Sub
End Class
