#Region "Using"

Imports EmpAdminHelper

#End Region

Namespace A
    Public Class wdCrossServerEAH
#Region "Eigenschaften"


        Private DA As CrossServer_Config_DataAccess

        Const LockTableName As String = "wdCrossServer_Config"

        Dim WithEvents dtgEdit As DataGridEditor

#End Region

#Region "Window"

        Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)

            ''*** Fenstergröße laden
            Sys.DStore.WindowSize_Col.Load(Me)

            DA = New CrossServer_Config_DataAccess With {
                .ForeFrom = Me
                }
            Me.dtgEdit = New DataGridEditor(Me, DA, LockTableName, Me.dtgDaten, Me.txtOverlay)

            '*** Kann ich die Daten verändern?
            If Me.dtgEdit.CheckLock() = False OrElse Sys.DStore.Config.Is_Remote_Slave_Tool = False Then
                Me.dtgDaten.IsReadOnly = True ''*** Dann KEINEN Zugriff erlauben
                Me.dtgEdit.CanEdit = False
            End If

            ' The Task from LoadData is not awaited, so loading continues after Loaded returns.
            Dim Ret As System.Threading.Tasks.Task = Me.dtgEdit.LoadData
        End Sub

        Public Sub dtgEdit_LoadValues(ByRef Err As Boolean) Handles dtgEdit.LoadValues

            If Sys.DStore.Config.Is_Remote_Slave_Tool = True Then
                ' New DateTime is DateTime.MinValue. Err is never set here.
                Dim Ret As eTCPAntwortResult = CType(Sys.TMD_Server, SyncClientHandler).Get_Data(Sync.eDataExchange.All_Files, New DateTime)
            End If
        End Sub


        Private Sub btnÜbernehmen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

            ''*** Fenstergröße speichern
            Sys.DStore.WindowSize_Col.Save(Me)

            ' With sync inactive, no folders are created and SaveChanges is not called before the window
            ' closes.
            If Sys.DStore.Config.Sync_Type <> eSyncType.None_Active Then

                For Each Con As clsCrossServer_Config In Me.dtgEdit.Data
                    If Con.InPath <> "" And Con.InPath <> GB.I(15440) Then ''***.\Cross_Exports
                        If IO.Directory.Exists(Con.InPath) = False Then
                            Dim Di As IO.DirectoryInfo = IO.Directory.CreateDirectory(Con.InPath)
                        End If
                    End If
                Next

                Me.dtgEdit.SaveChanges()
            End If

            Me.Close()
        End Sub

        Private Sub Window_Closed(sender As System.Object, e As System.EventArgs)
            ' Closed also fires when the window is closed from the title bar, so Unload is reached on
            ' every close path.
            Me.dtgEdit.Unload()
            Me.dtgEdit = Nothing
        End Sub


        Private Sub mnuFTP_Test_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
            Try

                If Me.dtgDaten.SelectedItem Is Nothing Then Exit Sub
                Dim S As Boolean = CrossServer_Warp.FTP_Test_UploadFile(Me.dtgDaten.SelectedItem, True)
            Catch ex As Exception

            End Try
        End Sub

        Private Sub mnuFTP_PW_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

            Try

                If Me.dtgDaten.SelectedItem Is Nothing Then Exit Sub

                Dim CSW As clsCrossServer_Config = Me.dtgDaten.SelectedItem
                ''*** FTP-Passwort
                Dim Pass As New wdPassword
                Pass.Owner = Me
                ' Only a password confirmed with OK replaces FTP_PW; a cancel keeps it.
                If Pass.ShowDialog() <> True Then Exit Sub
                CSW.FTP_PW = Pass.Password

            Catch ex As Exception
            End Try

        End Sub


        Private Sub btnRepeatCSW_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

            Try
                ' Only the first configuration row is used as the target.
                Dim CSW As clsCrossServer_Config = CrossServer_Config_DataAccess.GetAll_s.FirstOrDefault

                If CSW Is Nothing OrElse IO.Directory.Exists(CSW.InPath) = False Then
                    MsgBox(GB.I(19688), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                If MsgBox(GB.I(19842), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                    Dim DateiName As String = Sys.FileDialog(GB.I(20104), Sys.Path_Backup, GB.I(20149), True, "", False)
                    If DateiName = "" Then Exit Sub

                    If IO.File.Exists(DateiName) = False Then Exit Sub

                    Dim NurDateiName As String = ""
                    ' InStrRev is 1-based and returns 0 when the separator is missing. I >= 0 is
                    ' therefore always true, and Mid then takes the whole string.
                    Dim I As Integer = InStrRev(DateiName, GB.I(20230)) ''***Chr(92)
                    If I >= 0 Then
                        NurDateiName = Mid(DateiName, I + 1)
                    End If
                    If NurDateiName = "" Then Exit Sub

                    ' InPath may end with the separator or not. File.Copy throws if the target
                    ' already exists, and that is logged below.
                    IO.File.Copy(DateiName, IO.Path.Combine(CSW.InPath, NurDateiName))
                End If


            Catch ex As Exception
                Log.Log_Exception(ex, GB.I(20245))
            End Try
        End Sub

#End Region

    End Class
End Namespace
