Imports ProtoBuf
Imports EmpAdminHelper.Sync

''' <summary>
''' The blocks of one structure as the server counted them (Event_Structure_BlockStatistics, the answer to
''' Request_Structure_BlockStatistics, which carries a ModEntity with the structure's id). Field numbers as in
''' ModMessages.vb: never renumber or reuse one.
''' </summary>
<ProtoContract>
Public Class ModBlockStatistics
    <ProtoMember(1)> Public Id As Integer
    ''' <summary>Block id → count.</summary>
    <ProtoMember(2)> Public Blocks As New Dictionary(Of Integer, Integer)
End Class

Partial Public Class TMD_ServerConnection

    ''' <summary>
    ''' Has the server count the structure's blocks and waits for the answer. Ok: the counts are in
    ''' Sys.DStore.Structure_BlockStatistics_Col (in place of the structure's earlier entry); Error when the server knows
    ''' no such structure or answers with something else, NoAnswer after the timeout.
    ''' </summary>
    Public Function Structure_GetBlockStatistics(Id As Integer) As eTCPAntwortResult
        Dim W = BeginRequest(SCmd.Request_Structure_BlockStatistics, New ModEntity With {.Id = Id})
        Dim Result = EndRequest(W, -1)
        If Result <> eTCPAntwortResult.Ok Then Return Result
        If W.Answer.Cmd <> SCmd.Event_Structure_BlockStatistics Then Return eTCPAntwortResult.Error
        Dim Data = W.Answer.GetData(Of ModBlockStatistics)()
        Dim Statistics As New clsStructure_BlockStatistics With {.ID = Id, .Blocks = If(Data.Blocks, New Dictionary(Of Integer, Integer))}
        Dim Col = Sys.DStore.Structure_BlockStatistics_Col
        SyncLock Col
            Col.RemoveAll(Function(x) x.ID = Id)
            Col.Add(Statistics)
        End SyncLock
        Return Result
    End Function
End Class
