' Edits the item list in a grid that can be read-only, and returns the ID of the chosen item.
' Window_Loaded builds a DataGridEditor over Item_DataAccess, and the lock check and constructor
' options decide through Show_All whether the grid is editable. Show_All also picks whether the
' LoadValues handler loads all items or only active ones. Ctrl+F and F3 search the grid rows, the
' context menu deletes rows, and the accept button saves, releases the table lock and reloads
' DStore's items before closing.
Imports System.Windows
Imports System.Windows.Input
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys

Namespace A
Public Class wdItem_Edit

    Public SelectedItemID As Long = 0
    Dim Search_Text As String = ""
    ''' <summary>
    ''' Kept between searches, so F3 repeats the last Ctrl+F text; a cancelled dialog leaves it
    ''' unchanged.
    ''' </summary>
    Dim Show_All As Boolean = True
    ''' <summary>
    ''' Set up in Window_Loaded; every handler below that uses it assumes the window has already
    ''' loaded.
    ''' </summary>
    Dim Item_DA As Item_DataAccess

    Private Const LockTableName As String = "wdItem_Edit"

    ''' <summary>
    ''' OptionParam seeds Show_All, but a remote slave tool always forces Show_All to False and
    ''' makes the grid read-only, whatever the caller passes.
    ''' </summary>
    Public Sub New(Optional OptionParam As Boolean = True)

        ' This call is required by the designer.
        InitializeComponent()
        Show_All = OptionParam
        If (DStore.Config.Is_Remote_Slave_Tool = True) Then
            Show_All = False
            dtgItem.IsReadOnly = True
        End If
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private WithEvents dtgEdit As DataGridEditor

    ''' <summary>
    ''' Steps run in order: restore the window size, create the editor, check the lock, set CanEdit
    ''' from Show_All, then load the data.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Dim D = DStore
        Dim C = D.WindowSize_Col
        C.Load(Me)

        Dim S = GB.I(42781)
        Item_DA = New Item_DataAccess

        dtgEdit = New DataGridEditor(Me, Item_DA, S, dtgItem, txtOverlay)
        ' If CheckLock returns False, Show_All becomes False, so the grid ends up read-only below.
        Dim lo As Boolean = dtgEdit.CheckLock()

        If lo = False Then
            Show_All = False
        End If

        dtgEdit.CanEdit = Show_All 'Sperre, wenn schreibgeschützt
        ' The rows are filled by dtgEdit_LoadDataAsync, which handles the editor's LoadValues
        ' event.
        Dim lf = dtgEdit.LoadData


        If (Show_All = False) Then 'Bereits editiert zur Sperre des Tabs.

            dtgItem.IsReadOnly = True
        End If


    End Sub

    ''' <summary>
    ''' The editor is unloaded and dropped here, so it must not be used after this handler runs.
    ''' </summary>
    Private Sub Window_Closed(sender As Object, e As EventArgs)

        'wird gesperrt, so bremse ich es hier aus
        dtgEdit.Unload()
        dtgEdit = Nothing

    End Sub

    ''' <summary>
    ''' Changes are saved before the table lock is released, and DStore reloads its items only after
    ''' both, so it reads the saved state.
    ''' </summary>
    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me)

        Try
            ' SelectedItemID takes the ID of the selected item only; with no selection, SelectedItemID keeps its previous
            ' value (0 by default).
            If (Not dtgItem.SelectedItem Is Nothing) Then
                SelectedItemID = DirectCast(dtgItem.SelectedItem, clsItem).ID
            End If
        Catch ex As Exception

        End Try

        dtgEdit.SaveChanges()
        dtgEdit.Unlock_just_TableLock()

        DStore.ReloadItems()

        Close()

    End Sub

    Private Sub dtgEdit_LoadDataAsync(ByRef breakEvent As Boolean) Handles dtgEdit.LoadValues
        Try
            ' Set before loading starts, so the flag stays True even if GetAll throws.
            breakEvent = True

            ' With Show_All True every item is loaded; otherwise only GetAll_Aktiv rows are shown.
            If (Show_All = True) Then
                dtgEdit.Data = Item_DA.GetAll
            Else
                dtgEdit.Data = Item_DA.GetAll_Aktiv
            End If

        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(42804))
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+F asks for new search text and then searches; F3 searches again with the stored text.
    ''' </summary>
    Private Sub DtgItem_OnKeyDown(sender As Object, e As KeyEventArgs)
        If Key.F = e.Key Then
            If (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then

                Dim wd As New wdTextEingabe
                Dim erg = wd.ShowDialog
                If erg <> True Then Exit Sub
                Search_Text = wd.Text_Feld
                wd = Nothing

                Search_Item()
            End If
        End If

        If Key.F3 = e.Key Then
            Search_Item()
        End If

    End Sub

    Private Sub mnuDelete_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' A read-only window (no lock, remote slave) deletes nothing.
            If dtgEdit.CanEdit = False Then Exit Sub
            If Not dtgItem.SelectedItems Is Nothing Then
                If MsgBox(GB.I(42839), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    ' The rows are read from a copy, because removing rows can shrink
                    ' SelectedItems.
                    Dim Selected = dtgItem.SelectedItems.Cast(Of Object).ToList()
                    For i As Integer = 0 To Selected.Count - 1
                        If i >= Selected.Count Then
                            Exit For
                        End If
                        Dim ob As Boolean = Item_DA.Remove(DirectCast(Selected(i), clsItem).ID)
                        dtgEdit.Data.Remove(Selected(i))
                    Next
                    ' Each row is removed from the store and from the bound list, then the changes
                    ' are saved once after the loop.
                    Item_DA.SaveChanges()
                    ' Setting ItemsSource to Nothing and then back to Data makes the grid redraw
                    ' without the removed rows.
                    dtgItem.ItemsSource = Nothing
                    dtgItem.ItemsSource = dtgEdit.Data
                End If
            End If
        Catch ex As Exception
            Log.Log_Exception(ex, NameOf(mnuDelete_Click))
        End Try
    End Sub

    Private Sub Search_Item()
        Dim i0 As Integer = 0
        Dim i_Max As Integer = 0
        Dim Found As Boolean = False

        ' Empty search text does nothing and shows no message.
        If Search_Text = "" Then
            'Nix gefunden..
        Else
            Try
                If dtgItem.SelectedIndex >= 0 Then
                    ' The search starts after the selected row and wraps around. With 10 rows and
                    ' index 3 selected, it scans 4..9 and then 0..3.
                    i0 = dtgItem.SelectedIndex + 1
                End If
                ' The scan stops at the first entry that is not a real item.
                For i_Max = i0 To dtgItem.Items.Count - 1
                    If (IsRealItem(CType(dtgItem.Items(i_Max), Object))) = False Then
                        Exit For
                    End If
                    Found = Der_I_ist((dtgItem.Items(i_Max)), Search_Text)
                    If Found = True Then
                        dtgItem.SelectedIndex = i_Max
                        dtgItem.ScrollIntoView(dtgItem.SelectedItem)
                        Exit Sub

                    End If
                Next
                If i0 > 0 Then
                    For i_Max = 0 To i0 - 1
                        If (IsRealItem(CType(dtgItem.Items(i_Max), Object))) = False Then
                            Exit For
                        End If
                        Found = Der_I_ist((dtgItem.Items(i_Max)), Search_Text)
                        If Found = True Then
                            dtgItem.SelectedIndex = i_Max
                            dtgItem.ScrollIntoView(dtgItem.SelectedItem)
                            Exit Sub

                        End If
                    Next
                End If

                'Nix gefunden..
                Dim erg = MsgBox(GB.I(42936), MsgBoxStyle.Information, GB.I(42979))
            Catch ex As Exception
                Dim erg = MsgBox(GB.I(42992) & ex.Message, MsgBoxStyle.Exclamation, GB.I(42979))
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Matches a row in two ways, and either match is enough. A row matches when its upper-cased
    ''' name contains the text, ignoring case. If the text parses as a Long, a row also matches when
    ''' its ID equals that number. For example, "12" matches the item with ID 12 and also any name
    ''' containing "12".
    ''' </summary>
    Private Function Der_I_ist(Item As clsItem, Text As String) As Boolean
        Dim def = False
        If (Not Item Is Nothing) Then
            Text = Text.ToUpper

            If Item.Name.ToUpper().Contains(Text) Then
                def = True

            End If

            Dim Number As Long
            If Long.TryParse(Text, Number) Then
                If Item.ID = Number Then
                    def = True

                End If
            End If

        End If

        Return def
    End Function

    Private Sub btnExportItems_Click(sender As Object, e As RoutedEventArgs)
        ' Exports every item from GetAll, whatever the Show_All filter is.
        Dim xd As New System.Xml.Linq.XDocument(
                                New System.Xml.Linq.XDeclaration("1.0", "utf-8", "yes"),
                                clsItem_Col.To_XML(Item_DA.GetAll))

        xd.Save(Path_Config & GB.I(43061))
        Dim ergdl = MsgBox(GB.I(43092), MsgBoxStyle.Information, Title)

    End Sub


End Class
End Namespace
