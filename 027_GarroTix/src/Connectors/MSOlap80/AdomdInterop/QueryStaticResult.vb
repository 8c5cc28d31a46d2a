' Marks the highest and lowest numeric value in each data column or row of a C1FlexGrid result
' table, adds average summary rows and columns, and can replace one row's values with their rank.
' The max/min and average routines first resize the grid from the shared data, fixed and summary
' counts, so those counts must be set before either runs. MeasureAxisPosition picks the direction:
' at 0 the work runs down columns and grid filters are turned on, at 1 it runs across rows and
' filters are turned off. Named grid styles for max and min are looked up before being added, so
' repeated calls reuse them.
#Region "  Imports  "

Imports System
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Environment
Imports System.Math
Imports C1.Win.C1Preview
Imports C1.C1Preview
Imports C1.Win.C1FlexGrid
Imports Microsoft.VisualBasic

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DimensionSource

Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.GeoSolutions

#End Region

Namespace Connectors.MSOlap80.AdomdInterop
	Namespace QueryContext
		Partial Public Class QueryStaticResult
			Implements ITableResult

#Region "  Variables  "

			' Default settings
			Private mvarColumnHeirarchies As QueryStaticReportHeirarchies

			''' <summary>
			''' Header rows above the data; every row loop starts at this index.
			''' </summary>
			Private mvarFixedRowCount As Integer
			''' <summary>
			''' Header columns left of the data; every column loop starts at this index.
			''' </summary>
			Private mvarFixedColumnCount As Integer
			''' <summary>
			''' Data rows only, not counting fixed or summary rows.
			''' </summary>
			Private mvarRowCount As Integer
			Private mvarColumnCount As Integer
			''' <summary>
			''' Trailing summary rows. The average routine sets this to one or to the measure count,
			''' and the max/min routine resets it to zero; it is added to the grid size and kept out
			''' of the loop bounds.
			''' </summary>
			Private mvarSumRowCount As Integer
			Private mvarSumColumnCount As Integer

#End Region

#Region "  Functions - TABLE  "

#Region "   Max Min   "

			''' <summary>
			''' Makes two passes over each column (axis 0) or row (axis 1). The first pass finds the
			''' minimum and maximum of the numeric, non-null report cells and gives each cell a
			''' measure-formatted style. The second pass restyles the cells that equal those
			''' extremes.
			''' </summary>
			Private Sub ShowMaxMinDataFast_1(ByRef MyGridControl As C1FlexGrid)
				If (mvarColumnHeirarchies Is Nothing) Then Exit Sub

				' Zero summary counts drop any average rows or columns left by an earlier view
				' when the grid is resized below, and make the loops reach the last data column.
				mvarSumRowCount = 0
				mvarSumColumnCount = 0

				'--
				With MyGridControl
					' Example: 8 data columns plus 1 fixed gives 9 grid columns.
					.Cols.Count = mvarColumnCount + mvarFixedColumnCount
					.Rows.Count = mvarRowCount + mvarFixedRowCount
				End With
				'-

				Dim MaxStyle As CellStyle
				Dim MinStyle As CellStyle

				' -- Styles to minimize "hit to memory".
				If (Not (MyGridControl.Styles.Item("QueryMaxStyle") Is Nothing)) Then
					MaxStyle = MyGridControl.Styles.Item("QueryMaxStyle")
				Else
					MaxStyle = MyGridControl.Styles.Add("QueryMaxStyle")
					MaxStyle.Font = New Font(MyGridControl.Font, FontStyle.Bold)
					MaxStyle.BackColor = Color.Red
					MaxStyle.ForeColor = Color.White
					MaxStyle.TextAlign = TextAlignEnum.RightCenter
				End If

				If (Not (MyGridControl.Styles.Item("QueryMinStyle") Is Nothing)) Then
					MinStyle = MyGridControl.Styles.Item("QueryMinStyle")
				Else
					MinStyle = MyGridControl.Styles.Add("QueryMinStyle")
					MinStyle.Font = New Font(MyGridControl.Font, FontStyle.Bold)
					MinStyle.BackColor = Color.Blue
					MinStyle.ForeColor = Color.White
					MinStyle.TextAlign = TextAlignEnum.RightCenter
				End If
				'--

				Select Case Me.MeasureAxisPosition
					' Axis 0 walks each data column from top to bottom, skipping hidden rows.
					Case 0 'Query.QueryMeasuresDisplayHorizontal
						Try
							With MyGridControl
								.Redraw = False
								AllowMerge(MyGridControl)

								Dim i As Integer
								Dim z As Integer
								Dim MyMinValue As Double
								Dim MyMaxValue As Double

								Dim MyCellValue As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
								Dim MyMeasure As QueryMeasure = Nothing

								'--
								Dim mystylex As CellStyle = Nothing

								For i = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
									' These seeds ensure the first numeric value replaces both the
									' minimum and the maximum.
									MyMinValue = 1000000000000000000000000000000.0#
									MyMaxValue = -1000000000000000000000000000000.0#

									' --
									For z = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
										If (Not .Rows(z).Visible) Then Continue For
										'-
										MyCellValue = Nothing
										MyMeasure = Nothing

										' Only user data whose exact type is QueryStaticReportCell
										' counts; other objects and empty cells are ignored.
										If (Not (.GetUserData(z, i) Is Nothing) AndAlso _
										.GetUserData(z, i).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
											MyCellValue = DirectCast(.GetUserData(z, i), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
										End If
										If (Not (MyCellValue Is Nothing) AndAlso Not MyCellValue.CellIsNull) Then
											' The measure is fetched only for non-null cells, so a
											' null cell never reaches the comparisons below.
											MyMeasure = GetFastQueryMeasure(MyGridControl, z, i)
										End If
										If (Not (MyMeasure Is Nothing) _
										AndAlso MyMeasure.IsNumeric = True) Then
											If (MyMinValue > (MyCellValue.CellValue)) Then MyMinValue = (MyCellValue.CellValue)
											If (MyMaxValue < (MyCellValue.CellValue)) Then MyMaxValue = (MyCellValue.CellValue)

											' Writes the raw value into the cell as a Double so
											' the numeric format set on the style below applies to
											' it.
											.Item(z, i) = CDbl(MyCellValue.CellValue)

											' When the cell already has a style, that same style
											' object gets the measure format, so every cell
											' sharing it shows the same format.
											mystylex = CType(.GetCellStyle(z, i), CellStyle)
											If (mystylex Is Nothing) Then
												If (Not (.Styles.Item("diss_data_cell_" & MyMeasure.MeasureName) Is Nothing)) Then
													mystylex = .Styles.Item("diss_data_cell_" & MyMeasure.MeasureName)
												Else
													mystylex = .Styles.Add("diss_data_cell_" & MyMeasure.MeasureName)
												End If
											End If
											mystylex.Format = MyMeasure.FormatStringToUse
											.SetCellStyle(z, i, mystylex)
										End If
										'-
									Next z

									' A second pass is needed because the extremes are only final
									' after the whole column has been read.
									For z = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
										If (Not .Rows(z).Visible) Then Continue For
										'-
										MyCellValue = Nothing
										MyMeasure = Nothing

										If (Not (.GetUserData(z, i) Is Nothing) AndAlso _
										.GetUserData(z, i).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
											MyCellValue = DirectCast(.GetUserData(z, i), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
										End If
										If (Not (MyCellValue Is Nothing) AndAlso Not MyCellValue.CellIsNull) Then
											MyMeasure = GetFastQueryMeasure(MyGridControl, z, i)
										End If
										If (Not (MyMeasure Is Nothing) _
										AndAlso MyMeasure.IsNumeric = True) Then
											mystylex = Nothing

											' Minimum is tested first. Example: values 3, 7, 5
											' give 3 the blue min style and 7 the red max style.
											' If every value is 4, min equals max and all cells
											' get the min style.
											If (MyMinValue = (MyCellValue.CellValue)) Then
												mystylex = ReturnCellStyle(MyGridControl, MyMeasure, z, i, MinStyle, "This_This_data_Bit_Min_")
												.SetCellStyle(z, i, mystylex)

											ElseIf (MyMaxValue = (MyCellValue.CellValue)) Then
												mystylex = ReturnCellStyle(MyGridControl, MyMeasure, z, i, MaxStyle, "This_This_data_Bit_Max_")
												.SetCellStyle(z, i, mystylex)
											End If

										End If
									Next z
								Next i

								SetFiltersOnGridOn(MyGridControl)
								SetPartialViewFilterFormatedView(MyGridControl, "")
							End With
						Catch exp As Exception
							ErrorMessage("Max Min - Fast View", exp.Message, "Axis 0")
						End Try
						'-
					Case 1 'Query.QueryMeasuresDisplayVertical
						' Axis 1 walks each data row from left to right. Unlike axis 0, hidden
						' columns are not skipped, and an empty measure format falls back to "n".
						Try
							With MyGridControl
								.Redraw = False
								AllowMerge(MyGridControl)

								Dim i As Integer
								Dim z As Integer
								Dim MyMinValue As Double
								Dim MyMaxValue As Double

								Dim MyCellValue As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
								Dim MyMeasure As QueryMeasure = Nothing

								'--
								Dim mystylex As CellStyle = Nothing

								For z = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
									MyMinValue = 1000000000000000000000000000000.0#
									MyMaxValue = -1000000000000000000000000000000.0#

									' --
									For i = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
										'-
										MyCellValue = Nothing
										MyMeasure = Nothing

										If (Not (.GetUserData(z, i) Is Nothing) AndAlso _
										.GetUserData(z, i).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
											MyCellValue = DirectCast(.GetUserData(z, i), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
										End If
										If (Not (MyCellValue Is Nothing) AndAlso Not MyCellValue.CellIsNull) Then
											MyMeasure = GetFastQueryMeasure(MyGridControl, z, i)
										End If
										If (Not (MyMeasure Is Nothing) _
										AndAlso MyMeasure.IsNumeric = True) Then
											If (MyMinValue > (MyCellValue.CellValue)) Then MyMinValue = (MyCellValue.CellValue)
											If (MyMaxValue < (MyCellValue.CellValue)) Then MyMaxValue = (MyCellValue.CellValue)

											' Same write-back as in axis 0, so the numeric format
											' applies.
											.Item(z, i) = CDbl(MyCellValue.CellValue)

											mystylex = CType(.GetCellStyle(z, i), CellStyle)
											If (mystylex Is Nothing) Then
												If (Not (.Styles.Item("diss_data_" & MyMeasure.MeasureName) Is Nothing)) Then
													mystylex = .Styles.Item("diss_data_" & MyMeasure.MeasureName)
												Else
													mystylex = .Styles.Add("diss_data_" & MyMeasure.MeasureName)
												End If
											End If
											If (MyMeasure.FormatStringToUse <> "") Then
												mystylex.Format = MyMeasure.FormatStringToUse
											Else
												mystylex.Format = "n"
											End If
											If Not (mystylex Is Nothing) Then
												.SetCellStyle(z, i, mystylex)
											End If
										End If
										'-
									Next i

									' Clears the style left by the last cell of the first pass
									' before the marking pass starts.
									mystylex = Nothing

									For i = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
										MyCellValue = Nothing
										MyMeasure = Nothing

										If (Not (.GetUserData(z, i) Is Nothing) AndAlso _
										.GetUserData(z, i).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
											MyCellValue = DirectCast(.GetUserData(z, i), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
										End If
										If (Not (MyCellValue Is Nothing) AndAlso Not MyCellValue.CellIsNull) Then
											MyMeasure = GetFastQueryMeasure(MyGridControl, z, i)
										End If
										If (Not (MyMeasure Is Nothing) _
										AndAlso MyMeasure.IsNumeric = True) Then
											mystylex = Nothing

											If (MyMinValue = (MyCellValue.CellValue)) Then
												mystylex = ReturnCellStyle(MyGridControl, MyMeasure, z, i, MinStyle, "This_This__min_value_")
												If Not (mystylex Is Nothing) Then

													.SetCellStyle(z, i, mystylex)
													' The row grows when the bold font plus
													' RowHeightConstant is taller than the row, so the
													' marked value is not clipped. It never shrinks.
													If (mystylex.Font.Height + RowHeightConstant) > .Rows(z).Height Then
														.Rows(z).Height = mystylex.Font.Height + RowHeightConstant
													End If
												End If

											ElseIf (MyMaxValue = (MyCellValue.CellValue)) Then
												mystylex = ReturnCellStyle(MyGridControl, MyMeasure, z, i, MaxStyle, "This_This__max_value_")

												If Not (mystylex Is Nothing) Then
													.SetCellStyle(z, i, mystylex)
													If (mystylex.Font.Height + RowHeightConstant) > .Rows(z).Height Then
														.Rows(z).Height = mystylex.Font.Height + RowHeightConstant
													End If
												End If
											End If

										End If
									Next i
								Next z

								' Axis 1 turns grid filters off, while axis 0 turns them on and
								' applies the partial-view format.
								SetFiltersOnGridOff(MyGridControl)

							End With
						Catch exp As Exception
							ErrorMessage("Max Min - Full View", exp.Message, "Axis 1")
						End Try

				End Select

				' Runs after the Select, so redraw comes back on even when an error was caught or
				' the axis value matched neither case.
				MyGridControl.Redraw = True

			End Sub

			''' <summary>
			''' Entry point that passes the grid to the fast max/min routine.
			''' </summary>
			Private Sub ShowMaxMinData(ByRef MyGridControl As C1FlexGrid)

				ShowMaxMinDataFast_1(MyGridControl)

			End Sub

#End Region

#Region "   Average   "

			''' <summary>
			''' Sizes the grid with extra summary rows and columns, then has the helper routines
			''' fill the fixed headers, the right and bottom summaries and their corner, all with
			''' the "AVG" aggregate. The image list argument is not read here.
			''' </summary>
			Private Sub ShowAverageDataFast_1(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
				If (mvarColumnHeirarchies Is Nothing) Then Exit Sub

				mvarSumRowCount = 0
				mvarSumColumnCount = 0

				' Axis 0 adds one bottom row and one right column per measure. Axis 1 adds one
				' bottom row per measure and one right column.
				Select Case Me.MeasureAxisPosition
					Case 0 ' Query.QueryMeasuresDisplayHorizontal
						mvarSumRowCount = 1
						mvarSumColumnCount = Me.QueryMeasures.Count

					Case 1 ' Query.QueryMeasuresDisplayVertical
						mvarSumRowCount = Me.QueryMeasures.Count
						mvarSumColumnCount = 1
				End Select

				'This is a good place to correcly set the total number of ROWS / COLS in the grid
				'It is exactly here that the default C1FLEXGRID Redim Method seems to malfunction
				'--------------------------------------------------
				With MyGridControl
					' Example: axis 0, 10 data rows, 2 fixed rows, 6 data columns, 1 fixed column
					' and 3 measures gives 13 rows and 10 columns.
					.Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
					.Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
				End With
				'-

				Dim BASICSumsBottomStyle As CellStyle
				Dim BASICSumsRightStyle As CellStyle
				Dim BASICSumsRightBottomStyle As CellStyle

				Dim TableExtraColumnHeaderStyle As CellStyle
				Dim TableExtraRowHeaderStyle As CellStyle

				' Common
				BASICSumsBottomStyle = Me.StyleBottom(MyGridControl, "QuerySumsBottomStyle")
				BASICSumsRightStyle = Me.StyleRight(MyGridControl, "QuerySumsRightStyle")
				BASICSumsRightBottomStyle = Me.StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")

				TableExtraColumnHeaderStyle = Me.StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
				TableExtraRowHeaderStyle = Me.StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

				Select Case Me.MeasureAxisPosition
					Case 0 ' Query.QueryMeasuresDisplayHorizontal
						Try
							With MyGridControl
								.Redraw = False
								AllowMerge(MyGridControl)

								' Headers are set before the data summaries so the summary cells
								' land in the rows and columns that the count changes above added.
								Me.MeasuresInCOLSsetFixedCols(MyGridControl, TableExtraRowHeaderStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_AVERAGE)
								Me.MeasuresInCOLSsetFixedRows(MyGridControl, TableExtraColumnHeaderStyle)

								Me.MeasuresInCOLSdataRight(MyGridControl, BASICSumsRightStyle, "This_Avg_Style_Right_", "AVG")
								Me.MeasuresInCOLSdataBottom(MyGridControl, BASICSumsBottomStyle, "This_Avg_Bottom_Row_Style_", "AVG")
								Me.MeasuresInCOLSdataRightCorner(MyGridControl, BASICSumsRightBottomStyle, "This_Avg_Right_Corner_", "AVG")

								' Redraw comes back on before the filter calls. It is set again
								' after the Select for the error path.
								.Redraw = True
								SetFiltersOnGridOn(MyGridControl)
								SetPartialViewFilterFormatedView(MyGridControl, "")

								RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "")
							End With

						Catch exp As Exception
							ErrorMessage("Average - Fast View", exp.Message, "Axis 0")
						End Try

					Case 1 ' Query.QueryMeasuresDisplayVertical
						Try
							With MyGridControl
								.Redraw = False
								AllowMerge(MyGridControl)

								' Axis 1 fills the bottom summaries before the right ones. The
								' corner is filled last in both axes.
								Me.MeasuresInROWSsetFixedRows(MyGridControl, TableExtraColumnHeaderStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_AVERAGE)
								Me.MeasuresInROWSsetFIXEDCols(MyGridControl, TableExtraRowHeaderStyle)

								Me.MeasuresInROWSdataBottom(MyGridControl, BASICSumsBottomStyle, "This_Avg_Right_Bottom_", "AVG")
								Me.MeasuresInROWSdataRight(MyGridControl, BASICSumsRightStyle, "This_Avg_Right_Column_", "AVG")
								Me.MeasuresInROWSdataRightCorner(MyGridControl, BASICSumsRightBottomStyle, "This_Avg_Right_Corner_", "AVG")

								.Redraw = True
								SetFiltersOnGridOff(MyGridControl)
							End With

						Catch exp As Exception
							ErrorMessage("Average - Fast View", exp.Message, "Axis 1")
						End Try

				End Select
				' Restores drawing even if a caught error left Redraw off.
				MyGridControl.Redraw = True

			End Sub

			Private Sub ShowAverageData(ByRef MyGridControl As C1FlexGrid)
				'-
				ShowAverageDataFast_1(MyGridControl)

			End Sub

#End Region

			''' <summary>
			''' Replaces the values in row MyRow, from the first non-fixed column to the last grid
			''' column, with their descending rank, where rank 1 is the largest value. Any exception
			''' is caught and discarded, which can leave the row partly rewritten. MyCalculate is
			''' not read.
			''' </summary>
			Private Sub CalculateExtraRowRank(ByRef MyGridControl As C1FlexGrid, ByVal MyRow As Integer, Optional ByVal MyCalculate As Boolean = True)

				Try

					Dim mycolindex As Integer
					Dim myrowindex As Integer
					Dim x As Integer

					Dim RnkSort As QueryStaticResult.RankSetter
					Dim RnkSets() As QueryStaticResult.RankSetter = Nothing

					With MyGridControl
						' Summary columns at the right are ranked as well. A non-numeric cell
						' counts as 0.
						For x = mvarFixedColumnCount To .Cols.Count - 1
							If (RnkSets Is Nothing) Then
								ReDim RnkSets(0)
							Else
								' The array grows by one slot for each column, keeping earlier
								' entries.
								ReDim Preserve RnkSets(RnkSets.GetUpperBound(0) + 1)
							End If

							RnkSets(RnkSets.GetUpperBound(0)) = New QueryStaticResult.RankSetter
							RnkSets(RnkSets.GetUpperBound(0)).Index = x
							RnkSets(RnkSets.GetUpperBound(0)).Rank = 0

							If (CommonRoutines.IsNumericVariant(.Item(MyRow, x))) Then
								RnkSets(RnkSets.GetUpperBound(0)).Value = CType(.Item(MyRow, x), Double)
							Else
								RnkSets(RnkSets.GetUpperBound(0)).Value = 0
							End If
						Next x

						' The array is still Nothing only when the grid has no columns past the
						' fixed ones.
						If (RnkSets Is Nothing) Then Exit Sub

						' Exchange sort in descending order: an earlier entry is swapped with any
						' later one that holds a larger value.
						If (RnkSets.Length > 1) Then
							For mycolindex = RnkSets.GetLowerBound(0) To RnkSets.GetUpperBound(0) - 1
								For myrowindex = mycolindex + 1 To RnkSets.GetUpperBound(0)
									If (RnkSets(mycolindex).Value < RnkSets(myrowindex).Value) Then
										RnkSort = RnkSets(mycolindex)
										RnkSets(mycolindex) = RnkSets(myrowindex)
										RnkSets(myrowindex) = RnkSort
									End If
								Next myrowindex
							Next mycolindex
						End If

						Dim MyRankNo As Integer
						MyRankNo = 1

						Dim y As Integer
						' Ranks are consecutive, so tied values get different ranks, and their
						' order depends on the swaps. Example: values 5, 9 and text give 9 rank 1,
						' 5 rank 2 and the text cell rank 3.
						For y = RnkSets.GetLowerBound(0) To RnkSets.GetUpperBound(0)
							RnkSets(y).Rank = MyRankNo
							MyRankNo = MyRankNo + 1
						Next y

						' Each column finds its own entry by the stored Index and writes that rank
						' back into the row.
						For mycolindex = mvarFixedColumnCount To .Cols.Count - 1
							For x = RnkSets.GetLowerBound(0) To RnkSets.GetUpperBound(0)
								If (RnkSets(x).Index = mycolindex) Then
									.Item(MyRow, mycolindex) = RnkSets(x).Rank
									Exit For
								End If
							Next x
						Next mycolindex

					End With

				Catch exp As Exception
				End Try

			End Sub

#End Region

		End Class

	End Namespace
End Namespace
