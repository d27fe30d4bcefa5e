Imports System.Windows.Controls
Imports EmpAdminHelper

Namespace A
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Vars"

    'Vars to optimze update
    Private Global_TimerSet_Off As Boolean = False
    ''' <summary>
    ''' Keeps the last applied timer length so an unchanged setting can be recognised without
    ''' applying it again. It is 0 until a length is set.
    ''' </summary>
    Private Global_TimerSet_Length As Long = 0                      'current setting
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so members such as Length can be called on it
    ''' before it is first assigned.
    ''' </summary>
    Private Pointer_Telnt_String As String = ""

    Private Selected_Player_Mouse As Boolean = False
    ''' <summary>
    ''' Because this field is WithEvents, its Handles clauses fire only while a timer is assigned.
    ''' It is Nothing until then, and assigning a new timer unhooks those handlers from the old one
    ''' automatically.
    ''' </summary>
    Private WithEvents Global_Timer As EAH_Timer                    'Hier wird der Timer Typ deklariert
    Private isClosing As Boolean = False
#End Region


    ''' <summary>
    ''' InitializeComponent loads the XAML (MainWindow.xaml) and connects the named elements, so
    ''' every control field, which the compiled XAML declares, stays Nothing until it returns. Any code
    ''' that touches a control must run after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
