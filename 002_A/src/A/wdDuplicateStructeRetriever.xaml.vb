Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Input
Imports EmpAdminHelper
Imports EmpAdminHelper.Sync

Namespace A
''' <summary>
''' Duplicate structures (the main window's button of that name): lists the structures of the Struct store that are
''' not deleted and share name, kind and owner with at least one other, ordered by name, so copies of a structure
''' show up side by side. View only; a remote slave fetches the structures from its master first.
''' </summary>
Public Class wdDuplicateStructeRetriever

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        Load_Duplicates()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        Load_Duplicates()
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Close()
    End Sub

    ''' <summary>Reads the structures on a worker task behind the wait label and binds the duplicates.</summary>
    Private Async Sub Load_Duplicates()
        Mouse.OverrideCursor = Cursors.Wait
        txtOverlay.Visibility = Visibility.Visible
        Try
            Dim Rows As List(Of clsStructure) = Await Task.Run(Function() Get_Duplicates())
            dtgStructures.ItemsSource = Rows
        Catch ex As Exception
            Log.Log_Exception(ex, "wdDuplicateStructeRetriever", "")
        Finally
            Mouse.OverrideCursor = Nothing
            txtOverlay.Visibility = Visibility.Hidden
        End Try
    End Sub

    ''' <summary>
    ''' The structures that are not deleted and share name, kind (Typ) and owner (Owner_Typ, Owner_ID) with another
    ''' such structure, ordered by name and Id.
    ''' </summary>
    Private Shared Function Get_Duplicates() As List(Of clsStructure)
        If Sys.DStore.Config.Is_Remote_Slave_Tool Then
            CType(Sys.TMD_Server, SyncClientHandler).Get_Data(eDataExchange.GetStructures, Sys.DStore.Config.LastUpdate_Structures)
        End If
        Return Structure_DataAccess.GetAll_s().Cast(Of clsStructure)().
            Where(Function(s) Not s.Deleted).
            GroupBy(Function(s) New With {Key s.Name, Key s.Typ, Key s.Owner_Typ, Key s.Owner_ID}).
            Where(Function(g) g.Count() > 1).
            SelectMany(Function(g) g).
            OrderBy(Function(s) s.Name).ThenBy(Function(s) s.Id).ToList()
    End Function

End Class
End Namespace
