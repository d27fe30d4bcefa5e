Imports System.IO

''' <summary>The dedicated server's files in the game folder (Sys.Pfad_GameDat).</summary>
Public NotInheritable Class clsDedicated

    Public Const GameOptionsFile As String = "GameOptions.yaml"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The game folder when it holds GameOptions.yaml (with WithFileName the file's whole path), else "": the
    ''' options can then only be kept in memory.
    ''' </summary>
    Public Shared Function GetGameOptionsPath(WithFileName As Boolean) As String
        Dim Folder = Sys.Sys.Pfad_GameDat
        If String.IsNullOrEmpty(Folder) OrElse Not File.Exists(Folder & GameOptionsFile) Then Return ""
        Return If(WithFileName, Folder & GameOptionsFile, Folder)
    End Function
End Class
