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
