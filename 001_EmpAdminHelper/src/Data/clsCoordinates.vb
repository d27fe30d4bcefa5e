''' <summary>
''' A position on a playfield: NS (north/south), Height and EW (east/west).
''' </summary>
Public Class clsCoordinates
    Inherits ObservableClass

    Public Sub New()
    End Sub

    Public Sub New(NS As Integer, Height As Integer, EW As Integer)
        m_NS = NS
        m_Height = Height
        m_EW = EW
    End Sub

    Public Property NS As Integer
        Get
            Return m_NS
        End Get
        Set(value As Integer)
            m_NS = value
            OnPropertyChanged()
        End Set
    End Property
    Private m_NS As Integer

    Public Property Height As Integer
        Get
            Return m_Height
        End Get
        Set(value As Integer)
            m_Height = value
            OnPropertyChanged()
        End Set
    End Property
    Private m_Height As Integer

    Public Property EW As Integer
        Get
            Return m_EW
        End Get
        Set(value As Integer)
            m_EW = value
            OnPropertyChanged()
        End Set
    End Property
    Private m_EW As Integer

    Public ReadOnly Property ToText As String
        Get
            Return NS & " / " & Height & " / " & EW
        End Get
    End Property

    ''' <summary>Straight-line distance between two positions (the distance of the nearby-queries).</summary>
    Public Shared Function Get_Distance(A As clsCoordinates, B As clsCoordinates) As Double
        Dim dNS As Double = A.NS - B.NS, dHeight As Double = A.Height - B.Height, dEW As Double = A.EW - B.EW
        Return Math.Sqrt(dNS * dNS + dHeight * dHeight + dEW * dEW)
    End Function
End Class

''' <summary>A remembered position: playfield, coordinates and what it is.</summary>
Public Class clsSaved_Coordinates
    Public Sub New(Playfield As String, NS As Long, Height As Long, EW As Long, Description As String)
        Me.Playfield = Playfield
        Me.Koord = New clsCoordinates(CInt(NS), CInt(Height), CInt(EW))
        Me.Description = Description
    End Sub

    Public Property Playfield As String
    Public Property Description As String
    Public Property Koord As clsCoordinates
End Class
