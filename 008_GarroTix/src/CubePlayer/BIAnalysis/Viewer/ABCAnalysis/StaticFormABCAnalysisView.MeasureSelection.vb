' Handles measure selection on the ABC analysis form. A ribbon button whose Tag holds a
' StaticABCAnalysisMeasure becomes the current measure, stored in the RMSelectedMeasure Tag and
' caption. The distribution is then reinitialised and the segment grid rebuilt for that measure.
' On activation, one-time preparation runs under a wait cursor and status message on the main
' form, guarded by mvarPrepare.
Imports C1FlexGrid = C1.Win.C1FlexGrid
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
    Partial Public Class StaticFormABCAnalysisView

        Inherits C1.Win.C1Ribbon.C1RibbonForm
#Region "Member Variables"
#End Region

        ''' <summary>
        ''' Grid and chart are reset independently by the two flags. Each block swallows its own
        ''' exceptions, so a failure in the grid reset still lets the chart reset run.
        ''' </summary>
        Private Sub ClearAxisControls(Optional ByVal MyClearGrid As Boolean = True, Optional ByVal MyClearGraph As Boolean = True)
            If MyClearGrid = True Then
                Try
                    'Clear Grids
                    Me.GridSegmentData.Tag = Nothing
                    GridHelperClass.ClearGrid(Me.GridSegmentData)
                    GridHelperClass.ClearGridStyles(Me.GridSegmentData)
                    Me.GridSegmentData.Styles.Highlight.Clear(C1FlexGrid.StyleElementFlags.All)
                    ' Once the styles are cleared, the empty area gets a fixed light blue back
                    ' colour again.
                    Me.GridSegmentData.Styles.EmptyArea.BackColor = System.Drawing.Color.FromArgb(255, 193, 219, 255)
                Catch ex As Exception

                End Try
            End If
            If MyClearGraph = True Then
                Try
                    'Clear Graph
                    Me.Graph2DSeriesX.ChartGroups(0).ChartData.SeriesList.Clear()
                    ' If the second chart group is absent, the exception is caught here, and the
                    ' header text and visibility below are left unchanged.
                    Me.Graph2DSeriesX.ChartGroups(1).ChartData.SeriesList.Clear()
                    Me.Graph2DSeriesX.Header.Text = ""
                    Me.Graph2DSeriesX.Header.Visible = False
                Catch ex As Exception

                End Try
            End If
        End Sub

        Private Sub OnSelectedMeasure(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            If MySender Is Nothing Then
            Else
                ' The exact type is compared, so a subclass of RibbonButton is ignored rather than
                ' accepted.
                If Not MySender.GetType Is GetType(C1.Win.C1Ribbon.RibbonButton) Then Exit Sub
                Dim loButton As C1.Win.C1Ribbon.RibbonButton = CType(MySender, C1.Win.C1Ribbon.RibbonButton)
                If loButton.Tag Is Nothing Then Exit Sub
                If Not loButton.Tag.GetType Is GetType(StaticABCAnalysisMeasure) Then Exit Sub

                ' When a measure is already selected, clicking a button with the same UniqueName
                ' does nothing, which avoids rebuilding the distribution and grid. With no prior
                ' measure, the selection always applies.
                If Not RMSelectedMeasure.Tag Is Nothing AndAlso RMSelectedMeasure.Tag.GetType Is GetType(StaticABCAnalysisMeasure) Then
                    If Not DirectCast(loButton.Tag, StaticABCAnalysisMeasure).UniqueName.Equals(DirectCast(RMSelectedMeasure.Tag, StaticABCAnalysisMeasure).UniqueName) Then
                        'Only if a different Measure than the one previously selected is selected
                        Me.RMSelectedMeasure.Tag = DirectCast(loButton.Tag, StaticABCAnalysisMeasure)
                        Me.RMSelectedMeasure.Text = DirectCast(loButton.Tag, StaticABCAnalysisMeasure).Caption

                        ' The distribution is reset before the segment grid is prepared for the
                        ' newly stored measure.
                        InitialiseDistribution(True)
                        Me.PrepareSegmentGrid(DirectCast(loButton.Tag, StaticABCAnalysisMeasure))
                    End If
                Else
                    Me.RMSelectedMeasure.Tag = DirectCast(loButton.Tag, StaticABCAnalysisMeasure)
                    Me.RMSelectedMeasure.Text = DirectCast(loButton.Tag, StaticABCAnalysisMeasure).Caption

                    InitialiseDistribution(True)
                    Me.PrepareSegmentGrid(DirectCast(loButton.Tag, StaticABCAnalysisMeasure))
                End If
            End If
        End Sub
        Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

            ' The flag is cleared before InitialiseControlState runs, so later activations of the
            ' form skip this preparation.
            If mvarPrepare = True Then

                FormMain.MainForm.Cursor = Cursors.WaitCursor
                FormMain.MainForm.SetPanelStatus("Preparing the ABC+ Analysis view, please wait...")
                mvarPrepare = False
                'Set the visual style of this form to the same visual style than the main form
                Me.VisualStyle = FormMain.MainForm.VisualStyle

                InitialiseControlState()
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
            End If

        End Sub
        Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        End Sub

    End Class

End Namespace
