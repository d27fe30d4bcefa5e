''' <summary>The items in the Dat store.</summary>
Public Class Item_DataAccess
    Inherits BaseDatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsItem)
        End Get
    End Property

    ''' <summary>The active items, as a list a grid can edit.</summary>
    Public ReadOnly Property GetAll_Aktiv As IList
        Get
            Return Items(Of clsItem)().Where(Function(x) x.Aktiv).ToList()
        End Get
    End Property
End Class
