Imports WELLEVAN
Imports Xunit

Public Class YamlTests
    <Fact>
    Public Sub Vector3_FromString()
        Dim v = EAH_Vector3.FromString("1, 2, 3")
        Assert.Equal(2, v.y)
    End Sub
End Class
