Imports System.Collections.ObjectModel

''' <summary>
''' Chat lines as the server console's grid shows them (Sys.DStore.Chat_Col): the grid follows additions. Lines
''' are added on the UI thread (Sys.AppDispatcher), as a grid's source may only change there.
''' </summary>
Public Class clsChat_Col
    Inherits ObservableCollection(Of clsChat)
End Class
