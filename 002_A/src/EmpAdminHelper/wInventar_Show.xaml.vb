Imports System.Windows

Namespace EmpAdminHelper
''' <summary>
''' Shows a list of inventory slots (the backpack backups' "show inventory" opens it in a window; callers knew it as
''' wInventar_Show, the name of its file). The grid shows Inventar_Col.
''' </summary>
Public Class ctrlInventar_Show

        Public Shared ReadOnly Inventar_ColProperty As DependencyProperty =
            DependencyProperty.Register("Inventar_Col", GetType(clsInventar_Col), GetType(ctrlInventar_Show))

        ''' <summary>The slots shown; the grid follows when it is set again.</summary>
        Public Property Inventar_Col As clsInventar_Col
            Get
                Return CType(GetValue(Inventar_ColProperty), clsInventar_Col)
            End Get
            Set(value As clsInventar_Col)
                SetValue(Inventar_ColProperty, value)
            End Set
        End Property

        Public Sub New()
            InitializeComponent()
            ' The grid's binding {Binding Inventar_Col} reads this control's own property.
            dtgDaten.DataContext = Me
        End Sub

        ''' <summary>
        ''' Sets the visibility of the Typ and Stufe columns.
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
