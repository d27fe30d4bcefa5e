' Edits a single event held in MyEntity, which the caller sets before showing the dialog, while
' the form's fields bind to it through DataContext. An event that already has a key gets a grid
' editor over its positions, and the editor's load and save events are answered here. Loading
' pulls the positions stored for that key, and saving stamps the key onto rows added in the grid.
' A new event with key 0 gets a disabled, read-only positions grid instead. Accept saves pending
' position edits and returns DialogResult True, and closing saves again and then releases the
' editor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys

Namespace A
Public Class Window_Event_Manager

  Public MyEntity As clsEvent

  Private M_Dao As Event_Position_DataAccess                    ' Unique instance for each event detail.
  Private WithEvents dtgEdit_Positions As DataGridEditor
  Private Const LockTableName As String = "wdEvent_Edit"

  ''' <summary>
  ''' Read once when the window is created; both the playfield combo box and the playfield select
  ''' dialog use this same list.
  ''' </summary>
  Private M_Playfields As List(Of String) = Playfield_DataAccess.GetPlayfields_s

  Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
    Dim WS = DStore.WindowSize_Col
    WS.Load(Me)

    Me.Fill_cmb_InventoryTemplates()

    ' Positions are tied to the event key, so they can only be edited after the event has been
    ' written and has a non-zero key.
    If Me.MyEntity.Key <> 0 Then
      Me.M_Dao = New Event_Position_DataAccess()
      Me.dtgEdit_Positions = New DataGridEditor(Me, Me.M_Dao, LockTableName, Me.dtgEvents_Positions, Me.txtOverlay)

      Dim T As System.Threading.Tasks.Task = Me.dtgEdit_Positions.LoadData()
    Else ' No event yet.
      Me.dtgEvents_Positions.IsEnabled = False
      Me.dtgEvents_Positions.IsReadOnly = True
      Me.txbPositionInfo.Text = GB.I(14980)
    End If

    Me.DataContext = Me.MyEntity
  End Sub

  Private Sub Window_Closed(sender As Object, e As EventArgs)
    If Not Me.dtgEdit_Positions Is Nothing Then
      Me.dtgEdit_Positions.SaveChanges()
      Me.dtgEdit_Positions.Unload()
      Me.dtgEdit_Positions = Nothing
    End If
  End Sub

  Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
    DStore.WindowSize_Col.Save(Me)

    If Not Me.dtgEdit_Positions Is Nothing Then
      Me.dtgEdit_Positions.SaveChanges()
    End If
    Me.DialogResult = True
  End Sub

  ' The dtgEvents_Positions will not yet have an object to work with as the event yet does not exist. 
  Private Sub Preload_Target(ByRef Handled As Boolean) Handles dtgEdit_Positions.LoadValues
    Me.dtgEdit_Positions.Data = Me.M_Dao.Get_Event(Me.MyEntity.Key)
    Handled = True
  End Sub

  Private Sub PreSave_Targets() Handles dtgEdit_Positions.SaveValues
    If Not Me.dtgEdit_Positions.Data Is Nothing Then
      For Each Pos As clsEvent_Position In Me.dtgEdit_Positions.Data
        ' Rows added in the grid start with Event_ID 0 and get this event's key just before
        ' saving; existing rows keep their own key.
        If Pos.Event_ID = 0 Then
          Pos.Event_ID = Me.MyEntity.Key
        End If
      Next
    End If
  End Sub

  Private Sub Txt_SelectAll(sender As Object, e As RoutedEventArgs)
    If Not sender Is Nothing Then
      ' A late-bound call, so any sender that has a SelectAll method works.
      Dim R = sender.SelectAll()
    End If
  End Sub

  Private Sub Txt_SelectivelyIgnoreMouseButton(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
    If Not sender Is Nothing Then
      If Not sender.IsKeyboardFocusWithin Then
        ' Marking the click handled keeps a first click into an unfocused box from placing the
        ' caret; the box is only focused.
        e.Handled = True
        Dim R = sender.Focus()
      End If
    End If
  End Sub

  Private Sub btnSelectPlayfield_Click(sender As Object, e As RoutedEventArgs)
    Me.MyEntity.Playfield = PlayfieldSelectWindow.Select(Me, Me.M_Playfields, Me.MyEntity.Playfield)
  End Sub

  Private Sub Fill_cmb_InventoryTemplates()
    Try
      ' Fill Playfields combobox.
      ' ========================= 
      Dim S As New SortedList
      For Each Pf In Me.M_Playfields
        ' SortedList orders the names, and its keys must be unique, so a repeated playfield name
        ' throws here and is logged by the catch.
        S.Add(Pf, Pf)
      Next
      Me.cmbPlayfieldPosition.ItemsSource = S

      ' Fill combobox with inventory templates.
      ' =======================================
      Dim L As New List(Of String)
      ' The leading empty entry lets the user choose no template.
      L.Add("")
      For Each I In GetInventoryTemplates()
        L.Add(I)
      Next
      GetInventoryTemplates().Sort()
      Me.cmbInventoryTemplate_Price.ItemsSource = L
      ' Both combo boxes share the same list instance.
      Me.cmbInventoryTemplate_Start.ItemsSource = L

    Catch ex As Exception
      Log_Exception(ex, GB.I(13220))
    End Try
  End Sub

End Class
End Namespace
