Imports System.Windows

Namespace A
''' <summary>Lists the blocks of one structure as the server counted them: block id and count.</summary>
Public Class ShipBlocks

    ''' <summary>Block id → count (clsStructure_BlockStatistics.Blocks).</summary>
    Public Property Blocks As Dictionary(Of Integer, Integer)

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        dtgBlocks.ItemsSource = Blocks
    End Sub

    Private Sub btnSchliessen_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

End Class
End Namespace
