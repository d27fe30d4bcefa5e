''' <summary>
''' Holds a single biome name as text.
''' </summary>
Public Class clsBiome


    Public Property Biome As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the given name without checking it.
    ''' </summary>
    Public Sub New(ByVal _Biome As String)
        Me.Biome = _Biome
    End Sub
End Class
