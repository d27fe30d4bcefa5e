Imports Xunit

''' <summary>
''' The rule behind the structure cleanup window (CleanUp): it lists the structures of the Struct store that are no
''' longer in the game, and "Remove old" takes exactly those out of the store.
''' </summary>
<Collection("Store")>
Public Class StructureCleanupTests
    Inherits TempStore

    Private Shared Function S(Id As Long, Deleted As Boolean) As clsStructure
        Return New clsStructure With {.Id = Id, .Name = "S" & Id, .Typ = eStruct_Type.CV, .Owner_Typ = eOwnership.Privat, .Owner_ID = 11,
                                      .Playfield = "Orbit", .Deleted = Deleted, .LastVisited = Now}
    End Function

    Private Shared Function Ids(List As IEnumerable(Of clsStructure)) As Long()
        Return List.Select(Function(x) x.Id).OrderBy(Function(x) x).ToArray()
    End Function

    <Fact>
    Public Sub Cleanup_ListsTheVanishedStructures_AndRemovesOnlyThose()
        Using da As New Structure_DataAccess
            da.Add(S(401, False))
            da.Add(S(402, True))
            da.Add(S(403, True))
            da.Add(S(404, False))
            da.SaveChanges()
        End Using

        Dim Col = Funktionen.Get_CleanupStructures()
        Assert.Equal({402L, 403L}, Ids(Col))

        Funktionen.Cleanup_Structures(Col)

        Assert.Equal({401L, 404L}, Ids(Structure_DataAccess.GetAll_s().Cast(Of clsStructure)()))
        Assert.Empty(Funktionen.Get_CleanupStructures())
    End Sub

    <Fact>
    Public Sub Cleanup_WithNothingVanished_LeavesTheStoreAsItWas()
        Using da As New Structure_DataAccess
            da.Add(S(501, False))
            da.SaveChanges()
        End Using

        Dim Col = Funktionen.Get_CleanupStructures()
        Assert.Empty(Col)
        Funktionen.Cleanup_Structures(Col)

        Assert.Equal({501L}, Ids(Structure_DataAccess.GetAll_s().Cast(Of clsStructure)()))
    End Sub
End Class
