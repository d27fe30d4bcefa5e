Namespace WipePlayfield
    ''' <summary>
    ''' Wipes a playfield: the server's console gets the wipe command (through the mod with Direct_Connect, else through
    ''' the telnet console), then the structures the wipe takes are marked Deleted in the Struct store.
    ''' </summary>
    Public Module WipePlayfield

        ''' <summary>wipe '&lt;playfield&gt;' &lt;all|deposit|terrain|poi|player&gt; — the server wipes that part of the playfield.</summary>
        Public Const CMD_Wipe As String = "wipe"

        ''' <summary>
        ''' Sends the wipe of the playfield and marks its structures the option takes as Deleted. Throws when the command
        ''' could not be sent; the store is then unchanged.
        ''' </summary>
        Public Sub Playfield_Wipe(Playfield As clsPlayfield, WipeOption As eWipeOption)
            Dim Command = CMD_Wipe & " " & Telnet.Quote(Playfield.Name) & " " & OptionWord(WipeOption)
            Dim Sent As Boolean
            If Sys.DStore.Config.Direct_Connect Then
                Sent = Sys.TMD_Server IsNot Nothing AndAlso Sys.TMD_Server.ConsoleCommand(Command)
            Else
                Sent = Sys.Telnet_Con.Send_Command(Command)
            End If
            If Not Sent Then Throw New InvalidOperationException("Wipe not sent: " & Command)

            Dim Count As Integer
            Using da As New Structure_DataAccess
                For Each S In da.GetAll.Cast(Of clsStructure)().Where(Function(x) x.Playfield = Playfield.Name AndAlso Not x.Deleted AndAlso IsWiped(x, WipeOption)).ToList()
                    S.Deleted = True
                    Count += 1
                Next
                da.SaveChanges()
            End Using
            Log.Log(Command & ": " & Count & " structures marked deleted", Log.eTyp.Information, "WipePlayfield")
        End Sub

        ''' <summary>Playfield_Wipe for a playfield given by its name.</summary>
        Public Sub Playfields_Wipe(Playfield As String, WipeOption As eWipeOption)
            Playfield_Wipe(New clsPlayfield With {.Name = Playfield}, WipeOption)
        End Sub

        ''' <summary>The option as the wipe command writes it.</summary>
        Private Function OptionWord(WipeOption As eWipeOption) As String
            Select Case WipeOption
                Case eWipeOption.deposit : Return "deposit"
                Case eWipeOption.terrain : Return "terrain"
                Case eWipeOption.poi : Return "poi"
                Case eWipeOption.player : Return "player"
                Case Else : Return "all"
            End Select
        End Function

        ''' <summary>
        ''' Whether a wipe with this option takes the structure: all takes every one, player those owned by players
        ''' (privately or by a player faction), poi all others; deposit and terrain take none.
        ''' </summary>
        Friend Function IsWiped(S As clsStructure, WipeOption As eWipeOption) As Boolean
            Dim PlayerOwned = S.Owner_Typ = eOwnership.Privat OrElse S.Owner_Typ = eOwnership.Faction
            Select Case WipeOption
                Case eWipeOption.all : Return True
                Case eWipeOption.player : Return PlayerOwned
                Case eWipeOption.poi : Return Not PlayerOwned
                Case Else : Return False
            End Select
        End Function
    End Module
End Namespace
