Imports System.Windows
Imports System.Xml.Linq
Imports EmpAdminHelper

Namespace A
''' <summary>
''' Imports playfield settings (the playfields window's Import): reads a file that the window's Export wrote
''' (clsPlayfield_XML.ColToXML, one "Playfield" element per playfield) and gives every playfield of the same name the
''' file's values; playfields the list lacks are added. The Ids stay those of the store.
''' </summary>
Public Class PlayfieldImportWindow

    ''' <summary>
    ''' The playfield access of the calling window: the import goes into its rows, so they are what its grid shows
    ''' when it loads again, and what it saves. Without one, the import uses an access of its own.
    ''' </summary>
    Public DataAccess As Playfield_DataAccess

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        ' The file the playfields window's Export writes.
        txtFile.Text = Sys.Pfad_Temp & GB.I(36819)
    End Sub

    Private Sub btnSelectFile_Click(sender As Object, e As RoutedEventArgs)
        Dim FileName As String = Sys.FileDialog(Me.Title, Sys.Pfad_Temp, "XML|*.xml", True, "", False)
        If FileName <> "" Then txtFile.Text = FileName
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        If Not IO.File.Exists(txtFile.Text) Then Exit Sub
        Try
            Import(txtFile.Text)
        Catch ex As Exception
            Log.Log_Exception(ex, "PlayfieldImportWindow.Import " & txtFile.Text, "")
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Title)
            Exit Sub
        End Try
        Sys.DStore.WindowSize_Col.Save(Me, "")
        DialogResult = True
    End Sub

    Private Sub Import(FileName As String)
        Dim Doc As XDocument = XDocument.Load(FileName)
        Dim Access As Playfield_DataAccess = If(DataAccess, New Playfield_DataAccess)
        Try
            Dim Playfields As List(Of clsPlayfield) = Access.GetAll.Cast(Of clsPlayfield)().ToList()
            Dim Ignore As New List(Of String) From {"Id"}
            For Each Element As XElement In Doc.Root.Elements("Playfield")
                Dim Imported As New clsPlayfield
                XMLConverter.FromXML(Element, Imported, Ignore)
                Dim Target As clsPlayfield = Playfields.FirstOrDefault(Function(x) x.Name = Imported.Name)
                If Target Is Nothing Then
                    Access.Add(Imported)
                    Playfields.Add(Imported)
                Else
                    XMLConverter.FromXML(Element, Target, Ignore)
                End If
            Next
            Access.SaveChanges()
        Finally
            If DataAccess Is Nothing Then Access.Dispose()
        End Try
    End Sub

End Class
End Namespace
