Imports System.Windows

Namespace EmpAdminHelper

    Public Class ctrlInventar_List

        ''' <summary>
        ''' Only Hidden has an effect. The grid generates its columns itself, so before they exist
        ''' the index fails and nothing is hidden.
        ''' </summary>
        Property FullColumnVisible As Visibility
            Get
                Return _FullColumnVisible
            End Get
            Set(value As Visibility)
                _FullColumnVisible = value

                Try
                    If value = Visibility.Hidden Then
                        dtgDaten.Columns(1).Visibility = Visibility.Hidden
                        dtgDaten.Columns(2).Visibility = Visibility.Hidden
                    End If
                Catch ex As Exception
                End Try
            End Set
        End Property

        Private _FullColumnVisible As Visibility

    End Class
End Namespace
