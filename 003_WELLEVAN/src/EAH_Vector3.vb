''' <summary>
''' Holds an integer 3D point whose x, y and z setters raise change events only when the value
''' really changes. Converts the point to and from Vector3, a list of three integers and the text
''' "x, y, z", including through implicit string conversions. Text and list parsing fill the
''' components in order and leave missing ones at 0.
''' </summary>
Public Class EAH_Vector3
    Inherits ObservableClass

    Private m_x As Integer
    Private m_y As Integer
    Private m_z As Integer

    Public Property x As Integer
        Set(value As Integer)
            If m_x = value Then Return
            m_x = value
            OnPropertyChanged()
        End Set
        Get
            Return m_x
        End Get
    End Property
    Public Property y As Integer
        Set(value As Integer)
            If m_y = value Then Return
            m_y = value
            OnPropertyChanged()
        End Set
        Get
            Return m_y
        End Get
    End Property
    Public Property z As Integer
        Set(value As Integer)
            If m_z = value Then Return
            m_z = value
            OnPropertyChanged()
        End Set
        Get
            Return m_z
        End Get
    End Property
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Goes through the setters, so only nonzero components raise events, because the fields start
    ''' at 0.
    ''' </summary>
    Public Sub New(nX As Integer, nY As Integer, nZ As Integer)
        x = nX
        y = nY
        z = nZ
    End Sub
    Public Function ToVector3() As Vector3
        Return New Vector3(x, y, z)
    End Function
    Public Shared Function FromVector3(v3 As Vector3) As EAH_Vector3
        Return New EAH_Vector3(v3.x, v3.y, v3.z)
    End Function
    Public Shared Function FromString(v3Str As String) As EAH_Vector3
        Dim ret As New EAH_Vector3
        Dim parts() As String = Split(v3Str, ",")
        If parts.Count > 0 Then
            If IsNumeric(parts(0)) Then
                ' Val's Double is narrowed to Integer, so "1.6" gives 2, and "5, abc" gives (5, 0,
                ' 0). The ", " that ToString writes parses back, because leading spaces are
                ' allowed.
                ret.x = Val(parts(0))
            End If
        End If
        If parts.Count > 1 Then
            If IsNumeric(parts(1)) Then
                ret.y = Val(parts(1))
            End If
        End If
        If parts.Count > 2 Then
            If IsNumeric(parts(2)) Then
                ret.z = Val(parts(2))
            End If
        End If
        Return ret
    End Function
    Public Overrides Function ToString() As String
        Return String.Format("{0}, {1}, {2}", x, y, z)
    End Function
    ''' <summary>
    ''' A null or short list leaves the remaining components at 0, and items past the third are
    ''' ignored.
    ''' </summary>
    Public Shared Function FromListOfInteger(v3loi As List(Of Integer)) As EAH_Vector3
        Dim ret As New EAH_Vector3
        If v3loi IsNot Nothing Then
            If v3loi.Count > 0 Then
                ret.x = v3loi(0)
            End If
            If v3loi.Count > 1 Then
                ret.y = v3loi(1)
            End If
            If v3loi.Count > 2 Then
                ret.z = v3loi(2)
            End If
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Always returns three items, the shape that FromListOfInteger reads back.
    ''' </summary>
    Public Function ToListOfInteger() As List(Of Integer)
        Dim ret As New List(Of Integer)
        ret.Add(x)
        ret.Add(y)
        ret.Add(z)
        Return ret
    End Function
    Public Shared Widening Operator CType(value As EAH_Vector3) As String
        Return value.ToString
    End Operator
    Public Shared Widening Operator CType(value As String) As EAH_Vector3
        Return FromString(value)
    End Operator
End Class
