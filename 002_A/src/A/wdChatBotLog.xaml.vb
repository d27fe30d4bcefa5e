' Shows the chatbot log in a window. While a background task fetches the records, a wait cursor
' and an overlay block the view. The task stores the records in Result and then passes control
' back to the UI thread. There the overlay is cleared and Result is bound to the list control.
' Closing through the button saves the window size first.
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper

Namespace A
Public Class wdChatBotLog
    Dim Result As IEnumerable(Of BaseEntity)

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me)

        ' The task is not awaited, so the window finishes loading while the data is still being
        ' fetched.
        Dim j = UpdateDaten()
    End Sub

    Public Function UpdateDaten() As Task
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)

        Return Task.Factory.StartNew(Sub()
                                         Try
                                             LoadData()
                                         Catch ex As Exception
                                             Log.Log_Exception(ex, "Fehler beim Laden der Daten")
                                         Finally
                                             ' This runs whether loading succeeded or failed, so
                                             ' the overlay and wait cursor are removed even after
                                             ' an error.
                                             Reset_Data()
                                         End Try
                                     End Sub)
    End Function

    Private Sub LoadData()
        Try
            ' In remote mode the data is first pulled from the server, starting from the stored
            ' last-update value, so the local read that follows includes it.
            If Sys.DStore.Config.Is_Remote_Slave_Tool = True Then DirectCast(Sys.TMD_Server, SyncClientHandler).Get_Data(Sync.eDataExchange.ChatBot_Log, Sys.DStore.Config.LastUpdate_ChatBot_Log)
            Result = ChatBot_Log_DataAccess.GetAll_s

        Catch ex As Exception
            Log.Log_Exception(ex, "Fehler beim Laden der Ld-Daten am Server")

        End Try
    End Sub

    Private Delegate Sub Invoke_Reset()

    Public Sub Reset_Data()
        Try
            Dim x As New Invoke_Reset(AddressOf Reset_Data_Invoker)
            ' Controls may only be touched on the UI thread, so the worker task queues the reset
            ' on the window's dispatcher instead of updating them itself.
            Me.Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Render, x)
        Catch
        End Try
    End Sub
    Private Sub Reset_Data_Invoker()
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)
        cntChatBot_Log.DataContext = Result
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me)

        Me.Close()
    End Sub

End Class
End Namespace
