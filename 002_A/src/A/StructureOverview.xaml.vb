Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper
Imports EmpAdminHelper.Sync

Namespace A
Partial Public Class StructureOverview

#Region "Properties"

    Public Source As Window

    Private cS As IEnumerable(Of BaseEntity)

#End Region


    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")

        ' Show panel & get/load data in background thread
        cntStructures.ParentWindow = Source
        ' Not awaited; errors inside the task are logged, not rethrown here.
        Dim t As Task = New_Task_GetData()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")

        Me.Close()
    End Sub

#Region "Background Tasks"

    ''' <summary>
    ''' Runs on the UI thread before the task starts. Show_Result sits in Finally, so the cursor and
    ''' overlay are reset even when loading throws.
    ''' </summary>
    Public Function New_Task_GetData() As Task
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)

        ' This lambda runs on a pool thread, so it must not touch controls; all UI work goes
        ' through the Dispatcher in Show_Result.
        Return Task.Factory.StartNew(Sub()
                                         Try
                                             GetData()
                                         Catch ex As Exception
                                             Log.Log_Exception(ex, "Allgemeiner Fehler im Hintergrund-Task", "")
                                         Finally
                                             ' Show Data
                                             Show_Result()
                                         End Try
                                     End Sub)
    End Function

    Private Sub GetData()
        Try
            ' Data
            If Sys.DStore.Config.Is_Remote_Slave_Tool Then CType(Sys.TMD_Server, SyncClientHandler).Get_Data(eDataExchange.GetStructures, Sys.DStore.Config.LastUpdate_Structures)
            ' If either step throws, cS keeps its previous value, so the old list (or Nothing on
            ' first load) is shown.
            cS = Structure_DataAccess.GetAll_s()
        Catch ex As Exception
            Log.Log_Exception(ex, "Allgemeiner Fehler in 'GetData'", "Fehler bei Daten-Verarbeitung")
        End Try
    End Sub

    Private Delegate Sub UpdateUIDelegate()

    Public Sub Show_Result()
        Try
            ' If overload then its very important to set DispatcherPriority to Render which is the highest.
            ' This way the UIThread will not get other operations with higher priority then Render, which also might make the
            ' waiting Render operation wait even longer (and the background scripts won't be interrupted until all other operations with higher
            ' prio have been processed!!). 
            ' Info: All user actions like mouse click come with a higher DispatcherPriority.
            Dim d_UpdateUI As New UpdateUIDelegate(AddressOf UpdateUI)
            ' Returns at once; UpdateUI runs later on the UI thread.
            Dim res As DispatcherOperation = Dispatcher.BeginInvoke(DispatcherPriority.Render, d_UpdateUI)
        Catch ex As Exception
            ' Hat noch funktioniert..
        End Try
    End Sub

    Private Sub UpdateUI()
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)

        cntStructures.DataContext = cS
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        Dim t As Task = New_Task_GetData()
    End Sub

#End Region

End Class
End Namespace
