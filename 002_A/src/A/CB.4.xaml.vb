Imports Microsoft.Win32
Imports EAHYaml
Imports YamlIO

Namespace A
Partial Public Class CB
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector

    ''' <summary>
    ''' Window-wide pause state. As a Boolean field it starts as False when the window is created,
    ''' and only code inside this class can change it.
    ''' </summary>
    Private isPause As Boolean

    ''' <summary>
    ''' Holds an earlier memory size reading so it can be compared with later ones. It starts at 0
    ''' until it is first assigned, and Long leaves room for byte counts above the Integer range.
    ''' </summary>
    Private lastMemorySize As Long

#Region "Properties & Fields"

#End Region

#Region "Integrated Telnet Client"

#End Region

    ''' <summary>
    ''' Guards InitializeComponent so the markup is loaded into this window only on the first call.
    ''' Any later call returns at once, leaving the named fields and the handlers already wired to
    ''' them unchanged. The flag is set before LoadComponent runs. If loading throws, the flag stays
    ''' True and a second call will not retry.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("gui/CB.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' Turns a handler name written as text in the markup into a delegate of the requested type,
    ''' bound to this window instance. It is Friend so the markup loader can reach it without making
    ''' it part of the public surface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.[Delegate]
        ' The handler name must match a method on this class whose signature fits delegateType.
        ' Delegate.CreateDelegate throws ArgumentException when it finds no such method, so
        ' renaming a handler without updating the markup fails here at load time, not at compile
        ' time.
        Return System.[Delegate].CreateDelegate(delegateType, Me, handler)
    End Function

End Class
End Namespace
