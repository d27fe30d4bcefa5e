Namespace A
''' <summary>
''' The program's hidden texts, looked up by number (GB.I; the windows also call it I, tdz and gbt). The texts are
''' encrypted in a resource the program does not ship, so each lookup gives only its marker: "GB" and the number
''' ("GB10566"), which is also a valid file-name part and XML name and holds no format braces.
''' </summary>
Public Class GB

    Public Shared Function I(id As Integer) As String
        Return "GB" & id
    End Function

    ''' <summary>The second table of hidden texts; its texts are not shipped either, so it gives the same marker.</summary>
    Public Shared Function L(id As Integer) As String
        Return I(id)
    End Function

End Class
End Namespace
