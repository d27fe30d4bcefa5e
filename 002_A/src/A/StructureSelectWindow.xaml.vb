' Dialog for picking one structure. On load it hands Parent to the list control, then fills the
' list in the background. Load_Structures shows a wait overlay, a task runs LoadData, and
' DisplayData dispatches Set_Data back to the UI thread to bind the list. Übernehmen stores the
' grid's selected row in Strucutre and ends the dialog with True.
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
Public Class StructureSelectWindow
    ''' <summary>
    ''' Set before showing; Window_Loaded passes it on as cntStructures.ParentWindow.
    ''' </summary>
    Public Parent As Window


    Private _StructureStapel As IEnumerable(Of BaseEntity)
    ''' <summary>
    ''' Stays Nothing unless Übernehmen is pressed, and may still be Nothing when no row is
    ''' selected.
    ''' </summary>
    Public Strucutre As clsStructure = Nothing

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        cntStructures.ParentWindow = Parent
        Dim loadTask As Task = Load_Structures()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Strucutre = cntStructures.dtgBuilding.SelectedItem
        Me.DialogResult = True
    End Sub

    Public Function Load_Structures() As Task
        ' Den Mauszeiger auf “Wartemodus” umschalten
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        Panel.SetZIndex(txtOverlay, 1000)
        Return Task.Factory.StartNew(Sub()
                                         Try
                                             LoadData()
                                         Catch ex As Exception
                                             Log.Log_Exception(ex, "Structure.Load() Error 2", "")
                                         Finally
                                             DisplayData()
                                         End Try
                                     End Sub)
    End Function
    Private Sub LoadData()
        Try
            ' A thrown error is logged and leaves _StructureStapel Nothing, so the list is bound
            ' to Nothing.
            _StructureStapel = Structure_DataAccess.GetAll_s()
        Catch ex As Exception
            Log.Log_Exception(ex, "Structure.Load() Error 1", "")
        End Try
    End Sub
    Sub DisplayData()
        Try
            Dim updateAction = New SetDataDelegate(AddressOf Set_Data)
            ' Me.Dispatcher belongs to this window's UI thread; Set_Data must run there because it
            ' touches the cursor and controls.
            Dim hh As DispatcherOperation = Me.Dispatcher.BeginInvoke(DispatcherPriority.Render, updateAction)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Set_Data()
        ' Den Mauszeiger auf “Normalmodus” setzen
        Mouse.OverrideCursor = Nothing
        txtOverlay.Visibility = Visibility.Hidden
        Panel.SetZIndex(txtOverlay, 0)

        cntStructures.DataContext = _StructureStapel
    End Sub

    Private Delegate Sub SetDataDelegate()

End Class
End Namespace
