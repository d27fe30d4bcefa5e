Imports System.Windows

Namespace EmpAdminHelper

    Public Class ctrlInventar_List

        ''' <summary>
        ''' Sets the visibility of the second and third columns. The grid generates its columns
        ''' itself, so before they exist the index fails and nothing changes.
        ''' </summary>
        Property FullColumnVisible As Visibility
            Get
                Return _FullColumnVisible
            End Get
            Set(value As Visibility)
                _FullColumnVisible = value

                Try
                    dtgDaten.Columns(1).Visibility = value
                    dtgDaten.Columns(2).Visibility = value
                Catch ex As Exception
                End Try
            End Set
        End Property

        Private _FullColumnVisible As Visibility

    End Class
End Namespace
