' The run of the query view, its measure menu and axis label format, as FormRangeAnalysisViewStatic.Run.vb
' has them for a static report; here the ranges are Range objects and the cells ADOMD.NET or query cells.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Partial Public Class FormRangeAnalysisView

        ''' <summary>
        ''' Runs in three guarded stages. First it restyles the results grid and writes each range's
        ''' row count, then it rebuilds the axis grid and 2D graph from the first result row, and
        ''' last it fills the 3D bar chart from the selected ranges. Each stage has its own Try, so
        ''' a failure in one still lets the later ones run. The status and cursor are reset at the
        ''' end in every case.
        ''' </summary>
        Private Sub OnRBRun(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBRun.Click


            Me.Cursor = Cursors.WaitCursor

            Me.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00102_RA_VIEW)
            ' The tabs are hidden up front and shown again only when the chart stage adds data, so
            ' a run with no selected ranges leaves the tab strip hidden.
            Me.TabMain.HideTabs = True
            Me.TabMain.SelectedPageIndex = 0

            Try

                Me.PrepareRangeAnalysisGrid()
                Me.IsItFirstRun = False

                With Me.GridQueryResults
                    Dim myDataStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
                    If Not .Styles("DataStyle") Is Nothing Then myDataStyle = .Styles("DataStyle")

                    Dim myColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
                    If Not .Styles("TableColumnHeaderStyle") Is Nothing Then myColumnHeaderStyle = .Styles("TableColumnHeaderStyle")

                    .Redraw = False

                    If Not Me.RangeMeasure Is Nothing AndAlso Me.RangeMeasure.Ranges.Count > 0 Then

                        Dim myStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
                        Dim myRange As Range

                        ' Each range gets two styles. One is named after its style for data cells
                        ' and is right aligned; the other has the Col_ prefix for header cells and
                        ' is left aligned. Each follows the alignment of DataStyle or
                        ' TableColumnHeaderStyle when that style exists. RangeRows and Caption are
                        ' emptied before the restyling pass below, so the counts read afterwards
                        ' come only from this run.
                        For Each myRange In Me.RangeMeasure.Ranges
                            myRange.RangeRows.Clear()
                            myRange.Caption = ""

                            Dim myCellStyle As C1.Win.C1FlexGrid.CellStyle = .Styles.Add(myRange.Style.Name)
                            myCellStyle.Font = myRange.Style.Font
                            myCellStyle.BackColor = myRange.Style.BackColor
                            myCellStyle.ForeColor = myRange.Style.ForeColor
                            myCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                            myCellStyle.Format = Me.RangeMeasure.QueryMeasure.FormatString

                            If Not myDataStyle Is Nothing Then
                                myCellStyle.TextAlign = myDataStyle.TextAlign
                            End If

                            myStyle = .Styles.Add("Col_" & myRange.Style.Name)
                            myStyle.Font = myRange.Style.Font
                            myStyle.BackColor = myRange.Style.BackColor
                            myStyle.ForeColor = myRange.Style.ForeColor
                            myStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                            myStyle.Format = Me.RangeMeasure.QueryMeasure.FormatString

                            If Not myColumnHeaderStyle Is Nothing Then
                                myStyle.TextAlign = myColumnHeaderStyle.TextAlign
                            End If

                        Next myRange

                    End If

                    Dim myRow As Integer
                    Dim myCol As Integer

                    ' A cell is restyled only when its column holds a QueryMeasure with the same
                    ' MeasureName as the range measure, and its own UserData is a Double, an
                    ' ADOMD.NET cell or a query cell. All other cells keep their style.
                    For myRow = 0 To .Rows.Count - 1 ' This code finds the Measure that we are interested in including in the range rows...
                        For myCol = 0 To .Cols.Count - 1

                            If Not .GetUserData(myRow, myCol) Is Nothing AndAlso Not CType(.Cols(myCol), C1.Win.C1FlexGrid.RowCol).UserData Is Nothing AndAlso _
                                CType(.Cols(myCol), C1.Win.C1FlexGrid.RowCol).UserData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then

                                If CType(CType(.Cols(myCol), C1.Win.C1FlexGrid.RowCol).UserData, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureName.Equals(Me.RangeMeasure.QueryMeasure.MeasureName) Then

                                    Select Case True

                                        ' A Double value and both cell types get the same
                                        ' treatment: DataStyle as the base when it exists, then
                                        ' SetStyle applies the range look for the current
                                        ' CalculationMode.
                                        Case .GetUserData(myRow, myCol).GetType() Is GetType(Double)

                                            If Not myDataStyle Is Nothing Then
                                                .SetCellStyle(myRow, myCol, myDataStyle)
                                            End If

                                            Me.RangeMeasure.SetStyle(Me.GridQueryResults, myRow, myCol, .GetUserData(myRow, myCol), Me.CalculationMode)


                                        Case .GetUserData(myRow, myCol).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell), _
                                             .GetUserData(myRow, myCol).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)

                                            If Not myDataStyle Is Nothing Then
                                                .SetCellStyle(myRow, myCol, myDataStyle)
                                            End If

                                            Me.RangeMeasure.SetStyle(Me.GridQueryResults, myRow, myCol, .GetUserData(myRow, myCol), Me.CalculationMode)
                                    End Select
                                End If
                            End If
                        Next myCol
                    Next myRow

                    ' Merging is allowed only in fixed cells, and column 0 is the one column set
                    ' to merge, so repeated row labels there join while data cells stay apart.
                    ' Nothing changes when column 0 is hidden.
                    If .Cols.Count > 0 AndAlso CType(.Cols(0), C1.Win.C1FlexGrid.RowCol).Visible Then
                        .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
                        CType(.Cols(0), C1.Win.C1FlexGrid.RowCol).AllowMerging = True
                    End If

                    Dim myColumn As Integer
                    For myColumn = 0 To .Cols.Count - 1
                        .AutoSizeCol(myColumn)
                    Next myColumn

                    .Redraw = True

                End With

                With Me.GridRange
                    If Not .Rows Is Nothing AndAlso .Rows.Count > 1 Then
                        .Redraw = False

                        Dim myIndex As Integer
                        Dim myRange As Range

                        ' Row 0 is the header, so counting starts at 1. GetType Is requires an
                        ' exact Range, so rows holding a subtype are skipped.
                        For myIndex = 1 To .Rows.Count - 1

                            If Not CType(.Rows(myIndex), C1.Win.C1FlexGrid.RowCol).UserData Is Nothing AndAlso _
                                   CType(.Rows(myIndex), C1.Win.C1FlexGrid.RowCol).UserData.GetType Is GetType(Range) Then

                                myRange = CType(CType(.Rows(myIndex), C1.Win.C1FlexGrid.RowCol).UserData, Range)
                                ' Column 4 shows the range's row count after restyling; for
                                ' example, a Range whose RangeRows holds 7 entries shows "7".
                                .Item(myIndex, 4) = myRange.RangeRows.Count.ToString()

                            End If
                        Next myIndex

                        .Redraw = True
                    End If
                End With

            Catch ex As Exception
                ' Both grids are drawn again and the error is shown; the stages below still run.
                Me.GridQueryResults.Redraw = True
                Me.GridRange.Redraw = True
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Try

                Call Me.ClearAxisControls(True, True)
                Dim myFirstRange As Range = Nothing

                With Me.GridQueryResults
                    If Not .Rows Is Nothing AndAlso .Rows.Count > 1 Then

                        ' The axis views are built from the first non-fixed row of the results.
                        ' This happens only when that row carries a Range with rows, and the
                        ' row's column 0 text is used as the caption.
                        If Not CType(.Rows(.Rows.Fixed), C1.Win.C1FlexGrid.RowCol).UserData Is Nothing AndAlso _
                               CType(.Rows(.Rows.Fixed), C1.Win.C1FlexGrid.RowCol).UserData.GetType Is GetType(Range) Then
                            myFirstRange = CType(CType(.Rows(.Rows.Fixed), C1.Win.C1FlexGrid.RowCol).UserData, Range)

                        End If

                    End If
                End With

                ' Both views get the same range and caption, the grid first and then the graph; a
                ' first range with no rows leaves them cleared.
                If Not myFirstRange Is Nothing AndAlso myFirstRange.RangeRows.Count > 0 Then
                    Call Me.PrepareAxisXGrid(myFirstRange, CType(Me.GridQueryResults(Me.GridQueryResults.Rows.Fixed, 0), String))
                    Call Me.PrepareAxisXGraph(myFirstRange, CType(Me.GridQueryResults(Me.GridQueryResults.Rows.Fixed, 0), String))

                End If

            Catch ex As Exception

            End Try

            Try

                Dim mySeriesAdded As Boolean = False

                With Me.ChartControl3D
                    .Repaint = False

                    With .ChartGroups.Group0.Bar
                        ' The bar formats and colors are reset and the data set shrinks to one
                        ' zero cell, so a run with no selected ranges replaces the previous bars
                        ' instead of keeping them.
                        .Colors.Clear()
                        .RowFormat = 0
                        .ColumnFormat = 0

                    End With

                    Dim myDataSetGrid As C1.Win.C1Chart3D.Chart3DDataSetGrid = CType(.ChartGroups.Group0.ChartData.Set, C1.Win.C1Chart3D.Chart3DDataSetGrid)
                    myDataSetGrid.RowCount = 1
                    myDataSetGrid.ColumnCount = 1
                    myDataSetGrid.RowOrigin = 0
                    myDataSetGrid.ColumnOrigin = 0
                    myDataSetGrid.RowDelta = 1
                    myDataSetGrid.ColumnDelta = 1

                    myDataSetGrid(0, 0) = 0

                    Dim myColCount As Integer = 0
                    Dim myRowCount As Integer = -1
                    Dim myRowIndex As Integer = 0

                    If Not Me.RangeMeasure Is Nothing AndAlso Me.RangeMeasure.Ranges.Count > 0 Then

                        ' Only ranges that are both selected and hold rows count. For example,
                        ' with three ranges of which two are selected and one of those two is
                        ' empty, myColCount is 1.
                        For Each myRange As Range In Me.RangeMeasure.Ranges
                            If myRange.IsSelected AndAlso myRange.RangeRows.Count > 0 Then
                                myColCount += 1
                            End If
                        Next myRange

                        If myColCount > 0 Then

                            mySeriesAdded = True

                            Dim myUniqueMeasure As RangeMeasure
                            Dim myRange As Range

                            myDataSetGrid.RowCount = Me.RangeMeasures.Count
                            myDataSetGrid.ColumnCount = myColCount

                            ' Starting at the opposite extremes lets the first value set both
                            ' bounds.
                            Dim myMaxValue As Double = Double.MinValue
                            Dim myMinValue As Double = Double.MaxValue

                            Dim myValue As Double = 0
                            myRowIndex = 0

                            For Each myRange In Me.RangeMeasure.Ranges
                                If myRange.IsSelected AndAlso myRange.RangeRows.Count > 0 Then
                                    ' myRowCount restarts at RangeMeasures.Count for each counted
                                    ' range and counts down. With 3 measures, the first is written
                                    ' at index 2, the second at 1 and the third at 0. myRowIndex
                                    ' moves on once per counted range.
                                    myRowCount = myDataSetGrid.RowCount

                                    For Each myUniqueMeasure In Me.RangeMeasures
                                        myRowCount -= 1
                                        myValue = myRange.GetMeasureValue(myUniqueMeasure.UniqueName)

                                        myDataSetGrid(myRowIndex, myRowCount) = myValue

                                        ' Each bar takes its range's style back color, so the
                                        ' chart colors match the range styles.
                                        .ChartGroups.Group0.Bar.SetBarColor(myRowIndex, myRowCount, myRange.Style.BackColor)

                                        myMaxValue = Math.Max(myMaxValue, myValue) ' Gets the Maximum of the Axis Y value for all series
                                        myMinValue = Math.Min(myMinValue, myValue) ' Gets the Minimum of the Axis Y value for all series

                                    Next myUniqueMeasure

                                    myRowIndex += 1
                                End If
                            Next myRange


                            With .ChartArea.AxisZ
                                .AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                                .AnnoFormat = C1.Win.C1Chart3D.FormatEnum.NoFormat
                                .AnnoRotated = True
                                .AutoMajor = True
                                .AutoMinor = True
                                .AutoMin = True
                                .AutoMax = False

                                ' The axis starts at 0 unless some value is negative. For example,
                                ' values from -40 to 900 give Min -40 and Max 900, and the
                                ' annotation format is chosen from that pair.
                                If myMinValue < 0 Then
                                    .Min = myMinValue
                                Else
                                    .Min = 0
                                End If

                                .Max = myMaxValue
                                .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)

                                .MajorGrid.Style.Thickness = 1

                            End With

                        End If
                    End If

                    If mySeriesAdded Then
                        Me.TabMain.HideTabs = False
                        Me.TabMain.SelectedPageIndex = 0
                    End If

                    .Repaint = True

                End With

            Catch ex As Exception

            End Try

            Me.SetPanelStatus("")
            Me.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' Picks a display format from the larger magnitude of the two bounds. That magnitude is
        ''' Max when both bounds are non-negative, and the negated Min when both are negative or
        ''' when the negative Min is the larger in size. Select Case on a True variable takes the
        ''' first Case whose condition holds. For example, Max 2500 and Min -300 give 2500 and the
        ''' thousands format; Max -5 and Min -2000 give 2000 and the same format.
        ''' </summary>
        Public Function ReturnFormatStringOptimised(ByVal Max As Double, ByVal Min As Double) As String
            Dim myMax As Double = Max

            If Max >= 0 AndAlso Min >= 0 Then
                myMax = Max
            ElseIf Min < 0 AndAlso Max < 0 Then
                myMax = Min * -1
            ElseIf Min < 0 AndAlso Max >= 0 AndAlso (Min * -1 > Max) Then
                myMax = Min * -1
            End If

            Dim IsNumeric As Boolean = True

            Select Case IsNumeric

                Case myMax > 0 AndAlso myMax < 1000
                    Return "#,#0.00"
                Case myMax >= 1000 AndAlso myMax < 1000000
                    ' In .NET custom formats, each comma right before the decimal point divides
                    ' the value by 1000, so 2500 shows as 2.50 K and 3000000 as 3.00 M.
                    Return "#,#0,.00 K"
                Case myMax >= 1000000
                    Return "#,#0,,.00 M"
                ' A magnitude of 0 or below, such as when both bounds are 0, falls through to the
                ' standard numeric format "n".
                Case Else
                    Return "n"
            End Select

        End Function

        ''' <summary>
        ''' Handles a ribbon button whose Tag is a RangeMeasure. Choosing the measure already shown,
        ''' matched by UniqueName, does nothing. Otherwise, or when no measure has been chosen yet,
        ''' the button's measure becomes RMSelectedMeasure's Tag and caption. The range controls are
        ''' then set up, through InitialiseRangeAnalysis(False) when there are no
        ''' DescriptiveStatistics yet and through InitialiseRangeControls otherwise. The range grid
        ''' is then filled.
        ''' </summary>
        Private Sub OnSelectedMeasure(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

            If MySender Is Nothing Then Exit Sub
            ' GetType Is needs an exact RibbonButton, so a sender of a derived type is ignored.
            If Not MySender.GetType Is GetType(C1.Win.C1Ribbon.RibbonButton) Then Exit Sub

            Dim myRibbonButton As C1.Win.C1Ribbon.RibbonButton = CType(MySender, C1.Win.C1Ribbon.RibbonButton)

            If myRibbonButton.Tag Is Nothing Then Exit Sub
            If Not myRibbonButton.Tag.GetType Is GetType(RangeMeasure) Then Exit Sub

            If Not Me.RMSelectedMeasure.Tag Is Nothing AndAlso _
                    Me.RMSelectedMeasure.Tag.GetType Is GetType(RangeMeasure) Then
                If Not CType(myRibbonButton.Tag, RangeMeasure).UniqueName.Equals(CType(Me.RMSelectedMeasure.Tag, RangeMeasure).UniqueName) Then
                    Me.RMSelectedMeasure.Tag = CType(myRibbonButton.Tag, RangeMeasure)
                    Me.RMSelectedMeasure.Text = CType(myRibbonButton.Tag, RangeMeasure).Caption

                    If Not Me.RangeMeasure Is Nothing Then

                        If Me.RangeMeasure.DescriptiveStatistics Is Nothing Then
                            Me.InitialiseRangeAnalysis(False)
                        Else
                            Me.InitialiseRangeControls(Me.RangeMeasure)

                        End If

                        ' With no ranges, the automatic split runs with Nothing as sender;
                        ' otherwise the grid is rebuilt from the existing ranges.
                        If Me.RangeMeasure.Ranges.Count <= 0 Then
                            Call Me.OnRBAutoRange(Nothing, System.EventArgs.Empty)
                        Else
                            Call Me.PrepareRangeGrid()
                        End If
                    End If

                End If

            Else

                Me.RMSelectedMeasure.Tag = CType(myRibbonButton.Tag, RangeMeasure)
                Me.RMSelectedMeasure.Text = CType(myRibbonButton.Tag, RangeMeasure).Caption
                If Not Me.RangeMeasure Is Nothing Then

                    If Me.RangeMeasure.DescriptiveStatistics Is Nothing Then
                        Me.InitialiseRangeAnalysis(False)
                    Else
                        Me.InitialiseRangeControls(Me.RangeMeasure)

                    End If

                    If Me.RangeMeasure.Ranges.Count <= 0 Then
                        Call Me.OnRBAutoRange(Nothing, System.EventArgs.Empty)
                    Else
                        Call Me.PrepareRangeGrid()
                    End If
                End If
            End If

        End Sub

    End Class
End Namespace
