' Two holders that pair a playfield name with a clsCoordinates position. cCoordinates raises
' property-change notifications from its setters so bound views update. cSavedCoordinates is a
' plain record that adds a description, as read by WarpWindow.
Imports EmpAdminHelper.SL_Constant
Namespace EmpAdminHelper
Public Class cCoordinates
    Inherits ObservableClass


#Region "Map"

    Public Property Playfield As String
        Get
            Return m_Playfield
        End Get
        Set(ByVal value As String)
            m_Playfield = value
            OnPropertyChanged(sPlayfieldProperty)
        End Set
    End Property

    Private m_Playfield As String

    Public Property Koord As clsCoordinates
        Get
            Return m_Koord
        End Get
        Set(ByVal value As clsCoordinates)
            m_Koord = value
            OnPropertyChanged(sKoordProperty)
        End Set
    End Property

    ''' <summary>
    ''' Starting at the origin means Koord is never Nothing unless a caller sets it so.
    ''' </summary>
    Private m_Koord As New clsCoordinates(0, 0, 0)

#End Region

End Class


Public Class cSavedCoordinates

    Public Property Playfield() As String

    Public Property Description() As String

    Public Property Koord As clsCoordinates

End Class
End Namespace
