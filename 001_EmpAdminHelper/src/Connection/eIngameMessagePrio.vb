''' <summary>
''' How a message the tool sends shows in the game: as a plain chat line, or as a message of medium or high
''' priority. Telnet.Chat passes the member's name to the console's say command.
''' </summary>
Public Enum eIngameMessagePrio
    chatMessage
    medium
    high
End Enum
