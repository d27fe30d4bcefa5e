' Draws one playfield as a map that can be panned and zoomed. Structures, players, and either
' planets or a dashed 500-unit grid with a border (for a planet playfield) are added to grdMap as
' images, text and lines, and each one's Tag holds its game coordinates.
' Update_LineValuesAndLabels turns those tags into screen positions, using the scale factors from
' Update_Zoom_max and the pan offsets from the x and y sliders. Slider and mouse-wheel changes
' only raise a flag. A one-second timer picks the flag up on its own thread and posts
' Update_Zoom_max to the dispatcher, while refreshing strips the drawn children and calls
' LoadThePlayField again.
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports EmpAdminHelper

Namespace A
Public Class PlayfieldMapWindow

    ''' <summary>
    ''' Has the same signature as Update_Zoom_max, so that method can be posted to the dispatcher
    ''' from the timer thread.
    ''' </summary>
    Private Delegate Sub Update_Map()
    ''' <summary>
    ''' Name passed to every data-access lookup. If a caller sets it before the window loads,
    ''' Window_Loaded draws that playfield at once; while it stays empty, nothing is drawn on load.
    ''' </summary>
    Public PFName As String = ""

    ' The parts around a structure's owner in its tooltip: "name (owner)".
    Private Const C_sVerbeAonA As String = " ("
    Private Const C_sVerbeAonB As String = ")"

    ''' <summary>
    ''' FZoom and FX are game units per pixel across and down, set by Update_Zoom_max.
    ''' TmrNeedToUpdate_ marks a pending redraw, and TStart holds when the last slider or wheel
    ''' change happened.
    ''' </summary>
    Private FZoom As Single = 0,
       FX As Single = 0,
       TmrNeedToUpdate_ As Boolean = False,
       TStart As DateTime = Now
    Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, not the UI thread, which is why
    ''' its handler goes through Update_Data instead of touching controls.
    ''' </summary>
    Private WithEvents Slider_Change_Timer As New System.Timers.Timer


    'für die Anzeige im Bild
    Private NeedToUpdate As Boolean = False

    ''' <summary>
    ''' Replaced by the looked-up record in LoadThePlayField. Add_Planet_Border reads it, so that
    ''' assignment must come first.
    ''' </summary>
    Private myPlayfield As New clsPlayfield
    ''' <summary>
    ''' Multiplier from the planet size, 1 until a playfield is loaded. It scales both the zoom
    ''' factors and the number of grid lines drawn.
    ''' </summary>
    Private PExtXorY As Integer = 1
    ''' <summary>
    ''' Playfield names, read once when the window is created and handed to the selection dialog.
    ''' </summary>
    Dim MultiplySlider As List(Of String) = Playfield_DataAccess.GetPlayfields_s

    ''' <summary>
    ''' Restores the saved window size, then draws only when a playfield name was supplied
    ''' beforehand.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Sys.DStore.WindowSize_Col.Load(Me, "")

        If PFName <> "" Then
            txtPlayfield.Text = PFName
            LoadThePlayField()
        End If
    End Sub

    ''' <summary>
    ''' The dialog receives the current name and the name list; its result replaces PFName before
    ''' the map is cleared and redrawn.
    ''' </summary>
    Private Sub btnSelectPlayfield_Click(sender As Object, e As RoutedEventArgs)
        PFName = PlayfieldSelectWindow.Select(Me, MultiplySlider, PFName)
        txtPlayfield.Text = PFName

        btnRefresh_Click(sender, e)
    End Sub
    Private Sub Window_Closing(sender As Object, e As CancelEventArgs)
        ' Saves the size on closing (it called Load here, which undid any resizing).
        Sys.DStore.WindowSize_Col.Save(Me, "")
    End Sub
    ''' <summary>
    ''' Setting a WithEvents field to Nothing also unhooks its Elapsed handler, so no further tick
    ''' reaches this window.
    ''' </summary>
    Private Sub WdPlayfield_Map_OnClosed(sender As Object, e As EventArgs)
        If Not Slider_Change_Timer Is Nothing Then
            Slider_Change_Timer.Stop()
            Slider_Change_Timer.Dispose()
            Slider_Change_Timer = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Stops the timer while it works so ticks cannot overlap, and restarts it afterwards. With the
    ''' 1000 ms interval, a pending change is drawn on the next tick, roughly within a second.
    ''' </summary>
    Public Sub Slider_Change_Timer_Elapsed() Handles Slider_Change_Timer.Elapsed
        Slider_Change_Timer.Stop()
        If TmrNeedToUpdate_ And TStart < Now.AddSeconds(1) Then
            ' Cleared before the redraw is posted, so a change made after this is drawn by the next tick.
            TmrNeedToUpdate_ = False
            Update_Data()
        End If
        Slider_Change_Timer.Start()
    End Sub
    ''' <summary>
    ''' BeginInvoke queues Update_Zoom_max on the UI thread at Render priority and returns at once.
    ''' Any exception from posting is swallowed.
    ''' </summary>
    Public Sub Update_Data()
        Try
            Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Render, New Update_Map(AddressOf Update_Zoom_max))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds every element for PFName to grdMap without clearing first, so any load after the first
    ''' must remove old children beforehand, as btnRefresh_Click does. The grid, border, background
    ''' and slider ranges all depend on the playfield record fetched in the middle.
    ''' </summary>
    Private Sub LoadThePlayField()
        Dim myStructure As clsStructure
        For Each myStructure In Structure_DataAccess.Get_Playfield_s(PFName)
            Map_Draw_Structure(myStructure)
        Next

        Dim myPlayer As clsPlayer
        For Each myPlayer In Sys.DStore.Player_Col.Where(Function(x) x.Playfield = PFName)
            Map_Draw_Player(myPlayer)
        Next


        myPlayfield = Playfield_DataAccess.Find_Name_s(PFName)
        PExtXorY = clsCoordinates.PlanetSizeMultiplicator(myPlayfield.PlanetSize)

        If myPlayfield.IsPlanet Then

            Dim I As Integer
            For I = -8 * PExtXorY To 8 * PExtXorY
                AddSingleLine(500 * I + 250, clsCoordinates.GetMaxPlanetSize_NS(myPlayfield.PlanetSize) * -1, 500 * I + 250, clsCoordinates.GetMaxPlanetSize_NS(myPlayfield.PlanetSize), Colors.Orange)
            Next
            For I = -3 * PExtXorY - 8 To 3 * PExtXorY + 8
                AddSingleLine(clsCoordinates.GetMaxPlanetSize_EW(myPlayfield.PlanetSize), 500 * I + 250, clsCoordinates.GetMaxPlanetSize_EW(myPlayfield.PlanetSize) * -1, 500 * I + 250, Colors.Orange)
            Next
        Else '**** Planets
            Dim myPlanet As clsPlayfield
            For Each myPlanet In Playfield_DataAccess.GetAll_Planets_s(PFName)
                Map_Draw_Planet(myPlanet)
            Next
        End If


        If myPlayfield.IsPlanet Then 'Planet

            ' slider_x pans north–south and slider_y east–west, each limited to the planet's
            ' extent on that axis. The zoom cap of 12 is set only for planets; other playfields
            ' keep the slider's existing maximum.
            slider_zoom.Maximum = 12
            slider_x.Maximum = clsCoordinates.GetMaxPlanetSize_NS(myPlayfield.PlanetSize)
            slider_x.Minimum = clsCoordinates.GetMaxPlanetSize_NS(myPlayfield.PlanetSize) * -1

            slider_y.Maximum = clsCoordinates.GetMaxPlanetSize_EW(myPlayfield.PlanetSize)
            slider_y.Minimum = clsCoordinates.GetMaxPlanetSize_EW(myPlayfield.PlanetSize) * -1


            imgBackground.Source = MapImages.PlanetBackground
        Else '**** Planets
            imgBackground.Source = MapImages.PlayfieldBackground
        End If


        Add_Planet_Border()

        Slider_Change_Timer.Interval = 1000
        Slider_Change_Timer.Start()

        ' Called directly so the new elements are placed at once rather than waiting for the first
        ' tick.
        Update_Zoom_max()
    End Sub
    ''' <summary>
    ''' Spreads Zoom_Value × 500 × PExtXorY over the grid's pixel size; for example, zoom 2,
    ''' PExtXorY 1 and width 1000 give FZoom = 1 unit per pixel. Zoom_Value is a Long, so a slider
    ''' value such as 0.4 rounds to 0, making the product 0. The guards then substitute 0.0001, so
    ''' later divisions are never by zero.
    ''' </summary>
    Private Sub Update_Zoom_max()

        Try
            FZoom = ((500 * Zoom_Value * PExtXorY) / grdMap.ActualWidth)
            FX = ((500 * Zoom_Value * PExtXorY) / grdMap.ActualHeight)

            If FZoom = 0 Then FZoom = 0.0001
            If FX = 0 Then FX = 0.0001


            Update_LineValuesAndLabels()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Delta is positive when the wheel turns away from the user, so that direction lowers the zoom
    ''' value and zooms in. With Maximum 12 and Delta 120 the step is 12/100 × 1.2 = 0.144. The
    ''' result is then clamped to the slider's range.
    ''' </summary>
    Private Sub grdMap_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
        Dim NewValue As Double = slider_zoom.Maximum / 100 * (e.Delta / 100) * -1
        If slider_zoom.Value + NewValue > slider_zoom.Maximum Then NewValue = slider_zoom.Maximum - slider_zoom.Value
        If slider_zoom.Value + NewValue <= slider_zoom.Minimum Then NewValue = slider_zoom.Minimum - slider_zoom.Value
        slider_zoom.Value += NewValue
        TStart = Now
        TmrNeedToUpdate_ = True

    End Sub

    ''' <summary>
    ''' Outlines the planet with its four edges at ±EWMax and ±NSMax and adds the two centre axes.
    ''' Nothing is drawn for a playfield that is not a planet.
    ''' </summary>
    Private Sub Add_Planet_Border()

        If myPlayfield.IsPlanet Then
            Dim NSMax As Integer = clsCoordinates.GetMaxPlanetSize_NS(myPlayfield.PlanetSize),
                EWMax As Integer = clsCoordinates.GetMaxPlanetSize_EW(myPlayfield.PlanetSize)


            'TL to TR
            AddSingleLine(EWMax, NSMax, EWMax * -1, NSMax, Colors.GreenYellow)

            'BL to BR
            AddSingleLine(EWMax, NSMax * -1, EWMax * -1, NSMax * -1, Colors.GreenYellow)

            'TL to BL
            AddSingleLine(EWMax, NSMax, EWMax, NSMax * -1, Colors.GreenYellow)
            'TR to BR
            AddSingleLine(EWMax * -1, NSMax, EWMax * -1, NSMax * -1, Colors.GreenYellow)

            AddSingleLine(0, NSMax, 0, NSMax * -1, Colors.GreenYellow)
            AddSingleLine(EWMax, 0, EWMax * -1, 0, Colors.GreenYellow)

        End If
    End Sub
    ''' <summary>
    ''' Stores both end points as coordinates with NS negated, the same convention the icons use,
    ''' and puts the line at Z index -3 behind them. The line gets real X/Y values only when
    ''' Update_LineValuesAndLabels runs.
    ''' </summary>
    Private Sub AddSingleLine(ByVal FromEW As Integer, ByVal FromNS As Integer, ByVal ToEW As Integer, ByVal ToNS As Integer, ByVal Sight As Color)
        Try
            Dim myLine As New System.Windows.Shapes.Line()
            myLine.StrokeThickness = 1
            myLine.Stroke = New SolidColorBrush(Sight)
            myLine.StrokeDashArray.Add(5)


            Dim mycor As New List(Of clsCoordinates)
            mycor.Add(New clsCoordinates(FromNS * -1, 0, FromEW))
            mycor.Add(New clsCoordinates(ToNS * -1, 0, ToEW))

            myLine.Tag = mycor

            Panel.SetZIndex(myLine, -3)
            grdMap.Children.Add(myLine)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each planet gets an icon and a yellow name label carrying the same coordinates. The label is
    ''' later placed 40 pixels above the icon.
    ''' </summary>
    Private Sub Map_Draw_Planet(ByVal P As clsPlayfield)
        Try
            Dim newImage As New Image
            newImage.Source = MapImages.Icon_Planet
            newImage.Width = 20
            newImage.Height = 20
            newImage.ToolTip = P.Name
            newImage.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            newImage.VerticalAlignment = System.Windows.VerticalAlignment.Center

            newImage.Tag = New clsCoordinates(P.NS * -1, P.Height, P.EW)

            grdMap.Children.Add(newImage)

            Dim newText As New TextBlock

            newText.Text = P.Name
            newText.Foreground = New SolidColorBrush(Colors.Yellow)
            newText.Tag = New clsCoordinates(P.NS * -1, P.Height, P.EW)
            newText.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            newText.VerticalAlignment = System.Windows.VerticalAlignment.Center
            grdMap.Children.Add(newText)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Types that Get_BuildingTyp maps to None return before anything is added, so they never
    ''' appear on the map.
    ''' </summary>
    Private Sub Map_Draw_Structure(ByVal P As clsStructure)
        Try
            Dim newImage As New Image

#Region "Select Icon"

            Select Case Get_BuildingTyp(P.Typ)
                Case eBuilding_General.Industry
                    newImage.Source = MapImages.Icon_Industry

                Case eBuilding_General.Res
                    newImage.Source = MapImages.Icon_Resource

                Case eBuilding_General.Research
                    newImage.Source = MapImages.Icon_Research

                Case eBuilding_General.Energy
                    newImage.Source = MapImages.Icon_Energy

                Case eBuilding_General.Drop
                    newImage.Source = MapImages.Icon_Drop


                Case eBuilding_General.Weapon
                    newImage.Source = MapImages.Icon_Weapon

                Case eBuilding_General.Special
                    newImage.Source = MapImages.Icon_Container

                Case eBuilding_General.None
                    Return
            End Select
#End Region


            newImage.Width = 20
            newImage.Height = 20
            ' Only the producing groups show their owner; weapon and special structures show just
            ' their name.
            Select Case Get_BuildingTyp(P.Typ)
                Case eBuilding_General.Res, eBuilding_General.Energy, eBuilding_General.Industry, eBuilding_General.Drop, eBuilding_General.Research
                    newImage.ToolTip = P.Name & C_sVerbeAonA & P.Owner & C_sVerbeAonB
                Case eBuilding_General.Weapon, eBuilding_General.Special
                    newImage.ToolTip = P.Name

            End Select

            newImage.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            newImage.VerticalAlignment = System.Windows.VerticalAlignment.Center

            newImage.Tag = New clsCoordinates(P.Coordinates.NS * -1, P.Coordinates.Height, P.Coordinates.EW)


            grdMap.Children.Add(newImage)

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Groups a structure type into one icon group, and any type not listed falls through to None.
    ''' Storage and munition_depot land in the Weapon group and HQ in Special, so they get those
    ''' icons and no owner in the tooltip.
    ''' </summary>
    Public Function Get_BuildingTyp(ByVal Typ As eStruct_Type) As eBuilding_General

        Select Case Typ
            Case eStruct_Type.Res_1
                Return eBuilding_General.Res
            Case eStruct_Type.Res_2
                Return eBuilding_General.Industry
            Case eStruct_Type.powerplant
                Return eBuilding_General.Energy
            Case eStruct_Type.Container
                Return eBuilding_General.Drop
            Case eStruct_Type.sensors, eStruct_Type.fighter_bay, eStruct_Type.weaponplattform, eStruct_Type.cloak, eStruct_Type.radartower, eStruct_Type.teleporter,
                 eStruct_Type.terraforming, eStruct_Type.construction_base, eStruct_Type.HQ
                Return eBuilding_General.Special
            Case eStruct_Type.Research
                Return eBuilding_General.Research
            Case eStruct_Type.small_shield, eStruct_Type.medium_shield, eStruct_Type.large_shield,
                 eStruct_Type.blaster, eStruct_Type.laser, eStruct_Type.rocket_launcher, eStruct_Type.plasma_launcher, eStruct_Type.missile_launcher,
                    eStruct_Type.munition_depot, eStruct_Type.Storage
                Return eBuilding_General.Weapon

        End Select
        Return eBuilding_General.None
    End Function
    ''' <summary>
    ''' Online players get a separate icon. The tooltip is the name, prefixed with the faction
    ''' abbreviation in parentheses when one exists.
    ''' </summary>
    Private Sub Map_Draw_Player(ByVal P As clsPlayer)
        Try
            Dim newImage As New Image

            If P.Online Then

                newImage.Source = MapImages.Icon_PlayerOnline


            Else

                newImage.Source = MapImages.Icon_Player

            End If
            newImage.Width = 20
            newImage.Height = 20

            newImage.ToolTip = IIf(P.Faction_Abrev <> "", "(" & P.Faction_Abrev & ") ", "") & P.Name
            newImage.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            newImage.VerticalAlignment = System.Windows.VerticalAlignment.Center

            newImage.Tag = New clsCoordinates(P.Coordinates.NS * -1, P.Coordinates.Height, P.Coordinates.EW)


            grdMap.Children.Add(newImage)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Places each tagged child from its coordinates, the pan offsets and the scale factors, then
    ''' writes the game coordinates of the four view edges. myElement is declared As Object, so Tag,
    ''' Margin and the line ends are reached by late binding.
    ''' </summary>
    Private Sub Update_LineValuesAndLabels()
        Try
            For Each myElement As Object In grdMap.Children
                ' A Tag's EW gives the place across and its NS (negated when the tag was made) the place down.

                If TypeOf myElement Is Image Then

                    If TypeOf myElement.Tag Is clsCoordinates Then
                        ' Icons use the full scaled offset as their margin; for example, EW 1000,
                        ' Y_Value 1 and FZoom 2 give a left margin of 500.5.
                        myElement.Margin = New Thickness(((myElement.Tag.EW + Y_Value) / FZoom), ((myElement.Tag.NS + X_Value) / FX), 0, 0)
                    End If

                ElseIf TypeOf myElement Is Line Then


                    If TypeOf myElement.Tag Is List(Of clsCoordinates) Then

                        ' Lines take half the scaled offset plus half the panel size, so a zero
                        ' offset lands on the centre. For example, EW 1000, Y_Value 1, FZoom 1 and
                        ' width 800 give X = 1001/2 + 400 = 900.5.
                        myElement.Y1 = ((myElement.Tag(0).NS + X_Value) / FX / 2) + (grdMap.ActualHeight / 2)
                        myElement.Y2 = ((myElement.Tag(1).NS + X_Value) / FX / 2) + (grdMap.ActualHeight / 2)

                        myElement.X1 = ((myElement.Tag(0).EW + Y_Value) / FZoom / 2) + (grdMap.ActualWidth / 2)
                        myElement.X2 = ((myElement.Tag(1).EW + Y_Value) / FZoom / 2) + (grdMap.ActualWidth / 2)

                    End If
                ElseIf TypeOf myElement Is TextBlock Then
                    If TypeOf myElement.Tag Is clsCoordinates Then
                        ' Labels share their planet icon's margin, except 40 pixels higher, so the
                        ' text sits above the icon.
                        myElement.Margin = New Thickness(((myElement.Tag.EW + Y_Value) / FZoom),
                                                         ((myElement.Tag.NS + X_Value) / FX) - 40, 0, 0)
                    End If

                End If

            Next

            ' Edge values: width 1000, FZoom 1 and Y_Value 1 give 499 on the left and -501 on the
            ' right. CInt rounds to the nearest whole unit.
            txtLeft.Text = CStr(CInt(grdMap.ActualWidth / 2 * FZoom - Y_Value))
            txtRight.Text = CStr(CInt(grdMap.ActualWidth / 2 * -1 * FZoom - Y_Value))

            txtTop.Text = CStr(CInt(grdMap.ActualHeight / 2 * FX - X_Value))
            txtBottom.Text = CStr(CInt(grdMap.ActualHeight / 2 * -1 * FX - X_Value))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        For I As Integer = 0 To grdMap.Children.Count - 1

            If I > grdMap.Children.Count - 1 Then Exit For
            If grdMap.Children(I) Is Nothing Then Exit For
            If TypeOf grdMap.Children(I) Is Line Then
                Dim myLine As Line = grdMap.Children(I)
                ' Lines and TextBlocks without a Tag (the axes and edge labels from the XAML) or whose
                ' Name matches one of these resource names are kept. Every other child is removed
                ' before the map is drawn again.
                If myLine.Tag Is Nothing Or myLine.Name = NameOf(MapImages.Planet) Or myLine.Name = NameOf(MapImages.PlayfieldBackground) Then
                    'do nothing
                Else
                    grdMap.Children.Remove(grdMap.Children(I))
                    I -= 1
                End If
            ElseIf TypeOf grdMap.Children(I) Is TextBlock Then
                Dim myTextBlock As TextBlock = grdMap.Children(I)
                If myTextBlock.Tag Is Nothing Or myTextBlock.Name = NameOf(MapImages.Planet) Or myTextBlock.Name = NameOf(MapImages.Planet) Or myTextBlock.Name = NameOf(MapImages.Planet) Or myTextBlock.Name = NameOf(MapImages.Planet) Then
                    'do nothing
                Else
                    grdMap.Children.Remove(grdMap.Children(I))
                    I -= 1
                End If
            Else
                grdMap.Children.Remove(grdMap.Children(I))
                I -= 1
            End If
        Next

        LoadThePlayField()
    End Sub

    ''' <summary>
    ''' Only closes the window; Window_Closing then saves its size.
    ''' </summary>
    Private Sub btnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)

        Close()
    End Sub
    ''' <summary>
    ''' All four slider handlers only record the time and raise the flag, so dragging a slider does
    ''' not redraw on every value change.
    ''' </summary>
    Private Sub Slider_zoom_OnValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        TStart = Now
        TmrNeedToUpdate_ = True
    End Sub

    Private Sub Slider_x_OnValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        TStart = Now
        TmrNeedToUpdate_ = True
    End Sub

    Private Sub Slider_z_OnValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        TStart = Now
        TmrNeedToUpdate_ = True
    End Sub

    Private Sub Slider_y_OnValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        TStart = Now
        TmrNeedToUpdate_ = True
    End Sub


    ''' <summary>
    ''' Pan offset along NS: the slider value negated, or 1 when the slider is exactly 0. The Long
    ''' return rounds fractional slider values to whole units.
    ''' </summary>
    Private ReadOnly Property X_Value As Long
        Get
            If slider_x.Value = 0 Then
                Return 1
            Else
                Return (slider_x.Value * -1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Pan offset along EW: the slider value as it is, or 1 at exactly 0, rounded to a whole unit.
    ''' </summary>
    Private ReadOnly Property Y_Value As Long
        Get
            If slider_y.Value = 0 Then
                Return 1
            Else
                Return (slider_y.Value)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Whole-number zoom level, 1 when the slider is exactly 0. See Update_Zoom_max for small
    ''' values that round to 0.
    ''' </summary>
    Private ReadOnly Property Zoom_Value As Long
        Get
            If slider_zoom.Value = 0 Then
                Return 1
            Else
                Return (slider_zoom.Value)
            End If
        End Get
    End Property
End Class
End Namespace
