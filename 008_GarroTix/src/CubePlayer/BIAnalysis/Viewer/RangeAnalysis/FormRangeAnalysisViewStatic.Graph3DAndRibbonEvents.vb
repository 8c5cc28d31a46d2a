' Handles user interaction on the range analysis form. Users can edit a selected range's bounds,
' name and style from the range grid, and can sort the results grid by a measure column or drill
' into a range's rows. The handlers also lay out and hit-test the 3D chart for clicks and
' tooltips, and re-run the analysis when a ribbon segment-count or balance-value toggle changes.
' Grid clicks and chart clicks end the same way: ClearAxisControls, then PrepareAxisXGrid and
' PrepareAxisXGraph for the chosen range. Shared state includes RangeRowsStatic with its
' LastSortedCol, mvarSortMode, RangeMeasureStatic and RangeMeasuresStatic.
Imports GarroTix.CP3.Expressions
Imports GarroTix.CubePlayer.BIAnalysis.Definitions
Imports GarroTix.CubePlayer.Connector

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
	Partial Public Class FormRangeAnalysisViewStatic
		Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Range setup"

#Region "Apply selected range Name and font setting"
		''' <summary>
		''' Writes the editor controls back into the RangeStatic held as UserData of the range
		''' grid's current row. Rows whose UserData is missing or of another type are ignored.
		''' </summary>
		Private Sub OnButtonApplyRange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonApplyRange.Click
			Try
				If GridRange.Rows(GridRange.Row).UserData Is Nothing OrElse GridRange.Rows(GridRange.Row).UserData.GetType IsNot GetType(RangeStatic) Then Exit Sub

				' Bounds are compared as Double, so equal values pass. For example, minimum 10 and
				' maximum 5 shows the message and stops, while 5 and 5 is accepted.
				If CDbl(C1MaximumValue.Value) < CDbl(C1MinimumValue.Value) Then
					Dim mvarMessage As String = ""
					mvarMessage = "In the selected range " & vbCrLf
					mvarMessage &= "Maximum value is less then mimimum value." & vbCrLf
					mvarMessage &= "Please enter correct values (Maximum>Minimum)"
					MessageBox.Show(Me, mvarMessage, "Range Violation", MessageBoxButtons.OK, MessageBoxIcon.Information)
					Exit Sub
				End If
				Dim Range As RangeStatic

				Range = CType(GridRange.Rows(GridRange.Row).UserData, RangeStatic)

				Range.Name = txtGroupName.Text.Trim

				Dim intCount As Integer

				' The style comes from the preview textboxes. The fore color is read from a
				' textbox's BackColor because the fore-color picker stores its choice there as a
				' swatch.
				Range.Style.Font = TextBoxMinimumFontHeader.Font
				Range.Style.BackColor = TextBoxMinimumBackColorHeader.BackColor
				Range.Style.ForeColor = TextBoxMinimumForeColorHeader.BackColor

				Range.LowValue = Me.C1MinimumValue.Value
				Range.HighValue = Me.C1MaximumValue.Value

				With GridRange
					' Redraw is off while cells are written and every column is autosized. The
					' Catch sets it back to True so an exception does not leave the grid frozen.
					.Redraw = False
					' Grid columns are mapped as 1 for the low value, 3 for the high value and 2
					' for the selected flag.
					.Item(GridRange.Row, 1) = Range.LowValue
					.Item(GridRange.Row, 3) = Range.HighValue
					.Item(GridRange.Row, 2) = Range.IsSelected

					For intCount = 0 To .Cols.Count - 1
						.AutoSizeCol(intCount)
					Next
					.Redraw = True
				End With

				' The loop reuses the Range variable and gives every range of RangeMeasureStatic
				' the same trimmed name, not only the edited one.
				For Each Range In RangeMeasureStatic.RangesStatic
					Range.Name = txtGroupName.Text.Trim
				Next Range
			Catch ex As Exception
				GridRange.Redraw = True
				MessageBox.Show(Me, ex.Message, "Apply Range", MessageBoxButtons.OK, MessageBoxIcon.Warning)

			End Try
		End Sub
#End Region

#Region "Range Font Dialog"
		''' <summary>
		''' Seeds the font dialog with the current preview font. Any result other than Cancel is
		''' taken, and the textbox then shows the family name and renders in that font, which
		''' OnButtonApplyRange later copies.
		''' </summary>
		Private Sub OnLabelSelectMinimumFontHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectFont.Click
			Me.DialogSelectFont.Font = Me.TextBoxMinimumFontHeader.Font
			If Not Me.DialogSelectFont.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
				Me.TextBoxMinimumFontHeader.Text = Me.DialogSelectFont.Font.FontFamily.Name
				Me.TextBoxMinimumFontHeader.Font = DialogSelectFont.Font
			End If
		End Sub
#End Region

#Region "Select Minumum Back Color"
		''' <summary>
		''' The preview textbox's BackColor serves as the stored back color. It seeds the dialog and
		''' is replaced only on OK.
		''' </summary>
		Private Sub OnLabelSelectMinimumbackColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor.Click
			Me.DialogSelectColor.ShowHelp = True
			Me.DialogSelectColor.Color = Me.TextBoxMinimumBackColorHeader.BackColor

			If Me.DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
				Me.TextBoxMinimumBackColorHeader.BackColor = Me.DialogSelectColor.Color
			End If
		End Sub
#End Region

#Region "Select Minumum Fore Color"
		''' <summary>
		''' Same as the back color picker, but the chosen color is kept in the fore-color textbox's
		''' BackColor.
		''' </summary>
		Private Sub OnLabelSelectMinimumForeColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectForeColor.Click
			Me.DialogSelectColor.ShowHelp = True
			Me.DialogSelectColor.Color = Me.TextBoxMinimumForeColorHeader.BackColor

			If Me.DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
				Me.TextBoxMinimumForeColorHeader.BackColor = Me.DialogSelectColor.Color
			End If
		End Sub
#End Region

#End Region

#Region "Range Analysis Grid"
		''' <summary>
		''' Clicking the header row of the results grid sorts by a measure column. Clicking a data
		''' row drills into the RangeStatic stored on that row.
		''' </summary>
		Private Sub OnGridQueryResultsMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults.MouseUp
			Dim OldStatus As Boolean

			OldStatus = False

			Dim gridResults As C1.Win.C1FlexGrid.C1FlexGrid = sender
			If gridResults Is Nothing Then
				Exit Sub
			End If

			Dim Row As Integer = -1
			Dim Col As Integer = -1

			' MouseRow and MouseCol are negative when the pointer is outside the cell area, which
			' the two checks below reject.
			Row = gridResults.MouseRow
			Col = gridResults.MouseCol

			'User clicks below the columns
			If Row < 0 Then
				Exit Sub
			End If

			'User clikc on row header
			If Col < 0 Then
				Exit Sub
			End If

			Dim mvarRange As RangeStatic
			Dim mvarRangeMeasure As RangeMeasureStatic

			mvarRange = Nothing

			Dim ResultGrid As C1.Win.C1FlexGrid.C1FlexGrid

			Try
				ResultGrid = GridQueryResults

				Select Case Row
					Case 0
						' Sorting happens only past column 0, when rows exist and the column's
						' UserData is exactly a QueryMeasure. The range measure is then looked up
						' by that measure's MeasureName. Exit Select falls through to clearing the
						' axis controls with no range.
						If Col > 0 AndAlso RangeRowsStatic.Count > 0 Then
							If ResultGrid.Cols(Col).UserData Is Nothing OrElse Not GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Is ResultGrid.Cols(Col).UserData.GetType() Then Exit Select
							mvarRangeMeasure = Me.RangeMeasuresStatic.Item(CType(ResultGrid.Cols(Col).UserData, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureName)
							If mvarRangeMeasure IsNot Nothing Then
								' Clicking the same column again flips the direction, and a
								' different column always starts ascending. For example, column 3
								' gives ascending, column 3 again gives descending, then column 4
								' gives ascending.
								If RangeRowsStatic.LastSortedCol = Col Then
									If Me.mvarSortMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.Descending Then
										Me.mvarSortMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.Ascending
									Else
										Me.mvarSortMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.Descending
									End If
								Else
									Me.mvarSortMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.Ascending
								End If
								Me.RangeRowsStatic.LastSortedCol = Col
								Select Case Me.mvarSortMode
									Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.Ascending
										Me.RangeRowsStatic.Sort(New RangRowGenericComparerAscStatic(mvarRangeMeasure))
										' When column 0 is visible, OnRBRun rebuilds everything
										' and the handler returns at once, skipping the axis
										' clearing below. Otherwise only the grid is rebuilt from
										' the re-sorted rows.
										If ResultGrid.Cols(0).Visible Then
											OnRBRun(Nothing, EventArgs.Empty)
											Exit Sub
										Else
											Me.PrepareRangeAnalysisGrid()
										End If
									Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.Descending
										Me.RangeRowsStatic.Sort(New RangRowGenericComparerDescStatic(mvarRangeMeasure))
										If ResultGrid.Cols(0).Visible Then
											OnRBRun(Nothing, EventArgs.Empty)
											Exit Sub
										Else
											Me.PrepareRangeAnalysisGrid()
										End If
								End Select
							End If
						End If
					Case Is > 0
						' The GetType Is test needs the exact RangeStatic type, so a value of a
						' derived type would not be picked up.
						If ResultGrid.Rows(Row).UserData IsNot Nothing AndAlso GetType(RangeStatic) Is ResultGrid.Rows(Row).UserData.GetType Then
							mvarRange = ResultGrid.Rows(Row).UserData
						End If
				End Select
			Catch ex As Exception

			End Try

			' The axis controls are always cleared, including after a header sort without column 0
			' visible. They are refilled only for a range that has rows, titled with the text in
			' column 0 of the clicked row.
			Me.ClearAxisControls(True, True)
			If Not (mvarRange Is Nothing OrElse mvarRange.RangeRowsStatic.Count <= 0) Then
				Me.PrepareAxisXGrid(mvarRange, GridQueryResults.Item(Row, 0))
				Me.PrepareAxisXGraph(mvarRange, GridQueryResults.Item(Row, 0))
			End If

		End Sub
#End Region

#Region "Graph layout"
		''' <summary>
		''' Resets the 3D chart to a shaded, meshed single-cell grid whose value is 0, with axis
		''' titles and a header built from the measure captions.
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

					Dim mvarColTitle As String = ""
					Dim mvarRowTitle As String = ""
					Dim intCount As Integer

					' Joins the names of the non-measure column hierarchies with "|".
					If Not QueryTableResult.ColumnHeirarchies Is Nothing AndAlso QueryTableResult.ColumnHeirarchies.Count > 0 Then
						For intCount = 0 To QueryTableResult.ColumnHeirarchies.Count - 1
							If Not QueryTableResult.ColumnHeirarchies.Item(intCount).IsMeasureHeirarchy Then
								If mvarColTitle <> "" Then mvarColTitle &= "|"
								mvarColTitle &= QueryTableResult.ColumnHeirarchies.Item(intCount).HierarchyName
							End If
						Next
					End If

					If Not QueryTableResult.ColumnHeirarchies Is Nothing AndAlso QueryTableResult.ColumnHeirarchies.Count > 0 Then
						For intCount = 0 To QueryTableResult.ColumnHeirarchies.Count - 1
							If Not QueryTableResult.ColumnHeirarchies.Item(intCount).IsMeasureHeirarchy Then
								If mvarColTitle <> "" Then mvarColTitle &= "|"
								mvarColTitle &= QueryTableResult.ColumnHeirarchies.Item(intCount).HierarchyName
							End If
						Next
					End If

					Dim mvarRangeMeasure As RangeMeasureStatic

					' The Y title joins measure captions with "|", and the header shows them
					' comma-separated. For example, captions Sales and Cost give "Range Analysis :
					' Sales,Cost".
					If Me.RangeMeasuresStatic.Count > 0 Then
						For Each mvarRangeMeasure In Me.RangeMeasuresStatic
							If mvarRowTitle <> "" Then mvarRowTitle &= "|"
							mvarRowTitle &= mvarRangeMeasure.Caption
						Next mvarRangeMeasure
					End If

					.ChartArea.AxisX.Title = "Ranges"
					.ChartArea.AxisY.Title = mvarRowTitle
					With .ChartArea.AxisZ
						.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
					End With
					With .Header
						.Text = "Range Analysis : " & Replace(mvarRowTitle, "|", ",")
					End With
					With .ChartGroups.Group0
						.Elevation.MeshTopColor = Color.Gainsboro
						.Elevation.IsShaded = True
						.Elevation.IsMeshed = True
						.Elevation.Transparency = 200
					End With

					With .ChartGroups.Group0.Bar
						.Colors.Clear()
						.RowFormat = C1.Win.C1Chart3D.BarFormatEnum.Single
						.ColumnFormat = C1.Win.C1Chart3D.BarFormatEnum.Single
					End With

					' The data set is cast to a grid and shrunk to one cell at origin 0 with step
					' 1, holding 0.
					With CType(.ChartGroups.Group0.ChartData.Set, C1.Win.C1Chart3D.Chart3DDataSetGrid)
						.RowCount = 1
						.ColumnCount = 1
						.RowOrigin = 0
						.ColumnOrigin = 0
						.RowDelta = 1
						.ColumnDelta = 1
						.Item(0, 0) = 0

					End With
					.Repaint = True
				End With
			Catch ex As Exception

			End Try
		End Sub
#End Region

#Region "MouseDown"
		''' <summary>
		''' Maps the click to a chart cell. Chart column N is the N-th range, counting from 0, that
		''' is selected and has rows. For example, with A (selected, 3 rows), B (not selected) and C
		''' (selected, 2 rows), column 0 is A and column 1 is C.
		''' </summary>
		Private Sub ChartControl3D_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseDown
			Dim OldStatus As Boolean

			OldStatus = False

			Dim Row As Integer = -1
			Dim Col As Integer = -1
			Dim mvarRange As RangeStatic

			mvarRange = Nothing
			Try
				With ChartControl3D
					' CoordToDataIndex fills Col and Row by reference. Both stay -1 if the point
					' is not over data, which skips the search.
					.ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, Col, Row)
					Dim intCount As Integer = 0
					If Col >= 0 AndAlso Row >= 0 Then
						If Not Me.RangeMeasureStatic Is Nothing AndAlso Me.RangeMeasureStatic.RangesStatic.Count > 0 Then
							For Each mvarRange In Me.RangeMeasureStatic.RangesStatic
								If mvarRange.IsSelected AndAlso mvarRange.RangeRowsStatic.Count > 0 Then
									If intCount = Col Then
										OldStatus = True
										Exit For
									End If
									intCount += 1
								End If
							Next
						End If
					End If
				End With
			Catch ex As Exception
			End Try

			Me.ClearAxisControls(True, True)
			' OldStatus is needed because For Each leaves mvarRange on the last enumerated range
			' when no column matched. Without it, a miss would drill into that last range.
			If OldStatus AndAlso Not mvarRange Is Nothing AndAlso mvarRange.RangeRowsStatic.Count > 0 Then
				Me.PrepareAxisXGrid(mvarRange, mvarRange.Caption)
				Me.PrepareAxisXGraph(mvarRange, mvarRange.Caption)
			End If

		End Sub
#End Region

#Region "MouseMove"
		Private Sub ChartControl3D_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseMove
			' When the main form turns tooltips off, the text is cleared so no stale tooltip stays
			' visible.
			If Not GarroTix.CubePlayer.Viewer.FormMain.MainForm.ShowToolTip Then
				mvarChart3DTooltips.ToolTipText = ""
				Exit Sub
			End If
			Dim OldStatus As Boolean
			OldStatus = False
			Dim mvarTitle As String = ""
			Dim Row As Integer = -1
			Dim Col As Integer = -1
			Dim mvarRange As RangeStatic

			mvarRange = Nothing

			Try
				With ChartControl3D
					' Uses the same column-to-range mapping as ChartControl3D_MouseDown, counting
					' only selected ranges that have rows.
					.ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, Col, Row)
					Dim intCount As Integer = 0
					If Col >= 0 AndAlso Row >= 0 Then
						If Not Me.RangeMeasureStatic Is Nothing AndAlso Me.RangeMeasureStatic.RangesStatic.Count > 0 Then
							For Each mvarRange In Me.RangeMeasureStatic.RangesStatic
								If mvarRange.IsSelected AndAlso mvarRange.RangeRowsStatic.Count > 0 Then
									If intCount = Col Then
										OldStatus = True
										Exit For
									End If
									intCount += 1
								End If
							Next
						End If
					End If
				End With
				If OldStatus AndAlso Not mvarRange Is Nothing AndAlso mvarRange.RangeRowsStatic.Count > 0 Then
					mvarTitle &= "Name     : " & mvarRange.Caption & vbCrLf
					mvarTitle &= "Rows     : " & mvarRange.RangeRowsStatic.Count.ToString & vbCrLf
					mvarTitle &= "From      : " & mvarRange.FormatedLowValue & vbCrLf
					mvarTitle &= "To         : " & mvarRange.FormatedHighValue & vbCrLf
					' Chart rows list the measures in reverse order. With 3 measures, row 0 is
					' item 2 and row 2 is item 0.
					Dim mvarRangeMeasure As RangeMeasureStatic = Me.RangeMeasuresStatic.Item(Me.RangeMeasuresStatic.Count - 1 - Row)
					If Not mvarRangeMeasure Is Nothing Then
						mvarTitle &= "Measure : " & mvarRangeMeasure.Caption & vbCrLf
					End If
					' Reads the plotted value at (Col, Row) and formats it with 2 decimals, a
					' leading zero, no parentheses for negatives and grouped digits.
					mvarTitle &= "Value     : " & FormatNumber(CType(ChartControl3D.ChartGroups.Group0.ChartData.Set, C1.Win.C1Chart3D.Chart3DDataSetGrid).Item(Col, Row), 2, TriState.True, TriState.False, TriState.True)
				Else
					mvarChart3DTooltips.ToolTipText = ""
					Exit Sub
				End If
			Catch ex As Exception
			End Try
			' The tooltip is assigned only when its text changes, so moving within the same cell
			' leaves it as it is.
			If mvarTitle <> mvarChart3DTooltips.ToolTipText Then
				mvarChart3DTooltips.ToolTipText = mvarTitle
			End If
		End Sub
#End Region

#Region "User chnage parameter"
		''' <summary>
		''' The first pressed button in the listed order sets the low segment count. If none is
		''' pressed, Changed stays False and nothing runs. Value is only compared with the current
		''' LowSegments and is not passed on. The analysis re-runs when it differs or when no
		''' RangeMeasureStatic exists yet.
		''' </summary>
		Private Sub OnLowSegmentsPressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RTBLASegments_5.PressedChanged, RTBLASegments_10.PressedChanged, RTBLASegments_15.PressedChanged, RTBLASegments_20.PressedChanged, RTBLASegments_25.PressedChanged
			' Events are ignored while mvarFirstPass is True, so setting button states then does
			' not trigger a re-run.
			If Me.mvarFirstPass Then Exit Sub
			Dim Changed As Boolean
			Dim Value As Integer
			Changed = False
			Value = 5

			Select Case True
				Case Me.RTBLASegments_5.Pressed
					Changed = True
					Value = 5
				Case Me.RTBLASegments_10.Pressed
					Changed = True
					Value = 10
				Case Me.RTBLASegments_15.Pressed
					Changed = True
					Value = 15
				Case Me.RTBLASegments_20.Pressed
					Changed = True
					Value = 20
				Case Me.RTBLASegments_25.Pressed
					Changed = True
					Value = 25
			End Select
			If Changed Then
				If Not Me.RangeMeasureStatic Is Nothing Then
					If Me.RangeMeasureStatic.LowSegments <> Value Then
						Me.InitialiseRangeAnalysis(False)
					End If
				Else
					Me.InitialiseRangeAnalysis(False)
				End If
			End If
		End Sub

		''' <summary>
		''' Mirrors OnLowSegmentsPressedChanged for the high segment count, comparing against
		''' HighSegments.
		''' </summary>
		Private Sub OnHighSegmentsPressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RTBHASegments_5.PressedChanged, RTBHASegments_10.PressedChanged, RTBHASegments_15.PressedChanged, RTBHASegments_20.PressedChanged, RTBHASegments_25.PressedChanged
			If Me.mvarFirstPass Then Exit Sub
			Dim Changed As Boolean
			Dim Value As Integer
			Changed = False
			Value = 5

			Select Case True
				Case Me.RTBHASegments_5.Pressed
					Changed = True
					Value = 5
				Case Me.RTBHASegments_10.Pressed
					Changed = True
					Value = 10
				Case Me.RTBHASegments_15.Pressed
					Changed = True
					Value = 15
				Case Me.RTBHASegments_20.Pressed
					Changed = True
					Value = 20
				Case Me.RTBHASegments_25.Pressed
					Changed = True
					Value = 25
			End Select
			If Changed Then
				If Not Me.RangeMeasureStatic Is Nothing Then
					If Me.RangeMeasureStatic.HighSegments <> Value Then
						Me.InitialiseRangeAnalysis(False)
					End If
				Else
					Me.InitialiseRangeAnalysis(False)
				End If
			End If
		End Sub

		''' <summary>
		''' Maps the 14 balance-value buttons to BalanceValueStaticTypeEnum members, taking the
		''' first pressed one in the listed order.
		''' </summary>
		Private Sub OnParametersChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
			RBParameters_Mean.PressedChanged, RBParameters_Median.PressedChanged, RBParameters_0315_Average.PressedChanged, RBParameters_1685_Average.PressedChanged, RBParameters_005_Average.PressedChanged, _
			RBParameters_195Average.PressedChanged, RBParameters_Average_STdDev.PressedChanged, RBParameters_Average_And_StdDev.PressedChanged, RBParameters_Average_3_StdDev.PressedChanged, _
			RBParameters_Average_And_3_StdDev.PressedChanged, RBParameters_20_Maximum.PressedChanged, RBParameters_40_Maximum.PressedChanged, _
			RBParameters_60_Maximum.PressedChanged, RBParameters_80_Maximum.PressedChanged
			If Me.mvarFirstPass Then Exit Sub
			Dim Changed As Boolean
			Dim Value As RangeMeasureStatic.BalanceValueStaticTypeEnum
			Changed = False
			Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Mean
			Select Case True
				Case Me.RBParameters_Mean.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Mean
					Changed = True
				Case Me.RBParameters_Median.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Median
					Changed = True
				Case Me.RBParameters_0315_Average.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Average_68_LOW
					Changed = True
				Case Me.RBParameters_1685_Average.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Average_68_HIGH
					Changed = True
				Case Me.RBParameters_005_Average.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Average_95_LOW
					Changed = True
				Case Me.RBParameters_195Average.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Average_95_HIGH
					Changed = True
				Case Me.RBParameters_Average_STdDev.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.StdDev_1_LOW
					Changed = True
				Case Me.RBParameters_Average_And_StdDev.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.StdDev_1_HIGH
					Changed = True
				Case Me.RBParameters_Average_3_StdDev.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.StdDev_3_LOW
					Changed = True
				Case Me.RBParameters_Average_And_3_StdDev.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.StdDev_3_HIGH
					Changed = True
				Case Me.RBParameters_20_Maximum.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Max_20
					Changed = True
				Case Me.RBParameters_40_Maximum.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Max_40
					Changed = True
				Case Me.RBParameters_60_Maximum.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Max_60
					Changed = True
				Case Me.RBParameters_80_Maximum.Pressed
					Value = CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic.BalanceValueStaticTypeEnum.Max_80
					Changed = True
			End Select

			If Changed Then
				If Not Me.RangeMeasureStatic Is Nothing Then
					' The analysis re-runs only when the chosen balance type differs from the
					' current measure's BalanceValueType, or when no RangeMeasureStatic exists.
					If Me.RangeMeasureStatic.BalanceValueType <> Value Then
						Me.InitialiseRangeAnalysis(False)
					End If
				Else
					Me.InitialiseRangeAnalysis(False)
				End If
			End If
		End Sub

#End Region

	End Class
End Namespace
