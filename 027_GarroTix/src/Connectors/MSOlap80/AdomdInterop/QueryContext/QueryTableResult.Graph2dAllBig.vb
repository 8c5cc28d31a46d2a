' Turns the numeric cells of a two-axis query result into data arrays and labels for a
' QueryGraph2DAllMember chart holder. PrepareGraph2dAllBig reduces each data column of the grid to
' one total for a single chosen measure. It wraps each total in a GroupSetter keyed by its members
' and copies the totals into a one-row data array, in the order the setters were collected.
' PrepareGraph2dData instead copies every cell of the result array one to one, writing zero for
' non-numeric and extreme values. Both methods read the shared fields mvarDataArray, QueryMeasures
' and MeasuresAxisPosition, and both create the holder through the ByRef argument when the caller
' passes Nothing; each then calls PrepareDataArray, PrepareGraphLabels repeatedly and
' UpdateDataArray, in that order.
Imports VB = Microsoft.VisualBasic

Imports GarroTix.Strings
Imports GarroTix.Numbers

Imports C1.Win.C1FlexGrid

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
Inherits QueryResult
Implements ITableResult
#Region " Innere Variablen "
#End Region
#Region " Methoden zur Ermittlung der Beschriftungen "
#Region " Prepare Graph2D Data "
    ''' <summary>
    ''' Sums the values of the measure named MyMeasureName for each grid data column and loads the
    ''' totals into MyQueryGraph2DAllMember. mvarDataArray is read with the grid's own row and
    ''' column indexes, so it must line up with MyGridControl. A missing row axis, data array or
    ''' measure list, or an empty measure name, leaves the holder untouched.
    ''' </summary>
    Friend Sub PrepareGraph2dAllBig(ByRef MyGridControl As C1FlexGrid, ByRef MyQueryGraph2DAllMember As QueryGraph2DAllMember, ByVal MyMeasureName As String, ByVal MyMeasureCaption As String)
        ' Each of these guards exits before the holder is created, so a caller passing Nothing
        ' still gets Nothing back in these cases.
        If mvarRowAxis Is Nothing Then
            Exit Sub
        End If
        If mvarDataArray Is Nothing Then
            Exit Sub
        End If
        If QueryMeasures Is Nothing Then
            Exit Sub
        End If
        If QueryMeasures.Count <= 0 Then
            Exit Sub
        End If
        If MyMeasureName Is Nothing Then
            Exit Sub
        End If
        If MyMeasureName = "" Then
            Exit Sub
        End If
        ' The holder is created after the guards, so the later exit when no group is found hands
        ' back an empty holder rather than Nothing.
        If MyQueryGraph2DAllMember Is Nothing Then
            MyQueryGraph2DAllMember = New QueryGraph2DAllMember(MyMeasureCaption)
            MyQueryGraph2DAllMember.CheckAllName = True
        End If
        ' Only this value chooses a branch; if it is neither Row nor Column, nothing happens after
        ' the holder creation.
        Select Case MeasuresAxisPosition
            Case TableAxisIndexEnum.Row
                Dim MyCurrentCell As QueryTableCell = Nothing
                Dim MyGridControlCurrent As C1FlexGrid = MyGridControl
                Dim iColumn, iRow As Integer
                Dim mFixedRowIndex As Integer
                Dim mFixedColumnIndex As Integer
                Dim mMeasureValueSum As Double
                Dim mHasNumeric As Boolean
                Dim mCurrentGroupSetter As GroupSetter = Nothing
                Dim mGroupSetters As New GroupSetters
                Dim mTableParserMembers As QueryTableParserMembers
                Dim mCurrentQueryMeasure As QueryMeasure
                ' Only measures whose name matches exactly (case-sensitive String.Equals)
                ' contribute; if several share the name, each adds its own set of column setters.
                For Each mCurrentQueryMeasure In QueryMeasures
                    If mCurrentQueryMeasure.MeasureName.Equals(MyMeasureName) = True Then
                        mFixedRowIndex = mvarFixedRowCount
                        mFixedColumnIndex = mvarFixedColumnCount
                        ' Skips the fixed header columns on the left and the sum columns on the
                        ' right; with 4 columns, 1 fixed and 1 sum column, iColumn runs from 1 to
                        ' 2.
                        For iColumn = mFixedColumnIndex To MyGridControlCurrent.Cols.Count - mvarSumColumnCount - 1
                            mMeasureValueSum = 0
                            mHasNumeric = False
                            MyCurrentCell = Nothing
                            mCurrentGroupSetter = Nothing
                            ' Likewise skips header rows and sum rows, so grid totals are never
                            ' counted a second time into the column sum.
                            For iRow = mFixedRowIndex To MyGridControlCurrent.Rows.Count - mvarSumRowCount - 1
                                MyCurrentCell = mvarDataArray.GetValue(iRow, iColumn)
                                If Not (MyCurrentCell Is Nothing) Then
                                    ' A matching cell marks the column as holding the measure even
                                    ' when its own value is not numeric, so a column of only empty
                                    ' values still yields a setter with a total of 0.
                                    If MyCurrentCell.CellMeasure.Equals(mCurrentQueryMeasure.MeasureName) = True AndAlso mCurrentQueryMeasure.IsNumeric = True Then
                                        mHasNumeric = True
                                        If MyCurrentCell.IsNumericCell = True Then
                                            ' Example: matching cells 10, 5 and an empty cell add
                                            ' up to 15.
                                            mMeasureValueSum += CDbl(MyCurrentCell.ValueOriginal)
                                        End If
                                    End If
                                End If
                            Next iRow
                            ' MyCurrentCell now holds the cell from the last data row, not the
                            ' last matching cell. Its members name the group, and if that last
                            ' cell is Nothing the column gets no setter even when earlier rows
                            ' matched.
                            If MyCurrentCell Is Nothing Then
                            Else
                                If mHasNumeric = True Then
                                    ' Setters are built only in browser-control mode; in any other
                                    ' mode no group is found and the method exits at the group
                                    ' count check.
                                    If DisplayMode = DisplayModeEnum.BrowserControl Then
                                        mTableParserMembers = MyCurrentCell.TableParserMembers

                                        mCurrentGroupSetter = New GroupSetter(mTableParserMembers, mCurrentQueryMeasure.MeasureName, TableAxisIndexEnum.Row)
                                        mCurrentGroupSetter.Value = mMeasureValueSum
                                        mCurrentGroupSetter.MeasureCaption = mCurrentQueryMeasure.MeasureCaption
                                    Else
                                    End If
                                End If
                            End If
                            ' mCurrentGroupSetter is reset for each column, so a column without a
                            ' setter never re-adds the previous column's setter.
                            If Not (mCurrentGroupSetter Is Nothing) Then
                                mGroupSetters.Add(mCurrentGroupSetter)
                            End If
                        Next iColumn
                    End If
                Next mCurrentQueryMeasure
                ' The group list keeps the setters' insertion order, which becomes the column
                ' order of the chart data.
                Dim mGroupsStringCollection As New CPStrings
                If mGroupSetters.Count > 0 Then
                    Dim mGroupSetter As GroupSetter
                    For Each mGroupSetter In mGroupSetters
                        mGroupsStringCollection.Add(mGroupSetter.UniqueName)
                    Next mGroupSetter
                End If
                ' No setter means nothing to plot, and the holder keeps whatever state it had
                ' before this call.
                If mGroupsStringCollection.Count <= 0 Then Exit Sub
                Dim mDataRowCount As Integer = 0
                Dim mDataColumnCount As Integer = 0
                ' The loop stops at the first numeric measure with the requested name, so
                ' mDataRowCount is either 1 or 0.
                For Each mCurrentQueryMeasure In QueryMeasures
                    If mCurrentQueryMeasure.IsNumeric = True Then
                        If mCurrentQueryMeasure.MeasureName.Equals(MyMeasureName) = True Then
                            mDataRowCount += 1
                            Exit For
                        End If
                    End If
                Next mCurrentQueryMeasure
                ' One data column per collected group; for example, two data columns that each got
                ' a setter give a 1 by 2 array.
                mDataColumnCount = mGroupsStringCollection.Count
                MyQueryGraph2DAllMember.PrepareDataArray(mDataRowCount, mDataColumnCount)
                Dim mDataValueArray As Array = MyQueryGraph2DAllMember.Data
                ' Both counters are incremented before use, so the data array is written from
                ' index 1 in each dimension.
                Dim myRowIndex As Integer = 0
                Dim iIndex As Integer = 0
                For iMeasureIndex As Integer = 0 To QueryMeasures.Count - 1
                    If QueryMeasures(iMeasureIndex).IsNumeric = True AndAlso QueryMeasures(iMeasureIndex).MeasureName.Equals(MyMeasureName) = True Then
                        myRowIndex += 1
                        iIndex = 0
                        For iColumn = 0 To mGroupsStringCollection.Count - 1
                            iIndex += 1
                            ' Zero is written first so that a group with no setter for this
                            ' measure still has a defined value.
                            mDataValueArray.SetValue(0, myRowIndex, iIndex)
                            mCurrentGroupSetter = Nothing
                            ' Setters are looked up by group unique name together with measure
                            ' name, so the same group under another measure is not picked up.
                            If mGroupSetters(mGroupsStringCollection(iColumn), QueryMeasures(iMeasureIndex).MeasureName) Is Nothing Then
                            Else
                                mCurrentGroupSetter = mGroupSetters(mGroupsStringCollection(iColumn), QueryMeasures(iMeasureIndex).MeasureName)
                            End If
                            If mCurrentGroupSetter Is Nothing Then
                            Else
                                mDataValueArray.SetValue(mCurrentGroupSetter.Value, myRowIndex, iIndex)
                            End If
                            ' Called once per group, even with Nothing when no setter matched, so
                            ' the label calls stay in step with the data columns.
                            MyQueryGraph2DAllMember.PrepareGraphLabels(mCurrentGroupSetter, 0, "")
                        Next iColumn
                    End If
                Next iMeasureIndex
                ' Groups and setters are handed over before UpdateDataArray, so the holder already
                ' has its label sources when the final array arrives.
                MyQueryGraph2DAllMember.Groups = mGroupsStringCollection
                MyQueryGraph2DAllMember.GroupSetters = mGroupSetters
                MyQueryGraph2DAllMember.UpdateDataArray(mDataValueArray)
                MyGridControlCurrent = Nothing

            ' Repeats the Row branch step for step, including creating its setters with
            ' TableAxisIndexEnum.Row, so both layouts produce the same totals per grid column.
            Case TableAxisIndexEnum.Column
                Dim MyCurrentCell As QueryTableCell = Nothing
                Dim MyGridControlCurrent As C1FlexGrid = MyGridControl
                Dim iColumn, iRow As Integer
                Dim mFixedRowIndex As Integer
                Dim mFixedColumnIndex As Integer
                Dim mMeasureValueSum As Double
                Dim mHasNumeric As Boolean
                Dim mCurrentGroupSetter As GroupSetter = Nothing
                Dim mGroupSetters As New GroupSetters
                Dim mTableParserMembers As QueryTableParserMembers
                Dim mCurrentQueryMeasure As QueryMeasure
                For Each mCurrentQueryMeasure In QueryMeasures
                    If mCurrentQueryMeasure.MeasureName.Equals(MyMeasureName) = True Then
                        mFixedRowIndex = mvarFixedRowCount
                        mFixedColumnIndex = mvarFixedColumnCount
                        For iColumn = mFixedColumnIndex To MyGridControlCurrent.Cols.Count - mvarSumColumnCount - 1
                            mMeasureValueSum = 0
                            mHasNumeric = False
                            MyCurrentCell = Nothing
                            mCurrentGroupSetter = Nothing
                            For iRow = mFixedRowIndex To MyGridControlCurrent.Rows.Count - mvarSumRowCount - 1
                                MyCurrentCell = mvarDataArray.GetValue(iRow, iColumn)
                                If Not (MyCurrentCell Is Nothing) Then
                                    If MyCurrentCell.CellMeasure.Equals(mCurrentQueryMeasure.MeasureName) = True AndAlso mCurrentQueryMeasure.IsNumeric = True Then
                                        mHasNumeric = True
                                        If MyCurrentCell.IsNumericCell = True Then
                                            mMeasureValueSum += CDbl(MyCurrentCell.ValueOriginal)
                                        End If
                                    End If
                                End If
                            Next iRow
                            If MyCurrentCell Is Nothing Then
                            Else
                                If mHasNumeric = True Then
                                    If DisplayMode = DisplayModeEnum.BrowserControl Then
                                        mTableParserMembers = MyCurrentCell.TableParserMembers

                                        mCurrentGroupSetter = New GroupSetter(mTableParserMembers, mCurrentQueryMeasure.MeasureName, TableAxisIndexEnum.Row)
                                        mCurrentGroupSetter.Value = mMeasureValueSum
                                        mCurrentGroupSetter.MeasureCaption = mCurrentQueryMeasure.MeasureCaption
                                    Else
                                    End If
                                End If
                            End If
                            If Not (mCurrentGroupSetter Is Nothing) Then
                                mGroupSetters.Add(mCurrentGroupSetter)
                            End If
                        Next iColumn
                    End If
                Next mCurrentQueryMeasure
                Dim mGroupsStringCollection As New CPStrings
                If mGroupSetters.Count > 0 Then
                    Dim mGroupSetter As GroupSetter
                    For Each mGroupSetter In mGroupSetters
                        mGroupsStringCollection.Add(mGroupSetter.UniqueName)
                    Next mGroupSetter
                End If
                If mGroupsStringCollection.Count <= 0 Then Exit Sub
                Dim mDataRowCount As Integer = 0
                Dim mDataColumnCount As Integer = 0
                For Each mCurrentQueryMeasure In QueryMeasures
                    If mCurrentQueryMeasure.IsNumeric = True Then
                        If mCurrentQueryMeasure.MeasureName.Equals(MyMeasureName) = True Then
                            mDataRowCount += 1
                            Exit For
                        End If
                    End If
                Next mCurrentQueryMeasure
                mDataColumnCount = mGroupsStringCollection.Count
                MyQueryGraph2DAllMember.PrepareDataArray(mDataRowCount, mDataColumnCount)
                Dim mDataValueArray As Array = MyQueryGraph2DAllMember.Data
                Dim myRowIndex As Integer = 0
                Dim iIndex As Integer = 0
                For iMeasureIndex As Integer = 0 To QueryMeasures.Count - 1
                    If QueryMeasures(iMeasureIndex).IsNumeric = True AndAlso QueryMeasures(iMeasureIndex).MeasureName.Equals(MyMeasureName) = True Then
                        myRowIndex += 1
                        iIndex = 0
                        For iColumn = 0 To mGroupsStringCollection.Count - 1
                            iIndex += 1
                            mDataValueArray.SetValue(0, myRowIndex, iIndex)
                            mCurrentGroupSetter = Nothing
                            If mGroupSetters(mGroupsStringCollection(iColumn), QueryMeasures(iMeasureIndex).MeasureName) Is Nothing Then
                            Else
                                mCurrentGroupSetter = mGroupSetters(mGroupsStringCollection(iColumn), QueryMeasures(iMeasureIndex).MeasureName)
                            End If
                            If mCurrentGroupSetter Is Nothing Then
                            Else
                                mDataValueArray.SetValue(mCurrentGroupSetter.Value, myRowIndex, iIndex)
                            End If
                            MyQueryGraph2DAllMember.PrepareGraphLabels(mCurrentGroupSetter, 0, "")
                        Next iColumn
                    End If
                Next iMeasureIndex
                MyQueryGraph2DAllMember.Groups = mGroupsStringCollection
                MyQueryGraph2DAllMember.GroupSetters = mGroupSetters
                MyQueryGraph2DAllMember.UpdateDataArray(mDataValueArray)
                MyGridControlCurrent = Nothing

        End Select

    End Sub
    ''' <summary>
    ''' Copies every cell of mvarDataArray into the holder's data array in the same shape, writing
    ''' zero where the chart cannot use the value, and adds labels for each cell.
    ''' </summary>
    Friend Sub PrepareGraph2dData(ByRef MyQueryGraph2DAllMember As QueryGraph2DAllMember)
        ' Only a result with exactly two axes fits the two-dimensional array walked below.
        If CellSet.Axes.Count <> 2 Then Exit Sub
        If QueryMeasures Is Nothing Then Exit Sub
        If QueryMeasures.Count <= 0 Then Exit Sub
        If mvarDataArray Is Nothing Then Exit Sub
        Dim MeasureLabel As String = ""
        ' The label becomes the holder's caption if the holder is created here. When
        ' MeasureNotSpecified is set, it is the first measure's name; otherwise it joins all
        ' captions with commas, for example "Sales,Cost".
        If MeasureNotSpecified = True Then
            MeasureLabel = QueryMeasures(0).MeasureName
        Else
            If Not (QueryMeasures Is Nothing) AndAlso QueryMeasures.Count > 0 Then
                Dim mCurrentQueryMeasure As QueryMeasure
                For Each mCurrentQueryMeasure In QueryMeasures
                    If MeasureLabel <> "" Then MeasureLabel &= ","
                    MeasureLabel &= mCurrentQueryMeasure.MeasureCaption
                Next mCurrentQueryMeasure
            End If
        End If

        ' Unlike PrepareGraph2dAllBig, this method does not set CheckAllName.
        If MyQueryGraph2DAllMember Is Nothing Then MyQueryGraph2DAllMember = New QueryGraph2DAllMember(MeasureLabel)
        Select Case MeasuresAxisPosition
            Case TableAxisIndexEnum.Row
                Dim rowCount As Integer = 0
                Dim columnCount As Integer = 0
                ' Counts come from the array's own bounds, so a 0-to-3 by 0-to-4 array gives 4
                ' rows and 5 columns, whatever the lower bounds are.
                rowCount = mvarDataArray.GetUpperBound(0) - mvarDataArray.GetLowerBound(0) + 1
                columnCount = mvarDataArray.GetUpperBound(1) - mvarDataArray.GetLowerBound(1) + 1
                MyQueryGraph2DAllMember.PrepareDataArray(rowCount, columnCount)
                Dim mDataValueArray As Array = MyQueryGraph2DAllMember.Data
                Dim mCurrentCell As QueryTableCell

                Dim n As Integer = 0
                Dim m As Integer = 0

                ' n and m turn any lower bound into 1-based positions. Every element is
                ' dereferenced below, so each one must be a QueryTableCell and not Nothing.
                For i As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    n += 1
                    m = 0
                    For r As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                        m += 1
                        mCurrentCell = mvarDataArray.GetValue(i, r)
                        ' The default of zero stays in place for non-numeric cells.
                        mDataValueArray.SetValue(0, n, m)
                        If mCurrentCell.IsNumericCell = True Then
                            ' Values at or beyond plus or minus 1.0E+308 are stored as 0, so
                            ' infinities and near-maximum doubles never reach the chart scale.
                            If CDbl(mCurrentCell.ValueOriginal) <= -1.0E+308 Then
                                mDataValueArray.SetValue(0, n, m)
                            ElseIf CDbl(mCurrentCell.ValueOriginal) >= 1.0E+308 Then
                                mDataValueArray.SetValue(0, n, m)
                            Else
                                mDataValueArray.SetValue(CDbl(mCurrentCell.ValueOriginal), n, m)
                            End If
                        End If
                        ' Passes 0 as the axis argument here, while the Column branch passes 1;
                        ' that argument is the only difference between the two branches.
                        MyQueryGraph2DAllMember.PrepareGraphLabels(mCurrentCell.CellMembers, 0, mCurrentCell.CellMeasureCaption)
                    Next r
                Next i
                MyQueryGraph2DAllMember.UpdateDataArray(mDataValueArray)

            ' Same copy, clamping and zero defaults as the Row branch, with the label axis
            ' argument set to 1.
            Case TableAxisIndexEnum.Column
                Dim rowCount As Integer = 0
                Dim columnCount As Integer = 0
                rowCount = mvarDataArray.GetUpperBound(0) - mvarDataArray.GetLowerBound(0) + 1
                columnCount = mvarDataArray.GetUpperBound(1) - mvarDataArray.GetLowerBound(1) + 1
                MyQueryGraph2DAllMember.PrepareDataArray(rowCount, columnCount)
                Dim mDataValueArray As Array = MyQueryGraph2DAllMember.Data
                Dim mCurrentCell As QueryTableCell

                Dim n As Integer = 0
                Dim m As Integer = 0

                For i As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    m = 0
                    n += 1
                    For r As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                        m += 1
                        mCurrentCell = mvarDataArray.GetValue(i, r)
                        mDataValueArray.SetValue(0, n, m)
                        If mCurrentCell.IsNumericCell = True Then
                            If CDbl(mCurrentCell.ValueOriginal) <= -1.0E+308 Then
                                mDataValueArray.SetValue(0, n, m)
                            ElseIf CDbl(mCurrentCell.ValueOriginal) >= 1.0E+308 Then
                                mDataValueArray.SetValue(0, n, m)
                            Else
                                mDataValueArray.SetValue(CDbl(mCurrentCell.ValueOriginal), n, m)
                            End If
                        End If
                        MyQueryGraph2DAllMember.PrepareGraphLabels(mCurrentCell.CellMembers, 1, mCurrentCell.CellMeasureCaption)
                    Next r
                Next i
                MyQueryGraph2DAllMember.UpdateDataArray(mDataValueArray)

        End Select
    End Sub
#End Region
#End Region
End Class
End Namespace
