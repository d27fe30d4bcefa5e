' Shows the chat-bot options in an editable grid, with each answer edited through a long-text
' dialog. In slave-to-local-database mode, loading fetches the options from the server into a
' shared temporary collection, marks the window orange and extends its title. Apply then sends
' that collection back to the server. Otherwise the grid edits the local store's collection
' directly, and is read-only for a slave tool.
Imports System.Windows
Imports System.Windows.Media
Imports EmpAdminHelper

Namespace A
Public Class wdDiscordHelper_TMD

   Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)

      Sys.Sys.DStore.WindowSize_Col.Load(Me, "")
      Me.dtgCBO.ItemsSource = Nothing

      If Sys.Sys.DStore.Config.Sync_Type = eSyncType.Slave_to_local_Database_Master_File Then

         ' If the server request fails, the window closes before any grid binding happens.
         Dim erg = CType(Sys.Sys.TMD_Server, SyncClientHandler).Get_Data(Sync.eDataExchange.ChatBotOption, Nothing)
         If erg <> eTCPAntwortResult.OK Then
            Me.Close()
            Exit Sub
         End If

         ' Guarantees a non-null collection for the grid and for the exchange call on apply.
         If Sys.Sys.tempChatBotOption Is Nothing = True Then
            Sys.Sys.tempChatBotOption = New clsChatBotOption_Col
         End If

         Me.dtgCBO.ItemsSource = Sys.Sys.tempChatBotOption
         Me.Title = Me.Title & GB.I(11757)
         Me.Background = New SolidColorBrush(Colors.Orange)

      Else
         Me.dtgCBO.ItemsSource = Sys.Sys.DStore.ChatBotOption_Col
         Me.dtgCBO.IsReadOnly = Sys.Sys.DStore.Config.Is_Slave_Tool
      End If

   End Sub

   Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)

      ' Removes the suffix that was added to the title in slave mode before saving the window
      ' size.
      Sys.Sys.DStore.WindowSize_Col.Save(Me, Replace(Me.Title, GB.I(11757), ""))

      If Sys.Sys.DStore.Config.Sync_Type = eSyncType.Slave_to_local_Database_Master_File Then
         Synchronization.Exchange_ChatBotOption(Sys.Sys.tempChatBotOption, clsMasterEntity.eSync_Action.Update_Or_Insert, 0)
      End If

      Me.Close()
   End Sub

   Private Sub mnuEditAnswer_Click(sender As Object, e As RoutedEventArgs)
      Call edit()
   End Sub

   Private Sub dtgCBO_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
      Call edit()
   End Sub

   Private Sub edit()
      ' Does nothing unless IsRealItem accepts the current selection.
      If Sys.Sys.IsRealItem(dtgCBO.SelectedItem) = False Then Exit Sub
      Dim ele = CType(dtgCBO.SelectedItem, clsChatBotOption)
      Dim dia As New wdEnterLongText
      dia.TextPreset = ele.Answer
      dia.Title = GB.I(41710)
      ' The answer changes only when the dialog returns True, so cancelling leaves it as it was.
      If dia.ShowDialog = True Then
         ele.Answer = CStr(dia.Text_Feld)
      End If
   End Sub

End Class
End Namespace
