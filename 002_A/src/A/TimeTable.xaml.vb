' Edits the timetable of scheduled actions and their sub-actions in a grid. Normally the grid is
' bound to the shared DStore.Timetable_Col. When the caller sets blnTempShow before the window
' loads, the window instead requests the table from the server, binds tempTimeTable, and sends
' that table back through Synchronization when the user confirms. The flag is read again by the
' paste handler and the manual job dialog, so both act on the same mode. Rows can be pasted as
' tab-separated clipboard text, removed through context menus, or used to prefill a manual job.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys

Namespace A
Public Class TimeTableWindow
    ''' <summary>
    ''' Must be set before Loaded; it turns on temporary mode, with an orange background, a title
    ''' suffix and synchronization on confirm.
    ''' </summary>
    Public blnTempShow As Boolean = False

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        Try
            If blnTempShow Then
                ' If the server does not acknowledge the request, the flag is cleared and the
                ' window closes without binding anything.
                If Sys.TMD_Server.Request_TimeTable <> eTCPAntwortResult.Acknowledge Then
                    blnTempShow = False
                    Me.Close()
                    Return
                End If
                ' An empty collection is created when none exists, so the grid and later pastes
                ' have a list to work on.
                If tempTimeTable Is Nothing Then tempTimeTable = New clsTimetable_Col()
                dtgTimetab.ItemsSource = tempTimeTable
                Me.Title &= GB.I(11757)
                Me.Background = New SolidColorBrush(Colors.Orange)
            Else
                dtgTimetab.ItemsSource = DStore.Timetable_Col
            End If

        Catch ex As Exception
            MsgBox(GB.I(41854), MsgBoxStyle.Exclamation, Me.Title)
            Log.Log_Exception(ex, GB.I(42040), "")
            Me.Close()
        End Try
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        ' Passes the title with the temporary-mode suffix from Loaded removed.
        Sys.DStore.WindowSize_Col.Save(Me, Replace(Me.Title, GB.I(11757), ""))
        If blnTempShow Then Synchronization.Exchange_TimeTable(tempTimeTable, eChatterMessages.NoMsg, 0)

        Me.Close()
    End Sub

    Private Sub btnStartManualJob_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' With no selection, the dialog receives an empty clsTimetable.
            Dim TempJob As New clsTimetable

            If dtgTimetab.SelectedItem IsNot Nothing Then
                With TempJob
                    .Action = DirectCast(dtgTimetab.SelectedItem, clsTimetable).Action
                    .Parameter = DirectCast(dtgTimetab.SelectedItem, clsTimetable).Parameter
                    .Chat_Color = DirectCast(dtgTimetab.SelectedItem, clsTimetable).Chat_Color
                    .Parameter2 = DirectCast(dtgTimetab.SelectedItem, clsTimetable).Parameter2
                    .SubActions = DirectCast(dtgTimetab.SelectedItem, clsTimetable).SubActions
                End With
            End If

            Dim newStartManualJob As New StartManualJobWindow
            newStartManualJob.Use_Synchronization = Me.blnTempShow
            newStartManualJob.Timetable = TempJob
            newStartManualJob.Owner = Me
            newStartManualJob.ShowDialog()
        Catch ex As Exception
            Log.Log_Exception(ex, NameOf(btnStartManualJob_Click))
        End Try
    End Sub

    Private Sub dtgTimetab_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

    End Sub

    Private Sub dtgTimetab_KeyDown(sender As Object, e As Input.KeyEventArgs)
        Dim i As Integer
        Try
            ' Only Ctrl+V is handled, tested by mask so other modifiers may also be held; all
            ' other keys fall through to the grid.
            If e.Key = Input.Key.V AndAlso (Input.Keyboard.Modifiers And Input.ModifierKeys.Control) = Input.ModifierKeys.Control Then
                ' Splits on LF and drops a trailing CR from each cell, so CRLF and LF text parse
                ' alike. Rows whose cells are all empty are dropped: "1<TAB>A CR LF CR LF" gives
                ' rows "1<TAB>A CR", "CR" and "", of which only ["1","A"] is kept. Clipboard data
                ' that is not text makes Split fail, and the Catch below reports it.
                Dim ClipRows() = DirectCast(Clipboard.GetData(DataFormats.Text), String).Split(vbLf)
                Dim Items = (From j In ClipRows
                             Select Cells = (From s In j.Split(vbTab)
                                             Select If(s.Length > 0 AndAlso s(s.Length - 1) = ControlChars.Cr, s.Substring(0, s.Length - 1), s)).ToArray
                             Where Cells.Any(Function(l) l.Length > 0)).ToArray
                Dim tempEntry() As String
                Dim tempTimetableEntry As clsTimetable
                ' Columns map by position: Active, visible action, repetition, execution time,
                ' Parameter, Chat_Color, Parameter2. Missing trailing columns leave defaults, and
                ' extra columns are ignored.
                For i = 0 To Items.Count - 1 Step 1
                    tempEntry = Items(i)
                    tempTimetableEntry = New clsTimetable
                    If UBound(tempEntry) >= 0 Then tempTimetableEntry.Active = Sys.blnFromString(tempEntry(0))
                    If UBound(tempEntry) >= 1 Then tempTimetableEntry.VisibleAction = EnumTypeConverter.GetEnumFromDescription(tempEntry(1), eVisibleMainTimetableAction.Undefined)
                    If UBound(tempEntry) >= 2 Then tempTimetableEntry.Wiederholung = EnumTypeConverter.GetEnumFromDescription(tempEntry(2), eTimetable_Wiederholung.Täglich)
                    If UBound(tempEntry) >= 3 Then tempTimetableEntry.DurchführungsZeit = tempEntry(3)
                    If UBound(tempEntry) >= 4 Then tempTimetableEntry.Parameter = tempEntry(4)
                    If UBound(tempEntry) >= 5 Then tempTimetableEntry.Chat_Color = tempEntry(5)
                    If UBound(tempEntry) >= 6 Then tempTimetableEntry.Parameter2 = tempEntry(6)
                    ' Each row goes to the collection of the current mode.
                    If Me.blnTempShow Then
                        tempTimeTable.Add(tempTimetableEntry)
                    Else
                        DStore.Timetable_Col.Add(tempTimetableEntry)
                    End If
                Next
                If Me.blnTempShow Then
                    dtgTimetab.ItemsSource = tempTimeTable
                Else
                    dtgTimetab.ItemsSource = DStore.Timetable_Col
                End If
                tempTimetableEntry = Nothing

                ' Marks the key as handled so the DataGrid does no paste handling of its own.
                e.Handled = True
            End If

        Catch ex As Exception
            ' i is the zero-based index, among non-empty rows, of the row that failed; rows before
            ' it stay added.
            MsgBox(GB.I(42077) & i & GB.I(42227), MsgBoxStyle.Exclamation, GB.I(42292))
        End Try
    End Sub

    ''' <summary>
    ''' Parses pasted rows the same way as the main grid, with the columns Active, visible action,
    ''' Parameter and Parameter2. The rows are appended to SubActions of the selected main entry,
    ''' and without a selection the key is ignored.
    ''' </summary>
    Private Sub dtgTimetab_SubActions_KeyDown(sender As Object, e As Input.KeyEventArgs)
        Dim i As Integer
        If dtgTimetab.SelectedItem Is Nothing Then Exit Sub
        Try
            If e.Key = Input.Key.V AndAlso (Input.Keyboard.Modifiers And Input.ModifierKeys.Control) = Input.ModifierKeys.Control Then
                Dim ClipRows() = DirectCast(Clipboard.GetData(DataFormats.Text), String).Split(vbLf)
                Dim Items = (From j In ClipRows
                             Select Cells = (From s In j.Split(vbTab)
                                             Select If(s.Length > 0 AndAlso s(s.Length - 1) = ControlChars.Cr, s.Substring(0, s.Length - 1), s)).ToArray
                             Where Cells.Any(Function(l) l.Length > 0)).ToArray
                Dim tempEntry() As String
                Dim tempTimetableSubEntry As clsTimetable_SubAction
                For i = 0 To Items.Count - 1 Step 1
                    tempEntry = Items(i)
                    tempTimetableSubEntry = New clsTimetable_SubAction
                    If UBound(tempEntry) >= 0 Then tempTimetableSubEntry.Active = Sys.blnFromString(tempEntry(0))
                    If UBound(tempEntry) >= 1 Then tempTimetableSubEntry.VisibleAction = EnumTypeConverter.GetEnumFromDescription(tempEntry(1), eVisibleSubTimetableAction.AutoChat)
                    If UBound(tempEntry) >= 2 Then tempTimetableSubEntry.Parameter = tempEntry(2)
                    If UBound(tempEntry) >= 3 Then tempTimetableSubEntry.Parameter2 = tempEntry(3)

                    DirectCast(dtgTimetab.SelectedItem, clsTimetable).SubActions.Add(tempTimetableSubEntry)
                Next
                tempTimetableSubEntry = Nothing

                e.Handled = True
            End If

        Catch ex As Exception
            MsgBox(GB.I(42077) & i & GB.I(42227), MsgBoxStyle.Exclamation, GB.I(42292))
        End Try
    End Sub

    Private Sub mnuDeleteMain_Click(sender As Object, e As RoutedEventArgs)
        If Not Sys.IsRealItem(dtgTimetab.SelectedItem) Then Exit Sub
        ' Removes from whatever list the grid is bound to, so this works in both modes.
        DirectCast(dtgTimetab.ItemsSource, IList).Remove(dtgTimetab.SelectedItem)
    End Sub

    Private Sub mnuDeleteSub_Click(sender As Object, e As RoutedEventArgs)
        If Not Sys.IsRealItem(dtgTimetab_SubActions.SelectedItem) Then Exit Sub
        ' Removes from the sub-action list the second grid is currently bound to.
        DirectCast(dtgTimetab_SubActions.ItemsSource, IList).Remove(dtgTimetab_SubActions.SelectedItem)
    End Sub

End Class
End Namespace
