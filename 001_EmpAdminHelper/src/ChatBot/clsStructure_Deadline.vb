''' <summary>A structure of a player and the time left until a wipe removes it (in ticks), for the chat bot's list.</summary>
Public Class clsStructure_Deadline
    Public Property Struct As clsStructure
    Public Property DeadlineTicks As Long
End Class
