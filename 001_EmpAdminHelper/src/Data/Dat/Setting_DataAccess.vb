''' <summary>The config's settings in the Dat store (clsConfig.Load and Save).</summary>
Public Class Setting_DataAccess
    Inherits BaseDatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsSetting)
        End Get
    End Property
End Class
