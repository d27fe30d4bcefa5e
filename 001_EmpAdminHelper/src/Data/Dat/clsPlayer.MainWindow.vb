Imports System.ComponentModel

''' <summary>
''' What the main window's player grid and its row details show of a player. The read-only properties are computed
''' from the player's values and are not stored with him.
''' </summary>
Partial Public Class clsPlayer

    ''' <summary>The items the player has in production (row details); the "Empty" button clears it.</summary>
    Public Property ProduceItemList As List(Of String)
        Get
            Return m_ProduceItemList
        End Get
        Set(value As List(Of String))
            m_ProduceItemList = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ProduceItemList)))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ProduceItemList_TXT)))
        End Set
    End Property
    Private m_ProduceItemList As New List(Of String)

    ''' <summary>The produce list as one text, the entries separated by commas.</summary>
    Public ReadOnly Property ProduceItemList_TXT As String
        Get
            If m_ProduceItemList Is Nothing Then Return ""
            Return String.Join(", ", m_ProduceItemList)
        End Get
    End Property

    ''' <summary>The last six digits of the player's Steam ID (the grid's narrow ID column).</summary>
    Public ReadOnly Property Short_ID As String
        Get
            Dim Text As String = Id.ToString()
            Return If(Text.Length > 6, Text.Substring(Text.Length - 6), Text)
        End Get
    End Property

    ''' <summary>The player's Steam profile page (the grid's Steam link).</summary>
    Public ReadOnly Property Steam_Profile_Link As String
        Get
            Return "http://steamcommunity.com/profiles/" & Id
        End Get
    End Property

    ''' <summary>The player's name in the game (the player holds no temporary name).</summary>
    Public ReadOnly Property GameNameOrTmpName As String
        Get
            Return If(Name, "")
        End Get
    End Property

    ''' <summary>The abbreviation of the player's faction.</summary>
    Public ReadOnly Property Faction_Abbreviation As String
        Get
            Return If(Faction_Abrev, "")
        End Get
    End Property

    ''' <summary>Online as text: "Yes" or "No".</summary>
    Public ReadOnly Property Online_TXT As String
        Get
            Return If(Online, "Yes", "No")
        End Get
    End Property

    ''' <summary>The first axis of the player's position (NS), as the console gives it.</summary>
    Public ReadOnly Property Pos_x_Telnet As Integer
        Get
            Return If(Coordinates Is Nothing, 0, Coordinates.NS)
        End Get
    End Property

    ''' <summary>The second axis of the player's position (Height), as the console gives it.</summary>
    Public ReadOnly Property Pos_y_Telnet As Integer
        Get
            Return If(Coordinates Is Nothing, 0, Coordinates.Height)
        End Get
    End Property

    ''' <summary>The third axis of the player's position (EW), as the console gives it.</summary>
    Public ReadOnly Property Pos_z_Telnet As Integer
        Get
            Return If(Coordinates Is Nothing, 0, Coordinates.EW)
        End Get
    End Property

    ''' <summary>The player's role as text.</summary>
    Public ReadOnly Property Info_Role As String
        Get
            Return Role.ToString()
        End Get
    End Property
End Class
