''' <summary>
''' The chat messages the tool writes to the players by itself. The text of each is the translation of its name
''' (Translation.txt), with {0} for the minutes left; NoMsg writes nothing.
''' </summary>
Public Enum eChatterMessages
    NoMsg
    ''' <summary>The countdown before a server stop.</summary>
    Server_Stop_In_Minutes
    ''' <summary>The countdown before a server restart.</summary>
    Server_Restart_In_Minutes
End Enum
