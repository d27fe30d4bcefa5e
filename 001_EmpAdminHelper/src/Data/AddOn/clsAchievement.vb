Imports Newtonsoft.Json

''' <summary>
''' An achievement players can reach; Key is its row Id.
''' </summary>
Public Class clsAchievement
    Inherits BaseEntity

    ''' <summary>
    ''' Key only reads and writes Id, so JsonIgnore keeps this second name for the same value out of
    ''' JSON.
    ''' </summary>
    <JsonIgnore>
    Public Property Key As Long
        Get
            Return Id
        End Get
        Set(value As Long)
            Id = value
        End Set
    End Property

    Public Property Name As String
End Class

Public Class Achievement_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsAchievement)
        End Get
    End Property

    Public Shared Function GetAll_s() As List(Of clsAchievement)
        Using da As New Achievement_DataAccess
            ' ToList reads all rows before Using disposes the data access, so the returned list
            ' stays usable afterwards.
            Return da.Items(Of clsAchievement)().ToList()
        End Using
    End Function
End Class
