Imports System.IO

''' <summary>
''' Points the stores at a fresh folder for each test and removes it afterwards. Test classes that use it
''' share the collection "Store", so they run one after another.
''' </summary>
Public MustInherit Class TempStore
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "eah-store-" & Guid.NewGuid().ToString("N"))

    Protected Sub New()
        BaseDatabaseContext.DataFolder = Folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
    End Sub
End Class
