' Stands in for the online translator of chat lines. The code shows neither its endpoint nor how it is called (only the
' target language, Config.Translation), so GetTranslation returns the text unchanged.
Namespace Translation
    ''' <summary>Machine translation of chat lines into Config.Translation's language (stand-in: no translation).</summary>
    Public Module Translation

        ''' <summary>The text translated; here the text itself.</summary>
        Public Function GetTranslation(Text As String) As String
            Return Text
        End Function

    End Module
End Namespace
