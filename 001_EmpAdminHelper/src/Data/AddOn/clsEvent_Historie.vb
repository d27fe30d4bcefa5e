''' <summary>
''' A history row of an event (grouped by Season_Round in the event window).
''' </summary>
Public Class clsEvent_Historie
    Inherits BaseEntity

    Public Property Event_ID As Long
    Public Property Season_Round As Integer
End Class

Public Class Event_Historie_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsEvent_Historie)
        End Get
    End Property

    ''' <summary>Removes and stores away the history of one event.</summary>
    Public Sub Remove_Event(Event_ID As Long)
        For Each H In Items(Of clsEvent_Historie)().Where(Function(x) x.Event_ID = Event_ID).ToList()
            Table.Remove(H)
        Next
        SaveChanges()
    End Sub
End Class
