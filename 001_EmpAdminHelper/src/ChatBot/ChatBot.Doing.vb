Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' The actions the chat commands start. Doing puts them into the player's Chatbot_TodoList; the worker carries out the
''' due ones in order (Run_Todos) through the parts of the tool: the mod connection (Sys.TMD_Server), the console
''' (Sys.Telnet_Con), Player_Edit and CrossServer_Warp. Each action carried out is written to the chat bot log.
''' </summary>
Partial Public Class ChatBot

    ''' <summary>The mode CheckCSW records for a warp without ships (its Add_Comand).</summary>
    Private Const CSW_ShipLess As String = "/CSWSL"

    ''' <summary>
    ''' Puts the command into the player's list of commands; the worker carries it out when it is due: at once, a
    ''' GoTo_Ship after CbGoToShip_DelayBeforeExecutionInSeconds (the player is told to wait). DoEverything: the
    ''' survival kit goes through the player's file (see Full_Survival).
    ''' </summary>
    Public Sub Doing(Player As clsPlayer, Comand As eChatBotDoComand, DoEverything As Boolean, Param1 As String, Param2 As String)
        Dim Todo As New clsChatBotTodo With {.Comand = Comand, .DoEverything = DoEverything, .Param1 = If(Param1, ""), .Param2 = If(Param2, ""), .Due = Now}
        If Comand = eChatBotDoComand.GoTo_Ship Then
            Dim Delay = Math.Max(0, Sys.DStore.Config.CbGoToShip_DelayBeforeExecutionInSeconds)
            Todo.Due = Now.AddSeconds(Delay)
            Dim Antwort = NewAnswer()
            Antwort.Text = String.Format(Sys.GetTranslation(eTranslation_Entry.Chatbot_CB_GoToShip_Wait), Delay)
            Chatbot_Answer(Player, Antwort, False, False)
        End If
        SyncLock Player.Chatbot_TodoList
            Player.Chatbot_TodoList.Add(Todo)
        End SyncLock
        SyncLock m_TodoPlayers
            If Not m_TodoPlayers.Contains(Player) Then m_TodoPlayers.Add(Player)
        End SyncLock
        m_Wake.Set()
    End Sub

    ''' <summary>Carries out the due commands, each player's in order; a command leaves the list before it runs.</summary>
    Private Sub Run_Todos()
        Dim Players As List(Of clsPlayer)
        SyncLock m_TodoPlayers
            m_TodoPlayers.RemoveAll(Function(p) p.Chatbot_TodoList.Count = 0)
            Players = m_TodoPlayers.ToList()
        End SyncLock
        For Each Player In Players
            Do
                Dim Todo As clsChatBotTodo
                SyncLock Player.Chatbot_TodoList
                    If Player.Chatbot_TodoList.Count = 0 OrElse Player.Chatbot_TodoList(0).Due > Now Then Exit Do
                    Todo = Player.Chatbot_TodoList(0)
                    Player.Chatbot_TodoList.RemoveAt(0)
                End SyncLock
                Dim Done As Boolean
                Safe(Sub() Done = Execute(Player, Todo), Todo.Comand.ToString())
                Write_Log(Player, Todo, Done)
            Loop
        Next
    End Sub

    ''' <summary>Carries out one command; False when it failed or is not one the chat commands start.</summary>
    Private Function Execute(Player As clsPlayer, Todo As clsChatBotTodo) As Boolean
        Dim Server = Sys.TMD_Server
        Dim Wait = Sys.DStore.Config.Mod_WaitForAnswerTimeout
        Dim Antwort = NewAnswer()
        Select Case Todo.Comand
            Case eChatBotDoComand.CB_Start
                Return Server.Player_ShowDialog_SinglePlayer(Player.Private_ID, Sys.GetTranslation(eTranslation_Entry.Chatbot_CB_CbStartInfo1) & vbLf &
                                                             Sys.GetTranslation(eTranslation_Entry.Chatbot_CB_CbStartInfo2)) = eTCPAntwortResult.Ok

            Case eChatBotDoComand.Faction_Chat
                ' Param1: the text, to the player's faction.
                Return Sys.Telnet_Con.Chat(Player, Todo.Param1, Player.Name, True)

            Case eChatBotDoComand.Faction_Whisper
                ' Param1: the other faction's abbreviation, Param2: the text.
                Dim Faction = Faction_DataAccess.Find_Abrev_s(Todo.Param1)
                If Faction.IsEmpty Then Return False
                Return Sys.Telnet_Con.Chat(New clsPlayer With {.Faction_ID = CInt(Faction.Id)}, Todo.Param2, Player.Name, True)

            Case eChatBotDoComand.Get_Ship_Down
                ' The ship (Param1) comes down to the player's height where it is.
                Server.GetCoordinatesAndWait(Player.Private_ID)
                Dim Ship = Structure_DataAccess.GetEntity_s(CLng(Todo.Param1))
                If Ship.IsEmpty Then Return False
                If Server.Structure_SetPosition(CInt(Ship.Id), New clsCoordinates(Ship.Coordinates.NS, Player.Coordinates.Height, Ship.Coordinates.EW), Ship.Rotation, Wait) <> eTCPAntwortResult.Ok Then Return False
                Antwort.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_CB_ShipMoved)
                Chatbot_Answer(Player, Antwort, False, False)
                Return True

            Case eChatBotDoComand.Get_Ship_Here
                ' The ship (Param1) comes to the player.
                Server.GetCoordinatesAndWait(Player.Private_ID)
                Dim Ship = Structure_DataAccess.GetEntity_s(CLng(Todo.Param1))
                If Ship.IsEmpty Then Return False
                Return Server.Structure_SetPosition(CInt(Ship.Id), Copy(Player.Coordinates), Ship.Rotation, Wait) = eTCPAntwortResult.Ok

            Case eChatBotDoComand.GoTo_Ship
                ' The player goes to his ship (Param1).
                Return WarpTo_Structure(Player, CLng(Todo.Param1))

            Case eChatBotDoComand.CB_GoHome
                Return WarpTo_Structure(Player, Player.Home_Structure)

            Case eChatBotDoComand.WarpRescue
                ' The ship (Param1), left on the other side of the player's last warp (Param2), comes to the player.
                Server.GetCoordinatesAndWait(Player.Private_ID)
                Dim Ship = Structure_DataAccess.GetEntity_s(CLng(Todo.Param1))
                If Ship.IsEmpty Then Return False
                Dim Result As eTCPAntwortResult
                If Ship.Playfield = Player.Playfield Then
                    Result = Server.Structure_SetPosition(CInt(Ship.Id), Copy(Player.Coordinates), Ship.Rotation, Wait)
                Else
                    Result = Server.Entity_ChangePlayfield(CInt(Ship.Id), Player.Playfield, Copy(Player.Coordinates), Ship.Rotation)
                End If
                If Result <> eTCPAntwortResult.Ok Then Return False
                Antwort.Text = Sys.GetTranslation(eTranslation_Entry.Chatbot_CB_WarpRescue_Completed)
                Chatbot_Answer(Player, Antwort, False, False)
                Return True

            Case eChatBotDoComand.Full_Survival
                Return Give_Survival(Player, Todo.DoEverything)

            Case eChatBotDoComand.Destroy_Structure
                Dim Struct = Structure_DataAccess.GetEntity_s(CLng(Todo.Param1))
                If Struct.IsEmpty Then Return False
                Return Server.Entity_Destroy(CInt(Struct.Id), Struct.Playfield)

            Case eChatBotDoComand.Reset
                If Not Player_Edit.GiveRestart_Async(Player).Result Then Return False
                If Sys.DStore.Config.ResetCbSurvivalOnCbReset Then Player.Bonus_Given = New Date(1900, 1, 1)
                Sys.ExChangePlayer(Player)
                Return True

            Case eChatBotDoComand.CSW_Start
                ' Param1: the destination, Param2: the command used (the shipless one takes no ships).
                If CrossServer_Warp.Start_Warp(Player, Todo.Param1, String.Equals(Todo.Param2, CSW_ShipLess, StringComparison.OrdinalIgnoreCase)) Then Return True
                Antwort.Text = Sys.GetTranslation(eTranslation_Entry.CSW_Fail)
                Chatbot_Answer(Player, Antwort, False, False)
                Return False

            Case Else
                Log.Log("Chat bot: " & Todo.Comand.ToString() & " is not carried out by the chat commands", Log.eTyp.Information, "ChatBot")
                Return False
        End Select
    End Function

    Private Shared Function Copy(Coordinates As clsCoordinates) As clsCoordinates
        Return New clsCoordinates(Coordinates.NS, Coordinates.Height, Coordinates.EW)
    End Function

    ''' <summary>Moves the player to the structure (where the server says it is now), through Player_Edit.WarpTo.</summary>
    Private Shared Function WarpTo_Structure(Player As clsPlayer, Id As Long) As Boolean
        Sys.TMD_Server.GetCoordinatesAndWait(CInt(Id))
        Dim Struct = Structure_DataAccess.GetEntity_s(Id)
        If Struct.IsEmpty Then Return False
        Return Player_Edit.WarpTo(Player.Id, Struct.Playfield, Struct.Coordinates.NS, Struct.Coordinates.Height, Struct.Coordinates.EW, True, "Chat bot")
    End Function

    ''' <summary>
    ''' The survival kit: the items of its inventory template (in Pfad_Inventory) and Survival_Money, into the online
    ''' player's inventory (Player_Edit.BuyItem) and credits, or with DoEverything (no mod connection) through his file
    ''' (Player_Edit.GiveItems_Offline); Bonus_Given marks it given.
    ''' </summary>
    Private Shared Function Give_Survival(Player As clsPlayer, DoEverything As Boolean) As Boolean
        Dim Money = Sys.DStore.Config.Survival_Money
        Dim Items As New clsItem_Fillup_Col
        Dim Template = Sys.Pfad_Inventory & Chr(99) & Chr(115) & Chr(117) & Chr(114) & Chr(46) & Chr(105) & Chr(110) & Chr(118)
        If File.Exists(Template) Then
            For Each Element In XElement.Load(Template).Elements(clsInventar.XmlName)
                Dim Item As New clsInventar
                Item.FromXML(Element)
                If Item.Item_ID <> 0 AndAlso Item.Menge > 0 Then Items.Add(New clsItem_Fillup(Item.Item_ID, Item.Menge))
            Next
        End If
        If DoEverything Then
            If Not Player_Edit.GiveItems_Offline(Player, Items, Money) Then Return False
        Else
            If Not Player_Edit.BuyItem(Player, Items, False, True) Then Return False
            If Money <> 0 AndAlso Sys.TMD_Server.Set_PlayerInfos_AddCredits(Player.Private_ID, Money) <> eTCPAntwortResult.Ok Then Return False
        End If
        Player.Bonus_Given = Now
        Sys.ExChangePlayer(Player)
        Return True
    End Function

    ''' <summary>
    ''' A row of the chat bot log: the command, its values and whether it was carried out; one carried out also goes
    ''' into the player log (a warp rescue and the survival kit under their types).
    ''' </summary>
    Private Shared Sub Write_Log(Player As clsPlayer, Todo As clsChatBotTodo, Done As Boolean)
        Safe(Sub()
                 Dim Text = Trim(Sys.GetEnumDescription(Todo.Comand) & " " & Todo.Param1 & " " & Todo.Param2)
                 Using da As New ChatBot_Log_DataAccess
                     da.Add(New clsChatBot_Log With {.DateT = Now, .Player_ID = Player.ID, .Name = Player.Name, .Text = Text & ": " & If(Done, "done", "failed")}, True)
                 End Using
                 If Done Then Player_Log_DataAccess.Add_s(Player.Id, If(Todo.Comand = eChatBotDoComand.WarpRescue, ePlayerLog_Type.WarpRescue,
                                                         If(Todo.Comand = eChatBotDoComand.Full_Survival, ePlayerLog_Type.Survival, ePlayerLog_Type.Info)), Text)
             End Sub, "log")
    End Sub
End Class
