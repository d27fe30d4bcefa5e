' Stand-in for the starter service: a separate program on the master's machine (not in this repository) that starts the
' master tool when a slave asks for it (the slave's "start master", clsStarterService.StartTool).
Imports System.IO
Imports System.Threading
Imports EmpAdminHelper

''' <summary>
''' StarterService.exe ToolFolder: ToolFolder is the tool's folder, which holds EmpAdminHelper.exe and its data folder
''' TME_Data. The config is read from the stores there (SyncStarter_Port, Sync_PW); clsStarterService.Listen then waits
''' for slaves and starts ToolFolder's EmpAdminHelper.exe when one asks. Runs until it is ended (Ctrl+C).
''' </summary>
Module Program
    Function Main(Args As String()) As Integer
        If Args.Length < 1 Then
            Console.Error.WriteLine("StarterService ToolFolder")
            Return 1
        End If
        Dim Folder = Path.GetFullPath(Args(0))
        BaseDatabaseContext.DataFolder = Path.Combine(Folder, "TME_Data")
        Dim Store As New DataStore With {.Config = clsConfig.Load()}
        Dim Service As New clsStarterService(Store) With {.StartAction = Sub() Process.Start(Path.Combine(Folder, "EmpAdminHelper.exe"))}
        If Not Service.Listen() Then
            Console.Error.WriteLine("Cannot listen on port " & Store.Config.SyncStarter_Port)
            Return 2
        End If
        Console.WriteLine("Starter service on port " & Store.Config.SyncStarter_Port & " for " & Folder)
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function
End Module
