''' <summary>
''' Wraps a solar system's position, name and sector list as bindable state and converts it to and
''' from SectorYamlData.SolarSystem. Conversion recurses through the sectors: ToSolarSystem calls
''' ToSector on each EAH_Sector, and FromSolarSystem calls EAH_Sector.FromSector on each stored
''' sector. The constructor fills Coordinates and Sectors, so a new instance can be converted
''' without further setup.
''' </summary>
Public Class EAH_SolarSystem
    Inherits ObservableClass

    Public Sub New()
        Me.Coordinates = New EAH_Vector3()
        Me.Sectors = New System.Collections.ObjectModel.ObservableCollection(Of EAH_Sector)()
    End Sub

    Public Property Coordinates() As EAH_Vector3
        Get
            Return _Coordinates
        End Get
        Set(ByVal value As EAH_Vector3)
            ' Object.Equals accepts Nothing on either side and otherwise uses the instance's own
            ' Equals, so assigning an equal vector raises nothing.
            If Not Object.Equals(_Coordinates, value) Then
                _Coordinates = value
                MyBase.OnPropertyChanged("Coordinates")
            End If
        End Set
    End Property
    Private _Coordinates As EAH_Vector3

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            If Not System.String.Equals(_Name, value) Then
                _Name = value
                MyBase.OnPropertyChanged("Name")
            End If
        End Set
    End Property
    Private _Name As String

    Public Property Sectors() As System.Collections.ObjectModel.ObservableCollection(Of EAH_Sector)
        Get
            Return _Sectors
        End Get
        Set(ByVal value As System.Collections.ObjectModel.ObservableCollection(Of EAH_Sector))
            ' Reading through the Sectors getter gives the same field as _Sectors. Only replacing
            ' the whole collection notifies here; adding or removing items is reported by the
            ' collection itself.
            If Not Object.Equals(Sectors, value) Then
                _Sectors = value
                MyBase.OnPropertyChanged("Sectors")
            End If
        End Set
    End Property
    Private _Sectors As System.Collections.ObjectModel.ObservableCollection(Of EAH_Sector)

    ''' <summary>
    ''' Raises all three notifications whether or not anything changed, so bound views re-read every
    ''' property, including after in-place edits to the vector or the sectors.
    ''' </summary>
    Public Sub Refresh()
        MyBase.OnPropertyChanged("Coordinates")
        MyBase.OnPropertyChanged("Name")
        MyBase.OnPropertyChanged("Sectors")
    End Sub

    Public Function ToSolarSystem() As SectorYamlData.SolarSystem
        Dim result = New SectorYamlData.SolarSystem()
        ' Coordinates must not be Nothing here, because the call is made on it directly; the
        ' setter allows Nothing to be assigned.
        result.Coordinates = Coordinates.ToListOfInteger()
        result.Name = Name
        result.Sectors = New System.Collections.Generic.List(Of SectorYamlData.SectorData)()
        For Each s In Sectors
            result.Sectors.Add(s.ToSector())
        Next
        Return result
    End Function

    Public Shared Function FromSolarSystem(ByVal SolarSystem As SectorYamlData.SolarSystem) As EAH_SolarSystem
        Dim result = New EAH_SolarSystem()
        If SolarSystem IsNot Nothing Then
            result.Coordinates = EAH_Vector3.FromListOfInteger(SolarSystem.Coordinates)
            result.Name = SolarSystem.Name
            result.Sectors = New System.Collections.ObjectModel.ObservableCollection(Of EAH_Sector)()
            ' A stored system with no sector list still ends up with an empty collection rather
            ' than Nothing.
            If Not SolarSystem.Sectors Is Nothing Then
                For Each s In SolarSystem.Sectors
                    result.Sectors.Add(EAH_Sector.FromSector(s))
                Next
            End If
        End If
        Return result
    End Function

End Class
