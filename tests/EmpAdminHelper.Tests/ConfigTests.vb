Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports EmpAdminHelper
Imports Newtonsoft.Json
Imports Xunit

''' <summary>clsConfig's load and save through the Settings rows, its secrets and its sync flags.</summary>
<Collection("Store")>
Public Class ConfigTests
    Inherits TempStore

    ''' <summary>
    ''' Key handed to clsCrypto.Decode, together with RIJNDAEL and 10, to turn a stored secret back
    ''' into text. The secret checks pass only when clsConfig.Save encodes with the same key and
    ''' settings.
    ''' </summary>
    Private Const Key As String = "<SERVER_KEY>"

    ''' <summary>
    ''' Opens a new Setting_DataAccess for each call, so the rows show what has been saved and not
    ''' what some other instance still holds.
    ''' </summary>
    Private Shared Function Rows() As List(Of clsSetting)
        Using da As New Setting_DataAccess
            Return da.GetAll.Cast(Of clsSetting)().ToList()
        End Using
    End Function

    ''' <summary>
    ''' Takes names and values in turns: ("A", "1", "B", "2") adds the rows A=1 and B=2, so the
    ''' count must be even. All rows are committed by the single SaveChanges after the loop.
    ''' </summary>
    Private Shared Sub AddRows(ParamArray NameValue() As String)
        Using da As New Setting_DataAccess
            For i = 0 To NameValue.Length - 1 Step 2
                da.Add(New clsSetting With {.Name = NameValue(i), .Value = NameValue(i + 1)})
            Next
            da.SaveChanges()
        End Using
    End Sub

    ''' <summary>The settings: writable and stored.</summary>
    Private Shared Function Settings() As IEnumerable(Of PropertyInfo)
        ' A setting is a writable property of clsConfig other than Id and without JsonIgnore. Both
        ' round-trip tests walk exactly this list.
        Return GetType(clsConfig).GetProperties().Where(Function(p) p.CanWrite AndAlso p.Name <> "Id" AndAlso
            p.GetCustomAttribute(Of JsonIgnoreAttribute)() Is Nothing)
    End Function

    ''' <summary>
    ''' Picks a value that differs from a new clsConfig's default for each property type. A string
    ''' gets an umlaut and a comma to test encoding and separators. A date gets milliseconds plus
    ''' one tick to test full precision. An enum gets its highest member. Color is matched by type
    ''' name and built through the WPF ColorConverter. Any other type gets 76 through
    ''' Convert.ChangeType, which suits the numeric types.
    ''' </summary>
    Private Shared Function Sample(T As Type, Name As String) As Object
        If T Is GetType(String) Then Return Name & " ä,1"
        If T Is GetType(Boolean) Then Return True
        If T Is GetType(Date) Then Return New Date(2021, 2, 3, 4, 5, 6, 789).AddTicks(1)
        If T.IsEnum Then Return [Enum].GetValues(T).Cast(Of Object)().Max()
        If T Is GetType(Decimal) Then Return 1250.5D
        If T.Name = "Color" Then Return System.Windows.Media.ColorConverter.ConvertFromString("#FF102030")
        Return Convert.ChangeType(76, T)
    End Function

    <Fact>
    Public Sub Every_Key_Saved_And_Loaded_Back()
        ' With no rows at all, Load still returns a config, and its Sync_Type is None.
        Assert.Equal(eSyncType.None, clsConfig.Load().Sync_Type)
        Assert.Empty(Rows())

        Dim Config As New clsConfig
        For Each p In Settings()
            p.SetValue(Config, Sample(p.PropertyType, p.Name))
        Next
        ' The loop set every Boolean to True, so the flag is cleared again here to make Sync_PW go
        ' through the encoded path.
        Config.Use_Plain_Sync_PW = False
        Config.Save()
        ' Save is called a second time so the count also covers a Save over existing rows, which
        ' must update them and add no duplicates.
        Config.Save()
        Assert.Equal(325, Rows().Count)

        Dim Loaded = clsConfig.Load()
        For Each p In Settings()
            ' Object.Equals compares the boxed values, so dates, decimals and colors match by
            ' value. p.Name is the message that names a failing property.
            Assert.True(Equals(p.GetValue(Config), p.GetValue(Loaded)), p.Name)
        Next
    End Sub

    <Fact>
    Public Sub Secrets_Stored_Encoded_Sync_PW_Plain_On_Flag()
        Dim Config As New clsConfig With {.Telnet_PW = "tel", .FTP_PW = "ftp", .Discord_Token = "disc", .Sync_PW = "sync"}
        Config.Save()
        Dim Stored = Rows().ToDictionary(Function(x) x.Name, Function(x) x.Value)
        Dim Crypto As New clsCrypto
        For Each Name In {"Telnet_PW", "FTP_PW", "Discord_Token", "Sync_PW"}
            ' The stored value must differ from the plain text and must decode back to it. This
            ' holds for each of the four secrets.
            Assert.NotEqual(CallByName(Config, Name, CallType.Get), Stored(Name))
            Assert.Equal(CallByName(Config, Name, CallType.Get), Crypto.Decode(Stored(Name), Key, clsCrypto.ALGO.RIJNDAEL, 10))
        Next

        ' With the flag on, a new Save stores Sync_PW as plain text, and Load reads it back
        ' without decoding.
        Config.Use_Plain_Sync_PW = True
        Config.Save()
        Assert.Equal("sync", Rows().Single(Function(x) x.Name = "Sync_PW").Value)
        Assert.Equal("sync", clsConfig.Load().Sync_PW)
    End Sub

    <Fact>
    Public Sub Use_Plain_Sync_PW_Applies_Before_Sync_PW_And_Bad_Secrets_Load_Empty()
        ' Sync_PW is added before the flag, yet it loads as "plain", so Load applies
        ' Use_Plain_Sync_PW before it reads Sync_PW, whatever the row order. A Telnet_PW that
        ' cannot be decoded loads as "" rather than as its raw text or as an error.
        AddRows("Sync_PW", "plain", "Use_Plain_Sync_PW", "True", "Telnet_PW", "not encoded")
        Dim Loaded = clsConfig.Load()
        Assert.Equal("plain", Loaded.Sync_PW)
        Assert.Equal("", Loaded.Telnet_PW)
    End Sub

    <Fact>
    Public Sub Unknown_Keys_Ignored_And_Kept()
        AddRows("Server_IP", "127.0.0.1", "server_ip", "1.2.3.4", "Gone_Setting", "x", "ItemCheckExclusions", "12; 7,x")
        Dim Loaded = clsConfig.Load()
        Assert.Equal("127.0.0.1", Loaded.Server_IP)
        Assert.Equal({12, 7}, Loaded.ItemCheckExclusion_Items)
        Loaded.Save()
        Assert.Equal("x", Rows().Single(Function(r) r.Name = "Gone_Setting").Value)
    End Sub

    <Fact>
    Public Sub Limits_Stored_And_Read_Invariant()
        ' The thread culture is kept here and put back in Finally, so later tests on this thread
        ' are not affected.
        Dim Culture = Thread.CurrentThread.CurrentCulture
        ' de-DE writes the decimal separator as a comma, so formatting by the current culture
        ' would store "0,5" instead of "0.5".
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim Config As New clsConfig With {.MaxPlayerCvPVP = 0.5D}
            Config.Save()
            Assert.Equal("0.5", Rows().Single(Function(r) r.Name = "MaxPlayerCvPVP").Value)
            ' Values are parsed with the invariant culture. "1,250.5" gives 1250.5 with a
            ' thousands comma, and "12,5" gives 125 because the comma only groups digits.
            ' MaxPlayerSvPVE has the rows "4" and "abc", and it loads as 4, so the unparsable row
            ' does not replace it.
            AddRows("MaxFactionHvPVE", "1,250.5", "MaxFactionSvPVE", "12,5", "MaxPlayerSvPVE", "4", "MaxPlayerSvPVE", "abc")
            Dim Loaded = clsConfig.Load()
            Assert.Equal(0.5D, Loaded.MaxPlayerCvPVP)
            Assert.Equal(1250.5D, Loaded.MaxFactionHvPVE)
            Assert.Equal(125D, Loaded.MaxFactionSvPVE)
            Assert.Equal(4D, Loaded.MaxPlayerSvPVE)
        Finally
            Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub

    ''' <summary>
    ''' None_Active sets no role. eLocal makes a master. Is_Client makes a remote slave. Off with
    ''' FTP sets only the FTP-or-remote flag. With Read_Only rights, only a slave fails the
    ''' administrator check, and raising the level to Administrator passes it in every row.
    ''' </summary>
    <Theory>
    <InlineData(eSyncType.None_Active, False, False, False, False)>
    <InlineData(eSyncType.eLocal, False, True, False, False)>
    <InlineData(eSyncType.Is_Client, False, False, True, True)>
    <InlineData(eSyncType.Off, True, False, False, False)>
    Public Sub Sync_Flags(Typ As eSyncType, Ftp As Boolean, Master As Boolean, Slave As Boolean, Remote As Boolean)
        Dim Config As New clsConfig With {.Sync_Type = Typ, .FTP_Active = Ftp, .GrantedAccessLevel = eSlaveRights.Read_Only}
        Assert.Equal(Master, Config.Is_Master_Tool)
        Assert.Equal(Slave, Config.Is_Slave_Tool)
        Assert.Equal(Remote, Config.Is_Remote_Slave_Tool)
        Assert.Equal(Ftp OrElse Remote, Config.Is_FTP_Or_Remote_Slave_Tool)
        Assert.Equal(Not Slave, Config.ClientIsAtLeast_Administrator)
        Config.GrantedAccessLevel = eSlaveRights.Administrator
        Assert.True(Config.ClientIsAtLeast_Administrator)
    End Sub
End Class

