Imports System.Windows

Namespace A
''' <summary>Shows a longer text read-only (the console's command help, the licence).</summary>
Public Class wdTextAnzeige

    ''' <summary>The text shown.</summary>
    Public Property Text_Feld As String
        Get
            Return txtText.Text
        End Get
        Set(value As String)
            txtText.Text = value
        End Set
    End Property

    Private Sub btnSchliessen_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

End Class
End Namespace
