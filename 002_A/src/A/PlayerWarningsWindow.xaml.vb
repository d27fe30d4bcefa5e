Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys

Namespace A
''' <summary>
''' Lists every player warning log, with a wait overlay shown while loading. Window_Loaded starts
''' FillDataAsync, which shows the overlay on the UI thread and runs DoWork on a pool thread. DoWork
''' calls LoadData, then SetBinding, which queues AfterLoad back on the dispatcher to hide the
''' overlay and bind the grid. _playerWarnings carries the result from the pool thread to the UI
''' thread.
''' </summary>
Public Class PlayerWarningsWindow

#Region "Declarations"
    ''' <summary>
    ''' Stays Nothing when loading throws, so the grid then gets a Nothing DataContext.
    ''' </summary>
    Private _playerWarnings As IEnumerable(Of BaseEntity)

    Private Delegate Sub AfterLoadDelegate()

#End Region

#Region "Form Events"
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        ' The task is not awaited, so Loaded returns while loading continues.
        FillDataAsync()
    End Sub
#End Region


#Region "Load Data"

    ''' <summary>
    ''' Asynchrones Füllen der Tabelle
    ''' </summary>
    Public Function FillDataAsync() As Tasks.Task
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)
        Return Tasks.Task.Factory.StartNew(AddressOf DoWork)
    End Function

    ''' <summary>
    ''' Mutlithreaded
    ''' </summary>
    Private Sub LoadData()
        Try
            If DStore.Config.Is_Remote_Slave_Tool Then
                ' A failed fetch skips the store read below, leaving _playerWarnings Nothing.
                TMD_Server.Get_Data(Sync.eDataExchange.PlayerWarning_Log, DStore.Config.LastUpdate_PlayerWarning_Log)
            End If

            _playerWarnings = PlayerWarning_Log_DataAccess.GetAll_s
        Catch ex As Exception
            Log.Log_Exception(ex, NameOf(PlayerWarningsWindow), "")
        End Try
    End Sub

    ''' <summary>
    ''' Synchronize with current Main-Thread
    ''' </summary>
    Public Sub SetBinding()
        Try
            Dispatcher.BeginInvoke(DispatcherPriority.Render, New AfterLoadDelegate(AddressOf AfterLoad))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Everything made after the multithreaded part
    ''' </summary>
    Private Sub AfterLoad()
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)

        cntPlayerWarnings.DataContext = _playerWarnings
    End Sub

#End Region

#Region "Button Events"

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me, "")
        Close()
    End Sub

#End Region

    Private Sub DoWork()
        Try
            LoadData()
        Catch ex As Exception
            Log.Log_Exception(ex, NameOf(PlayerWarningsWindow), "")
        Finally
            ' Finally queues AfterLoad even when loading throws, so the cursor and overlay are
            ' always reset.
            SetBinding()
        End Try
    End Sub

End Class
End Namespace
