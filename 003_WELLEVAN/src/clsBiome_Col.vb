''' <summary>
''' A plain list of clsBiome items with no members of its own.
''' </summary>
Public Class clsBiome_Col
    Inherits System.Collections.Generic.List(Of clsBiome)

End Class
