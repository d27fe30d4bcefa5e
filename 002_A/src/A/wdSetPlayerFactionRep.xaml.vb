Imports System.Windows
Imports System.Windows.Controls
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys

Namespace A

Public Class wdSetPlayerFactionRep

  Public Player As clsPlayer

  Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
    DStore.WindowSize_Col.Load(Me)
  End Sub

  Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
    ' Text that is not numeric, evaluates to zero or lies outside the Integer range is rejected;
    ' otherwise Val then CInt convert it, so "2.6" becomes 3.
    If Not IsNumeric(Me.txtValue.Text) OrElse Val(Me.txtValue.Text) = 0 OrElse Math.Abs(Val(Me.txtValue.Text)) > Integer.MaxValue Then
      Dim DR As MsgBoxResult = MsgBox(GB.I(14600), MsgBoxStyle.Exclamation, Me.Title)
      Exit Sub
    End If

    If Me.txtFaction.Text = "" Then
      MsgBox(GB.I(14657), MsgBoxStyle.Exclamation, Me.Title)
      Exit Sub
    End If

    If Player Is Nothing OrElse Player.Online = False Then
      Dim DR As MsgBoxResult = MsgBox(GB.I(14704), MsgBoxStyle.Exclamation, Me.Title)
      Exit Sub
    End If

    ' Window size is saved only once all three checks have passed.
    DStore.WindowSize_Col.Save(Me)

    Dim B As Boolean = TMD_Server.ChangeFactionReputation(Player, Me.txtFaction.Text, CInt(Val(Me.txtValue.Text)))
    Me.Close()
  End Sub

End Class
End Namespace
