' Provides helpers and the bindable sector model. EAHFunktionen strips invalid file-name
' characters and copies writable properties by reflection. EAH_Sector holds a sector's
' coordinates, color, icon, orbit-line flag, template directory, map type, allow and deny string
' lists and an ordered collection of playfields. ToSector and FromSector convert it to and from
' SectorYamlData.SectorData, handing the parts to EAH_Vector3, EAH_Color and EAH_Sector_Playfield.
' A sector's name and its sun state come from its last playfield.
Imports System.ComponentModel
Imports System.IO

Public Class EAHFunktionen

    Public Shared Function GetCleanFileString(Datei As String) As String
        ' The characters come from Path.GetInvalidFileNameChars, so the set depends on the
        ' platform. Each one is removed wherever it occurs, so "a/b" becomes "ab".
        Dim ungueltigeZeichen As New String(Path.GetInvalidFileNameChars())

        For Each zeichen As String In ungueltigeZeichen
            Datei = Datei.Replace(zeichen, "")
        Next

        Return Datei

    End Function

    ''' <summary>
    ''' Uses reflection to copy each public property of Source's runtime type that is writable on
    ''' Source to the same-named property of Destination, creating Destination when it is Nothing;
    ''' ByRef hands that new instance back. Reference-typed values are assigned, not cloned, so both
    ''' objects then share them. Any exception stops the copy silently and leaves the properties
    ''' copied so far in place.
    ''' </summary>
    Public Shared Sub SetCopy(Of SourceType As {Class, New})(Source As SourceType, ByRef Destination As SourceType)
        Try
            If Destination Is Nothing Then Destination = New SourceType
            For Each pi As Reflection.PropertyInfo In Source.GetType().GetProperties

                If pi.CanWrite AndAlso Destination.GetType().GetProperty(pi.Name) IsNot Nothing Then
                    Destination.GetType().GetProperty(pi.Name).SetValue(Destination, pi.GetValue(Source, Nothing), Nothing)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

End Class

#Region "Sectors"

''' <summary>
''' Wraps one string in a notifying Value property; the sector's allow and deny lists hold these.
''' </summary>
Public Class clsStringValue
    Inherits ObservableClass

    Private _Value As String
    Public Property Value As String
        Set(value As String)
            If String.Equals(_Value, value) Then Return
            _Value = value
            OnPropertyChanged()
        End Set
        Get
            Return _Value
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(_Value As String)
        ' Assigning through the property means Nothing leaves the field unset and raises no event.
        Me.Value = _Value
    End Sub

End Class

''' <summary>
''' Coordinates and Icon use the same Sun masking as EAH_Sector_Playfield, but IsSun here is taken
''' from the last playfield in Playfields.
''' </summary>
Public Class EAH_Sector
    Inherits ObservableClass

    Private m_Coordinates As New EAH_Vector3
    Private _Color As EAH_Color
    Public Property Color As EAH_Color
        Set(value As EAH_Color)
            If Object.Equals(_Color, value) Then Return
            _Color = value
            OnPropertyChanged()
        End Set
        Get
            Return _Color
        End Get
    End Property
    Private m_Icon As eSectorIcon
    Private _OrbitLine As Boolean
    Public Property OrbitLine As Boolean
        Set(value As Boolean)
            If _OrbitLine = value Then Return
            _OrbitLine = value
            OnPropertyChanged()
        End Set
        Get
            Return _OrbitLine
        End Get
    End Property
    Private _ImageTemplateDir As String
    Public Property ImageTemplateDir As String
        Set(value As String)
            If String.Equals(_ImageTemplateDir, value) Then Return
            _ImageTemplateDir = value
            OnPropertyChanged()
        End Set
        Get
            Return _ImageTemplateDir
        End Get
    End Property
    Private _SectorMapType As eSectorMapType
    Public Property SectorMapType As eSectorMapType
        Set(value As eSectorMapType)
            If _SectorMapType = value Then Return
            _SectorMapType = value
            OnPropertyChanged()
        End Set
        Get
            Return _SectorMapType
        End Get
    End Property


    ''' <summary>
    ''' Starts with a color and empty, non-null collections, so ToSector's loops and the IsSun and
    ''' Name checks work on a new sector.
    ''' </summary>
    Public Sub New()
        Me.Color = New EAH_Color
        Me.Allow = New ObjectModel.ObservableCollection(Of clsStringValue)
        Me.Deny = New ObjectModel.ObservableCollection(Of clsStringValue)
        Me.Playfields = New ObjectModel.ObservableCollection(Of EAH_Sector_Playfield)
    End Sub

    Public ReadOnly Property IsSun As Boolean
        Get
            If Playfields IsNot Nothing Then
                If Playfields.Count > 0 Then
                    ' Only the last playfield counts: playfields Moon then Sun make a sun sector,
                    ' Sun then Moon do not, and no playfields means false.
                    If Playfields(Playfields.Count - 1).Name = "Sun" Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Get
    End Property
    Public ReadOnly Property IsNotSun As Boolean
        Get
            Return Not IsSun
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            If Playfields IsNot Nothing Then
                If Playfields.Count > 0 Then
                    Return Playfields(Playfields.Count - 1).Name
                End If
            End If
            Return ""
        End Get
    End Property
    Public Property Coordinates As EAH_Vector3
        Set(value As EAH_Vector3)
            If Object.Equals(m_Coordinates, value) Then Return
            ' FromSector sets Coordinates while Playfields is still the constructor's empty
            ' collection, so IsSun is false and a sun sector's vector is stored. The getter then
            ' reads zero.
            If IsSun Then
                m_Coordinates.x = 0
                m_Coordinates.y = 0
                m_Coordinates.z = 0
            Else
                m_Coordinates = value
                OnPropertyChanged()
            End If
        End Set
        Get
            If IsSun Then Return New EAH_Vector3
            Return m_Coordinates
        End Get
    End Property
    Public Property Icon As eSectorIcon
        Set(value As eSectorIcon)
            If m_Icon = value Then Return
            ' This is also order-dependent. In FromSector the icon is stored before the playfields
            ' arrive, and the getter masks it to No for a sun sector.
            If IsSun Then
                m_Icon = eSectorIcon.No
                OnPropertyChanged()
            Else
                m_Icon = value
                OnPropertyChanged()
            End If
        End Set
        Get
            If IsSun Then
                Return eSectorIcon.No
            End If
            Return m_Icon
        End Get
    End Property

    Public Property Allow As ObjectModel.ObservableCollection(Of clsStringValue)
        Get
            Return _Allow
        End Get
        Set(value As ObjectModel.ObservableCollection(Of clsStringValue))
            If Object.Equals(Allow, value) Then Return
            _Allow = value
            OnPropertyChanged()
        End Set
    End Property
    Public Property Deny As ObjectModel.ObservableCollection(Of clsStringValue)
        Get
            Return _Deny
        End Get
        Set(value As ObjectModel.ObservableCollection(Of clsStringValue))
            If Object.Equals(Deny, value) Then Return
            _Deny = value
            OnPropertyChanged()
        End Set
    End Property
    Private _Allow As ObjectModel.ObservableCollection(Of clsStringValue)
    Private _Deny As ObjectModel.ObservableCollection(Of clsStringValue)
    Public Property Playfields As ObjectModel.ObservableCollection(Of EAH_Sector_Playfield)
        Get
            Return _Playfields
        End Get
        Set(value As ObjectModel.ObservableCollection(Of EAH_Sector_Playfield))
            ' These events fire only when the collection itself is replaced. Adding or removing
            ' playfields in place raises none of them here.
            If Object.Equals(Playfields, value) Then Return
            _Playfields = value
            OnPropertyChanged("IsSun")
            OnPropertyChanged("IsNotSun")
            OnPropertyChanged("Coordinates")
            OnPropertyChanged("Icon")
            OnPropertyChanged("Name")
            OnPropertyChanged()
        End Set
    End Property
    Private _Playfields As ObjectModel.ObservableCollection(Of EAH_Sector_Playfield)

    ''' <summary>
    ''' Announces each stored property again for bindings, but not IsSun, IsNotSun or Name.
    ''' </summary>
    Public Sub Refresh()
        OnPropertyChanged("Coordinates")
        OnPropertyChanged("Color")
        OnPropertyChanged("Icon")
        OnPropertyChanged("OrbitLine")
        OnPropertyChanged("ImageTemplateDir")
        OnPropertyChanged("SectorMapType")
        OnPropertyChanged("Allow")
        OnPropertyChanged("Deny")
        OnPropertyChanged("Playfields")
    End Sub

    ''' <summary>
    ''' Reads through the getters, so a sun sector writes coordinates 0, 0, 0 and the No icon,
    ''' whatever is stored. Playfields keep their order, each written as a list of four strings.
    ''' </summary>
    Public Function ToSector() As SectorYamlData.SectorData
        Dim ret As New SectorYamlData.SectorData

        ret.Coordinates = Coordinates.ToListOfInteger
        ret.Color = Color.ToString
        ret.Icon = WELLEVAN.EnumTypeConverter.GetEnumDescription(Icon)
        ret.OrbitLine = OrbitLine
        ret.ImageTemplateDir = ImageTemplateDir
        ret.SectorMapType = WELLEVAN.EnumTypeConverter.GetEnumDescription(SectorMapType)
        ret.Playfields = New List(Of List(Of String))
        For Each spf As EAH_Sector_Playfield In Playfields
            ret.Playfields.Add(spf.ToPlayfield)
        Next
        ret.Allow = New List(Of String)
        For Each sv As clsStringValue In Allow
            ret.Allow.Add(sv.Value)
        Next
        ret.Deny = New List(Of String)
        For Each sv As clsStringValue In Deny
            ret.Deny.Add(sv.Value)
        Next
        Return ret
    End Function
    Public Shared Function FromSector(Sector As SectorYamlData.SectorData) As EAH_Sector
        Dim ret As New EAH_Sector
        ' A null Sector yields the constructor's defaults.
        If Sector IsNot Nothing Then
            ret.Coordinates = EAH_Vector3.FromListOfInteger(Sector.Coordinates)
            ret.Color = EAH_Color.FromString(Sector.Color)
            ret.OrbitLine = Sector.OrbitLine
            ret.ImageTemplateDir = Sector.ImageTemplateDir
            ret.SectorMapType = EnumTypeConverter.GetEnumFromDescription(Sector.SectorMapType, eSectorMapType.None)
            ret.Icon = EnumTypeConverter.GetEnumFromDescription(Sector.Icon, eSectorIcon.No)
            ' Playfields are appended in input order, so the last list in the data decides Name
            ' and IsSun.
            ret.Playfields = New ObjectModel.ObservableCollection(Of EAH_Sector_Playfield)
            If Sector.Playfields IsNot Nothing Then
                For Each l As List(Of String) In Sector.Playfields
                    ret.Playfields.Add(EAH_Sector_Playfield.FromPlayfield(l))
                Next
            End If
            ' Null allow or deny data still gives an empty collection, so ToSector writes empty
            ' lists back.
            ret.Allow = New ObjectModel.ObservableCollection(Of clsStringValue)
            If Sector.Allow IsNot Nothing Then
                For Each s As String In Sector.Allow
                    ret.Allow.Add(New clsStringValue(s))
                Next
            End If
            ret.Deny = New ObjectModel.ObservableCollection(Of clsStringValue)
            If Sector.Deny IsNot Nothing Then
                For Each s As String In Sector.Deny
                    ret.Deny.Add(New clsStringValue(s))
                Next
            End If
        End If
        Return ret
    End Function
End Class
#End Region
