''' <summary>
''' A fresh path under the temp folder, optionally filled with text; the file is deleted on Dispose.
''' </summary>
Friend NotInheritable Class TempFile
    Implements IDisposable

    Public ReadOnly FullName As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "eah-test-" & Guid.NewGuid().ToString("N") & ".yaml")

    Public Sub New(Optional text As String = Nothing)
        If text IsNot Nothing Then System.IO.File.WriteAllText(FullName, text)
    End Sub

    ''' <summary>
    ''' Parses the file as plain YAML and throws when a key repeats inside one mapping.
    ''' </summary>
    Public Sub CheckKeysUnique()
        Dim strict = New YamlDotNet.Serialization.DeserializerBuilder().WithDuplicateKeyChecking().Build()
        strict.Deserialize(Of Object)(System.IO.File.ReadAllText(FullName))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If System.IO.File.Exists(FullName) Then System.IO.File.Delete(FullName)
    End Sub
End Class
