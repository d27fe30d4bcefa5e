' Shows the playfield log entries in a window, loading them on a background task so the window
' stays responsive. On load the window restores its saved size, shows an overlay with a wait
' cursor, and starts a task that may first pull remote data and then reads all entries into
' PlayfieldLogs. The task's Finally always queues DataWorkerCompleted_Invoke on the UI thread,
' which removes the overlay and binds the entries to the list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys

Namespace A
Public Class PlayfieldLogWindow

    Private PlayfieldLogs As IEnumerable(Of BaseEntity)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The returned task is not awaited; GetLogs and StartDataWorker catch and log errors inside
    ''' the task.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        Dim t = StartDataWorker()
    End Sub

    ''' <summary>
    ''' The overlay and wait cursor are reset only by DataWorkerCompleted_Invoke, which the Finally
    ''' reaches even when GetLogs throws.
    ''' </summary>
    Public Function StartDataWorker() As Task
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)

        Return Task.Factory.StartNew(
            Sub()
                Try
                    GetLogs()
                Catch ex As Exception
                    Log.Log_Exception(ex, GB.I(42586), "")
                Finally
                    DataWorkerCompleted()
                End Try
            End Sub)
    End Function

    Private Sub GetLogs()
        Try
            ' As a remote slave tool, fetches playfield log data from the server first, passing
            ' the last update value, before the local store is read.
            If DStore.Config.Is_Remote_Slave_Tool Then TMD_Server.Get_Data(Sync.eDataExchange.Playfield_Log, DStore.Config.LastUpdate_Playfield_Log)

            ' If either call throws, PlayfieldLogs keeps its earlier value, which is Nothing on
            ' first load.
            PlayfieldLogs = Playfield_Log_DataAccess.GetAll_s
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(42424), "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so the UI work is queued on the window's Dispatcher rather than
    ''' touching controls directly.
    ''' </summary>
    Public Sub DataWorkerCompleted()
        Try
            Dim bdelIDC As New NHDelegate(AddressOf DataWorkerCompleted_Invoke)
            Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Render, bdelIDC)
        Catch
        End Try
    End Sub

    Private Delegate Sub NHDelegate()

    Private Sub DataWorkerCompleted_Invoke()
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)

        cntPlayfield_Log.DataContext = PlayfieldLogs
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me, "")
        Me.Close()
    End Sub

End Class
End Namespace
