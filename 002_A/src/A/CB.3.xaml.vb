Imports System.Windows.Threading
Imports System.Windows

Namespace A
'### various control buttons -> central class.
Partial Public Class CB
	Inherits System.Windows.Window
	Implements System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector

End Class
End Namespace
