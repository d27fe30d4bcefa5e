Imports System.ComponentModel

Namespace EmpAdminHelper
''' <summary>
''' What the main window and the server console show about the chat: to whom the console's chat line goes. With
''' ChatToPlayer_EntityID 0 it goes to all; a ChatToFaction other than "" sends it to that faction;
''' ChatToPlayer_Name is the name shown for the target. For the main window also the lists its grids and its profile box
''' show, and whether the files go over FTP.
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

    ''' <summary>The players the main window's player grid shows (until the tool has started: none).</summary>
    Public ReadOnly Property Player_Col As clsPlayer_Col
        Get
            If Sys.Sys.DStore Is Nothing Then Return Nothing
            Return Sys.Sys.DStore.Player_Col
        End Get
    End Property

    ''' <summary>The online players the playfield grid shows, sorted by playfield.</summary>
    Public ReadOnly Property Playfield_Col As List(Of clsOnlinePlayer)
        Get
            If Sys.Sys.DStore Is Nothing Then Return Nothing
            Return Sys.Sys.DStore.OnlinePlayer_Col.GetSortFilter_Playfield()
        End Get
    End Property

    ''' <summary>The admin profiles of the profile box.</summary>
    Public ReadOnly Property AdminProfile_Col As clsAdminProfile_Col
        Get
            If Sys.Sys.DStore Is Nothing Then Return Nothing
            Return Sys.Sys.DStore.AdminProfile_Col
        End Get
    End Property

    ''' <summary>
    ''' True while the files go over FTP (Config.FTP_Active): the buttons that then refuse to act (restart the
    ''' server) are shown red.
    ''' </summary>
    Public ReadOnly Property FTP_Listener_Running As Boolean
        Get
            If Sys.Sys.DStore Is Nothing Then Return False
            Return Sys.Sys.DStore.Config.FTP_Active
        End Get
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
