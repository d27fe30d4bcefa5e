Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
''' <summary>
''' Loads records from DataAccess into a grid on a background task behind a wait label, and deletes
''' selected rows through DataAccess. LoadData loads, SaveChanges saves, Unload releases; CanEdit allows editing and Data holds the rows.
''' </summary>
Public Class DataGridEditor
    Public Data As Object

    Private DataAccess As BaseDataAccess
    Private LockName As String
    ''' <summary>True while this editor holds the lock of LockName (taken by CheckLock); only then does it release it.</summary>
    Private Locked As Boolean
    Public WithEvents MyDataGrid As EditCheckDataGrid
    Private WaitLabel As Label

    Private ParentWindow As Window

    Public CanEdit As Boolean = True
    Public CanDelete As Boolean = True

    Private Delegate Sub DispatchedAction()
    Public Delegate Sub LoadValuesHandler(ByRef Handled As Boolean)
    Public Delegate Sub SaveValuesHandler()
    Public Delegate Sub DisplayValuesHandler(ByRef Handled As Boolean)

    Public Event LoadValues As LoadValuesHandler
    Public Event DisplayValues As DisplayValuesHandler
    Public Event SaveValues As SaveValuesHandler

    ''' <summary>
    ''' Raised on the window's thread after the edit of a row was committed. A handler may add rows to Data;
    ''' unless it sets Handled, the grid is bound again when Data's row count changed.
    ''' </summary>
    Public Event dtgData_RowChange_Finished As DisplayValuesHandler

    Public Sub New(ByRef oWindow As Window, ByRef oDataAccess As BaseDataAccess, ByVal sName As String, ByRef oGrid As EditCheckDataGrid, ByRef oLabel As Label)
        ParentWindow = oWindow
        DataAccess = oDataAccess
        LockName = sName
        MyDataGrid = oGrid
        WaitLabel = oLabel
        ' Built-in row deletion is off, so Delete goes only through MyDataGrid_KeyUp.
        MyDataGrid.CanUserDeleteRows = False
    End Sub

    ''' <summary>Takes the table lock of LockName for this editor; False when another editor holds it.</summary>
    Public Function CheckLock() As Boolean
        Locked = LockHelper.LockHelper.CheckLock(LockName)
        Return Locked
    End Function

    Public Sub Unload()
        If DataAccess IsNot Nothing Then DataAccess.Dispose()
        DataAccess = Nothing
        Unlock_just_TableLock()
    End Sub

    Public Sub SaveChanges()
        If DataAccess Is Nothing OrElse Data Is Nothing Then
            Exit Sub
        End If
        If Not CanEdit Then Exit Sub
        RaiseEvent SaveValues()
        DataAccess.Delete(Data)
    End Sub

    Public Function LoadData() As Task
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
            ' Data unchanged.
            RaiseEvent LoadValues(bHandleBefore)
            If bHandleBefore Then Exit Sub
            Data = DataAccess.GetAll
        Catch ex As Exception
            Log.Log_Exception(ex, LockName & GB.I(10228))
        End Try
    End Sub

    Private Sub EndGetData()
        Try
            Dim jDelegate As New DispatchedAction(AddressOf SetData)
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
        RaiseEvent DisplayValues(bHandleBefore)
        If bHandleBefore Then Exit Sub

        ' Clearing first forces a rebind even when Data is the same object as before.
        MyDataGrid.ItemsSource = Nothing
        MyDataGrid.ItemsSource = Data
    End Sub

    Private Sub MyDataGrid_KeyUp(sender As Object, args As KeyEventArgs) Handles MyDataGrid.KeyUp
        Try
            Select Case args.Key
                Case Key.Delete
                    If Not CanDelete Then Exit Sub
                    If MyDataGrid.SelectedItems IsNot Nothing Then
                        If Not MyDataGrid.SelectedCellEditFocus() AndAlso CanEdit Then
                            ' The rows are read from a copy, because removing an item from Data
                            ' can shrink SelectedItems during the loop.
                            Dim Selected = MyDataGrid.SelectedItems.Cast(Of Object).ToList()
                            For iIndex As Integer = 0 To Selected.Count - 1
                                If iIndex >= Selected.Count Then Exit For
                                Dim iItem As Object = Selected.Item(iIndex)
                                If Sys.Sys.IsRealItem(iItem) Then
                                    ' Items with Id 0 are only dropped from Data, never passed to
                                    ' DataAccess.Remove.
                                    If iItem.Id <> 0 Then
                                        DataAccess.Remove(iItem, True)
                                    End If
                                    If Data IsNot Nothing Then Data.Remove(iItem)
                                End If
                            Next
                            MyDataGrid.ItemsSource = Nothing
                            MyDataGrid.ItemsSource = Me.Data
                        End If
                    End If
            End Select
        Catch ex As Exception
            Log.Log_Exception(ex, LockName & GB.I(10248))
        End Try
    End Sub

    Private Sub MyDataGrid_RowEditEnding(sender As Object, e As DataGridRowEditEndingEventArgs) Handles MyDataGrid.RowEditEnding
        If e.EditAction <> DataGridEditAction.Commit Then Exit Sub
        ' Posted, so the handlers run after the grid has ended the edit and Data may be changed.
        ParentWindow.Dispatcher.BeginInvoke(DispatcherPriority.Background, New DispatchedAction(AddressOf RowChanged))
    End Sub

    Private Sub RowChanged()
        Try
            Dim CountBefore As Integer = RowCount()
            Dim bHandled As Boolean = False
            RaiseEvent dtgData_RowChange_Finished(bHandled)
            If bHandled OrElse RowCount() = CountBefore Then Exit Sub
            MyDataGrid.ItemsSource = Nothing
            MyDataGrid.ItemsSource = Data
        Catch ex As Exception
            Log.Log_Exception(ex, LockName)
        End Try
    End Sub

    Private Function RowCount() As Integer
        Dim Rows = TryCast(Data, ICollection)
        If Rows Is Nothing Then Return 0
        Return Rows.Count
    End Function

#Region "Closing"
    ''' <summary>Saves (SaveChanges), then closes DataAccess and releases the lock (Unload).</summary>
    Public Sub Save_OnClosing()
        SaveChanges()
        Unload()
    End Sub

    ''' <summary>Releases the table lock only, if this editor took it; DataAccess stays open.</summary>
    Public Sub Unlock_just_TableLock()
        If Locked Then LockHelper.LockHelper.Remove(LockName)
        Locked = False
    End Sub
#End Region
End Class
End Namespace
