' Defines the message contracts that protobuf-net serializes for this sync layer: small wrappers
' for a single string or long, login data, a structure's playfield position, a data-exchange
' request, server option and state values, and chat entries. Each class exposes public fields
' tagged with ProtoMember numbers. Each has a parameterless constructor, which protobuf-net uses
' to create an instance while deserializing, and a second constructor that copies its arguments
' into the fields unchanged.
Option Explicit On
Imports ProtoBuf
Namespace Sync
    ''' <summary>
    ''' Wraps one string in a contract so it can travel as a message of its own rather than as a
    ''' bare value.
    ''' </summary>
    <ProtoContract>
    Public Class PString
        <ProtoMember(1)>
        Public pstr As String

        Sub New()
        End Sub
        Sub New(nString As String)
            Me.pstr = nString
        End Sub
    End Class
    <ProtoContract>
    Public Class PLong
        ''' <summary>
        ''' The tag number, not the field name or its position, identifies the value on the wire.
        ''' Renumbering it stops data written under the old number from being read back into this
        ''' field.
        ''' </summary>
        <ProtoMember(1)>
        Public pLng As Long

        Sub New()
        End Sub
        Sub New(nLong As Long)
            Me.pLng = nLong
        End Sub
    End Class
    <ProtoContract>
    Public Class LogInData
        <ProtoMember(1)>
        Public LastUpdate As DateTime
        <ProtoMember(2)>
        Public ID As String
        <ProtoMember(3)>
        Public Check As String
        <ProtoMember(4)>
        Public Client_Version As String

        Sub New()
        End Sub

        ''' <summary>
        ''' Arguments are stored as given, with no checks, so null strings stay null.
        ''' </summary>
        Sub New(ByVal _LastUpdate As DateTime, ByVal _ID As String, ByVal _Check As String, ByVal _Client_Version As String)
            Me.LastUpdate = _LastUpdate
            Me.ID = _ID
            Me.Check = _Check
            Me.Client_Version = _Client_Version
        End Sub
    End Class
    <ProtoContract>
    Public Class StructurePlayfieldCoordinates
        <ProtoMember(1)>
        Public Structure_ID As Int64

        <ProtoMember(2)>
        Public Playfield As String

        ''' <summary>
        ''' NS, Height and EW are three independent Single values, kept exactly as passed in.
        ''' </summary>
        <ProtoMember(3)>
        Public NS As Single

        <ProtoMember(4)>
        Public Height As Single

        <ProtoMember(5)>
        Public EW As Single

        Sub New()
        End Sub

        Sub New(ByVal _Structure_ID As Int64, ByVal _Playfield As String, ByVal _NS As Single, ByVal _Height As Single, ByVal _EW As Single)
            Me.Structure_ID = _Structure_ID
            Me.Playfield = _Playfield
            Me.NS = _NS
            Me.Height = _Height
            Me.EW = _EW
        End Sub
    End Class
    <ProtoContract>
    Public Class DataExchange_Request
        ''' <summary>
        ''' An enum field is serialized as its underlying integer, so renumbering members of
        ''' eDataExchange changes how requests that are already stored or in flight are read.
        ''' </summary>
        <ProtoMember(1)>
        Public ExchangeData As eDataExchange
        <ProtoMember(2)>
        Public FromDate As Date

        Sub New()
        End Sub

        Sub New(ByVal _ExchangeData As eDataExchange, ByVal _FromDate As Date)
            Me.ExchangeData = _ExchangeData
            Me.FromDate = _FromDate
        End Sub
    End Class

    <ProtoContract>
    Public Class ServerOption
        <ProtoMember(1)>
        Public [Option] As eServerOption

        Sub New()
        End Sub

        Sub New(ByVal _Option As eServerOption)
            Me.Option = _Option
        End Sub
    End Class

    <ProtoContract>
    Public Class ServerState
        <ProtoMember(1)>
        Public State As eServerState

        Sub New()
        End Sub

        Sub New(ByVal _State As eServerState)
            Me.State = _State
        End Sub
    End Class

    <ProtoContract>
    Public Class sChat
        <ProtoMember(1)>
        Public [Date] As DateTime
        <ProtoMember(2)>
        Public Faction As String
        <ProtoMember(3)>
        Public Name As String
        <ProtoMember(4)>
        Public Text As String
        <ProtoMember(5)>
        Public Translation As String
        <ProtoMember(6)>
        Public Color As String
        <ProtoMember(7)>
        Public PlayerID As Int64
        ''' <summary>
        ''' Reciever is an Int32 while PlayerID is an Int64. If the value is absent from the
        ''' incoming data, either field keeps its default of 0.
        ''' </summary>
        <ProtoMember(8)>
        Public Reciever As Int32

        ''' <summary>
        ''' MyBase.New() runs Object's constructor, which is the same call Visual Basic would make
        ''' implicitly.
        ''' </summary>
        Sub New()
            MyBase.New()
        End Sub

        Sub New(ByVal _Date As DateTime, ByVal _Faction As String, ByVal _Name As String, ByVal _Text As String, ByVal _Translation As String, ByVal _Color As String, ByVal _PlayerID As Int64, ByVal _Reciever As Int32)
            MyBase.New()
            Me.Date = _Date
            Me.Faction = _Faction
            Me.Name = _Name
            Me.Text = _Text
            Me.Translation = _Translation
            Me.Color = _Color
            Me.PlayerID = _PlayerID
            Me.Reciever = _Reciever
        End Sub
    End Class

End Namespace
