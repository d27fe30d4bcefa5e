' Shows server statistics in a grid and a line chart, along with the process list and computed
' suggestions. Loading limits the chart's date axis and calls copy_data, which shows a wait
' overlay and runs get_data on a background task. In remote-slave mode, get_data first pulls newer
' statistics from the server, then reads them all into Stat_Data. The task's Finally calls
' update_ui, which queues update_ui_data on the UI thread. That method binds the data, fills the
' suggestion lists and hides the overlay. Stat_Data is written on the worker thread and read on
' the UI thread only after this hand-off.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper

Namespace A
Public Class wdEchtzeitHistory_TMD

   Private Delegate Sub UpdateUIDelegate()
   ''' <summary>
   ''' Shared between the background task and the UI-thread update.
   ''' </summary>
   Private Stat_Data As IEnumerable(Of BaseEntity)

   Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
      'Daten sync anstossen, aber asynchron

      Sys.Sys.DStore.WindowSize_Col.Load(Me, "")

      ' For example, loading at noon shows the window from noon four days earlier up to noon now.
      Me.axDate.Minimum = Now.AddDays(-4)
      Me.axDate.Maximum = Now
      ' The returned task is not awaited, so loading finishes while data is still being fetched.
      copy_data()
   End Sub

   Function copy_data() as Tasks.Task
      Mouse.OverrideCursor = Cursors.Wait
      Me.txtOverlay.Visibility = Visibility.Visible
      Panel.SetZIndex(Me.txtOverlay, 1000)

      Return Tasks.Task.Factory.StartNew(Sub()
                                            Try

                                               ' get_data catches its own exceptions, and the
                                               ' Finally below still runs to remove the overlay.
                                               get_data()

                                            Catch exc As Exception
                                               Log_Exception(exc, GB.I(41651), "")
                                            Finally
                                               update_ui()
                                            End Try
                                         End Sub
         )
   End Function


   Private Sub get_data()
      Try

         If Sys.Sys.DStore.Config.Is_Remote_Slave_Tool = True Then
            ' The local read below runs whatever result this request returns.
            Dim ll As eTCPAntwortResult = CType(Sys.Sys.TMD_Server, SyncClientHandler).Get_Data(Sync.eDataExchange.Statistics_Dedi, Sys.Sys.DStore.Config.LastUpdate_Statistics_Dedi)
         End If
         Stat_Data = Statistics_Dedi_DataAccess.GetAll_s()
      Catch exc As Exception
         Log_Exception(exc, GB.I(41018), "")
      End Try
   End Sub

   Public Sub update_ui()
      Try
         Dim asdd As New UpdateUIDelegate(AddressOf update_ui_data)
         ' Needed because this is called from the worker thread, and controls may only be touched
         ' on the dispatcher thread; Render priority queues the work asynchronously.
         Dim rk = Me.Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Render, asdd)
      Catch ex As Exception

      End Try
   End Sub

   Private Sub update_ui_data()

      Me.txtOverlay.Content = GB.I(31865)

      dtgDaten.ItemsSource = Stat_Data

      Sys.Sys.DStore.Prozess_Col.Check_Active_Prozess()

      ' Setting the source to Nothing first makes the grid re-read the process collection.
      Me.dtgDaten_Prozess.ItemsSource = Nothing
      Me.dtgDaten_Prozess.ItemsSource = Sys.Sys.DStore.Prozess_Col

      Try
         Me.lineChart.DataContext = Stat_Data
      Catch exc As Exception

      End Try
      calculate_suggestions()

      Mouse.OverrideCursor = Nothing
      Me.txtOverlay.Visibility = Visibility.Hidden
      Panel.SetZIndex(Me.txtOverlay, 0)

   End Sub

   Private Sub calculate_suggestions()
      Try
         Dim rrr = clsStatistics_Dedi_Col.Get_Suggestions(Stat_Data)
         ' On an invalid result, the lists keep their earlier contents.
         If rrr.Valid = False Then
            Return
         End If

         Me.lstSuggestions.Items.Clear()

         For Each S In rrr.Suggestions
            Dim tt = Me.lstSuggestions.Items.Add(S)
         Next

         Me.lstValues.Items.Clear()

         Dim t1 = Me.lstValues.Items.Add("Average-Processor-time: " & rrr.CPU_Average & "%")
         Dim t11 = Me.lstValues2.Items.Add("Max-Processor-time: " & rrr.MaxCPU & "%")
         Dim t2 = Me.lstValues.Items.Add("Average Memory usage: " & rrr.MemoryAverage & "MB")
         Dim t22 = Me.lstValues2.Items.Add("Max Memory usage: " & rrr.MaxMemory & "MB")

         Dim t3 = Me.lstValues.Items.Add("Average Player: " & rrr.PlayerAverage)
         Dim t33 = Me.lstValues2.Items.Add("Max Player: " & rrr.MaxPlayer)

         Dim t4 = Me.lstValues.Items.Add("Average Playfields: " & rrr.PlayfieldAverage)
         Dim t44 = Me.lstValues2.Items.Add("Max Playfields: " & rrr.MaxPlayfields)

         Dim t5 = Me.lstValues.Items.Add("Average Player per Playfield: " & rrr.PlayerPerPlayfieldAverage)

         ' These two figures come from the store rather than from the suggestion result.
         Dim t6 = Me.lstValues.Items.Add("Player with more than 500 playedTime last 7 days : " & Sys.Sys.DStore.ActivePlayer)
         Dim t7 = Me.lstValues.Items.Add("New Player last 14 days: " & Sys.Sys.DStore.NewPlayer)

      Catch ex As Exception
         Log_Exception(ex, GB.I(41461), "")

      End Try
   End Sub

   Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
      Sys.Sys.DStore.WindowSize_Col.Save(Me, "")
      Me.Close()
   End Sub

   Private Sub BtnShowAllStat_OnClick(sender As Object, e As RoutedEventArgs)
      ' Clearing both limits lets the axis span every data point, and the wider chart spreads them
      ' out.
      Me.axDate.Minimum = Nothing
      Me.axDate.Maximum = Nothing
      Me.lineChart.MinWidth = 3000
   End Sub
End Class
End Namespace
