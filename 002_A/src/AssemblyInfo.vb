Imports System.Reflection
Imports System.Runtime.InteropServices

' Allgemeine Informationen über eine Assembly werden über die folgenden
' Attribute gesteuert. Ändern Sie diese Attributwerte, um die Informationen zu ändern,
' die mit einer Assembly verknüpft sind.

<Assembly: AssemblyTitle("EmpAdminHelper")>
<Assembly: AssemblyDescription("Emp Admin Helper makes automation of the process defined and faster than Emplement. Folders and files are identified to modify and Emp Admin Helper replaces the paths.")>
<Assembly: AssemblyCopyright("Copyright ©2018-2021 RalriFen")>
<Assembly: AssemblyProduct("EmpAdminHelper")>

' Durch Festlegen von ComVisible auf "false" werden die Typen in dieser Assembly unsichtbar
' für COM-Komponenten.  Wenn Sie auf einen Typ in dieser Assembly von
' COM zugreifen müssen, setzen Sie das ComVisible-Attribut für diesen Typ auf "true".
<Assembly: ComVisible(False)>

' Die folgenden GUIDs sind für die Typbibliothek, wenn dieses Projekt für COM verfügbar gemacht wird.
<Assembly: Guid("0969e4c3-922b-401a-b3b7-98aa92cdb491")>

' Versionsinformationen für eine Assembly bestehen aus den folgenden vier Werten:
'
'      Hauptversion
'      Nebenversion
'      Buildnummer
'      Revision
'

<Assembly: AssemblyVersion("1.61.5.0")>
<Assembly: AssemblyFileVersion("1.61.5.0")>
