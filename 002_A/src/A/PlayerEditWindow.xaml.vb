' Lets an operator edit a player's stored data. The shared ShowDialog asks for confirmation, kicks
' the player and downloads his file. It then parses the file into a fresh clsPlayer and shows this
' window bound to that copy, uploading the change only when the window returns True. The player's
' binary is reloaded at the end after a failed read or an upload attempt, but the early exits
' (remote tool, failed download, cancelled edit) skip the reload. The instance handlers only
' restore or save the window size and set DialogResult.
Imports System.Windows
Imports System.Windows.Controls
Imports EmpAdminHelper

Namespace A
Public Class PlayerEditWindow
    Public Player As clsPlayer

    ''' <summary>
    ''' Shared, so it is called on the class; Player is the live player, while editing happens on a
    ''' separate copy read from his file.
    ''' </summary>
    Public Shared Overloads Sub ShowDialog(Player As clsPlayer, Optional Owner As Window = Nothing)
        Dim Bin As clsBinary_File
        Dim PlayerFromFile As New EmpAdminHelper.clsPlayer()
        Dim errmsg As String = ""
        Dim Result_Dialog As MsgBoxResult
        Result_Dialog = MsgBox("Dieser Spieler wird jetzt aufgezeichnet." + Environment.NewLine + "Drücke Nein, sollten weitere Daten geschrieben werden.", MsgBoxStyle.YesNo)
        If Result_Dialog = MsgBoxResult.Yes Then
            ' A remote-slave tool may not write, so it stops here, before anyone is kicked or
            ' downloaded.
            If Sys.DStore.Config.Is_Remote_Slave_Tool Then
                Log.Log("Remotemodul kann nichts schreiben", Log.eTyp.Warning, "", False)
                Exit Sub
            End If
            Sys.Telnet_Con.Player_KickAndWait(Player, "Wegen schreiben")
            If Sys.FTransfer.Download_Player(Player.ID, False, True) = False Then
                Log.Log("Fehler bei Download des Players", Log.eTyp.Warning, "", False)
                Exit Sub
            End If
            ' The player's file in Pfad_Player, whatever its extension; Nothing when he has none.
            Dim tmpFile = GameFile.GameFile.PlayerFile(Player.ID)
            Bin = New EmpAdminHelper.clsBinary_File(tmpFile)
            ' Bin is built even when tmpFile is Nothing; AndAlso keeps Read_Datei from running
            ' then, and errmsg stays empty, so the logged message carries no detail.
            If tmpFile IsNot Nothing AndAlso Bin.Read_Datei(errmsg) Then
                PlayerFromFile = New EmpAdminHelper.clsPlayer
                PlayerFromFile.FromBinary(Bin, False)
                Dim test As New PlayerEditWindow With {.Player = PlayerFromFile}
                test.Owner = Owner
                Dim TestResult As Boolean? = test.ShowDialog
                ' Cancel leaves a False result, which ends here without upload and without the
                ' final reload.
                If Not TestResult Then Exit Sub
                If Not Player_Edit.Player_Edit.Upload_PlayerChange(PlayerFromFile, Bin, errmsg, "", True, False, True) Then
                    EmpAdminHelper.Log.Log("Fehler bei Upload von Betteln:" + errmsg, EmpAdminHelper.Log.eTyp.Warning, "", False)
                End If
            Else
                EmpAdminHelper.Log.Log("Fehler bei Upload von Betteln:" + errmsg, EmpAdminHelper.Log.eTyp.Warning, "", False)
            End If
            ' Refreshes the locally loaded player from his binary file.
            GameFile.GameFile.LoadPlayer_Binary(Player.ID)
        End If


    End Sub
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        Me.DataContext = Player
    End Sub

    Private Sub btnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = False
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Me.DialogResult = True
    End Sub

End Class
End Namespace
