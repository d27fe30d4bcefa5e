''' <summary>The remembered position, size and state of one kind of window (type name + tag), in the Dat store.</summary>
Public Class clsWindowSize
    Inherits BaseEntity

    ''' <summary>Full type name of the window class.</summary>
    Public Property Window As String = ""
    ''' <summary>The caller's tag, for windows of one class that are remembered apart.</summary>
    Public Property Tag As String = ""
    Public Property Left As Double
    Public Property Top As Double
    Public Property Width As Double
    Public Property Height As Double
    ''' <summary>The window's WindowState as a number: 0 normal, 1 minimized, 2 maximized.</summary>
    Public Property WindowState As Integer
End Class

''' <summary>
''' The remembered window sizes (Sys.DStore.WindowSize_Col). Windows call Load on Loaded and Save when they
''' close. The window is taken as Object and read and set late-bound (Left, Top, Width, Height, WindowState),
''' since this library does not reference WPF.
''' </summary>
Public Class clsWindowSize_Col
    Inherits List(Of clsWindowSize)

    Private Const Minimized As Integer = 1

    Private Function Find(Window As Object, Tag As String) As clsWindowSize
        Dim Name As String = Window.GetType().FullName
        Return Me.FirstOrDefault(Function(x) x.Window = Name AndAlso x.Tag = If(Tag, ""))
    End Function

    ''' <summary>Puts the window where it was last saved; a window never saved stays as it is, a minimized one comes back normal.</summary>
    Public Sub Load(Window As Object, Optional Tag As String = "")
        Dim Size = Find(Window, Tag)
        If Size Is Nothing Then Exit Sub
        Window.Left = Size.Left
        Window.Top = Size.Top
        Window.Width = Size.Width
        Window.Height = Size.Height
        Window.WindowState = If(Size.WindowState = Minimized, 0, Size.WindowState)
    End Sub

    ''' <summary>Remembers the window's position, size and state (written to the store by DataStore.Save).</summary>
    Public Sub Save(Window As Object, Optional Tag As String = "")
        Dim Size = Find(Window, Tag)
        If Size Is Nothing Then
            Size = New clsWindowSize With {.Window = Window.GetType().FullName, .Tag = If(Tag, "")}
            Add(Size)
        End If
        Size.Left = CDbl(Window.Left)
        Size.Top = CDbl(Window.Top)
        Size.Width = CDbl(Window.Width)
        Size.Height = CDbl(Window.Height)
        Size.WindowState = CInt(Window.WindowState)
    End Sub
End Class
