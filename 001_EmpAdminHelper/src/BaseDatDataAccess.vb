''' <summary>
''' Binds data access subclasses to EAH_Dat_DatabaseContext: the override creates a new one, and
''' DBContext casts Base_DBContext back to it.
''' </summary>
Public MustInherit Class BaseDatDataAccess
    Inherits BaseDataAccess

    Protected Overrides Function GetNewDataBaseContext() As BaseDatabaseContext
        Return New EAH_Dat_DatabaseContext
    End Function

    Protected ReadOnly Property DBContext As EAH_Dat_DatabaseContext
        Get
            Return CType(Me.Base_DBContext, EAH_Dat_DatabaseContext)
        End Get
    End Property
End Class
