Imports System.IO

Namespace Sys
    ''' <summary>
    ''' The running tool: its data, connections, folders and start.
    ''' </summary>
    Public Module Sys
        Public DStore As DataStore

        ''' <summary>The warnings and errors not yet seen in the window.</summary>
        Public LastException_Col As New List(Of EAH_Exception)

        ''' <summary>The window's error callback, handed to Init_Tool.</summary>
        Private m_ErrorCallback As Action(Of List(Of EAH_Exception))

        ''' <summary>A position remembered to paste into another window.</summary>
        Public Saved_Coordinates As clsSaved_Coordinates

        ''' <summary>False while a long list update runs, so the lists are not refreshed in between.</summary>
        Public Property ListUpdatesEnabled As Boolean = True

        ''' <summary>True while the game's dedicated server runs.</summary>
        Public Property GameIsRunning As Boolean

        ''' <summary>Hands a warning or error to the window (through the error callback), else keeps it in LastException_Col.</summary>
        Friend Sub ReportError(Typ As Log.eTyp, Text As String)
            Dim Entry As New EAH_Exception With {.Typ = Typ, .Text = Text}
            Dim Callback = m_ErrorCallback
            If Callback IsNot Nothing Then
                Callback(New List(Of EAH_Exception) From {Entry})
            Else
                SyncLock LastException_Col
                    LastException_Col.Add(Entry)
                End SyncLock
            End If
        End Sub

        Public Function GetTranslation(Entry As eTranslation_Entry) As String
            Return LookupText(Entry.ToString())
        End Function

        Public Function GetEnumDescription(Value As Object) As String
            Return EnumTypeConverter.GetEnumDescription(CType(Value, [Enum]))
        End Function

        ''' <summary>False for Nothing and for a grid's placeholder row of a new item.</summary>
        Public Function IsRealItem(Item As Object) As Boolean
            Return Item IsNot Nothing AndAlso Item.ToString() <> "{NewItemPlaceholder}"
        End Function

        ''' <summary>"True"/"False" as written by the exports, or a number (0 is False).</summary>
        Public Function blnFromString(Text As String) As Boolean
            Dim Result As Boolean
            If Boolean.TryParse(Trim(Text), Result) Then Return Result
            Return Val(Text) <> 0
        End Function

        ''' <summary>The date or time in a text; Date.MinValue when there is none.</summary>
        Public Function GetDateOfString(Text As String) As Date
            Dim Result As Date
            If Date.TryParse(Text, Result) Then Return Result
            Return Date.MinValue
        End Function

        ''' <summary>The program's folder, ending with a separator.</summary>
        Public ReadOnly Property Pfad_Program As String
            Get
                Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            End Get
        End Property

        ''' <summary>The tool's own files (translations, events, templates), ending with a separator.</summary>
        Public ReadOnly Property Path_Config As String
            Get
                Return Pfad_Program & "Config" & Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property Pfad_Temp As String
            Get
                Return Pfad_Program & "Temp" & Path.DirectorySeparatorChar
            End Get
        End Property
    End Module
End Namespace
