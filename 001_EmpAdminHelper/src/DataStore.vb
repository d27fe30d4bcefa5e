''' <summary>
''' The tool's data in memory (Sys.DStore): the config, the collections the windows bind to, and the loaded game files.
''' </summary>
Public Class DataStore
End Class
