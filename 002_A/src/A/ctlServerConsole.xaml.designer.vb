Namespace A
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class LE
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector
    
    '''<summary>
    '''MainWindowDataContext Field
    '''</summary>
    Friend WithEvents MainWindowDataContext As EmpAdminHelper.clsMainWindowDataContext
    
    '''<summary>
    '''btnConnect Field
    '''</summary>
    Friend WithEvents btnConnect As System.Windows.Controls.Button
    
    '''<summary>
    '''imgConnection Field
    '''</summary>
    Friend WithEvents imgConnection As System.Windows.Controls.Image
    
    '''<summary>
    '''btnComandHelp Field
    '''</summary>
    Friend WithEvents btnComandHelp As System.Windows.Controls.Button
    
    '''<summary>
    '''btnGetOnlinePlayers Field
    '''</summary>
    Friend WithEvents btnGetOnlinePlayers As System.Windows.Controls.Button
    
    '''<summary>
    '''txtWhoOnline Field
    '''</summary>
    Friend WithEvents txtWhoOnline As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''labPf Field
    '''</summary>
    Friend WithEvents labPf As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''labDuplicateProcess Field
    '''</summary>
    Friend WithEvents labDuplicateProcess As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''labStats Field
    '''</summary>
    Friend WithEvents labStats As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''chbAutoScroll Field
    '''</summary>
    Friend WithEvents chbAutoScroll As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''btnAlerts Field
    '''</summary>
    Friend WithEvents btnAlerts As System.Windows.Controls.Button
    
    '''<summary>
    '''txtCommand Field
    '''</summary>
    Friend WithEvents txtCommand As System.Windows.Controls.TextBox
    
    '''<summary>
    '''btnSend Field
    '''</summary>
    Friend WithEvents btnSend As System.Windows.Controls.Button
    
    '''<summary>
    '''dtgChat Field
    '''</summary>
    Friend WithEvents dtgChat As System.Windows.Controls.DataGrid
    
    '''<summary>
    '''mnuChatTo Field
    '''</summary>
    Friend WithEvents mnuChatTo As System.Windows.Controls.MenuItem
    
    '''<summary>
    '''mnuChatToFaction Field
    '''</summary>
    Friend WithEvents mnuChatToFaction As System.Windows.Controls.MenuItem
    
    '''<summary>
    '''mnuChatClearList Field
    '''</summary>
    Friend WithEvents mnuChatClearList As System.Windows.Controls.MenuItem
    
    '''<summary>
    '''btnClearChatTo Field
    '''</summary>
    Friend WithEvents btnClearChatTo As System.Windows.Controls.Button
    
    '''<summary>
    '''btnHighlight_Chat Field
    '''</summary>
    Friend WithEvents btnHighlight_Chat As System.Windows.Controls.Button
    
    '''<summary>
    '''imgHighlightChat Field
    '''</summary>
    Friend WithEvents imgHighlightChat As System.Windows.Controls.Image
    
    '''<summary>
    '''txtSay Field
    '''</summary>
    Friend WithEvents txtSay As System.Windows.Controls.TextBox
    
    '''<summary>
    '''btnSend_Chat Field
    '''</summary>
    Friend WithEvents btnSend_Chat As System.Windows.Controls.Button
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/EmpAdminHelper;component/ctlserverconsole.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\ctlServerConsole.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.MainWindowDataContext = CType(target,EmpAdminHelper.clsMainWindowDataContext)
            Return
        End If
        If (connectionId = 2) Then
            Me.btnConnect = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",65)
            AddHandler Me.btnConnect.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnConnect_OnClick)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 3) Then
            Me.imgConnection = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 4) Then
            Me.btnComandHelp = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",89)
            AddHandler Me.btnComandHelp.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnComandHelp_OnClick)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 5) Then
            Me.btnGetOnlinePlayers = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",100)
            AddHandler Me.btnGetOnlinePlayers.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnGetOnlinePlayers_OnClick)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 6) Then
            Me.txtWhoOnline = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 7) Then
            Me.labPf = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 8) Then
            Me.labDuplicateProcess = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 9) Then
            Me.labStats = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 10) Then
            Me.chbAutoScroll = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 11) Then
            Me.btnAlerts = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",129)
            AddHandler Me.btnAlerts.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnAlerts_OnClick)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 12) Then
            Me.txtCommand = CType(target,System.Windows.Controls.TextBox)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",137)
            AddHandler Me.txtCommand.KeyUp, New System.Windows.Input.KeyEventHandler(AddressOf Me.TxtCommand_OnKeyUp)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 13) Then
            Me.btnSend = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",138)
            AddHandler Me.btnSend.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnSend_OnClick)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 14) Then
            Me.dtgChat = CType(target,System.Windows.Controls.DataGrid)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",141)
            AddHandler Me.dtgChat.KeyDown, New System.Windows.Input.KeyEventHandler(AddressOf Me.DtgChat_OnKeyDown)
            
            #End ExternalSource
            
            #ExternalSource("..\..\ctlServerConsole.xaml",145)
            AddHandler Me.dtgChat.MouseDoubleClick, New System.Windows.Input.MouseButtonEventHandler(AddressOf Me.dtgChat_MouseDoubleClick)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 16) Then
            Me.mnuChatTo = CType(target,System.Windows.Controls.MenuItem)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",202)
            AddHandler Me.mnuChatTo.Click, New System.Windows.RoutedEventHandler(AddressOf Me.mnuChatTo_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 17) Then
            Me.mnuChatToFaction = CType(target,System.Windows.Controls.MenuItem)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",206)
            AddHandler Me.mnuChatToFaction.Click, New System.Windows.RoutedEventHandler(AddressOf Me.mnuChatToFaction_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 18) Then
            Me.mnuChatClearList = CType(target,System.Windows.Controls.MenuItem)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",210)
            AddHandler Me.mnuChatClearList.Click, New System.Windows.RoutedEventHandler(AddressOf Me.mnuChatClearList_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 19) Then
            Me.btnClearChatTo = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",226)
            AddHandler Me.btnClearChatTo.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnClearChatTo_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 20) Then
            Me.btnHighlight_Chat = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",234)
            AddHandler Me.btnHighlight_Chat.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnHighlight_Chat_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 21) Then
            Me.imgHighlightChat = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 22) Then
            Me.txtSay = CType(target,System.Windows.Controls.TextBox)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",253)
            AddHandler Me.txtSay.KeyUp, New System.Windows.Input.KeyEventHandler(AddressOf Me.TxtSay_OnKeyUp)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 23) Then
            Me.btnSend_Chat = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\ctlServerConsole.xaml",254)
            AddHandler Me.btnSend_Chat.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnSend_Chat_OnClick)
            
            #End ExternalSource
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IStyleConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IStyleConnector.Connect
        If (connectionId = 15) Then
            Dim eventSetter As System.Windows.EventSetter
            eventSetter = New System.Windows.EventSetter()
            eventSetter.Event = System.Windows.Controls.ToolTipService.ToolTipOpeningEvent
            
            #ExternalSource("..\..\ctlServerConsole.xaml",177)
            eventSetter.Handler = New System.Windows.Controls.ToolTipEventHandler(AddressOf Me.dtgChat_ToolTipOpening)
            
            #End ExternalSource
            CType(target,System.Windows.Style).Setters.Add(eventSetter)
        End If
    End Sub
End Class
End Namespace
