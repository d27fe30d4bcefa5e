' Starts a background chatbot thread at construction only when the stored config turns the chatbot
' on; otherwise no thread is created.
Imports DSharpPlus
Imports System.Threading

Partial Public Class ChatBot
	Private EnableChatBot As Boolean = False
	Private Conversations As New clsChatBotConversation_Col
	Private bgThread_Server As Thread
	Private bgThread_ServerFlag As Boolean = False
	Private Const ColorScreenFF0000 As String = "ff0000"
	Private ChatBotChatQueue As New Queue(Of clsChat)

	Public Sub New()
		If Sys.Sys.DStore.Config.ChatBotOn = True Then
			EnableChatBot = True
			bgThread_Server = New Thread(AddressOf bgThread_Chatbot)
			' Set before Start, so the flag is already true when the new thread begins running.
			bgThread_ServerFlag = True
			bgThread_Server.Start()
		End If
	End Sub

End Class
