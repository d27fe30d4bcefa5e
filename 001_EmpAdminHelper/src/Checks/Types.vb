Imports System.IO

''' <summary>Fixed names: a window-size tag and the game's folder of custom scenarios (below Game_Path).</summary>
Public Module cns
    ''' <summary>Tag under which the setup assistants remember their window size.</summary>
    Public Const SignOnly As String = "SignOnly"
    Public ReadOnly PathCustomScenario As String = Path.DirectorySeparatorChar & "Content" & Path.DirectorySeparatorChar & "Scenarios"
End Module

''' <summary>What a value dialog asks for.</summary>
Public Enum eEditValue
    Factionchange
    PlayerRole
End Enum

''' <summary>The box a player's positions span (the tracking window widens it with each reading).</summary>
Public Class clsBoundingBox
    Inherits ObservableClass

    Private m_OW_From, m_OW_To, m_Height_From, m_Height_To, m_NS_From, m_NS_To As Integer

    Public Property OW_From As Integer
        Get
            Return m_OW_From
        End Get
        Set(value As Integer)
            m_OW_From = value
            OnPropertyChanged()
        End Set
    End Property
    Public Property OW_To As Integer
        Get
            Return m_OW_To
        End Get
        Set(value As Integer)
            m_OW_To = value
            OnPropertyChanged()
        End Set
    End Property
    Public Property Height_From As Integer
        Get
            Return m_Height_From
        End Get
        Set(value As Integer)
            m_Height_From = value
            OnPropertyChanged()
        End Set
    End Property
    Public Property Height_To As Integer
        Get
            Return m_Height_To
        End Get
        Set(value As Integer)
            m_Height_To = value
            OnPropertyChanged()
        End Set
    End Property
    Public Property NS_From As Integer
        Get
            Return m_NS_From
        End Get
        Set(value As Integer)
            m_NS_From = value
            OnPropertyChanged()
        End Set
    End Property
    Public Property NS_To As Integer
        Get
            Return m_NS_To
        End Get
        Set(value As Integer)
            m_NS_To = value
            OnPropertyChanged()
        End Set
    End Property
End Class

''' <summary>Base of the entity records of the app (chat log entries, players).</summary>
Public Class clsEntity
End Class

''' <summary>What a player window opens with selected.</summary>
Public Class clsStart_Item
End Class

''' <summary>A job handed to the app's main-thread worker: its kind and the object it works on.</summary>
Public Class clsMainThreadJob
    Public Sub New(JobType As eMainThreadObjectType, JobObject As Object)
        Me.JobType = JobType
        Me.JobObject = JobObject
    End Sub

    Public ReadOnly Property JobType As eMainThreadObjectType
    Public ReadOnly Property JobObject As Object
End Class

''' <summary>Extension methods for the app's windows (none are used yet).</summary>
Public Module ObjectExtension
End Module

''' <summary>Access to the game's own data, which follows the dedicated server's yaml.</summary>
Public Class EmpyrionDataAccess_Controler
    ''' <summary>
    ''' Reads the dedicated yaml again, so DStore.Dedicated_Config holds what the file holds (after the edit window
    ''' wrote it, or dropped its changes on cancel). A file that cannot be read is logged as a warning.
    ''' </summary>
    Public Shared Sub Init()
        Dim Msg As String = ""
        If Not Sys.Sys.DStore.Reload_DedicatedYaml(Msg) Then Log.Log(Msg, Log.eTyp.Warning, "Reload_DedicatedYaml")
    End Sub
End Class
