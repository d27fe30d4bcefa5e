Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Linq
Imports EmpAdminHelper

Namespace A
''' <summary>
''' Spawns a structure again from one of the structure backups (Backup: Path_Backup\Structures\&lt;time&gt;\&lt;id&gt;,
''' with the structure's values in Entity.xml). The backups are listed newest first; with ID set only those that hold
''' that structure, and only it is offered. The chosen structure gets its position in the warp dialog (WarpWindow) and is
''' spawned from its backup folder, as "Restore last version" does with the newest one.
''' </summary>
Public Class BackupWindow

    ''' <summary>The window that opened this one; its title heads the messages.</summary>
    Public ParentWindow As Window
    ''' <summary>The structure to add again; 0 offers every structure of the chosen backup.</summary>
    Public ID As Long = 0

    ''' <summary>A structure of a backup and the folder it is spawned from.</summary>
    Private Class BackupEntry
        Public Property Struct As clsStructure
        Public Property Folder As String
        Public ReadOnly Property Id As Long
            Get
                Return Struct.Id
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return Struct.Name
            End Get
        End Property
        Public ReadOnly Property Typ As eStruct_Type
            Get
                Return Struct.Typ
            End Get
        End Property
        Public ReadOnly Property Playfield As String
            Get
                Return Struct.Playfield
            End Get
        End Property
        Public ReadOnly Property Owner As String
            Get
                Return Struct.Owner
            End Get
        End Property
    End Class

    Private ReadOnly Property Root As String
        Get
            Return Sys.Path_Backup & clsStructure_XML.StructureFolder
        End Get
    End Property

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")
        If ID <> 0 Then Title = Title & " - " & ID

        Try
            If Sys.Path_Backup <> "" AndAlso Directory.Exists(Root) Then
                ' Newest first: the backup folders are named by their time (Backup.NameFormat).
                For Each Folder In Directory.GetDirectories(Root).OrderByDescending(Function(x) Path.GetFileName(x), StringComparer.Ordinal)
                    If ID <> 0 AndAlso Not File.Exists(Path.Combine(Folder, ID.ToString(), clsStructure_XML.EntityFile)) Then Continue For
                    cmbBackup.Items.Add(Path.GetFileName(Folder))
                Next
            End If
        Catch ex As Exception
            Log.Log_Exception(ex, "Structure backups", "")
        End Try

        If cmbBackup.Items.Count = 0 Then
            MsgBox("No structure backup found.", MsgBoxStyle.Information, Title)
            Close()
            Return
        End If
        cmbBackup.SelectedIndex = 0
    End Sub

    ''' <summary>Lists the structures of the chosen backup (only ID when it is set).</summary>
    Private Sub cmbBackup_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim Entries As New List(Of BackupEntry)
        Try
            If cmbBackup.SelectedItem Is Nothing Then Return
            Dim Backup As String = Path.Combine(Root, CStr(cmbBackup.SelectedItem))
            For Each Folder In Directory.GetDirectories(Backup)
                If ID <> 0 AndAlso Path.GetFileName(Folder) <> ID.ToString() Then Continue For
                Dim EntityFile = Path.Combine(Folder, clsStructure_XML.EntityFile)
                If Not File.Exists(EntityFile) Then Continue For
                Dim Struct As New clsStructure
                XMLConverter.FromXML(XElement.Load(EntityFile), Struct, New List(Of String))
                Entries.Add(New BackupEntry With {.Struct = Struct, .Folder = Folder})
            Next
        Catch ex As Exception
            Log.Log_Exception(ex, "Structure backup", "")
        Finally
            dtgStructures.ItemsSource = Entries
            If Entries.Count = 1 Then dtgStructures.SelectedIndex = 0
        End Try
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgStructures.SelectedItem Is Nothing Then Return
            Dim Entry = CType(dtgStructures.SelectedItem, BackupEntry)
            Dim MsgTitle As String = If(ParentWindow IsNot Nothing, ParentWindow.Title, Title)

            ' The position is entered in the warp dialog, as for the other spawns.
            Dim wert As Boolean? = New WarpWindow With {.Item = Entry.Struct, .Owner = Me}.ShowDialog()
            If wert <> True Then Return

            ' A load failure aborts only on a slave tool. Otherwise the spawn request is sent anyway.
            If Not Sys.TMD_Server.LoadPlayfieldAndWait(Entry.Struct.Playfield) Then
                If Sys.DStore.Config.Is_Slave_Tool Then
                    MsgBox("Playfield could not be loaded", MsgBoxStyle.Information, MsgTitle)
                    Return
                End If
            End If

            If Sys.TMD_Server.EntitySpawn(Entry.Struct, Entry.Folder) Then
                MsgBox("Spawn Request sent. Expect a Structure with ID >= 1000000 and a new playfield to open", MsgBoxStyle.Information, MsgTitle)
                Sys.DStore.WindowSize_Col.Save(Me, "")
                Close()
            Else
                MsgBox("Spawn request failed.", MsgBoxStyle.Exclamation, MsgTitle)
            End If
        Catch ex As Exception
            Log.Log_Exception(ex, "Add from Backup", "")
        End Try
    End Sub

    Private Sub btnAbbrechen_Click(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Save(Me, "")
        Close()
    End Sub

End Class
End Namespace
