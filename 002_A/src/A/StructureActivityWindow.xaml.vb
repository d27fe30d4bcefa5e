' Lists structure activity entries in cntStructureActivity, loaded off the UI thread.
' Window_Loaded calls Load_Structures, which shows a wait cursor and overlay and starts a task
' running LoadData. The task's Finally calls DisplayData, which queues Set_Data on the dispatcher
' to clear the wait state and bind _StrukturStapel. A failed load is logged and binds Nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
Public Class StructureActivityWindow

    Private _StrukturStapel As IEnumerable(Of BaseEntity)

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        ' Started and not awaited; the returned task is only kept in a local.
        Dim loadTask As Task = Load_Structures()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Me.Close()
    End Sub

    Public Function Load_Structures() As Task
        ' Den Mauszeiger auf “Wartemodus” umschalten
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)
        Return Task.Factory.StartNew(Sub()
                                         Try
                                             LoadData()
                                         Catch ex As Exception
                                             Log.Log_Exception(ex, "Structure.Load() Error 2", "")
                                         Finally
                                             DisplayData()
                                         End Try
                                     End Sub)
    End Function
    Private Sub LoadData()
        Try
            ' Errors are logged and swallowed here, so the outer Catch in Load_Structures only
            ' sees failures outside this call.
            _StrukturStapel = StructureActivity_DataAccess.GetAll_s()
        Catch ex As Exception
            Log.Log_Exception(ex, "Structure.Load() Error 1", "")
        End Try
    End Sub
    Sub DisplayData()
        Try
            Dim updateAction = New SetDataDelegate(AddressOf Set_Data)
            ' Marshals Set_Data to the UI thread that owns the overlay and the grid.
            Dispatcher.BeginInvoke(DispatcherPriority.Render, updateAction)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Set_Data()
        ' Den Mauszeiger auf “Normalmodus” setzen
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)

        cntStructureActivity.DataContext = _StrukturStapel
    End Sub

    Private Delegate Sub SetDataDelegate()

End Class
End Namespace
