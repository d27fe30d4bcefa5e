''' <summary>
''' One line of a chat bot dialog (help, info, lists): a command (or a label), how it is typed, and what it does (or
''' the value); a header line shows only its first text. GetOutputMessagesFromList makes the dialog's text of a list.
''' </summary>
Public Class clsChatInfoMessage

    Private ReadOnly m_Comand As String
    Private ReadOnly m_Syntax As String
    Private ReadOnly m_Description As String
    Private ReadOnly m_IsHeader As Boolean

    Public Sub New(Comand As String, Syntax As String, Description As String, IsHeader As Boolean)
        m_Comand = If(Comand, "")
        m_Syntax = If(Syntax, "")
        m_Description = If(Description, "")
        m_IsHeader = IsHeader
    End Sub

    ''' <summary>The line as the dialog shows it: a header's text, else the command and its syntax, ": " and the description (the parts that are given).</summary>
    Private Function Line() As String
        If m_IsHeader Then Return m_Comand
        Dim Left = String.Join(" ", {m_Comand, m_Syntax}.Where(Function(x) Trim(x) <> ""))
        If Left = "" Then Return m_Description
        If m_Description = "" Then Return Left
        Return Left & ": " & m_Description
    End Function

    ''' <summary>The dialog text of the messages, one line each; Comand (the command the list answers) goes first when given.</summary>
    Public Shared Function GetOutputMessagesFromList(Comand As String, Messages As List(Of clsChatInfoMessage)) As String
        Dim Lines As New List(Of String)
        If Trim(Comand) <> "" Then Lines.Add(Comand)
        Lines.AddRange(Messages.Select(Function(x) x.Line()))
        Return String.Join(vbLf, Lines)
    End Function

    ''' <summary>
    ''' The items of a list (separated as a timetable entry's playfields are: by commas, semicolons or line breaks) joined
    ''' by ", ", with a line break (Chr(10)) instead after every Points items.
    ''' </summary>
    Public Shared Function AddNewLineEveryFewPoints(Text As String, Points As Integer) As String
        Dim Items = If(Text, "").Split({","c, ";"c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(x) x.Trim()).Where(Function(x) x <> "").ToList()
        Dim Result As New Text.StringBuilder
        For i = 0 To Items.Count - 1
            If i > 0 Then Result.Append(If(Points > 0 AndAlso i Mod Points = 0, vbLf, ", "))
            Result.Append(Items(i))
        Next
        Return Result.ToString()
    End Function
End Class
