''' <summary>
''' The rotation of an entity in degrees around its x, y and z axes (the warp dialog edits it; the mod requests that
''' place an entity carry it).
''' </summary>
Public Class clsRotation
    Public Property x As Single
    Public Property y As Single
    Public Property z As Single

    Public Sub New()
    End Sub

    Public Sub New(x As Single, y As Single, z As Single)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub
End Class
