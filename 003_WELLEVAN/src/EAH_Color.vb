''' <summary>
''' Holds an RGB color as three decimals and converts it to and from the text "R, G, B", including
''' through implicit string conversions. Parts that are missing or not numeric stay 0.
''' </summary>
Public Class EAH_Color
    Public Property R As Decimal
    Public Property G As Decimal
    Public Property B As Decimal

    Public Overrides Function ToString() As String
        ' Replace turns a culture's decimal comma into a dot, so 0,5 is written as 0.5, which Val
        ' can read back.
        Return String.Format("{0}, {1}, {2}", Replace(R, ",", "."), Replace(G, ",", "."), Replace(B, ",", "."))
    End Function

    Public Shared Function FromString(colorStr As String) As EAH_Color
        Dim ret As New EAH_Color
        Dim x() As String = Split(colorStr, ",")
        If x.Count > 0 Then
            If IsNumeric(x(0)) Then ret.R = Val(x(0))
        End If
        If x.Count > 1 Then
            If IsNumeric(x(1)) Then ret.G = Val(x(1))
        End If
        If x.Count > 2 Then
            If IsNumeric(x(2)) Then ret.B = Val(x(2))
        End If
        Return ret
    End Function

    Public Shared Widening Operator CType(value As EAH_Color) As String
        Return value.ToString
    End Operator

    Public Shared Widening Operator CType(value As String) As EAH_Color
        Return EAH_Color.FromString(value)
    End Operator
End Class
