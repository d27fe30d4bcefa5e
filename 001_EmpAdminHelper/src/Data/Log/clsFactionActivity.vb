''' <summary>
''' A change of one of a faction's values (e.g. its bank): the value before and after.
''' </summary>
Public Class clsFactionActivity
    Inherits BaseEntity

    ''' <summary>
    ''' The time each change was logged; GetID_s orders by it and the three overrides below pass it
    ''' as their date selector.
    ''' </summary>
    Public Property DateT As Date
    Public Property Faction_ID As Integer
    Public Property Activity As eFactionActivityType
    ''' <summary>
    ''' Before and After start as empty strings, so a row whose caller sets neither still carries
    ''' text, not Nothing.
    ''' </summary>
    Public Property Before As String = ""
    Public Property After As String = ""
End Class

''' <summary>
''' Derives from the statistics base (BaseStatDataAccess), not the log base that the chat-bot and
''' intruder entries use.
''' </summary>
Public Class FactionActivity_DataAccess
    Inherits BaseStatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsFactionActivity)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsFactionActivity)
        Using da As New FactionActivity_DataAccess
            Return da.Items(Of clsFactionActivity)().ToList()
        End Using
    End Function

    ''' <summary>The activities of one faction, oldest first.</summary>
    Public Shared Function GetID_s(Faction_ID As Integer) As List(Of clsFactionActivity)
        Using da As New FactionActivity_DataAccess
            ' Faction 0 is not special here: it returns the rows stored with faction 0, oldest
            ' first.
            Return da.Items(Of clsFactionActivity)().Where(Function(x) x.Faction_ID = Faction_ID).OrderBy(Function(x) x.DateT).ToList()
        End Using
    End Function

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsFactionActivity)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsFactionActivity)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsFactionActivity)(Function(x) x.DateT, FromDate)
    End Function
End Class
