Imports System.Windows
Imports System.Windows.Controls

Namespace A
''' <summary>
''' A data grid that can tell whether one of its rows is being edited (the grid editor DataGridEditor asks before it deletes
''' rows with the Delete key). Moved here from ManagingCtrlsAC.xaml.vb so it builds on its own.
''' </summary>
Public Class EditCheckDataGrid
    Inherits DataGrid

    Public Function GetCell(Of T As DependencyObject)(ByVal index As Integer) As T
        Try
            ' Returns Nothing when no container exists for the index, or when it is not of type T.
            Return DirectCast(Me.ItemContainerGenerator.ContainerFromIndex(index), T)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Function SelectedCellEditFocus() As Boolean
        Return (CellEdited() IsNot Nothing)
    End Function


    Function CellEdited() As DataGridRow
        ' The selected row is checked first, then every other row.
        Dim index As Integer = Me.SelectedIndex

        If index >= 0 Then
            Dim cell = GetCell(Of DataGridRow)(index)

            If cell IsNot Nothing AndAlso cell.IsEditing Then Return cell
        End If

        For i As Integer = 0 To Me.Items.Count - 1
            Try
                If i = index Then Continue For
                Dim c As DataGridRow = GetCell(Of DataGridRow)(i)

                ' The scan stops at the first row without a container, so later rows are not
                ' checked.
                If c Is Nothing Then Return Nothing

                If c.IsEditing Then Return c
            Catch ex As Exception

            End Try
        Next

        Return Nothing
    End Function


End Class
End Namespace
