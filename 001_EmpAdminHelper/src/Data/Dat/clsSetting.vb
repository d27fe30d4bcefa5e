''' <summary>
''' One setting of the tool's config: the key clsConfig.SetConfigValue knows it by, and its value as text.
''' </summary>
Public Class clsSetting
    Inherits BaseEntity

    Public Property Name As String
    Public Property Value As String
End Class
