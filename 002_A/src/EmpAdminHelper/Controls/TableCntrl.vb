Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Namespace EmpAdminHelper.Controls
''' <summary>
''' Shows one object as a table (Dlg_S_MessageBox, Dlg_S_Item_O_Add): a read-only row per public property, its name and value. The
''' object comes through Properties (the windows bind it to their DataContext).
''' </summary>
Public Class TableCntrl
    Inherits DataGrid

    Public Shared ReadOnly PropertiesProperty As DependencyProperty =
        DependencyProperty.Register("Properties", GetType(Object), GetType(TableCntrl), New PropertyMetadata(Nothing, AddressOf Properties_Changed))

    Public Property Properties As Object
        Get
            Return GetValue(PropertiesProperty)
        End Get
        Set(value As Object)
            SetValue(PropertiesProperty, value)
        End Set
    End Property

    Public Sub New()
        IsReadOnly = True
    End Sub

    Private Shared Sub Properties_Changed(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Table = CType(d, TableCntrl)
        Dim Element = e.NewValue
        If Element Is Nothing Then
            Table.ItemsSource = Nothing
            Return
        End If

        Dim Rows As New List(Of KeyValuePair(Of String, Object))
        For Each Prop As PropertyDescriptor In TypeDescriptor.GetProperties(Element)
            Dim Value As Object
            Try
                Value = Prop.GetValue(Element)
            Catch ex As Exception
                ' A property whose getter fails shows no value.
                Value = Nothing
            End Try
            Rows.Add(New KeyValuePair(Of String, Object)(Prop.Name, Value))
        Next
        Table.ItemsSource = Rows
    End Sub
End Class
End Namespace
