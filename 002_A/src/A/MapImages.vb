Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace A
''' <summary>
''' The map images of the playfield map (PlayfieldMapWindow). The images are not shipped, so
''' each one is the same blank (one transparent pixel) image.
''' </summary>
Public Class MapImages

    ''' <summary>
    ''' Created once when the class is first used, and every property below returns this same
    ''' instance, so callers can compare images by reference and all of them are equal.
    ''' </summary>
    Private Shared ReadOnly m_Blank As ImageSource = CreateBlank()

    Private Shared Function CreateBlank() As ImageSource
        ' Four bytes with a stride of 4 make one 1x1 Bgra32 pixel at 96 dpi; the zeroed buffer
        ' gives alpha 0.
        Dim Image = BitmapSource.Create(1, 1, 96, 96, PixelFormats.Bgra32, Nothing, New Byte(3) {}, 4)
        ' Frozen, the shared image cannot be changed through any property and can be read from
        ' threads other than the one that created it.
        Image.Freeze()
        Return Image
    End Function

    ''' <summary>
    ''' Every image property, from Planet down to Icon_Weapon, returns the same shared blank.
    ''' </summary>
    Public Shared ReadOnly Property Planet As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property PlanetBackground As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property PlayfieldBackground As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Icon_Container As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Icon_Drop As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Icon_Energy As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Icon_Industry As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Icon_Planet As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Icon_PlayerOnline As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Icon_Player As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Icon_Research As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Icon_Resource As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    ''' <summary>
    ''' As with the others, setting this as a Source shows nothing visible yet keeps the layout
    ''' working.
    ''' </summary>
    Public Shared ReadOnly Property Icon_Weapon As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

End Class
End Namespace
