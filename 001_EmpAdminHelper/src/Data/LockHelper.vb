Namespace LockHelper
    ''' <summary>Single-editor locks: one window at a time may edit a table.</summary>
    Public Module LockHelper
        Private ReadOnly m_Locks As New HashSet(Of String)

        ''' <summary>Takes the lock of a table; False when another editor holds it.</summary>
        Public Function CheckLock(TableName As String) As Boolean
            SyncLock m_Locks
                Return m_Locks.Add(TableName)
            End SyncLock
        End Function

        Public Sub Remove(TableName As String)
            SyncLock m_Locks
                m_Locks.Remove(TableName)
            End SyncLock
        End Sub
    End Module
End Namespace
