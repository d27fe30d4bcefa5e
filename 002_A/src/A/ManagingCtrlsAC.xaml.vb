' Code-behind and binding helpers for a WPF view built around a structure log grid. The
' context-menu handlers of ManagingCtrlsAC act on rows selected in dtgBuildingLog and record each
' change through AddStructureActivity. ChartPerformance sets a chart's date axis to the two days
' before it was created. The four IValueConverter classes serve bindings: color to brush, boolean
' flip, text to integer on write-back, and a date converter that remembers the last date it showed
' so it can merge an edited time into it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Controls.Primitives
Imports EmpAdminHelper
Imports EmpAdminHelper.Sys.Sys
Imports EmpAdminHelper.Structure_Activity.Structure_Activity

Namespace A
Public Class ManagingCtrlsAC
    ''' <summary>
    ''' Setting this shows or hides grid columns 0 and 2 together. If the grid has fewer columns,
    ''' the exception is swallowed, but the backing field still keeps the value.
    ''' </summary>
    Property FullColumnVisible As Visibility
        Get
            Return _FullColumnVisible
        End Get
        Set(value As Visibility)
            _FullColumnVisible = value

            Try
                dtgBuildingLog.Columns(0).Visibility = value
                dtgBuildingLog.Columns(2).Visibility = value
            Catch ex As Exception

            End Try

        End Set
    End Property
    Dim _FullColumnVisible As Visibility

    Private Sub mnuChangeToOldOwner_Click(sender As Object, e As RoutedEventArgs)
        ' The loop bound is evaluated only once. The check inside stops the loop if the selection
        ' shrinks while the rows are being processed.
        For i As Integer = 0 To dtgBuildingLog.SelectedItems.Count - 1
            If i >= dtgBuildingLog.SelectedItems.Count Then Return


            ' Each selected row is wrapped, reverted to its last owner, and then logged as a
            ' Change activity under its ID.
            With New clsStructure_Log_XML With {.Entity = dtgBuildingLog.SelectedItems(i)}
                .SetToLastOwner(False)
                AddStructureActivity(.Entity.ID, eStructureActivityType.Change, "Set back to old Owner", 0, 0, True)
            End With
        Next
    End Sub

    Private Sub mnuGetThingsAround_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Only the first selected row is used. A selected item that is not a clsStructure_Log
            ' fails the cast and is silently ignored.
            If dtgBuildingLog.SelectedItem IsNot Nothing Then
                ' The coordinates log around the place (wdEntityCordLogAnzeigen): Area_SearchAround is the playfield searched.
                With New wdEntityCordLogAnzeigen With {.Coordinates = DirectCast(dtgBuildingLog.SelectedItem, clsStructure_Log).Coordinates, .Area_SearchAround = DirectCast(dtgBuildingLog.SelectedItem, clsStructure_Log).New_Playfield}
                    .Show()
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MnuDeleteOnOldPlayfield_Click(sender As Object, e As RoutedEventArgs)
        Try
            If dtgBuildingLog.SelectedItem IsNot Nothing Then
                Dim Old As clsStructure_Log = dtgBuildingLog.SelectedItem

                ' The user must confirm before the destroy call is made. The activity is recorded
                ' before that call, so it is logged whatever the server returns.
                If MsgBox("Do Really want to Delete " & Old.New_Name & " (ID: " & Old.ID & ") on " & Old.Old_Playfield & "?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    AddStructureActivity(Old.ID, eStructureActivityType.Destroy, "Delete on old Playfield", 0, 0, True)
                    Dim state As Boolean = TMD_Server.Entity_Destroy(Old.ID, Old.Old_Playfield, False)
                End If
            End If
        Catch ex As Exception
            EmpAdminHelper.Log.Log_Exception(ex, "MnuDeleteOnOldPlayfield_Click", "")
        End Try
    End Sub
End Class

Public Class ChartPerformance
    Public Sub New()
        Me.InitializeComponent()
        ' The axis covers the 48 hours ending when the control was built. It does not move forward
        ' afterwards.
        Me.axDate.Minimum = Now.AddDays(-2)
        Me.axDate.Maximum = Now

        Me.ctChart.MinWidth = 3000
    End Sub
End Class

Public Class ColorToBrushConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' The value is expected to be a Color. ConvertBack hands the value back unchanged rather
        ' than turning a brush back into a color.
        Dim B As New SolidColorBrush(value)
        Return B
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Try
            Return value
        Catch ex As Exception
            Return False
        End Try

    End Function
End Class


Public Class InverseBooleanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' A two-way binding flips the value in both directions, so true shows as false and false
        ' is stored back as true.
        Return Not value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Try
            Return Not value
        Catch ex As Exception
            Return False
        End Try

    End Function
End Class


Public Class IntegerConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Try
            Dim a As Integer
            ' If parsing fails, a stays 0. For example, "12" gives 12, and "abc" or empty text
            ' gives 0.
            Dim isNumeric As Boolean = Int32.TryParse(value, a)
            Return a
        Catch ex As Exception
            Return 0
        End Try

    End Function
End Class

Public Class DateTimeCombineConverter
    Implements IValueConverter

    ''' <summary>
    ''' This holds per-instance state. ConvertBack uses the date from the latest Convert call, so
    ''' one converter instance shared by several bindings would mix their dates.
    ''' </summary>
    Dim Date1 As Date
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Date1 = value


        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' For example, if Convert last saw a day at 09:00 and the user enters 14:30, the result is
        ' that same day at 14:30.
        Return DateKombine(Date1, value)
    End Function

    ''' <summary>
    ''' The day of DatePart with the time of day of TimePart (a Date, or text that reads as one). A TimePart that is
    ''' no time gives DatePart unchanged.
    ''' </summary>
    Private Function DateKombine(DatePart As Date, TimePart As Object) As Date
        Dim Time As Date
        If TypeOf TimePart Is Date Then
            Time = CDate(TimePart)
        ElseIf TimePart Is Nothing OrElse Not Date.TryParse(TimePart.ToString(), System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, Time) Then
            Return DatePart
        End If
        Return DatePart.Date.Add(Time.TimeOfDay)
    End Function

End Class
End Namespace
