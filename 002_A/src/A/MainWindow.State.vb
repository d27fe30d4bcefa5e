' Holds private state for the main WPF window: a pause flag and a last memory size.
Imports Microsoft.Win32
Imports YamlIO

Namespace A
Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private isPause As Boolean

    Private lastMemorySize As Long

#Region "Properties & Fields"

#End Region

#Region "Integrated Telnet Client"

#End Region

End Class
End Namespace
