' Sets the language of every WPF element to the current culture at startup, so bound numbers and
' dates use the user's locale, and reports startup failures in a message box. Unhandled exceptions
' on the UI dispatcher are logged with their full text and then shown to the user.
Imports System.Globalization
Imports System.Windows

Namespace EmpAdminHelper
Partial Public Class App
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Try
            ' Without this override, WPF formats bound values as en-US whatever the system culture
            ' is.
            FrameworkElement.LanguageProperty.OverrideMetadata(GetType(FrameworkElement), New FrameworkPropertyMetadata(Markup.XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.Name)))
        Catch ex As Exception
            Dim Ergebnis As MessageBoxResult = MessageBox.Show("Das Programm konnte nicht gestartet werden." & ex.Message)
        End Try

    End Sub

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden>
        Get
            ' Builds a new AssemblyInfo on each access, read from the running assembly.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
        End Get
    End Property

    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        Log.Log_Exception(e.Exception, "Unbehandelter Fehler:", "")

        Dim msgres As MsgBoxResult = MsgBox("Unbehandelter Fehler:" & Environment.NewLine & e.Exception.ToString(), MsgBoxStyle.Critical, "Fehler")

    End Sub
End Class
End Namespace
