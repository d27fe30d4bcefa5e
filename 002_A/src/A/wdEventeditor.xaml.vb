' Edits events through two linked grid editors: one for the events grid and one for the
' applications grid, whose rows follow the selected event. Histories and application rows are read
' once on load into lists. Selecting an event saves pending application edits and reloads the
' applications grid. Its LoadValues handler filters those lists by SelecteEventID, and its
' DisplayValues handler shows the matching history grouped by season round. Without the table
' lock, or on a remote slave, every grid is read-only. Menus add, edit and delete events and
' remove players from an event. Export writes all events and their positions to an XML file, and
' import replaces them from one.
Imports System.Collections.Generic
Imports System.Data
Imports EmpAdminHelper
Imports EmpAdminHelper.LangHelper
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Namespace A
    Public Class wdEventeditor
#Region "Daten"

        ''' <summary>
        ''' There is one editor per grid, and both show the same txtOverlay label while working.
        ''' </summary>
        Private WithEvents dtgEdit_Events As DataGridEditor
        Private WithEvents dtgEdit_Applications As DataGridEditor

        Private Event_DA As Event_DataAccess
        Private Event_Hist_DA As Event_Historie_DataAccess
        Private Event_PlayerData As Event_ApplicationData_DataAccess
        ''' <summary>
        ''' Event_Historie and Event_PlayerData_List are read only in Window_Loaded, and the history
        ''' and applications grids are filtered from these lists.
        ''' </summary>
        Private Event_Historie As New List(Of clsEvent_Historie)
        Private Event_Historie_Selected As List(Of clsEvent_Historie)
        Private Event_PlayerData_List As New List(Of clsEvent_ApplicationData)

        ''' <summary>
        ''' True when editing is off; Event_PlayerData_Load_SelectedData then never switches the
        ''' applications grid back to editable.
        ''' </summary>
        Dim SingleUser As Boolean = False
        ''' <summary>
        ''' Key of the event selected in the events grid, or 0 when none is selected; the
        ''' applications LoadValues handler filters by it.
        ''' </summary>
        Private SelecteEventID As Long = 0
        ''' <summary>
        ''' Gives new application rows their Event_ID in the SaveValues handler.
        ''' </summary>
        Private LastSelected_ApplicationData_EventID As Long = 0


        Const LockTableName As String = "wdEvents"

#End Region

#Region "Window"

        Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
            Sys.DStore.WindowSize_Col.Load(Me)

            Event_DA = New Event_DataAccess
            Event_Hist_DA = New Event_Historie_DataAccess
            Event_PlayerData = New Event_ApplicationData_DataAccess

            Event_Historie = Event_Hist_DA.GetAll()
            Event_PlayerData_List = Event_PlayerData.GetAll()

            dtgEdit_Events = New DataGridEditor(Me, Event_DA, LockTableName, dtgEvents, txtOverlay)
            dtgEdit_Applications = New DataGridEditor(Me, Event_PlayerData, LangKey.Table_Event_ApplicationData, dtgEvents_Applications, txtOverlay)

            ' Without the lock, or on a remote slave, both editors and all three grids are
            ' read-only, and deleting events is disabled.
            If Not dtgEdit_Events.CheckLock() OrElse Sys.DStore.Config.Is_Remote_Slave_Tool Then
                SingleUser = True
                dtgEvents.IsReadOnly = True
                dtgEvents_Historie.IsReadOnly = True
                dtgEvents_Applications.IsReadOnly = True
                dtgEdit_Events.CanEdit = False
                dtgEdit_Applications.CanEdit = False
                Me.mnuDeleteEvents.IsEnabled = False
            End If

            Load_Playfields()

            ' The task is not awaited, so loading continues after Loaded returns; the
            ' DisplayValues handler then loads the applications for the current selection.
            dtgEdit_Events.LoadData()

        End Sub

        Private Sub Load_Playfields()
            Try
                Dim s = Playfield_DataAccess.GetPlayfields_s()

                ' SortedList orders the playfields by name; a repeated name throws on Add and is
                ' logged by the catch.
                Dim x As New SortedList
                For Each item In s
                    x.Add(item, item)
                Next

                cmbPlayfield.ItemsSource = x
            Catch ex As Exception
                Log_Exception(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Leaves Retval unchanged, unlike the applications handler, which sets it True.
        ''' </summary>
        Private Sub dtgEdit_Events_LoadValues(ByRef Retval As Boolean) Handles dtgEdit_Events.LoadValues
        End Sub

        Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
            Sys.DStore.WindowSize_Col.Save(Me, "")
            ' Both editors save before the window closes, and Window_Closed then unloads them.
            dtgEdit_Events.SaveChanges()
            dtgEdit_Applications.SaveChanges()
            Me.Close()
        End Sub

        Private Sub Window_Closed(sender As Object, e As EventArgs)
            dtgEdit_Events.Unload()
            dtgEdit_Events = Nothing

            dtgEdit_Applications.Unload()
            dtgEdit_Applications = Nothing
        End Sub

        Private Sub btnReload_Click(sender As Object, e As RoutedEventArgs)
            ' Pending edits are saved first, so the reload does not drop them.
            dtgEdit_Events.SaveChanges()
            dtgEdit_Events.LoadData()
        End Sub

#End Region

#Region "Event Datagrid"

        Private Sub dtgEdit_Events_DisplayValues(ByRef Retval As Boolean) Handles dtgEdit_Events.DisplayValues
            ' After the events grid shows its rows, the applications grid is reloaded for
            ' whichever event is selected at that moment.
            Event_PlayerData_Load_SelectedData()
        End Sub

        Private Sub dtgEvents_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
            ' Both dependent grids go read-only until Event_PlayerData_Load_SelectedData decides
            ' whether the new event may be edited.
            dtgEvents_Historie.IsReadOnly = True
            dtgEvents_Applications.IsReadOnly = True

            ' Reset first, so a cleared selection or a failing cast leaves 0, and the applications
            ' grid then loads empty.
            SelecteEventID = 0

            Try

                If dtgEvents.SelectedItem IsNot Nothing Then
                    SelecteEventID = CType(dtgEvents.SelectedItem, clsEvent).Key

                    Event_PlayerData_Load_SelectedData()

                End If

            Catch ex As Exception

            End Try

        End Sub

#End Region

#Region "Event_PlayerData"

        Private Sub dtgEdit_Applications_LoadValues(ByRef Retval As Boolean) Handles dtgEdit_Applications.LoadValues

            ' With no event selected, Data stays Nothing, so the applications grid stays
            ' empty.
            If SelecteEventID <> 0 Then
                ' Example: with SelecteEventID 7, only application and history rows with Event_ID
                ' 7 are kept. Each ToList builds a new list, so removing a row from the grid's
                ' Data leaves Event_PlayerData_List unchanged.
                dtgEdit_Applications.Data = Event_PlayerData_List.Where(Function(x) x.Event_ID = SelecteEventID).ToList
                Event_Historie_Selected = Event_Historie.Where(Function(x) x.Event_ID = SelecteEventID).ToList

            End If

            Retval = True

        End Sub

        Private Sub dtgEdit_Applications_SaveValues() Handles dtgEdit_Applications.SaveValues

            If dtgEdit_Applications.Data IsNot Nothing Then
                For Each obj As clsEvent_ApplicationData In dtgEdit_Applications.Data

                    ' New rows carry Event_ID 0 and get the key of the event that was current at
                    ' the last reload, not SelecteEventID. This is because a selection change
                    ' saves the old rows before that value moves on.
                    If obj.Event_ID = 0 Then
                        obj.Event_ID = LastSelected_ApplicationData_EventID
                    End If
                Next
            End If

        End Sub

        Private Sub dtgEdit_Applications_DisplayValues(ByRef Retval As Boolean) Handles dtgEdit_Applications.DisplayValues

            Try

                ' Stays Nothing until an event with a key has been selected, so the history grid
                ' is empty until then.
                If Event_Historie_Selected IsNot Nothing Then
                    ' Item SOurce zuweisung
                    If dtgEvents_Historie Is Nothing Then Exit Sub

                    dtgEvents_Historie.ItemsSource = Event_Historie_Selected

                    ' Grouping is applied to the default view of the newly assigned list; the
                    ' clear keeps it at a single Season_Round group level.
                    Dim historieView As CollectionView = CollectionViewSource.GetDefaultView(dtgEvents_Historie.ItemsSource)

                    historieView.GroupDescriptions.Clear()
                    historieView.GroupDescriptions.Add(New PropertyGroupDescription("Season_Round"))

                End If

            Catch ex As Exception
                Log_Exception(ex, "", "")
            End Try

        End Sub

        ''' <summary>
        ''' Clearing Data before LoadData makes the LoadValues handler refill it from SelecteEventID.
        ''' Editing is switched back on only in multi-user mode and only with an event selected.
        ''' </summary>
        Private Sub Event_PlayerData_Load_SelectedData()
            ' Saving first stores edits to the previous event's rows while
            ' LastSelected_ApplicationData_EventID still holds that event's key.
            dtgEdit_Applications.SaveChanges()

            LastSelected_ApplicationData_EventID = SelecteEventID
            dtgEdit_Applications.CanEdit = False

            dtgEdit_Applications.Data = Nothing
            dtgEdit_Applications.LoadData()

            If SingleUser = False Then
                If SelecteEventID <> 0 Then
                    dtgEvents_Applications.IsReadOnly = False
                    dtgEdit_Applications.CanEdit = True
                Else
                    ' A selected row with key 0 has not been written yet, so the events are saved
                    ' and reloaded before applications can be tied to it.
                    If dtgEvents.SelectedItem IsNot Nothing Then
                        dtgEdit_Events.SaveChanges()

                        dtgEdit_Events.LoadData()
                    End If
                End If
            End If

        End Sub

#End Region

#Region "Add/Modify/Delete Event"

        Private Sub mnuAddEvent_Click(sender As Object, e As RoutedEventArgs)
            ' A new event goes through the same dialog with key 0, so its positions grid is
            ' disabled; positions can only be added by editing the event afterwards.
            Dim fnc As New Window_Event_Manager With {.MyEntity = New clsEvent}
            If fnc.ShowDialog() <> True Then Exit Sub

            ' The event is written only when the dialog returned True; a cancel discards it.
            Event_DA.Write(fnc.MyEntity, True)

            dtgEdit_Events.LoadData()
        End Sub

        Private Sub mnuEditEvent_Click(sender As Object, e As RoutedEventArgs)

            Event_Modify()

        End Sub

        Private Sub dtgEvents_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
            Event_Modify()
        End Sub

        Private Sub Event_Modify()

            Try


                If dtgEvents.SelectedItem IsNot Nothing Then

                    ' Pending grid edits are saved before the dialog loads its own copy of the
                    ' event by key.
                    dtgEdit_Events.SaveChanges()

                    Dim d = CType(dtgEvents.SelectedItem, clsEvent)
                    Dim fnc As New Window_Event_Manager With {.MyEntity = Event_DA.GetEntity(d.Key)}
                    fnc.ShowDialog()
                    ' Runs whatever result the dialog returned, then reloads the grid from the
                    ' store.
                    Event_DA.SaveChanges()

                    dtgEdit_Events.LoadData()


                End If
            Catch ex As Exception

            End Try
        End Sub

        Private Sub mnuDeleteEvents_Click(sender As Object, e As RoutedEventArgs)
            Try


                If dtgEvents.SelectedItems IsNot Nothing Then
                    If MsgBox(GetL(LangKey.Do_U_really_want_delete_the_data), MsgBoxStyle.YesNo, Title) = MsgBoxResult.No Then Exit Sub

                    ' The loop walks a copy, because the reload below can change the selection.
                    For Each row In dtgEvents.SelectedItems.Cast(Of Object).ToList()
                        Dim obj As clsEvent = CType(row, clsEvent)
                        ' Each event's histories and applications are removed by the same key as
                        ' the event.
                        Event_DA.Remove(obj.Key, True)
                        Event_Hist_DA.Remove_Event(obj.Key)
                        Event_PlayerData.Remove_Event(obj.Key)
                        dtgEdit_Events.LoadData()
                    Next

                End If
            Catch ex As Exception
                Log_Exception(ex, NameOf(mnuDeleteEvents_Click))
            End Try
        End Sub

        Private Sub mnuRemoveFromEvent_Click(sender As Object, e As RoutedEventArgs)
            Try
                ' Read-only (no lock, remote slave) or no event selected: nothing is removed.
                If dtgEdit_Applications.CanEdit = False Then Exit Sub

                If dtgEdit_Applications.MyDataGrid.SelectedItems IsNot Nothing Then
                    If MsgBox(GetL(LangKey.Players_removed_from_team_event), MsgBoxStyle.YesNo, Title) = MsgBoxResult.No Then Exit Sub
                    ' Yes also sends each player through Player_ExitRequest using the history data
                    ' access first; either way the application row is removed.
                    Dim bmkl_Leave As Boolean = MsgBox(GetL(LangKey.Do_u_want_leave_the_current_team), MsgBoxStyle.YesNo, Title) = MsgBoxResult.Yes
                    Using et As New Event_Historie_DataAccess
                        For Each row In dtgEdit_Applications.MyDataGrid.SelectedItems.Cast(Of Object).ToList()
                            Dim obj As clsEvent_ApplicationData = CType(row, clsEvent_ApplicationData)
                            Dim player = Sys.DStore.Player_Col.Find_SteamID(obj.Player_ID)
                            If bmkl_Leave Then

                                Events_EAH.Player_ExitRequest(et, player, True, False)
                                ' That request removed the player's applications through its own data access; they
                                ' leave this window's list too, else other events still show him.
                                Event_PlayerData_List.Where(Function(x) x.Player_ID = player.Id).ToList().ForEach(Sub(x) Event_PlayerData.Remove(x, False))

                            End If
                            ' The row leaves the store and the grid's rows, else the next save (SaveChanges) adds it again.
                            Event_PlayerData.Remove(obj, False)
                            dtgEdit_Applications.Data.Remove(obj)
                        Next

                        Event_PlayerData.SaveChanges()
                        ' First Write Changes in DB. Second load Data to Datagrid
                        Event_PlayerData_Load_SelectedData()
                        ' History changes made by the exit requests are saved last, after the
                        ' applications grid has been reloaded.
                        et.SaveChanges()
                    End Using

                End If
            Catch ex As Exception
                Log_Exception(ex, NameOf(mnuRemoveFromEvent_Click))
            End Try
        End Sub

#End Region

#Region "Export Events"

        Private Sub btnExport_Click(sender As Object, e As RoutedEventArgs)

            ' Root element; each event becomes an Event child, with its positions as
            ' Event_Position children.
            Dim xml = New XElement("EmpAdminHelper_Events")

            Dim rootEvent As XElement
            Dim rootPositions As XElement

            Dim sFileName = Sys.Path_Config & "Events.xml"
            ' The file is always Events.xml in the config folder, and the old one is deleted
            ' first, so it holds only this run's export.
            If File.Exists(sFileName) Then File.Delete(sFileName)

            Try
                ' Exports the rows the events grid currently shows, not a fresh read from the
                ' store.
                For Each entry In dtgEvents.Items
                    Dim event_obj As clsEvent = entry

                    rootEvent = New XElement("Event")
                    XMLConverter.IntoXML(event_obj, rootEvent)

                    ' Positions are read from the store by event key.
                    For Each count In Event_Position_DataAccess.Get_Event_s(event_obj.Key)
                        rootPositions = New XElement("Event_Position")
                        Dim position As clsEvent_Position = count
                        XMLConverter.IntoXML(position, rootPositions)
                        rootEvent.Add(rootPositions)
                    Next

                    xml.Add(rootEvent)

                Next
            Catch ex As Exception

                Log_Exception(ex, txtOverlay.Content.ToString)
            End Try

            ' Saving runs even after an exception in the loop, so the file then holds only the
            ' events converted before it.
            Dim doc = New XDocument(New XDeclaration("1.0", "utf-8", "yes"), xml)

            doc.Save(sFileName)

            Dim meldung As MsgBoxResult = MsgBox(GetL(LangKey.Events_Exported), MsgBoxStyle.Information, Title)

        End Sub

        Private Sub btnImport_Click(sender As Object, e As RoutedEventArgs)
            ' Import Event:
            If MsgBox(GetL(LangKey.Are_you_sure_you_want_override_all_your_events_teams_saved), MsgBoxStyle.YesNo, Title) = MsgBoxResult.No Then Exit Sub

            Dim sImportFile As String = Sys.FileDialog(GetL(LangKey.Choose_your_Event_file), Sys.Pfad_Program, "xml-Datei (*.xml)|*.xml", True, "", False)

            If sImportFile = "" Then Exit Sub

            If Not File.Exists(sImportFile) Then Exit Sub

            Try

                Dim import As XElement = XElement.Load(sImportFile)

                Using pos_da As New Event_Position_DataAccess

                    ' Events, histories and positions are all removed before reading the file,
                    ' while application rows are left in place.
                    Event_DA.RemoveAll()
                    Event_Hist_DA.RemoveAll()
                    pos_da.RemoveAll()
                    Dim event_obj As clsEvent
                    Dim event_pos As clsEvent_Position

                    For Each entry In import.Elements("Event")

                        event_obj = New clsEvent

                        XMLConverter.FromXML(entry, event_obj, New List(Of String))
                        ' The key is reset to 0 so Write stores each event as new; the positions
                        ' below read event_obj.Key after Write, so they attach to the event just
                        ' stored.
                        event_obj.Key = 0

                        Event_DA.Write(event_obj, True)

                        For Each count In entry.Elements("Event_Position")
                            event_pos = New clsEvent_Position

                            XMLConverter.FromXML(count, event_pos, New List(Of String))
                            event_pos.Key = 0
                            event_pos.Event_ID = event_obj.Key
                            pos_da.Write(event_pos, True)
                        Next

                    Next

                    Event_DA.SaveChanges()
                    pos_da.SaveChanges()

                End Using

            Catch ex As Exception
                Log_Exception(ex)
                ' On failure the grid is reloaded as well, so it shows whatever the store holds
                ' after the partial import.
                dtgEdit_Events.LoadData()
                Exit Sub
            End Try
            dtgEdit_Events.LoadData()


            Dim meldung As MsgBoxResult = MsgBox(GetL(LangKey.Events_Imported), MsgBoxStyle.Information, Title)

        End Sub

#End Region


    End Class

End Namespace
