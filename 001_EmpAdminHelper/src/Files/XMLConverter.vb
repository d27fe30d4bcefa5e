Imports System.Globalization
Imports System.Reflection
Imports System.Xml.Linq

''' <summary>
''' An object's plain values as XML: each public read/write property of a plain type (text, number, Boolean, date,
''' enum) is a child element named as the property, its value written culture-independently (dates round-trip, enums
''' by name). Values that are Nothing and properties of other types (lists, coordinates...) are left out.
''' </summary>
Public Class XMLConverter

    Private Shared Function PlainType(T As Type) As Type
        Dim Inner = Nullable.GetUnderlyingType(T)
        If Inner IsNot Nothing Then T = Inner
        If T.IsEnum OrElse T.IsPrimitive OrElse T Is GetType(String) OrElse T Is GetType(Date) OrElse T Is GetType(Decimal) Then Return T
        Return Nothing
    End Function

    ''' <summary>The object's public read/write properties of a plain type, with that type.</summary>
    Private Shared Function PlainProperties(Obj As Object) As IEnumerable(Of KeyValuePair(Of PropertyInfo, Type))
        Return Obj.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).
            Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetSetMethod() IsNot Nothing AndAlso p.GetIndexParameters().Length = 0).
            Select(Function(p) New KeyValuePair(Of PropertyInfo, Type)(p, PlainType(p.PropertyType))).
            Where(Function(x) x.Value IsNot Nothing)
    End Function

    ''' <summary>Adds the object's plain values to Element as child elements.</summary>
    Public Shared Sub IntoXML(Obj As Object, Element As XElement)
        For Each Entry In PlainProperties(Obj)
            Dim Value = Entry.Key.GetValue(Obj, Nothing)
            If Value Is Nothing Then Continue For
            Dim Text As String
            If TypeOf Value Is Date Then
                Text = CDate(Value).ToString("o", CultureInfo.InvariantCulture)
            Else
                Text = Convert.ToString(Value, CultureInfo.InvariantCulture)
            End If
            Element.Add(New XElement(Entry.Key.Name, Text))
        Next
    End Sub

    ''' <summary>
    ''' Sets the object's plain values from the child elements of Element that IntoXML wrote; properties named in Ignore
    ''' and those without an element keep their value. A value that does not fit its property throws.
    ''' </summary>
    Public Shared Sub FromXML(Element As XElement, Obj As Object, Ignore As List(Of String))
        For Each Entry In PlainProperties(Obj)
            If Ignore IsNot Nothing AndAlso Ignore.Contains(Entry.Key.Name) Then Continue For
            Dim Child = Element.Element(Entry.Key.Name)
            If Child Is Nothing Then Continue For
            Dim T = Entry.Value
            Dim Value As Object
            If T.IsEnum Then
                Value = [Enum].Parse(T, Child.Value)
            ElseIf T Is GetType(Date) Then
                Value = Date.Parse(Child.Value, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
            Else
                Value = Convert.ChangeType(Child.Value, T, CultureInfo.InvariantCulture)
            End If
            Entry.Key.SetValue(Obj, Value, Nothing)
        Next
    End Sub
End Class
