' Shows the private messages from a chat collection that the caller passes to Update_ChatList.
' Double-clicking a row hands the selected item to the delegate the caller has assigned, and
' nothing happens if no delegate is set.
Imports System.Windows
Imports EmpAdminHelper

Namespace A
Public Class wdChatallarme
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me)
    End Sub

    Public Property delegate_AddChat As ctlServerConsole.AddChatDelegate

    Public Sub Update_ChatList(ChatClass As clsChat_Col)

        ' The grid is cleared first, so a Nothing collection leaves it empty instead of showing
        ' the previous list.
        dtgChat.ItemsSource = Nothing
        If ChatClass IsNot Nothing Then
            Try
                ' The deferred query keeps only private messages in either direction, from me or
                ' from the other side, and its filter runs when the grid enumerates it.
                dtgChat.ItemsSource = From Element In ChatClass
                                      Where Element.Type = eChat_Type.PM_From_Me Or Element.Type = eChat_Type.PM_From_Other

            Catch ex As Exception
                Log.Log_Exception(ex, "Fehler beim Laden der Chatliste")
            End Try
        End If
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me)
        dtgChat.ItemsSource = Nothing

        Me.Close()
    End Sub

    Private Sub DtgChat_OnMouseDoubleClick(sender As Object, e As Windows.Input.MouseButtonEventArgs)
        If dtgChat.SelectedItem IsNot Nothing Then
            Try
                If delegate_AddChat IsNot Nothing Then
                    delegate_AddChat.Invoke(dtgChat.SelectedItem)
                End If
            Catch ex As Exception
                Log.Log_Exception(ex, "Fehler")
            End Try
        End If
    End Sub
End Class
End Namespace
