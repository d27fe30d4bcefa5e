Namespace A

    Friend Class AssemblyInfoAttribute
        Inherits Attribute

        ''' <summary>
        ''' The argument is ignored, so the attribute records no value.
        ''' </summary>
        Public Sub New(str As String)
        End Sub
    End Class

End Namespace
