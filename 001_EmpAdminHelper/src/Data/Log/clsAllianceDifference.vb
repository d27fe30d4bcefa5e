''' <summary>
''' An alliance between two factions that was found changed: the factions and whether they are now allied.
''' </summary>
Public Class clsAllianceDifference
    Inherits BaseEntity

    Public Property DateT As Date
    Public Property Faction1_ID As Integer
    Public Property Faction2_ID As Integer
    Public Property Allied As Boolean
End Class

Public Class AllianceDifference_DataAccess
    Inherits BaseStatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsAllianceDifference)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsAllianceDifference)
        Using da As New AllianceDifference_DataAccess
            Return da.Items(Of clsAllianceDifference)().ToList()
        End Using
    End Function

    ''' <summary>
    ''' Compares the alliances read from the game (pairs of faction ids, in either order) with those the tool holds
    ''' (each pair's latest row) and writes a row for each difference: a new alliance as Allied, an ended one as not.
    ''' </summary>
    Public Shared Sub Update_s(Alliances As IEnumerable(Of Tuple(Of Integer, Integer)))
        Dim Game = Alliances.Select(Function(x) Tuple.Create(Math.Min(x.Item1, x.Item2), Math.Max(x.Item1, x.Item2))).Distinct().ToList()
        Using da As New AllianceDifference_DataAccess
            Dim Held = da.Items(Of clsAllianceDifference)().GroupBy(Function(x) Tuple.Create(x.Faction1_ID, x.Faction2_ID)).
                Where(Function(g) g.OrderBy(Function(x) x.DateT).Last().Allied).Select(Function(g) g.Key).ToList()
            Dim Add = Sub(Pair As Tuple(Of Integer, Integer), Allied As Boolean) da.Add(New clsAllianceDifference With {.DateT = Now, .Faction1_ID = Pair.Item1, .Faction2_ID = Pair.Item2, .Allied = Allied})
            For Each Pair In Game.Except(Held)
                Add(Pair, True)
            Next
            For Each Pair In Held.Except(Game)
                Add(Pair, False)
            Next
            da.SaveChanges()
        End Using
    End Sub

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsAllianceDifference)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsAllianceDifference)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsAllianceDifference)(Function(x) x.DateT, FromDate)
    End Function
End Class
