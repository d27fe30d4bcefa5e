''' <summary>A list of structures (the dev-log window collects the marked ones in it).</summary>
Public Class clsStructure_Col
    Inherits List(Of clsStructure)
End Class

''' <summary>An item to put into a player's inventory: which item and how many.</summary>
Public Class clsItem_Fillup
    Public Sub New(Item_ID As Integer, Menge As Integer)
        Me.Item_ID = Item_ID
        Me.Menge = Menge
    End Sub

    Public Property Item_ID As Integer
    Public Property Menge As Integer
End Class

''' <summary>The items to put into a player's inventory (Player_Edit.BuyItem).</summary>
Public Class clsItem_Fillup_Col
    Inherits List(Of clsItem_Fillup)
End Class

''' <summary>The blocks of one structure as the server counted them: block id and count.</summary>
Public Class clsStructure_BlockStatistics
    ''' <summary>The structure's id.</summary>
    Public Property ID As Long
    Public Property Blocks As New Dictionary(Of Integer, Integer)
End Class

''' <summary>The block counts the server sent (Sys.DStore.Structure_BlockStatistics_Col), one entry per structure asked for.</summary>
Public Class clsStructure_BlockStatistics_Col
    Inherits List(Of clsStructure_BlockStatistics)

    ''' <summary>The latest counts of the structure ID, or an empty entry (not added to the list).</summary>
    Public Function Find(ID As Long) As clsStructure_BlockStatistics
        Return If(Me.LastOrDefault(Function(x) x.ID = ID), New clsStructure_BlockStatistics With {.ID = ID})
    End Function
End Class
