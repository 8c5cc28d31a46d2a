' Fills the 3D distribution chart from the current measure's two-dimensional array and shows a
' tooltip for the point under the mouse. It also switches the range-analysis 2D chart between bar,
' line and area, exports the result grids to an Excel workbook, and sets the status-bar and ribbon
' texts. PrepareGraph3D reads QueryTableResult and DistributionMeasure, so both must be set before
' it runs. The 3D mouse handler maps a chart point back to a cell of GridQueryResults and then
' into DistributionMeasure, so the chart, the grid and the measure must share one layout. The
' export and the chart-type switch rely on form state: LastExcelLocationToSave, SetPanelStatus and
' PrepareRangeAnalysisGraph.
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1Ribbon
Imports GarroTix.Common
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext


Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Public Class FormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' The 3D tooltip handler reads this grid's cell user data: an ADOMD Cell in the plain value
    ''' modes, or a QueryTableCell in percent mode. The Excel export writes this grid as its first
    ''' sheet.
    ''' </summary>
    Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid

#Region " PreparGraph [3D] "

    ''' <summary>
    ''' Repaint is off while axes, labels and data are set, and is turned back on after the
    ''' grid is filled, or when filling it fails.
    ''' </summary>
    Private Sub PrepareGraph3D()
        Try
            With ChartControl3D
                .Repaint = False

                .ChartArea.AxisX.Visible = True
                .ChartArea.AxisY.Visible = True

                .ChartArea.AxisX.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                .ChartArea.AxisY.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                .ChartArea.AxisY.AnnoRotated = True

                ' Each axis title joins the captions of the non-measure hierarchies with "|". For
                ' example, row hierarchies Year, Measures and Region give the X title
                ' "Year|Region". The title is empty when the list is missing or holds only
                ' measures.
                Dim RowsLabelContent As String = ""
                Dim ColumnsLabelContent As String = ""
                If QueryTableResult.CPRowQueryHierarchies IsNot Nothing AndAlso QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                    For i As Int32 = 0 To QueryTableResult.CPRowQueryHierarchies.Count - 1
                        If QueryTableResult.CPRowQueryHierarchies(i).IsMeasureHierarchy = False Then
                            If RowsLabelContent <> "" Then RowsLabelContent += "|"
                            RowsLabelContent += QueryTableResult.CPRowQueryHierarchies(i).Caption
                        End If
                    Next
                End If

                If QueryTableResult.CPColumnQueryHierarchies IsNot Nothing AndAlso QueryTableResult.CPColumnQueryHierarchies.Count > 0 Then
                    For i As Int32 = 0 To QueryTableResult.CPColumnQueryHierarchies.Count - 1
                        If QueryTableResult.CPColumnQueryHierarchies(i).IsMeasureHierarchy = False Then
                            If ColumnsLabelContent <> "" Then ColumnsLabelContent += "|"
                            ColumnsLabelContent += QueryTableResult.CPColumnQueryHierarchies(i).Caption
                        End If
                    Next
                End If

                .ChartArea.AxisX.Title = RowsLabelContent
                .ChartArea.AxisY.Title = ColumnsLabelContent

                With .ChartArea.AxisZ
                    .AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                    .Title = DistributionMeasure.Caption
                    ' The Z axis maximum is fixed at the measure's statistical Max rather than
                    ' left to automatic scaling.
                    .Max = DistributionMeasure.DescriptiveStatistics.Max
                End With

                'Puts the header text
                With .Header
                    .Text = "Distribution Graph : " & DistributionMeasure.Caption
                End With

                With .ChartGroups.Group0
                    .Elevation.MeshTopColor = Color.Gainsboro
                    .Elevation.IsShaded = True
                    .Elevation.IsMeshed = True
                    .Elevation.Transparency = 200
                End With

                With .ChartGroups.Group0.Bar
                    .Colors.Clear()

                    .RowFormat = BarFormatEnum.WholeSeries
                    .ColumnFormat = BarFormatEnum.WholeSeries
                End With

                ' The cast assumes that group 0 holds a grid data set. Any other kind of set
                ' throws, and the Catch below restores repaint and shows the message.
                Dim MySet As Chart3DDataSetGrid = CType(.ChartGroups.Group0.ChartData.Set, Chart3DDataSetGrid)

                ' The data grid is sized from the bounds of the measure's two-dimensional array: the
                ' set is indexed (column, row), so its columns come from dimension 0 and its rows
                ' from dimension 1.
                MySet.RowCount = DistributionMeasure.Array.GetUpperBound(1) - DistributionMeasure.Array.GetLowerBound(1) + 1
                MySet.ColumnCount = DistributionMeasure.Array.GetUpperBound(0) - DistributionMeasure.Array.GetLowerBound(0) + 1

                MySet.RowOrigin = 0
                MySet.ColumnOrigin = 0
                MySet.RowDelta = 1
                MySet.ColumnDelta = 1

                ' The loops walk dimension 0 and then dimension 1, and subtract one from each
                ' index. An array with lower bounds of 1 therefore lands at set position (0,0):
                ' Array(1,1) goes to MySet(0,0) and Array(3,2) goes to MySet(2,1).
                For iRow As Int32 = DistributionMeasure.Array.GetLowerBound(0) To DistributionMeasure.Array.GetUpperBound(0)
                    For iColumn As Int32 = DistributionMeasure.Array.GetLowerBound(1) To DistributionMeasure.Array.GetUpperBound(1)
                        MySet(iRow - 1, iColumn - 1) = CDbl(DistributionMeasure.Array.GetValue(iRow, iColumn))
                    Next
                Next
                ' Repaint is reached only when every element has converted through CDbl. An
                ' element that cannot be converted jumps to the Catch.
                .Repaint = True
            End With
        Catch ex As Exception
            ChartControl3D.Repaint = True
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Only the chart labels are removed; the data and axis settings stay, and any failure is
    ''' ignored.
    ''' </summary>
    Private Sub ClearGraph3D()
        Try
            With ChartControl3D
                .ChartLabels.LabelsCollection.Clear()
            End With
        Catch ex As Exception
        End Try
    End Sub


#End Region

    Private Sub ChartControl3D_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseMove
        ' When tooltips are switched off in the main form, the text is cleared and no hit test is
        ' made.
        If FormMain.MainForm.ShowToolTip = False Then
            mvarChart3DTooltips.ToolTipText = ""
            Exit Sub
        End If

        Dim bFound As Boolean = False
        Dim MyToolTip As String = ""
        Dim MyIndexX As Int32 = -1
        Dim MyIndexY As Int32 = -1

        Dim iRecordIndex As Int32 = 0
        Dim iColumnIndex As Int32 = 0

        Try
            With ChartControl3D
                ' CoordToDataIndex writes the X and Y indices of the data point under the pointer
                ' into the two ByRef variables. A negative index means no point was hit.
                .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, MyIndexX, MyIndexY)

                ' When the pointer is off the data, the grid lookup is skipped and bFound stays
                ' False, so the tooltip is cleared below.
                If MyIndexX < 0 OrElse MyIndexY < 0 Then GoTo ContinueTest

                ' Chart indices are shifted by the grid's fixed rows and columns to reach the grid
                ' cell. For example, with FixedRowCount 1, FixedColumnCount 1 and point (2,0),
                ' grid cell (3,1) is read. A display mode not listed here leaves bFound False.
                Select Case QueryTableResult.DisplayMode
                    Case DisplayModeEnum.DisplayValues, DisplayModeEnum.DisplayValuesPercentInRowHierarchy, DisplayModeEnum.DisplayValuesPercentInColumnHierarchy
                        iRecordIndex += QueryTableResult.FixedRowCount
                        iColumnIndex += QueryTableResult.FixedColumnCount
                        iRecordIndex += MyIndexX
                        iColumnIndex += MyIndexY
                        With GridQueryResults
                            Dim MyObject As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                            Dim MyMeasure As QueryMeasure = Nothing
                            If .GetUserData(iRecordIndex, iColumnIndex) IsNot Nothing Then
                                ' GetType Is demands the exact type, so user data of a derived
                                ' type is not accepted.
                                If (.GetUserData(iRecordIndex, iColumnIndex)).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                    MyObject = CType(.GetUserData(iRecordIndex, iColumnIndex), Microsoft.AnalysisServices.AdomdClient.Cell)
                                End If
                            End If

                            If MyObject IsNot Nothing AndAlso MyObject.Value IsNot Nothing Then
                                bFound = True
                            End If
                        End With
                    Case DisplayModeEnum.DisplayPercentValues

                        iRecordIndex += QueryTableResult.FixedRowCount
                        iColumnIndex += QueryTableResult.FixedColumnCount
                        iRecordIndex += MyIndexX
                        iColumnIndex += MyIndexY
                        With GridQueryResults
                            Dim MyObject As QueryTableCell = Nothing
                            Dim MyMeasure As QueryMeasure = Nothing
                            If .GetUserData(iRecordIndex, iColumnIndex) IsNot Nothing Then
                                If (.GetUserData(iRecordIndex, iColumnIndex)).GetType Is GetType(QueryTableCell) Then
                                    MyObject = CType(.GetUserData(iRecordIndex, iColumnIndex), QueryTableCell)
                                End If
                            End If

                            If MyObject IsNot Nothing AndAlso MyObject.ValueOriginal IsNot Nothing Then
                                bFound = True
                            End If
                        End With
                End Select
ContinueTest:
            End With
            ' The tooltip is also blanked when there is no measure or the measure has no cells.
            If bFound = False OrElse DistributionMeasure Is Nothing OrElse DistributionMeasure.Cells <= 0 Then
                mvarChart3DTooltips.ToolTipText = ""
                Exit Sub
            End If


            ' The grid coordinates, fixed-row and fixed-column offsets included, index
            ' DistributionMeasure directly.
            Dim MyCell As DistributionCell = DistributionMeasure(iRecordIndex, iColumnIndex)
            ' Exit Try leaves MyToolTip empty, so the final assignment below clears the tooltip.
            If MyCell Is Nothing Then Exit Try

            MyToolTip = MyToolTip & "Range       : " & MyCell.Range.Caption & vbCrLf
            MyToolTip = MyToolTip & "Caption       : " & MyCell.Caption & vbCrLf
            MyToolTip = MyToolTip & "Value          : " & MyCell.FormattedValue & vbCrLf
            ' The percentage is taken against the measure's overall Sum from its descriptive
            ' statistics.
            MyToolTip = MyToolTip & "Percentage  : " & MyCell.FormattedPercentage(DistributionMeasure.DescriptiveStatistics.Sum) & vbCrLf
            MyToolTip = MyToolTip & "Percentage (series)  : " & MyCell.FormmatedPercentInSeries
        Catch ex As Exception
        End Try
        ' The tooltip is assigned only when its text changes. After a swallowed exception,
        ' whatever text was built so far is shown.
        If MyToolTip <> mvarChart3DTooltips.ToolTipText Then mvarChart3DTooltips.ToolTipText = MyToolTip
    End Sub

    ''' <summary>
    ''' The three toggle buttons act as one choice of chart type for the range-analysis graph.
    ''' </summary>
    Private Sub RBChartBarX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RTBGraph2DBarX.Click, RTBGraph2DLineX.Click, RTBGraph2DAreaX.Click

        Dim NewChartType As Chart2DTypeEnum
        NewChartType = Graph2DRangeAnalysis.ChartGroups(0).ChartType
        Dim MyRTB As RibbonToggleButton
        ' If the click unpressed the only pressed button, that button is pressed again so that one
        ' type stays selected. A sender that is not a toggle button falls back to Bar.
        If (RTBGraph2DBarX.Pressed = False AndAlso RTBGraph2DLineX.Pressed = False AndAlso RTBGraph2DAreaX.Pressed = False) = True Then
            If sender.GetType Is GetType(C1.Win.C1Ribbon.RibbonToggleButton) Then
                MyRTB = CType(sender, RibbonToggleButton)
                MyRTB.Pressed = True
            Else
                RTBGraph2DBarX.Pressed = True
            End If
        End If

        ' The first pressed button wins, in the order Bar, Line, Area. Line maps to XYPlot, and
        ' the current type is kept if none is pressed.
        Select Case True
            Case RTBGraph2DBarX.Pressed : NewChartType = Chart2DTypeEnum.Bar
            Case RTBGraph2DLineX.Pressed : NewChartType = Chart2DTypeEnum.XYPlot
            Case RTBGraph2DAreaX.Pressed : NewChartType = Chart2DTypeEnum.Area
        End Select


        ' The graph is rebuilt only when the type actually changes. The series of groups 0 and 1
        ' are cleared and the header is hidden. Errors there are ignored, and
        ' PrepareRangeAnalysisGraph is still called.
        If Graph2DRangeAnalysis.ChartGroups(0).ChartType <> NewChartType Then
            Try
                Graph2DRangeAnalysis.ChartGroups(0).ChartData.SeriesList.Clear()
                Graph2DRangeAnalysis.ChartGroups(1).ChartData.SeriesList.Clear()

                Graph2DRangeAnalysis.Header.Text = ""
                Graph2DRangeAnalysis.Header.Visible = False
                Graph2DRangeAnalysis.ChartGroups(0).ChartType = NewChartType
                Graph2DRangeAnalysis.ChartGroups(0).Stacked = False

            Catch ex As Exception
            End Try

            PrepareRangeAnalysisGraph()
        End If
        Exit Sub
    End Sub


#Region " Export to Excel "

    Private Sub OnRBExportExcel(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBExportExcel.Click
        Dim MySaveFileObject As QueryContextExcelBook
        Dim FileLocation As String = ""
        Dim sModelName As String = ""
        Dim bOpenExcelAfterExport As Boolean
        Try
            ' An empty result grid exports nothing and shows no dialog.
            If GridQueryResults.Rows.Count <= 0 Then Exit Sub

            sModelName = "Distibution Analysis - " & DistributionMeasure.Caption

            Dim MyFileDialog As GarroTix.CubePlayer.Viewer.DialogFileLocation = New GarroTix.CubePlayer.Viewer.DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, Nothing)
            MyFileDialog.AllowReplacing = True
            If sModelName <> "" Then MyFileDialog.txtItemName.Text = sModelName
            ' The dialog opens at the last saved location, and that location is updated only when
            ' the dialog is confirmed.
            MyFileDialog.Location = LastExcelLocationToSave
            MyFileDialog.ShowDialog(Me)
            If MyFileDialog.DialogOk = True Then
                FileLocation = MyFileDialog.ItemFile
                bOpenExcelAfterExport = MyFileDialog.OpenDocument
                LastExcelLocationToSave = MyFileDialog.ItemLocation
            End If
            ' The dialog is released whether or not it was confirmed. On cancel FileLocation stays
            ' empty and the export stops here.
            Me.RemoveOwnedForm(MyFileDialog)
            MyFileDialog.Dispose()
            If FileLocation = "" Then Exit Sub

            Me.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)

            MySaveFileObject = New QueryContextExcelBook
            ' The query grid is always the first sheet. The range sheet is added only when
            ' GridRangeAnalysis has rows.
            MySaveFileObject.SaveSheet(GridQueryResults, "Distibution Analysis", False, Nothing)

            With GridRangeAnalysis
                If .Rows IsNot Nothing AndAlso .Rows.Count > 0 Then
                    MySaveFileObject.SaveSheetForDistibutionAnalysis(GridRangeAnalysis, "Selected Ranges")
                End If
            End With

            MySaveFileObject.Save(FileLocation)
            If bOpenExcelAfterExport Then
                ' Process.Start with a file path opens the saved workbook in the application
                ' associated with its file type.
                Process.Start(FileLocation)
            End If

        Catch ex As Exception
            ' On failure the status is cleared before the message box appears. The line after End
            ' Try clears it again on both paths.
            Me.SetPanelStatus()
            MessageBox.Show("Error during export" & vbNewLine & vbNewLine & _
                            ex.Message, _
                            "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.SetPanelStatus()
    End Sub

#End Region


#Region " Private Procedure "

    ''' <summary>
    ''' The progress bar only marks busy: 0 with no text and 50 with any text. Refresh repaints the
    ''' status bar at once, so the text appears before the caller's work on the same thread goes on.
    ''' </summary>
    Friend Sub SetPanelStatus(Optional ByVal MyText As String = "")
        Me.SBPanelStatus.Text = MyText

        If SBPanelStatus.Text = "" Then
            Me.SBPanelProgressBar.Value = 0
        Else
            Me.SBPanelProgressBar.Value = 50
        End If
        Me.CPStatusbar.Refresh()
    End Sub

    ''' <summary>
    ''' Replace strips every period from some resource texts before they are shown as group and tab
    ''' titles. Errors are swallowed, so a failing assignment leaves all later captions unchanged.
    ''' </summary>
    Private Sub ResetLocalization()
        Try
            RibbonTab1.Text = My.Resources.CubePlayerLocalization.ELEMENT_HOME
            RibbonGroup1.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_SELECT, ".", "")
            RMSelectedMeasure.Text = "Measure"
            RBCheckAll.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            RBUncheckAll.Text = My.Resources.CubePlayerLocalization.Z00038_UNCHECK_ALL
            RGOptions.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")
            RBRun.Text = Replace(My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN, ".", "")

            RGLowArea.Text = My.Resources.CubePlayerLocalization.Z00038_LOW_AREA
            RLLowSegments.Text = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS
            RibbonLabel6.Text = My.Resources.CubePlayerLocalization.Z00038_END_COLOR
            RGHighArea.Text = My.Resources.CubePlayerLocalization.Z00038_HIGH_AREA
            RLHASegments.Text = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS
            RLHAColor.Text = My.Resources.CubePlayerLocalization.Z00038_END_COLOR
            RGReferencePoint.Text = My.Resources.CubePlayerLocalization.Z00038_REFERENCE_POINT
            RLParameters.Text = My.Resources.CubePlayerLocalization.Z00038_PARAMETER
            RGExport.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_EXPORT


            CydalioCaptionBar3.Caption = My.Resources.CubePlayerLocalization.Z00038_RANGE_DATA
            CydalioCaptionBar2.Caption = My.Resources.CubePlayerLocalization.ELEMENT_SETTINGS
            SuperTabPage5.Title = My.Resources.CubePlayerLocalization.Z00038_RANGE_GRAPH
            GBAvailableStyles.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
            SuperTabPage4.Title = My.Resources.CubePlayerLocalization.Z00038_GRAPH_3D
            CydalioCaptionBar1.Caption = My.Resources.CubePlayerLocalization.Z00038_GRAPH
            RGRangeGraph.Text = My.Resources.CubePlayerLocalization.Z00038_RANGE_GRAPH
            RTBGraph2DBarX.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_BAR
            RTBGraph2DLineX.Text = My.Resources.CubePlayerLocalization.Z00038_PLOT_LINE
            RTBGraph2DAreaX.Text = My.Resources.CubePlayerLocalization.Z00038_AREA
            ' CydalioCaptionBar1, CydalioCaptionBar2 and RGOptions are also set higher up. The
            ' later assignment here is the one that is shown.
            CydalioCaptionBar1.Caption = My.Resources.CubePlayerLocalization.Z00038_GRAPH
            SuperTabPage1.Title = My.Resources.CubePlayerLocalization.Z00038_RANGE
            CydalioCaptionBar2.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
            RGOptions.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")
            SuperTabPage2.Title = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")
            SuperTabPage3.Title = My.Resources.CubePlayerLocalization.Z00035_TABLE
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
End Namespace
