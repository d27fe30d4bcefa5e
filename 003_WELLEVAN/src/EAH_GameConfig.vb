''' <summary>
''' Holds a game's settings as bindable properties and converts them to and from the
''' DedicatedYamlData.GameConfigData record. Each setter stores the value and raises a change
''' notification only when the new value differs from the stored one, so repeated assignments of the
''' same value stay silent. ToGameConfig copies the six settings into a new data object, and
''' FromGameConfig builds a new instance from one. Passing Nothing to FromGameConfig yields an
''' instance with default values: Nothing strings, Seed 0 and the Mode enum's zero value.
''' </summary>
Public Class EAH_GameConfig
    Inherits ObservableClass

    Public Property GameName As String
        Set(value As String)
            ' The shared String.Equals accepts Nothing on either side, so Nothing and "" count as
            ' different values and switching between them raises a notification.
            If Not System.String.Equals(m_GameName, value) Then
                m_GameName = value
                MyBase.OnPropertyChanged("GameName")
            End If
        End Set
        Get
            Return m_GameName
        End Get
    End Property
    Private m_GameName As String

    Public Property Seed As UInteger
        Set(value As UInteger)
            ' Plain numeric comparison: assigning the current seed again raises nothing.
            If Not m_Seed = value Then
                m_Seed = value
                MyBase.OnPropertyChanged("Seed")
            End If
        End Set
        Get
            Return m_Seed
        End Get
    End Property
    Private m_Seed As UInteger

    Public Property Mode As GameModeId
        Set(value As GameModeId)
            If Not m_Mode = value Then
                m_Mode = value
                MyBase.OnPropertyChanged("Mode")
            End If
        End Set
        Get
            Return m_Mode
        End Get
    End Property
    Private m_Mode As GameModeId

    Public Property CustomScenario As String
        Set(value As String)
            If Not System.String.Equals(m_CustomScenario, value) Then
                m_CustomScenario = value
                MyBase.OnPropertyChanged("CustomScenario")
            End If
        End Set
        Get
            Return m_CustomScenario
        End Get
    End Property
    Private m_CustomScenario As String

    Public Property ScenarioPath As String
        Set(value As String)
            If Not System.String.Equals(m_ScenarioPath, value) Then
                m_ScenarioPath = value
                MyBase.OnPropertyChanged("ScenarioPath")
            End If
        End Set
        Get
            Return m_ScenarioPath
        End Get
    End Property
    Private m_ScenarioPath As String

    Public Property InitialGameWorld As String
        Set(value As String)
            If Not System.String.Equals(m_InitialGameWorld, value) Then
                m_InitialGameWorld = value
                MyBase.OnPropertyChanged("InitialGameWorld")
            End If
        End Set
        Get
            Return m_InitialGameWorld
        End Get
    End Property
    Private m_InitialGameWorld As String

    ''' <summary>
    ''' Builds a new data object on each call, so later edits to the data object do not flow back
    ''' into this instance.
    ''' </summary>
    Public Function ToGameConfig() As DedicatedYamlData.GameConfigData
        Dim returnValue = New DedicatedYamlData.GameConfigData()

        returnValue.GameName = GameName
        returnValue.Seed = Seed
        returnValue.Mode = Mode
        returnValue.CustomScenario = CustomScenario
        returnValue.ScenarioPath = ScenarioPath
        returnValue.InitialGameWorld = InitialGameWorld

        Return returnValue
    End Function

    ''' <summary>
    ''' Maps the off value to zero and passes any other value through: with OffVal 3, Value 3 gives
    ''' 0 and Value 2 gives 2.
    ''' </summary>
    Private Function EnumValueOrOff(Value As Integer, OffVal As Integer) As Integer
        If Value = OffVal Then
            Return 0
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' The setters run on a fresh local instance, so the change notifications they raise have no
    ''' subscribers yet.
    ''' </summary>
    Public Shared Function FromGameConfig(ByVal GameConfig As DedicatedYamlData.GameConfigData) As EAH_GameConfig
        Dim result = New EAH_GameConfig()
        If GameConfig IsNot Nothing Then
            result.GameName = GameConfig.GameName
            result.Seed = GameConfig.Seed
            result.Mode = GameConfig.Mode
            result.CustomScenario = GameConfig.CustomScenario
            result.ScenarioPath = GameConfig.ScenarioPath
            result.InitialGameWorld = GameConfig.InitialGameWorld
        End If
        Return result
    End Function

End Class
