''' <summary>
''' A job kept for a player or structure and run when the player comes online.
''' Entity_ID is a player's Steam ID (above Integer.MaxValue), otherwise a structure or player entity id.
''' </summary>
Public Class clsOffline_Job
    Inherits BaseEntity

    Public Sub New()
    End Sub

    Public Sub New(Entity_ID As Long, Entity_Name As String, Action As eOffline_Job_Action, Text As String, Delay_Seconds As Integer, Description As String, Parameter_ID As Integer)
        Me.Entity_ID = Entity_ID
        Me.Entity_Name = Entity_Name
        Me.Action = Action
        Me.Text = Text
        Me.Delay_Seconds = Delay_Seconds
        Me.Description = Description
        Me.Parameter_ID = Parameter_ID
    End Sub

    Public Property Entity_ID As Long
    Public Property Entity_Name As String
    Public Property Action As eOffline_Job_Action
    ''' <summary>The job's text, e.g. the message sent to the player.</summary>
    Public Property Text As String
    Public Property Delay_Seconds As Integer
    Public Property Description As String
    ''' <summary>The id the job's parameters were added under.</summary>
    Public Property Parameter_ID As Integer
End Class

Public Class Offline_Job_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsOffline_Job)
        End Get
    End Property

    ''' <summary>Stores a new job.</summary>
    Public Shared Function Add_s(Job As clsOffline_Job) As Boolean
        Using da As New Offline_Job_DataAccess
            da.Add(Job, True)
            Return True
        End Using
    End Function
End Class
