' Runs the integrity check when the check button is pressed. The report text it returns fills the
' log box, a closing line is appended to it, and a message box announces that the check is done.
' The window size is restored on load and is stored only when the window is closed with the accept
' button.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization
Imports System.Xml.Serialization
Imports EmpAdminHelper

#End Region

Namespace A
Partial Public Class Win_IntegrityCheck

#Region " Windows Events "

  Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
    Sys.Sys.DStore.WindowSize_Col.Load(Me, "")
  End Sub
  Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
    Sys.Sys.DStore.WindowSize_Col.Save(Me, "")

    MyClass.Close()
  End Sub
  Private Sub btnCheck_Click(sender As Object, e As RoutedEventArgs)
    ' The assignment replaces any earlier log, so running the check again shows only the latest
    ' report.
    txtLog.Text = Integrity.Integrity.Integrity_Check()

    txtLog.Text &= GB.I(12713)  '"8. finished"

    Dim result As MsgBoxResult = MsgBox(GB.I(12744), MsgBoxStyle.Information, GB.I(12797)) '"Integritätsprüfung abgeschlossen", "Ergebnis'"
  End Sub

#End Region

End Class
End Namespace
