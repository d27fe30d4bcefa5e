' Runs one-off item ID migrations from a WPF window. Each migration moves any item ID from 2048 to
' 4096 up by 2048, applied to item icon file names, inventory template files, autominer records
' and player inventories, plus a live preview for typed ID lists. The autominer/player conversion
' runs on a worker task behind an overlay. The worker and the UI thread share errTxt, and the
' overlay is hidden through the window's Dispatcher, which then shows either the collected errors
' or a success message.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EmpAdminHelper

Namespace A
Public Class DataMigrationWindow

  ''' <summary>
  ''' Collects error text from the background conversion for HideOverlay to show; it is cleared
  ''' before each run so the final message covers only that run.
  ''' </summary>
  Dim errTxt As String = ""

  ''' <summary>
  ''' Parameterless delegate, so HideOverlay can be queued on the window's Dispatcher.
  ''' </summary>
  Private Delegate Sub HideOverlayDelegate()

  Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
    ' Passes this window to the stored window-size collection once it has loaded.
    Sys.Sys.DStore.WindowSize_Col.Load(Me, "")

  End Sub

  ''' <summary>
  ''' Sets the wait cursor and shows the overlay on the UI thread, then runs Do_Convert_Data on a
  ''' worker task. The finally block hides the overlay whether the work succeeds or throws.
  ''' </summary>
  Public Function ShowOverlay() As Task
    Mouse.OverrideCursor = Cursors.Wait
    txtOverlay.Visibility = Visibility.Visible
    ' Places the overlay above the other controls so they stay covered while the work runs.
    Panel.SetZIndex(txtOverlay, 1000)

    Return Task.Factory.StartNew(Sub()
                                   Try
                                     Do_Convert_Data()
                                   Catch ex As Exception
                                     Log.Log_Exception(ex, GB.I(17089), "")
                                     errTxt &= ex.ToString & Environment.NewLine
                                   Finally
                                     Invoke_HideOverlay()
                                   End Try
                                 End Sub)
  End Function

  ''' <summary>
  ''' Called from the worker thread, and WPF controls may only be touched on their Dispatcher
  ''' thread, so HideOverlay is posted there at Render priority. Any exception from posting is
  ''' swallowed.
  ''' </summary>
  Public Sub Invoke_HideOverlay()
    Try
      Dim dlg As New HideOverlayDelegate(AddressOf HideOverlay)
      Dim op = Me.Dispatcher.BeginInvoke(DispatcherPriority.Render, dlg)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Runs on the UI thread: restores the cursor, hides the overlay and reports either errTxt or
  ''' success.
  ''' </summary>
  Private Sub HideOverlay()
    Mouse.OverrideCursor = Nothing
    txtOverlay.Visibility = Visibility.Hidden
    Panel.SetZIndex(txtOverlay, 0)

    If errTxt <> "" Then
      Dim res = MsgBox(GB.I(16686) & Environment.NewLine & errTxt, MsgBoxStyle.Exclamation, Title)
    Else
      MsgBox(GB.I(16834), MsgBoxStyle.Information, Title)
    End If
  End Sub


#Region "Icon Dateinamen ohne Item-ID anpassen"  ' =================================================
  ''' <summary>
  ''' After confirmation, renames each matching file in the items folder from its item ID to that
  ''' item's DevName plus .jpg. Files with no matching item, or whose item ID is 0, are only logged.
  ''' Finally it logs every active item that still has no DevName image in the folder.
  ''' </summary>
  Private Sub btnConvert_Icons_Click(sender As Object, e As RoutedEventArgs)
    Try
      Dim res = MsgBox(GB.I(15299), MsgBoxStyle.YesNo, Title)
      If res = MsgBoxResult.No Then Exit Sub

      Dim dirPath = Sys.Sys.Pfad_Items
      If IO.Directory.Exists(dirPath) = False Then Exit Sub

      Dim Dir As New DirectoryInfo(dirPath)
      Dim Files = Dir.GetFiles(GB.I(15429))
      For i = 0 To Files.Length - 1
        Dim foundItem = (From it In Sys.Sys.DStore.Item_Col Where it.ID = Path.GetFileNameWithoutExtension(Files(i).Name)).FirstOrDefault
        If IsNothing(foundItem) = False AndAlso foundItem.ID <> 0 Then
          Rename(Files(i).FullName, Files(i).DirectoryName & "\" & foundItem.DevName & ".jpg")

        Else
          Log.Log(GB.I(15452) & Files(i).Name, Log.eTyp.Exclamation, "", False)
        End If
      Next

      ' Prüfen, ob alle Items
      For Each it In From tt In Sys.Sys.DStore.Item_Col Where tt.Aktiv
        If File.Exists(dirPath & "\" & it.DevName & ".jpg") = False Then
          Log.Log(GB.I(15489) & it.DevName, Log.eTyp.Exclamation, "", False)
        End If
      Next

      MsgBox(GB.I(15528), MsgBoxStyle.Information, Title)
    Catch ex As Exception
      Log.Log_Exception(ex, GB.I(15575), "")
    End Try

  End Sub
#End Region

#Region "Itemliste in Inventarlisten in Backupdateien"  ' ==========================================
  ''' <summary>
  ''' For each file in the inventory folder, reloads every inventory element, shifts its item ID if
  ''' it lies in range, and overwrites the same file with XML rebuilt from the collection.
  ''' </summary>
  Private Sub btnConvert_InventoryTemplates_Click(sender As Object, e As RoutedEventArgs)
    Dim res = MsgBox(GB.I(15602), MsgBoxStyle.YesNo, Title)
    If res = MsgBoxResult.No Then Exit Sub

    Try

      Dim Dir As New DirectoryInfo(Sys.Sys.Pfad_Inventory)
      Dim Files = Dir.GetFiles
      For Each fi In Files
        Dim xml = XElement.Load(fi.FullName)
        Dim invCol As New clsInventar_Col
        For Each x In xml.Elements(GB.I(2623))
          Dim inv As New clsInventar
          inv.FromXML(x)
          If inv.Item_ID <> 0 Then
            ' Both bounds are inclusive: 2048 becomes 4096, 3000 becomes 5048, 4096 becomes 6144,
            ' and 2047 or 4097 stay as they are. ID 0 is skipped by the outer check.
            If inv.Item_ID >= 2048 AndAlso inv.Item_ID <= 4096 Then
              inv.Item_ID += 2048
            End If
          End If
          invCol.Add(inv)
        Next

        ' Speicher neu schreiben
        Dim invXML = New XElement(GB.I(15766))
        For Each Inv In invCol
          invXML.Add(Inv.ToXML)
        Next
        Dim doc = New XDocument(New XDeclaration("1.0", "utf-8", "yes"), invXML)
        doc.Save(fi.FullName)
      Next

      MsgBox(GB.I(15783), MsgBoxStyle.Information, Title)

    Catch ex As Exception
      Log.Log_Exception(ex, GB.I(15858), "")
    End Try

  End Sub
#End Region


#Region "Anpassung aller clsAutoMiner- und clsInventar-Items in den Spielerinventardaten mit "  ' ==

  ''' <summary>
  ''' The task returned by ShowOverlay is not awaited, so this handler returns at once while the
  ''' worker runs.
  ''' </summary>
  Private Sub btnConvert_Data_Click(sender As Object, e As RoutedEventArgs)
    Dim res = MsgBox(GB.I(15913), MsgBoxStyle.YesNo, Title)
    If res = MsgBoxResult.No Then Exit Sub
    errTxt = ""
    ShowOverlay()
  End Sub

  ''' <summary>
  ''' First pass: shifts each autominer's mining item, logs any result that matches no item (old and
  ''' new ID), and saves every 100 records plus once after the loop for the remainder. Second pass:
  ''' applies the same shift to each player's inventory entries.
  ''' </summary>
  Private Sub Do_Convert_Data()

    Try
      Dim num_Found = 0
      Dim itemID = 0

      Using da As New Autominer_DataAccess
        For Each d As clsAutoMiner In da.GetAll
          num_Found += 1
          itemID = d.Mining_Item
          If itemID = 0 Then Continue For

          If itemID >= 2048 AndAlso itemID <= 4096 Then
            d.Mining_Item += 2048
          End If

          Dim foundItem = (From i In Sys.Sys.DStore.Item_Col Where i.ID = d.Mining_Item).FirstOrDefault
          If IsNothing(foundItem) OrElse foundItem.ID = 0 Then
            Log.Log(String.Format(GB.I(16217), itemID, d.Mining_Item), Log.eTyp.Exclamation, "", False)
          End If

          ' num_Found is counted before the zero-item skip, so skipped records also advance the
          ' batch counter.
          If num_Found Mod 100 = 0 Then
            da.SaveChanges()
          End If
        Next
        da.SaveChanges()
      End Using

      num_Found = 0

      For Each pl In Sys.Sys.DStore.Player_Col
        For Each inv In pl.Inventar_Col
          itemID = inv.Item_ID
          If itemID = 0 Then Continue For
          If itemID >= 2048 AndAlso itemID <= 4096 Then
            inv.Item_ID += 2048
          End If
          Dim foundItem = (From i In Sys.Sys.DStore.Item_Col Where i.ID = inv.Item_ID).FirstOrDefault
          If IsNothing(foundItem) OrElse foundItem.ID = 0 Then
            Log.Log(String.Format(GB.I(16431), itemID, inv.Item_ID), Log.eTyp.Exclamation, "", False)
          End If
        Next
      Next


    Catch ex As Exception
      Log.Log_Exception(ex, GB.I(16653), "")
      ' Catching here means ShowOverlay's own catch only sees failures outside this method; either
      ' way the text ends up in the final message.
      errTxt &= ex.ToString & Environment.NewLine
    End Try

  End Sub

#End Region

  ''' <summary>
  ''' Splits the text on commas and drops entries that are not numeric. Each remaining ID is shifted
  ''' like the migrations, and the resulting IDs and names fill the two boxes. The new IDs are also
  ''' copied to the clipboard. IDs with no item appear between markers in the names. Example:
  ''' "3000,10" gives 5048 and 10.
  ''' </summary>
  Private Sub txtOldIDs_TextChanged(sender As Object, e As TextChangedEventArgs)
    Try
      Dim id As Integer
      Dim oldIDs = txtOldIDs.Text.Split(","c)
      Dim newIDs = ""
      Dim newNames = ""
      Dim foundItem As clsItem
      For Each s In oldIDs
        If IsNumeric(s) Then
          id = CInt(Val(s))
          If id >= 2048 AndAlso id <= 4096 Then
            id += 2048
          End If

          If newIDs <> "" Then
            newIDs &= GB.I(16945)
          End If
          newIDs &= CStr(id)

          foundItem = (From it In Sys.Sys.DStore.Item_Col Where it.ID = id).FirstOrDefault
          If newNames <> "" Then
            newNames &= GB.I(16945)
          End If
          If foundItem IsNot Nothing AndAlso foundItem.ID <> 0 Then
            newNames &= foundItem.Name
          Else
            newNames = newNames & GB.I(16950) & CStr(id) & GB.I(16950)
          End If
        End If
      Next
      txtNewIDs.Text = newIDs
      txtNewIDNames.Text = newNames
      Clipboard.SetText(newIDs)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Calls a method on the sender by name at runtime, so one handler serves any control that has
  ''' it.
  ''' </summary>
  Private Sub Txt_SelectAll(sender As Object, e As RoutedEventArgs)
    If sender IsNot Nothing Then
      CallByName(sender, GB.I(15103), CallType.Method)
    End If
  End Sub

  ''' <summary>
  ''' Reads a property of the sender by name. When it is false, the mouse press is marked handled
  ''' and a method is called by name instead; otherwise the press proceeds normally.
  ''' </summary>
  Private Sub Txt_SelectivelyIgnoreMouseButton(sender As Object, e As MouseButtonEventArgs)
    If sender IsNot Nothing Then
      If Not CallByName(sender, GB.I(15122), CallType.Get) Then
        e.Handled = True
        CallByName(sender, GB.I(15165), CallType.Method)
      End If
    End If
  End Sub


End Class
End Namespace
