''' <summary>
''' A cross-server warp destination: players on PF_Out are sent to PF_In of the other server.
''' RestrictedTo is empty (everyone) or a ";"-list of the Steam IDs allowed.
''' </summary>
Public Class clsCrossServer_Config
    Inherits BaseEntity

    Public Property Warp_Name As String = ""
    Public Property IsActive As Boolean
    Public Property PF_In As String = ""
    Public Property PF_Out As String = ""
    Public Property RestrictedTo As String = ""
    ''' <summary>Minimum time between two warps of this destination.</summary>
    Public Property WarpEverySeconds As Integer
    Public Property Last_Warp As DateTime
    ''' <summary>Folder the warp files of the other server arrive in.</summary>
    Public Property InPath As String = ""
    Public Property FTP_PW As String = ""

    ''' <summary>True for the stand-in returned when no destination has the name asked for.</summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return String.IsNullOrEmpty(Warp_Name)
        End Get
    End Property

    ''' <summary>Active and with both playfields set.</summary>
    Public ReadOnly Property IsReady As Boolean
        Get
            Return IsActive AndAlso Not String.IsNullOrEmpty(PF_In) AndAlso Not String.IsNullOrEmpty(PF_Out)
        End Get
    End Property
End Class

Public Class CrossServer_Config_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsCrossServer_Config)
        End Get
    End Property

    ''' <summary>The window that opened this access.</summary>
    Public Property ForeFrom As Object

    Public Shared Function GetAll_s() As List(Of clsCrossServer_Config)
        Using da As New CrossServer_Config_DataAccess
            Return da.Items(Of clsCrossServer_Config)().ToList()
        End Using
    End Function

    ''' <summary>The destination of that name (case and outer blanks ignored); an empty config when there is none.</summary>
    Public Shared Function Find_Name_s(Name As String) As clsCrossServer_Config
        Using da As New CrossServer_Config_DataAccess
            Dim Found = da.Items(Of clsCrossServer_Config)().FirstOrDefault(Function(c) String.Equals(Trim(c.Warp_Name), Trim(Name), StringComparison.OrdinalIgnoreCase))
            If Found Is Nothing Then Return New clsCrossServer_Config
            Return Found
        End Using
    End Function
End Class
