' Copies a chosen player's save file onto the own player's ID and uploads it, then runs follow-up
' steps on confirm or cancel. Window_Loaded checks that an own ID and player are set, then calls
' Rename, which kicks the own player, downloads files, calls SavePlayer for the own ID, copies and
' uploads. Overtake, from the confirm button, copies the own file back onto the chosen player's ID
' and uploads it when Single is set, then calls LoadSavedPlayer and reloads both binaries. Cancel
' does that reload only with Single.
Imports System.IO
Imports System.Windows
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys

Namespace A
Public Class NewName

    Public player As clsPlayer
    Public [Single] As Boolean = False

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        DStore.WindowSize_Col.Load(Me, "")
        ' An Own_Player_ID of 0 stops the window before any transfer.
        If DStore.Config.Own_Player_ID = 0 Then
            MsgBox(GB.I(32575), MsgBoxStyle.Information)
            Me.Close()
            Exit Sub
        End If
        If player Is Nothing Then
            Me.Close()
            Exit Sub
        End If
        Rename()
    End Sub

    Private Sub btnÜbernehmen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me, "")
        Overtake()
    End Sub

    Private Sub BtnCancel_OnClick(sender As Object, e As RoutedEventArgs)
        DStore.WindowSize_Col.Save(Me, "")
        Cancel()
    End Sub

    Private Sub Rename()
        Try
            If DStore.Config.Is_Remote_Slave_Tool Then
                MsgBox(GB.I(32646), MsgBoxStyle.Exclamation)
                ' Leaves the window open without setting the message text.
                Exit Sub
            End If
            Dim ownPlayer As clsPlayer = DStore.Player_Col.Find_SteamID(DStore.Config.Own_Player_ID)
            ' The kick is awaited, so the downloads below start only after it returns.
            Telnet_Con.Player_KickAndWait(ownPlayer, GB.I(32755))
            Dim Suc_Own As Boolean = FTransfer.Download_Player(DStore.Config.Own_Player_ID, True, False)
            If [Single] = True Then
                Dim Suc_original As Boolean = FTransfer.Download_Player(player.ID, True, False)
            End If
            If DStore.Config.Direct_Connect = True Then
                FTransfer.Download_Player(player.ID, False, False)
            End If
            ' SavePlayer for the own ID pairs with the LoadSavedPlayer calls in Overtake and
            ' Cancel.
            Dim Success As Boolean = FTransfer.SavePlayer(DStore.Config.Own_Player_ID)

            ' Overwrites the own player's local file with the chosen player's file. A missing
            ' source file throws, which ends in the log call below with the window still open.
            File.Copy(Pfad_Player & player.ID & GB.I(2370), Pfad_Player & DStore.Config.Own_Player_ID & GB.I(2370), True)

            Dim uploadSuccess = FTransfer.Upload_Player(DStore.Config.Own_Player_ID, True)
            If uploadSuccess = False Then
                Dim r = MsgBox(GB.I(32802), MsgBoxStyle.Exclamation)
                ' Closing here means Overtake and Cancel never run for this window.
                Me.Close()
                Exit Sub
            End If

            If [Single] = True Then
                txtMessage.Text = GB.I(33054) & Environment.NewLine & GB.I(33230) & Environment.NewLine & GB.I(33364)
            Else
                txtMessage.Text = GB.I(33054) & Environment.NewLine & GB.I(33453) & Environment.NewLine & GB.I(33364)
            End If
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(33715), "")
        End Try
    End Sub

    Private Sub Overtake()
        Try
            If [Single] = True Then
                FTransfer.Download_Player(DStore.Config.Own_Player_ID, False, False)
                File.Copy(Pfad_Player & DStore.Config.Own_Player_ID & GB.I(2370), Pfad_Player & player.ID & GB.I(2370), True)
                Dim uploadSuccess = FTransfer.Upload_Player(player.ID, True)
                ' A failed upload only warns, and the own player is still reloaded below.
                If uploadSuccess = False Then
                    Dim r = MsgBox(GB.I(33738), MsgBoxStyle.Exclamation)
                End If
            End If
            Dim Suc_own As Boolean = FTransfer.LoadSavedPlayer(DStore.Config.Own_Player_ID)
            GameFile.GameFile.LoadPlayer_Binary(DStore.Config.Own_Player_ID)
            GameFile.GameFile.LoadPlayer_Binary(player.ID)
        Catch ex As Exception
            Log.Log_Exception(ex, GB.I(33998), "")
        End Try

        ' Sits outside the Try so the window closes even after a logged exception.
        Me.Close()
    End Sub

    Public Sub Cancel()
        ' Without Single, cancelling only closes the window.
        If [Single] = True Then
            Dim Suc_own As Boolean = FTransfer.LoadSavedPlayer(DStore.Config.Own_Player_ID)
            GameFile.GameFile.LoadPlayer_Binary(player.ID)
            Me.Close()
            Exit Sub
        End If
        Me.Close()
    End Sub

End Class

End Namespace
