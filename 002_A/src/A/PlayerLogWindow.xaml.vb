' Shows the player log in cntPlayer_Log without blocking the UI. Window_Loaded starts
' Load_PlayerLog, which sets a wait cursor and overlay and runs LoadData on a background task.
' LoadData fills _Player_Log, and DisplayData then queues Set_Data on the window's dispatcher,
' which clears the wait state and binds the data. DisplayData sits in a Finally, so the wait state
' is cleared even when loading throws.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
Public Class PlayerLogWindow

    ''' <summary>
    ''' Written by the background task and read by Set_Data on the UI thread; the dispatcher call
    ''' orders the two.
    ''' </summary>
    Private _Player_Log As IEnumerable(Of BaseEntity)

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        ' The task is not awaited: the handler returns at once and the UI thread stays free while
        ' loading runs.
        Dim loadTask As Task = Load_PlayerLog()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Me.Close()
    End Sub

    Public Function Load_PlayerLog() As Task

        ' Den Mauszeiger auf “Wartemodus” umschalten
        Mouse.OverrideCursor = Cursors.Wait
        ' Z-index 1000 lifts the overlay above the list while loading; Set_Data puts it back to 0.
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)


        ' Das Updaten wird als Task angestoßen. 
        ' Dadurch verbleibt noch Zeit, um den Mauszeiger auf Wartemodus umzustellen
        Return Task.Factory.StartNew(Sub()
                                         Try
                                             LoadData()
                                         Catch ex As Exception
                                             Log.Log_Exception(ex, "Player_Log.Load() Error 2", "")
                                         Finally
                                             DisplayData()
                                         End Try
                                     End Sub)
    End Function
    Private Sub LoadData()

        Try
            If Sys.DStore.Config.Is_Remote_Slave_Tool = True Then
                ' On a remote tool, the Player_Log data is first requested from the server,
                ' passing LastUpdate_Player_Log, before the local store is read.
                Dim Answ_Get As eTCPAntwortResult = Sys.TMD_Server.Get_Data(Sync.eDataExchange.Player_Log, Sys.DStore.Config.LastUpdate_Player_Log)
            End If
            _Player_Log = Player_Log_DataAccess.GetAll_s()
        Catch ex As Exception
            Log.Log_Exception(ex, "Player_Log.Load() Error 1", "")
        End Try
    End Sub
    Sub DisplayData()
        Try
            Dim updateAction = New SetDataDelegate(AddressOf Set_Data)
            ' Runs on the pool thread, so Set_Data must be marshalled to the UI thread, which
            ' alone may touch controls and the cursor.
            Dim hh As DispatcherOperation = Dispatcher.BeginInvoke(DispatcherPriority.Render, updateAction)

        Catch ex As Exception
        End Try
    End Sub
    Private Sub Set_Data()
        ' Den Mauszeiger auf “Normalmodus” setzen
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)

        ' If loading failed, _Player_Log is still Nothing and the list is bound to Nothing.
        cntPlayer_Log.DataContext = _Player_Log
    End Sub

    Private Delegate Sub SetDataDelegate()

End Class
End Namespace
