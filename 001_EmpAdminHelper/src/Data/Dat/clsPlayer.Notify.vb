Imports System.ComponentModel

''' <summary>The change notification of a player, for the windows that show and edit him.</summary>
Partial Public Class clsPlayer
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Tells the views that Playfield and Coordinates were changed: the windows set them directly (the playfield and
    ''' the three axes of a saved position or a structure), then call this.
    ''' </summary>
    Public Sub Refresh_Coordinates()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Playfield)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Coordinates)))
    End Sub
End Class
