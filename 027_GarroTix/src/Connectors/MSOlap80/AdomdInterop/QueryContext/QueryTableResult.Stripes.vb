' Applies display settings to a C1FlexGrid that shows a query table: it unhides rows or columns,
' hides the data columns, sets data-row heights and paints colored stripes. Stripes are painted
' either every N rows or columns from a start offset, or in bands that flip whenever the member
' unique name in one hierarchy header cell changes. Each striped cell gets a named CellStyle from
' the grid's Styles collection, reused or added, filled from the cell's current style through
' CellStyleClone and then given the requested back and fore colors. The methods share the class's
' FixedRowCount, FixedColumnCount, RowCount, ColumnCount and Stripes* settings, and they set the
' DidWeHaveStripesRow or DidWeHaveStripesCol flag. All the work runs inside Try blocks with empty
' Catch clauses, so an out-of-range index silently stops a pass partway through.
Imports C1.Win.C1FlexGrid
Imports C1.Win
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
	Inherits QueryResult
	Implements ITableResult

#Region "TABLE extended properties"
#Region "TABLE UnHide Col/Row methods"
	''' <summary>
	''' With UnHideAll set, every column or every row is shown, fixed ones included, and RowColIndex
	''' is ignored. Otherwise columns come from the current selection and a row comes from
	''' RowColIndex.
	''' </summary>
	Public Sub SetTableExtendedTableProperties_UnHideRowCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal RowColIndex As Integer, ByVal IsItColumn As Boolean, ByVal UnHideAll As Boolean)
		Try
			If UnHideAll = True Then
				If IsItColumn = True Then
					With MyGridControl
						Dim oCol As C1.Win.C1FlexGrid.Column
						For Each oCol In .Cols
							oCol.Visible = True
						Next
					End With
				Else
					With MyGridControl
						Dim oRow As C1.Win.C1FlexGrid.Row
						For Each oRow In .Rows
							oRow.Visible = True
						Next
					End With
				End If
			Else
				If IsItColumn = True Then
					With MyGridControl
						'USES THE SELECTED COLUMNS
						Dim aStart As Integer = .Selection.c1
						Dim aEnd As Integer = .Selection.c2
						Dim aIter As Integer
						For aIter = aStart To aEnd
							' Only columns that are actually hidden are shown and passed to the
							' list routine, so visible columns inside the selection are left
							' alone; if Selection.c1 is greater than c2 the loop does nothing.
							If .Cols(aIter).Visible = False Then
								.Cols(aIter).Visible = True
								Dim aStr As String = GetColumnTuplesString(MyGridControl, aIter)
								SetTableExtendedTableProperties_UnpaqAndRemoveFromList(MyGridControl, aStr, aStr, False)
							End If
						Next
					End With
				Else
					' The row path shows just this one row and does not touch the list that the
					' column path updates.
					MyGridControl.Rows(RowColIndex).Visible = True
				End If
			End If
		Catch ex As Exception
		End Try
	End Sub
#End Region
#Region "TABLE Change Row height"
	''' <summary>
	''' Hides only the data columns and leaves the header columns visible; with FixedColumnCount 2
	''' and ColumnCount 3, columns 2, 3 and 4 are hidden.
	''' </summary>
	Private Sub SetTableExtendedTableProperties_ColapsExpandExtraColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
		Try
			Dim iColIter As Integer
			For iColIter = FixedColumnCount To FixedColumnCount + ColumnCount - 1
				MyGridControl.Cols(iColIter).Visible = False
			Next

		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Covers the data rows plus the sum rows after them; with FixedRowCount 1, RowCount 10 and
	''' SumRowCount 2, rows 1 through 12 get RowHeight and the header rows keep their height.
	''' </summary>
	Public Sub SetTableExtendedTableProperties_SetRowHeight(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
		Try
			Dim l As Integer
			For l = FixedRowCount To Me.FixedRowCount + RowCount + Me.SumRowCount - 1
				MyGridControl.Rows(l).Height = RowHeight
			Next l

		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Paints fixed-step row stripes across the row-header columns and the data columns, with every
	''' striped cell taking the Bcolor and Fcolor passed in.
	''' </summary>
	Private Sub StripesDoWork(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As System.Drawing.Color, ByVal Fcolor As System.Drawing.Color, Optional ByVal Type As String = "")
		Dim nStyle As C1.Win.C1FlexGrid.CellStyle
		Dim tStyle As C1.Win.C1FlexGrid.CellStyle
		Dim f_style As C1.Win.C1FlexGrid.CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
		Dim f_style_col As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
		Dim mStyle As C1.Win.C1FlexGrid.CellStyle = StyleData(MyGridControl, "DataStyle")
		Dim l As Integer
		Dim k As Integer
		Dim iRowIter As Integer
		Dim iColIter As Integer
		Try

			' StripesRowStart is 1-based within the data rows; with Rows.Fixed 1, StripesRowStart
			' 2, StripesStep 2 and RowCount 6 the striped rows are 2, 4 and 6.
			For iRowIter = MyGridControl.Rows.Fixed + (Me.StripesRowStart - 1) To MyGridControl.Rows.Fixed + RowCount - 1 Step StripesStep
				' StripesHierarchyStart is 1-based, so the header columns painted run from that
				' column to the last fixed column; the flag is set only when at least one row and
				' one such column are in range.
				For iColIter = StripesHierarchyStart - 1 To FixedColumnCount - 1
					DidWeHaveStripesRow = True
					tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
					' A header cell with no style of its own starts from the column header style,
					' so it is still painted.
					If tStyle Is Nothing Then tStyle = f_style_col
					If tStyle Is Nothing Then
					Else
						' Cells that share a style name share one CellStyle object, so its colors
						' are whatever the last write to that name set, for every cell that uses
						' it.
						If Not MyGridControl.Styles("NRMS_xdataH_R__C_") Is Nothing Then
							nStyle = MyGridControl.Styles("NRMS_xdataH_R__C_")
							nStyle = CellStyleClone(nStyle, tStyle)
						Else
							nStyle = MyGridControl.Styles.Add("NRMS_xdataH_R__C_", tStyle)
						End If
						nStyle.BackColor = Bcolor
						nStyle.ForeColor = Fcolor
						MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
					End If
				Next
				tStyle = Nothing
				For iColIter = FixedColumnCount To FixedColumnCount + ColumnCount - 1
					tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
					' A data cell with no style of its own is skipped and keeps its default look;
					' k is not read afterwards.
					If tStyle Is Nothing Then
						k = 0
					Else
						' The format is part of the style name, so cells with different number
						' formats keep separate styles; Format "N2" gives the name
						' NRMS_xdata_xdata_RD_N2_C_. A format of Nothing is replaced with an empty
						' string on the cell's own style.
						If tStyle.Format Is Nothing Then tStyle.Format = ""
						If Not MyGridControl.Styles("NRMS_xdata_xdata_RD_" + tStyle.Format + "_C_") Is Nothing Then
							nStyle = MyGridControl.Styles("NRMS_xdata_xdata_RD_" + tStyle.Format + "_C_")
							nStyle = CellStyleClone(nStyle, tStyle)
						Else
							nStyle = MyGridControl.Styles.Add("NRMS_xdata_xdata_RD_" + tStyle.Format + "_C_", tStyle)
						End If
						nStyle.BackColor = Bcolor
						nStyle.ForeColor = Fcolor
						MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
					End If
				Next
			Next
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Column counterpart of StripesDoWork: it paints every StripesStep_Col-th data column down
	''' through the column-header rows and all the data rows.
	''' </summary>
	Private Sub StripesDoWork_Columns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As System.Drawing.Color, ByVal Fcolor As System.Drawing.Color, Optional ByVal Type As String = "")
		Dim nStyle As C1.Win.C1FlexGrid.CellStyle
		Dim tStyle As C1.Win.C1FlexGrid.CellStyle
		Dim f_style As C1.Win.C1FlexGrid.CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
		Dim f_style_col As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
		Dim mStyle As C1.Win.C1FlexGrid.CellStyle = StyleData(MyGridControl, "DataStyle")
		Dim l As Integer
		Dim k As Integer
		Dim iRowIter As Integer
		Dim iColIter As Integer
		Try

			' With mvarFixedColumnCount 2, StripesColStart 1, StripesStep_Col 3 and ColumnCount 7,
			' the striped columns are 2, 5 and 8.
			For iColIter = mvarFixedColumnCount + (StripesColStart - 1) To mvarFixedColumnCount + ColumnCount - 1 Step StripesStep_Col
				For iRowIter = StripesHierarchyStart_Col - 1 To FixedRowCount - 1
					DidWeHaveStripesCol = True
					tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
					If tStyle Is Nothing Then tStyle = f_style_col
					If tStyle Is Nothing Then
					Else
						' The names carry a C, so column stripes use style objects separate from
						' the row-stripe styles; a cell in both gets the colors of whichever
						' painter runs last.
						If Not MyGridControl.Styles("NRMS_xdataHC_R__C_") Is Nothing Then
							nStyle = MyGridControl.Styles("NRMS_xdataHC_R__C_")
							nStyle = CellStyleClone(nStyle, tStyle)
						Else
							nStyle = MyGridControl.Styles.Add("NRMS_xdataHC_R__C_", tStyle)
						End If
						nStyle.BackColor = Bcolor
						nStyle.ForeColor = Fcolor
						MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
					End If
				Next
				tStyle = Nothing
				For iRowIter = FixedRowCount To FixedRowCount + RowCount - 1
					tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
					If tStyle Is Nothing Then
						k = 0
					Else
						If tStyle.Format Is Nothing Then tStyle.Format = ""
						If Not MyGridControl.Styles("NRMS_xdata_xdataC_RD_" + tStyle.Format + "_C_") Is Nothing Then
							nStyle = MyGridControl.Styles("NRMS_xdata_xdataC_RD_" + tStyle.Format + "_C_")
							nStyle = CellStyleClone(nStyle, tStyle)
						Else
							nStyle = MyGridControl.Styles.Add("NRMS_xdata_xdataC_RD_" + tStyle.Format + "_C_", tStyle)
						End If
						nStyle.BackColor = Bcolor
						nStyle.ForeColor = Fcolor
						MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
					End If
				Next
			Next
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Paints row bands that alternate each time the member shown in the header column
	''' StripesHierarchyStart changes, so rows under the same member share a band.
	''' </summary>
	Private Sub StripesDoWorkH(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As System.Drawing.Color, ByVal Fcolor As System.Drawing.Color, Optional ByVal Type As String = "")

		' In the flat drilled display the header user data is a QueryTableParserMember instead of
		' an AdomdClient Member, so that mode uses the variant that reads that type.
		If Me.DisplayMode = DisplayModeEnum.Full_FlatDrilled Then
			StripesDoWorkH_Full(MyGridControl, Bcolor, Fcolor, Type)
		Else

			Dim nStyle As C1.Win.C1FlexGrid.CellStyle
			Dim tStyle As C1.Win.C1FlexGrid.CellStyle
			Dim f_style As C1.Win.C1FlexGrid.CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
			Dim f_style_col As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
			Dim mStyle As C1.Win.C1FlexGrid.CellStyle = StyleData(MyGridControl, "DataStyle")
			Dim l As Integer
			Dim k As Integer
			Dim iRowIter As Integer
			Dim iColIter As Integer
			Dim bSwitched As Boolean = False
			Dim bRset As Boolean = False
			Dim mStripesHierarchyStart As Integer
			mStripesHierarchyStart = StripesHierarchyStart - 1
			Dim s As String = ""
			Dim f As String = ""

			Try
				' The reference name is seeded from the first data row, so the scan does not count
				' that row as a change, and the first band is left unpainted.
				If TypeOf MyGridControl.GetUserData(MyGridControl.Rows.Fixed, StripesHierarchyStart - 1) Is Member Then
					Dim oProp As Member = CType(MyGridControl.GetUserData(MyGridControl.Rows.Fixed, StripesHierarchyStart - 1), Member)
					f = oProp.UniqueName
				End If
				For iRowIter = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
					' If a row's user data is not a Member, s keeps the previous value and the row
					' stays in the current band.
					If TypeOf MyGridControl.GetUserData(iRowIter, StripesHierarchyStart - 1) Is Member Then
						Dim oProp As Member = CType(MyGridControl.GetUserData(iRowIter, StripesHierarchyStart - 1), Member)
						s = oProp.UniqueName
					End If
					' Members A, A, B, B, C flip the state on the third and fifth rows, so only
					' the two B rows are painted.
					If s <> f Then
						bSwitched = Not bSwitched
						f = s
					End If
					If bSwitched = True Then
						' Only the single hierarchy header column is painted, unlike the
						' fixed-step painter, which covers the whole range of header columns.
						For iColIter = StripesHierarchyStart - 1 To StripesHierarchyStart - 1
							DidWeHaveStripesRow = True
							tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
							If tStyle Is Nothing Then tStyle = f_style_col
							If tStyle Is Nothing Then
							Else
								' Type is added to every style name, so callers that pass
								' different Type values keep separate style objects and colors.
								If Not MyGridControl.Styles("NRMS_xdataH_R_" + Type + "_C_") Is Nothing Then
									nStyle = MyGridControl.Styles("NRMS_xdataH_R_" + Type + "_C_")
									nStyle = CellStyleClone(nStyle, tStyle)
								Else
									nStyle = MyGridControl.Styles.Add("NRMS_xdataH_R_" + Type + "_C_", tStyle)
								End If
								nStyle.BackColor = Bcolor
								nStyle.ForeColor = Fcolor
								MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
							End If
						Next
						tStyle = Nothing
						For iColIter = FixedColumnCount To FixedColumnCount + ColumnCount - 1
							tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
							If tStyle Is Nothing Then
								k = 0
							Else
								If tStyle.Format Is Nothing Then tStyle.Format = ""
								If Not MyGridControl.Styles("NRMS_xdata_xdata_RD_" + tStyle.Format + Type + "_C_") Is Nothing Then
									nStyle = MyGridControl.Styles("NRMS_xdata_xdata_RD_" + tStyle.Format + Type + "_C_")
									nStyle = CellStyleClone(nStyle, tStyle)
								Else
									nStyle = MyGridControl.Styles.Add("NRMS_xdata_xdata_RD_" + tStyle.Format + Type + "_C_", tStyle)
								End If
								nStyle.BackColor = Bcolor
								nStyle.ForeColor = Fcolor
								MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
							End If
						Next
						' Column 0 holds row numbers when DoIHaveRowNumbers is set. It uses the
						' data style name for its format, so it shares a style object with data
						' cells of the same format.
						If DoIHaveRowNumbers = True Then
							tStyle = MyGridControl.GetCellStyle(iRowIter, 0)
							If tStyle Is Nothing Then
								k = 0
							Else
								If tStyle.Format Is Nothing Then tStyle.Format = ""
								If Not MyGridControl.Styles("NRMS_xdata_xdata_RD_" + tStyle.Format + Type + "_C_") Is Nothing Then
									nStyle = MyGridControl.Styles("NRMS_xdata_xdata_RD_" + tStyle.Format + Type + "_C_")
									nStyle = CellStyleClone(nStyle, tStyle)
								Else
									nStyle = MyGridControl.Styles.Add("NRMS_xdata_xdata_RD_" + tStyle.Format + Type + "_C_", tStyle)
								End If
								nStyle.BackColor = Bcolor
								nStyle.ForeColor = Fcolor
								MyGridControl.SetCellStyle(iRowIter, 0, nStyle)
							End If
						End If

					End If
				Next
			Catch ex As Exception
			End Try
		End If
	End Sub
	''' <summary>
	''' Same banding as StripesDoWorkH for the flat drilled display, with QueryTableParserMember
	''' header data; the row-number column is not painted.
	''' </summary>
	Private Sub StripesDoWorkH_Full(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As System.Drawing.Color, ByVal Fcolor As System.Drawing.Color, Optional ByVal Type As String = "")

		Dim nStyle As C1.Win.C1FlexGrid.CellStyle
		Dim tStyle As C1.Win.C1FlexGrid.CellStyle
		Dim f_style As C1.Win.C1FlexGrid.CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
		Dim f_style_col As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
		Dim mStyle As C1.Win.C1FlexGrid.CellStyle = StyleData(MyGridControl, "DataStyle")
		Dim l As Integer
		Dim k As Integer
		Dim iRowIter As Integer
		Dim iColIter As Integer
		Dim bSwitched As Boolean = False
		Dim bRset As Boolean = False
		Dim mStripesHierarchyStart As Integer
		mStripesHierarchyStart = StripesHierarchyStart - 1
		Dim s As String = ""
		Dim f As String = ""

		Try
			' The reference member comes from the first data row, where the scan below begins,
			' so that row causes no flip, as in StripesDoWorkH.
			If MyGridControl.GetUserData(MyGridControl.Rows.Fixed, StripesHierarchyStart - 1).GetType Is GetType(QueryTableParserMember) Then
				Dim oProp As QueryTableParserMember = CType(MyGridControl.GetUserData(MyGridControl.Rows.Fixed, StripesHierarchyStart - 1), QueryTableParserMember)
				f = oProp.UniqueName
			End If


			For iRowIter = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
				If MyGridControl.GetUserData(iRowIter, StripesHierarchyStart - 1).GetType Is GetType(QueryTableParserMember) Then
					Dim oProp As QueryTableParserMember = CType(MyGridControl.GetUserData(iRowIter, StripesHierarchyStart - 1), QueryTableParserMember)
					s = oProp.UniqueName
				End If
				If s <> f Then
					bSwitched = Not bSwitched
					f = s
				End If
				If bSwitched = True Then
					For iColIter = StripesHierarchyStart - 1 To StripesHierarchyStart - 1
						DidWeHaveStripesRow = True
						tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
						If tStyle Is Nothing Then tStyle = f_style_col
						If tStyle Is Nothing Then
						Else
							If Not MyGridControl.Styles("NRMS_xdataH_R_" + Type + "_C_") Is Nothing Then
								nStyle = MyGridControl.Styles("NRMS_xdataH_R_" + Type + "_C_")
								nStyle = CellStyleClone(nStyle, tStyle)
							Else
								nStyle = MyGridControl.Styles.Add("NRMS_xdataH_R_" + Type + "_C_", tStyle)
							End If
							nStyle.BackColor = Bcolor
							nStyle.ForeColor = Fcolor
							MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
						End If
					Next
					tStyle = Nothing
					For iColIter = FixedColumnCount To FixedColumnCount + ColumnCount - 1
						tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
						If tStyle Is Nothing Then
							k = 0
						Else
							If tStyle.Format Is Nothing Then tStyle.Format = ""
							If Not MyGridControl.Styles("NRMS_xdata_xdata_RD_" + tStyle.Format + Type + "_C_") Is Nothing Then
								nStyle = MyGridControl.Styles("NRMS_xdata_xdata_RD_" + tStyle.Format + Type + "_C_")
								nStyle = CellStyleClone(nStyle, tStyle)
							Else
								nStyle = MyGridControl.Styles.Add("NRMS_xdata_xdata_RD_" + tStyle.Format + Type + "_C_", tStyle)
							End If
							nStyle.BackColor = Bcolor
							nStyle.ForeColor = Fcolor
							MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
						End If
					Next
				End If
			Next
		Catch ex As Exception
		End Try

	End Sub
	''' <summary>
	''' Column version of the banding: data columns alternate each time the member in the
	''' column-header row StripesHierarchyStart_Col changes, and each painted column is colored in
	''' that header cell and all its data rows.
	''' </summary>
	Private Sub StripesDoWorkH_Full_Col(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As System.Drawing.Color, ByVal Fcolor As System.Drawing.Color, Optional ByVal Type As String = "")

		Dim nStyle As C1.Win.C1FlexGrid.CellStyle
		Dim tStyle As C1.Win.C1FlexGrid.CellStyle
		Dim f_style As C1.Win.C1FlexGrid.CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
		Dim f_style_col As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
		Dim mStyle As C1.Win.C1FlexGrid.CellStyle = StyleData(MyGridControl, "DataStyle")
		Dim l As Integer
		Dim k As Integer
		Dim iRowIter As Integer
		Dim iColIter As Integer
		Dim bSwitched As Boolean = False
		Dim bRset As Boolean = False
		Dim mStripesHierarchyStart As Integer
		mStripesHierarchyStart = StripesHierarchyStart_Col - 1
		Dim s As String = ""
		Dim f As String = ""

		Try

			' TypeOf is False for Nothing, so a header cell with no user data leaves the reference
			' name empty instead of throwing.
			If TypeOf MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, mvarFixedColumnCount) Is QueryTableParserMember Then
				Dim oProp As QueryTableParserMember = CType(MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, mvarFixedColumnCount), QueryTableParserMember)
				f = oProp.UniqueName
			End If


			' The scan starts at the same column that seeded the reference name, so the first
			' column does not flip and the first band stays unpainted.
			For iColIter = mvarFixedColumnCount To mvarFixedColumnCount + ColumnCount - 1
				If TypeOf MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, iColIter) Is QueryTableParserMember Then
					Dim oProp As QueryTableParserMember = CType(MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, iColIter), QueryTableParserMember)
					s = oProp.UniqueName
				End If
				If s <> f Then
					bSwitched = Not bSwitched
					f = s
				End If
				If bSwitched = True Then
					For iRowIter = StripesHierarchyStart_Col - 1 To StripesHierarchyStart_Col - 1
						DidWeHaveStripesCol = True
						tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
						If tStyle Is Nothing Then tStyle = f_style_col
						If tStyle Is Nothing Then
						Else
							If Not MyGridControl.Styles("NRMS_xdataHC_R_" + Type + "_C_") Is Nothing Then
								nStyle = MyGridControl.Styles("NRMS_xdataHC_R_" + Type + "_C_")
								nStyle = CellStyleClone(nStyle, tStyle)
							Else
								nStyle = MyGridControl.Styles.Add("NRMS_xdataHC_R_" + Type + "_C_", tStyle)
							End If
							nStyle.BackColor = Bcolor
							nStyle.ForeColor = Fcolor
							MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
						End If
					Next
					tStyle = Nothing
					' Each painted column is colored from the first data row down through RowCount
					' rows; data cells with no style of their own keep their default look.
					For iRowIter = FixedRowCount To FixedRowCount + RowCount - 1
						tStyle = MyGridControl.GetCellStyle(iRowIter, iColIter)
						If tStyle Is Nothing Then
							k = 0
						Else
							If tStyle.Format Is Nothing Then tStyle.Format = ""
							If Not MyGridControl.Styles("NRMS_xdata_xdataC_RD_" + tStyle.Format + Type + "_C_") Is Nothing Then
								nStyle = MyGridControl.Styles("NRMS_xdata_xdataC_RD_" + tStyle.Format + Type + "_C_")
								nStyle = CellStyleClone(nStyle, tStyle)
							Else
								nStyle = MyGridControl.Styles.Add("NRMS_xdata_xdataC_RD_" + tStyle.Format + Type + "_C_", tStyle)
							End If
							nStyle.BackColor = Bcolor
							nStyle.ForeColor = Fcolor
							MyGridControl.SetCellStyle(iRowIter, iColIter, nStyle)
						End If
					Next
				End If
			Next
		Catch ex As Exception
		End Try

	End Sub

#End Region
#End Region


End Class
End Namespace
