#Region " Imports "

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

#End Region

Namespace A
Partial Public Class AllianceDifferencesWindow

#Region " Variables "

  Private mList As List(Of clsAllianceDifference)

#End Region

#Region " Windows Events "

  Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
    Sys.Sys.DStore.WindowSize_Col.Load(Me, "")

    dtgDaten.ItemsSource = Nothing

    MyClass.Load_Data()
  End Sub
  Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
    Sys.Sys.DStore.WindowSize_Col.Save(Me, "")

    MyClass.Close()
  End Sub

#End Region

#Region " Data Loading "

  ''' <summary>
  ''' Sets the "waiting cursor" and starts the thread which loads the new data.
  ''' </summary>
  ''' <remarks>Mouse.OverrideCursor MUST be set in the Main Thread!</remarks>
  Public Function Load_Data() As Task
    Mouse.OverrideCursor = Cursors.Wait

    txtOverlay.Visibility = Visibility.Visible
    ' The DataGrid is declared later in the same row and would draw over the overlay without a
    ' higher z-index.
    Panel.SetZIndex(txtOverlay, 1000)

    'Start the data loading as own Task
    Return Task.Factory.StartNew(Sub()
                                   Try
                                     Fetch_Data()
                                   Catch ex As Exception
                                     Log.Log_Exception(ex, GB.I(13136), "")

                                   Finally
                                     ' In Finally so the cursor and overlay are reset even when
                                     ' loading fails.
                                     Refresh_DataControls()
                                   End Try
                                 End Sub)
  End Function

  Private Sub Fetch_Data()
    Try
      ' On failure mList keeps its previous value, Nothing on first load, and the grid shows that.
      mList = AllianceDifference_DataAccess.GetAll_s()
    Catch ex As Exception
      Log.Log_Exception(ex, GB.I(12949), "") ' Fehler bei der Abfrage der Daten
    End Try
  End Sub

  Private Delegate Sub RefreshDataControls_Delegate()

  Private Sub Refresh_DataControls()
    Try
      'dispatch in main thread, so the gui doesn't freeze
      Dim d1 As New RefreshDataControls_Delegate(AddressOf Me.Refresh_DataControls_HelperA)
      ' The task runs off the UI thread, so control updates must be marshalled back through the
      ' Dispatcher.
      Dim dOp = Me.Dispatcher.BeginInvoke(DispatcherPriority.Render, d1)
    Catch ex As Exception

    End Try

  End Sub

  Private Sub Refresh_DataControls_HelperA()
    Mouse.OverrideCursor = Nothing
    txtOverlay.Visibility = Visibility.Hidden
    Panel.SetZIndex(txtOverlay, 0)

    dtgDaten.ItemsSource = mList
  End Sub

#End Region

End Class
End Namespace
