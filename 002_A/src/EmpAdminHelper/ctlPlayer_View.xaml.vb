Imports System.Windows
Imports System.Windows.Controls

Namespace EmpAdminHelper
Partial Public Class ctlPlayer_View
    Inherits UserControl

    ''' <summary>
    ''' Backing field; the getter returns the last value set, even if hiding failed.
    ''' </summary>
    Private mFullColumnVisible As Visibility

    Public Property FullColumnVisible As Visibility
        Get
            Return mFullColumnVisible
        End Get
        Set
            mFullColumnVisible = Value
            ' The fourth column (index 3) takes the value; a missing column is ignored.
            Try
                dtgPlayer.Columns(3).Visibility = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

End Class
End Namespace
