''' <summary>A command the chat bot carries out for a player (his Chatbot_TodoList): what, with which values, from when on.</summary>
Public Class clsChatBotTodo
    Public Property Comand As eChatBotDoComand
    ''' <summary>The command's values as the chat line gave them (a structure id, a text, a playfield...).</summary>
    Public Property Param1 As String = ""
    Public Property Param2 As String = ""
    ''' <summary>As Doing got it: the survival kit goes through the player's file (no mod connection, Direct_Connect off).</summary>
    Public Property DoEverything As Boolean
    ''' <summary>The command is carried out from this time on.</summary>
    Public Property Due As Date
End Class
