' Turns the rows and columns of a static report grid into chart data for a two-dimensional graph
' member. For each measure, each data column is walked down its rows. Cells whose measure matches
' are summed, and the sum becomes a GroupSetter keyed by the column's members and the measure's
' name. The distinct group names then size a series-by-group data array, which is filled and
' handed back through the ByRef member together with the groups and setters. Both chart routines
' share the class fields for fixed and sum row and column counts. The file also holds the subtotal
' settings of ITableResult and a zero-padding helper.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimensions
Imports System.Data.SqlClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1Chart
Imports GarroTix.Chart
Imports C1.Win.C1Chart3D

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
	Implements ITableResult
	
	Private Sub PrepareGraph2dAll(ByRef MyGridControl As C1FlexGrid, ByRef MyQueryGraph2DAllMember As QueryGraph2DAllMember)

		' The guards run before anything is built, so an early return leaves the ByRef member
		' exactly as the caller passed it, including Nothing.
		If ColumnHeirarchies Is Nothing Then Return 'there arent any columns on COLUMNS axis - display nothing in chart
		If ColumnHeirarchies.Count <= 0 Then Return 'there arent any columns on COLUMNS axis - display nothing in chart
		If RowHeirarchies Is Nothing Then Return 'there arent any rows on ROWS axis - display nothing in chart
		If RowHeirarchies.Count <= 0 Then Return 'there arent any rows on ROWS axis - display nothing in chart
		If DataArray Is Nothing Then Return 'load correct QueryResults - display empty chart
		If DataArray.Length <= 0 Then Return 'load correct QueryResults - display empty chart

		Dim MyQueryMeasure As QueryMeasure
		' Measure captions are joined with commas, so measures captioned Sales and Cost give
		' "Sales,Cost". This string names the series when a new graph member is created.
		Dim sSeriesList As String = ""
		Dim MySetCreated As Boolean
		If Not QueryMeasures Is Nothing Then
			If QueryMeasures.Count > 0 Then
				For Each MyQueryMeasure In QueryMeasures
					If sSeriesList <> "" Then sSeriesList &= ","
					sSeriesList &= MyQueryMeasure.MeasureCaption
				Next
			End If
		End If

		' If QueryMeasures is Nothing or empty, the list stays empty and nothing is charted. This
		' also keeps the loops below away from a Nothing measures collection.
		If sSeriesList = "" Then Return

		' A member is created only when the caller passed none. MySetCreated records that, so a
		' created member can be handed back as Nothing when no groups turn up.
		If MyQueryGraph2DAllMember Is Nothing Then
			MyQueryGraph2DAllMember = New QueryGraph2DAllMember(sSeriesList)
			MySetCreated = True
		End If

		' The branches for positions 0 and 1 take the same steps on the same fields. Any other
		' value of MeasureAxisPosition leaves the member unfilled.
		Select Case MeasureAxisPosition
			Case 0

				Dim MyGrid As C1FlexGrid = MyGridControl

				Dim MyFixedRowCount As Integer
				Dim MyFixedColumnCount As Integer
				Dim j As Integer

				Dim MyGroupSetter As GroupSetter
				' One collection per call collects a setter for every measure and column pair that
				' matched, across all measures.
				Dim MyGroupSetters As New GroupSetters
				Dim Value2 As Double
				Dim MyMeasureExists As Boolean
				Dim MyQueryStaticReportCell As QueryStaticReportCell
				Dim MyMatchedCell As QueryStaticReportCell
				Dim k As Integer
				Dim vAxisIndex As Integer

				For Each MyQueryMeasure In QueryMeasures

					' Both counters are reset for each measure, so every measure walks the same
					' columns from the same starting column.
					MyFixedRowCount = mvarFixedRowCount
					MyFixedColumnCount = mvarQueryStaticReportPanel.FixedColumnCount
                    ' j only counts the passes. Data columns exclude the fixed columns on the left
                    ' and the sum columns on the right. With 2 fixed columns, 10 columns and 1 sum
                    ' column, j runs from 2 to 8, giving 7 passes. The column actually read is
                    ' MyFixedColumnCount, which starts at the panel's FixedColumnCount and rises
                    ' by one per pass.
                    For j = mvarFixedColumnCount To MyGrid.Cols.Count - mvarSumColumnCount - 1

						' The sum, match flag, matched cell and setter are cleared for every
						' column, so nothing carries over from the column before.
						Value2 = 0

						MyMeasureExists = False
						MyQueryStaticReportCell = Nothing
						MyMatchedCell = Nothing
						MyGroupSetter = Nothing
                        ' vAxisIndex is the row read in mvarDataArray. It starts at the panel's
                        ' FixedRowCount and rises once per row, while k only bounds the count to
                        ' the rows between the fixed rows and the sum rows.
                        vAxisIndex = mvarQueryStaticReportPanel.FixedRowCount
                        For k = MyFixedRowCount To MyGrid.Rows.Count - mvarSumRowCount - 1

                            MyQueryStaticReportCell = mvarDataArray.GetValue(vAxisIndex, MyFixedColumnCount)

                            ' The measure is compared without regard to case, so a cell measure of
                            ' "sales" matches a measure named "Sales". Cells of other measures in
                            ' the same column are skipped.
                            If Not MyQueryStaticReportCell Is Nothing AndAlso MyQueryStaticReportCell.CellMeasure.ToUpper.Equals(MyQueryMeasure.MeasureName.ToUpper) Then
                                MyMeasureExists = True
                                MyMatchedCell = MyQueryStaticReportCell
                                ' Only numeric, non-null values are added. A matching column with
                                ' values 5, a null and 7 sums to 12. A matching column with no
                                ' usable values still yields a setter with value 0.
                                If CommonRoutines.IsNumericVariant(MyQueryStaticReportCell.CellValue) AndAlso Not MyQueryStaticReportCell.CellIsNull Then
                                    Value2 += MyQueryStaticReportCell.CellValue
                                End If
                            End If

                            vAxisIndex += 1
                        Next
                        ' The last matching cell in the column is kept, and its CellMembers name
                        ' the group.
                        MyQueryStaticReportCell = MyMatchedCell


						' MyQueryStaticReportCell now holds the last cell of the column that matched
						' the measure. Its CellMembers name the group.
						If Not MyQueryStaticReportCell Is Nothing Then
							If MyMeasureExists Then
								' Both Select cases build the same setter. A DisplayMode outside
								' these three leaves the setter Nothing, so the column adds
								' nothing.
								Select Case DisplayMode
									Case DisplayModeEnum.Members, DisplayModeEnum.UniqueNames
                                        MyGroupSetter = New GroupSetter(MyQueryStaticReportCell.CellMembers, MyQueryMeasure.MeasureName, Nothing)
                                        MyGroupSetter.Value = Value2
                                        MyGroupSetter.MeasureCaption = MyQueryMeasure.MeasureCaption
									Case DisplayModeEnum.MembersAndUniqueNames
                                        MyGroupSetter = New GroupSetter(MyQueryStaticReportCell.CellMembers, MyQueryMeasure.MeasureName, Nothing)
                                        MyGroupSetter.Value = Value2
                                        MyGroupSetter.MeasureCaption = MyQueryMeasure.MeasureCaption
								End Select
							End If
						End If

						If Not MyGroupSetter Is Nothing Then
							' Only matched columns reach the collection. A column with no cell of
							' this measure gets no setter and therefore no group.
							MyGroupSetters.Add(MyGroupSetter)
						End If

                        MyFixedColumnCount += 1
                    Next


                Next

				Dim sGroups As New CPStrings

				If MyGroupSetters.Count > 0 Then

					For Each MyGroupSetter In MyGroupSetters
						' Each group's unique name is added once, in the order the columns were
						' walked (every measure walks the same columns). That count sizes the data array.
						If Not sGroups.Contains(MyGroupSetter.UniqueName) Then sGroups.Add(MyGroupSetter.UniqueName)
                    Next

                End If

                ' With no groups, nothing below runs. A member created above is handed back as
                ' Nothing; one passed in keeps whatever groups and data it already had.
                If sGroups.Count <= 0 Then
                    If MySetCreated Then MyQueryGraph2DAllMember = Nothing
                    Exit Select
                End If

                ' The series count is the number of measures and the group count is the number of
                ' distinct group names. So 2 measures over 3 distinct groups ask for a 2 by 3 data
                ' area.
                Dim MySeriesCount As Integer = 0, iMyGroupSetterCount As Integer = 0
                MySeriesCount = QueryMeasures.Count
                iMyGroupSetterCount = sGroups.Count

                Call MyQueryGraph2DAllMember.PrepareDataArray(MySeriesCount, iMyGroupSetterCount)

                ' The array is read back from the member after PrepareDataArray, then filled below
                ' and passed to UpdateDataArray.
                Dim myData As Array = MyQueryGraph2DAllMember.Data

                Dim intSeriesCount As Integer = 0
                Dim intMyGroupSetterCount As Integer = 0

                Dim k2 As Integer
                ' Both positions start at 1, not 0: the first measure and first group write to (1,
                ' 1), and the last write to (measure count, group count). The array from
                ' PrepareDataArray has to accept those indexes.
                For j = 0 To QueryMeasures.Count - 1
                    intSeriesCount += 1
                    intMyGroupSetterCount = 0
                    For k2 = 0 To sGroups.Count - 1
                        intMyGroupSetterCount += 1
                        ' Each slot is set to 0 before the lookup. A group that has no setter for
                        ' this measure is therefore charted as 0 rather than left empty.
                        myData.SetValue(0, intSeriesCount, intMyGroupSetterCount)
                        MyGroupSetter = Nothing
                        ' Setters are looked up by group name and measure name together, so the
                        ' same group can hold a different value for each measure.
                        If Not MyGroupSetters.Item(sGroups(k2), QueryMeasures.Item(j).MeasureName) Is Nothing Then
                            MyGroupSetter = MyGroupSetters.Item(sGroups(k2), QueryMeasures.Item(j).MeasureName)
                        End If
                        If Not MyGroupSetter Is Nothing Then
                            myData.SetValue(MyGroupSetter.Value, intSeriesCount, intMyGroupSetterCount)
                        End If
                        ' PrepareGraphLabels is called for every slot, including slots whose
                        ' setter is Nothing.
                        MyQueryGraph2DAllMember.PrepareGraphLabels(MyGroupSetter, , )
                    Next
                Next

                ' Groups and setters are stored on the member before UpdateDataArray receives the
                ' filled array, so all three describe the same order of groups.
                MyQueryGraph2DAllMember.Groups = sGroups
				MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters
                MyQueryGraph2DAllMember.UpdateDataArray(myData)

                ' Clearing MyGrid releases only the local reference. The caller's grid, passed
                ' ByRef, is untouched.
                MyGrid = Nothing

			Case 1

                Dim MyGrid As C1FlexGrid = MyGridControl

                Dim MyFixedRowCount As Integer
                Dim MyFixedColumnCount As Integer
                Dim j As Integer

                Dim MyGroupSetter As GroupSetter
                Dim MyGroupSetters As New GroupSetters
                Dim Value2 As Double
                Dim MyMeasureExists As Boolean
                Dim MyQueryStaticReportCell As QueryStaticReportCell
                Dim MyMatchedCell As QueryStaticReportCell
                Dim k As Integer
                Dim vAxisIndex As Integer

                ' From here the steps repeat the position 0 branch line for line: the same reads
                ' from mvarDataArray, the same sums and the same fill of the array.
                For Each MyQueryMeasure In QueryMeasures

                    MyFixedRowCount = mvarFixedRowCount
                    MyFixedColumnCount = mvarQueryStaticReportPanel.FixedColumnCount
                    ' As in the other branch, j bounds the pass count from mvarFixedColumnCount,
                    ' while the column read begins at the panel's FixedColumnCount.
                    For j = mvarFixedColumnCount To MyGrid.Cols.Count - mvarSumColumnCount - 1

                        Value2 = 0

                        MyMeasureExists = False
                        MyQueryStaticReportCell = Nothing
                        MyMatchedCell = Nothing
                        MyGroupSetter = Nothing
                        vAxisIndex = mvarQueryStaticReportPanel.FixedRowCount
                        For k = MyFixedRowCount To MyGrid.Rows.Count - mvarSumRowCount - 1

                            MyQueryStaticReportCell = mvarDataArray.GetValue(vAxisIndex, MyFixedColumnCount)

                            If Not MyQueryStaticReportCell Is Nothing AndAlso MyQueryStaticReportCell.CellMeasure.ToUpper.Equals(MyQueryMeasure.MeasureName.ToUpper) Then
                                MyMeasureExists = True
                                MyMatchedCell = MyQueryStaticReportCell
                                If CommonRoutines.IsNumericVariant(MyQueryStaticReportCell.CellValue) AndAlso Not MyQueryStaticReportCell.CellIsNull Then
                                    Value2 += MyQueryStaticReportCell.CellValue
                                End If
                            End If

                            vAxisIndex += 1
                        Next
                        MyQueryStaticReportCell = MyMatchedCell


                        If Not MyQueryStaticReportCell Is Nothing Then
                            If MyMeasureExists Then
                                Select Case DisplayMode
                                    Case DisplayModeEnum.Members, DisplayModeEnum.UniqueNames
                                        MyGroupSetter = New GroupSetter(MyQueryStaticReportCell.CellMembers, MyQueryMeasure.MeasureName, Nothing)
                                        MyGroupSetter.Value = Value2
                                        MyGroupSetter.MeasureCaption = MyQueryMeasure.MeasureCaption
                                    Case DisplayModeEnum.MembersAndUniqueNames
                                        MyGroupSetter = New GroupSetter(MyQueryStaticReportCell.CellMembers, MyQueryMeasure.MeasureName, Nothing)
                                        MyGroupSetter.Value = Value2
                                        MyGroupSetter.MeasureCaption = MyQueryMeasure.MeasureCaption
                                End Select
                            End If
                        End If

                        If Not MyGroupSetter Is Nothing Then
                            MyGroupSetters.Add(MyGroupSetter)
                        End If

                        MyFixedColumnCount += 1
                    Next


                Next

                Dim sGroups As New CPStrings

                If MyGroupSetters.Count > 0 Then

                    For Each MyGroupSetter In MyGroupSetters
                        ' The first appearance of each group name fixes its position, and that
                        ' position becomes its group index in the data array.
                        If Not sGroups.Contains(MyGroupSetter.UniqueName) Then sGroups.Add(MyGroupSetter.UniqueName)
                    Next

                End If

                If sGroups.Count <= 0 Then
                    ' A member passed in by the caller keeps its earlier state, while a member
                    ' created in this call is dropped.
                    If MySetCreated Then MyQueryGraph2DAllMember = Nothing
                    Exit Select
                End If

                Dim MySeriesCount As Integer = 0, iMyGroupSetterCount As Integer = 0
                MySeriesCount = QueryMeasures.Count
                iMyGroupSetterCount = sGroups.Count

                Call MyQueryGraph2DAllMember.PrepareDataArray(MySeriesCount, iMyGroupSetterCount)

                Dim myData As Array = MyQueryGraph2DAllMember.Data

                Dim intSeriesCount As Integer = 0
                Dim intMyGroupSetterCount As Integer = 0

                Dim k2 As Integer
                For j = 0 To QueryMeasures.Count - 1
                    intSeriesCount += 1
                    intMyGroupSetterCount = 0
                    For k2 = 0 To sGroups.Count - 1
                        intMyGroupSetterCount += 1
                        ' As before, each slot is zeroed first, so missing pairs of group and
                        ' measure chart as 0.
                        myData.SetValue(0, intSeriesCount, intMyGroupSetterCount)
                        MyGroupSetter = Nothing
                        If Not MyGroupSetters.Item(sGroups(k2), QueryMeasures.Item(j).MeasureName) Is Nothing Then
                            MyGroupSetter = MyGroupSetters.Item(sGroups(k2), QueryMeasures.Item(j).MeasureName)
                        End If
                        If Not MyGroupSetter Is Nothing Then
                            myData.SetValue(MyGroupSetter.Value, intSeriesCount, intMyGroupSetterCount)
                        End If
                        MyQueryGraph2DAllMember.PrepareGraphLabels(MyGroupSetter, , )
                    Next
                Next

                MyQueryGraph2DAllMember.Groups = sGroups
                MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters
                ' The member leaves with its groups, setters and data refreshed from this call
                ' only.
                MyQueryGraph2DAllMember.UpdateDataArray(myData)

                MyGrid = Nothing

		End Select

	End Sub

	''' <summary>
	''' Follows the same route as PrepareGraph2dAll, with three differences. Cells are read from the
	''' grid's UserData rather than mvarDataArray. Group members come from
	''' GetDrillElementsCols_ADOMD rather than the cell's CellMembers. A newly created member first
	''' passes through FillQueryGraphMember_ReferenceLine.
	''' </summary>
	Private Sub PrepareGraph2dAll_Static_ADOMD(ByRef MyGridControl As C1FlexGrid, ByRef MyQueryGraph2DAllMember As QueryGraph2DAllMember)

		If ColumnHeirarchies Is Nothing Then Return 'there arent any columns on COLUMNS axis - display nothing in chart
		If ColumnHeirarchies.Count <= 0 Then Return 'there arent any columns on COLUMNS axis - display nothing in chart
		If RowHeirarchies Is Nothing Then Return 'there arent any rows on ROWS axis - display nothing in chart
		If RowHeirarchies.Count <= 0 Then Return 'there arent any rows on ROWS axis - display nothing in chart
		If DataArray Is Nothing Then Return 'load correct QueryResults - display empty chart
		If DataArray.Length <= 0 Then Return 'load correct QueryResults - display empty chart

		Dim MyQueryMeasure As QueryMeasure
		Dim sSeriesList As String = ""
		Dim MySetCreated As Boolean
		If Not QueryMeasures Is Nothing Then
			If QueryMeasures.Count > 0 Then
				For Each MyQueryMeasure In QueryMeasures
					If sSeriesList <> "" Then sSeriesList &= ","
					sSeriesList &= MyQueryMeasure.MeasureCaption
				Next
			End If
		End If

		If sSeriesList = "" Then Return

		If MyQueryGraph2DAllMember Is Nothing Then
			MyQueryGraph2DAllMember = New QueryGraph2DAllMember(sSeriesList)
			MySetCreated = True
			' Only a member created here passes through FillQueryGraphMember_ReferenceLine, and
			' the result replaces it. A member the caller passed in is not sent through it again.
			MyQueryGraph2DAllMember = FillQueryGraphMember_ReferenceLine(MyQueryGraph2DAllMember)
		End If

		Select Case MeasureAxisPosition
			Case 0

                Dim MyGrid As C1FlexGrid = MyGridControl

                Dim MyFixedRowCount As Integer
                Dim MyFixedColumnCount As Integer
                Dim j As Integer

                Dim MyGroupSetter As GroupSetter
                Dim MyGroupSetters As New GroupSetters
                Dim Value2 As Double
                Dim MyMeasureExists As Boolean
                Dim MyQueryStaticReportCell As QueryStaticReportCell
                Dim MyMatchedCell As QueryStaticReportCell
                Dim k As Integer
                Dim vAxisIndex As Integer

                Dim MyMembers As QueryStaticReportMembers

                For Each MyQueryMeasure In QueryMeasures

                    MyFixedRowCount = mvarFixedRowCount
                    ' In this branch the column read starts at mvarFixedColumnCount, the same
                    ' value that bounds j. The position 1 branch and PrepareGraph2dAll start from
                    ' the panel's FixedColumnCount.
                    MyFixedColumnCount = mvarFixedColumnCount
                    For j = mvarFixedColumnCount To MyGrid.Cols.Count - mvarSumColumnCount - 1

                        Value2 = 0

                        MyMeasureExists = False
                        MyQueryStaticReportCell = Nothing
                        MyMatchedCell = Nothing
                        MyGroupSetter = Nothing
                        vAxisIndex = mvarQueryStaticReportPanel.FixedRowCount
                        For k = MyFixedRowCount To MyGrid.Rows.Count - mvarSumRowCount - 1

                            ' The cell object is taken from the UserData stored in the grid at
                            ' that row and column. Option Strict Off lets the returned Object be
                            ' assigned to the cell type without a cast.
                            MyQueryStaticReportCell = MyGridControl.GetUserData(vAxisIndex, MyFixedColumnCount)

                            If Not MyQueryStaticReportCell Is Nothing AndAlso MyQueryStaticReportCell.CellMeasure.ToUpper.Equals(MyQueryMeasure.MeasureName.ToUpper) Then
                                MyMeasureExists = True
                                MyMatchedCell = MyQueryStaticReportCell
                                If CommonRoutines.IsNumericVariant(MyQueryStaticReportCell.CellValue) AndAlso Not MyQueryStaticReportCell.CellIsNull Then
                                    Value2 += MyQueryStaticReportCell.CellValue
                                End If
                            End If

                            vAxisIndex += 1
                        Next
                        ' The matched cell only decides whether a setter is built. The members for
                        ' the group are read from the grid below.
                        MyQueryStaticReportCell = MyMatchedCell


                        If Not MyQueryStaticReportCell Is Nothing Then
                            If MyMeasureExists Then
                                Select Case DisplayMode
                                    Case DisplayModeEnum.Members, DisplayModeEnum.UniqueNames
                                        ' When this runs, vAxisIndex has already moved past the
                                        ' last row walked. Starting at 3 over 5 rows, it is 8
                                        ' here. That row and the current column are passed to
                                        ' GetDrillElementsCols_ADOMD.
                                        MyMembers = GetDrillElementsCols_ADOMD(MyGridControl, vAxisIndex, MyFixedColumnCount)

                                        ' The setter is keyed by the members returned from the
                                        ' grid, so its UniqueName decides which group the column
                                        ' joins.
                                        MyGroupSetter = New GroupSetter(MyMembers, MyQueryMeasure.MeasureName, Nothing)
                                        MyGroupSetter.Value = Value2
                                        MyGroupSetter.MeasureCaption = MyQueryMeasure.MeasureCaption
                                    Case DisplayModeEnum.MembersAndUniqueNames
                                        MyMembers = GetDrillElementsCols_ADOMD(MyGridControl, vAxisIndex, MyFixedColumnCount)

                                        MyGroupSetter = New GroupSetter(MyMembers, MyQueryMeasure.MeasureName, Nothing)
                                        MyGroupSetter.Value = Value2
                                        MyGroupSetter.MeasureCaption = MyQueryMeasure.MeasureCaption
                                End Select
                            End If
                        End If

                        If Not MyGroupSetter Is Nothing Then
                            MyGroupSetters.Add(MyGroupSetter)
                        End If

                        MyFixedColumnCount += 1
                    Next


                Next

                Dim sGroups As New CPStrings

                If MyGroupSetters.Count > 0 Then

                    For Each MyGroupSetter In MyGroupSetters
                        ' Group names come from members read off the grid, so two columns
                        ' returning the same members fall into one group. Their setters are then
                        ' reached through one lookup by name and measure.
                        If Not sGroups.Contains(MyGroupSetter.UniqueName) Then sGroups.Add(MyGroupSetter.UniqueName)
                    Next

                End If

                If sGroups.Count <= 0 Then
                    ' With no groups, the member is handed back as Nothing only if it was created
                    ' here, reference line and all.
                    If MySetCreated Then MyQueryGraph2DAllMember = Nothing
                    Exit Select
                End If

                Dim MySeriesCount As Integer = 0, iMyGroupSetterCount As Integer = 0
                MySeriesCount = QueryMeasures.Count
                iMyGroupSetterCount = sGroups.Count

                Call MyQueryGraph2DAllMember.PrepareDataArray(MySeriesCount, iMyGroupSetterCount)

                Dim myData As Array = MyQueryGraph2DAllMember.Data

                Dim intSeriesCount As Integer = 0
                Dim intMyGroupSetterCount As Integer = 0

                Dim k2 As Integer
                For j = 0 To QueryMeasures.Count - 1
                    intSeriesCount += 1
                    intMyGroupSetterCount = 0
                    For k2 = 0 To sGroups.Count - 1
                        intMyGroupSetterCount += 1
                        ' The array is filled the same way as in PrepareGraph2dAll: indexes start
                        ' at 1, and each slot is zeroed before its lookup.
                        myData.SetValue(0, intSeriesCount, intMyGroupSetterCount)
                        MyGroupSetter = Nothing
                        If Not MyGroupSetters.Item(sGroups(k2), QueryMeasures.Item(j).MeasureName) Is Nothing Then
                            MyGroupSetter = MyGroupSetters.Item(sGroups(k2), QueryMeasures.Item(j).MeasureName)
                        End If
                        If Not MyGroupSetter Is Nothing Then
                            myData.SetValue(MyGroupSetter.Value, intSeriesCount, intMyGroupSetterCount)
                        End If
                        MyQueryGraph2DAllMember.PrepareGraphLabels(MyGroupSetter, , )
                    Next
                Next

                MyQueryGraph2DAllMember.Groups = sGroups
                MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters
                ' The filled array goes back to the member after the groups and setters are stored
                ' on it.
                MyQueryGraph2DAllMember.UpdateDataArray(myData)

                MyGrid = Nothing

            Case 1

                Dim MyGrid As C1FlexGrid = MyGridControl

                Dim MyFixedRowCount As Integer
                Dim MyFixedColumnCount As Integer
                Dim j As Integer

                Dim MyGroupSetter As GroupSetter
                Dim MyGroupSetters As New GroupSetters
                Dim Value2 As Double
                Dim MyMeasureExists As Boolean
                Dim MyQueryStaticReportCell As QueryStaticReportCell
                Dim MyMatchedCell As QueryStaticReportCell
                Dim k As Integer
                Dim vAxisIndex As Integer

                Dim MyMembers As QueryStaticReportMembers

                For Each MyQueryMeasure In QueryMeasures

                    MyFixedRowCount = mvarFixedRowCount
                    ' This branch resets the column read to the panel's FixedColumnCount for each
                    ' measure, as PrepareGraph2dAll does.
                    MyFixedColumnCount = mvarQueryStaticReportPanel.FixedColumnCount
                    For j = mvarFixedColumnCount To MyGrid.Cols.Count - mvarSumColumnCount - 1

                        Value2 = 0

                        MyMeasureExists = False
                        MyQueryStaticReportCell = Nothing
                        MyMatchedCell = Nothing
                        MyGroupSetter = Nothing
                        vAxisIndex = mvarQueryStaticReportPanel.FixedRowCount
                        For k = MyFixedRowCount To MyGrid.Rows.Count - mvarSumRowCount - 1

                            ' Cells again come from grid UserData at the walked row and the
                            ' current column.
                            MyQueryStaticReportCell = MyGridControl.GetUserData(vAxisIndex, MyFixedColumnCount)

                            If Not MyQueryStaticReportCell Is Nothing AndAlso MyQueryStaticReportCell.CellMeasure.ToUpper.Equals(MyQueryMeasure.MeasureName.ToUpper) Then
                                MyMeasureExists = True
                                MyMatchedCell = MyQueryStaticReportCell
                                If CommonRoutines.IsNumericVariant(MyQueryStaticReportCell.CellValue) AndAlso Not MyQueryStaticReportCell.CellIsNull Then
                                    Value2 += MyQueryStaticReportCell.CellValue
                                End If
                            End If

                            vAxisIndex += 1
                        Next
                        MyQueryStaticReportCell = MyMatchedCell


                        If Not MyQueryStaticReportCell Is Nothing Then
                            If MyMeasureExists Then
                                Select Case DisplayMode
                                    Case DisplayModeEnum.Members, DisplayModeEnum.UniqueNames
                                        ' Members again come from the row one past the last walked
                                        ' row, at the current column.
                                        MyMembers = GetDrillElementsCols_ADOMD(MyGridControl, vAxisIndex, MyFixedColumnCount)

                                        MyGroupSetter = New GroupSetter(MyMembers, MyQueryMeasure.MeasureName, Nothing)
                                        MyGroupSetter.Value = Value2
                                        MyGroupSetter.MeasureCaption = MyQueryMeasure.MeasureCaption
                                    Case DisplayModeEnum.MembersAndUniqueNames
                                        MyMembers = GetDrillElementsCols_ADOMD(MyGridControl, vAxisIndex, MyFixedColumnCount)

                                        MyGroupSetter = New GroupSetter(MyMembers, MyQueryMeasure.MeasureName, Nothing)
                                        MyGroupSetter.Value = Value2
                                        MyGroupSetter.MeasureCaption = MyQueryMeasure.MeasureCaption
                                End Select
                            End If
                        End If

                        If Not MyGroupSetter Is Nothing Then
                            MyGroupSetters.Add(MyGroupSetter)
                        End If

                        MyFixedColumnCount += 1
                    Next


                Next

                Dim sGroups As New CPStrings

                If MyGroupSetters.Count > 0 Then

                    For Each MyGroupSetter In MyGroupSetters
                        ' Distinct names keep their first-seen order, which fixes each group's
                        ' index from 1 upward.
                        If Not sGroups.Contains(MyGroupSetter.UniqueName) Then sGroups.Add(MyGroupSetter.UniqueName)
                    Next

                End If

                If sGroups.Count <= 0 Then
                    ' A created member is dropped and a member passed in is kept as it was.
                    If MySetCreated Then MyQueryGraph2DAllMember = Nothing
                    Exit Select
                End If

                Dim MySeriesCount As Integer = 0, iMyGroupSetterCount As Integer = 0
                MySeriesCount = QueryMeasures.Count
                iMyGroupSetterCount = sGroups.Count

                Call MyQueryGraph2DAllMember.PrepareDataArray(MySeriesCount, iMyGroupSetterCount)

                Dim myData As Array = MyQueryGraph2DAllMember.Data

                Dim intSeriesCount As Integer = 0
                Dim intMyGroupSetterCount As Integer = 0

                Dim k2 As Integer
                For j = 0 To QueryMeasures.Count - 1
                    intSeriesCount += 1
                    intMyGroupSetterCount = 0
                    For k2 = 0 To sGroups.Count - 1
                        intMyGroupSetterCount += 1
                        myData.SetValue(0, intSeriesCount, intMyGroupSetterCount)
                        MyGroupSetter = Nothing
                        ' The lookup pairs the group at position k2 with measure j. Its value
                        ' replaces the 0 written just above.
                        If Not MyGroupSetters.Item(sGroups(k2), QueryMeasures.Item(j).MeasureName) Is Nothing Then
                            MyGroupSetter = MyGroupSetters.Item(sGroups(k2), QueryMeasures.Item(j).MeasureName)
                        End If
                        If Not MyGroupSetter Is Nothing Then
                            myData.SetValue(MyGroupSetter.Value, intSeriesCount, intMyGroupSetterCount)
                        End If
                        MyQueryGraph2DAllMember.PrepareGraphLabels(MyGroupSetter, , )
                    Next
                Next

                MyQueryGraph2DAllMember.Groups = sGroups
                MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters
                ' Groups, setters and data are stored in the same order as in the other branches.
                MyQueryGraph2DAllMember.UpdateDataArray(myData)

                MyGrid = Nothing

        End Select

    End Sub

    Public Sub ShowQueryResultsSubTotals(ByRef MySourceGridControl As C1FlexGrid, ByRef MyTargetGridControl As C1FlexGrid, Optional ByRef MyFixedColumnCount As Integer = 0, Optional ByRef MyFixedRowCount As Integer = 0)

    End Sub

    ''' <summary>
    ''' This property and the four after it only store and return their backing fields. The setters
    ''' do no checking and do nothing else.
    ''' </summary>
    Public Property DoIHaveSubtotalsGrouping() As Boolean Implements ITableResult.DoIHaveSubtotalsGrouping
        Get
            DoIHaveSubtotalsGrouping = bDoIHaveSubtotalsGrouping
        End Get
        Set(ByVal Value As Boolean)
            bDoIHaveSubtotalsGrouping = Value
        End Set
    End Property

    ''' <summary>
    ''' Any integer is accepted and stored unchanged in iSubtotalsGroupingColumn.
    ''' </summary>
    Public Property SubtotalsGroupingColumn() As Integer Implements ITableResult.SubtotalsGroupingColumn
        Get
            SubtotalsGroupingColumn = iSubtotalsGroupingColumn
        End Get
        Set(ByVal Value As Integer)
            iSubtotalsGroupingColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' The string is stored as given, including Nothing.
    ''' </summary>
    Public Property SubtotalsGroupingColumnString() As String Implements ITableResult.SubtotalsGroupingColumnString
        Get
            SubtotalsGroupingColumnString = sSubtotalsGroupingColumn
        End Get
        Set(ByVal Value As String)
            sSubtotalsGroupingColumn = Value
        End Set
    End Property

    Public Property DoIHaveSubtotalsColumnsType() As Boolean Implements ITableResult.DoIHaveSubtotalsColumnsType
        Get
            DoIHaveSubtotalsColumnsType = bDoIHaveSubtotalsColumnsType
        End Get
        Set(ByVal Value As Boolean)
            bDoIHaveSubtotalsColumnsType = Value
        End Set
    End Property

    ''' <summary>
    ''' Any integer is accepted and stored unchanged in iSubtotalsColumnsTypeNumber.
    ''' </summary>
    Public Property SubtotalsColumnsTypeNumber() As Integer Implements ITableResult.SubtotalsColumnsTypeNumber
        Get
            SubtotalsColumnsTypeNumber = iSubtotalsColumnsTypeNumber
        End Get
        Set(ByVal Value As Integer)
            iSubtotalsColumnsTypeNumber = Value
        End Set
    End Property

    Public Sub SubTotalsColTypesAdd(ByVal Kkey As String, ByVal Vvalue As String) Implements ITableResult.SubTotalsColTypesAdd
        Dim xx As String = ""
    End Sub

    Public Sub SubTotalsColTypesRemove(ByVal Kkey As String, ByVal Vvalue As String) Implements ITableResult.SubTotalsColTypesRemove
        Dim xx As String = ""
    End Sub

    Public Sub SubTotalsColTypesClear(ByVal Kkey As String, ByVal Vvalue As String) Implements ITableResult.SubTotalsColTypesClear
        Dim xx As String = ""
    End Sub

    ''' <summary>
    ''' Returns leading zeros by the size of jj, so that prefix and number together make five
    ''' characters for values from 0 to 9999. 7 gets "0000", which makes "00007", and 42 gets "000",
    ''' which makes "00042". Values of 1000 and over get "0", so 1234 makes "01234" while 12345
    ''' makes "012345", six characters. Any negative jj falls under the first test and gets "0000".
    ''' </summary>
    Public Function SubTotalReturnPrefix(ByVal jj As Integer) As String
        Dim yy As String = ""
        If jj < 10 Then
            yy = "0000"
        ElseIf jj < 100 Then
            yy = "000"
        ElseIf jj < 1000 Then
            yy = "00"
        Else
            yy = "0"
        End If
        SubTotalReturnPrefix = yy
    End Function

End Class
End Namespace
