' Runs work on the window's UI thread for callers on other threads. Each method wraps one call in
' Dispatcher.Invoke, which blocks the caller until that call finishes. Refresh_Step4 and
' Player_Update1, 2 and 4 catch exceptions inside the dispatched code and log them. The other
' wrappers let exceptions come back to the caller through Invoke.
Imports System.Windows.Threading
Imports EmpAdminHelper
Imports EmpAdminHelper.RAMModul

Namespace A
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Fields"

#End Region 'Fields

    ''' <summary>
    ''' Gives the lambda in Overlay_Refresh a concrete delegate type to pass to Invoke.
    ''' </summary>
    Private Delegate Sub Overlay_RefreshDelegate()

#Region "Methods"

    Private Sub Overlay_Refresh()
        ' UpdateLayout forces a synchronous layout pass, so the label is measured and arranged
        ' before Invoke returns.
        Me.Dispatcher.Invoke(New Overlay_RefreshDelegate(Sub() labOverlay.UpdateLayout()))
    End Sub

    Private Sub Refresh_Step1()
        ' There is no Try here, so an exception from TC comes back out of Invoke to the calling
        ' thread.
        Me.Dispatcher.Invoke(Sub() TC())
    End Sub

    Private Sub Refresh_Step2()
        Me.Dispatcher.Invoke(Sub() FC())
    End Sub

    Private Sub Refresh_Step3()
        Me.Dispatcher.Invoke(Sub() QC())
    End Sub

    Private Sub MainWindowDataContext_Refresh()
        Me.Dispatcher.Invoke(Sub() MainWindowDataContext.Refresh())
    End Sub

    Private Sub Refresh_Step4()
        Me.Dispatcher.Invoke(Sub()
                                 Try
                                     ' If JC throws, OC is skipped. The exception is logged and
                                     ' swallowed, so the caller carries on.
                                     JC()
                                     OC()
                                 Catch Ex As Exception
                                     Log.Log_Exception(Ex, "", "")
                                 End Try
                             End Sub)
    End Sub

#End Region

#Region "#Bug# Log"

    ''' <summary>Returns the error events of the last six hours.</summary>
    Private Function BugLog_GetRecent(exceptions As List(Of EAH_Exception)) As IEnumerable(Of EAH_Exception)
        ' The cutoff is computed inside the lambda, so it is read again on every enumeration. For
        ' example, enumerating at 14:00 keeps only events after 08:00; an event at exactly 08:00
        ' is excluded.
        Return exceptions.Where(Function(n) n.Occurrence > Now.AddHours(-6))
    End Function

    Private Sub BugLog_Show(exceptions As List(Of EAH_Exception))
        Me.Dispatcher.Invoke(Sub() AddErrors(exceptions))
    End Sub

    Private Sub State_Show(state As Boolean)
        Me.Dispatcher.Invoke(Sub() RunBackup(state))
    End Sub

#End Region

#Region "Player"

    Private Sub Player_Update1(player As clsPlayer)
        Me.Dispatcher.Invoke(Sub()
                                 Try
                                     DF(player)
                                 Catch Ex As Exception
                                     Log.Log_Exception(Ex, "", "")
                                 End Try
                             End Sub)
    End Sub

    Private Sub Player_UpdateInventar(player As clsPlayer)
        ' A null player returns at once without touching the dispatcher.
        If player IsNot Nothing Then
            Dim inventar As clsInventar_Col = Nothing
            ' The inventory argument is always passed as Nothing here.
            Me.Dispatcher.Invoke(Sub() LF(player, inventar))
        End If
    End Sub

    Private Sub Player_Update2(player As clsPlayer)
        Me.Dispatcher.Invoke(Sub()
                                 Try
                                     HF(player)
                                 Catch Ex As Exception
                                     Log.Log_Exception(Ex, "", "")
                                 End Try
                             End Sub)
    End Sub

    Private Sub Player_Update3(player As clsPlayer)
        Me.Dispatcher.Invoke(Sub() BF(player))
    End Sub

    Private Sub Player_Update4(player As clsPlayer)
        Me.Dispatcher.Invoke(Sub()
                                 Try
                                     JF(player)
                                 Catch Ex As Exception
                                     Log.Log_Exception(Ex, "", "")
                                 End Try
                             End Sub)
    End Sub

    Private Sub Player_Update5(player As clsPlayer)
        Me.Dispatcher.Invoke(Sub() [OF](player))
    End Sub

#End Region

End Class
End Namespace
