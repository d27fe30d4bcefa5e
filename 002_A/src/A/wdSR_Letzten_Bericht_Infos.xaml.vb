Namespace A
    Public Class wdSR_Letzten_Bericht_Infos

        ''' <summary>
        ''' FileName is read only in Window_Loaded, so set it before the window is shown.
        ''' </summary>
        Public FileName As String = ""

        Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)

            txtOutput.Text = GB.I(20400) & FileName & GB.I(20471) & Environment.NewLine &
                             GB.I(20476) & Environment.NewLine &
                             GB.I(20732)
        End Sub

        Private Sub BtnÜbernehmen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
            Me.Close()
        End Sub

    End Class
End Namespace
