Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' The saved structures: a structure backup (see Backup) is a folder Sys.Path_Backup\Structures\&lt;time&gt;, named by
''' its time (Backup.NameFormat, maybe with a suffix), holding a folder per structure named by its id; that folder holds
''' Entity.xml, the structure's values as XMLConverter writes them (elements named as clsStructure's properties: Id,
''' Name, Typ, Playfield, Owner_Typ, Owner_ID...).
''' </summary>
Public Class clsStructure_XML

    Public Const EntityFile As String = "Entity.xml"
    Public Const StructureFolder As String = "Structures"

    ''' <summary>
    ''' The structure's folder in the newest backup that holds it with an Entity.xml (the latest time by the backup
    ''' folders' names), without a separator at its end; "" when no backup holds it.
    ''' </summary>
    Public Shared Function GetFolder(ID As Long) As String
        Dim Root = Sys.Path_Backup & StructureFolder
        If Sys.Path_Backup = "" OrElse Not Directory.Exists(Root) Then Return ""
        Return If(Directory.GetDirectories(Root).OrderByDescending(Function(x) Path.GetFileName(x), StringComparer.Ordinal).
                  Select(Function(x) Path.Combine(x, ID.ToString())).
                  FirstOrDefault(Function(x) File.Exists(Path.Combine(x, EntityFile))), "")
    End Function

    ''' <summary>The structure as the Entity.xml in its backup folder (GetFolder) holds it.</summary>
    Friend Shared Function Load(Folder As String) As clsStructure
        Dim Struct As New clsStructure
        XMLConverter.FromXML(XElement.Load(Path.Combine(Folder, EntityFile)), Struct, New List(Of String))
        Return Struct
    End Function
End Class

''' <summary>A structure log entry (Entity) and the structure's backups.</summary>
Public Class clsStructure_Log_XML

    Public Property Entity As clsStructure_Log

    ''' <summary>
    ''' Gives the structure of the entry back to the owner its last backup holds (clsStructure_XML): a player's (Privat) and
    ''' a faction's through the console, the admin and alien factions through the server connection. The structure is
    ''' taken on the entry's New_Playfield, with OnOldPlayfield the copy left on its Old_Playfield. False when there
    ''' is no backup or the change was not sent.
    ''' </summary>
    Public Function SetToLastOwner(OnOldPlayfield As Boolean) As Boolean
        Dim Folder = clsStructure_XML.GetFolder(Entity.ID)
        If Folder = "" Then
            Log.Log("No backup of structure " & Entity.ID & ": its owner is unknown", Log.eTyp.Warning, "clsStructure_Log_XML")
            Return False
        End If
        Dim Last = clsStructure_XML.Load(Folder)
        Dim Playfield = If(OnOldPlayfield, Entity.Old_Playfield, Entity.New_Playfield)
        Select Case Last.Owner_Typ
            Case eOwnership.Privat
                Return Sys.Telnet_Con.Change_Faction_Structure_Private(Last.Owner_ID, Entity.ID, Playfield)
            Case eOwnership.Faction
                Dim Faction = Faction_DataAccess.GetEntity_s(Last.Owner_ID)
                Return Sys.Telnet_Con.Change_Faction_Structure(If(Faction.IsEmpty, Last.Owner_ID.ToString(), Faction.Abreviation), Entity.ID, Playfield)
            Case eOwnership.Admin
                Return Sys.TMD_Server.Structure_ChangeToAdmFaction(CInt(Entity.ID)) = eTCPAntwortResult.Ok
            Case eOwnership.Zirax To eOwnership.Civilian
                Return Sys.TMD_Server.Structure_ChangeToAlnFaction(CInt(Entity.ID), Last.Owner_Typ) = eTCPAntwortResult.Ok
            Case Else
                Log.Log("Structure " & Entity.ID & ": owner " & Last.Owner_Typ.ToString() & " cannot be given back", Log.eTyp.Warning, "clsStructure_Log_XML")
                Return False
        End Select
    End Function
End Class
