''' <summary>The game's items as read from the Dat store (Sys.DStore.Item_Col, refilled by DataStore.ReloadItems).</summary>
Public Class clsItem_Col
    Inherits List(Of clsItem)
End Class
