' Searches every player structure's coordinate log on a background task and shows the structures
' whose entries repeatedly form a four-step back-and-forth pattern. ParentWindow must be set
' before loading, because it is passed on to the result control. The worker fills StructureList,
' and UpdateTree reads it on the UI thread only after the analysis has finished.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
Public Class ZerhackerAnalysisWindow
    Public ParentWindow As Window
    Private Delegate Sub UpTDelegate()
    Private StructureList As List(Of clsStructure)

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")

        cntStructures.ParentWindow = ParentWindow

        ' The task is not awaited, so loading returns at once while the analysis runs.
        Dim _task = R_Proc()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")

        Me.Close()
    End Sub

    Public Function R_Proc() As Task
        ' The wait cursor and overlay are raised on the UI thread before the worker starts; only
        ' UpdateTree clears them.
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)
        Return Task.Factory.StartNew(Sub()
                                         Try
                                             Zerhacker_Analyse()
                                         Catch ex As Exception
                                             Log.Log_Exception(ex, GB.I(22618), "")
                                         Finally
                                             ' Runs even after a failure, so the overlay always
                                             ' comes down, possibly showing a partial list.
                                             UpdateStructureList()
                                         End Try
                                     End Sub)
    End Function

    Private Sub Zerhacker_Analyse()
        Try
            StructureList = New List(Of clsStructure)
            Dim n, MatchCount As Integer
            Dim LogList As List(Of clsEntity_Coordinates_Log)
            Dim ListLog As List(Of clsEntity_Coordinates_Log)

            MatchCount = 0

            ListLog = Entity_Coordinates_Log_DataAccess.GetAll_s
            For Each _str In Structure_DataAccess.Get_AllPlayerStructures_s
                MatchCount = 0

                LogList = (From x In ListLog Where x.ID = _str.ID).ToList

                For n = 0 To LogList.Count - 1
                    ' For each run of four entries n-3 to n: n and n-1 share hour and minute, n-2
                    ' and n-3 share hour and minute, and n matches n-2 and n-1 matches n-3 in
                    ' playfield and EW. Example: 10:05 A/1, 10:05 B/2, 10:07 A/1, 10:07 B/2 gives
                    ' one match at n=3.
                    If n >= 3 Then
                        Select Case LogList(n).DateT.Hour = LogList(n - 1).DateT.Hour
                            Case True
                                If LogList(n).DateT.Minute = LogList(n - 1).DateT.Minute Then
                                    If LogList(n - 2).DateT.Hour = LogList(n - 3).DateT.Hour Then
                                        If LogList(n - 2).DateT.Minute = LogList(n - 3).DateT.Minute Then
                                            If LogList(n).Playfield = LogList(n - 2).Playfield Then
                                                If LogList(n - 1).Playfield = LogList(n - 3).Playfield Then
                                                    If LogList(n).EW = LogList(n - 2).EW Then
                                                        If LogList(n - 1).EW = LogList(n - 3).EW Then
                                                            MatchCount = MatchCount + 1
                                                            ' Stops at the fourth match, the fewest that pass
                                                            ' the test below, so a structure needs at least
                                                            ' seven log entries to be listed.
                                                            If MatchCount > 3 Then Exit For
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                Next

                If MatchCount > 3 Then StructureList.Add(_str)
            Next
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(22401), "")
        End Try
    End Sub

    Public Sub UpdateStructureList()
        Try
            ' The controls belong to the UI thread, so UpdateTree is queued there instead of being
            ' called from the worker.
            Dim up As New UpTDelegate(AddressOf UpdateTree)
            Dim _asyn = Dispatcher.BeginInvoke(DispatcherPriority.Render, up)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UpdateTree()
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)
        cntStructures.DataContext = StructureList
    End Sub
End Class
End Namespace
