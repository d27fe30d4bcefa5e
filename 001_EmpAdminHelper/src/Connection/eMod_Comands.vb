''' <summary>
''' What the server-side mod does with the items of an exchange window (Player_ItemExchange_SecurityPush).
''' </summary>
Public Enum eMod_Comands
    ''' <summary>The items are put into the player's inventory.</summary>
    Give_Item_To_Player
End Enum
