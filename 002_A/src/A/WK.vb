Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
''' <summary>
''' Loads records from DataAccess into a grid on a background task behind a wait label, and deletes
''' selected rows through DataAccess.
''' </summary>
Public Class WK
    Public P As Object

    Private DataAccess As BaseDataAccess
    Private LockName As String
    Public WithEvents MyDataGrid As DK
    Private WaitLabel As Label

    Private ParentWindow As Window

    Public C As Boolean = True
    Public Q As Boolean = True

    Private Delegate Sub JK()
    Public Delegate Sub OK(ByRef Handled As Boolean)
    Public Delegate Sub RK()
    Public Delegate Sub SK(ByRef Handled As Boolean)

    Public Event K As OK
    Public Event E As SK
    Public Event D As RK

    Public Sub New(ByRef oWindow As Window, ByRef oDataAccess As BaseDataAccess, ByVal sName As String, ByRef oGrid As DK, ByRef oLabel As Label)
        ParentWindow = oWindow
        DataAccess = oDataAccess
        LockName = sName
        MyDataGrid = oGrid
        WaitLabel = oLabel
        ' Built-in row deletion is off, so Delete goes only through MyDataGrid_KeyUp.
        MyDataGrid.CanUserDeleteRows = False
    End Sub

    Public Sub L()
        If DataAccess IsNot Nothing Then DataAccess.Dispose()
        DataAccess = Nothing
        LockHelper.LockHelper.Remove(LockName)
    End Sub

    Public Sub N()
        If DataAccess Is Nothing OrElse P Is Nothing Then
            Exit Sub
        End If
        If Not C Then Exit Sub
        RaiseEvent D()
        DataAccess.Delete(P)
    End Sub

    Public Function H() As Task
        Mouse.OverrideCursor = Cursors.Wait
        WaitLabel.Visibility = Visibility.Visible
        Panel.SetZIndex(WaitLabel, 1000)

        Return Task.Factory.StartNew(Sub()
                                         Try
                                             GetData()
                                         Catch ex As Exception
                                             Log.Log_Exception(ex, LockName & GB.I(10261))
                                         Finally
                                             ' Runs in Finally so the wait cursor and label are
                                             ' cleared even when loading fails.
                                             EndGetData()
                                         End Try
                                     End Sub)
    End Function

    Private Sub GetData()
        Try
            Dim bHandleBefore As Boolean = False
            ' Raised on the background thread; a handler setting Handled skips loading and leaves
            ' P unchanged.
            RaiseEvent K(bHandleBefore)
            If bHandleBefore Then Exit Sub
            P = DataAccess.GetAll
        Catch ex As Exception
            Log.Log_Exception(ex, LockName & GB.I(10228))
        End Try
    End Sub

    Private Sub EndGetData()
        Try
            Dim jDelegate As New JK(AddressOf SetData)
            ' SetData touches the grid and label, so it is posted to the window's dispatcher
            ' instead of running on the task thread.
            Dim dOp As DispatcherOperation = ParentWindow.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Render, jDelegate)
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub SetData()
        Mouse.OverrideCursor = Nothing
        WaitLabel.Visibility = Visibility.Hidden
        Panel.SetZIndex(WaitLabel, 0)

        Dim bHandleBefore As Boolean = False
        ' The wait indicator is already cleared, so a handler that sets Handled only skips
        ' rebinding.
        RaiseEvent E(bHandleBefore)
        If bHandleBefore Then Exit Sub

        ' Clearing first forces a rebind even when P is the same object as before.
        MyDataGrid.ItemsSource = Nothing
        MyDataGrid.ItemsSource = P
    End Sub

    Private Sub MyDataGrid_KeyUp(sender As Object, args As KeyEventArgs) Handles MyDataGrid.KeyUp
        Try
            Select Case args.Key
                Case Key.Delete
                    If Not Q Then Exit Sub
                    If MyDataGrid.SelectedItems IsNot Nothing Then
                        If Not MyDataGrid.I AndAlso C Then
                            For iIndex As Integer = 0 To MyDataGrid.SelectedItems.Count - 1
                                ' Count is checked on every pass because removing an item from P
                                ' can shrink SelectedItems during the loop.
                                If iIndex >= MyDataGrid.SelectedItems.Count Then Exit For
                                Dim iItem As Object = MyDataGrid.SelectedItems.Item(iIndex)
                                If Sys.Sys.IsRealItem(iItem) Then
                                    ' Items with Id 0 are only dropped from P, never passed to
                                    ' DataAccess.Remove.
                                    If iItem.Id <> 0 Then
                                        DataAccess.Remove(iItem, True)
                                    End If
                                    If P IsNot Nothing Then P.Remove(iItem)
                                End If
                            Next
                            MyDataGrid.ItemsSource = Nothing
                            MyDataGrid.ItemsSource = Me.P
                        End If
                    End If
            End Select
        Catch ex As Exception
            Log.Log_Exception(ex, LockName & GB.I(10248))
        End Try
    End Sub
End Class
End Namespace
