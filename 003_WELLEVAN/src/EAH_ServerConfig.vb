''' <summary>
''' Editable server options with change notices, converted to and from the YAML server config data.
''' Any property added here must also be copied in both ToServerConfig and FromServerConfig.
''' </summary>
Public Class EAH_ServerConfig
    Inherits ObservableClass

    ''' <summary>
    ''' Any UInteger is accepted; this setter checks no range.
    ''' </summary>
    Public Property Srv_Port As UInteger
        Set(value As UInteger)
            ' Each setter in this class follows the same pattern: compare with the stored value,
            ' store, then raise a notice only when the value differs. Assigning the same value
            ' twice raises one notice. The name passed to OnPropertyChanged is a plain string
            ' literal, so the compiler does not check it, and it must be edited by hand whenever
            ' the property is renamed.
            If Not _Srv_Port = value Then
                _Srv_Port = value
                MyBase.OnPropertyChanged("Srv_Port")
            End If
        End Set
        Get
            Return _Srv_Port
        End Get
    End Property
    ''' <summary>
    ''' Holds 0 until the first assignment, since the class sets no other starting value.
    ''' </summary>
    Private _Srv_Port As UInteger

    ''' <summary>
    ''' UInteger rules out negative counts, but nothing here compares this value with
    ''' Srv_ReservePlayfields or any other option.
    ''' </summary>
    Public Property Srv_MaxPlayers As UInteger
        Set(value As UInteger)
            If Not _Srv_MaxPlayers = value Then
                _Srv_MaxPlayers = value
                MyBase.OnPropertyChanged("Srv_MaxPlayers")
            End If
        End Set
        Get
            Return _Srv_MaxPlayers
        End Get
    End Property
    Private _Srv_MaxPlayers As UInteger

    ''' <summary>
    ''' Unsigned and unchecked, like the other UInteger options. Its relation to Srv_MaxPlayers is
    ''' not enforced here.
    ''' </summary>
    Public Property Srv_ReservePlayfields As UInteger
        Set(value As UInteger)
            If Not _Srv_ReservePlayfields = value Then
                _Srv_ReservePlayfields = value
                MyBase.OnPropertyChanged("Srv_ReservePlayfields")
            End If
        End Set
        Get
            Return _Srv_ReservePlayfields
        End Get
    End Property
    Private _Srv_ReservePlayfields As UInteger

    Public Property Srv_Public As Boolean
        Set(value As Boolean)
            ' A Boolean changes only between True and False, so each real toggle raises exactly
            ' one notice.
            If Not _Srv_Public = value Then
                _Srv_Public = value
                MyBase.OnPropertyChanged("Srv_Public")
            End If
        End Set
        Get
            Return _Srv_Public
        End Get
    End Property
    Private _Srv_Public As Boolean

    ''' <summary>
    ''' Stored exactly as given, with no trimming or length limit, unlike Srv_Name.
    ''' </summary>
    Public Property Srv_Password As String
        Set(value As String)
            ' The shared String.Equals compares ordinally and case-sensitively and accepts Nothing
            ' on either side. Two Nothings count as equal, Nothing and an empty string differ, and
            ' changing "Abc" to "abc" raises a notice.
            If Not System.String.Equals(_Srv_Password, value) Then
                _Srv_Password = value
                MyBase.OnPropertyChanged("Srv_Password")
            End If
        End Set
        Get
            Return _Srv_Password
        End Get
    End Property
    Private _Srv_Password As String

    Public Property Srv_Name As String
        Set(value As String)
            ' The comparison uses the raw value but the stored value is trimmed. So " abc " over a
            ' stored "abc" still raises a notice while storing the same text.
            If Not System.String.Equals(m_Srv_Name, value) Then
                ' Keeps at most 67 characters after trimming. A 70-character name loses its last 3
                ' characters, and Nothing is stored as an empty string.
                m_Srv_Name = Mid(Trim(value), 1, 67)

                ' This notice is raised even when trimming makes the stored text identical to what
                ' it was before.
                MyBase.OnPropertyChanged("Srv_Name")
            End If
        End Set
        Get
            ' Returns Nothing only while no differing value has been assigned. Assigning Nothing
            ' to a fresh instance compares equal to the Nothing already held, so the trim is
            ' skipped and Nothing stays. Any later differing assignment stores at least an empty
            ' string.
            Return m_Srv_Name
        End Get
    End Property
    Private m_Srv_Name As String

    Public Property Srv_Description As String
        Set(value As String)
            ' The comparison uses the untrimmed value, so padded input that trims to the stored
            ' text still raises a notice.
            If Not System.String.Equals(m_Srv_Description, value) Then
                ' Keeps at most 127 characters after trimming. Nothing becomes an empty string.
                m_Srv_Description = Mid(Trim(value), 1, 127)

                ' Raised after truncation, so listeners reading the property see the shortened
                ' text of at most 127 characters.
                MyBase.OnPropertyChanged("Srv_Description")
            End If
        End Set
        Get
            ' As with Srv_Name, this getter gives Nothing until a value other than Nothing has
            ' been assigned.
            Return m_Srv_Description
        End Get
    End Property
    Private m_Srv_Description As String

    ''' <summary>
    ''' Unsigned, so negative periods cannot be stored, but the setter checks no upper bound.
    ''' </summary>
    Public Property Srv_StopPeriod As UInteger
        Set(value As UInteger)
            If Not _Srv_StopPeriod = value Then
                _Srv_StopPeriod = value
                MyBase.OnPropertyChanged("Srv_StopPeriod")
            End If
        End Set
        Get
            Return _Srv_StopPeriod
        End Get
    End Property
    Private _Srv_StopPeriod As UInteger

    Public Property Srv_OfficialPw As String
        Set(value As String)
            ' Uses the same ordinal, Nothing-aware comparison as Srv_Password. The value is kept
            ' untrimmed and at full length.
            If Not System.String.Equals(_Srv_OfficialPw, value) Then
                _Srv_OfficialPw = value
                MyBase.OnPropertyChanged("Srv_OfficialPw")
            End If
        End Set
        Get
            Return _Srv_OfficialPw
        End Get
    End Property
    Private _Srv_OfficialPw As String

    ''' <summary>
    ''' Stored independently of Tel_Port and Tel_Pwd. Enabling it here does not require either of
    ''' them to be set.
    ''' </summary>
    Public Property Tel_Enabled As Boolean
        Set(value As Boolean)
            If Not _Tel_Enabled = value Then
                _Tel_Enabled = value
                MyBase.OnPropertyChanged("Tel_Enabled")
            End If
        End Set
        Get
            Return _Tel_Enabled
        End Get
    End Property
    Private _Tel_Enabled As Boolean

    Public Property Tel_Port As UInteger
        Set(value As UInteger)
            ' Unchecked like Srv_Port. Nothing here stops it from holding the same number as
            ' Srv_Port.
            If Not _Tel_Port = value Then
                _Tel_Port = value
                MyBase.OnPropertyChanged("Tel_Port")
            End If
        End Set
        Get
            Return _Tel_Port
        End Get
    End Property
    Private _Tel_Port As UInteger

    Public Property Tel_Pwd As String
        Set(value As String)
            ' Compared ordinally, so a change only in letter case raises a notice.
            If Not System.String.Equals(_Tel_Pwd, value) Then
                _Tel_Pwd = value
                MyBase.OnPropertyChanged("Tel_Pwd")
            End If
        End Set
        Get
            Return _Tel_Pwd
        End Get
    End Property
    Private _Tel_Pwd As String

    Public Property SaveDirectory As String
        Set(value As String)
            ' The path is stored as text with no check that it exists or is well formed. Nothing
            ' becomes a valid stored value.
            If Not System.String.Equals(_SaveDirectory, value) Then
                _SaveDirectory = value
                MyBase.OnPropertyChanged("SaveDirectory")
            End If
        End Set
        Get
            Return _SaveDirectory
        End Get
    End Property
    Private _SaveDirectory As String

    Public Property EACActive As Boolean
        Set(value As Boolean)
            ' Plain toggle with the shared change-then-notify pattern.
            If Not _EACActive = value Then
                _EACActive = value
                MyBase.OnPropertyChanged("EACActive")
            End If
        End Set
        Get
            Return _EACActive
        End Get
    End Property
    Private _EACActive As Boolean

    ''' <summary>
    ''' This is a signed Integer, so negative values are accepted without a check.
    ''' </summary>
    Public Property MaxAllowedSizeClass As Integer
        Set(value As Integer)
            If Not _MaxAllowedSizeClass = value Then
                _MaxAllowedSizeClass = value
                MyBase.OnPropertyChanged("MaxAllowedSizeClass")
            End If
        End Set
        Get
            Return _MaxAllowedSizeClass
        End Get
    End Property
    Private _MaxAllowedSizeClass As Integer

    Public Property AllowedBlueprints As AllowedBlueprints
        Set(value As AllowedBlueprints)
            ' Enum values are compared by their numeric value.
            If Not _AllowedBlueprints = value Then
                ' Any numeric value of the enum type can land here, including one that is not a
                ' named member, because no membership check is made.
                _AllowedBlueprints = value
                MyBase.OnPropertyChanged("AllowedBlueprints")
            End If
        End Set
        Get
            Return _AllowedBlueprints
        End Get
    End Property
    ''' <summary>
    ''' The field type is written with its namespace because the property has the same name as the
    ''' enum type.
    ''' </summary>
    Private _AllowedBlueprints As WELLEVAN.AllowedBlueprints

    Public Property HeartbeatServer As UInteger
        Set(value As UInteger)
            If Not _HeartbeatServer = value Then
                _HeartbeatServer = value
                MyBase.OnPropertyChanged("HeartbeatServer")
            End If
        End Set
        Get
            Return _HeartbeatServer
        End Get
    End Property
    Private _HeartbeatServer As UInteger

    Public Property HeartbeatClient As UInteger
        Set(value As UInteger)
            If Not _HeartbeatClient = value Then
                _HeartbeatClient = value
                MyBase.OnPropertyChanged("HeartbeatClient")
            End If
        End Set
        Get
            Return _HeartbeatClient
        End Get
    End Property
    Private _HeartbeatClient As UInteger

    ''' <summary>
    ''' A flags-style enum is compared by its whole numeric value. Any change to a single bit, such
    ''' as adding one flag to a combination, counts as a change and raises a notice.
    ''' </summary>
    Public Property LogFlags As eLogFlags
        Set(value As eLogFlags)
            If Not _LogFlags = value Then
                _LogFlags = value
                MyBase.OnPropertyChanged("LogFlags")
            End If
        End Set
        Get
            Return _LogFlags
        End Get
    End Property
    Private _LogFlags As eLogFlags

    Public Property DisableSteamFamilySharing As Boolean
        Set(value As Boolean)
            ' Plain toggle. FromServerConfig copies it directly from the data object.
            If Not _DisableSteamFamilySharing = value Then
                _DisableSteamFamilySharing = value
                MyBase.OnPropertyChanged("DisableSteamFamilySharing")
            End If
        End Set
        Get
            Return _DisableSteamFamilySharing
        End Get
    End Property
    Private _DisableSteamFamilySharing As Boolean

    ''' <summary>
    ''' Signed, with no lower bound checked. The same holds for the short-session and login count
    ''' properties below.
    ''' </summary>
    Public Property TimeoutBootingPfServer As Integer
        Set(value As Integer)
            ' The stored value is compared and kept as given, including 0 or negative numbers.
            If Not _TimeoutBootingPfServer = value Then
                _TimeoutBootingPfServer = value
                MyBase.OnPropertyChanged("TimeoutBootingPfServer")
            End If
        End Set
        Get
            Return _TimeoutBootingPfServer
        End Get
    End Property
    Private _TimeoutBootingPfServer As Integer

    Public Property ShortSessionMinutes As Integer
        Set(value As Integer)
            If Not _ShortSessionMinutes = value Then
                _ShortSessionMinutes = value
                MyBase.OnPropertyChanged("ShortSessionMinutes")
            End If
        End Set
        Get
            Return _ShortSessionMinutes
        End Get
    End Property
    Private _ShortSessionMinutes As Integer

    Public Property ShortSessionCountToLog As Integer
        Set(value As Integer)
            ' No ordering is enforced between this count and ShortSessionCountToBan. The ban count
            ' may be set below the log count.
            If Not _ShortSessionCountToLog = value Then
                _ShortSessionCountToLog = value
                MyBase.OnPropertyChanged("ShortSessionCountToLog")
            End If
        End Set
        Get
            Return _ShortSessionCountToLog
        End Get
    End Property
    Private _ShortSessionCountToLog As Integer

    Public Property ShortSessionCountToBan As Integer
        Set(value As Integer)
            If Not _ShortSessionCountToBan = value Then
                _ShortSessionCountToBan = value
                MyBase.OnPropertyChanged("ShortSessionCountToBan")
            End If
        End Set
        Get
            Return _ShortSessionCountToBan
        End Get
    End Property
    Private _ShortSessionCountToBan As Integer

    Public Property DisableClientCheatProcessing As Boolean
        Set(value As Boolean)
            ' Plain toggle with no link to EACActive or any other option in this class.
            If Not _DisableClientCheatProcessing = value Then
                _DisableClientCheatProcessing = value
                MyBase.OnPropertyChanged("DisableClientCheatProcessing")
            End If
        End Set
        Get
            Return _DisableClientCheatProcessing
        End Get
    End Property
    Private _DisableClientCheatProcessing As Boolean

    Public Property PlayerLoginParallelCount As Integer
        Set(value As Integer)
            ' Zero and negative values are stored as given, with no minimum applied.
            If Not _PlayerLoginParallelCount = value Then
                _PlayerLoginParallelCount = value
                MyBase.OnPropertyChanged("PlayerLoginParallelCount")
            End If
        End Set
        Get
            Return _PlayerLoginParallelCount
        End Get
    End Property
    Private _PlayerLoginParallelCount As Integer

    ''' <summary>
    ''' Stored as one unsplit string; no list parsing happens here.
    ''' </summary>
    Public Property PlayerLoginVipNames As String
        Set(value As String)
            If Not System.String.Equals(_PlayerLoginVipNames, value) Then
                ' Ordinal comparison, so reordering names or changing spacing within the string
                ' counts as a change.
                _PlayerLoginVipNames = value
                MyBase.OnPropertyChanged("PlayerLoginVipNames")
            End If
        End Set
        Get
            Return _PlayerLoginVipNames
        End Get
    End Property
    Private _PlayerLoginVipNames As String

    Public Property PlayerLoginFullServerQueueCount As Integer
        Set(value As Integer)
            ' Signed and unchecked like the other login counts.
            If Not _PlayerLoginFullServerQueueCount = value Then
                _PlayerLoginFullServerQueueCount = value
                MyBase.OnPropertyChanged("PlayerLoginFullServerQueueCount")
            End If
        End Set
        Get
            Return _PlayerLoginFullServerQueueCount
        End Get
    End Property
    Private _PlayerLoginFullServerQueueCount As Integer

    Public Property KickPlayerWithPing As UInteger
        Set(value As UInteger)
            ' The comparison runs before the clamp. Setting 10 when 50 is stored raises a notice
            ' even though the stored value stays 50.
            If Not m_KickPlayerWithPing = value Then
                'ensure minimum of 50
                If value < 50 Then value = 50
                ' The clamp runs only when the incoming value differs from the stored one. A fresh
                ' instance holds 0, so assigning 0 compares equal and 0 stays stored. A differing
                ' value of 30 is raised to 50, while 120 is kept.
                m_KickPlayerWithPing = value
                MyBase.OnPropertyChanged("KickPlayerWithPing")
            End If
        End Set
        Get
            ' Can return 0 or any value of 50 or more, never a value from 1 to 49.
            Return m_KickPlayerWithPing
        End Get
    End Property
    Private m_KickPlayerWithPing As UInteger


    ''' <summary>
    ''' Copies every option into a fresh data object. Values are the normalized ones: trimmed and
    ''' truncated name and description, and a ping of at least 50.
    ''' </summary>
    Public Function ToServerConfig() As DedicatedYamlData.ServerConfigData
        ' A new data object is built on every call, so repeated calls return separate objects, and
        ' changing one does not affect this instance.
        Dim result = New DedicatedYamlData.ServerConfigData()
        result.Srv_Port = Srv_Port
        result.Srv_MaxPlayers = Srv_MaxPlayers
        result.Srv_ReservePlayfields = Srv_ReservePlayfields
        result.Srv_Public = Srv_Public
        result.Srv_Password = Srv_Password
        ' Copies the already trimmed name. It is Nothing if the name was never assigned a
        ' non-Nothing value.
        result.Srv_Name = Srv_Name
        result.Srv_Description = Srv_Description
        result.Srv_StopPeriod = Srv_StopPeriod
        result.Srv_OfficialPw = Srv_OfficialPw
        result.Tel_Enabled = Tel_Enabled
        result.Tel_Port = Tel_Port
        result.Tel_Pwd = Tel_Pwd
        result.SaveDirectory = SaveDirectory
        result.EACActive = EACActive
        result.MaxAllowedSizeClass = MaxAllowedSizeClass
        ' Me makes it plain that the property is read here, not the enum type that shares its
        ' name.
        result.AllowedBlueprints = Me.AllowedBlueprints
        result.HeartbeatServer = HeartbeatServer
        result.HeartbeatClient = HeartbeatClient
        ' Copied without the explicit conversion that FromServerConfig applies when loading.
        result.LogFlags = LogFlags
        result.DisableSteamFamilySharing = DisableSteamFamilySharing
        ' Copies the stored ping as it is. That is 0 when nothing differing from 0 was ever
        ' assigned, otherwise at least 50.
        result.KickPlayerWithPing = KickPlayerWithPing
        result.TimeoutBootingPfServer = TimeoutBootingPfServer
        result.ShortSessionMinutes = ShortSessionMinutes
        result.ShortSessionCountToLog = ShortSessionCountToLog
        result.ShortSessionCountToBan = ShortSessionCountToBan
        result.DisableClientCheatProcessing = DisableClientCheatProcessing
        result.PlayerLoginParallelCount = PlayerLoginParallelCount
        result.PlayerLoginVipNames = PlayerLoginVipNames
        result.PlayerLoginFullServerQueueCount = PlayerLoginFullServerQueueCount
        Return result
    End Function

    ''' <summary>
    ''' A null input gives an instance with default values: 0, False and Nothing.
    ''' </summary>
    Public Shared Function FromServerConfig(ByVal ServerConfig As DedicatedYamlData.ServerConfigData) As WELLEVAN.EAH_ServerConfig
        ' The new instance starts with all fields at their defaults. Each assignment below goes
        ' through a setter and may raise a notice on this object before the caller receives it.
        Dim result = New WELLEVAN.EAH_ServerConfig()
        ' Loading goes through the setters, so a file value below 50 for ping, or an over-long
        ' name or description, comes back changed when saved.
        If ServerConfig IsNot Nothing Then
            result.Srv_Port = ServerConfig.Srv_Port
            result.Srv_MaxPlayers = ServerConfig.Srv_MaxPlayers
            result.Srv_ReservePlayfields = ServerConfig.Srv_ReservePlayfields
            result.Srv_Public = ServerConfig.Srv_Public
            result.Srv_Password = ServerConfig.Srv_Password
            ' A name of Nothing in the data leaves the field as Nothing, since the setter sees no
            ' change. An empty or padded name is trimmed and cut to 67 characters.
            result.Srv_Name = ServerConfig.Srv_Name
            ' Same path as the name, cut to 127 characters. A description of Nothing stays
            ' Nothing.
            result.Srv_Description = ServerConfig.Srv_Description
            result.Srv_StopPeriod = ServerConfig.Srv_StopPeriod
            result.Srv_OfficialPw = ServerConfig.Srv_OfficialPw
            result.Tel_Enabled = ServerConfig.Tel_Enabled
            result.Tel_Port = ServerConfig.Tel_Port
            result.Tel_Pwd = ServerConfig.Tel_Pwd
            result.SaveDirectory = ServerConfig.SaveDirectory
            result.EACActive = ServerConfig.EACActive
            result.MaxAllowedSizeClass = ServerConfig.MaxAllowedSizeClass
            result.AllowedBlueprints = ServerConfig.AllowedBlueprints
            result.HeartbeatServer = ServerConfig.HeartbeatServer
            result.HeartbeatClient = ServerConfig.HeartbeatClient
            ' CType converts the incoming value to eLogFlags without checking that it matches
            ' defined flags, so unknown bits are kept.
            result.LogFlags = CType(ServerConfig.LogFlags, eLogFlags)
            result.DisableSteamFamilySharing = ServerConfig.DisableSteamFamilySharing
            ' A file ping of 0 stays 0 because it equals the fresh default. A file value of 30
            ' becomes 50, and 80 stays 80.
            result.KickPlayerWithPing = ServerConfig.KickPlayerWithPing
            result.TimeoutBootingPfServer = ServerConfig.TimeoutBootingPfServer
            result.ShortSessionMinutes = ServerConfig.ShortSessionMinutes
            result.ShortSessionCountToLog = ServerConfig.ShortSessionCountToLog
            result.ShortSessionCountToBan = ServerConfig.ShortSessionCountToBan
            result.DisableClientCheatProcessing = ServerConfig.DisableClientCheatProcessing
            result.PlayerLoginParallelCount = ServerConfig.PlayerLoginParallelCount
            ' The whole string is copied as it is, and any splitting into names happens elsewhere.
            result.PlayerLoginVipNames = ServerConfig.PlayerLoginVipNames
            result.PlayerLoginFullServerQueueCount = ServerConfig.PlayerLoginFullServerQueueCount
        End If
        ' Returns a new instance even when the input was Nothing, so callers never receive Nothing
        ' from this function.
        Return result
    End Function

End Class
