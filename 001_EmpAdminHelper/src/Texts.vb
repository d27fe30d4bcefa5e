Imports System.IO

''' <summary>
''' Texts by name from the translation file Translation.txt in the tool's config folder, one "Name=Text" a line.
''' A name with no text gives the name itself.
''' </summary>
Friend Module Texts
    Private ReadOnly m_Texts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private m_Read As Date

    ''' <summary>The text of a name; the file is read again when it has changed.</summary>
    Friend Function LookupText(Name As String) As String
        Dim FileName As String = Sys.Sys.Path_Config & "Translation.txt"
        SyncLock m_Texts
            Dim Changed As Date = If(File.Exists(FileName), File.GetLastWriteTimeUtc(FileName), Date.MinValue)
            If Changed <> m_Read Then
                m_Texts.Clear()
                If File.Exists(FileName) Then
                    For Each Line In File.ReadAllLines(FileName)
                        Dim i As Integer = Line.IndexOf("="c)
                        If i > 0 Then m_Texts(Line.Substring(0, i).Trim()) = Line.Substring(i + 1).Replace("\n", vbCrLf)
                    Next
                End If
                m_Read = Changed
            End If
            Dim Text As String = Nothing
            If m_Texts.TryGetValue(Name, Text) AndAlso Text <> "" Then Return Text
        End SyncLock
        Return Name
    End Function
End Module

''' <summary>Texts of the data windows.</summary>
Public Class Language
    Public Enum eTexts
        Daten_laden_Exception
    End Enum

    Public Shared Function GetText(Key As eTexts) As String
        Return LookupText(Key.ToString())
    End Function
End Class

''' <summary>Texts of the event window.</summary>
Public Class LangHelper
    Public Enum LangKey
        Are_you_sure_you_want_override_all_your_events_teams_saved
        Choose_your_Event_file
        Do_U_really_want_delete_the_data
        Do_u_want_leave_the_current_team
        Events_Exported
        Events_Imported
        Players_removed_from_team_event
        Table_Event_ApplicationData
        Table_Events
    End Enum

    Public Shared Function GetL(Key As LangKey) As String
        Return LookupText(Key.ToString())
    End Function
End Class
