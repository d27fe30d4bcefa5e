Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper
Imports EmpAdminHelper.DataStore



Namespace A


    ''' <summary>
    ''' Playfield admin window. Grid editing goes through dtgEdit, which is built on the lock key
    ''' GB.I(34654), and the same key is checked for the edit lock.
    ''' </summary>
    Public Class wdPlayfields
        Private Const LockTableName As String = "wdPlayfield"

        Private PlayfieldDataAccess As Playfield_DataAccess


        ''' <summary>
        ''' The order matters. The helper must exist before the lock check can clear dtgEdit.CanEdit, and
        ''' CanEdit is cleared before LoadData runs. Without the lock, both the grid and the helper are
        ''' read-only.
        ''' </summary>
        Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)

            Dim Database = Sys.DStore
            Dim clsWindowSize_Col = Database.WindowSize_Col
            clsWindowSize_Col.Load(Me, "")

            PlayfieldDataAccess = New Playfield_DataAccess
            dtgEdit = New DataGridEditor(Me, PlayfieldDataAccess, GB.I(34654), dtgDaten, txtOverlay)

            Me.DataContext = Sys.DStore.Config

            If dtgEdit.CheckLock() = False Then
                dtgDaten.IsReadOnly = True
                dtgEdit.CanEdit = False
            End If

            Call dtgEdit.LoadData()
        End Sub

        ''' <summary>
        ''' Assigning Nothing to a WithEvents field also detaches the Handles wiring, so LoadValues can no
        ''' longer reach this window after it closes.
        ''' </summary>
        Private Sub Window_Closed(sender As Object, e As EventArgs)
            Call dtgEdit.Unload()
            dtgEdit = Nothing
        End Sub

        ''' <summary>
        ''' There is no Try here. An exception from SaveChanges or from the exchange leaves the window open.
        ''' On a remote slave tool the edited list dtgEdit.Data is sent only after SaveChanges has run.
        ''' </summary>
        Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)

            Sys.DStore.WindowSize_Col.Save(Me, "")
            Call dtgEdit.SaveChanges()

            If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                Synchronization.Exchange_Playfield(dtgEdit.Data, 0, 0)
            End If

            Close()
        End Sub


        ''' <summary>
        ''' Handler for the helper's LoadValues event. Handled is never set here, so it keeps whatever value
        ''' the caller passed in.
        ''' </summary>
        Private Sub dtgEdit_DataRequested(ByRef Handled As Boolean) Handles dtgEdit.LoadValues

            If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                Dim Result = CType(Sys.TMD_Server, SyncClientHandler).Get_Data(Sync.eDataExchange.Playfield, Date.MinValue)
            End If

        End Sub


        ''' <summary>
        ''' WithEvents is required for the Handles dtgEdit.LoadValues clause above.
        ''' </summary>
        Private WithEvents dtgEdit As DataGridEditor

        ''' <summary>
        ''' sender is Object, so SelectAll is late-bound and fails at runtime on a control without
        ''' that member.
        ''' </summary>
        Private Sub Txt_SelectAll(sender As Object, e As RoutedEventArgs)
            If sender Is Nothing Then Exit Sub
            sender.SelectAll()
        End Sub

        ''' <summary>
        ''' Marking the first click as handled stops the TextBox from placing the caret. Focus then
        ''' raises GotKeyboardFocus, and Txt_SelectAll keeps the whole text selected. Once the box
        ''' has focus, clicks position the caret normally.
        ''' </summary>
        Private Sub Txt_SelectivelyIgnoreMouseButton(sender As Object, e As MouseButtonEventArgs)
            If sender Is Nothing Then Exit Sub

            'Give focus to the TextBox if it does not have it yet.
            If Not sender.IsKeyboardFocusWithin Then
                e.Handled = True
                sender.Focus()

            End If
        End Sub


        ''' <summary>
        ''' A remote slave tool is refused before the selection is even checked. Exceptions are
        ''' logged, so the confirmation box appears only if Playfield_Wipe returns normally.
        ''' </summary>
        Private Sub MnuWipe_OnClick(sender As Object, e As RoutedEventArgs)

            Try

                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    Dim mr = MsgBox(GB.I(34677), vbInformation, Title)
                    Exit Sub
                End If

                If dtgDaten.SelectedItem Is Nothing Then Exit Sub

                If MsgBox(GB.I(34921) + CType(dtgDaten.SelectedItem, clsPlayfield).Name + GB.I(9757), vbYesNo) = MsgBoxResult.Yes Then

                    WipePlayfield.WipePlayfield.Playfield_Wipe(CType(dtgDaten.SelectedItem, clsPlayfield), eWipeOption.All)

                    Dim mr = MsgBox(GB.I(34976), vbInformation, Title)

                End If

            Catch ex As Exception
                Log.Log_Exception(ex, NameOf(MnuWipe_OnClick))
            End Try


        End Sub

        ''' <summary>
        ''' Unlike the wipe handlers, this one does not stop on a remote slave tool.
        ''' </summary>
        Private Sub MnuBackup_OnClick(sender As Object, e As RoutedEventArgs)

            Try

                If dtgDaten.SelectedItem Is Nothing Then Exit Sub

                If MsgBox(GB.I(35085) + CType(dtgDaten.SelectedItem, clsPlayfield).Name + GB.I(9757), vbYesNo) = MsgBoxResult.Yes Then

                    Backup.Backup.Backup_Structures(CType(dtgDaten.SelectedItem, clsPlayfield).Name, True, "", False)

                End If

            Catch ex As Exception
                Log.Log_Exception(ex, NameOf(MnuBackup_OnClick))
            End Try


        End Sub
        Private Sub mnuWipeDeposits_Click(sender As Object, e As RoutedEventArgs)

            Try

                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    Dim mr = MsgBox(GB.I(34677), vbInformation, Title)
                    Exit Sub
                End If


                If dtgDaten.SelectedItem Is Nothing Then Exit Sub

                If MsgBox(GB.I(35164) + CType(dtgDaten.SelectedItem, clsPlayfield).Name + GB.I(35253), vbYesNo) = MsgBoxResult.Yes Then
                    WipePlayfield.WipePlayfield.Playfield_Wipe(CType(dtgDaten.SelectedItem, clsPlayfield), eWipeOption.Deposits)

                    Dim mr = MsgBox(GB.I(35473), vbInformation, Title)

                End If

            Catch ex As Exception
                Log.Log_Exception(ex, NameOf(mnuWipeDeposits_Click))
            End Try

        End Sub

        Private Sub mnuWipeGround_Click(sender As Object, e As RoutedEventArgs)

            Try

                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    Dim mr = MsgBox(GB.I(34677), vbInformation, Title)
                    Exit Sub
                End If

                If dtgDaten.SelectedItem Is Nothing Then Exit Sub

                If MsgBox(GB.I(35578) + CType(dtgDaten.SelectedItem, clsPlayfield).Name + GB.I(35675), vbYesNo) = MsgBoxResult.Yes Then

                    WipePlayfield.WipePlayfield.Playfield_Wipe(CType(dtgDaten.SelectedItem, clsPlayfield), eWipeOption.Ground)

                    Dim mr = MsgBox(GB.I(35760), vbInformation, Title)

                End If

            Catch ex As Exception
                Log.Log_Exception(ex, NameOf(mnuWipeGround_Click))
            End Try

        End Sub

        Private Sub mnuWipePOIs_Click(sender As Object, e As RoutedEventArgs)
            Try

                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    Dim mr = MsgBox(GB.I(34677), vbInformation, Title)
                    Exit Sub
                End If

                If dtgDaten.SelectedItem Is Nothing Then Exit Sub

                If MsgBox(GB.I(35861) + CType(dtgDaten.SelectedItem, clsPlayfield).Name + GB.I(35675), vbYesNo) = MsgBoxResult.Yes Then

                    WipePlayfield.WipePlayfield.Playfield_Wipe(CType(dtgDaten.SelectedItem, clsPlayfield), eWipeOption.POIs)

                    Dim mr = MsgBox(GB.I(35944), vbInformation, Title)

                End If

            Catch ex As Exception
                Log.Log_Exception(ex, NameOf(mnuWipePOIs_Click))
            End Try

        End Sub


        Private Sub mnuWipePlayer_Click(sender As Object, e As RoutedEventArgs)
            Try

                If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                    Dim mr = MsgBox(GB.I(34677), vbInformation, Title)
                    Exit Sub
                End If

                If dtgDaten.SelectedItem Is Nothing Then Exit Sub

                If MsgBox(GB.I(36043) + CType(dtgDaten.SelectedItem, clsPlayfield).Name + GB.I(35675), vbYesNo) = MsgBoxResult.Yes Then

                    WipePlayfield.WipePlayfield.Playfield_Wipe(CType(dtgDaten.SelectedItem, clsPlayfield), eWipeOption.Player)

                    Dim mr = MsgBox(GB.I(36148), vbInformation, Title)

                End If

            Catch ex As Exception
                Log.Log_Exception(ex, NameOf(mnuWipePlayer_Click))
            End Try
        End Sub
        ''' <summary>
        ''' Copies the 22 class and limit fields from the selected row onto every playfield in
        ''' dtgEdit.Data, the selected one included. MaxStructures is not part of this set and has its
        ''' own menu. Nothing happens without the lock, because CanEdit is False then.
        ''' </summary>
        Private Sub mnuCopyClassRestriction_Click(sender As Object, e As RoutedEventArgs)

            Try

                If dtgDaten.SelectedItem Is Nothing Then Exit Sub
                If dtgEdit.CanEdit = False Then Exit Sub

                If MsgBox(GB.I(36271), vbYesNo) = MsgBoxResult.Yes Then

                    With CType(dtgDaten.SelectedItem, clsPlayfield)

                        For Each Playfield As clsPlayfield In dtgEdit.Data

                            Playfield.StructureControlCheck_EveryMinutes = .StructureControlCheck_EveryMinutes
                            Playfield.StructureControlCheck_MaxWarnings = .StructureControlCheck_MaxWarnings
                            Playfield.MaxFactionCV = .MaxFactionCV
                            Playfield.MaxPlayerCV = .MaxPlayerCV
                            Playfield.MaxFactionBase = .MaxFactionBase
                            Playfield.MaxPlayerBase = .MaxPlayerBase
                            Playfield.MaxFactionSV = .MaxFactionSV
                            Playfield.MaxPlayerSV = .MaxPlayerSV
                            Playfield.MaxFactionHV = .MaxFactionHV
                            Playfield.MaxPlayerHV = .MaxPlayerHV
                            Playfield.MaxClassBase = .MaxClassBase
                            Playfield.MaxClassCV = .MaxClassCV
                            Playfield.MaxClassSV = .MaxClassSV
                            Playfield.MaxClassHV = .MaxClassHV
                            Playfield.MaxBlocksBase = .MaxBlocksBase
                            Playfield.MaxBlocksCV = .MaxBlocksCV
                            Playfield.MaxBlocksSV = .MaxBlocksSV
                            Playfield.MaxBlocksHV = .MaxBlocksHV
                            Playfield.MaxAllianceBase = .MaxAllianceBase
                            Playfield.MaxAllianceCV = .MaxAllianceCV
                            Playfield.MaxAllianceHV = .MaxAllianceHV
                            Playfield.MaxAllianceSV = .MaxAllianceSV

                        Next

                    End With

                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Only MaxStructures is copied, and only while CanEdit is True.
        ''' </summary>
        Private Sub MnuCopyMaxStructureLimit_Click(sender As Object, e As RoutedEventArgs)

            Try

                If dtgDaten.SelectedItem Is Nothing Then Exit Sub
                If dtgEdit.CanEdit = False Then Exit Sub

                If MsgBox(GB.I(36431), vbYesNo) = MsgBoxResult.Yes Then

                    With CType(dtgDaten.SelectedItem, clsPlayfield)

                        For Each Playfield As clsPlayfield In dtgEdit.Data
                            Playfield.MaxStructures = .MaxStructures
                        Next

                    End With

                End If

            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Every playfield is set to 999, whatever the selection. There is no confirmation and no CanEdit
        ''' check.
        ''' </summary>
        Private Sub btnResetBelongsTo_Click(sender As Object, e As RoutedEventArgs)

            Dim Data = CType(dtgDaten.SelectedItem, clsPlayfield)

            For Each pf As clsPlayfield In dtgEdit.Data
                pf.BelongsToOrigin = 999
            Next

        End Sub


        Private Sub mnuLoad_Playfield_Click(sender As Object, e As RoutedEventArgs)

            Try

                If dtgDaten.SelectedItem Is Nothing Then Exit Sub

                Dim Data = CType(dtgDaten.SelectedItem, clsPlayfield)

                Sys.TMD_Server.Load_Playfield(Data.Name, 20)

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Raus can shrink SelectedItems as rows leave the list, so the names are read from a copy
        ''' of the selection. Nothing happens without the lock, because CanEdit is False then.
        ''' </summary>
        Private Sub mnuRemoveFromlist_Click(sender As Object, e As RoutedEventArgs)

            Try

                If dtgDaten.SelectedItems Is Nothing Then Exit Sub
                If dtgEdit.CanEdit = False Then Exit Sub

                If MsgBox(GB.I(36593), vbYesNo) = MsgBoxResult.Yes Then

                    Dim Selected = dtgDaten.SelectedItems.Cast(Of Object).ToList()
                    For D = 0 To Selected.Count - 1

                        If D >= Selected.Count Then Exit For

                        ' Name is late-bound on the selected item.
                        PlayfieldDataAccess.Raus(Selected(D).Name, False)

                    Next

                    Dim mr = MsgBox(GB.I(8280), vbInformation, Title)

                End If

            Catch ex As Exception

            End Try

        End Sub

        Private Sub mnuReload_Structures_Click(sender As Object, e As RoutedEventArgs)

            Try

                If dtgDaten.SelectedItem Is Nothing Then Exit Sub

                Dim Data = CType(dtgDaten.SelectedItem, clsPlayfield)

                Dim EAH_Antwort = Sys.TMD_Server.GetStructureUpdateAndWait_Forced(Data.Name)
            Catch ex As Exception

            End Try

        End Sub

        Private Sub btnExport_Click(sender As Object, e As RoutedEventArgs)
            clsPlayfield_XML.ColToXML(Sys.Pfad_Temp + GB.I(36819))
            Dim mr = MsgBox(GB.I(36846), vbInformation, Title)
        End Sub

        ''' <summary>
        ''' The dialog is modal. LoadData runs again afterwards whatever the dialog returned.
        ''' </summary>
        Private Sub btnImport_Click(sender As Object, e As RoutedEventArgs)
            ' The import goes into this window's playfield access, so the grid shows it when LoadData loads again.
            Dim Fnstr As New PlayfieldImportWindow() With {
                .Owner = Me,
                .DataAccess = PlayfieldDataAccess
            }
            Fnstr.ShowDialog()

            Call dtgEdit.LoadData()

        End Sub

        ''' <summary>
        ''' Counter advances on every call, assigned or not. Example: with Counter 2 and Limit 3,
        ''' Target is assigned and Counter becomes 3. The next call skips the assignment and Counter
        ''' becomes 4.
        ''' </summary>
        Private Sub SetIfBelow(ByRef Counter As Integer, Limit As Integer, ByRef Target As Object, Value As Object)
            If Counter < Limit Then
                Target = Value
            End If
            Counter += 1
        End Sub


        Private Sub dtgDaten_KeyDown(sender As Object, e As KeyEventArgs)

        End Sub

        ''' <summary>
        ''' Like the copy menus, nothing happens while CanEdit is False; the loop walks ItemsSource rather
        ''' than dtgEdit.Data.
        ''' </summary>
        Private Sub btnSetAllMaxStructures_Click(sender As Object, e As RoutedEventArgs)

            If dtgEdit.CanEdit = False Then Exit Sub
            Dim Fnstr As New wdTextEingabe With {
                .Title = GB.I(36945),
                .Owner = Me
            }
            If Fnstr.ShowDialog() <> True OrElse Fnstr.Text_Feld = "" Then Exit Sub

            ' Val reads leading digits and gives 0 for non-numeric text. So "abc" sets every
            ' playfield to 0, and "12abc" gives 12. The Double result
            ' is rounded to even: 12.5 gives 12, 13.5 gives 14.
            Dim MaxStructures As Integer = Val(Fnstr.Text_Feld)

            Try

                For Each Playfield As clsPlayfield In dtgDaten.ItemsSource

                    Playfield.MaxStructures = MaxStructures

                Next

            Catch ex As Exception

            End Try

        End Sub
    End Class


End Namespace
