Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace A
''' <summary>
''' The map images of the playfield map (PlayfieldMapWindow). PlayfieldMapWindow names them through NameOf(R.xxx); the images are not shipped, so
''' each one is the same blank (one transparent pixel) image.
''' </summary>
Public Class R

    Private Shared ReadOnly m_Blank As ImageSource = CreateBlank()

    Private Shared Function CreateBlank() As ImageSource
        Dim Image = BitmapSource.Create(1, 1, 96, 96, PixelFormats.Bgra32, Nothing, New Byte(3) {}, 4)
        Image.Freeze()
        Return Image
    End Function

    Public Shared ReadOnly Property Maps_singleComma_Planet_dot_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Planet_dot__namegjpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Playfield_dot_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_Container_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_Drop_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_Energy_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_Industry_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_Planet_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_PlayerOnline_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_Player_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_Research_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_Resource_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

    Public Shared ReadOnly Property Maps_singleComma_Icon_dot_Weapon_jpgDoublequote As ImageSource
        Get
            Return m_Blank
        End Get
    End Property

End Class
End Namespace
