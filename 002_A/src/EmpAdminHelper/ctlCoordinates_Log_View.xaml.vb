Imports System.Windows
Imports System.Windows.Controls

Namespace EmpAdminHelper
Partial Public Class ctlCoordinates_Log_View
    Inherits UserControl

    ''' <summary>
    ''' Backing field; the getter returns the last value set, even if hiding the columns failed.
    ''' </summary>
    Private mFullColumnVisible As Visibility

    Public Property FullColumnVisible As Visibility
        Get
            Return mFullColumnVisible
        End Get
        Set
            mFullColumnVisible = Value
            ' Only Hidden changes the grid, and it hides the second and third columns. Other
            ' values are stored but never show columns again. If the grid has too few columns, the
            ' error is swallowed.
            Try
                If Value = Visibility.Hidden Then
                    dtgDaten.Columns(1).Visibility = Visibility.Hidden
                    dtgDaten.Columns(2).Visibility = Visibility.Hidden
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

End Class
End Namespace
