''' <summary>
''' Binds data access subclasses to EAH_AddOn_DatabaseContext: the override creates a new one, and
''' DBContext casts Base_DBContext back to that type.
''' </summary>
Public MustInherit Class BaseAddOnDataAccess
    Inherits BaseDataAccess

    Protected Overrides Function GetNewDataBaseContext() As BaseDatabaseContext
        Return New EAH_AddOn_DatabaseContext
    End Function

    Protected ReadOnly Property DBContext As EAH_AddOn_DatabaseContext
        Get
            Return CType(Me.Base_DBContext, EAH_AddOn_DatabaseContext)
        End Get
    End Property
End Class
