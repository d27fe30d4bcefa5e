Imports System.Windows

Namespace A
Partial Public Class WinPlaytimePlayerServerWise

    ''' <summary>
    ''' Hidden hides columns 1 and 2, keeping column 0; Visible never shows them again, and index
    ''' errors are ignored.
    ''' </summary>
    Public Property FullColumnVisible As Windows.Visibility
        Get
            Return _FullColumnVisible
        End Get
        Set(value As Windows.Visibility)
            _FullColumnVisible = value
            Try
                If value = Visibility.Hidden Then
                    dtgDaten.Columns.Item(1).Visibility = Visibility.Hidden
                    dtgDaten.Columns.Item(2).Visibility = Visibility.Hidden
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property
    Dim _FullColumnVisible As Windows.Visibility

End Class
End Namespace
