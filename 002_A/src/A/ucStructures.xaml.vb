' Code-behind for a structure list: a DataGrid (dtgBuilding) of clsStructure rows whose
' context-menu and button handlers act on the selected row or rows. Most handlers follow the same
' path: read the selection, confirm with a MsgBox, and send the command through
' Sys.Sys.TMD_Server, Sys.Sys.Telnet_Con or, on a remote slave tool, Synchronization. Many of them
' also write an entry through Structure_Activity before sending. The host must set ParentWindow
' first, since dialogs take it as Owner and messages take its Title. Selection changes raise
' SelectionChanged and lazily load the detail logs, while regeneration runs on a separate task
' over a snapshot of the selection.
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper

Namespace A
Partial Public Class ucStructures
  ''' <summary>
  ''' This must be set before the handlers run. They use it for dialog Owner and Title. The hosts set
  ''' the main window they were given, or themselves.
  ''' </summary>
  Public ParentWindow As Window

  ''' <summary>
  ''' What the hosting player window opens with selected (PlayerDossierWindow hands on its own StartItem).
  ''' </summary>
  Public StartItem As clsStart_Item

  ''' <summary>
  ''' Raised on every grid selection change with the selected structure, or with Nothing when the
  ''' selection is cleared.
  ''' </summary>
  Public Event SelectionChanged(struct As clsStructure)

  Private mFullColumnVisible As Visibility
  Public Property FullColumnVisible As Visibility
    Get
      Return Me.mFullColumnVisible
    End Get
    Set(Value As Visibility)
      ' The field is stored before the column update, so the getter returns the new value even
      ' when the grid has no sixth column.
      Me.mFullColumnVisible = Value
      Try
        ' Index 5 is the sixth column, Height in the XAML; the Try covers a grid with fewer than
        ' six columns.
        dtgBuilding.Columns(5).Visibility = Value
      Catch ex As Exception
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Changes the faction of every selected structure to one chosen in the faction picker; each
  ''' structure gets an activity entry and a telnet command with the faction abbreviation, its ID
  ''' and its playfield.
  ''' </summary>
  Private Sub MnuChangeFaction_OnClick(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItems Is Nothing Then Return
      If dtgBuilding.SelectedItems.Count <= 0 Then Return

      If MsgBox("" & dtgBuilding.SelectedItems.Count & " selected Structures to be changed to another Faction?", MsgBoxStyle.YesNo) <> vbYes Then Return

      Dim lFactionID As Long = FactionSelect.SelectFaction()
      ' A result of zero or less means no faction was picked, so nothing is changed.
      If lFactionID <= 0 Then Return

      ' The abbreviation is what both the activity text and the telnet command use.
      Dim sFaction As String = Faction_DataAccess.GetEntity_s(lFactionID).Abreviation

      ' A VB For loop fixes its upper bound once at entry; the check below stops the loop if the
      ' selection shrinks while commands are being sent, instead of indexing past its end.
      For i% = 0 To dtgBuilding.SelectedItems.Count - 1
        If i% >= dtgBuilding.SelectedItems.Count Then Exit For
        Structure_Activity.AddStructureActivity(CType(dtgBuilding.SelectedItems(i%), clsStructure).ID, eStructureActivityType.ChangedFaction, "To: " & sFaction, 0, 0)
        Sys.Sys.Telnet_Con.Change_Faction_Structure(sFaction, CType(dtgBuilding.SelectedItems(i%), clsStructure).ID, CType(dtgBuilding.SelectedItems(i%), clsStructure).Playfield)
      Next

    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try
  End Sub

  ''' <summary>
  ''' Warps the tool's own player (Own_Player_ID) to the selected structure's playfield and
  ''' coordinates; failures are swallowed without a message.
  ''' </summary>
  Private Sub MnuWarpToStructure_OnClick(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return

      Dim oSt As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)
      Player_Edit.WarpTo(Sys.Sys.DStore.Config.Own_Player_ID, oSt.Playfield, oSt.Coordinates.NS, oSt.Coordinates.Height, oSt.Coordinates.EW)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Moves the selected structure to the own player's current position: both playfields must load,
  ''' then a different playfield means a playfield change, and the same one means only a position
  ''' update.
  ''' </summary>
  Private Sub mnuWarpStructureToMe_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return

      Dim oSt As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)

      ' If the own player is not in Player_Col, op is Nothing and the exception on op.Playfield
      ' ends the handler silently.
      Dim op As clsPlayer = Sys.Sys.DStore.Player_Col.Find_SteamID(Sys.Sys.DStore.Config.Own_Player_ID)
      ' OrElse skips the second load when the first fails; the same-playfield move below leaves
      ' the rotation argument out.
      If Not Sys.Sys.TMD_Server.LoadPlayfieldAndWait(oSt.Playfield) OrElse Not Sys.Sys.TMD_Server.LoadPlayfieldAndWait(op.Playfield) Then
        MsgBox("Playfield could not be loaded", MsgBoxStyle.Information, Me.ParentWindow.Title)
        Return
      End If

      Structure_Activity.AddStructureActivity(oSt.ID, eStructureActivityType.Warped, "Structure to Tool", 0, 0)
      If oSt.Playfield <> op.Playfield Then
        Sys.Sys.TMD_Server.Entity_ChangePlayfield(oSt.ID, op.Playfield, New clsCoordinates(op.Coordinates.NS, op.Coordinates.Height, op.Coordinates.EW))
      Else
        Sys.Sys.TMD_Server.Structure_SetPosition(oSt.ID, New clsCoordinates(op.Coordinates.NS, op.Coordinates.Height, op.Coordinates.EW),, 10)
      End If
    Catch ex As Exception
    End Try
  End Sub

  Private Sub MnuSaveCoordinates_OnClick(sender As Object, e As RoutedEventArgs)
    SaveCoordinates()
  End Sub

  Private Sub btnSaveCoordinateStructure_Click(sender As Object, e As RoutedEventArgs)
    SaveCoordinates()
  End Sub

  ''' <summary>
  ''' Shared by the menu item and the button; replaces Sys.Sys.Saved_Coordinates with the selected
  ''' structure's playfield and position, labelled with its name, so only the last saved position is
  ''' kept.
  ''' </summary>
  Private Sub SaveCoordinates()
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return
      Dim oSt As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)
      Sys.Sys.Saved_Coordinates = New clsSaved_Coordinates(oSt.Playfield, oSt.Coordinates.NS, oSt.Coordinates.Height, oSt.Coordinates.EW, "Structure " & oSt.Name)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Opens the backup window non-modally without a preselected ID; on a remote slave tool the click
  ''' does nothing and shows no message.
  ''' </summary>
  Private Sub MnuAddFromBackup_OnClick(sender As Object, e As RoutedEventArgs)
    If Not Sys.Sys.DStore.Config.Is_Remote_Slave_Tool Then
      Dim wd As New BackupWindow
      wd.ParentWindow = Me.ParentWindow
      wd.Owner = Me.ParentWindow
      wd.Show()
    End If

  End Sub

  ''' <summary>
  ''' Same window as MnuAddFromBackup, but handed the selected structure's ID.
  ''' </summary>
  Private Sub mnuAddThisFromBackup_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return

      If Sys.Sys.DStore.Config.Is_Remote_Slave_Tool Then
        Return
      Else
        Dim oSt As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)
        Dim wd As New BackupWindow
        wd.ParentWindow = Me.ParentWindow
        wd.Owner = Me.ParentWindow
        wd.ID = oSt.ID
        wd.Show()
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Lets the user edit a target position and rotation in WarpWindow, then moves the selected
  ''' structure there.
  ''' </summary>
  Private Sub mnuWarpStructure_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return
      Dim oSt As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)
      ' Requests the structure's current coordinates from the server and waits before its values
      ' are copied.
      Sys.Sys.TMD_Server.GetCoordinatesAndWait(oSt.ID)

      ' The values are copied field by field into a new clsStructure, which the dialog gets as its
      ' Item, so oSt still holds the old playfield for the comparison below.
      Dim xSt As New clsStructure
      xSt.ID = oSt.ID
      xSt.Playfield = oSt.Playfield
      xSt.Coordinates.NS = oSt.Coordinates.NS
      xSt.Coordinates.Height = oSt.Coordinates.Height
      xSt.Coordinates.EW = oSt.Coordinates.EW
      xSt.Rotation.x = oSt.Rotation.x
      xSt.Rotation.y = oSt.Rotation.y
      xSt.Rotation.z = oSt.Rotation.z
      Dim wert As Boolean? = New WarpWindow With {.Item = xSt, .Owner = Me.ParentWindow}.ShowDialog()
      If wert = False Then Return
      If Not Sys.Sys.TMD_Server.LoadPlayfieldAndWait(oSt.Playfield) OrElse
         Not Sys.Sys.TMD_Server.LoadPlayfieldAndWait(xSt.Playfield) Then
        MsgBox("Playfield could not be loaded", MsgBoxStyle.Information, Me.ParentWindow.Title)
        Return
      End If


      Structure_Activity.AddStructureActivity(oSt.ID, eStructureActivityType.Warped, "Structure to Tool", 0, 0)
      ' Unlike the warp-to-me handler, both branches pass the rotation taken from the dialog's
      ' item.
      If oSt.Playfield <> xSt.Playfield Then
        Sys.Sys.TMD_Server.Entity_ChangePlayfield(oSt.ID, xSt.Playfield, New clsCoordinates(xSt.Coordinates.NS, xSt.Coordinates.Height, xSt.Coordinates.EW),
                                                  New clsRotation(xSt.Rotation.x, xSt.Rotation.y, xSt.Rotation.z))
      Else
        Sys.Sys.TMD_Server.Structure_SetPosition(oSt.ID, New clsCoordinates(xSt.Coordinates.NS, xSt.Coordinates.Height, xSt.Coordinates.EW),
                                                 New clsRotation(xSt.Rotation.x, xSt.Rotation.y, xSt.Rotation.z), 10)
      End If

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' AddIfNotExists is called with the Structure entity type and the Id, read late-bound from the
  ''' selected item.
  ''' </summary>
  Private Sub mnuDevLogMark_Click(sender As Object, e As RoutedEventArgs)

    If Me.dtgBuilding.SelectedItem IsNot Nothing Then
      Sys.Sys.DStore.DevLogMark_Col.AddIfNotExists(eEntities.Structure, CLng(dtgBuilding.SelectedItem.Id))
    End If
  End Sub


  ''' <summary>
  ''' Destroys every selected structure after one confirmation; each gets a Destroyed activity entry
  ''' before its destroy request is sent with ID and playfield.
  ''' </summary>
  Private Sub mnuDestroyStructure_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItems Is Nothing Then Return
      If dtgBuilding.SelectedItems.Count <= 0 Then Return

      If MsgBox("" & dtgBuilding.SelectedItems.Count & " selected Structures to be destroyed?", MsgBoxStyle.YesNo) <> vbYes Then Return

      For i% = 0 To dtgBuilding.SelectedItems.Count - 1
        If i% >= dtgBuilding.SelectedItems.Count Then Exit For
        Structure_Activity.AddStructureActivity(CType(dtgBuilding.SelectedItems(i%), clsStructure).ID, eStructureActivityType.Destroyed, "Structure to Tool", 0, 0)
        Sys.Sys.TMD_Server.Entity_Destroy(CType(dtgBuilding.SelectedItems(i%), clsStructure).ID, CType(dtgBuilding.SelectedItems(i%), clsStructure).Playfield)
      Next i%
    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try
  End Sub

  ''' <summary>
  ''' The window opens non-modally, so several can be open for different structures at once.
  ''' </summary>
  Private Sub mnuGetThingsAround_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return

      ' The coordinates log around the structure (wdEntityCordLogAnzeigen): Area_SearchAround is the playfield searched.
      Dim win As New wdEntityCordLogAnzeigen
      win.Owner = Me.ParentWindow
      win.Coordinates = CType(dtgBuilding.SelectedItem, clsStructure).Coordinates
      win.Area_SearchAround = CType(dtgBuilding.SelectedItem, clsStructure).Playfield

      win.Show()

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Touches each selected structure whose playfield can be loaded; for the others an information
  ''' message is shown, and the loop then goes on with the next structure because the OkOnly result
  ''' is not checked.
  ''' </summary>
  Private Sub mnuTouch_Click(sender As Object, e As RoutedEventArgs)

    Try
      If dtgBuilding.SelectedItems Is Nothing Then Return

      For Each oSt As clsStructure In dtgBuilding.SelectedItems
        If Sys.Sys.TMD_Server.LoadPlayfieldAndWait(oSt.Playfield) Then
          Structure_Activity.AddStructureActivity(oSt.ID, eStructureActivityType.Touched, "Structure to Tool", 0, 0)
          Sys.Sys.TMD_Server.Entity_Touch(oSt.ID)
        Else
          Dim rw = MsgBox("Structure to be touched does not live in a loaded playfield: " & oSt.Playfield & ". Skip?", MsgBoxStyle.OkOnly, "Info")
        End If
      Next
    Catch ex As Exception
    End Try

  End Sub

  ''' <summary>
  ''' Switching details on must load the logs for the row already selected, because ReloadDetails
  ''' skips loading while details are collapsed.
  ''' </summary>
  Private Sub chbDetails_Checked(sender As Object, e As RoutedEventArgs)
    dtgBuilding.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.VisibleWhenSelected
    ReloadDetails()
  End Sub

  Private Sub chbDetails_Unchecked(sender As Object, e As RoutedEventArgs)
    dtgBuilding.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.Collapsed
  End Sub

  ''' <summary>
  ''' The cast and the event run inside Try, so an exception in a subscriber does not stop
  ''' ReloadDetails.
  ''' </summary>
  Private Sub dtgBuilding_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    Try
      RaiseEvent SelectionChanged(CType(dtgBuilding.SelectedItem, clsStructure))
    Catch ex As Exception
    End Try

    ReloadDetails()
  End Sub

  ''' <summary>
  ''' Loads the structure, coordinate and activity logs for the selected row only when row details
  ''' are visible, and only for logs that are still Nothing. Results are stored on the item itself.
  ''' Example: a row selected twice with details on queries its three logs the first time only.
  ''' </summary>
  Public Sub ReloadDetails()
    Try
      If Me.dtgBuilding.SelectedItem IsNot Nothing Then
        If Me.dtgBuilding.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.VisibleWhenSelected Then

          With CType(Me.dtgBuilding.SelectedItem, clsStructure)

            If .StructureLog Is Nothing Then .StructureLog = Structure_Log_DataAccess.GetID_s(.ID)
            If .CoordinateLog Is Nothing Then .CoordinateLog = Entity_Coordinates_Log_DataAccess.GetID_s(.ID)
            If .ActivityLog Is Nothing Then .ActivityLog = StructureActivity_DataAccess.GetID_s(.ID)

          End With
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub


  ''' <summary>
  ''' Sets the selected structures to the faction named in Config.Faction_Control_SetTo via telnet;
  ''' with that setting empty, only a notice is shown.
  ''' </summary>
  Private Sub mnuSetToAdminFaction_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItems IsNot Nothing AndAlso Sys.Sys.DStore.Config.Faction_Control_SetTo <> "" Then
        ' With an empty selection the prompt shows 0, and a Yes loops zero times.
        Dim rw = MsgBox("" & dtgBuilding.SelectedItems.Count & " selected Structures to be changed to Faction " + Sys.Sys.DStore.Config.Faction_Control_SetTo + "?", MsgBoxStyle.YesNo)
        If rw = vbYes Then
          Dim struct As clsStructure

          For i% = 0 To dtgBuilding.SelectedItems.Count - 1
            If i% >= dtgBuilding.SelectedItems.Count Then Exit For
            struct = CType(dtgBuilding.SelectedItems(i%), clsStructure)
            Structure_Activity.AddStructureActivity(struct.ID, eStructureActivityType.ChangedFaction, "To Admin Faction", 0, 0)
            Sys.Sys.Telnet_Con.Change_Faction_Structure(Sys.Sys.DStore.Config.Faction_Control_SetTo, struct.ID, struct.Playfield)
          Next
        End If
      Else
        If Sys.Sys.DStore.Config.Faction_Control_SetTo = "" Then
          Dim tw = MsgBox("Faction not configured to be set in the control tab.", MsgBoxStyle.OkOnly, "Info")
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Uses the server's own admin-faction call rather than the configured faction name, and records
  ''' no activity entry.
  ''' </summary>
  Private Sub mnuSetToAdmFaction_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItems Is Nothing Then Return
      If dtgBuilding.SelectedItems.Count <= 0 Then Return

      If MsgBox("" & dtgBuilding.SelectedItems.Count & " selected Structures to be changed to Admin Faction?", MsgBoxStyle.YesNo) <> vbYes Then Return

      For i% = 0 To dtgBuilding.SelectedItems.Count - 1
        If i% >= dtgBuilding.SelectedItems.Count Then Exit For
        Dim struct = CType(dtgBuilding.SelectedItems(i%), clsStructure)
        Sys.Sys.TMD_Server.Structure_ChangeToAdmFaction(struct.ID)
      Next
    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try
  End Sub

  ''' <summary>
  ''' Spawns a structure from a chosen folder, which must contain Entity.xml; the placement comes
  ''' from the BeliebigerStruktur dialog, which fills struct.
  ''' </summary>
  Private Sub mnuAddFromFolder_Click(sender As Object, e As RoutedEventArgs)
    If Sys.Sys.DStore.Config.Is_Remote_Slave_Tool Then
      Dim wert = MsgBox("Restoring Structures with Tool not possible. Use rcon.", MsgBoxStyle.OkOnly, "Info")
      Return
    End If

    Dim wrt = MsgBox("Select the folder containing the structure information to be spawned. A structure will be spawned on your designated position close to yourself.",
                     MsgBoxStyle.OkOnly, "Select Folder to restore")

    Dim ok As Boolean = False
    Dim folder As String = Sys.Sys.FolderDialog("Select the folder containing the structure to be spawned",
                                                Sys.Sys.Pfad_StructureTemplates, ok)
    If ok = True Or Not IO.Directory.Exists(folder) Then Return

    If Not System.IO.File.Exists(folder & "\Entity.xml") Then
      MsgBox("This folder does not contain a file <Entity.xml>. Please select the correct folder.",
             MsgBoxStyle.Exclamation, "Select Folder to restore")
      Return
    End If

    Dim struct As New clsStructure
    struct.Typ = eStruct_Type.Hand_Add

    Dim wd As New BeliebigerStruktur With {.Entity = struct, .Owner = Me.ParentWindow}

    If wd.ShowDialog() = True Then
      ' A failed playfield load aborts only on a slave tool; otherwise the spawn is still sent.
      If Not Sys.Sys.TMD_Server.LoadPlayfieldAndWait(struct.Playfield) Then
        If Sys.Sys.DStore.Config.Is_Slave_Tool Then
          MsgBox("Playfield could not be loaded", MsgBoxStyle.Information, Me.ParentWindow.Title)
          Return
        End If
      End If


      ' The message shows only when EntitySpawn reports success; a False result ends the handler
      ' silently.
      If Sys.Sys.TMD_Server.EntitySpawn(struct, folder) Then
        MsgBox("Spawn request send. Expect a Planet with ID >= 1000000 after a while", MsgBoxStyle.Information, Me.ParentWindow.Title)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Restores structures from their last backup. Locally, the backup folder comes from
  ''' clsStructure_XML.GetFolder and the spawn is sent directly. On a remote slave tool, the request
  ''' goes through Synchronization with the stored playfield and coordinates.
  ''' </summary>
  Private Sub MnuRestoreLast_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return

      If Not Sys.Sys.DStore.Config.Is_Remote_Slave_Tool Then
        ' A single selected row goes through WarpWindow for a new position; several rows are
        ' spawned with the values they already hold.
        If dtgBuilding.SelectedItems.Count = 1 Then

          Dim oSt As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)
          Dim src As String

          src = clsStructure_XML.GetFolder(oSt.ID)
          ' An empty folder string means no backup exists for this ID.
          If src = "" Then
            MsgBox("Backup of Structure not available. Restoring not possible.", MsgBoxStyle.OkOnly, "Restore previous Version")
            Return
          End If

          If MsgBox("Restore the last saved information of this structure? Existing structures will stay just where they are. No changes will be done on them.", MsgBoxStyle.YesNo, "Restore previous Version") = MsgBoxResult.No Then Return

          Dim wert As Boolean? = New WarpWindow With {.Item = oSt, .Owner = Me.ParentWindow}.ShowDialog()
          If wert = False Then Return

          If Sys.Sys.TMD_Server.EntitySpawn(oSt, src) Then
            MsgBox("Spawn Request sent. Expect a Structure with ID >= 1000000 and a new playfield to open", MsgBoxStyle.Information, Me.ParentWindow.Title)
          End If
        Else
          If MsgBox("" & dtgBuilding.SelectedItems.Count & " selected Structures to be restored to their last saved condition? (Existing structures will stay just where they are. No changes will be done on them.)", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' Collects one entry per failed structure, so a single summary message follows the
            ' loop. Example: three rows where one has no backup give one entry and two sent
            ' requests.
            Dim sFehler As String = ""

            Dim struct As clsStructure
            For i% = 0 To dtgBuilding.SelectedItems.Count - 1
              If i% >= dtgBuilding.SelectedItems.Count Then Exit For
              struct = CType(dtgBuilding.SelectedItems(i%), clsStructure)

              Dim src As String

              src = clsStructure_XML.GetFolder(struct.ID)
              If src = "" Then
                sFehler &= String.Format("No backup found for {0} with Entity ID {1}.", struct.Name, struct.ID)
              Else
                If Not Sys.Sys.TMD_Server.EntitySpawn(struct, src) Then
                  sFehler &= String.Format("Spawn for {0} with Entity ID {1} failed.{2}", struct.Name, struct.ID, Environment.NewLine)
                End If
              End If
            Next

            If sFehler <> "" Then
              MsgBox("Some spawn requests FAILED! " & Environment.NewLine & sFehler, MsgBoxStyle.OkOnly, "Restore previous Version")
            Else
              MsgBox("All requests sent", MsgBoxStyle.OkOnly, "Restore previous Version")
            End If

          End If
        End If

      Else 'Slave_tool

        ' The remote path does no backup check here and reports the request as sent without
        ' knowing the outcome.
        If dtgBuilding.SelectedItems.Count = 1 Then
          Dim oSt As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)

          If MsgBox("Restore the last saved information of this structure? Existing structures will stay just where they are. No changes will be done on them.", MsgBoxStyle.YesNo, "Restore previous Version") = MsgBoxResult.No Then Return

          Dim wert As Boolean? = New WarpWindow With {.Item = oSt, .Owner = Me.ParentWindow}.ShowDialog()
          If wert = False Then Return

          Synchronization.Request_RestoreLastStructure(oSt.ID, oSt.Playfield, oSt.Coordinates)
          MsgBox("Request sent", MsgBoxStyle.OkOnly, "Restore previous Version")
        Else
          If MsgBox("" & dtgBuilding.SelectedItems.Count & " selected Structures to be restored to their last saved condition? (Existing structures will stay just where they are. No changes will be done on them.)", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            For i% = 0 To dtgBuilding.SelectedItems.Count - 1
              If i% >= dtgBuilding.SelectedItems.Count Then Exit For
              Dim oSt As clsStructure = CType(dtgBuilding.SelectedItems(i%), clsStructure)
              Synchronization.Request_RestoreLastStructure(oSt.ID, oSt.Playfield, oSt.Coordinates)
            Next
            MsgBox("All requests sent", MsgBoxStyle.OkOnly, "Restore previous Version")
          End If
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Spawns a structure from a blueprint XML picked in InputWindow_StructureFile; an empty
  ''' Blueprint after OK does nothing.
  ''' </summary>
  Private Sub mnuAddFromBlueprint_Click(sender As Object, e As RoutedEventArgs)
    If Sys.Sys.DStore.Config.Is_Remote_Slave_Tool Then
      Dim wert = MsgBox("Restoring Structures with Tool not possible. Use rcon.", MsgBoxStyle.OkOnly, "Info")
      Return
    End If

    Dim wrt = MsgBox("Select a blueprint xml file containing the structure configuration which you want to spawn. A structure will be spawned on your designated position close to yourself.",
                     MsgBoxStyle.OkOnly, "Select XML file with structure configuration")
    Dim struct As New clsStructure
    struct.Typ = eStruct_Type.Hand_Add
    Dim wd As New InputWindow_StructureFile() With {.Entity = struct, .Owner = Me.ParentWindow}

    If wd.ShowDialog() = True Then
      If wd.Blueprint <> "" Then

        ' As in mnuAddFromFolder, a failed load only stops a slave tool.
        If Not Sys.Sys.TMD_Server.LoadPlayfieldAndWait(struct.Playfield) Then
          If Sys.Sys.DStore.Config.Is_Slave_Tool Then
            MsgBox("Playfield could not be loaded", MsgBoxStyle.Information, Me.ParentWindow.Title)
            Return
          End If
        End If

        If Sys.Sys.TMD_Server.EntitySpawnFromBlueprint(struct, wd.Blueprint) Then
          MsgBox("Spawn request send. Expect a Planet with ID >= 1000000 after a while", MsgBoxStyle.Information, Me.ParentWindow.Title)
        End If

      End If
    End If
  End Sub

  ''' <summary>
  ''' The warning is confirmed before the selection is checked, so the prompt appears even with
  ''' nothing selected.
  ''' </summary>
  Private Sub mnuCreateClone_Click(sender As Object, e As RoutedEventArgs)
    Try
      If MsgBox("Currently, cloned structures can not be used and can cause losses. Really continue?", MsgBoxStyle.YesNo, "Clone Structure") = MsgBoxResult.No Then Return
      If dtgBuilding.SelectedItem Is Nothing Then Return

      Dim struct As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)

      ' Locally the clone is sent straight to the server; on a remote slave tool only the ID goes
      ' out through Synchronization.
      If Not Sys.Sys.DStore.Config.Is_Remote_Slave_Tool Then
        If Not Sys.Sys.TMD_Server.LoadPlayfieldAndWait(struct.Playfield) Then
          If Sys.Sys.DStore.Config.Is_Slave_Tool Then
            MsgBox("Playfield could not be loaded", MsgBoxStyle.Information, Me.ParentWindow.Title)
            Return
          End If
        End If

        ' EntityClone writes its offsets into the selected grid item itself. Example: NS 100, Height 50,
        ' EW 200 becomes 110, 80, 210, and each further clone of the same row adds again.
        If Sys.Sys.TMD_Server.EntityClone(struct) Then
          MsgBox("Spawn request send. Please wait for an answer and check the playfield", MsgBoxStyle.Information, Me.ParentWindow.Title)
        End If

      Else
        Synchronization.Request_CloneStructure(CType(dtgBuilding.SelectedItem, clsStructure).ID)
        MsgBox("Clone Request sent to Server. Only close landmarks. If you see it, fine.", , "Clone Structure")
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Asks the server for block statistics and, on Success, reads them back from
  ''' Structure_BlockStatistics_Col by the same ID to show them in a modal ShipBlocks window; the
  ''' wait cursor is reset on both branches.
  ''' </summary>
  Private Sub mnuShowBlockInfo_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return

      Dim oEnt As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)
      Mouse.OverrideCursor = Cursors.Wait
      If Sys.Sys.TMD_Server.Structure_GetBlockStatistics(oEnt.ID) = eTCPAntwortResult.Success Then
        Mouse.OverrideCursor = Nothing
        Dim bs As clsStructure_BlockStatistics = Sys.Sys.DStore.Structure_BlockStatistics_Col.Find(oEnt.ID)
        Dim ws As New ShipBlocks With {.Blocks = bs.Blocks, .Owner = Me.ParentWindow, .Title = "Blocks in " & oEnt.Name}
        ws.ShowDialog()
      Else
        Mouse.OverrideCursor = Nothing
      End If

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Marks the selected structures as ignored in one Structure_DataAccess context. SaveChanges runs
  ''' once after the loop, so an exception inside the loop skips saving entirely.
  ''' </summary>
  Private Sub mnuRemoveFromlist_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItems Is Nothing Then Return
      If MsgBox("Do you really want to remove all selected structures from the list? They will load back on restart of the tool!", MsgBoxStyle.YesNo) <> vbYes Then Return

      Using ctx As New Structure_DataAccess
        For i As Integer = 0 To dtgBuilding.SelectedItems.Count - 1
          If i >= dtgBuilding.SelectedItems.Count Then Exit For
          ' The ID is read late-bound from each selected item.
          ctx.Ignore(dtgBuilding.SelectedItems.Item(i).ID, False)
        Next
        ctx.SaveChanges()
      End Using
      MsgBox("Done! DO NOT DELETE the ignore file in the TME_Data directory", MsgBoxStyle.Information)

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' With one row selected, the copied row is cut down to the current cell: the cell at the current
  ''' column's DisplayIndex is kept and the rest are removed. Example: with the cursor in the third
  ''' displayed column, only that cell reaches the clipboard; with several rows selected, whole rows
  ''' are copied.
  ''' </summary>
  Private Sub dtgBuilding_CopyingRowClipboardContent(sender As Object, e As DataGridRowClipboardEventArgs)
    Try
      If dtgBuilding.SelectedItems Is Nothing Then Return
      If dtgBuilding.SelectedItems.Count = 1 Then
        Dim dc As DataGridClipboardCellContent = e.ClipboardRowContent(dtgBuilding.CurrentCell.Column.DisplayIndex)
        ' The cell is taken out before Clear, so it can be added back as the only entry.
        e.ClipboardRowContent.Clear()
        e.ClipboardRowContent.Add(dc)
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Sends an export request for each selected structure, with no confirmation.
  ''' </summary>
  Private Sub mnuRequestExportInfo_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItems Is Nothing Then Return
      If dtgBuilding.SelectedItems.Count <= 0 Then Return

      For i% = 0 To dtgBuilding.SelectedItems.Count - 1
        If i% >= dtgBuilding.SelectedItems.Count Then Exit For
        Dim struct = CType(dtgBuilding.SelectedItems(i%), clsStructure)
        Sys.Sys.TMD_Server.Send_Entity_Export(struct)
      Next
    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try
  End Sub

  ''' <summary>
  ''' Renames the selected structure with text from wdTextEingabe, prefilled with the current name;
  ''' the activity entry is written before the rename is sent.
  ''' </summary>
  Private Sub mnuSetName_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return
      Dim name As String = CType(dtgBuilding.SelectedItem, clsStructure).Name

      Dim wd As New wdTextEingabe()
      wd.Text_Feld = name
      If wd.ShowDialog() = False Then Return
      Structure_Activity.AddStructureActivity(CType(dtgBuilding.SelectedItem, clsStructure).ID, eStructureActivityType.ChangedName, "", 0, 0)
      Sys.Sys.TMD_Server.Entity_SetName(CType(dtgBuilding.SelectedItem, clsStructure).ID, wd.Text_Feld)
    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try

  End Sub

  ''' <summary>
  ''' Asks the server to load the playfield without waiting for it, unlike the LoadPlayfieldAndWait
  ''' calls in other handlers.
  ''' </summary>
  Private Sub mnuLoadPF_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return

      Dim struct = CType(dtgBuilding.SelectedItem, clsStructure)
      Sys.Sys.TMD_Server.Load_Playfield(struct.Playfield)

    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try
  End Sub

  ''' <summary>
  ''' Each regenerate menu item maps to RegeneratePF. This one passes no faction, so the default
  ''' Unset skips the faction change.
  ''' </summary>
  Private Sub mnuRegenerate_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF()
  End Sub

  Private Sub mnuRegenerateZirax_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF(eOwnership.Zirax)
  End Sub

  Private Sub mnuRegeneratePolaris_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF(eOwnership.Polaris_mk3)
  End Sub

  Private Sub mnuRegenerateTalon_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF(eOwnership.FARLANE_Army)
  End Sub

  Private Sub mnuRegenerateAln_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF(eOwnership.MES_Galdos)
  End Sub

  Private Sub mnuRegenerateUCH_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF(eOwnership.UCH)
  End Sub

  Private Sub mnuRegenerateKriel_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF(eOwnership.Fed_Krieg)
  End Sub

  Private Sub mnuRegeneratePirates_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF(eOwnership.The_World__)
  End Sub

  Private Sub mnuRegenerateTraders_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF(eOwnership.Traders)
  End Sub

  Private Sub mnuRegenerateCivilian_Click(sender As Object, e As RoutedEventArgs)
    RegeneratePF(eOwnership.Civilian)
  End Sub

  ''' <summary>
  ''' Asks whether to warp locally, copies the selection into a List and starts Regenerate without
  ''' awaiting it. The UI returns at once, and later selection changes do not affect the snapshot.
  ''' </summary>
  Private Sub RegeneratePF(Optional neuFaction As eOwnership = eOwnership.Unset)
    Try
      If Sys.Sys.DStore.Config.Is_Remote_Slave_Tool Then
        Dim eingabe = MsgBox("Not possible on Remote Slave Tool. Please use rcon to do this.", MsgBoxStyle.OkOnly, "Info")
        Return
      Else
        Dim localwarp As Boolean = (MsgBox("Local Regeneration? If yes, you will be warped to the structures to be regenerated!", MsgBoxStyle.YesNo, "Info") = MsgBoxResult.Yes)
        Dim lStructList As New List(Of clsStructure)
        If dtgBuilding.SelectedItems IsNot Nothing Then
          If dtgBuilding.SelectedItems.Count > 0 Then
            For Each soStruct As Object In dtgBuilding.SelectedItems
              lStructList.Add(CType(soStruct, clsStructure))
            Next
          End If
        End If
        Dim regTask As Task = Regenerate(lStructList, localwarp, neuFaction)
      End If
    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try
  End Sub

  ''' <summary>
  ''' Starts Regenerate_Do on a new task through Task.Factory.StartNew; exceptions inside are logged
  ''' by Regenerate_Do itself.
  ''' </summary>
  Public Function Regenerate(structList As List(Of clsStructure), localWarp As Boolean, Optional newFaction As eOwnership = eOwnership.Unset) As Task
    Return Task.Factory.StartNew(Sub()
                                   Regenerate_Do(structList, localWarp, newFaction)
                                 End Sub)
  End Function

  ''' <summary>
  ''' Regenerates each structure in list order through a console command carrying the playfield's
  ''' process ID. It optionally warps the own player there first and changes the faction afterwards.
  ''' </summary>
  Public Sub Regenerate_Do(structList As List(Of clsStructure), localWarp As Boolean, Optional newFaction As eOwnership = eOwnership.Unset)
    Try
      Dim oP As clsProzess = Nothing
      Dim lastPlayfield As String = ""

      For Each oSt As clsStructure In structList
        If localWarp Then
          Player_Edit.WarpTo(Sys.Sys.DStore.Config.Own_Player_ID, oSt.Playfield, oSt.Coordinates.NS, oSt.Coordinates.Height, oSt.Coordinates.EW)
          ' WaitForDslInSec is in seconds; for example, 5 gives a 5000 ms pause after each warp
          ' before the command.
          Thread.Sleep(Sys.Sys.DStore.Config.WaitForDslInSec * 1000)
        End If

        ' The process is looked up only when the playfield differs from the previous structure's.
        ' Example: playfields A, A, B cause two lookups, so a list grouped by playfield needs
        ' fewer lookups.
        If oSt.Playfield <> lastPlayfield Then
#Region "ProzessHolen"
          ' Es könnten beim LOCATION_AST_FIELD auch mehrere Prozesse laufen. Daher wäre hier wieder einer überflüssig
          oP = Sys.Sys.DStore.Prozess_Col.Where(Function(x) x.Playfield = oSt.Playfield).FirstOrDefault
          lastPlayfield = oSt.Playfield
#End Region
        End If


        ' Without a process, only a log line is written; the faction change below still runs for
        ' this structure.
        If oP Is Nothing OrElse oP.ID = Nothing Then
          Log.Log("Prozess for " & oSt.Playfield & " not found.", Log.eTyp.Admin_Console)
        Else
          Structure_Activity.AddStructureActivity(oSt.ID, eStructureActivityType.Regenerated, "")
          Dim antwort = Sys.Sys.TMD_Server.ConsoleCommand($"regeneratestructure {oP.ID} {oSt.ID}")
        End If

        If newFaction <> eOwnership.Unset Then
          Sys.Sys.TMD_Server.Structure_ChangeToAlnFaction(oSt.ID, newFaction)
        End If
        ' A 500 ms pause between structures, so a list of 20 takes at least 10 seconds plus any
        ' warp waits.
        Thread.Sleep(500)

      Next
    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try
  End Sub

  ''' <summary>
  ''' Sets the selected structure private to a player picked in ChoosePrivateWindow; an ID of
  ''' Nothing means no pick was made.
  ''' </summary>
  Private Sub mnuSetPrivate_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return

      Dim Plr = ChoosePrivateWindow.ChoosePlayer()
      If Plr.ID = Nothing Then Return

      If MsgBox("Set selected structure private to " & Plr.Name & "?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Return


      Structure_Activity.AddStructureActivity(CType(dtgBuilding.SelectedItem, clsStructure).ID, eStructureActivityType.ChangedFaction, "To: Private " & Plr.Name, 0, 0)
      ' The player's Private_ID, not its ID, is sent in the telnet command.
      Sys.Sys.Telnet_Con.Change_Faction_Structure_Private(Plr.Private_ID, CType(dtgBuilding.SelectedItem, clsStructure).ID, CType(dtgBuilding.SelectedItem, clsStructure).Playfield)
    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try

  End Sub


  ''' <summary>
  ''' Undocks the selected structure by console command. Like regeneration, it needs the process
  ''' running the structure's playfield, found in Prozess_Col.
  ''' </summary>
  Private Sub mnuUndock_Click(sender As Object, e As RoutedEventArgs)
    Try
      If dtgBuilding.SelectedItem Is Nothing Then Return

      Dim oSt As clsStructure = CType(dtgBuilding.SelectedItem, clsStructure)
      Dim oP As clsProzess = Sys.Sys.DStore.Prozess_Col.Where(Function(x) x.Playfield = oSt.Playfield).FirstOrDefault

      If oP Is Nothing OrElse oP.ID = Nothing Then
        MsgBox("Click Found. the space sector for the selected structure has to be loaded on the server. Please warp there.", MsgBoxStyle.Exclamation)
        Return
      Else
        Structure_Activity.AddStructureActivity(oSt.ID, eStructureActivityType.Regenerated, "")
        Sys.Sys.TMD_Server.ConsoleCommand($"undock {oP.ID} {oSt.ID}")
      End If
    Catch ex As Exception
      Log.Log_Exception(ex, "Toolmessage")
    End Try
  End Sub
End Class
End Namespace
