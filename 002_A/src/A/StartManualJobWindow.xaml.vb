' Shows one timetable entry for confirmation and, on OK, starts it once by hand: through
' Synchronization.Run_TimeTable when Use_Synchronization is set, otherwise through the local
' timers. Both buttons store the window size first.
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class StartManualJobWindow
    Public Timetable As clsTimetable

    Public Use_Synchronization As Boolean = False

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        Me.DataContext = Timetable
    End Sub


    Private Sub btnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        DialogResult = False

    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")

        If Use_Synchronization = True Then
            Synchronization.Run_TimeTable(Timetable)

        Else
            Sys.Timers.StartTimeTableEintrag(Timetable, False)
        End If
        DialogResult = True
    End Sub
End Class
End Namespace
