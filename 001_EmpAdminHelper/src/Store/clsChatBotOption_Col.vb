''' <summary>
''' A chat command the admin sets up: the command the players type, the line the help dialog shows for it,
''' the bot's answer, and whether it is offered. Kept in the Dat store.
''' </summary>
Public Class clsChatBotOption
    Inherits BaseEntity

    Public Property Comand As String = ""
    ''' <summary>The description the chat bot's help dialog shows beside the command.</summary>
    Public Property Info As String = ""
    Public Property Answer As String = ""
    Public Property Active As Boolean
End Class

''' <summary>The admin's chat commands (Sys.DStore.ChatBotOption_Col), edited in a grid.</summary>
Public Class clsChatBotOption_Col
    Inherits List(Of clsChatBotOption)
End Class
