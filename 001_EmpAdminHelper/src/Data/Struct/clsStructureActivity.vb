''' <summary>
''' Something done to a structure (turned on, warped, faction changed, ...). ID is the structure's id
''' (the row's own key stays BaseEntity.Id). Lives in the Stat store.
''' </summary>
Partial Public Class clsStructureActivity
    Inherits BaseEntity

    ''' <summary>The structure's id.</summary>
    Public Shadows Property ID As Long
    Public Property DateT As Date
    Public Property Activity As eStructureActivityType
    Public Property Text As String
End Class

''' <summary>The structure activities in the Stat store.</summary>
Public Class StructureActivity_DataAccess
    Inherits BaseStatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsStructureActivity)
        End Get
    End Property

    ''' <summary>All structure activities.</summary>
    Public Shared Function GetAll_s() As IEnumerable(Of BaseEntity)
        Using da As New StructureActivity_DataAccess
            Return da.Items(Of clsStructureActivity)().ToList()
        End Using
    End Function

    ''' <summary>The activities of one structure.</summary>
    Public Shared Function GetID_s(ID As Long) As List(Of clsStructureActivity)
        Using da As New StructureActivity_DataAccess
            Return da.Items(Of clsStructureActivity)().Where(Function(x) x.ID = ID).ToList()
        End Using
    End Function

    ''' <summary>Removes the activities older than Days days.</summary>
    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsStructureActivity)(Function(x) x.DateT, Days)
    End Function

    ''' <summary>Date of the newest activity; Date.MinValue when there is none.</summary>
    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsStructureActivity)(Function(x) x.DateT)
    End Function

    ''' <summary>The activities dated after FromDate.</summary>
    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsStructureActivity)(Function(x) x.DateT, FromDate)
    End Function
End Class
