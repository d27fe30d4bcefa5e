Imports System.ComponentModel
Imports Newtonsoft.Json

''' <summary>
''' One chat line: when, from whom (faction, name, sending player), the text and its translation.
''' </summary>
Public Class clsChat
    Inherits BaseEntity
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property DateT As Date
    Public Property Faction As String = ""
    Public Property Name As String = ""
    Public Property Text As String = ""
    Public Property Type As eChat_Type
    Public Property Reciever As eChatReciever

    ''' <summary>Filled on demand (tooltip); a grid showing the line is told when it changes.</summary>
    Public Property Translation As String
        Get
            Return m_Translation
        End Get
        Set(value As String)
            m_Translation = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Translation)))
        End Set
    End Property
    Private m_Translation As String = ""

    ''' <summary>The player who wrote the line; only known while the line is live, not stored.</summary>
    <JsonIgnore>
    Public Property Sender As clsPlayer

    ''' <summary>Tells a grid showing the line to read all its values again.</summary>
    Public Sub Refresh()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Empty))
    End Sub

    ''' <summary>A line the tool itself sends, dated now.</summary>
    Public Shared Function Create_ServerChat(Text As String, Reciever As eChatReciever, Name As String) As clsChat
        Return New clsChat With {.DateT = Now, .Text = Text, .Reciever = Reciever, .Name = Name, .Type = eChat_Type.Server}
    End Function
End Class

Public Class Chat_DataAccess
    Inherits BaseLogDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsChat)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsChat)
        Using da As New Chat_DataAccess
            Return da.Items(Of clsChat)().ToList()
        End Using
    End Function

    Public Overrides Function Remove_Old(Days As Integer) As Boolean
        Return Remove_Older(Of clsChat)(Function(x) x.DateT, Days)
    End Function

    Public Overrides Function Get_LatestDate() As DateTime
        Return LatestDate(Of clsChat)(Function(x) x.DateT)
    End Function

    Public Overrides Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
        Return Latest(Of clsChat)(Function(x) x.DateT, FromDate)
    End Function
End Class
