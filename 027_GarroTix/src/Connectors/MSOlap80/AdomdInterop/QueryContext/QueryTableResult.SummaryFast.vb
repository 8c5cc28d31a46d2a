Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constraints

Imports GarroTix.CP3.Expressions
Imports GarroTix.WinForms
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.C1Preview

Imports GarroTix.CP3.Expressions.QueryTest.RibbonTemplateTest
Imports GarroTix.Common.Controls.DockingManager

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
	Inherits QueryResult
	Implements ITableResult

#Region "Measures are on Columns"

	''' <summary>
	''' This will set a MEASURES on Columns Sum Row on Fixed Part (and left corner block)
	''' </summary>
	''' <param name="ThisGrid"></param>
	''' <param name="MyStyle"></param>
	''' <param name="MyTitleOperation"></param>
	''' <remarks></remarks>
	Private Sub MeasuresInCOLSsetFixedCols(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal MyTitleOperation As String)
		'Fixed Columns
		Dim LastRow As Integer = 0
		Dim LastColumn As Integer = 0
		Dim MyNewSUMintColumn As Integer
		Try
			MyNewSUMintColumn = GridColumnNumberCorrection
			'Calculated Start Row
			LastRow = ThisGrid.Rows.Count - 1

			'Base Fixed columns
			For LastColumn = 0 To MyNewSUMintColumn - 1
				' Columns before GridColumnNumberCorrection get no caption but still take the
				' style.
				ThisGrid.Item(LastRow, LastColumn) = ""
				ThisGrid.SetCellStyle(LastRow, LastColumn, MyStyle)
				' Row heights only grow. With a font height of 13 and a RowHeightConstant of 6,
				' the row becomes at least 19 pixels, and a taller row is kept.
				If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(LastRow).Height Then
					ThisGrid.Rows(LastRow).Height = MyStyle.Font.Height + RowHeightConstant
				End If
			Next LastColumn

			For LastColumn = MyNewSUMintColumn To mvarFixedColumnCount - 1
				If LastColumn >= GridColumnNumberCorrection Then
					ThisGrid.Item(LastRow, LastColumn) = MyTitleOperation
				End If
				ThisGrid.SetCellStyle(LastRow, LastColumn, MyStyle)
				If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(LastRow).Height Then
					ThisGrid.Rows(LastRow).Height = MyStyle.Font.Height + RowHeightConstant
				End If
			Next LastColumn

			' Lets equal captions along this row merge into one header cell, as far as the grid's
			' AllowMerging mode permits.
			ThisGrid.Rows(LastRow).AllowMerging = True
		Catch ex As Exception
			ErrorMessage("MeasuresinCOLSSetFixedCols", ex.Message, " ")
		End Try
	End Sub
	''' <summary>
	''' This will set a MEASURES on ROWS Sum Pseudo-Column on Fixed Part
	''' </summary>
	''' <param name="ThisGrid"></param>
	''' <param name="MyStyle"></param>
	''' <param name="MyTitleOperation"></param>
	''' <remarks></remarks>
	Private Sub MeasuresInROWSsetFixedRows(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal MyTitleOperation As String)
		'Fixed ROWS
		Dim LastRow As Integer = 0
		Dim LastColumn As Integer = 0
		' The sum column is always the last grid column. Fixed rows above
		' GridRowSumsNumberCorrection are styled but get no caption.
		LastColumn = ThisGrid.Cols.Count - 1
		For LastRow = 0 To mvarFixedRowCount - 1
			If LastRow >= GridRowSumsNumberCorrection Then
				ThisGrid.Item(LastRow, LastColumn) = MyTitleOperation
			End If
			ThisGrid.SetCellStyle(LastRow, LastColumn, MyStyle)
			If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(LastRow).Height Then
				ThisGrid.Rows(LastRow).Height = MyStyle.Font.Height + RowHeightConstant
			End If
		Next
		' Lets the repeated caption merge vertically into one cell across the fixed rows.
		ThisGrid.Cols(LastColumn).AllowMerging = True
	End Sub

	''' <summary>
	''' This will set a MEASURES on ROWS Sum Pseudo-Column on DATA
	''' </summary>
	''' <param name="ThisGrid"></param>
	''' <param name="MyStyle"></param>
	''' <remarks></remarks>
	Private Sub MeasuresInROWSsetFIXEDCols(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle)
		Dim LastRow As Integer = 0
		Dim LastColumn As Integer = 0
		Dim QMIndex As Integer
		' The first caption row follows the fixed and data rows, with one row per measure. With 2
		' fixed rows, 10 data rows and 3 measures, the captions land in rows 12 to 14, so
		' Rows.Count must already include these rows.
		LastRow = mvarRowCount + mvarFixedRowCount

		'First Loop thru the Measures
		For QMIndex = 0 To Me.QueryMeasures.Count - 1

			For LastColumn = 0 To mvarFixedColumnCount - 1

				If LastColumn >= GridColumnSumsNumberCorrection Then
					' The " ()" suffix is exactly three characters; MeasuresInROWBottom cuts the
					' last three characters off this caption to find the measure again, so both
					' places must change together.
					ThisGrid.Item(LastRow, LastColumn) = Me.QueryMeasures(QMIndex).MeasureCaption + " ()"
				End If
				ThisGrid.SetCellStyle(LastRow, LastColumn, MyStyle)
				If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(LastRow).Height Then
					ThisGrid.Rows(LastRow).Height = MyStyle.Font.Height + RowHeightConstant
				End If
			Next
			ThisGrid.Rows(LastRow).AllowMerging = True
			LastRow += 1
		Next
	End Sub
#End Region

#Region "SUM columns Right"
	''' <summary>
	''' This will place the Column Sum Column along all Rows
	''' </summary>
	''' <param name="MyGridControl">The Grid</param>
	''' <param name="MyImageList16Olap">For an eventual Ordinary update</param>
	''' <remarks></remarks>
	Private Sub ShowSummaryRightDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

		Dim This_Sum_Right_Column_Style, This_Sum_Bottom_Row_Style, This_Sum_Right_Bottom_Corner_Style, MyRowHeaderStyle, MyColHeaderStyle As CellStyle

		If mvarColumnAxis Is Nothing Then
			Exit Sub
		End If

		Dim MyDoubleResult As Double = 0D
		Dim MyHasValue As Boolean = False

		' Reset before the Select, so an axis position that matches neither case adds no sum rows
		' or columns.
		mvarSumRowCount = 0
		mvarSumColumnCount = 0

		If mvarColumnAxis Is Nothing Then
			Exit Sub
		End If

		Select Case MeasuresAxisPosition
			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnRows
				mvarSumRowCount = 0
				' With measures on rows there is one right sum column per measure and no sum row.
				mvarSumColumnCount = Me.QueryMeasures.Count
			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnColumns
				mvarSumRowCount = 0
				mvarSumColumnCount = 1
		End Select
		'Increment the column count
		'Speed it up with BeginUpdate and EndUpdate
		With MyGridControl
			' Sum columns and rows are appended after the data. With 2 fixed columns, 5 data
			' columns and 3 sum columns the grid has 10 columns, and the sums occupy columns 7 to
			' 9.
			.Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
			.Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
		End With

		This_Sum_Bottom_Row_Style = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
		This_Sum_Right_Column_Style = StyleRight(MyGridControl, "QuerySumsRightStyle")
		This_Sum_Right_Bottom_Corner_Style = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")

		MyColHeaderStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
		MyRowHeaderStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

		Select Case MeasuresAxisPosition
			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnRows
				Try
					With MyGridControl
						.BeginUpdate()
						AllowMerge(MyGridControl)

						SetPartialViewFilterFormatedView(MyGridControl, "")

						'First, set the fixed part of the "Sums" cells..
						MeasuresInCOLSsetFixedRows(MyGridControl, MyColHeaderStyle)
						MeasuresInCOLSdataRight(MyGridControl, _
						This_Sum_Right_Column_Style, _
						"This_Sum_Right_Column_Style_", "SUM")
					End With

					SetFiltersOnGridOn(MyGridControl)

					RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0D, 0D, "")
				Catch ex As Exception
					ErrorMessage("SumsRight", ex.Message, "Axis 0")
				End Try


			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnColumns
				Try

					With MyGridControl
						.BeginUpdate()
						AllowMerge(MyGridControl)
						MeasuresInROWSsetFixedRows(MyGridControl, MyColHeaderStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
						MeasuresInROWSdataRight(MyGridControl, This_Sum_Right_Column_Style, _
						"This_SumRight_Right_Column_Style_", "SUM")
					End With

					SetFiltersOnGridOff(MyGridControl)
				Catch ex As Exception
					ErrorMessage("SumsRight", ex.Message, "Axis 1")
				End Try
		End Select

		' Placed outside the Try blocks, so painting resumes even after a step failed and was
		' reported.
		MyGridControl.EndUpdate()
	End Sub
	''' <summary>
	''' This will place the Row Sum Row along all Columns
	''' </summary>
	''' <param name="MyGridControl">The Grid</param>
	''' <param name="MyImageList16Olap">For an eventual Ordinary update</param>
	''' <remarks></remarks>
	Private Sub ShowSummaryBottomDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

		Dim This_Sum_Right_Column_Style, This_Sum_Bottom_Row_Style, This_Sum_Right_Bottom_Corner_Style, MyRowHeaderStyle, MyColHeaderStyle As CellStyle

		If mvarColumnAxis Is Nothing Then
			Exit Sub
		End If

		Dim MyDoubleResult As Double = 0D


		mvarSumRowCount = 0
		mvarSumColumnCount = 0
		If mvarColumnAxis Is Nothing Then
			Exit Sub
		End If


		Select Case MeasuresAxisPosition
			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnRows
				mvarSumRowCount = 1
				mvarSumColumnCount = 0
			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnColumns
				' With measures on columns there is one bottom sum row per measure.
				mvarSumRowCount = Me.QueryMeasures.Count
				mvarSumColumnCount = 0
		End Select
		'Increment the column count
		'Speed it up with BeginUpdate and EndUpdate
		With MyGridControl
			.Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
			.Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
		End With

		This_Sum_Bottom_Row_Style = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
		This_Sum_Right_Column_Style = StyleRight(MyGridControl, "QuerySumsRightStyle")
		This_Sum_Right_Bottom_Corner_Style = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")

		MyColHeaderStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
		MyRowHeaderStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

		Select Case MeasuresAxisPosition
			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnRows
				Try
					With MyGridControl
						.Redraw = False
						AllowMerge(MyGridControl)

						SetPartialViewFilterFormatedView(MyGridControl, "")

						'First, set the fixed part of the "Sums" cells..
						MeasuresInCOLSsetFixedCols(MyGridControl, MyRowHeaderStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
						MeasuresInCOLSdataBottom(MyGridControl, This_Sum_Bottom_Row_Style, _
						"This_Sum_Bottom_Row_Style_", "SUM")
					End With

					SetFiltersOnGridOn(MyGridControl)

				Catch ex As Exception
					ErrorMessage("Sums Bottom Measures", ex.Message, "Axis 0")
				End Try

			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnColumns
				Try
					With MyGridControl
						.Redraw = False
						AllowMerge(MyGridControl)
						MeasuresInROWSsetFIXEDCols(MyGridControl, MyRowHeaderStyle)

						MeasuresInROWSdataBottom(MyGridControl, This_Sum_Bottom_Row_Style, _
						"This_Sum_Right_Bottom_", "SUM")
					End With

					SetFiltersOnGridOff(MyGridControl)

				Catch ex As Exception
					ErrorMessage("Sums Bottom Measures", ex.Message, "Axis 1")
				End Try
		End Select
		' Placed outside the Try blocks, so drawing is switched back on even after a step failed
		' and was reported.
		MyGridControl.Redraw = True
	End Sub


	''' <summary>
	''' This places the measures on rows ..and the Sums on Right and Bottom and Corner
	''' </summary>
	''' <param name="MyGridControl"></param>
	''' <param name="MyImageList16Olap">For an eventual Ordinary update</param>
	''' <remarks></remarks>
	Private Sub ShowSummaryBothDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

		Dim This_Sum_Right_Column_Style, This_Sum_Bottom_Row_Style, This_Sum_Right_Bottom_Corner_Style, MyRowHeaderStyle, MyColHeaderStyle As CellStyle

		If mvarColumnAxis Is Nothing Then
			Exit Sub
		End If

		Dim MyDoubleResult As Double = 0D
		Dim MyHasValue As Boolean = False

		mvarSumRowCount = 0
		mvarSumColumnCount = 0

		If mvarColumnAxis Is Nothing Then
			Exit Sub
		End If

		Select Case MeasuresAxisPosition
			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnRows
				mvarSumRowCount = 1
				mvarSumColumnCount = Me.QueryMeasures.Count
			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnColumns
				mvarSumRowCount = Me.QueryMeasures.Count
				mvarSumColumnCount = 1
		End Select
		'Increment the column count
		'Speed it up with BeginUpdate and EndUpdate
		With MyGridControl
			.Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
			.Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
		End With

		This_Sum_Bottom_Row_Style = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
		This_Sum_Right_Column_Style = StyleRight(MyGridControl, "QuerySumsRightStyle")
		This_Sum_Right_Bottom_Corner_Style = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")

		MyColHeaderStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
		MyRowHeaderStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

		Select Case MeasuresAxisPosition
			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnRows
				With MyGridControl
					.Redraw = False
					AllowMerge(MyGridControl)

					SetPartialViewFilterFormatedView(MyGridControl, "")

					'First, set the fixed part of the "Sums" cells..
					MeasuresInCOLSsetFixedCols(MyGridControl, MyRowHeaderStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
					' The captions of the fixed part are written before the data cells of the
					' right, bottom and corner sums.
					MeasuresInCOLSsetFixedRows(MyGridControl, MyColHeaderStyle)
					MeasuresInCOLSdataRight(MyGridControl, This_Sum_Right_Column_Style, _
					"This_Sum_Right_Column_Style_", "SUM")
					MeasuresInCOLSdataBottom(MyGridControl, This_Sum_Bottom_Row_Style, _
					"This_Sum_Bottom_Row_Style_", "SUM")
					MeasuresInCOLSdataRightCorner(MyGridControl, This_Sum_Right_Bottom_Corner_Style, _
					"This_Sum_Right_Corner_", "SUM")
				End With

				SetFiltersOnGridOn(MyGridControl)

				RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0D, 0D, "")

			Case QueryEnums.Table_Results_Measures_Position.MeasuresOnColumns
				With MyGridControl
					.Redraw = False
					AllowMerge(MyGridControl)

					MeasuresInROWSsetFixedRows(MyGridControl, MyColHeaderStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
					' Writes captions from row mvarFixedRowCount + mvarRowCount onwards. These
					' rows exist only because Rows.Count was enlarged above.
					MeasuresInROWSsetFIXEDCols(MyGridControl, MyRowHeaderStyle)
					MeasuresInROWSdataBottom(MyGridControl, This_Sum_Bottom_Row_Style, _
					"This_Sum_Right_Bottom_", "SUM")
					MeasuresInROWSdataRight(MyGridControl, This_Sum_Right_Column_Style, _
					"This_Sum_Right_Column_Style_", "SUM")
					MeasuresInROWSdataRightCorner(MyGridControl, This_Sum_Right_Bottom_Corner_Style, _
					"This_Sum_Right_Corner_", "SUM")
				End With

				SetFiltersOnGridOff(MyGridControl)

		End Select

		' Runs after all sum cells are placed, so its merging settings for row 0 and column 0 are
		' the last ones applied.
		ColapseExpand(MyGridControl)

		MyGridControl.Redraw = True
	End Sub

	''' <summary>
	''' Reapplied the Colapse Expand configurations
	''' </summary>
	''' <param name="MyGridControl"></param>
	''' <remarks></remarks>
	Private Sub ColapseExpand(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

		If ColapsExpandExtraColumns Then
			SetTableExtendedTableProperties_ColapsExpandExtraColumns(MyGridControl)
		End If

		If DoIHaveColNumbers Then
			' Keeps row 0 and column 0 from merging, whatever the earlier steps set for them.
			MyGridControl.Rows(0).AllowMerging = False
			MyGridControl.Cols(0).AllowMerging = False
		End If


	End Sub

	''' <summary>
	''' This sets the Sum Columns Data Type and Format, prvided there is only one Measure
	''' </summary>
	''' <param name="MyGridControl">The Grid</param>
	''' <remarks></remarks>
	Private Sub SetExtraColsDataTypeAndFormat_Fast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
		Dim SumColumnIndex As Integer
		Try
			Dim TargetMeasure As QueryMeasure
			' Visits only the sum columns, which start right after the data columns. With no sum
			' columns the loop does not run.
			For SumColumnIndex = mvarColumnCount + mvarFixedColumnCount To mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount - 1
				' Passes the first data row, which is used when the measure is looked up in the
				' fixed columns.
				TargetMeasure = GetFastQueryMeasure_ExtraColumns(MyGridControl, mvarFixedRowCount, SumColumnIndex)
				' Columns whose measure cannot be resolved, or is not numeric, keep their current
				' type and format.
				If Not TargetMeasure Is Nothing AndAlso TargetMeasure.IsNumeric Then
					MyGridControl.Cols(SumColumnIndex).DataType = GetType(Double)
					MyGridControl.Cols(SumColumnIndex).Format = TargetMeasure.FormatStringToUse
				End If
			Next
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	'''	Get the QueryMeasure pointed by the Fixed Rows Grid Region 
	''' </summary>
	''' <param name="MyGridControl">The Grid</param>
	''' <param name="MyRow">Row Number</param>
	''' <param name="MyColumn">Column Number</param>
	''' <returns>The QueryMeasure reference</returns>
	''' <remarks></remarks>
	Private Function GetFastQueryMeasure_ExtraColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
	ByVal MyRow As Integer, ByVal MyColumn As Integer) As QueryMeasure
		Dim My_QMeasure_UName As Microsoft.AnalysisServices.AdomdClient.Member
		Dim My_QMeasure As QueryMeasure = Nothing
		Dim RowsX As Integer
		Dim ColsX As Integer

		' Returns Nothing when there are no measures.
		If Me.QueryMeasures Is Nothing OrElse Me.QueryMeasures.Count <= 0 Then
			Return My_QMeasure
		End If

		' With a single measure every cell belongs to it, so the grid is not inspected.
		If Me.QueryMeasures.Count = 1 Then
			Return Me.QueryMeasures(0)
		End If

		With MyGridControl
			'Looking for non data region in the Fixed Rows table
			If .Rows.Fixed > 0 Then
				' The fixed rows of this column are searched before the fixed columns of the row.
				' The first header member of the "[Measures]" level that resolves to a query
				' measure wins.
				For RowsX = 0 To .Rows.Fixed - 1
					' The type test is exact, so only a Member object itself is accepted, not a
					' derived type.
					If Not .GetUserData(RowsX, MyColumn) Is Nothing AndAlso .GetUserData(RowsX, MyColumn).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
						My_QMeasure_UName = CType(.GetUserData(RowsX, MyColumn), Microsoft.AnalysisServices.AdomdClient.Member)
						If My_QMeasure_UName.LevelName = "[Measures]" Then
							My_QMeasure = Me.QueryMeasures(My_QMeasure_UName.UniqueName)
							If Not My_QMeasure Is Nothing Then
								Return My_QMeasure
							End If
						End If
					End If
				Next
			End If
			'Looking for non data region in the Fixed Columns table
			If mvarFixedColumnCount > 0 Then
				For ColsX = 0 To mvarFixedColumnCount - 1
					If Not .GetUserData(MyRow, ColsX) Is Nothing AndAlso .GetUserData(MyRow, ColsX).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
						My_QMeasure_UName = CType(.GetUserData(MyRow, ColsX), Microsoft.AnalysisServices.AdomdClient.Member)
						If My_QMeasure_UName.LevelName = "[Measures]" Then
							My_QMeasure = Me.QueryMeasures(My_QMeasure_UName.UniqueName)
							If Not My_QMeasure Is Nothing Then
								Return My_QMeasure
							End If
						End If
					End If
				Next
			End If

		End With
		' Nothing when no header cell names a known measure.
		Return My_QMeasure
	End Function

	Private Sub AllowMerge(ByRef myGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
		' Merging is enabled only when both bMergeColumns and bMergeRows are set. It is Free,
		' which merges data cells too, when IsItExcelTest is set, and FixedOnly otherwise. Every
		' other combination gives None.
		If bMergeColumns = False AndAlso bMergeRows = False Then
			If IsItExcelTest Then
				myGridControl.AllowMerging = AllowMergingEnum.None
			Else
				myGridControl.AllowMerging = AllowMergingEnum.None
			End If
		ElseIf bMergeColumns = False AndAlso bMergeRows = True Then
			If IsItExcelTest Then
				myGridControl.AllowMerging = AllowMergingEnum.None
			Else
				myGridControl.AllowMerging = AllowMergingEnum.None
			End If
		ElseIf bMergeColumns = True AndAlso bMergeRows = False Then
			If IsItExcelTest Then
				myGridControl.AllowMerging = AllowMergingEnum.None
			Else
				myGridControl.AllowMerging = AllowMergingEnum.None
			End If
		Else
			If IsItExcelTest Then
				myGridControl.AllowMerging = AllowMergingEnum.Free
			Else
				myGridControl.AllowMerging = AllowMergingEnum.FixedOnly
			End If
		End If
	End Sub

	''' <summary>
	''' This is a Identical Copy of a list of Public methods Used in Several Class Partial which were: 
	'''		MeasuresInROWS, MeasuresInROWSReversed; MeasuresInCOLSdataBottom; MeasuresInCOLSdataBottomReversed ; MeasuresInCOLSdataBottomCorner
	''' The difference was the prefix set for a style to be bold according to the measure, provided for ShowSumBottomDataFast 
	''' </summary>
	''' <param name="Thisgrid">The .NET Grid</param>
	''' <param name="ThisQM">The QueryMeasure according to Sum Index and Rows may be reduced to measure caption</param>
	''' <param name="ThisQM_1">The QueryMeasure according to Row i and Column j - May be reduced to measure caption</param>
	''' <param name="Index">An Index for the sums results column</param>
	''' <param name="Row">corresponding Grid Row</param>
	''' <param name="Column">corresponding Grid Column of the QueryMeasure ThisQM_1</param>
	''' <param name="myFound">A value found according to the Sum Index and the Rows still to be determined</param>
	''' <param name="mysum">The sum of the values found for the coorrespoding Fixed Row</param>
	''' <param name="mycount">The Count of the values found for the coorrespoding Fixed Row</param>
	''' <param name="MYStyle">An initial "first Style" that shall be used and appied to the Cell in case like a Check Mark was atributed to this fixed row</param>
	''' <param name="Stringformat">a prefix for a Stylename</param>
	''' <remarks></remarks>
	Private Sub MeasuresInROWBottom(ByRef Thisgrid As C1.Win.C1FlexGrid.C1FlexGrid, _
	ByVal ThisQM As QueryMeasure, ByVal ThisQM_1 As QueryMeasure, ByVal Index As Integer, _
	ByVal Row As Integer, ByVal Column As Integer, _
	ByVal myFound As Boolean, ByVal mysum As Double, ByVal mycount As Double, _
	ByVal MYStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal Stringformat As String = "My_Bottom_Style_")
		If myFound Then
			'use MYStyle by default
			Dim My_Style As CellStyle = MYStyle
			If ThisQM_1.IsNumeric Then
				' Writes the mean, not the sum: a sum of 30 over 4 values gives 7.5. With a count
				' of zero the cell is left as it is instead of receiving NaN or Infinity.
				If mycount <> 0 Then
					' Index selects the bottom sum row, counted from the first row after the fixed
					' and data rows.
					Thisgrid.Item(mvarRowCount + mvarFixedRowCount + Index, Column) = mysum / mycount
				End If
			End If

			'Find Matching QueryMeasure if possible
			Dim mycleanmeasurecaption As String = Thisgrid.Item(mvarRowCount + mvarFixedRowCount + Index, mvarFixedColumnCount - 1).ToString.Substring(0, Thisgrid.Item(mvarRowCount + mvarFixedRowCount + Index, mvarFixedColumnCount - 1).ToString.Length - 3)

			' Tries the caption as a Measures unique name first, then falls back to comparing
			' captions one by one; the first caption match wins.
			Dim MyMatchingQueryMeasure As QueryMeasure = Me.QueryMeasures(String.Format("[Measures].[{0}]", mycleanmeasurecaption))

			If MyMatchingQueryMeasure Is Nothing Then
				Dim MYNewQM As QueryMeasure
				For Each MYNewQM In Me.QueryMeasures
					If mycleanmeasurecaption = MYNewQM.MeasureCaption Then
						MyMatchingQueryMeasure = MYNewQM
						Exit For
					End If
				Next
			End If


			' A style is set only when the caption on the sum row names the same measure as
			' QueryMeasures(Index). Otherwise the cell keeps its style, and the row height below
			' is measured with MYStyle.
			If Not MyMatchingQueryMeasure Is Nothing AndAlso MyMatchingQueryMeasure.MeasureName.Equals(Me.QueryMeasures(Index).MeasureName) Then
				If MyMatchingQueryMeasure.IsNumeric Then
					If Me.QueryMeasures(Index).FormatStringToUse <> "" Then
						' Styles are named prefix plus measure name. Each is created once as a
						' copy of MYStyle and reused afterwards, while its format is reassigned on
						' every call.
						If Not Thisgrid.Styles(Stringformat & Me.QueryMeasures(Index).MeasureName) Is Nothing Then
							My_Style = Thisgrid.Styles(Stringformat & Me.QueryMeasures(Index).MeasureName)
						Else
							My_Style = Thisgrid.Styles.Add(Stringformat & Me.QueryMeasures(Index).MeasureName, MYStyle)
						End If
						My_Style.Format = Me.QueryMeasures(Index).FormatStringToUse
					Else
						' The "nn" infix keeps the style without a format string apart from the
						' formatted style of the same measure.
						If Not Thisgrid.Styles(Stringformat & "nn" & Me.QueryMeasures(Index).MeasureName) Is Nothing Then
							My_Style = Thisgrid.Styles(Stringformat & "nn" & Me.QueryMeasures(Index).MeasureName)
						Else
							My_Style = Thisgrid.Styles.Add(Stringformat & "nn" & Me.QueryMeasures(Index).MeasureName, MYStyle)
						End If
						If Me.QueryMeasures(Index).IsNumeric Then
							My_Style.Format = "n"
						End If
					End If
				End If
				Thisgrid.SetCellStyle(Row, Column, My_Style)
			End If
			If My_Style.Font.Height + RowHeightConstant > Thisgrid.Rows(Row).Height Then
				Thisgrid.Rows(Row).Height = My_Style.Font.Height + RowHeightConstant
			End If
		End If
	End Sub

#End Region

End Class

End Namespace
