Imports System.Windows.Controls
Imports System.Windows.Data

Namespace A
''' <summary>
''' The player-warnings list (PlayerWarningsWindow, and the dossier PlayerDossierWindow): a read-only grid of the rows its window gives it as
''' DataContext.
''' </summary>
Public Class WG
    Inherits DataGrid

    Public Sub New()
        IsReadOnly = True
        SetBinding(ItemsSourceProperty, New Binding())
    End Sub
End Class

''' <summary>The faction-activity list (FactionActivityWindow): a read-only grid of the rows its window gives it as DataContext.</summary>
Public Class ZG
    Inherits WG
End Class

''' <summary>The structure-activity list (StructureActivityWindow): a read-only grid of the rows its window gives it as DataContext.</summary>
Public Class StructureActivityList
    Inherits WG
End Class
End Namespace
