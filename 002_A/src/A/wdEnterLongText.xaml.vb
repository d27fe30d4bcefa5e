Imports System.Windows

Namespace A
''' <summary>Edits a text of several lines; the caller reads Text_Feld when ShowDialog returned True.</summary>
Public Class wdEnterLongText

    ''' <summary>The text the box starts with.</summary>
    Public Property TextPreset As String = ""

    ''' <summary>The text in the box.</summary>
    Public ReadOnly Property Text_Feld As String
        Get
            Return txtText.Text
        End Get
    End Property

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        txtText.Text = TextPreset
        txtText.Focus()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = True
    End Sub

End Class
End Namespace
