Imports System.IO
Imports Xunit

''' <summary>
''' The stores themselves: what one data-access instance saves, a new one reads back.
''' </summary>
<Collection("Store")>
Public Class StoreTests
    Inherits TempStore

    ''' <summary>
    ''' Each call opens a new data access, so it shows only what earlier instances saved, sorted by
    ''' Id.
    ''' </summary>
    Private Shared Function Stored() As List(Of clsItem)
        Using da As New Item_DataAccess
            Return da.GetAll.Cast(Of clsItem)().OrderBy(Function(x) x.Id).ToList()
        End Using
    End Function

    <Fact>
    Public Sub Saved_Entity_IsReadBack_WithItsId_AndChangesAreWritten()
        Dim A As New clsItem With {.Name = "A", .Aktiv = True}
        Using da As New Item_DataAccess
            ' Add with True saves at once and writes the new Id back into A.
            da.Add(A, True)
        End Using
        Assert.NotEqual(0L, A.Id)
        Using da As New Item_DataAccess
            Dim Back = CType(da.GetEntity(A.Id), clsItem)
            Assert.Equal("A", Back.Name)
            Assert.True(Back.Aktiv)
            Back.Name = "B"
            ' The rename counts as one changed row. The second save finds nothing pending and
            ' returns 0.
            Assert.Equal(1, da.SaveChanges())
            Assert.Equal(0, da.SaveChanges())
        End Using
        Assert.Equal("B", Stored().Single().Name)
    End Sub

    <Fact>
    Public Sub Remove_ById_Or_Entity_Delete_AddsListRows_RemoveAll_Empties()
        Using da As New Item_DataAccess
            For Each N In {"A", "B", "C"}
                da.Add(New clsItem With {.Name = N})
            Next
            da.SaveChanges()
        End Using
        Dim Ids = Stored().Select(Function(x) x.Id).ToList()
        Using da As New Item_DataAccess
            ' Removal by Id is written at once: the first call returns True, the repeat False
            ' because the row is gone.
            Assert.True(da.Remove(Ids(0)))
            Assert.False(da.Remove(Ids(0)))
            ' False here defers saving, and nothing saves before Dispose.
            Assert.True(da.Remove(da.GetEntity(Ids(1)), False))
        End Using
        ' Without saving, the second removal is lost.
        Assert.Equal({"B", "C"}, Stored().Select(Function(x) x.Name))

        Using da As New Item_DataAccess
            ' An edited part of the table: a new row is added, the rows left out stay.
            da.Delete(New List(Of clsItem) From {New clsItem With {.Name = "D"}})
        End Using
        Assert.Equal({"B", "C", "D"}, Stored().Select(Function(x) x.Name))

        Using da As New Item_DataAccess
            ' RemoveAll reports True and is written without a separate SaveChanges.
            Assert.True(da.RemoveAll())
        End Using
        Assert.Empty(Stored())
    End Sub

    <Fact>
    Public Sub VacuumAll_CompactsEveryStoreFile()
        Using da As New Item_DataAccess
            ' A 100000-character row, added and then removed, leaves free space in EAH_Dat.db for
            ' Vacuum_All to reclaim.
            da.Add(New clsItem With {.Name = New String("x"c, 100000)}, True)
            da.RemoveAll()
        End Using
        Dim Dat = Path.Combine(Folder, "EAH_Dat.db")
        Dim Before = New FileInfo(Dat).Length
        DB_Functions.Vacuum_All()
        Assert.True(New FileInfo(Dat).Length < Before)
        ' Vacuum_All touches each store file, and all of them remain on disk afterwards.
        For Each Name In {"EAH_Struct", "EAH_Stat", "EAH_Log", "EAH_AddOn"}
            Assert.True(File.Exists(Path.Combine(Folder, Name & ".db")))
        Next
    End Sub

    <Fact>
    Public Sub LockHelper_RefusesASecondLock_UntilRemoved()
        ' CheckLock returns True when it takes the key and False while the key is held. The last
        ' Remove frees the shared key for other tests.
        Assert.True(LockHelper.LockHelper.CheckLock("StoreTests.Table"))
        Assert.False(LockHelper.LockHelper.CheckLock("StoreTests.Table"))
        LockHelper.LockHelper.Remove("StoreTests.Table")
        Assert.True(LockHelper.LockHelper.CheckLock("StoreTests.Table"))
        LockHelper.LockHelper.Remove("StoreTests.Table")
    End Sub
End Class
