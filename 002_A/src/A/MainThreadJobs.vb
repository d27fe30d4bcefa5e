' Runs a background loop that, while bRunning is set, takes the lock on Jobs, walks the queued
' jobs by their type, clears the list and sleeps 100 ms. AddJob queues under the same lock.
' StartThread replaces any earlier thread, and StopThread clears the flag and aborts.
Imports System.Threading
Imports EmpAdminHelper

Namespace A
Public Class MainThreadJobs
    Private MainThread As Thread = Nothing
    Private bRunning As Boolean = False

    Private Jobs As New List(Of clsMainThreadJob)

    Public Sub StartThread()
        ' Aborting the old thread first keeps only one loop running over Jobs.
        If MainThread IsNot Nothing Then MainThread.Abort()
        MainThread = New Thread(AddressOf Sub_Main_Thread_Job)
        bRunning = True
        MainThread.Start()
    End Sub

    Public Sub StopThread()
        bRunning = False
        If Sys.Sys.DStore.Config.Detailed_Logs Then Log.Log(GB.I(10286))
        If MainThread IsNot Nothing Then MainThread.Abort()
    End Sub

    Private Sub AddJob(ByVal JobType As eMainThreadObjectType, JobObject As Object)
        ' Jobs itself is the lock object shared with the loop, so adds never overlap the
        ' walk-and-clear.
        SyncLock Jobs
            Jobs.Add(New clsMainThreadJob(JobType, JobObject))
        End SyncLock
    End Sub

    Private Sub Sub_Main_Thread_Job()
        While bRunning
            Try
                SyncLock Jobs
                    For Each oJob As clsMainThreadJob In Jobs
                        Select Case oJob.JobType
                        End Select
                    Next
                    Jobs.Clear()
                End SyncLock
                Thread.Sleep(100)
            Catch ex As Exception
                Log.Log_Exception(ex, GB.I(10323))
            End Try
        End While
    End Sub
End Class
End Namespace
