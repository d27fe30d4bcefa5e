Imports Newtonsoft.Json

''' <summary>
''' An event on a playfield; Key is its row Id (0 until stored).
''' </summary>
Public Class clsEvent
    Inherits BaseEntity

    <JsonIgnore>
    Public Property Key As Long
        Get
            Return Id
        End Get
        Set(value As Long)
            Id = value
        End Set
    End Property

    Public Property Playfield As String
End Class

Public Class Event_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsEvent)
        End Get
    End Property

    ''' <summary>Adds the event unless this access already holds it; with Save it is stored and gets its Key.</summary>
    Public Sub Write(Entity As clsEvent, Optional Save As Boolean = True)
        If Not Table.Items.Contains(Entity) Then Table.Add(Entity)
        If Save Then SaveChanges()
    End Sub
End Class
