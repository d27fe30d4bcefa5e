Imports System.Xml.Linq

''' <summary>The playfields of the Dat store as an XML file.</summary>
Public Class clsPlayfield_XML

    ''' <summary>
    ''' Writes every playfield of the Dat store into the file: a root "Playfields" holding one "Playfield" element per
    ''' playfield with its values as XMLConverter writes them. False (and the error logged) when it cannot be written.
    ''' </summary>
    Public Shared Function ColToXML(FileName As String) As Boolean
        Try
            Dim Root As New XElement("Playfields")
            Using da As New Playfield_DataAccess
                For Each Playfield In da.GetAll.Cast(Of clsPlayfield)()
                    Dim Element As New XElement("Playfield")
                    XMLConverter.IntoXML(Playfield, Element)
                    Root.Add(Element)
                Next
            End Using
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(FileName)))
            Call New XDocument(New XDeclaration("1.0", "utf-8", "yes"), Root).Save(FileName)
            Return True
        Catch ex As Exception
            Log.Log_Exception(ex, "Playfields to XML " & FileName, "clsPlayfield_XML")
            Return False
        End Try
    End Function
End Class
