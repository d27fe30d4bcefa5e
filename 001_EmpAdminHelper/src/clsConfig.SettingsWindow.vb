''' <summary>What the settings window calls on the config beyond its values.</summary>
Partial Public Class clsConfig

    ''' <summary>
    ''' Called by the settings window when a path box loses the focus (TextBox_LostFocus), to refresh the colour that
    ''' marks whether a path is right. No view binds such a colour (the path boxes of the settings window have no
    ''' binding), so there is nothing to refresh: the member does nothing.
    ''' </summary>
    Public Sub RefreshPathCorrectColor()
    End Sub
End Class
