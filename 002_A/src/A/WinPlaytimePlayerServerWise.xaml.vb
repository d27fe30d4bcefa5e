Imports System.Windows

Namespace A
Partial Public Class WinPlaytimePlayerServerWise

    ''' <summary>
    ''' Columns 1 and 2 take the value, column 0 stays; index errors are ignored.
    ''' </summary>
    Public Property FullColumnVisible As Windows.Visibility
        Get
            Return _FullColumnVisible
        End Get
        Set(value As Windows.Visibility)
            _FullColumnVisible = value
            Try
                dtgDaten.Columns.Item(1).Visibility = value
                dtgDaten.Columns.Item(2).Visibility = value
            Catch ex As Exception

            End Try
        End Set
    End Property
    Dim _FullColumnVisible As Windows.Visibility

End Class
End Namespace
