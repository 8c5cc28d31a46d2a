' Turns an already filled source grid into a subtotal tree: the source is sized and given fixed
' rows and columns, style lookups fill in defaults, and in top-down or bottom-up mode an empty
' column 0 is inserted ahead of the header columns. FlexGrid Subtotal calls then insert one nested
' node level per header column, each using the aggregate looked up for that column's measure. A
' second pass labels each node row "Total ..." with a member caption read from a nearby data row
' and restyles its cells. In columns-total mode only the sizing, styles and merging are done.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult

	''' <summary>
	''' Both grids are used: the target grid gets styles, merging flags and filter removal, while
	''' the source grid is resized and receives the subtotals. The ByRef counts report the fixed
	''' columns and rows back to the caller, and the column count includes the inserted column 0 in
	''' top-down and bottom-up mode.
	''' </summary>
	Private Sub ShowQueryResultsSubTotals_test_2(ByRef MySourceGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyFixedColumnCount As Integer = 0, Optional ByRef MyFixedRowCount As Integer = 0)

		' With no column hierarchies the method returns before either grid or the ByRef counts are
		' touched.
		If ColumnHeirarchies Is Nothing Then : Exit Sub : End If

		Dim sColTotalCol As String = ""
		Dim sSubtotalsCol As String = ""

		Dim SourceDataCellStyl As C1.Win.C1FlexGrid.CellStyle
		Dim SourceHeaderColCellStyle As C1.Win.C1FlexGrid.CellStyle
		Dim SourceHeaderRowCellStyle As C1.Win.C1FlexGrid.CellStyle
		Dim i, j As Integer
		Dim sSubtotalText As String = ""
		Dim CellRange As C1.Win.C1FlexGrid.CellRange
		Dim StyleSubTotalsGroup As C1.Win.C1FlexGrid.CellStyle
		Dim StyleSubTotalsGroup1 As C1.Win.C1FlexGrid.CellStyle
		Dim strTreeSubtotalsText As String = ""
		Dim ex As Exception
		Dim subtNumbers As Integer
		Dim bShowNumbers As Boolean
		Dim NewHeaderSubtotalsStyle As C1.Win.C1FlexGrid.CellStyle
		Dim lColIndex As Integer
		Dim sSubtotalsFormula As String
		Dim eSubtotalsFunc As C1.Win.C1FlexGrid.AggregateEnum
		Dim sSubtotalsGroup As String
		Dim lColIndex2 As Integer
		Dim myFGGridChildrenid() As String
		Dim myFGGridParentid() As String
		Dim k As Integer
		Dim myTmpData As String
		Dim SubtotalsShow_Row_DataAfter As Integer
		Dim SubtotalsShow_Row_Data As Integer
		Dim var_ex As Exception
		Dim i3 As Integer
		Dim ervar_ex As Exception
		Dim MyQueryMeasure As QueryMeasure
		Dim er As Exception
		Dim er2 As Exception

		' Both branches size the grid from the stored counts: for example, 3 fixed columns plus 5
		' data columns gives 8 columns.
		Select Case Me.DisplayMode
			Case DisplayModeEnum.Display_Topdown, DisplayModeEnum.Display_Bottomup
				MySourceGridControl.Cols.Count = mvarColumnCount + mvarFixedColumnCount
				MySourceGridControl.Rows.Count = mvarRowCount + mvarFixedRowCount
				If mvarFixedRowCount >= MySourceGridControl.Rows.Count Then
					MySourceGridControl.Rows.Count = mvarFixedRowCount + 1
					MySourceGridControl.Rows(mvarFixedRowCount).Height = 0
				End If
				MySourceGridControl.Rows.Fixed = mvarFixedRowCount
				If mvarFixedColumnCount >= MySourceGridControl.Cols.Count Then
					MySourceGridControl.Cols.Count = mvarFixedColumnCount + 1
					MySourceGridControl.Cols(mvarFixedColumnCount).Width = 0
				End If
				MySourceGridControl.Cols.Fixed = mvarFixedColumnCount
                MyFixedColumnCount = mvarFixedColumnCount
                MyFixedRowCount = mvarFixedRowCount
				MySourceGridControl.Cols.Frozen = 0
			Case DisplayModeEnum.Display_columnsTotal
				MySourceGridControl.Cols.Count = mvarColumnCount + mvarFixedColumnCount
				MySourceGridControl.Rows.Count = mvarRowCount + mvarFixedRowCount
				If mvarFixedRowCount >= MySourceGridControl.Rows.Count Then
					MySourceGridControl.Rows.Count = mvarFixedRowCount + 1
					MySourceGridControl.Rows(mvarFixedRowCount).Height = 0
				End If
				MySourceGridControl.Rows.Fixed = mvarFixedRowCount
				If mvarFixedColumnCount >= MySourceGridControl.Cols.Count Then
					MySourceGridControl.Cols.Count = mvarFixedColumnCount + 1
					MySourceGridControl.Cols(mvarFixedColumnCount).Width = 0
				End If
				' Only one column is fixed in this mode, but the caller is still told the full
				' stored fixed-column count.
				MySourceGridControl.Cols.Fixed = 1
                MyFixedColumnCount = mvarFixedColumnCount
                MyFixedRowCount = mvarFixedRowCount
				MySourceGridControl.Cols.Frozen = 0
		End Select

		' Each header or data style is reused if the source grid already defines it; otherwise a
		' default is created.
		If Not MySourceGridControl.Styles("TableRowHeaderStyle") Is Nothing Then
			SourceHeaderRowCellStyle = MySourceGridControl.Styles("TableRowHeaderStyle")
		Else
			SourceHeaderRowCellStyle = MyTargetGridControl.Styles.Add("TableRowHeaderStyle")
			SourceHeaderRowCellStyle.Font = New System.Drawing.Font(MyTargetGridControl.Font, FontStyle.Regular)
			SourceHeaderRowCellStyle.BackColor = System.Drawing.SystemColors.ControlLight
			SourceHeaderRowCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
			SourceHeaderRowCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
		End If
		If Not MySourceGridControl.Styles("TableColumnHeaderStyle") Is Nothing Then
			SourceHeaderColCellStyle = MySourceGridControl.Styles("TableColumnHeaderStyle")
		Else
			SourceHeaderColCellStyle = MyTargetGridControl.Styles.Add("TableColumnHeaderStyle")
			SourceHeaderColCellStyle.Font = New System.Drawing.Font(MyTargetGridControl.Font, FontStyle.Regular)
			SourceHeaderColCellStyle.BackColor = System.Drawing.SystemColors.ControlLight
			SourceHeaderColCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
			SourceHeaderColCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
		End If
		If Not MySourceGridControl.Styles("DataStyle") Is Nothing Then
			SourceDataCellStyl = MySourceGridControl.Styles("DataStyle")
		Else
			SourceDataCellStyl = MySourceGridControl.Styles.Add("DataStyle")
			SourceDataCellStyl.Font = New System.Drawing.Font(MySourceGridControl.Font, FontStyle.Regular)
			SourceDataCellStyl.BackColor = System.Drawing.Color.White
			SourceDataCellStyl.ForeColor = System.Drawing.SystemColors.ControlText
			SourceDataCellStyl.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
			SourceDataCellStyl.Border.Color = System.Drawing.SystemColors.Control
		End If
		' Filters are switched off on the target here, and on the source at the end of the method.
		SetFiltersOnGridOff(MyTargetGridControl)

		With MyTargetGridControl
			Try
                .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
				Select Case Me.DisplayMode
					Case DisplayModeEnum.Display_Topdown, DisplayModeEnum.Display_Bottomup
						AllowMerge(MySourceGridControl)
                        For i = 0 To FixedColumnCount - 1
                            .Cols(i).AllowMerging = True
                        Next
                        For i = 0 To .Rows.Fixed - 1
                            .Rows(i).AllowMerging = True
                        Next
                        ' Inserting at 0 shifts every existing column right by one, so from here
                        ' on header columns run 1..mvarFixedColumnCount and data starts at
                        ' mvarFixedColumnCount+1. The empty column 0 holds the tree lines and
                        ' gives level 0 a single group.
                        MySourceGridControl.Cols.Insert(0)
                        MySourceGridControl.Cols.Fixed += 1
                        MyFixedColumnCount += 1
					Case DisplayModeEnum.Display_ColumnsTotal
						AllowMerge(MySourceGridControl)
                        For i = 0 To mvarFixedColumnCount - 1
                            .Cols(i).AllowMerging = True
                        Next
                        For i = 0 To .Rows.Fixed - 1
                            .Rows(i).AllowMerging = True
                        Next
				End Select
				.Redraw = True
			Catch ex
				.Redraw = True
			End Try
		End With
		' The subtotal style is copied from the source grid's definition when one exists, and a
		' light-green left-aligned default is used otherwise; the "1" variant is the same but
		' right-aligned, for numbers.
		If Not MySourceGridControl.Styles("QuerySubtotalStyle") Is Nothing Then
			StyleSubTotalsGroup = MyTargetGridControl.Styles.Add("QuerySubtotalStyle", MySourceGridControl.Styles("QuerySubtotalStyle"))
		Else
			StyleSubTotalsGroup = MyTargetGridControl.Styles.Add("QuerySubtotalStyle")
			StyleSubTotalsGroup.Font = New System.Drawing.Font(MyTargetGridControl.Font, FontStyle.Regular)
			StyleSubTotalsGroup.BackColor = System.Drawing.Color.Honeydew
			StyleSubTotalsGroup.ForeColor = System.Drawing.Color.Black
			StyleSubTotalsGroup.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
		End If
		If Not MySourceGridControl.Styles("QuerySubtotalStyle") Is Nothing Then
			StyleSubTotalsGroup1 = MyTargetGridControl.Styles.Add("QuerySubtotalStyle1", MySourceGridControl.Styles("QuerySubtotalStyle"))
			StyleSubTotalsGroup1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
		Else
			StyleSubTotalsGroup1 = MyTargetGridControl.Styles.Add("QuerySubtotalStyle1")
			StyleSubTotalsGroup1.Font = New System.Drawing.Font(MyTargetGridControl.Font, FontStyle.Regular)
			StyleSubTotalsGroup1.BackColor = System.Drawing.Color.Honeydew
			StyleSubTotalsGroup1.ForeColor = System.Drawing.Color.Black
			StyleSubTotalsGroup1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
		End If
		
		With MySourceGridControl
			.Redraw = False
			' Tree lines are drawn in the inserted column 0.
			.Tree.Column = 0
			subtNumbers = 1
			bShowNumbers = False
			If Not .Styles("NewHeaderSubtotalsStyle") Is Nothing Then
				NewHeaderSubtotalsStyle = .Styles("NewHeaderSubtotalsStyle")
			Else
				' The header-subtotal style is built from the right-aligned variant and then
				' forced to left alignment on every call, even when it is reused.
				NewHeaderSubtotalsStyle = .Styles.Add("NewHeaderSubtotalsStyle", StyleSubTotalsGroup1)
			End If
			NewHeaderSubtotalsStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
			Select Case Me.DisplayMode
				Case DisplayModeEnum.Display_Topdown, DisplayModeEnum.Display_Bottomup
					' The position also picks where labels are read from: subtotal rows below the
					' data take their caption from the row above (bShowNumbers), rows above the
					' data take it from the row below.
					If Me.bIsSubtotalAtTableTop Then
						.SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData
					Else
						.SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.BelowData
						subtNumbers = -1
						bShowNumbers = True
					End If
					.Cols(0).Style = SourceHeaderColCellStyle
					' Header cells of column 0 take the column-header style unless their style
					' already equals the subtotal style.
					If .Rows.Fixed > 0 AndAlso MyFixedColumnCount > 0 Then
						CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
						If Not CellRange.StyleNew.Equals(StyleSubTotalsGroup) Then
							CellRange.Style = SourceHeaderColCellStyle
						End If
					End If
					sSubtotalText = ""
					sSubtotalsFormula = "Sum"
					eSubtotalsFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum

					' The grouping column is found by matching its member caption, read from the
					' first data row, against sSubtotalsGroupingColumn; the index is taken after
					' the column insert. If there is no match, grouping is turned off.
					lColIndex2 = -1
					If Not String.IsNullOrEmpty(sSubtotalsGroupingColumn) Then
						For i = 0 To .Cols.Count - 1
							sSubtotalText = GetFastMembersSubTotals(MySourceGridControl, mvarFixedRowCount, i, Nothing)
							If sSubtotalText = sSubtotalsGroupingColumn Then
								SubtotalsGroupingColumn = i
								lColIndex2 = i
								Exit For
							End If
						Next
					End If
					If lColIndex2 = -1 Then
						DoIHaveSubtotalsGrouping = False
					End If
					sSubtotalText = ""
					If DoIHaveSubtotalsGrouping AndAlso SubtotalsGroupingColumn > 0 Then
						If Me.DoIHaveSubtotalsColumnsType Then
							' For each data column, an entry in SubTotalsColTypes keyed by its
							' caption is split on the separator. When there are exactly two parts,
							' the second part chooses Sum, Count or Avg, and any other text or a
							' missing entry keeps Sum.
							For j = mvarFixedColumnCount + 1 To .Cols.Count - 1
								sSubtotalText = GetFastMembersSubTotals(MySourceGridControl, mvarFixedRowCount, j, Nothing)

								sSubtotalsFormula = "Sum"
								eSubtotalsFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
								If Me.SubTotalsColTypes.Contains(sSubtotalText) Then
									myFGGridChildrenid = Split(SubTotalsColTypes.Item(sSubtotalText), "|€|€|")
									If (myFGGridChildrenid.Length = 2) Then
										sSubtotalsFormula = myFGGridChildrenid(1)
										If sSubtotalsFormula = "Sum" Then
											eSubtotalsFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
										ElseIf sSubtotalsFormula = "Count" Then
											eSubtotalsFunc = C1.Win.C1FlexGrid.AggregateEnum.Count
										ElseIf sSubtotalsFormula = "Avg" Then
											eSubtotalsFunc = C1.Win.C1FlexGrid.AggregateEnum.Average
										End If
									End If
								End If
								
								' Level 0 groups on the empty column 0, so every row falls in one
								' group and this level is the grand total.
								.Subtotal(eSubtotalsFunc, 0, 0, j, "")

								' With grouping, levels 1..mvarFixedColumnCount are built. Each
								' level groups on its own header column, except the innermost
								' level, which groups on the chosen grouping column. For 3 header
								' columns that means levels 1 and 2 group on columns 1 and 2, and
								' level 3 groups on SubtotalsGroupingColumn.
								For i = 1 To MyFixedColumnCount - 1
									If i = MyFixedColumnCount - 1 Then
										.Subtotal(eSubtotalsFunc, i, SubtotalsGroupingColumn, SubtotalsGroupingColumn, j, "")
									Else
										.Subtotal(eSubtotalsFunc, i, i, j, "")
									End If
								Next
							Next
						Else
							For j = mvarFixedColumnCount + 1 To .Cols.Count - 1
								.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, j, "")
								For i = 1 To MyFixedColumnCount - 1
									If i = MyFixedColumnCount - 1 Then
										.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, i, SubtotalsGroupingColumn, SubtotalsGroupingColumn, j, "")
									Else
										.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, i, i, j, "")
									End If
								Next
							Next
						End If
					Else
						If Me.DoIHaveSubtotalsColumnsType Then
							For j = mvarFixedColumnCount + 1 To .Cols.Count - 1
								sSubtotalText = GetFastMembersSubTotals(MySourceGridControl, mvarFixedRowCount, j, Nothing)
								sSubtotalsFormula = "Sum"
								eSubtotalsFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
								If Me.SubTotalsColTypes.Contains(sSubtotalText) Then
									myFGGridParentid = Split(SubTotalsColTypes.Item(sSubtotalText), "|€|€|")
									If (myFGGridParentid.Length = 2) Then
										sSubtotalsFormula = myFGGridParentid(1)
										If sSubtotalsFormula = "Sum" Then
											eSubtotalsFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
										ElseIf sSubtotalsFormula = "Count" Then
											eSubtotalsFunc = C1.Win.C1FlexGrid.AggregateEnum.Count
										ElseIf sSubtotalsFormula = "Avg" Then
											eSubtotalsFunc = C1.Win.C1FlexGrid.AggregateEnum.Average
										End If
									End If
								End If
								.Subtotal(eSubtotalsFunc, 0, 0, j, "")
								' Without grouping, the loop stops one level earlier, so the
								' innermost header column (column 3 when there are 3 header
								' columns) stays as detail rows with no subtotal.
								For i = 1 To MyFixedColumnCount - 2
									.Subtotal(eSubtotalsFunc, i, i, j, "")
								Next
							Next
						Else
							For j = mvarFixedColumnCount + 1 To .Cols.Count - 1
								.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, j, "")
								For i = 1 To MyFixedColumnCount - 2
									.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, i, i, j, "")
								Next
							Next
						End If
					End If
					Try
						' lColIndex is the innermost header column, used for reading labels; k
						' widens the labelled header range by one column when the grouping column
						' lies at or beyond FixedColumnCount.
						lColIndex = MyFixedColumnCount - 1
						k = 0
						If Me.DoIHaveSubtotalsGrouping AndAlso SubtotalsGroupingColumn >= Me.FixedColumnCount Then
							k = 1
						End If
						' Only node rows, meaning the subtotal rows inserted above, are visited;
						' data rows are left as they are.
						For i = mvarFixedRowCount To .Rows.Count - 1
							If .Rows(i).IsNode Then
								For j = 1 To .Cols.Count - 1
									If j <= (mvarFixedColumnCount - 1) + k Then
										myTmpData = ""
										SubtotalsShow_Row_Data = 0
										SubtotalsShow_Row_DataAfter = 0

										' A node with no child nodes sits right next to its data,
										' so its label is read from the adjacent row, at the
										' column that matches the node's level.
										If .Rows(i).Node.LastChild Is Nothing Then
											Try
												SubtotalsShow_Row_Data = .Rows(i).Node.Row.Index
												SubtotalsShow_Row_DataAfter = .Rows(i).Node.Level
												' At the innermost level with grouping, the caption
												' comes from the grouping column rather than from
												' the level's own column.
												If Me.DoIHaveSubtotalsGrouping AndAlso lColIndex = .Rows(i).Node.Level Then
													SubtotalsShow_Row_DataAfter = SubtotalsGroupingColumn
												End If
												If bShowNumbers Then
													myTmpData = .GetData(SubtotalsShow_Row_Data - 1, SubtotalsShow_Row_DataAfter).ToString
												Else
													myTmpData = .GetData(SubtotalsShow_Row_Data + 1, SubtotalsShow_Row_DataAfter).ToString
												End If

											Catch var_ex
											End Try
										Else
											Try

												myTmpData = ""
												If bShowNumbers Then
													SubtotalsShow_Row_Data = .Rows(i).Node.LastChild.Row.Index

													' A node with child nodes steps from its last or
													' first child by (lColIndex-1-Level) rows to reach a
													' data row. For example, with lColIndex 3 and level
													' 1 the step is 1 row. Level-0 nodes read nothing,
													' so the grand total is labelled just "Total ".
													If .Rows(i).Node.Level <> 0 Then
														myTmpData = .GetData(SubtotalsShow_Row_Data - ((lColIndex - 1) - .Rows(i).Node.Level), .Rows(i).Node.Level).ToString
													End If

												Else
													SubtotalsShow_Row_Data = .Rows(i).Node.FirstChild.Row.Index
													If .Rows(i).Node.Level <> 0 Then
														myTmpData = .GetData(SubtotalsShow_Row_Data + ((lColIndex - 1) - .Rows(i).Node.Level), .Rows(i).Node.Level).ToString
													End If
												End If
											Catch ervar_ex
												i3 = 0
											End Try
										End If

										' In header columns, the cell at the node's own level gets
										' the "Total ..." text, deeper columns get the subtotal
										' header style, and shallower columns keep the ordinary
										' header style.
										If j = .Rows(i).Node.Level Then
											.SetData(i, .Rows(i).Node.Level, "Total " & myTmpData)
											.SetCellStyle(i, j, NewHeaderSubtotalsStyle)
										ElseIf j > .Rows(i).Node.Level Then
											.SetCellStyle(i, j, NewHeaderSubtotalsStyle)
                                        Else
                                            .SetCellStyle(i, j, SourceHeaderColCellStyle)
                                        End If
									Else
										' Data cells are styled according to the measure found
										' from the column's caption. A non-numeric measure also
										' has its aggregated text blanked, and a failed lookup
										' leaves the cell unstyled.
										If j >= MyFixedColumnCount AndAlso j <= MySourceGridControl.Cols.Count Then
											MyQueryMeasure = Nothing
											Try
												MyQueryMeasure = GetFastQueryMeasure(MySourceGridControl, mvarFixedRowCount, j)
											Catch er
											End Try
											If Not MyQueryMeasure Is Nothing Then
												If MyQueryMeasure.IsNumeric Then
                                                    SetOnlyCellStyleSubTotalsOnly(MySourceGridControl, MyQueryMeasure, i, j, StyleSubTotalsGroup1, "This_My_Style_SubTotal_")
                                                Else
                                                    SetOnlyCellStyleSubTotals(MySourceGridControl, MyQueryMeasure, i, j, StyleSubTotalsGroup1, "This_My_Style_SubTotal_")
                                                    MySourceGridControl.Item(i, j) = ""
                                                End If
                                            End If
										Else
											.SetCellStyle(i, j, NewHeaderSubtotalsStyle)
										End If
									End If

                                Next
							End If
						Next
					Catch er2
						' Any error during labelling stops the pass for the remaining rows;
						' subtotals that were already inserted stay in the grid.
						MessageBox.Show("CubePlayer SubTotals Partial, Simple - new", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
					End Try
				' No subtotals are inserted in columns-total mode.
				Case DisplayModeEnum.Display_ColumnsTotal

			End Select
			' Columns are autosized after the tree pass and the labelling, so the widths account
			' for the "Total ..." texts.
			Call GridExpandTreeSubtotals(MySourceGridControl)
			For i = 0 To .Cols.Count - 1
				.AutoSizeCol(i)
			Next
			.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Complete
			Select Case Me.DisplayMode
				Case DisplayModeEnum.Display_Topdown, DisplayModeEnum.Display_Bottomup
					' Tree.Show(1) leaves levels 0 and 1 expanded and collapses the deeper levels.
					.Tree.Show(1)
				Case DisplayModeEnum.Display_ColumnsTotal
					.Tree.Show(1)
					MySourceGridControl.Cols(0).Visible = True
			End Select
			' The corner cell is reset to the row-header style after all the column-0 styling
			' above.
			.SetCellStyle(0, 0, SourceHeaderRowCellStyle)
			.Redraw = True
		End With
		Call SetFiltersOnGridOff(MySourceGridControl)
	End Sub
End Class
End Namespace
