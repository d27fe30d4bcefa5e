Imports System.Xml.Linq

''' <summary>
''' One slot of a player's inventory: which item (Item_ID, 0 = empty), how many, its ammo and durability, and the slot
''' number (Platz, counted from 1: the toolbar first, then the bag).
''' </summary>
Public Class clsInventar
    Inherits ObservableClass

    ''' <summary>The element name of ToXML / FromXML.</summary>
    Public Const XmlName As String = "Item"

    Public Property Item_ID As Integer
    Public Property Menge As Integer
    Public Property Ammo As Integer
    Public Property Haltbarkeit As Integer
    Public Property Platz As Integer

    ''' <summary>The item of Sys.DStore.Item_Col with this Item_ID; Nothing for an empty slot or an item not in the list.</summary>
    Public ReadOnly Property ItemDef As clsItem
        Get
            Return Sys.DStore.Item_Col.FirstOrDefault(Function(x) x.Id = Item_ID)
        End Get
    End Property

    ''' <summary>The slot (Platz).</summary>
    Public ReadOnly Property Pos As Integer
        Get
            Return Platz
        End Get
    End Property

    ''' <summary>The item's name, else its id.</summary>
    Public ReadOnly Property Item_Text As String
        Get
            Return If(ItemDef?.Name, CStr(Item_ID))
        End Get
    End Property

    ''' <summary>The slot as an element with one attribute per value.</summary>
    Public ReadOnly Property ToXML As XElement
        Get
            Return New XElement(XmlName,
                                New XAttribute(NameOf(Platz), Platz),
                                New XAttribute(NameOf(Item_ID), Item_ID),
                                New XAttribute(NameOf(Menge), Menge),
                                New XAttribute(NameOf(Ammo), Ammo),
                                New XAttribute(NameOf(Haltbarkeit), Haltbarkeit))
        End Get
    End Property

    ''' <summary>Takes the values of an element written by ToXML; a missing value reads as 0.</summary>
    Public Sub FromXML(Element As XElement)
        Platz = Value(Element, NameOf(Platz))
        Item_ID = Value(Element, NameOf(Item_ID))
        Menge = Value(Element, NameOf(Menge))
        Ammo = Value(Element, NameOf(Ammo))
        Haltbarkeit = Value(Element, NameOf(Haltbarkeit))
    End Sub

    Private Shared Function Value(Element As XElement, Name As String) As Integer
        Dim Attribute = Element.Attribute(Name)
        Return If(Attribute Is Nothing, 0, CInt(Attribute))
    End Function

    ''' <summary>Tells a grid showing the slot to read all its values again.</summary>
    Public Sub Refresh()
        OnPropertyChanged(String.Empty)
    End Sub

    Friend Function Copy() As clsInventar
        Return CType(MemberwiseClone(), clsInventar)
    End Function
End Class

''' <summary>A player's inventory: its slots in order.</summary>
Public Class clsInventar_Col
    Inherits List(Of clsInventar)

    ''' <summary>The slots of a player's inventory: 9 in the toolbar and 40 in the bag.</summary>
    Public Const SlotCount As Integer = 49

    ''' <summary>Adds empty slots (numbered on from the last) until the inventory has all SlotCount slots.</summary>
    Public Sub FillUp()
        While Count < SlotCount
            Add(New clsInventar With {.Platz = Count + 1})
        End While
    End Sub

    ''' <summary>A copy whose slots can be changed without changing these.</summary>
    Public Function CopyInto() As clsInventar_Col
        Dim Result As New clsInventar_Col
        Result.AddRange(Me.Select(Function(x) x.Copy()))
        Return Result
    End Function
End Class
