Imports System.IO
Imports System.Text

''' <summary>
''' A player's file of the game (in Sys.Pfad_Player, its name the player's Steam ID and an extension) held as the values
''' of its fields: Read_Datei takes them from the file, Write_Datei writes them back, clsPlayer.FromBinary / ToBinary
''' move them to and from a player. A new instance holds the empty values of each field, so it can be written as is.
''' The layout is the tool's own: one record per position of eSp_Aufbau, in that order (Header first, FactionRole last,
''' Ende is the count and writes nothing), little-endian as BinaryWriter writes:
''' <list type="bullet">
''' <item>String (a BinaryWriter string: its UTF-8 byte count 7-bit encoded, then the bytes): Header (always
''' HeaderText), PlayfieldName, Start_PlayfieldName, droppedBackpackPlayfield, PlayerName.</item>
''' <item>Byte: FactionGroup, FactionGroup_2 (an Eleon FactionGroup), FactionRole (an eFaction_Rights).</item>
''' <item>Boolean (one byte): JetPackOn, HelmetOn, IsDead, HasConnectedToolbar.</item>
''' <item>Int64: LastTickTimeOnline. Date as Int64 ticks: LastOnline. Double: Credits.</item>
''' <item>Three Int32: sectorCoordSolarSystem, sectorCoordStarterSolarSystem; and as NS, Height, EW (the order of
''' clsCoordinates): droppedBackpackPos, pos1.</item>
''' <item>Three Single (x, y, z): rot1, rot2.</item>
''' <item>An inventory list (Int32 count, then per slot five Int32: Platz, Item_ID, Menge, Ammo, Haltbarkeit): Toolbar,
''' Backpack, ConnectedToolbar.</item>
''' <item>Int32: every other position (Version, Version_2, EntityId, FactionId, FactionID_2, TimePlayed in seconds, the
''' kill and death counters, Score, Origin_ID, the UnknownAndNew_ and the DontUse_ positions).</item>
''' </list>
''' The file ends after FactionRole. The DontUse_ and the other positions the tool does not use are written back as they
''' were read, so a file read and written again is unchanged.
''' </summary>
Public Class clsBinary_File

    ''' <summary>The value of Header in every player file.</summary>
    Public Const HeaderText As String = "PLAYER"
    ''' <summary>The Version a new file gets.</summary>
    Public Const FileVersion As Integer = 1

    Private Enum eKind
        Text
        Int32
        Int64
        [Byte]
        Bool
        Real
        Time
        Int3
        Single3
        Items
    End Enum

    Private ReadOnly m_File As FileInfo
    Private m_Values As Object()

    Public Sub New(File As FileInfo)
        m_File = File
        m_Values = New Object(eSp_Aufbau.Ende - 1) {}
        For Pos As Integer = 0 To eSp_Aufbau.Ende - 1
            m_Values(Pos) = EmptyValue(KindOf(CType(Pos, eSp_Aufbau)))
        Next
        m_Values(eSp_Aufbau.Header) = HeaderText
        m_Values(eSp_Aufbau.Version) = FileVersion
    End Sub

    ''' <summary>The file this instance reads and writes.</summary>
    Public ReadOnly Property File As FileInfo
        Get
            Return m_File
        End Get
    End Property

    ''' <summary>
    ''' The value of a field: String, Integer, Long, Byte, Boolean, Double, Date, Integer() / Single() of three, or a
    ''' clsInventar_Col, as the summary gives the field's type.
    ''' </summary>
    Friend Property Value(Field As eSp_Aufbau) As Object
        Get
            Return m_Values(Field)
        End Get
        Set(value As Object)
            m_Values(Field) = value
        End Set
    End Property

    Private Shared Function KindOf(Field As eSp_Aufbau) As eKind
        Select Case Field
            Case eSp_Aufbau.Header, eSp_Aufbau.PlayfieldName, eSp_Aufbau.Start_PlayfieldName, eSp_Aufbau.droppedBackpackPlayfield, eSp_Aufbau.PlayerName
                Return eKind.Text
            Case eSp_Aufbau.FactionGroup, eSp_Aufbau.FactionGroup_2, eSp_Aufbau.FactionRole
                Return eKind.Byte
            Case eSp_Aufbau.JetPackOn, eSp_Aufbau.HelmetOn, eSp_Aufbau.IsDead, eSp_Aufbau.HasConnectedToolbar
                Return eKind.Bool
            Case eSp_Aufbau.LastTickTimeOnline
                Return eKind.Int64
            Case eSp_Aufbau.LastOnline
                Return eKind.Time
            Case eSp_Aufbau.Credits
                Return eKind.Real
            Case eSp_Aufbau.sectorCoordSolarSystem, eSp_Aufbau.sectorCoordStarterSolarSystem, eSp_Aufbau.droppedBackpackPos, eSp_Aufbau.pos1
                Return eKind.Int3
            Case eSp_Aufbau.rot1, eSp_Aufbau.rot2
                Return eKind.Single3
            Case eSp_Aufbau.Toolbar, eSp_Aufbau.Backpack, eSp_Aufbau.ConnectedToolbar
                Return eKind.Items
            Case Else
                Return eKind.Int32
        End Select
    End Function

    Private Shared Function EmptyValue(Kind As eKind) As Object
        Select Case Kind
            Case eKind.Text : Return ""
            Case eKind.Int64 : Return 0L
            Case eKind.Byte : Return CByte(0)
            Case eKind.Bool : Return False
            Case eKind.Real : Return 0.0
            Case eKind.Time : Return New Date(0)
            Case eKind.Int3 : Return New Integer(2) {}
            Case eKind.Single3 : Return New Single(2) {}
            Case eKind.Items : Return New clsInventar_Col
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>Takes the values from the file; False, with the file and the reason in Meldung, when it cannot be read.</summary>
    Public Function Read_Datei(ByRef Meldung As String) As Boolean
        Try
            Dim Values = New Object(eSp_Aufbau.Ende - 1) {}
            Using Stream As New FileStream(m_File.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
                  Reader As New Reader(Stream)
                For Pos As Integer = 0 To eSp_Aufbau.Ende - 1
                    Values(Pos) = Reader.ReadValue(KindOf(CType(Pos, eSp_Aufbau)))
                    If Pos = eSp_Aufbau.Header AndAlso CStr(Values(Pos)) <> HeaderText Then Throw New InvalidDataException("not a player file")
                Next
                If Stream.Position <> Stream.Length Then Throw New InvalidDataException("data after the last field")
            End Using
            m_Values = Values
            Meldung = ""
            Return True
        Catch ex As Exception
            Meldung = m_File.FullName & ": " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Writes the values into the file (a whole new file); False, with the file and the reason in Meldung, when that fails.</summary>
    Public Function Write_Datei(ByRef Meldung As String) As Boolean
        Try
            Using Buffer As New MemoryStream
                Using Writer As New BinaryWriter(Buffer, New UTF8Encoding(False), True)
                    For Pos As Integer = 0 To eSp_Aufbau.Ende - 1
                        WriteValue(Writer, KindOf(CType(Pos, eSp_Aufbau)), m_Values(Pos))
                    Next
                End Using
                IO.File.WriteAllBytes(m_File.FullName, Buffer.ToArray())
            End Using
            m_File.Refresh()
            Meldung = ""
            Return True
        Catch ex As Exception
            Meldung = m_File.FullName & ": " & ex.Message
            Return False
        End Try
    End Function

    Private Shared Sub WriteValue(Writer As BinaryWriter, Kind As eKind, Value As Object)
        Select Case Kind
            Case eKind.Text : Writer.Write(If(CStr(Value), ""))
            Case eKind.Int64 : Writer.Write(CLng(Value))
            Case eKind.Byte : Writer.Write(CByte(Value))
            Case eKind.Bool : Writer.Write(CBool(Value))
            Case eKind.Real : Writer.Write(CDbl(Value))
            Case eKind.Time : Writer.Write(CDate(Value).Ticks)
            Case eKind.Int3
                For Each Number As Integer In CType(Value, Integer())
                    Writer.Write(Number)
                Next
            Case eKind.Single3
                For Each Number As Single In CType(Value, Single())
                    Writer.Write(Number)
                Next
            Case eKind.Items
                Dim Items = CType(Value, clsInventar_Col)
                Writer.Write(Items.Count)
                For Each Item In Items
                    Writer.Write(Item.Platz)
                    Writer.Write(Item.Item_ID)
                    Writer.Write(Item.Menge)
                    Writer.Write(Item.Ammo)
                    Writer.Write(Item.Haltbarkeit)
                Next
            Case Else : Writer.Write(CInt(Value))
        End Select
    End Sub

    ''' <summary>Reads the records; a string or list longer than what is left of the file is refused before it is read.</summary>
    Private NotInheritable Class Reader
        Inherits BinaryReader

        Public Sub New(Stream As Stream)
            MyBase.New(Stream, New UTF8Encoding(False))
        End Sub

        Private Function Left() As Long
            Return BaseStream.Length - BaseStream.Position
        End Function

        Private Function ReadCount(BytesEach As Integer, Count As Integer) As Integer
            If Count < 0 OrElse CLng(Count) * BytesEach > Left() Then Throw New InvalidDataException("a length beyond the end of the file")
            Return Count
        End Function

        Public Function ReadValue(Kind As eKind) As Object
            Select Case Kind
                Case eKind.Text
                    Return Encoding.UTF8.GetString(ReadBytes(ReadCount(1, Read7BitEncodedInt())))
                Case eKind.Int64 : Return ReadInt64()
                Case eKind.Byte : Return ReadByte()
                Case eKind.Bool : Return ReadBoolean()
                Case eKind.Real : Return ReadDouble()
                Case eKind.Time
                    Dim Ticks = ReadInt64()
                    If Ticks < Date.MinValue.Ticks OrElse Ticks > Date.MaxValue.Ticks Then Throw New InvalidDataException("a date out of range")
                    Return New Date(Ticks)
                Case eKind.Int3 : Return New Integer() {ReadInt32(), ReadInt32(), ReadInt32()}
                Case eKind.Single3 : Return New Single() {ReadSingle(), ReadSingle(), ReadSingle()}
                Case eKind.Items
                    Dim Items As New clsInventar_Col
                    For i As Integer = 1 To ReadCount(20, ReadInt32())
                        Items.Add(New clsInventar With {.Platz = ReadInt32(), .Item_ID = ReadInt32(), .Menge = ReadInt32(), .Ammo = ReadInt32(), .Haltbarkeit = ReadInt32()})
                    Next
                    Return Items
                Case Else : Return ReadInt32()
            End Select
        End Function
    End Class
End Class
