Imports System.Xml.Linq

''' <summary>The item list as XML (the item window's export).</summary>
Partial Public Class clsItem_Col

    ''' <summary>The root element of the item export.</summary>
    Public Const ItemsXmlName As String = "Items"
    ''' <summary>The element of one item in the item export.</summary>
    Public Const ItemXmlName As String = "Item"

    ''' <summary>
    ''' The items (the clsItem among Items) as the root ItemsXmlName holding one ItemXmlName element per item, with the
    ''' item's values as XMLConverter.IntoXML writes them (Id, Name, DevName, Aktiv): XMLConverter.FromXML reads an
    ''' element back into a clsItem.
    ''' </summary>
    Public Shared Function To_XML(Items As IEnumerable) As XElement
        Dim Root As New XElement(ItemsXmlName)
        For Each It In Items.OfType(Of clsItem)()
            Dim Element As New XElement(ItemXmlName)
            XMLConverter.IntoXML(It, Element)
            Root.Add(Element)
        Next
        Return Root
    End Function
End Class
