''' <summary>
''' Editable dedicated yaml: the server and the game section, converted to and from DedicatedYamlData.
''' </summary>
Public Class EAH_DedicatedConfig
    Inherits ObservableClass

    ''' <summary>
    ''' The setter compares references with IsNot, so it raises PropertyChanged only when a
    ''' different instance is assigned; changing members of the current section raises nothing here.
    ''' </summary>
    Public Property ServerConfig As EAH_ServerConfig
        Set(value As EAH_ServerConfig)
            If m_ServerConfig IsNot value Then
                m_ServerConfig = value
                MyBase.OnPropertyChanged("ServerConfig")
            End If
        End Set
        Get
            Return m_ServerConfig
        End Get
    End Property
    ''' <summary>
    ''' The field starts with a new section, so a freshly created instance can be converted by
    ''' ToDedicatedConfig without loading anything first.
    ''' </summary>
    Private m_ServerConfig As New EAH_ServerConfig

    Public Property GameConfig As EAH_GameConfig
        Set(value As EAH_GameConfig)
            If m_GameConfig IsNot value Then
                m_GameConfig = value
                MyBase.OnPropertyChanged("GameConfig")
            End If
        End Set
        Get
            Return m_GameConfig
        End Get
    End Property
    Private m_GameConfig As New EAH_GameConfig

    ''' <summary>
    ''' Both sections must be set (not Nothing) here, since each is converted by calling its own
    ''' converter on it.
    ''' </summary>
    Public Function ToDedicatedConfig() As DedicatedYamlData
        Dim result = New DedicatedYamlData()
        result.ServerConfig = ServerConfig.ToServerConfig()
        result.GameConfig = GameConfig.ToGameConfig()
        Return result
    End Function

    ''' <summary>
    ''' A null input gives an instance with the sections' defaults.
    ''' </summary>
    Public Shared Function FromDedicatedConfig(ByVal DedicatedConfig As DedicatedYamlData) As EAH_DedicatedConfig
        Dim result = New EAH_DedicatedConfig()
        If DedicatedConfig IsNot Nothing Then
            ' Going through the properties raises PropertyChanged, but no listener can be attached
            ' yet to this just-created instance.
            result.ServerConfig = EAH_ServerConfig.FromServerConfig(DedicatedConfig.ServerConfig)
            result.GameConfig = EAH_GameConfig.FromGameConfig(DedicatedConfig.GameConfig)
        End If
        Return result
    End Function

End Class
