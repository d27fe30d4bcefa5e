Imports System.IO

''' <summary>The file copy behind Sys.Copy_File.</summary>
Public Module FileCopyHelper

    ''' <summary>
    ''' Copies FromFolder\FileName to ToFolder\NewName (NewName "" keeps the name), overwriting. With Backup, a file
    ''' already there is first kept as "name_yyyyMMdd_HHmmss.bak" beside it; copying a file onto itself (the same folder
    ''' and name) then only makes that backup copy. False, with the error logged, when the file is missing or the copy
    ''' fails.
    ''' </summary>
    Public Function Copy_File(FromFolder As String, ToFolder As String, FileName As String, Backup As Boolean, NewName As String) As Boolean
        Try
            Dim Source = Path.Combine(FromFolder, FileName)
            Dim Target = Path.Combine(ToFolder, If(String.IsNullOrEmpty(NewName), FileName, NewName))
            If Not File.Exists(Source) Then Throw New FileNotFoundException("No file " & Source, Source)
            If Backup AndAlso File.Exists(Target) Then
                File.Copy(Target, Target & "_" & Now.ToString("yyyyMMdd_HHmmss") & ".bak", True)
            End If
            If Not String.Equals(Path.GetFullPath(Source), Path.GetFullPath(Target), StringComparison.OrdinalIgnoreCase) Then
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(Target)))
                File.Copy(Source, Target, True)
            End If
            Return True
        Catch ex As Exception
            Log.Log_Exception(ex, "Copy_File " & FileName)
            Return False
        End Try
    End Function

End Module
