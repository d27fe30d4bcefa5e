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
            ' The second and third columns take the value. If the grid has too few columns, the
            ' error is swallowed.
            Try
                dtgDaten.Columns(1).Visibility = Value
                dtgDaten.Columns(2).Visibility = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

End Class
End Namespace
