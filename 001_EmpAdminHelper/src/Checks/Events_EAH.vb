''' <summary>The event add-on's actions on players (events, their applications and history in the AddOn store).</summary>
Public Module Events_EAH

    ''' <summary>
    ''' A player leaves the events he applied for. With LeaveTeam his applications are removed and stored away at
    ''' once (through their own access: the caller holds none). History is the caller's open access to the event
    ''' history; with Save it is stored here, otherwise the caller stores it.
    ''' </summary>
    Public Sub Player_ExitRequest(History As Event_Historie_DataAccess, Player As clsPlayer, LeaveTeam As Boolean, Save As Boolean)
        If LeaveTeam Then
            Using da As New Event_ApplicationData_DataAccess
                For Each Application In da.GetAll.OfType(Of clsEvent_ApplicationData)().Where(Function(x) x.Player_ID = Player.Id).ToList()
                    da.Remove(Application, False)
                Next
                da.SaveChanges()
            End Using
        End If
        If Save Then History.SaveChanges()
    End Sub
End Module
