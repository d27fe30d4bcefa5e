Imports System.ComponentModel

Namespace EmpAdminHelper
''' <summary>
''' What the main window and the server console show about the chat: to whom the console's chat line goes. With
''' ChatToPlayer_EntityID 0 it goes to all; a ChatToFaction other than "" sends it to that faction;
''' ChatToPlayer_Name is the name shown for the target.
''' </summary>
Public Class clsMainWindowDataContext
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private m_ChatToPlayer_EntityID As Integer = 0
    Private m_ChatToPlayer_Name As String = ""
    Private m_ChatToFaction As String = ""

    ''' <summary>The entity id (Private_ID) of the player the chat goes to; 0 for all.</summary>
    Public Property ChatToPlayer_EntityID As Integer
        Get
            Return m_ChatToPlayer_EntityID
        End Get
        Set(value As Integer)
            m_ChatToPlayer_EntityID = value
            OnPropertyChanged(NameOf(ChatToPlayer_EntityID))
        End Set
    End Property

    Public Property ChatToPlayer_Name As String
        Get
            Return m_ChatToPlayer_Name
        End Get
        Set(value As String)
            m_ChatToPlayer_Name = value
            OnPropertyChanged(NameOf(ChatToPlayer_Name))
        End Set
    End Property

    ''' <summary>The faction abbreviation the chat goes to; "" when it does not go to a faction.</summary>
    Public Property ChatToFaction As String
        Get
            Return m_ChatToFaction
        End Get
        Set(value As String)
            m_ChatToFaction = value
            OnPropertyChanged(NameOf(ChatToFaction))
        End Set
    End Property

    ''' <summary>Tells every binding to read its value again (after the settings or the data changed).</summary>
    Public Sub Refresh()
        OnPropertyChanged(String.Empty)
    End Sub

    Private Sub OnPropertyChanged(Name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Name))
    End Sub
End Class
End Namespace
