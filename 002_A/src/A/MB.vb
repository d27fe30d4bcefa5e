Imports System.IO

Namespace A
''' <summary>
''' The decrypter of the program's hidden resource assembly (DB.ResolveAssembly calls it with its key). The
''' encryption is not shipped, so M decodes nothing: it gives the stream's bytes as they are.
''' </summary>
Friend Class MB

    Friend Shared Function M(Key As Long, Data As Stream) As Byte()
        If Data Is Nothing Then Return New Byte() {}
        Using Buffer As New MemoryStream
            Data.CopyTo(Buffer)
            Return Buffer.ToArray()
        End Using
    End Function

End Class
End Namespace
