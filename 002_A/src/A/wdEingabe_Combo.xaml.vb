' A modal dialog that lets the user pick one combo box entry and returns it as an integer. Entries
' come either from a passed string list, where the result is the selected index, or from a named
' resource, where the result is the selected item itself. Request builds the dialog and shows it
' modally. It reads Combo_Neue_Auswahl only when the confirm button set DialogResult; otherwise it
' returns 0 and sets Cancel.
Imports System.Windows

Namespace A
Public Class wdEingabe_Combo
    Dim _Titel As String
    Dim _Combo_Aktuelle_Auswahl As Integer

    Public Combo_Neue_Auswahl As Integer
    Public Combo_Ressource As String

    Public ListItems As List(Of String)

    ''' <summary>
    ''' Resource mode. ListItems stays Nothing, and the load and confirm handlers test it to choose
    ''' the mode.
    ''' </summary>
    Public Sub New(AktuelleAuswahl As Integer, Titel As String, Optional Ressource As String = "")
        ' This call is required by the designer.
        InitializeComponent()

        _Titel = Titel
        _Combo_Aktuelle_Auswahl = AktuelleAuswahl
        Combo_Ressource = Ressource
        ' Add any initialization after the InitializeComponent() call.
        ListItems = Nothing
    End Sub
    Public Sub New(ListItem As List(Of String), AktuelleAuswahl As Integer, Titel As String)
        ' This call is required by the designer.
        InitializeComponent()

        _Titel = Titel
        _Combo_Aktuelle_Auswahl = AktuelleAuswahl
        ListItems = ListItem
        Combo_Ressource = ""
        ' Add any initialization after the InitializeComponent() call.
    End Sub


    Public Shared Function Request(owner As Windows.Window, AktuelleAuswahl As Integer, Titel As String, Ressource As String, Optional ByRef Cancel As Boolean = False) As Integer
        Dim res As Integer = 0
        Dim cDialog As New wdEingabe_Combo(AktuelleAuswahl, Titel, Ressource)
        cDialog.Owner = owner

        ' ShowDialog yields True when the confirm handler has set DialogResult; any other way of
        ' closing the window counts as a cancel.
        If cDialog.ShowDialog() = True Then
            res = cDialog.Combo_Neue_Auswahl
        Else
            ' Es wurde abgebrochen
            Cancel = True
        End If

        cDialog = Nothing
        Return res
    End Function

    Public Shared Function Request(owner As Windows.Window, ListItem As List(Of String), AktuelleAuswahl As Integer, Titel As String, Ressource As String, Optional ByRef Cancel As Boolean = False) As Integer
        Dim res As Integer = 0
        Dim cDialog As New wdEingabe_Combo(ListItem, AktuelleAuswahl, Titel)
        cDialog.Owner = owner

        If cDialog.ShowDialog() = True Then
            res = cDialog.Combo_Neue_Auswahl
        Else
            ' Es wurde abgebrochen
            Cancel = True
        End If

        cDialog = Nothing
        Return res
    End Function

    Private Sub wdEingabe_Combo_Loaded(sender As Object, e As RoutedEventArgs)
        Me.Title = _Titel

        If ListItems IsNot Nothing Then
            ' Quelle ist die übergebene Liste
            Dim x As Integer
            For x = 0 To ListItems.Count - 1
                ' Items are added up to the first entry that is blank after trimming; every entry
                ' after it is ignored.
                If Trim(ListItems(x)) = "" Then Exit For
                cmbAuswahl.Items.Add(ListItems(x))
            Next
            ' After the loop, x equals the number of items added. Exit For leaves it at the blank
            ' entry's index, and a full run leaves it at Count. Example: three entries with no
            ' blank give x = 3, so a selection of 2 is kept while 3 or more falls back to 0.
            If x - 1 < _Combo_Aktuelle_Auswahl Then _Combo_Aktuelle_Auswahl = 0
            cmbAuswahl.SelectedIndex = _Combo_Aktuelle_Auswahl
        Else
            If Combo_Ressource <> "" Then
                ' Quelle ist die Ressource-Auswahl
                cmbAuswahl.ItemsSource = Me.FindResource(Combo_Ressource).Selected_Item
                cmbAuswahl.SelectedItem = _Combo_Aktuelle_Auswahl
                cmbAuswahl.Focus()
            End If
        End If

    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        If ListItems IsNot Nothing Then
            ' Quelle ist die übergebene Liste
            Combo_Neue_Auswahl = cmbAuswahl.SelectedIndex
        Else
            If Combo_Ressource <> "" Then
                ' Quelle ist die Ressource-Auswahl
                Combo_Neue_Auswahl = cmbAuswahl.SelectedItem
            Else
                ' Quelle ist das Control
                Combo_Neue_Auswahl = cmbAuswahl.SelectedValue
            End If
        End If

        ' Setting DialogResult makes ShowDialog in Request return True, so the chosen value is
        ' read back.
        DialogResult = True
        Me.Close()
    End Sub


End Class
End Namespace
