''' <summary>The players in the Dat store.</summary>
Public Class Player_DataAccess
    Inherits BaseDatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsPlayer)
        End Get
    End Property
End Class
