' A window that loads player activity records off the UI thread and binds them to
' cntPlayerActivity. Window_Loaded starts Load_Data_Async, which shows an overlay and a wait
' cursor and then runs Load_AllData on a worker task. Whether loading succeeds or fails,
' Refresh_GUI posts Refresh_GUI_Intern to the dispatcher, which hides the overlay and binds the
' records.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper
Imports EmpAdminHelper.SL_Constant

Namespace A
Public Class PlayerActivityWindow

    ''' <summary>
    ''' This field is written on the worker thread and read on the UI thread. It stays Nothing if
    ''' loading fails, so the control is then bound to Nothing.
    ''' </summary>
    Private sPlayerActivity As IEnumerable(Of BaseEntity)

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.Sys.DStore.WindowSize_Col.Load(Me, "")
        Dim t As Task = Load_Data_Async()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)


        Sys.Sys.DStore.WindowSize_Col.Save(Me, "")

        Me.Close()
    End Sub

    Function Load_Data_Async() As Task
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = System.Windows.Visibility.Visible
        ' A z-index of 1000 raises the overlay above the other content while loading runs.
        ' Refresh_GUI_Intern sets it back to 0.
        Panel.SetZIndex(txtOverlay, 1000)
        Return Task.Factory.StartNew(Sub()
                                         Try

                                             Load_AllData()
                                         Catch ex As Exception
                                             Log.Log_Exception(ex, GB.I(29991), "")
                                         Finally
                                             ' Running this in Finally means the overlay and
                                             ' cursor are reset even when loading throws.
                                             Refresh_GUI()
                                         End Try
                                     End Sub)



    End Function

    Private Sub Load_AllData()
        Try

            If Sys.Sys.DStore.Config.Is_Remote_Slave_Tool Then
                ' In remote slave mode, changes since the stored last-update marker are pulled
                ' from the server first, so the local read below sees the synced data.
                CType(Sys.Sys.TMD_Server, SyncClientHandler).Get_Data(Sync.eDataExchange.PlayerActivity, Sys.Sys.DStore.Config.LastUpdate_PlayerActivity)
            End If

            sPlayerActivity = PlayerActivity_DataAccess.GetAll_s
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(29821), "")
        End Try

    End Sub

    Private Delegate Sub Refresh_GUIHandler()

    Public Sub Refresh_GUI()
        Try

            Dim d As New Refresh_GUIHandler(AddressOf Refresh_GUI_Intern)
            ' Refresh_GUI is called from the worker task, so the UI work is marshalled to the
            ' window's dispatcher thread rather than touching controls directly.
            Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Render, d)

        Catch ex As Exception
        End Try
    End Sub


    Private Sub Refresh_GUI_Intern()


        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = System.Windows.Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)

        cntPlayerActivity.DataContext = sPlayerActivity

    End Sub

End Class
End Namespace
