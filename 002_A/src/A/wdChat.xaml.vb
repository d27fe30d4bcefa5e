' Loads chat entries in the background and shows them in a grid while a wait cursor and a
' front-most overlay are visible. Daten_Laden_Async runs Daten_Laden on a pool thread, which fills
' Daten. Daten_Laden_Ende then queues Daten_Anzeigen on the window's dispatcher, which clears the
' busy state and binds Daten to the grid. Opening a row tooltip fetches that row's translation
' once.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EmpAdminHelper

#Region "Using"


#End Region

Namespace A
    Partial Public Class wdChat

#Region "Eigenschaften"


        ''' <summary>
        ''' Written on the pool thread and read later on the UI thread; stays Nothing if fetching
        ''' fails, so the grid is then bound to Nothing.
        ''' </summary>
        Private Daten As IEnumerable(Of BaseEntity)

#End Region

#Region "Window"

        Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
            ''*** Fenstergröße laden
            Sys.DStore.WindowSize_Col.Load(Me)


            ' The returned Task is not awaited, so the window finishes loading at once and the
            ' overlay covers the grid until data arrives.
            Call Daten_Laden_Async()

        End Sub

        ''' <summary>
        ''' The window size is saved only when closing through this button.
        ''' </summary>
        Private Sub btnÜbernehmen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
            ''*** Fenstergröße speichern
            Sys.DStore.WindowSize_Col.Save(Me)
            Me.Close()
        End Sub

#End Region

#Region "Start"

        Public Function Daten_Laden_Async() As Task
            Mouse.OverrideCursor = Cursors.Wait
            Me.txtOverlay.Visibility = Visibility.Visible
            Panel.SetZIndex(Me.txtOverlay, 1000) ''*** in den Vordergrund holen

            ' Loading runs on a pool thread. Daten_Laden_Ende sits in Finally, so the overlay and cursor are
            ' reset even if loading throws.
            Return Task.Factory.StartNew(Sub()
                                             Try
                                                 Daten_Laden()
                                             Catch ex As Exception
                                                 Log.Log_Exception(ex, GB.I(19602))
                                             Finally
                                                 Daten_Laden_Ende()
                                             End Try
                                         End Sub)
        End Function

        Private Sub Daten_Laden()
            ''** Daten holen
            Try
                Daten = Chat_DataAccess.GetAll_s
            Catch ex As Exception
                Log.Log_Exception(ex, GB.I(19460))
            End Try
        End Sub

#End Region

#Region "Ende"

        Public Sub Daten_Laden_Ende()

            Try
                Dim LoadCompletedMessageFunc As New LoadCompletedHandler(AddressOf Daten_Anzeigen)

                ' Daten_Laden_Ende runs on the pool thread, so UI changes must be queued onto the
                ' dispatcher rather than made here directly.
                Dim Ret As System.Windows.Threading.DispatcherOperation = Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Render, LoadCompletedMessageFunc)

            Catch ex As Exception
            End Try
        End Sub

        Private Sub Daten_Anzeigen()
            Mouse.OverrideCursor = Nothing
            Me.txtOverlay.Visibility = Visibility.Hidden
            Panel.SetZIndex(Me.txtOverlay, 0) ''*** nach hinten schieben
            Me.dtgChat.ItemsSource = Me.Daten
        End Sub

        ''' <summary>
        '''  ToolTipOpening="dtgChat_ToolTipOpening"Translation
        ''' </summary>
        Private Sub dtgChat_ToolTipOpening(sender As System.Object, e As System.Windows.Controls.ToolTipEventArgs)
            Try
                ' The sender is late-bound, so the grid's current selection, not the hovered row,
                ' decides which entry is translated.
                If sender.SelectedItem Is Nothing Then Exit Sub
                Dim S As clsChat = sender.SelectedItem
                ' An empty Translation marks an entry not yet translated, so each entry is
                ' translated at most once.
                If S.Translation = "" Then
                    S.Translation = Translation.Translation.GetTranslation(S.Text)
                End If
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region "Loading-Indicator"

        Private Delegate Sub LoadCompletedHandler()

#End Region

    End Class
End Namespace
