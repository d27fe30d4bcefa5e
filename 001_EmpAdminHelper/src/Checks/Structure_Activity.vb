Namespace Structure_Activity
    ''' <summary>The structure activity log (Stat store): what was done to a structure, by whom, when.</summary>
    Public Module Structure_Activity

        ''' <summary>
        ''' Writes an activity of the structure ID, dated now. Player_ID and Faction_ID name who caused it (0 when the
        ''' admin did it through the tool). Written only while Activate_Structure_ActivityLog is on, unless Force.
        ''' A failure is logged, never thrown, so the action being logged goes on.
        ''' </summary>
        Public Sub AddStructureActivity(ID As Long, Activity As eStructureActivityType, Text As String,
                                        Optional Player_ID As Integer = 0, Optional Faction_ID As Integer = 0, Optional Force As Boolean = False)
            Try
                If Not Force AndAlso Not Sys.Sys.DStore.Config.Activate_Structure_ActivityLog Then Exit Sub
                Using da As New StructureActivity_DataAccess
                    da.Add(New clsStructureActivity With {.ID = ID, .DateT = Now, .Activity = Activity, .Text = Text,
                                                          .Player_ID = Player_ID, .Faction_ID = Faction_ID}, True)
                End Using
            Catch ex As Exception
                Log.Log_Exception(ex, "AddStructureActivity", "")
            End Try
        End Sub
    End Module
End Namespace

Partial Public Class clsStructureActivity
    ''' <summary>Entity id of the player who caused the activity; 0 for the admin.</summary>
    Public Property Player_ID As Integer
    ''' <summary>Faction of the player who caused the activity; 0 for none.</summary>
    Public Property Faction_ID As Integer
End Class
