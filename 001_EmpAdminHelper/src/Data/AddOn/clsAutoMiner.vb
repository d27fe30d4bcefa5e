''' <summary>
''' An autominer: Owner_ID is the owner's Steam ID (0 = no owner), Mining_Item the id of the item it mines.
''' </summary>
Public Class clsAutoMiner
    Inherits BaseEntity

    Public Property Owner_ID As Long
    Public Property Owner_Name As String
    Public Property Mining_Item As Integer
End Class

Public Class Autominer_DataAccess
    Inherits BaseAddOnDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsAutoMiner)
        End Get
    End Property

    ''' <summary>The autominers of one owner.</summary>
    Public Function GetPlayer(SteamID As Long) As List(Of clsAutoMiner)
        Return Items(Of clsAutoMiner)().Where(Function(a) a.Owner_ID = SteamID).ToList()
    End Function
End Class
