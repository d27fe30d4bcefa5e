''' <summary>
''' An origin row of the origin editor; its callers edit it only as a grid row.
''' </summary>
Public Class clsOrigin
    Inherits BaseEntity
End Class

Public Class Origin_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsOrigin)
        End Get
    End Property
End Class
