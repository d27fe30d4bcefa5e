' Models one playfield of a sector: its coordinates, a name, a biome and an origin text of the
' form "name:number", with change notifications for binding. The name "Sun" governs the rest.
' While the name reads "Sun", coordinates read as zero, biome reads as "Sun" and origin reads as
' empty, and their setters store those defaults. Origin_Name and Origin_Number split and rebuild
' the single stored origin string. ToPlayfield and FromPlayfield convert to and from a list of
' four strings in that order.
Imports System.ComponentModel
Public Class EAH_Sector_Playfield
    Inherits ObservableClass

    Private m_Coordinates As New EAH_Vector3
    Private m_Name As String = ""
    Private m_Biome As String = ""
    Private m_Origin As String = ""

    Public ReadOnly Property IsSun As Boolean
        Get
            Return Name = "Sun"
        End Get
    End Property
    Public ReadOnly Property IsNotSun As Boolean
        Get
            Return Not IsSun
        End Get
    End Property


    Public Property Coordinates As EAH_Vector3
        Set(value As EAH_Vector3)
            ' Object.Equals compares references here, because EAH_Vector3 overrides no Equals, so
            ' a new vector with the same values is still stored.
            If Object.Equals(m_Coordinates, value) Then Return
            ' For a Sun, the passed vector is dropped and the stored one is zeroed through its own
            ' setters. No Coordinates notification is raised here.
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
            ' A Sun also reads as zero, because the name may become "Sun" after the coordinates
            ' were set; the stored vector stays for a later name.
            If IsSun Then Return New EAH_Vector3
            Return m_Coordinates
        End Get
    End Property
    Public Property Name As String
        Set(value As String)
            If String.Equals(m_Name, value) Then Return
            m_Name = value
            ' Each sun-dependent property is announced again, because a name change can switch
            ' IsSun and with it what those getters return.
            OnPropertyChanged("IsSun")
            OnPropertyChanged("IsNotSun")
            OnPropertyChanged("Coordinates")
            OnPropertyChanged("Biome")
            OnPropertyChanged("Origin")
            OnPropertyChanged("Origin_Name")
            OnPropertyChanged("Origin_Number")
            OnPropertyChanged()
        End Set
        Get
            ' Cleaning happens on read, so a stored "Sun/" reads as "Sun" and makes IsSun true.
            Return EAHFunktionen.GetCleanFileString(m_Name)
        End Get
    End Property
    Public Property Biome As String
        Set(value As String)
            If String.Equals(m_Biome, value) Then Return
            If IsSun Then
                m_Biome = "Sun"
                OnPropertyChanged()
            Else
                m_Biome = value
                OnPropertyChanged()
            End If
        End Set
        Get
            If IsSun Then
                Return "Sun"
            End If
            Return m_Biome
        End Get
    End Property
    Public Property Origin As String
        Set(value As String)
            If String.Equals(m_Origin, value) Then Return
            If IsSun Then
                m_Origin = ""
                OnPropertyChanged("Origin_Name")
                OnPropertyChanged("Origin_Number")
                OnPropertyChanged()
            Else
                m_Origin = value
                OnPropertyChanged("Origin_Name")
                OnPropertyChanged("Origin_Number")
                OnPropertyChanged()
            End If
        End Set
        Get
            If IsSun Then
                Return ""
            End If
            Return m_Origin
        End Get
    End Property
    Public Property Origin_Name As String
        Set(value As String)

            If String.Equals(m_Origin, value) Then Return

            If Not IsSun AndAlso value <> "" Then
                ' Origin_Number is read before m_Origin is overwritten. With origin "Home:3",
                ' setting the name to "Base" gives "Base:3". An empty name clears the number too.
                m_Origin = value & ":" & Origin_Number
            Else
                m_Origin = ""
            End If
            OnPropertyChanged("Origin_Name")
            OnPropertyChanged("Origin_Number")
            OnPropertyChanged("Origin")
        End Set
        Get
            If IsSun Then
                Return ""
            End If
            Dim x() As String = Split(m_Origin, ":")
            If x.Count > 0 Then
                Return Trim(x(0))
            Else
                Return ""
            End If
        End Get
    End Property
    Public Property Origin_Number As Integer
        Set(value As Integer)
            If Origin_Number = value Then Return
            ' A number is kept only alongside a name: "Home:3" set to 5 becomes "Home:5", but with
            ' no name, any number empties the origin.
            If Not IsSun AndAlso Origin_Name <> "" Then
                m_Origin = Origin_Name & ":" & value
            Else
                m_Origin = ""
            End If
            OnPropertyChanged("Origin_Name")
            OnPropertyChanged("Origin_Number")
            OnPropertyChanged("Origin")
        End Set
        Get
            If IsSun Then
                Return 0
            End If
            Dim x() As String = Split(m_Origin, ":")
            If x.Count > 1 Then
                ' Val skips spaces, and its Double is narrowed to Integer, so "Home: 7" reads as
                ' 7. A missing or non-numeric part reads as 0.
                If IsNumeric(x(1)) Then Return Val(x(1))
            End If
            Return 0
        End Get
    End Property
    Public Sub Refresh()
        OnPropertyChanged("Coordinates")
    End Sub
    Public Function ToPlayfield() As List(Of String)
        Dim ret As New List(Of String)
        ret.Add(Coordinates.ToString)
        ret.Add(Name)
        ret.Add(Biome)
        ret.Add(Origin)
        Return ret
    End Function

    Public Shared Function FromPlayfield(Playfield As List(Of String)) As EAH_Sector_Playfield
        Dim ret As New EAH_Sector_Playfield
        If Playfield IsNot Nothing Then
            ' Coordinates are set before Name, so IsSun is still false and a Sun's vector is
            ' stored. Biome and Origin are set after Name, so a Sun stores "Sun" and an empty
            ' origin.
            If Playfield.Count > 0 Then ret.Coordinates = EAH_Vector3.FromString(Playfield(0))
            If Playfield.Count > 1 Then ret.Name = Playfield(1)
            If Playfield.Count > 2 Then ret.Biome = Playfield(2)
            If Playfield.Count > 3 Then ret.Origin = Playfield(3)
        End If
        Return ret
    End Function
End Class
