Imports System.Windows.Controls
Imports System.Windows.Data

Namespace A
''' <summary>
''' A read-only grid of the rows its window gives it as DataContext; as it is, the player-warnings list
''' (PlayerWarningsWindow, and the dossier PlayerDossierWindow).
''' </summary>
Public Class ReadOnlyListGrid
    Inherits DataGrid

    Public Sub New()
        IsReadOnly = True
        SetBinding(ItemsSourceProperty, New Binding())
    End Sub
End Class

''' <summary>The faction-activity list (FactionActivityWindow): a read-only grid of the rows its window gives it as DataContext.</summary>
Public Class FactionActivityList
    Inherits ReadOnlyListGrid
End Class

''' <summary>The structure-activity list (StructureActivityWindow): a read-only grid of the rows its window gives it as DataContext.</summary>
Public Class StructureActivityList
    Inherits ReadOnlyListGrid
End Class
End Namespace
