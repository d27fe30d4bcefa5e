''' <summary>
''' A warning or error the tool reports to its window (Sys.LastException_Col).
''' </summary>
Public Class EAH_Exception
    Public Property Occurrence As Date = Now
    Public Property Typ As Log.eTyp
    Public Property Text As String
End Class
