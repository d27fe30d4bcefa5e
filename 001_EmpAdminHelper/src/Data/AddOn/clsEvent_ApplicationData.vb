''' <summary>
''' A player's application for an event: Player_ID is his Steam ID, Event_ID the event's Key.
''' </summary>
Public Class clsEvent_ApplicationData
    Inherits BaseEntity

    Public Property Event_ID As Long
    Public Property Player_ID As Long
End Class

Public Class Event_ApplicationData_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsEvent_ApplicationData)
        End Get
    End Property

    ''' <summary>Removes and stores away the applications of one event.</summary>
    Public Sub Remove_Event(Event_ID As Long)
        For Each Application In Items(Of clsEvent_ApplicationData)().Where(Function(x) x.Event_ID = Event_ID).ToList()
            Table.Remove(Application)
        Next
        SaveChanges()
    End Sub
End Class
