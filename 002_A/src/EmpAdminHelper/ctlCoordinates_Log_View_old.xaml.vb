' Code-behind for a grid of coordinates-log entries, whose menu items and button act on the
' selected rows. For one row it opens a window that searches the entry's playfield within
' Distance, warps the configured Own_Player_ID there, or stores the entry as
' Sys.Saved_Coordinates. For several rows it copies them into a list and warps to each in turn on
' a background task. Each handler catches its exceptions, and only the warp paths log them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Threading
Imports System.Threading.Tasks


Namespace EmpAdminHelper
Partial Public Class ctlCoordinates_Log_View_old
    Inherits UserControl

    Private mFullColumnVisible As Visibility
    ''' <summary>
    ''' Search radius given to the things-around window when it opens; it is public and defaults to
    ''' 500.
    ''' </summary>
    Public Distance As Integer = 500

    Public Property FullColumnVisible As Visibility
        Get
            Return mFullColumnVisible
        End Get
        Set
            mFullColumnVisible = Value
            ' Columns 2 to 4 take the value. A grid with fewer columns throws at the first missing
            ' index and the error is swallowed, while columns already set keep the new value.
            Try
                dtgDaten.Columns(2).Visibility = Value
                dtgDaten.Columns(3).Visibility = Value
                dtgDaten.Columns(4).Visibility = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

    Private Sub mnuGetThingsAround_Click(sender As Object, e As Windows.RoutedEventArgs)
        Try
            ' Exit Try jumps past End Try, so nothing happens when no row is selected.
            If dtgDaten.SelectedItem Is Nothing Then Exit Try
            Dim Coordinates As clsCoordinates
            Dim Playfield As String
            ' The implicit conversion throws if the row is not a clsEntity_Coordinates_Log, and
            ' the empty catch hides that.
            Dim ActualCoordinatesLogEntry As clsEntity_Coordinates_Log = dtgDaten.SelectedItem
            Coordinates = ActualCoordinatesLogEntry.Coordinates
            Playfield = ActualCoordinatesLogEntry.Playfield
            ' Coordinates, playfield and distance are set before Show, so the window has them from
            ' the start.
            ' The coordinates log around the entry (wdEntityCordLogAnzeigen): Area_SearchAround is the playfield searched.
            Dim vwThingsAroundModalWindow As New Global.A.wdEntityCordLogAnzeigen With {.Coordinates = Coordinates, .Area_SearchAround = Playfield, .SearchAround_MaxDistance = Distance}
            ' Show is modeless, so the handler returns at once and several windows may stay open.
            vwThingsAroundModalWindow.Show()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub mnuWarpTo_Click(sender As Object, e As Windows.RoutedEventArgs)
        Try
            If dtgDaten.SelectedItem Is Nothing Then Exit Try
            Dim coordinatesLogEntity As clsEntity_Coordinates_Log = dtgDaten.SelectedItem
            Player_Edit.WarpTo(Sys.DStore.Config.Own_Player_ID, coordinatesLogEntity.Playfield, coordinatesLogEntity.Coordinates.NS, coordinatesLogEntity.Coordinates.Height, coordinatesLogEntity.Coordinates.EW, True, "life system admin warp to coordinates from coordinate log")
        Catch ex As Exception
            Log.Log_Exception(ex, NameOf(mnuWarpTo_Click))
        End Try

    End Sub

    Private Sub mnuSaveCoordinates_Click(sender As Object, e As Windows.RoutedEventArgs)
        SaveCoordinates()
    End Sub

    Private Sub btnSaveCoordinate_Click(sender As Object, e As Windows.RoutedEventArgs)
        SaveCoordinates()
    End Sub

    Private Sub SaveCoordinates()
        Try
            If dtgDaten.SelectedItem Is Nothing Then Exit Try
            Dim coordinatesLogEntity As clsEntity_Coordinates_Log = dtgDaten.SelectedItem
            ' Overwrites any earlier saved set. The label is built from the entry's Name, so a
            ' Name of X gives Coordinates Log - X.
            Sys.Saved_Coordinates = New clsSaved_Coordinates(coordinatesLogEntity.Playfield, coordinatesLogEntity.Coordinates.NS, coordinatesLogEntity.Coordinates.Height, coordinatesLogEntity.Coordinates.EW, "Coordinates Log - " & coordinatesLogEntity.Name)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub mnuWarpToSelected_Click(sender As Object, e As Windows.RoutedEventArgs)
        Dim coordinates_log_list As List(Of clsEntity_Coordinates_Log)
        Dim task As Task
        Try
            If dtgDaten.SelectedItems Is Nothing Then Exit Try

            ' Copying the live SelectedItems on the UI thread gives the background task a fixed
            ' list. An empty selection gives an empty list and no warps.
            coordinates_log_list = New List(Of clsEntity_Coordinates_Log)
            For Each obj As Object In dtgDaten.SelectedItems
                coordinates_log_list.Add(CType(obj, clsEntity_Coordinates_Log))
            Next
            ' The task is not awaited, so the handler returns while the warps continue.
            task = WarpToAsync(coordinates_log_list)
        Catch ex As Exception
            Log.Log_Exception(ex, "Error while doing warp to selected coordinates", "")
        End Try
    End Sub

    Function WarpToAsync(coordinates_log_list As List(Of clsEntity_Coordinates_Log)) As Task
        Dim ts As Tasks.Task
        ts = Task.Factory.StartNew(
            Sub()
                Try
                    WarpToSelected(coordinates_log_list)
                Catch ex As Exception
                    Log.Log_Exception(ex, "Error while warping to selected coordinates", "")
                End Try
            End Sub
        )
        Return ts
    End Function

    Sub WarpToSelected(coordinates_log_list As List(Of clsEntity_Coordinates_Log))
        Dim coordinatesLogEntity As clsEntity_Coordinates_Log
        Try

            For Each coordinatesLogEntity In coordinates_log_list
                Player_Edit.WarpTo(Sys.DStore.Config.Own_Player_ID, coordinatesLogEntity.Playfield, coordinatesLogEntity.Coordinates.NS, coordinatesLogEntity.Coordinates.Height, coordinatesLogEntity.Coordinates.EW, True, "life system admin warp to coordinates from coordinate log")
                ' Pauses 1.5 seconds after each warp, including the last. An exception ends the
                ' loop and skips the remaining entries.
                Thread.Sleep(1500)
            Next
        Catch ex As Exception
            Log.Log_Exception(ex, "Error while warping to selected coordinates", "")
        End Try

    End Sub

End Class
End Namespace
