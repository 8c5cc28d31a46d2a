' Ranks values by descending size and writes the ranks into a C1FlexGrid, either for one query
' row, one query column or one plain grid column. The two cell-based routines follow the same
' path. They gather the matching QueryTableCell entries from mvarDataArray as clones and order the
' clones with a pairwise swap sort. They number the clones from 1 and copy each number back into
' CellRank on the live cell, then repaint every ranked cell with a per-measure "#,###" style.
' Because that repaint loop visits all of mvarDataArray, CellRank values stored by earlier calls
' are drawn again too. The extra-column routine works only on grid contents, ranking the rows
' below mvarFixedRowCount in place.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CommonDefinitions
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext


	Partial Public Class QueryStaticResult
		Implements ITableResult

#Region " Protected Fields "
#End Region

#Region " ITableResult Implementation "

		''' <summary>
		''' Rank calculation
		''' </summary>
		Private Sub CalculateRowRank(ByRef MyGridControl As C1FlexGrid, ByVal MyCheckRow As Integer, Optional ByVal MyCalculate As Boolean = True)
			' Ranks the cells whose CellRowOriginal equals MyCheckRow across their columns. With
			' no data array or no matching cell it returns without touching the grid.
			If mvarDataArray Is Nothing Then Exit Sub
			Dim myOrderArray As QueryTableCell() = Nothing
			For rowCount As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
				For colCount = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
					Dim myCell As QueryTableCell = CType(mvarDataArray.GetValue(rowCount, colCount), QueryTableCell)
					If Not myCell Is Nothing AndAlso myCell.CellRowOriginal = MyCheckRow Then
						If myOrderArray Is Nothing Then
							ReDim myOrderArray(0)
						Else
							ReDim Preserve myOrderArray(myOrderArray.GetUpperBound(0) + 1)
						End If
						' Only clones are collected, so the sorting and the ValueOriginal
						' overwrite below leave the cells in mvarDataArray as they are.
						' Non-numeric cells enter the ranking with value 0 and so sink towards the
						' bottom.
						myOrderArray(myOrderArray.GetUpperBound(0)) = myCell.Clone(False)
						myOrderArray(myOrderArray.GetUpperBound(0)).ValueOriginal = 0
						If myCell.IsNumericCell Then
							myOrderArray(myOrderArray.GetUpperBound(0)).ValueOriginal = myCell.ValueOriginal
						End If
					End If
				Next
			Next
			If myOrderArray Is Nothing Then Exit Sub
			' Descending swap sort: each later entry larger than the one at K1 trades places with
			' it. Example: values 5, 9, 0 become 9, 5, 0 on the first pass and stay so, giving
			' ranks 1, 2, 3. Equal values still receive distinct consecutive ranks.
			If myOrderArray.Length > 1 Then
				For K1 As Integer = myOrderArray.GetLowerBound(0) To myOrderArray.GetUpperBound(0) - 1
					For K2 As Integer = K1 + 1 To myOrderArray.GetUpperBound(0)
						If CDbl(myOrderArray(K1).ValueOriginal) < CDbl(myOrderArray(K2).ValueOriginal) Then
							Dim H1 As QueryTableCell = myOrderArray(K1)
							myOrderArray(K1) = myOrderArray(K2)
							myOrderArray(K2) = H1
						End If
					Next
				Next
			End If
			' Ranks run from 1 to n in sorted order, so the largest value gets 1.
			Dim rank As Integer = 1
			Dim rowcount1 As Integer = FixedColumnCount
			For rankCount = myOrderArray.GetLowerBound(0) To myOrderArray.GetUpperBound(0)
				myOrderArray(rankCount).CellRank = rank
				rowcount1 += 1
				rank += 1
			Next
			' Copies each rank back to the live cell of the checked row by matching
			' CellColumnOriginal, because the sorted entries are clones and not the cells held in
			' the array.
			For rowCount As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
				For colCount = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
					Dim myCell As QueryTableCell = CType(mvarDataArray.GetValue(rowCount, colCount), QueryTableCell)
					If Not myCell Is Nothing AndAlso myCell.CellRowOriginal = MyCheckRow Then
						For rankCount1 = myOrderArray.GetLowerBound(0) To myOrderArray.GetUpperBound(0)
							If myCell.CellColumnOriginal = myOrderArray(rankCount1).CellColumnOriginal Then
								myCell.CellRank = myOrderArray(rankCount1).CellRank
								Exit For
							End If
						Next
					End If
				Next
			Next
			With MyGridControl
				If Not mvarDataArray Is Nothing Then
					' Array indices are used directly as grid row and column, so mvarDataArray
					' must share the grid's coordinates. Every cell with a nonzero CellRank is
					' drawn, not just the checked row, and empty array slots blank their grid
					' cell.
					For rowCount As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
						For colCount = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
							Dim myCell As QueryTableCell = CType(mvarDataArray.GetValue(rowCount, colCount), QueryTableCell)
							If Not myCell Is Nothing Then
								If myCell.CellRank <> 0 Then
									' Numeric measures show the rank in place of the value. Other
									' measures keep showing their original value but still receive
									' the rank style.
									If myCell.QueryMeasure.IsNumeric Then
										.Item(rowCount, colCount) = myCell.CellRank
									Else
										If Not myCell.ValueOriginal Is Nothing Then .Item(rowCount, colCount) = myCell.ValueOriginal
									End If

									Dim myCellStyle As CellStyle = .GetCellStyle(rowCount, colCount)
									Dim myFormattedCellStyle As CellStyle = Nothing
									' One style per measure name: the first ranked cell of a
									' measure creates it from that cell's current style, and later
									' cells reuse it. Its base look therefore comes from whichever
									' cell created it.
									If Not .Styles("diss_data_Bit_Rank_Botom_" & myCell.QueryMeasure.MeasureName) Is Nothing Then
										myFormattedCellStyle = .Styles("diss_data_Bit_Rank_Botom_" & myCell.QueryMeasure.MeasureName)
									Else
										myFormattedCellStyle = .Styles.Add("diss_data_Bit_Rank_Botom_" & myCell.QueryMeasure.MeasureName, myCellStyle)
									End If
									myFormattedCellStyle.Format = "#,###"
									.SetCellStyle(rowCount, colCount, myFormattedCellStyle)
								End If
							Else
								.Item(rowCount, colCount) = ""
							End If
						Next
					Next
				End If
			End With
		End Sub
		''' <summary>
		''' Ranks the values shown in grid column MyColumn for every non-fixed row and overwrites
		''' those values with their ranks, counting non-numeric entries as 0. It reads only the
		''' grid, not mvarDataArray. Any exception ends the method without reaching the caller.
		''' </summary>
		Private Sub CalculateExtraColumnRank(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer, Optional ByVal MyCalculate As Boolean = True)
			Try

				Dim myOrderArray As RankSetter() = Nothing
				With MyGridControl
					For rowCount As Integer = Me.mvarFixedRowCount To .Rows.Count - 1
						If myOrderArray Is Nothing Then
							ReDim myOrderArray(0)
						Else
							ReDim Preserve myOrderArray(myOrderArray.GetUpperBound(0) + 1)
						End If
						' Index records the grid row so that each rank can be written back after
						' sorting has reordered the entries.
						myOrderArray(myOrderArray.GetUpperBound(0)) = New RankSetter
						myOrderArray(myOrderArray.GetUpperBound(0)).Index = rowCount
						myOrderArray(myOrderArray.GetUpperBound(0)).Rank = 0
						If CommonRoutines.IsNumericVariant(.Item(rowCount, MyColumn)) Then
							myOrderArray(myOrderArray.GetUpperBound(0)).Value = CDbl(.Item(rowCount, MyColumn))
						Else
							myOrderArray(myOrderArray.GetUpperBound(0)).Value = 0
						End If
					Next

					' The array is still Nothing only when the grid has no rows below the fixed
					' rows.
					If myOrderArray Is Nothing Then Exit Sub
					If myOrderArray.Length > 1 Then
						For K1 As Integer = myOrderArray.GetLowerBound(0) To myOrderArray.GetUpperBound(0) - 1
							For K2 As Integer = K1 + 1 To myOrderArray.GetUpperBound(0)
								If myOrderArray(K1).Value < myOrderArray(K2).Value Then
									Dim H1 As RankSetter = myOrderArray(K1)
									myOrderArray(K1) = myOrderArray(K2)
									myOrderArray(K2) = H1
								End If
							Next
						Next
					End If
					Dim rank As Integer = 1
					For rankCount = myOrderArray.GetLowerBound(0) To myOrderArray.GetUpperBound(0)
						myOrderArray(rankCount).Rank = rank
						rank += 1
					Next
					' Writes each rank to the row recorded in Index. For example, rows 2, 3 and 4
					' holding 10, 30 and 20 sort to 30, 20, 10 and receive 3, 1 and 2.
					For rowCount As Integer = Me.mvarFixedRowCount To .Rows.Count - 1
						For rankCount1 = myOrderArray.GetLowerBound(0) To myOrderArray.GetUpperBound(0)
							If myOrderArray(rankCount1).Index = rowCount Then
								.Item(rowCount, MyColumn) = myOrderArray(rankCount1).Rank
								Exit For
							End If
						Next
					Next
				End With
			Catch ex As Exception

			End Try
		End Sub
		Private Sub CalculateColumnRank(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer, Optional ByVal MyCalculate As Boolean = True)
			' Column counterpart of CalculateRowRank: ranks the cells whose CellColumnOriginal
			' equals MyColumn down their rows, using the same zero for non-numeric cells and the
			' same descending order.
			If mvarDataArray Is Nothing Then Exit Sub
			Dim myOrderArray As QueryTableCell() = Nothing

			For rowCount As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
				For colCount = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
					Dim myCell As QueryTableCell = CType(mvarDataArray.GetValue(rowCount, colCount), QueryTableCell)
					If Not myCell Is Nothing AndAlso myCell.CellColumnOriginal = MyColumn Then
						If myOrderArray Is Nothing Then
							ReDim myOrderArray(0)
						Else
							ReDim Preserve myOrderArray(myOrderArray.GetUpperBound(0) + 1)
						End If
						myOrderArray(myOrderArray.GetUpperBound(0)) = myCell.Clone(False)
						myOrderArray(myOrderArray.GetUpperBound(0)).ValueOriginal = 0
						If myCell.IsNumericCell Then
							myOrderArray(myOrderArray.GetUpperBound(0)).ValueOriginal = myCell.ValueOriginal
						End If
					End If
				Next
			Next
			If myOrderArray Is Nothing Then Exit Sub
			If myOrderArray.Length > 1 Then
				For K1 As Integer = myOrderArray.GetLowerBound(0) To myOrderArray.GetUpperBound(0) - 1
					For K2 As Integer = K1 + 1 To myOrderArray.GetUpperBound(0)
						If CDbl(myOrderArray(K1).ValueOriginal) < CDbl(myOrderArray(K2).ValueOriginal) Then
							Dim H1 As QueryTableCell = myOrderArray(K1)
							myOrderArray(K1) = myOrderArray(K2)
							myOrderArray(K2) = H1
						End If
					Next
				Next
			End If
			Dim rank As Integer = 1
			Dim rowcount1 As Integer = FixedRowCount
			For rankCount = myOrderArray.GetLowerBound(0) To myOrderArray.GetUpperBound(0)
				myOrderArray(rankCount).CellRank = rank
				rowcount1 += 1
				rank += 1
			Next
			' Matches the ranks back by CellRowOriginal, the row each cell came from, since the
			' sorted entries are clones.
			For rowCount As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
				For colCount = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
					Dim myCell As QueryTableCell = CType(mvarDataArray.GetValue(rowCount, colCount), QueryTableCell)
					If Not myCell Is Nothing AndAlso myCell.CellColumnOriginal = MyColumn Then
						For rankCount1 = myOrderArray.GetLowerBound(0) To myOrderArray.GetUpperBound(0)
							If myCell.CellRowOriginal = myOrderArray(rankCount1).CellRowOriginal Then
								myCell.CellRank = myOrderArray(rankCount1).CellRank
								Exit For
							End If
						Next
					End If
				Next
			Next
			With MyGridControl
				If Not mvarDataArray Is Nothing Then
					For rowCount As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
						For colCount = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
							Dim myCell As QueryTableCell = CType(mvarDataArray.GetValue(rowCount, colCount), QueryTableCell)
							If Not myCell Is Nothing Then
								If myCell.CellRank <> 0 Then
									If myCell.QueryMeasure.IsNumeric Then
										.Item(rowCount, colCount) = myCell.CellRank
									Else
										If Not myCell.ValueOriginal Is Nothing Then .Item(rowCount, colCount) = myCell.ValueOriginal
									End If

									Dim myCellStyle As CellStyle = .GetCellStyle(rowCount, colCount)
									Dim myFormattedCellStyle As CellStyle = Nothing
									' Uses a different style-name prefix from the row ranking, so
									' column-ranked and row-ranked cells of one measure keep
									' separate styles.
									If Not .Styles("diss_data_Bit_Rank_" & myCell.QueryMeasure.MeasureName) Is Nothing Then
										myFormattedCellStyle = .Styles("diss_data_Bit_Rank_" & myCell.QueryMeasure.MeasureName)
									Else
										myFormattedCellStyle = .Styles.Add("diss_data_Bit_Rank_" & myCell.QueryMeasure.MeasureName, myCellStyle)
									End If
									myFormattedCellStyle.Format = "#,###"
									.SetCellStyle(rowCount, colCount, myFormattedCellStyle)
								End If
							Else
								.Item(rowCount, colCount) = ""
							End If
						Next
					Next
				End If
			End With
		End Sub

#End Region

	End Class

End Namespace
