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

#Region "Planet map"
    ' The playfield map (PlayfieldMapWindow) draws a planet with grid lines MapGrid apart, offset by half of it, from -N to N grid
    ' steps on each axis: N = 8 * multiplicator east-west (17 lines at EW -3750 to 4250 for multiplicator 1) and
    ' N = 3 * multiplicator + 8 north-south. The planet's half extents below are those N steps; the map's squares lie
    ' between the lines, centred on multiples of MapGrid.

    ''' <summary>The distance of the planet map's grid lines.</summary>
    Public Const MapGrid As Integer = 500

    ''' <summary>
    ''' The factor the planet map scales with (its zoom range and number of grid lines): the playfield's PlanetSize,
    ''' at least 1.
    ''' </summary>
    Public Shared Function PlanetSizeMultiplicator(PlanetSize As Integer) As Integer
        Return Math.Max(1, PlanetSize)
    End Function

    ''' <summary>Half the planet's extent east-west: 8 grid steps per multiplicator (4000 for PlanetSize 1).</summary>
    Public Shared Function GetMaxPlanetSize_EW(PlanetSize As Integer) As Integer
        Return MapGrid * 8 * PlanetSizeMultiplicator(PlanetSize)
    End Function

    ''' <summary>Half the planet's extent north-south: 3 grid steps per multiplicator and 8 more (5500 for PlanetSize 1).</summary>
    Public Shared Function GetMaxPlanetSize_NS(PlanetSize As Integer) As Integer
        Return MapGrid * (3 * PlanetSizeMultiplicator(PlanetSize) + 8)
    End Function

    ''' <summary>
    ''' The name of the map square the position lies in: its square number east-west, "_", its number north-south
    ''' (square 0 spans -250 to below 250, square 1 from 250 to below 750, ...).
    ''' </summary>
    Public Shared Function GetAreaFileName(Coordinates As clsCoordinates) As String
        Return MapSquare(Coordinates.EW) & "_" & MapSquare(Coordinates.NS)
    End Function

    Private Shared Function MapSquare(Value As Integer) As Integer
        Return CInt(Math.Floor((Value + MapGrid / 2) / MapGrid))
    End Function
#End Region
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
