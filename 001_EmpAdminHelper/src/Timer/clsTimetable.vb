Imports System.Globalization
Imports Newtonsoft.Json

''' <summary>
''' One entry of the timetable (Sys.DStore.Timetable_Col, rows of the Dat store): what it does (Action and its
''' parameters) and when (Wiederholung and DurchführungsZeit). A server stop or restart carries SubActions, which
''' run while the server is down (the wipes just before the stop). EAH_Timer carries an entry out once each time it is due.
''' When it is due, by Wiederholung:
''' - One_Minute … One_Day: every interval, counted from DurchführungsZeit (a date and time, or a time of day;
'''   empty counts from midnight). Example: Five_Minutes from "10:02" runs at 10:07, 10:12, …
''' - Daily_At: each day at the time of day; Every_Monday … Every_Sunday: on that weekday at the time of day.
''' - Monthly: each month on the day and at the time of DurchführungsZeit; a month without that day (31) runs
'''   on its last day.
''' - Specific_Time: once, at the date and time.
''' </summary>
Public Class clsTimetable
    Inherits BaseEntity

    ''' <summary>The form DurchführungsZeit is written in from a date.</summary>
    Friend Const TimeFormat As String = "yyyy-MM-dd HH:mm:ss"

    ''' <summary>A new row of the timetable window: inactive until it is switched on, daily.</summary>
    Public Sub New()
    End Sub

    ''' <summary>An active entry due at Zeit (for a repetition: the time of day, or the start the interval counts from).</summary>
    Public Sub New(Wiederholung As eTimetable_Wiederholung, Action As eTimetableAction, Parameter As String, Zeit As Date,
                   Parameter2 As String, Chat_Color As String, SubActions As List(Of clsTimetable_SubAction))
        Active = True
        Me.Wiederholung = Wiederholung
        Me.Action = Action
        Me.Parameter = Parameter
        DurchführungsZeit = Zeit.ToString(TimeFormat, CultureInfo.InvariantCulture)
        Me.Parameter2 = Parameter2
        Me.Chat_Color = Chat_Color
        If SubActions IsNot Nothing Then Me.SubActions = SubActions
    End Sub

    Public Property Active As Boolean
    Public Property Action As eTimetableAction

    ''' <summary>Action as the timetable window shows and sets it (the same number in the window's list of actions).</summary>
    <JsonIgnore>
    Public Property VisibleAction As eVisibleMainTimetableAction
        Get
            Return CType(Action, eVisibleMainTimetableAction)
        End Get
        Set(value As eVisibleMainTimetableAction)
            Action = CType(value, eTimetableAction)
        End Set
    End Property

    Public Property Wiederholung As eTimetable_Wiederholung = eTimetable_Wiederholung.Täglich
    ''' <summary>The time as typed or written from a date (TimeFormat); see the class for its meaning per Wiederholung.</summary>
    Public Property DurchführungsZeit As String = ""
    ''' <summary>The action's text: the chat line, the playfields of a wipe, the program of Run_Shell, …</summary>
    Public Property Parameter As String = ""
    Public Property Parameter2 As String = ""
    ''' <summary>The chat line's priority (an eIngameMessagePrio name or number), which gives its colour in the game.</summary>
    Public Property Chat_Color As String = ""
    ''' <summary>Run in order after a stop or restart has taken the server down.</summary>
    Public Property SubActions As New List(Of clsTimetable_SubAction)

    ''' <summary>The next time the entry is due (now or later); for a Specific_Time entry its time even when past.</summary>
    Public ReadOnly Property NextRun As Date
        Get
            Return NextRunAfter(Now)
        End Get
    End Property

    ''' <summary>NextRun plus 5 minutes as text: a scheduled stop or restart warns the players for 5 minutes first.</summary>
    Public ReadOnly Property Durchführung_Um_Str_Plus5Minutes As String
        Get
            Return NextRun.AddMinutes(EAH_Timer.Countdown_Auto_Minutes).ToString("g")
        End Get
    End Property

    ''' <summary>
    ''' The first time after After the entry is due; a Specific_Time entry gives its time whatever After is, and
    ''' Date.MinValue when its time cannot be read.
    ''' </summary>
    Friend Function NextRunAfter(After As Date) As Date
        Dim Zeit As Date
        Dim HasZeit = Date.TryParse(DurchführungsZeit, CultureInfo.CurrentCulture, DateTimeStyles.None, Zeit) OrElse
                      Date.TryParse(DurchführungsZeit, CultureInfo.InvariantCulture, DateTimeStyles.None, Zeit)
        If Not HasZeit Then Zeit = Date.Today
        Dim TimeOfDay = Zeit.TimeOfDay

        Dim Minutes = IntervalMinutes(Wiederholung)
        If Minutes > 0 Then
            Dim Length = TimeSpan.FromMinutes(Minutes).Ticks
            Dim Distance = (After - Zeit).Ticks
            Dim Steps = Distance \ Length
            If Distance < 0 AndAlso Distance Mod Length <> 0 Then Steps -= 1
            Return Zeit.AddTicks((Steps + 1) * Length)
        End If

        Select Case Wiederholung
            Case eTimetable_Wiederholung.Daily_At
                Dim Candidate = After.Date + TimeOfDay
                Return If(Candidate > After, Candidate, Candidate.AddDays(1))

            Case eTimetable_Wiederholung.Every_Monday To eTimetable_Wiederholung.Every_Sunday
                Dim Day As DayOfWeek = CType((Wiederholung - eTimetable_Wiederholung.Every_Monday + 1) Mod 7, DayOfWeek)
                Dim Candidate = After.Date + TimeOfDay
                Do While Candidate.DayOfWeek <> Day OrElse Candidate <= After
                    Candidate = Candidate.AddDays(1)
                Loop
                Return Candidate

            Case eTimetable_Wiederholung.Monthly
                Dim FirstOfMonth = New Date(After.Year, After.Month, 1)
                Do
                    Dim Candidate = FirstOfMonth.AddDays(Math.Min(Zeit.Day, Date.DaysInMonth(FirstOfMonth.Year, FirstOfMonth.Month)) - 1) + TimeOfDay
                    If Candidate > After Then Return Candidate
                    FirstOfMonth = FirstOfMonth.AddMonths(1)
                Loop

            Case eTimetable_Wiederholung.Specific_Time
                Return If(HasZeit, Zeit, Date.MinValue)

            Case Else
                Return Date.MinValue
        End Select
    End Function

    ''' <summary>The length of an interval repetition in minutes; 0 for the others.</summary>
    Private Shared Function IntervalMinutes(Wiederholung As eTimetable_Wiederholung) As Integer
        Select Case Wiederholung
            Case eTimetable_Wiederholung.One_Minute : Return 1
            Case eTimetable_Wiederholung.Two_Minutes : Return 2
            Case eTimetable_Wiederholung.Three_Minutes : Return 3
            Case eTimetable_Wiederholung.Five_Minutes : Return 5
            Case eTimetable_Wiederholung.Ten_Minutes : Return 10
            Case eTimetable_Wiederholung.Fifteen_Minutes : Return 15
            Case eTimetable_Wiederholung.Twenty_Minutes : Return 20
            Case eTimetable_Wiederholung.Thirty_Minutes : Return 30
            Case eTimetable_Wiederholung.FourtyFive_Minutes : Return 45
            Case eTimetable_Wiederholung.One_Hours : Return 60
            Case eTimetable_Wiederholung.Two_Hours : Return 120
            Case eTimetable_Wiederholung.Three_Hours : Return 180
            Case eTimetable_Wiederholung.Six_Hours : Return 360
            Case eTimetable_Wiederholung.Twelve_Hours : Return 720
            Case eTimetable_Wiederholung.One_Day : Return 1440
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>True for the actions that take the server down and then run the SubActions.</summary>
    Friend Shared Function RunsSubActions(Action As eTimetableAction) As Boolean
        Select Case Action
            Case eTimetableAction.ServerStop_Auto, eTimetableAction.ServerRestart_Auto, eTimetableAction.ServerStopInX,
                 eTimetableAction.ServerStopSubActions_Direct, eTimetableAction.ServerRestartSubActions_Direct
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class

''' <summary>One step a server stop or restart entry runs while the server is down, a wipe just before the stop (clsTimetable.SubActions).</summary>
Public Class clsTimetable_SubAction
    Public Property Active As Boolean
    Public Property Action As eTimetableAction

    ''' <summary>Action as the timetable window shows and sets it (the same number in the window's list of sub-actions).</summary>
    <JsonIgnore>
    Public Property VisibleAction As eVisibleSubTimetableAction
        Get
            Return CType(Action, eVisibleSubTimetableAction)
        End Get
        Set(value As eVisibleSubTimetableAction)
            Action = CType(value, eTimetableAction)
        End Set
    End Property

    Public Property Parameter As String = ""
    Public Property Parameter2 As String = ""
End Class

''' <summary>
''' The timetable (Sys.DStore.Timetable_Col). The timer reads and changes it on its own thread under a lock on the
''' list, and Add takes that lock too; the windows detach their grids between TimetableChange_Start and _End.
''' </summary>
Public Class clsTimetable_Col
    Inherits List(Of clsTimetable)

    Public Shadows Sub Add(Job As clsTimetable)
        SyncLock Me
            MyBase.Add(Job)
        End SyncLock
    End Sub

    ''' <summary>A copy of the entries, taken under the lock.</summary>
    Friend Function Snapshot() As List(Of clsTimetable)
        SyncLock Me
            Return New List(Of clsTimetable)(Me)
        End SyncLock
    End Function

    ''' <summary>
    ''' The active wipes still to come: wipe entries, and the active wipe steps of stop and restart entries, each
    ''' as an entry of its own with its step's action and parameters and its entry's time.
    ''' </summary>
    Public Function GetNextWipes() As List(Of clsTimetable)
        Dim Wipes As New List(Of clsTimetable)
        For Each Job In Snapshot().Where(Function(x) x.Active)
            If IsWipe(Job.Action) Then Wipes.Add(Job)
            If clsTimetable.RunsSubActions(Job.Action) Then
                For Each SubAction In Job.SubActions.Where(Function(x) x.Active AndAlso IsWipe(x.Action))
                    Wipes.Add(New clsTimetable With {.Active = True, .Wiederholung = Job.Wiederholung, .DurchführungsZeit = Job.DurchführungsZeit,
                                                     .Action = SubAction.Action, .Parameter = SubAction.Parameter, .Parameter2 = SubAction.Parameter2})
                Next
            End If
        Next
        Dim Limit = Now
        Return Wipes.Where(Function(x) x.NextRun >= Limit).ToList()
    End Function

    ''' <summary>The active server restarts still to come.</summary>
    Public Function GetNextRestarts() As List(Of clsTimetable)
        Dim Limit = Now
        Return Snapshot().Where(Function(x) x.Active AndAlso x.NextRun >= Limit AndAlso
                                    (x.Action = eTimetableAction.ServerRestart_Auto OrElse x.Action = eTimetableAction.ServerRestart_Direct OrElse
                                     x.Action = eTimetableAction.ServerRestartSubActions_Direct)).ToList()
    End Function

    Friend Shared Function IsWipe(Action As eTimetableAction) As Boolean
        Select Case Action
            Case eTimetableAction.Wipe_Deposit, eTimetableAction.Wipe_Ground, eTimetableAction.Wipe_POI,
                 eTimetableAction.Wipe_PlayerStructures, eTimetableAction.Wipe_All, eTimetableAction.WipeEmptyPlayfield
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class
