Namespace A
''' <summary>
''' Friend constants here are visible only inside the declaring assembly.
''' </summary>
Friend Class Versions

    Friend Const Version1 As String = "6.5.2.0"

    Friend Const Version2 As String = "3.4.0.0"

End Class
End Namespace
