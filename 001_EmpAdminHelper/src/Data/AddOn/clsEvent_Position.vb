Imports Newtonsoft.Json

''' <summary>
''' A position of an event; Event_ID is the event's Key, Key the row Id.
''' </summary>
Public Class clsEvent_Position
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

    Public Property Event_ID As Long
End Class

Public Class Event_Position_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsEvent_Position)
        End Get
    End Property

    ''' <summary>The positions of one event.</summary>
    Public Function Get_Event(Event_ID As Long) As List(Of clsEvent_Position)
        Return Items(Of clsEvent_Position)().Where(Function(p) p.Event_ID = Event_ID).ToList()
    End Function

    Public Shared Function Get_Event_s(Event_ID As Long) As List(Of clsEvent_Position)
        Using da As New Event_Position_DataAccess
            Return da.Get_Event(Event_ID)
        End Using
    End Function

    ''' <summary>Adds the position unless this access already holds it; with Save it is stored.</summary>
    Public Sub Write(Entity As clsEvent_Position, Optional Save As Boolean = True)
        If Not Table.Items.Contains(Entity) Then Table.Add(Entity)
        If Save Then SaveChanges()
    End Sub
End Class
