''' <summary>The game's processes on this machine, and the cleanup of the structures the game no longer has.</summary>
Public NotInheritable Class Funktionen

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True while the game runs: on its machine when one of its processes runs (Prozess_Col is read again), else
    ''' while its console answers. Sys.GameIsRunning follows the answer.
    ''' </summary>
    Public Shared Function CheckGameRunning() As Boolean
        Dim Running As Boolean
        If Sys.Sys.DStore.Config.Is_FTP_Or_Remote_Slave_Tool Then
            Running = Sys.Sys.Telnet_Con.IsConnected
        Else
            Dim Col = Sys.Sys.DStore.Prozess_Col
            Col.Check_Active_Prozess()
            SyncLock Col
                Running = Col.Count > 0
            End SyncLock
        End If
        If Sys.Sys.GameIsRunning <> Running Then
            Sys.Sys.GameIsRunning = Running
            Sys.Sys.IUIEvents.UpdateStatusGameRunning()
        End If
        Return Running
    End Function

    ''' <summary>Ends every process of the game on this machine at once (no save).</summary>
    Public Shared Sub KillRunningGame()
        Dim Col = Sys.Sys.DStore.Prozess_Col
        Col.Check_Active_Prozess()
        Dim Processes As List(Of clsProzess)
        SyncLock Col
            Processes = Col.ToList()
        End SyncLock
        For Each P In Processes.Where(Function(x) x.Process IsNot Nothing)
            Try
                P.Process.Kill()
                Log.Log("Game process killed: " & P.ID & " " & P.Name, Log.eTyp.General, "Funktionen")
            Catch ex As Exception
                Log.Log("Game process not killed: " & P.ID & " " & P.Name & " (" & ex.Message & ")", Log.eTyp.Warning, "Funktionen")
            End Try
        Next
        CheckGameRunning()
    End Sub

    ''' <summary>The structures of the Struct store that are no longer in the game (Deleted).</summary>
    Public Shared Function Get_CleanupStructures() As clsStructure_Cleanup_Col
        Dim Col As New clsStructure_Cleanup_Col
        Using da As New Structure_DataAccess
            Col.AddRange(da.GetAll.Cast(Of clsStructure)().Where(Function(x) x.Deleted))
        End Using
        Return Col
    End Function

    ''' <summary>Removes the listed structures from the Struct store.</summary>
    Public Shared Sub Cleanup_Structures(Col As clsStructure_Cleanup_Col)
        Using da As New Structure_DataAccess
            For Each S In Col
                da.Remove(S.Id, False)
            Next
            da.SaveChanges()
        End Using
        Log.Log("Cleanup: " & Col.Count & " structures no longer in the game removed", Log.eTyp.Information, "Funktionen")
    End Sub
End Class

''' <summary>The structures the cleanup window lists: those no longer in the game.</summary>
Public Class clsStructure_Cleanup_Col
    Inherits List(Of clsStructure)
End Class
