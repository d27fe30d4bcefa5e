' A time entry control over the text box tmPicker, whose text has the form hh:mm:ss. The selection
' handler keeps exactly one character selected. The key handler parses the text, shifts the time
' by the amount the caret position stands for, writes the time back and raises Date_Changed.
' SelectedDate and Date_Enabled are dependency properties exposed for binding; the handlers here
' do not read them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper

Namespace A
Public Class ctlTimePicker
    Public Delegate Sub Date_ChangedHandler()
    Public Event Date_Changed As Date_ChangedHandler
    Public Shared ReadOnly SelectedDateProperty As DependencyProperty = DependencyProperty.Register(GB.I(10171), GetType(Date), GetType(ctlTimePicker))
    Public Shared ReadOnly Date_Visibility As DependencyProperty = DependencyProperty.Register(GB.I(10196), GetType(Visibility), GetType(ctlTimePicker))

    Public Property SelectedDate As Date
        Get
            Return Me.GetValue(SelectedDateProperty)
        End Get
        Set(value As Date)
            Me.SetValue(SelectedDateProperty, value)
        End Set
    End Property

    Public Property Date_Enabled As Visibility
        Get
            Return Me.GetValue(Date_Visibility)
        End Get
        Set(value As Visibility)
            Me.SetValue(Date_Visibility, value)
        End Set
    End Property

    ''' <summary>
    ''' If the caret sits at the end, it is moved back one place, and the selection is forced to
    ''' length 1. For example, caret 8 in "12:34:56" becomes 7, selecting "6".
    ''' </summary>
    Private Sub tmPicker_SelectionChanged(sender As Object, e As RoutedEventArgs) Handles tmPicker.SelectionChanged
        If tmPicker.Text.Length = 0 Then
            Exit Sub
        End If
        If tmPicker.CaretIndex = tmPicker.Text.Length Then
            tmPicker.CaretIndex = tmPicker.Text.Length - 1
        End If
        If tmPicker.SelectionLength > 1 Then
            tmPicker.SelectionLength = 1
        End If
        If tmPicker.SelectionLength = 0 Then
            tmPicker.SelectionLength = 1
        End If
        e.Handled = True
    End Sub

    Private Sub tmPicker_KeyDown(sender As Object, e As KeyEventArgs) Handles tmPicker.PreviewKeyDown
        ' The time is parsed from the current text on every key, so the text is the only state.
        Dim dOriginalChain As DateTime = Sys.Sys.GetDateOfString(tmPicker.Text)
        Dim iSelStart As Integer = tmPicker.SelectionStart
        Select Case e.Key
            Case Key.Up, Key.OemPlus, Key.Add
                ' Positions 2 and 5 are the colons; stepping back one puts the caret on the last
                ' digit of the field before. Up on "12:34:56" at position 5 therefore adds one
                ' minute, giving "12:35:56".
                If tmPicker.SelectionStart = 2 Or tmPicker.SelectionStart = 5 Then tmPicker.SelectionStart -= 1
                Select Case tmPicker.SelectionStart
                    ' Positions 0 and 1 step one hour, 3 steps ten minutes, 4 one minute, 6 ten
                    ' seconds and 7 one second.
                    Case 0 : dOriginalChain = dOriginalChain.AddHours(1)
                    Case 1, 2 : dOriginalChain = dOriginalChain.AddHours(1)
                    Case 3 : dOriginalChain = dOriginalChain.AddMinutes(10)
                    Case 4, 5 : dOriginalChain = dOriginalChain.AddMinutes(1)
                    Case 6 : dOriginalChain = dOriginalChain.AddSeconds(10)
                    Case 7, 8 : dOriginalChain = dOriginalChain.AddSeconds(1)
                End Select
                e.Handled = True
                ' TimeOfDay wraps past midnight: Up at position 1 on "23:59:00" gives "00:59:00".
                tmPicker.Text = dOriginalChain.TimeOfDay.ToString
                tmPicker.SelectionStart = iSelStart
                RaiseEvent Date_Changed()
            Case Key.Down, Key.OemMinus, Key.Subtract
                If tmPicker.SelectionStart = 2 Or tmPicker.SelectionStart = 5 Then tmPicker.SelectionStart -= 1
                Select Case tmPicker.SelectionStart
                    Case 0 : dOriginalChain = dOriginalChain.AddHours(-1)
                    Case 1, 2 : dOriginalChain = dOriginalChain.AddHours(-1)
                    Case 3 : dOriginalChain = dOriginalChain.AddMinutes(-10)
                    Case 4, 5 : dOriginalChain = dOriginalChain.AddMinutes(-1)
                    Case 6 : dOriginalChain = dOriginalChain.AddSeconds(-10)
                    Case 7, 8 : dOriginalChain = dOriginalChain.AddSeconds(-1)
                End Select
                e.Handled = True
                tmPicker.Text = dOriginalChain.TimeOfDay.ToString
                tmPicker.SelectionStart = iSelStart
                RaiseEvent Date_Changed()
            Case Key.Left
                If tmPicker.SelectionStart > 0 Then
                    tmPicker.SelectionStart -= 1
                End If
                e.Handled = True
            Case Key.D0, Key.D1, Key.D2, Key.D3, Key.D4, Key.D5, Key.D6, Key.D7, Key.D8, Key.D9, Key.NumPad0, Key.NumPad1, Key.NumPad2, Key.NumPad3, Key.NumPad4, Key.NumPad5, Key.NumPad6, Key.NumPad7, Key.NumPad8, Key.NumPad9
                ' Typing on a colon moves to the next digit, and iSelStart follows, so the caret
                ' still ends after the digit that was edited.
                If tmPicker.SelectionStart = 2 Or tmPicker.SelectionStart = 5 Then
                    tmPicker.SelectionStart += 1
                    iSelStart += 1
                End If
                Select Case tmPicker.SelectionStart
                    ' Adds (typed digit minus selected digit) times the place value. For example,
                    ' position 0 of "12:34:56" with 2 typed adds 10 hours (22:34:56), and position
                    ' 4 with 7 typed adds 3 minutes (12:37:56).
                    Case 0 : dOriginalChain = dOriginalChain.AddHours((KeyDigit(e.Key) - CDbl(tmPicker.SelectedText)) * 10)
                    Case 1, 2 : dOriginalChain = dOriginalChain.AddHours(KeyDigit(e.Key) - CDbl(tmPicker.SelectedText))
                    Case 3 : dOriginalChain = dOriginalChain.AddMinutes((KeyDigit(e.Key) - CDbl(tmPicker.SelectedText)) * 10)
                    Case 4, 5 : dOriginalChain = dOriginalChain.AddMinutes(KeyDigit(e.Key) - CDbl(tmPicker.SelectedText))
                    Case 6 : dOriginalChain = dOriginalChain.AddSeconds((KeyDigit(e.Key) - CDbl(tmPicker.SelectedText)) * 10)
                    Case 7, 8 : dOriginalChain = dOriginalChain.AddSeconds(KeyDigit(e.Key) - CDbl(tmPicker.SelectedText))
                End Select
                e.Handled = True
                tmPicker.Text = dOriginalChain.TimeOfDay.ToString
                tmPicker.SelectionStart = iSelStart + 1
                RaiseEvent Date_Changed()
                e.Handled = True
            ' Navigation and function keys fall through unhandled and keep their normal text box
            ' behaviour.
            Case Key.Tab, Key.Enter, Key.Escape, Key.End, Key.Home, Key.Right, Key.F1, Key.F2, Key.F3, Key.F4, Key.F5, Key.F6, Key.F7, Key.F8, Key.F9, Key.F10, Key.F11, Key.F12
            ' Every other key is swallowed, so the text changes only through the paths above.
            Case Else
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Maps top-row and keypad digits to their value; any other key gives 0.
    ''' </summary>
    Public Function KeyDigit(pKey As Key) As Integer
        Select Case pKey
            Case Key.D0, Key.NumPad0 : Return 0
            Case Key.D1, Key.NumPad1 : Return 1
            Case Key.D2, Key.NumPad2 : Return 2
            Case Key.D3, Key.NumPad3 : Return 3
            Case Key.D4, Key.NumPad4 : Return 4
            Case Key.D5, Key.NumPad5 : Return 5
            Case Key.D6, Key.NumPad6 : Return 6
            Case Key.D7, Key.NumPad7 : Return 7
            Case Key.D8, Key.NumPad8 : Return 8
            Case Key.D9, Key.NumPad9 : Return 9
            Case Else : Return 0
        End Select
    End Function
End Class
End Namespace
