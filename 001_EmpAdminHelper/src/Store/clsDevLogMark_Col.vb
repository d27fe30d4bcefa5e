''' <summary>A player (Steam ID) or structure (entity id) marked for the next dev log.</summary>
Public Class clsDevLogMark
    Public Property Entity As eEntities
    Public Property ID As Long
End Class

''' <summary>The marks for the dev log (Sys.DStore.DevLogMark_Col); held in memory, cleared when the dev log is made.</summary>
Public Class clsDevLogMark_Col
    Inherits List(Of clsDevLogMark)

    Public Sub AddIfNotExists(Entity As eEntities, ID As Long)
        If Not Me.Any(Function(x) x.Entity = Entity AndAlso x.ID = ID) Then Add(New clsDevLogMark With {.Entity = Entity, .ID = ID})
    End Sub
End Class
