' A window that edits a clsCoordinates object through data binding and shows the area file name
' computed from it when Calculate is pressed. The window size is restored on load and saved on
' accept. Because the DataContext is assigned in Window_Loaded, a caller can replace the public
' Coordinates field before showing the window.
Imports System.Windows
Imports EmpAdminHelper
Imports EmpAdminHelper.SL_Constant

Namespace A
Public Class AreaFileWindow
    Inherits System.Windows.Window

    Public Coordinates As New clsCoordinates

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.Sys.DStore.WindowSize_Col.Load(Me, "")
        Me.DataContext = Coordinates
    End Sub

    Private Sub btnCalculate_Click(sender As Object, e As RoutedEventArgs)

        Me.txtAreaFile.Text = clsCoordinates.GetAreaFileName(Coordinates)


    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)

        Sys.Sys.DStore.WindowSize_Col.Save(Me, "")


        Me.Close()
    End Sub


#Region "SelectivelyAllTxt"

    Private Sub Txt_SelectAll(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If sender Is Nothing Then
        Else
            sender.SelectAll()
        End If

    End Sub
    Private Sub Txt_SelectivelyIgnoreMouseButton(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If sender Is Nothing Then
            Exit Sub
        End If
        ' Marking an unfocused box's first click as handled keeps it from placing the caret, so
        ' the select-all done on focus stays in effect.
        If Not sender.IsKeyboardFocusWithin Then
            e.Handled = True
            sender.Focus()
        End If
    End Sub

#End Region
End Class
End Namespace
