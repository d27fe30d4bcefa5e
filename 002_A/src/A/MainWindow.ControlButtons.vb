Imports System.Windows.Threading
Imports System.Windows

Namespace A
'### various control buttons -> central class.
Partial Public Class MainWindow
	Inherits System.Windows.Window

End Class
End Namespace
