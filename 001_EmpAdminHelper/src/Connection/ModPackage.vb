Imports System.IO
Imports EmpAdminHelper.Sync
Imports ProtoBuf

''' <summary>
''' One message between the tool and the server-side mod, in both directions. On the wire a message is a header of
''' three 4-byte little-endian integers, then the body:
'''   command id (SCmd) | request number | body length | body (protobuf, body length bytes; none when 0).
''' A request carries a number of its own (counting up from 1); the answer to it carries the same number. Messages
''' the server sends on its own (chat, player events) carry 0. This is the only place the layout is written down;
''' both ends (TMD_ServerConnection and the stand-in server) read and write through it.
''' </summary>
Public Class ModPackage
    Public Const HeaderLength As Integer = 12

    Public Property Cmd As SCmd
    Public Property RequestNo As Integer
    Public Property Body As Byte() = New Byte() {}

    Public Sub New()
    End Sub

    ''' <summary>A message whose body is the protobuf form of Data (no body when Data is Nothing).</summary>
    Public Sub New(Cmd As SCmd, RequestNo As Integer, Data As Object)
        Me.Cmd = Cmd
        Me.RequestNo = RequestNo
        If Data IsNot Nothing Then
            Using ms As New MemoryStream
                Meta.RuntimeTypeModel.Default.Serialize(ms, Data)
                Body = ms.ToArray()
            End Using
        End If
    End Sub

    ''' <summary>The body read as a T; an empty body gives a T with its defaults.</summary>
    Public Function GetData(Of T)() As T
        Using ms As New MemoryStream(Body)
            Return Serializer.Deserialize(Of T)(ms)
        End Using
    End Function

    ''' <summary>Writes the message in one piece.</summary>
    Public Sub Write(Stream As Stream)
        Dim Buffer(HeaderLength + Body.Length - 1) As Byte
        BitConverter.GetBytes(CInt(Cmd)).CopyTo(Buffer, 0)
        BitConverter.GetBytes(RequestNo).CopyTo(Buffer, 4)
        BitConverter.GetBytes(Body.Length).CopyTo(Buffer, 8)
        Body.CopyTo(Buffer, HeaderLength)
        Stream.Write(Buffer, 0, Buffer.Length)
        Stream.Flush()
    End Sub

    ''' <summary>Reads the next message; Nothing when the other side closed the connection.</summary>
    Public Shared Function Read(Stream As Stream) As ModPackage
        Dim Header = ReadExactly(Stream, HeaderLength)
        If Header Is Nothing Then Return Nothing
        Dim Package As New ModPackage With {
            .Cmd = CType(BitConverter.ToInt32(Header, 0), SCmd),
            .RequestNo = BitConverter.ToInt32(Header, 4)}
        Package.Body = ReadExactly(Stream, BitConverter.ToInt32(Header, 8))
        If Package.Body Is Nothing Then Return Nothing
        Return Package
    End Function

    Private Shared Function ReadExactly(Stream As Stream, Count As Integer) As Byte()
        Dim Buffer(Count - 1) As Byte
        Dim Done As Integer = 0
        While Done < Count
            Dim n = Stream.Read(Buffer, Done, Count - Done)
            If n <= 0 Then Return Nothing
            Done += n
        End While
        Return Buffer
    End Function
End Class
