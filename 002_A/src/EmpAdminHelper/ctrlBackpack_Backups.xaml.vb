' Lists the backpack backups in a grid and lets the user restore, view or copy the inventory of
' the selected backup. A restore with direct connect and the player online runs in a background
' task that fetches the player's inventory from the game server and then replaces it or adds the
' backup's items. Otherwise the player is kicked, his binary file is downloaded, its slots are
' rewritten and uploaded, and the file is reloaded. Viewing opens the slots in a modal window, and
' copying puts them on the clipboard as XML.
Imports System.Threading.Tasks
Imports System.Windows

Namespace EmpAdminHelper

    Public Class ctrlBackpack_Backups

        ''' <summary>
        ''' Sets the visibility of the SteamID and Pfad columns.
        ''' </summary>
        Property FullColumnVisible As Visibility
            Get
                Return _FullColumnVisible
            End Get
            Set(value As Visibility)
                ' The field is stored before the columns are touched, so the value is kept even
                ' when the grid has no columns yet and the index throws into the empty Catch.
                _FullColumnVisible = value

                Try
                    dtgDaten.Columns(1).Visibility = value
                    dtgDaten.Columns(2).Visibility = value
                Catch ex As Exception
                End Try
            End Set
        End Property

        Private _FullColumnVisible As Visibility


        Private Sub mnuRestore_Click(sender As Object, e As RoutedEventArgs)

            Try
                ' Acts only when a row is selected; the cast expects every row to be a
                ' clsBackpack_Backup.
                If dtgDaten.SelectedItem IsNot Nothing Then
                    Restore_Backup(CType(dtgDaten.SelectedItem, clsBackpack_Backup))
                End If
            Catch ex As Exception
            End Try


        End Sub
        Sub Restore_Backup(Backup As clsBackpack_Backup)
            Try

                Dim tmpPlayer As clsPlayer = Sys.Sys.DStore.Player_Col.Find_SteamID(Backup.SteamID)
                ' The merge choice is asked once, before either restore path, so the online and
                ' offline restores both use it.
                Dim merge As Boolean = MsgBox("Möchten den Inventar Inhalt mergen?" & Environment.NewLine & "Wenn weitere Inventar Items auf dem Server sich befinden, sind sich erhalten, solange die Slots frei sind.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes

                ' Only this path restores while the player is online; Thread_Restore_Backup is not
                ' awaited, so this method returns before that restore is done.
                If Sys.Sys.DStore.Config.Direct_Connect Then
                    If tmpPlayer.Online Then
                        Thread_Restore_Backup(tmpPlayer, Backup, merge)
                        Exit Sub
                    End If
                End If

                If Sys.Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    Log.Log("Backups können so nicht wiederhergestellt werden.", Log.eTyp.Warning, "", False)
                    Exit Sub
                End If

                Dim tmpInventar As clsInventar
                Dim tmpRemote_Path As String = ""

                Log.Log("Player wird gekickt.", Log.eTyp.Log, "", False)
                ' The player is kicked and waited on before his file is downloaded and rewritten.
                Sys.Telnet_Con.Player_KickAndWait(tmpPlayer, "Remove_Balken")

                ' On a failed download the restore stops here and the player stays kicked.
                If Not Sys.FTransfer.Download_Player(tmpPlayer.ID, False, True) Then
                    Log.Log("Player wurde nicht erfolgreich heruntergeladen. Abbruch.", Log.eTyp.Warning, "", False)
                    Exit Sub
                End If
                ' The player's file in Pfad_Player, whatever its extension; Nothing when he has none.
                Dim tmpFile = GameFile.PlayerFile(tmpPlayer.ID)
                Dim tmpBinary As New clsBinary_File(tmpFile)

                If tmpFile IsNot Nothing AndAlso tmpBinary.Read_Datei(tmpRemote_Path) Then
                    ' A new clsPlayer is built from the downloaded binary and replaces the one
                    ' found by SteamID for the rest of the method.
                    tmpPlayer = New clsPlayer
                    tmpPlayer.FromBinary(tmpBinary, False)

                    '--- Binary Daten mergen oder einfügen.
                    If Not merge Then
                        'Binary daten löschen. und neu setzen
                        tmpPlayer.Inventar_Col.Clear()
                        For Each tmpInventar In Backup.Inventar_Col
                            tmpPlayer.Inventar_Col.Add(tmpInventar)
                        Next
                        tmpPlayer.Inventar_Col.FillUp()
                    Else
                        ' Each backup slot with a nonzero Item_ID goes into the first player slot
                        ' whose Item_ID is 0, and it is dropped when no slot is free. Example:
                        ' player slots 5,0,0 and backup slots 7,0,9 give 5,7,9.
                        tmpPlayer.Inventar_Col.FillUp()
                        For Each tmpInventar_Backup In Backup.Inventar_Col
                            If tmpInventar_Backup.Item_ID Then
                                For Each tmpInventar In tmpPlayer.Inventar_Col
                                    If tmpInventar.Item_ID = 0 Then
                                        tmpInventar.Item_ID = tmpInventar_Backup.Item_ID
                                        tmpInventar.Menge = tmpInventar_Backup.Menge
                                        tmpInventar.Ammo = tmpInventar_Backup.Ammo
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If

                    If Not Player_Edit.Upload_PlayerChange(tmpPlayer, tmpBinary, tmpRemote_Path, "", False, False, False) Then
                        Log.Log("Player wurde zurückgeschrieben :" & tmpRemote_Path, Log.eTyp.Warning, "", False)
                    End If


                Else
                    Log.Log("Player wurde zurückgeschrieben :" & tmpRemote_Path, Log.eTyp.Warning, "", False)
                End If


                ' The player's binary is reloaded in both branches, after the upload or after the
                ' failed read.
                GameFile.LoadPlayer_Binary(tmpPlayer.ID)
                Exit Sub
            Catch ex As Exception
                Log_Exception(ex, "", "")
            End Try

        End Sub

        Function Thread_Restore_Backup(Player As clsPlayer, Backup As clsBackpack_Backup, merge As Boolean) As Task
            ' Exceptions are logged inside the task, so they don't reach the caller.
            Return Task.Factory.StartNew(Sub()
                                             Try
                                                 Restore_Backup_Thread(Player, Backup, merge)
                                             Catch ex As Exception
                                                 Log_Exception(ex, "", "")
                                             End Try

                                         End Sub)
        End Function
        Sub Restore_Backup_Thread(Player As clsPlayer, Backup As clsBackpack_Backup, merge As Boolean)

            ' Nothing happens unless the server answers OK to the inventory request.
            If Sys.TMD_Server.GetInventoryAndWait(Player.Private_ID) = eTCPAntwortResult.OK Then

                If Not merge Then

                    ' Without merge the backup's slots are sent as the whole inventory.
                    Sys.TMD_Server.Player_SetInventory(Player.Private_ID, Backup.Inventar_Col)

                Else

                    Dim tmpCount As Integer = 0
                    Dim tmpFillupItems As New clsItem_Fillup_Col
                    Dim tmpPlatzItems As New clsInventar_Col

                    ' tmpCount counts every backup slot, empty ones too, so it is the slot's
                    ' position. Items in positions 1 to 49 are pushed to the player; items from
                    ' position 50 on are bought through BuyItem. Example: an item in position 50
                    ' goes into tmpFillupItems.
                    For Each tmpInventar As clsInventar In Backup.Inventar_Col
                        tmpCount += 1
                        If tmpInventar.Item_ID Then

                            If tmpCount <= 49 Then
                                tmpPlatzItems.Add(tmpInventar)
                            Else
                                tmpFillupItems.Add(New clsItem_Fillup(tmpInventar.Item_ID, tmpInventar.Menge))
                            End If

                        End If
                    Next

                    ' Count is used as a Boolean, so any nonzero count is True.
                    If tmpFillupItems.Count Then
                        Player_Edit.BuyItem(Player, tmpFillupItems, False, True)
                    End If
                    If tmpPlatzItems.Count Then
                        ' The messages shown to the player are passed along with the push.
                        Sys.TMD_Server.Player_ItemExchange_SecurityPush(Player.Private_ID, tmpPlatzItems, eMod_Comands.Give_Item_To_Player, "Item laden", "Das Inventar von %spielername% wurde geöffnet und Platzierbare Items werden gespeichert.", "Bitte Öffne das Inventar nicht wieder, bis die Items wieder in seinem Inventar sind.")
                    End If

                End If

            End If
        End Sub

        Private Sub mnuShow_Click(sender As Object, e As RoutedEventArgs)
            Try
                If dtgDaten.SelectedItem IsNot Nothing Then
                    ' The inventory view (ctrlInventar_Show) is a control; a plain window shows it.
                    Dim tmpItemColW As New Window With {
                        .Title = "Inventar",
                        .Width = 700, .Height = 500,
                        .Owner = Window.GetWindow(Me),
                        .WindowStartupLocation = WindowStartupLocation.CenterOwner,
                        .Content = New ctrlInventar_Show With {
                            .Inventar_Col = CType(dtgDaten.SelectedItem, clsBackpack_Backup).Inventar_Col.CopyInto()
                        }
                    }
                    ' ShowDialog blocks until the inventory window is closed.
                    tmpItemColW.ShowDialog()

                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub mnuCopyXmlToClipboard_Click(sender As Object, e As RoutedEventArgs)
            Try
                If dtgDaten.SelectedItem IsNot Nothing Then
                    Dim tmpXElement As New Xml.Linq.XElement("syncserializerobjectsitemb")
                    Dim AllItems As Boolean = MsgBox("Sollen alle Items kopiert werden?", MsgBoxStyle.YesNo, "Kopieren XML") = MsgBoxResult.Yes
                    Dim Pos As Integer = 1
                    For Each tmpitem In CType(dtgDaten.SelectedItem, clsBackpack_Backup).Inventar_Col.CopyInto()

                        ' When all items are copied, every slot keeps its own Platz. Otherwise
                        ' only slots with a nonzero Item_ID and Menge are kept and renumbered from
                        ' 1. Example: items in slots 3 and 7 get Platz 1 and 2.
                        If AllItems OrElse (tmpitem.Item_ID AndAlso tmpitem.Menge) Then
                            If Not AllItems Then
                                tmpitem.Platz = Pos
                            End If
                            tmpXElement.Add(tmpitem.ToXML)
                            Pos += 1
                        End If
                    Next
                    ' The clipboard receives the whole root element with its item children.
                    Clipboard.SetText(tmpXElement.ToString)
                End If
            Catch ex As Exception
                Log_Exception(ex, NameOf(mnuCopyXmlToClipboard_Click))
            End Try
        End Sub
    End Class
End Namespace
