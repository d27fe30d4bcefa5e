Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys
Imports Microsoft.VisualBasic.Interaction

Namespace A
Public Class PlayfieldStatisticsWindow

#Region "Declarations"
    ''' <summary>
    ''' Filled by LoadData on a worker thread and read by AfterLoad on the UI thread. It stays
    ''' Nothing if the load throws.
    ''' </summary>
    Private _playfields As IEnumerable(Of BaseEntity)
    ''' <summary>
    ''' Groups the recent entries by playfield name. Each key becomes one chart.
    ''' </summary>
    Private _statPfDic As New Dictionary(Of String, List(Of clsStatistics_Playfield))

    Private Delegate Sub AfterLoadDelegate()

#End Region

#Region "Form Events"

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        FillDataAsync()
    End Sub
#End Region

#Region "Load Data"

    ''' <summary>
    ''' Asynchrones Füllen der Tabelle
    ''' </summary>
    Public Function FillDataAsync() As Tasks.Task
        ' The wait cursor and the raised overlay are reset at the end of AfterLoad.
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)
        ' DoWork runs on a thread-pool thread. Window_Loaded does not wait for the returned task.
        Return Tasks.Task.Factory.StartNew(AddressOf DoWork)
    End Function

    ''' <summary>
    ''' Mutlithreaded
    ''' </summary>
    Private Sub LoadData()
        Try
            ' In remote slave mode, the playfield statistics are first fetched from the server,
            ' starting from the last stored update time.
            If DStore.Config.Is_Remote_Slave_Tool Then
                TMD_Server.Get_Data(Sync.eDataExchange.Statistics_Playfield, DStore.Config.LastUpdate_Statistics_Playfield)
            End If
            _playfields = Statistics_Playfield_DataAccess.GetAll_s
        Catch ex As Exception
            Log.Log_Exception(ex, NameOf(PlayfieldStatisticsWindow), "")
        End Try
    End Sub

    ''' <summary>
    ''' Synchronize with current Main-Thread
    ''' </summary>
    Public Sub SetBinding()
        Try
            ' Posts AfterLoad to the UI thread, because the grid, panel and overlay may only be
            ' touched there.
            Dispatcher.BeginInvoke(DispatcherPriority.Render, New AfterLoadDelegate(AddressOf AfterLoad))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Everything made after the multithreaded part
    ''' </summary>
    Private Sub AfterLoad()
        txtOverlay.Content = "Erstelle Daten..."
        dtgStatPf.ItemsSource = _playfields

        Try
            ' If _playfields is Nothing, this loop throws and the catch logs it, but the cursor
            ' and overlay are still reset below.
            For Each cpf As clsStatistics_Playfield In _playfields
                If cpf.Playfield = "" Then Continue For

                Dim pfDateTime As Date = cpf.DateT

                ' Only entries from the last two days are kept. An entry from 47 hours ago passes,
                ' and one from 49 hours ago is skipped.
                If Not pfDateTime.AddDays(2) > Now Then Continue For

                If _statPfDic.ContainsKey(cpf.Playfield) Then
                    _statPfDic(cpf.Playfield).Add(cpf)
                Else
                    Dim pfList As New List(Of clsStatistics_Playfield)
                    pfList.Add(cpf)
                    _statPfDic.Add(cpf.Playfield, pfList)
                End If

            Next

            Dim monsterKeyList As List(Of String) = _statPfDic.Keys.ToList
            ' Sorting the keys makes the charts appear in order of playfield name.
            monsterKeyList.Sort()

            For Each sKey As String In monsterKeyList
                Dim cExp As New ChartPerformance()
                cExp.DataContext = _statPfDic(sKey)
                cExp.ctExpander.Header = sKey
                ctstPanel.Children.Add(cExp)
            Next
        Catch ex As Exception
            Log.Log_Exception(ex, NameOf(PlayfieldStatisticsWindow), "")
        End Try

        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)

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
            Log.Log_Exception(ex, NameOf(PlayfieldStatisticsWindow), "")
        Finally
            ' Runs from Finally, so AfterLoad also runs after a failed load and the overlay is
            ' always removed.
            SetBinding()
        End Try
    End Sub

End Class
End Namespace
