Imports System.Windows

Namespace A
Partial Public Class WinPlaytimePlayerInGameLog

    ''' <summary>
    ''' Columns 1 to 3 take the value, column 0 stays; a missing column is silently ignored.
    ''' </summary>
    Public Property FullColumnVisible As Windows.Visibility
        Get
            Return _FullColumnVisible
        End Get
        Set(value As Windows.Visibility)
            _FullColumnVisible = value
            Try
                dtgPlayfieldLog.Columns.Item(1).Visibility = value
                dtgPlayfieldLog.Columns.Item(2).Visibility = value
                dtgPlayfieldLog.Columns.Item(3).Visibility = value
            Catch ex As Exception

            End Try
        End Set
    End Property
    Dim _FullColumnVisible As Windows.Visibility


End Class
End Namespace
