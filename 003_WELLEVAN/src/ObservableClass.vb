' Base class for the bindable models. OnPropertyChanged raises PropertyChanged, and without an
' argument CallerMemberName fills in the calling property's name.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public MustInherit Class ObservableClass
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(<CallerMemberName> Optional name As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
End Class
