' Lets the user edit an inventory collection in a grid. The caller supplies Inventar before the
' window loads. Rows are filled by choosing an item in Window_Search_Item, by double-click or
' menu, or by pasting tab-separated clipboard rows with Ctrl+V; the menu can also empty selected
' rows. Window size is restored on load and saved by either button, and DialogResult tells the
' caller whether to accept the edits.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace EmpAdminHelper
Public Class Window_Item_Selector

    ''' <summary>
    ''' Must be set before Window_Loaded runs, because that handler binds it to the grid.
    ''' </summary>
    Public Inventar As clsInventar_Col
    Sub New()
        InitializeComponent()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        dtgItem.ItemsSource = Inventar
    End Sub

    Private Sub btnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = False
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = True
    End Sub

    Private Sub mnuChoose_Click(sender As Object, e As RoutedEventArgs)
        Call ChooseItem()
    End Sub

    Private Sub dtgItem_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        ChooseItem()
    End Sub

    ''' <summary>
    ''' Does nothing without a selected row. A dialog ID of 0 leaves the row untouched; the dialog's
    ''' own result is ignored. A chosen item resets the row to quantity 1 with zero ammo and
    ''' durability.
    ''' </summary>
    Private Sub ChooseItem()
        Dim dialog As Window_Search_Item
        Dim result As Boolean?

        If dtgItem.SelectedItem IsNot Nothing Then

            dialog = New Window_Search_Item(False)
            result = dialog.ShowDialog()

            'Ziel Daten eingeben
            If dialog.Selected_Item_ID <> 0 Then
                CType(dtgItem.SelectedItem, clsInventar).Item_ID = CInt(dialog.Selected_Item_ID)
                CType(dtgItem.SelectedItem, clsInventar).Menge = 1
                CType(dtgItem.SelectedItem, clsInventar).Ammo = 0
                CType(dtgItem.SelectedItem, clsInventar).Haltbarkeit = 0
                CType(dtgItem.SelectedItem, clsInventar).Refresh()
            End If

            dialog = Nothing

            ' Clearing and rebinding ItemsSource makes the grid re-read every row, so the edited
            ' values appear.
            dtgItem.ItemsSource = Nothing
            dtgItem.ItemsSource = Inventar
        End If
    End Sub

    Private Sub mnuRefresh_Click(sender As Object, e As RoutedEventArgs)
        dtgItem.ItemsSource = Nothing
        dtgItem.ItemsSource = Inventar
    End Sub

    Private Sub mnuEmpty_Click(sender As Object, e As RoutedEventArgs)
        For Each item1 In dtgItem.SelectedItems
            ' Rows rejected by Sys.IsRealItem are skipped; cleared rows keep their Ammo and
            ' Haltbarkeit.
            If Sys.IsRealItem(item1) = True Then
                With CType(item1, clsInventar)
                    .Item_ID = 0
                    .Menge = 0
                End With
            End If
        Next
    End Sub

    Private Sub dtgDaten_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles dtgItem.KeyDown
        Dim index As Integer

        Try
            ' Clipboard text is split into lines on LF, and each line into cells on Tab. A
            ' trailing CR is trimmed from each cell, and lines whose cells are all empty are
            ' dropped. Writing starts at the selected row, or row 0 if none is selected, and moves
            ' down one row per accepted line.
            If e.Key = Input.Key.V Then
                Select Case True
                    Case (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
                        'Zwischenablage auslesen
                        Dim items() As String = CStr(Clipboard.GetData(DataFormats.Text)).Split(ControlChars.Lf)

                        'Zeilen verarbeiten
                        Dim items2 As String()() = items.Select(Function(zeile) zeile.Split(ControlChars.Tab).Select(Function(zelle) If(zelle.Length > 0 AndAlso zelle(zelle.Length - 1) = ControlChars.Cr, zelle.Substring(0, zelle.Length - 1), zelle)).ToArray).Where(Function(zeile) zeile.Any(Function(zelle) zelle.Length > 0)).ToArray

                        'Zeilen durchgehen
                        Dim item() As String
                        Dim arrayIndex As Integer = 0
                        If dtgItem.SelectedItem IsNot Nothing Then
                            arrayIndex = dtgItem.SelectedIndex
                        End If
                        If arrayIndex < 0 Then
                            arrayIndex = 0
                        End If
                        For index = 0 To items2.Count - 1

                            'Limit 50 beachten
                            If index >= 49 Then Exit For
                            ' Clipboard lines beyond the grid's last row are ignored.
                            If arrayIndex >= dtgItem.Items.Count Then Exit For

                            item = items2(index)
                            'Richtige Länge?
                            If UBound(item) = 3 Then
                                'Liste Item füllen
                                dtgItem.Items.Item(arrayIndex).Item_ID = item(0)
                                dtgItem.Items.Item(arrayIndex).Menge = item(1)
                                dtgItem.Items.Item(arrayIndex).Ammo = item(2)
                                dtgItem.Items.Item(arrayIndex).Haltbarkeit = item(3)
                                Call dtgItem.Items.Item(arrayIndex).Refresh()
                                arrayIndex += 1

                            ElseIf UBound(item) = 6 Then
                                'Liste Item füllen
                                dtgItem.Items.Item(arrayIndex).Item_ID = item(1)
                                dtgItem.Items.Item(arrayIndex).Menge = item(3)
                                dtgItem.Items.Item(arrayIndex).Ammo = item(4)
                                dtgItem.Items.Item(arrayIndex).Haltbarkeit = item(5)
                                Call dtgItem.Items.Item(arrayIndex).Refresh()
                                arrayIndex += 1
                            End If
                        Next

                        'Aktualisieren
                        dtgItem.ItemsSource = Nothing
                        dtgItem.ItemsSource = Inventar

                        'Fertig
                        e.Handled = True

                End Select
            End If

        Catch ex As Exception
            ' index is the position in the filtered clipboard lines, not the grid row. Rows
            ' written before the error keep their new values.
            Dim msgres As MsgBoxResult = MsgBox("Zeile " & index & ": Kopiervorgang konnte nicht abgeschlossen werden.", MsgBoxStyle.Exclamation, "Fehler")
        End Try
    End Sub


End Class
End Namespace
