' Applies display options to a C1FlexGrid that already holds a query result: exception colouring
' of values at or beyond each measure's minimum and maximum, zero-or-blank display of empty
' numeric cells, merge flags, and re-applying measure number formats. When mvarDataArray is
' filled, each cell's QueryTableCell is read from it at the same grid position. When it is
' Nothing, the "fast" variants read the ADOMD Cell stored as the grid cell's user data and resolve
' its measure through GetFastQueryMeasure. Both walk mvarRowCount by mvarColumnCount data cells,
' starting after the fixed rows and columns, with Redraw off. Styles are shared through the grid
' by name: "DataStyle" plus measure caption with "_MAXIMUM", "_MINIMUM" or "_MeasureStyle".
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Data
Imports System.Data.OleDb
Imports C1.Win.C1FlexGrid
Imports C1.C1Preview
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource

Imports GarroTix.Utility


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult


#Region "Styling Section"


#Region "Measure Exceptions Section"

        ''' <summary>
        ''' Does nothing until a column axis exists. Without a data array it hands the whole job to
        ''' DisplayFastExceptions, which reads the cell data from the grid instead.
        ''' </summary>
        Public Overloads Sub DisplayExceptions(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False) Implements ITableResult.DisplayExceptions
            If mvarColumnAxis Is Nothing Then Exit Sub
            If Me.mvarDataArray Is Nothing Then
                DisplayFastExceptions(MyGridControl, MyIncludeData)
                Exit Sub
            End If

            ' DataStyle is the base for every exception style. It is created with these defaults
            ' only the first time. After that the existing grid style is reused, so any later
            ' changes made to it carry into the min and max styles built below.
            Dim currentCellStyle As CellStyle
            If MyGridControl.Styles("DataStyle") IsNot Nothing Then
                currentCellStyle = MyGridControl.Styles("DataStyle")
            Else
                currentCellStyle = MyGridControl.Styles.Add("DataStyle")
                currentCellStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
                currentCellStyle.BackColor = Color.White
                currentCellStyle.ForeColor = SystemColors.ControlText
                currentCellStyle.TextAlign = TextAlignEnum.RightCenter
                currentCellStyle.Border.Color = SystemColors.Control

            End If

            ' Existing min and max styles are dropped first so the loop below rebuilds them from
            ' the measure's current colours, not from values left over from an earlier call.
            Dim s As Integer
            For s = 0 To QueryMeasures.Count - 1
                If MyGridControl.Styles(Me.QueryMeasures.Item(s).MeasureCaption & "_MAXIMUM") IsNot Nothing Then
                    MyGridControl.Styles.Remove(Me.QueryMeasures.Item(s).MeasureCaption & "_MAXIMUM")
                End If
                If MyGridControl.Styles(Me.QueryMeasures.Item(s).MeasureCaption & "_MINIMUM") IsNot Nothing Then
                    MyGridControl.Styles.Remove(Me.QueryMeasures.Item(s).MeasureCaption & "_MINIMUM")
                End If

            Next


            Dim ab As Integer
            Dim maxCellStyle As CellStyle
            Dim minCellStyle As CellStyle

            ' Each measure gets a max and a min style derived from DataStyle, differing only in
            ' colours. Alignment comes from the measure's own _MeasureStyle when the grid has one,
            ' else from DataStyle, so highlighted cells line up with unhighlighted cells of the
            ' same measure.
            For ab = 0 To QueryMeasures.Count - 1
                maxCellStyle = MyGridControl.Styles.Add(Me.QueryMeasures.Item(ab).MeasureCaption & "_MAXIMUM", currentCellStyle)
                maxCellStyle.Font = currentCellStyle.Font
                maxCellStyle.BackColor = Me.QueryMeasures.Item(ab).MaximumBackColor
                maxCellStyle.ForeColor = Me.QueryMeasures.Item(ab).MaximumForeColor
                maxCellStyle.Border.Color = currentCellStyle.Border.Color

                minCellStyle = MyGridControl.Styles.Add(Me.QueryMeasures.Item(ab).MeasureCaption & "_MINIMUM", currentCellStyle)
                minCellStyle.Font = currentCellStyle.Font
                minCellStyle.BackColor = Me.QueryMeasures.Item(ab).MinimumBackColor
                minCellStyle.ForeColor = Me.QueryMeasures.Item(ab).MinimumForeColor
                minCellStyle.Border.Color = currentCellStyle.Border.Color

                maxCellStyle.TextAlign = currentCellStyle.TextAlign
                minCellStyle.TextAlign = currentCellStyle.TextAlign

                If MyGridControl.Styles(Me.QueryMeasures.Item(ab).MeasureCaption & "_MeasureStyle") IsNot Nothing Then
                    maxCellStyle.TextAlign = MyGridControl.Styles(Me.QueryMeasures.Item(ab).MeasureCaption & "_MeasureStyle").TextAlign
                    minCellStyle.TextAlign = MyGridControl.Styles(Me.QueryMeasures.Item(ab).MeasureCaption & "_MeasureStyle").TextAlign
                End If


            Next
            ' The outer loop runs over measures and the inner loops over every data cell, so the
            ' work is measures × rows × columns. Each pass styles only the cells whose measure
            ' matches measure ij.
            With MyGridControl
                .Redraw = False
                Dim ij As Integer
                For ij = 0 To QueryMeasures.Count - 1

                    Dim currentcol As Integer
                    Dim currentrow As Integer
                    Dim r As Integer
                    Dim c As Integer
                    ' The same counters index both the grid and mvarDataArray, so the array is
                    ' addressed in grid coordinates that include the fixed offset. For example,
                    ' with 2 fixed rows and 1 fixed column, the first data cell is read from
                    ' position (2, 1).
                    currentrow = mvarFixedRowCount
                    For r = 0 To mvarRowCount - 1
                        currentcol = mvarFixedColumnCount
                        For c = 0 To mvarColumnCount - 1

                            Dim qt As QueryTableCell
                            qt = mvarDataArray.GetValue(currentrow, currentcol)
                            Dim currentQueryMeasureCellStyle As CellStyle
                            currentQueryMeasureCellStyle = currentCellStyle
                            If qt IsNot Nothing AndAlso mygridcontrol.Styles(qt.CellMeasureCaption & "_MeasureStyle") IsNot Nothing Then currentQueryMeasureCellStyle = mygridcontrol.Styles(qt.CellMeasureCaption & "_MeasureStyle")

                            If qt IsNot Nothing Then
                                If qt.CellMeasure.Equals(Me.QueryMeasures.Item(ij).MeasureName) Then
                                    If Me.QueryMeasures.Item(ij).IsExceptionDefined = True Then

                                        ' The styles are fetched again by name and recreated if
                                        ' absent. The format string is set on every matching cell,
                                        ' so the highlighted value shows with the measure's
                                        ' current FormatStringToUse.
                                        If MyGridControl.Styles(Me.QueryMeasures.Item(ij).MeasureCaption & "_MAXIMUM") IsNot Nothing Then
                                            maxCellStyle = MyGridControl.Styles(Me.QueryMeasures.Item(ij).MeasureCaption & "_MAXIMUM")
                                            maxCellStyle.Format = Me.QueryMeasures.Item(ij).FormatStringToUse

                                        Else
                                            maxCellStyle = MyGridControl.Styles.Add(Me.QueryMeasures.Item(ij).MeasureCaption & "_MAXIMUM", currentCellStyle)
                                            maxCellStyle.Font = currentCellStyle.Font
                                            maxCellStyle.BackColor = Me.QueryMeasures.Item(ij).MaximumBackColor
                                            maxCellStyle.ForeColor = Me.QueryMeasures.Item(ij).MaximumForeColor
                                            maxCellStyle.Border.Color = currentCellStyle.Border.Color
                                            maxCellStyle.Format = Me.QueryMeasures.Item(ij).FormatStringToUse
                                        End If

                                        If MyGridControl.Styles(Me.QueryMeasures.Item(ij).MeasureCaption & "_MINIMUM") IsNot Nothing Then
                                            minCellStyle = MyGridControl.Styles(Me.QueryMeasures.Item(ij).MeasureCaption & "_MINIMUM")
                                            minCellStyle.Format = Me.QueryMeasures.Item(ij).FormatStringToUse
                                        Else

                                            minCellStyle = MyGridControl.Styles.Add(Me.QueryMeasures.Item(ij).MeasureCaption & "_MINIMUM", currentCellStyle)
                                            minCellStyle.Font = currentCellStyle.Font
                                            minCellStyle.BackColor = Me.QueryMeasures.Item(ij).MinimumBackColor
                                            minCellStyle.ForeColor = Me.QueryMeasures.Item(ij).MinimumForeColor
                                            minCellStyle.Border.Color = currentCellStyle.Border.Color

                                            minCellStyle.Format = Me.QueryMeasures.Item(ij).FormatStringToUse

                                        End If
                                        ' Select Case True takes the first case that holds, and
                                        ' both bounds are inclusive. With minimum 100 and maximum
                                        ' 500, a value of 80 or 100 gets the min style, 600 gets
                                        ' the max style, and 300 keeps whatever style it had. If
                                        ' the minimum is not below the maximum, a value meeting
                                        ' both takes the min style.
                                        If qt.IsNumericCell AndAlso qt.ValueOriginal IsNot Nothing Then
                                            Select Case True
                                                Case CDbl(qt.ValueOriginal) <= Me.QueryMeasures.Item(ij).MinimumValue
                                                    .SetCellStyle(currentrow, currentcol, minCellStyle)
                                                    ' The row is only ever made taller, to the style
                                                    ' font height plus RowHeightConstant, and never
                                                    ' shrunk, so a larger highlight font stays readable.
                                                    If minCellStyle.Font.Height + RowHeightConstant > .Rows(currentrow).Height Then .Rows(currentrow).Height = minCellStyle.Font.Height + RowHeightConstant
                                                Case CDbl(qt.ValueOriginal) >= Me.QueryMeasures.Item(ij).MaximumValue
                                                    .SetCellStyle(currentrow, currentcol, maxCellStyle)
                                                    If maxCellStyle.Font.Height + RowHeightConstant > .Rows(currentrow).Height Then .Rows(currentrow).Height = maxCellStyle.Font.Height + RowHeightConstant
                                            End Select

                                        Else
                                            ' A non-numeric or empty cell gets the minimum style unless the
                                            ' measure excludes empty cells.
                                            If Me.QueryMeasures.Item(ij).ExcludeEmptyCells = False Then
                                                .SetCellStyle(currentrow, currentcol, minCellStyle)
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                            currentcol += 1
                        Next
                        currentrow += 1
                    Next
                Next

                .Redraw = True
            End With
        End Sub

        ''' <summary>
        ''' Same style preparation as DisplayExceptions, but with a single pass over the cells. Each
        ''' cell's measure is resolved from the grid itself, so no QueryTableCell array is needed.
        ''' </summary>
        Public Overloads Sub DisplayFastExceptions(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
            If mvarColumnAxis Is Nothing Then Exit Sub
            Dim currentCellStyle As CellStyle

            If MyGridControl.Styles("DataStyle") IsNot Nothing Then
                currentCellStyle = MyGridControl.Styles("DataStyle")
            Else
                currentCellStyle = MyGridControl.Styles.Add("DataStyle")
                currentCellStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
                currentCellStyle.BackColor = Color.White
                currentCellStyle.ForeColor = SystemColors.ControlText
                currentCellStyle.TextAlign = TextAlignEnum.RightCenter
                currentCellStyle.Border.Color = SystemColors.Control

            End If

            Dim s As Integer

            For s = 0 To QueryMeasures.Count - 1
                If MyGridControl.Styles(Me.QueryMeasures.Item(s).MeasureCaption & "_MAXIMUM") IsNot Nothing Then
                    MyGridControl.Styles.Remove(Me.QueryMeasures.Item(s).MeasureCaption & "_MAXIMUM")
                End If
                If MyGridControl.Styles(Me.QueryMeasures.Item(s).MeasureCaption & "_MINIMUM") IsNot Nothing Then
                    MyGridControl.Styles.Remove(Me.QueryMeasures.Item(s).MeasureCaption & "_MINIMUM")
                End If

            Next


            Dim ab As Integer
            Dim maxCellStyle As CellStyle
            Dim minCellStyle As CellStyle


            For ab = 0 To QueryMeasures.Count - 1
                maxCellStyle = MyGridControl.Styles.Add(Me.QueryMeasures.Item(ab).MeasureCaption & "_MAXIMUM", currentCellStyle)
                maxCellStyle.Font = currentCellStyle.Font
                maxCellStyle.BackColor = Me.QueryMeasures.Item(ab).MaximumBackColor
                maxCellStyle.ForeColor = Me.QueryMeasures.Item(ab).MaximumForeColor
                maxCellStyle.Border.Color = currentCellStyle.Border.Color

                minCellStyle = MyGridControl.Styles.Add(Me.QueryMeasures.Item(ab).MeasureCaption & "_MINIMUM", currentCellStyle)
                minCellStyle.Font = currentCellStyle.Font
                minCellStyle.BackColor = Me.QueryMeasures.Item(ab).MinimumBackColor
                minCellStyle.ForeColor = Me.QueryMeasures.Item(ab).MinimumForeColor
                minCellStyle.Border.Color = currentCellStyle.Border.Color

                maxCellStyle.TextAlign = currentCellStyle.TextAlign
                minCellStyle.TextAlign = currentCellStyle.TextAlign


                If MyGridControl.Styles(Me.QueryMeasures.Item(ab).MeasureCaption & "_MeasureStyle") IsNot Nothing Then
                    maxCellStyle.TextAlign = MyGridControl.Styles(Me.QueryMeasures.Item(ab).MeasureCaption & "_MeasureStyle").TextAlign
                    minCellStyle.TextAlign = MyGridControl.Styles(Me.QueryMeasures.Item(ab).MeasureCaption & "_MeasureStyle").TextAlign
                End If


            Next
            With MyGridControl
                .Redraw = False

                Dim currentcol As Integer
                Dim currentrow As Integer
                Dim r As Integer
                Dim c As Integer
                Dim tmpcell As Microsoft.AnalysisServices.AdomdClient.Cell
                Dim tmpMeasure As QueryMeasure
                currentrow = mvarFixedRowCount
                For r = 0 To mvarRowCount - 1
                    currentcol = mvarFixedColumnCount
                    For c = 0 To mvarColumnCount - 1
                        tmpcell = Nothing
                        tmpMeasure = Nothing
                        ' Only user data whose exact runtime type is AdomdClient.Cell is used. A
                        ' cell with other or no user data leaves tmpcell Nothing and is not
                        ' styled.
                        If Not MyGridControl.GetUserData(currentrow, currentcol) Is Nothing Then
                            If MyGridControl.GetUserData(currentrow, currentcol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                tmpcell = MyGridControl.GetUserData(currentrow, currentcol)
                            End If
                        End If

                        If Not tmpcell Is Nothing Then
                            ' The measure comes from GetFastQueryMeasure for this grid position.
                            ' When it returns Nothing, the cell is left as it is.
                            tmpMeasure = GetFastQueryMeasure(MyGridControl, currentrow, currentcol)
                        End If

                        If Not tmpMeasure Is Nothing Then

                            ' Style lookup and creation mirror the data-array path, so both paths
                            ' leave the same named styles with the measure's format applied.
                            If tmpMeasure.IsExceptionDefined = True Then
                                If Not MyGridControl.Styles(tmpMeasure.MeasureCaption & "_MAXIMUM") Is Nothing Then
                                    maxCellStyle = MyGridControl.Styles(tmpMeasure.MeasureCaption & "_MAXIMUM")
                                    maxCellStyle.Format = tmpMeasure.FormatStringToUse

                                Else
                                    maxCellStyle = MyGridControl.Styles.Add(tmpMeasure.MeasureCaption & "_MAXIMUM", currentCellStyle)
                                    maxCellStyle.Font = currentCellStyle.Font
                                    maxCellStyle.BackColor = tmpMeasure.MaximumBackColor
                                    maxCellStyle.ForeColor = tmpMeasure.MaximumForeColor
                                    maxCellStyle.Border.Color = currentCellStyle.Border.Color
                                    maxCellStyle.Format = tmpMeasure.FormatStringToUse


                                End If

                                If Not MyGridControl.Styles(tmpMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                    minCellStyle = MyGridControl.Styles(tmpMeasure.MeasureCaption & "_MINIMUM")
                                    minCellStyle.Format = tmpMeasure.FormatStringToUse
                                Else

                                    minCellStyle = MyGridControl.Styles.Add(tmpMeasure.MeasureCaption & "_MINIMUM", currentCellStyle)
                                    minCellStyle.Font = currentCellStyle.Font
                                    minCellStyle.BackColor = tmpMeasure.MinimumBackColor
                                    minCellStyle.ForeColor = tmpMeasure.MinimumForeColor
                                    minCellStyle.Border.Color = currentCellStyle.Border.Color
                                    minCellStyle.Format = tmpMeasure.FormatStringToUse

                                End If

                                ' Reading Value is probed on its own inside Try. If reading it
                                ' throws, control jumps to ne, skipping any styling of this cell
                                ' but still advancing the column counter.
                                Try
                                    If Not tmpcell.Value Is Nothing Then

                                    End If
                                Catch ex As Exception
                                    GoTo ne
                                End Try
                                ' Unlike the data-array path, which tests the cell's
                                ' IsNumericCell, this path tests whether the measure itself is
                                ' numeric. The same inclusive min-first threshold rule applies.
                                If tmpMeasure.IsNumeric AndAlso Not tmpcell.Value Is Nothing Then
                                    Select Case True
                                        Case CDbl(tmpcell.Value) <= tmpMeasure.MinimumValue
                                            .SetCellStyle(currentrow, currentcol, minCellStyle)
                                            If minCellStyle.Font.Height + RowHeightConstant > .Rows(currentrow).Height Then .Rows(currentrow).Height = minCellStyle.Font.Height + RowHeightConstant
                                        Case CDbl(tmpcell.Value) >= tmpMeasure.MaximumValue
                                            .SetCellStyle(currentrow, currentcol, maxCellStyle)
                                            If maxCellStyle.Font.Height + RowHeightConstant > .Rows(currentrow).Height Then .Rows(currentrow).Height = maxCellStyle.Font.Height + RowHeightConstant
                                    End Select

                                Else
                                    ' An empty cell, or a cell of a non-numeric measure, gets the
                                    ' min style and a row-height check unless the measure excludes
                                    ' empty cells.
                                    If tmpMeasure.ExcludeEmptyCells = True Then
                                    Else
                                        .SetCellStyle(currentrow, currentcol, minCellStyle)
                                        If minCellStyle.Font.Height + RowHeightConstant > .Rows(currentrow).Height Then .Rows(currentrow).Height = minCellStyle.Font.Height + RowHeightConstant

                                    End If

                                End If

                            End If

                        End If
' The label sits before the column increment, so a skipped cell still moves currentcol on and
' later cells keep their correct grid positions.
ne:
                        currentcol += 1
                    Next
                    currentrow += 1
                Next
                .Redraw = True
            End With

        End Sub

#End Region

#Region "Zeros instead of Nulls Section"

        ''' <summary>
        ''' Needs a column axis, and falls back to the fast variant when there is no data array.
        ''' Only numeric cells with no original value are touched. They become 0 when
        ''' IsItReplaceNULLwithZeros is set and are cleared otherwise, so a call with the flag off
        ''' undoes an earlier zero fill. Cells holding values are never changed.
        ''' </summary>
        Public Sub DisplayZerosInsteadNULLs(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False) Implements ITableResult.DisplayZerosInsteadNULLs
            If mvarColumnAxis Is Nothing Then Exit Sub
            If Me.mvarDataArray Is Nothing Then
                DisplayZerosInsteadNULLs_Fast(MyGridControl, MyIncludeData)
                Exit Sub
            End If

            With MyGridControl
                .Redraw = False

                Dim currentcol As Integer
                Dim currentrow As Integer
                Dim r As Integer
                Dim c As Integer
                currentrow = mvarFixedRowCount
                For r = 0 To mvarRowCount - 1
                    currentcol = mvarFixedColumnCount
                    For c = 0 To mvarColumnCount - 1
                        Dim qt As QueryTableCell
                        qt = mvarDataArray.GetValue(currentrow, currentcol)
                        If Not qt Is Nothing Then
                            ' The test uses ValueOriginal rather than the grid text. A 0 written
                            ' by an earlier call is therefore still recognised as empty, and a
                            ' real zero from the query is never cleared.
                            If qt.IsNumericCell AndAlso qt.ValueOriginal Is Nothing Then
                                If IsItReplaceNULLwithZeros Then
                                    MyGridControl.Item(currentrow, currentcol) = 0
                                Else
                                    MyGridControl.Item(currentrow, currentcol) = Nothing
                                End If
                            End If
                        End If
                        currentcol += 1
                    Next
                    currentrow += 1
                Next
                .Redraw = True
            End With

        End Sub

        ''' <summary>
        ''' Same decision as DisplayZerosInsteadNULLs, taken from the ADOMD Cell in the grid's user
        ''' data and the measure's IsNumeric flag instead of a QueryTableCell.
        ''' </summary>
        Public Sub DisplayZerosInsteadNULLs_Fast(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
            If mvarColumnAxis Is Nothing Then Exit Sub
            With MyGridControl
                .Redraw = False

                Dim currentcol As Integer
                Dim currentrow As Integer
                Dim r As Integer
                Dim c As Integer
                Dim tmpcell As Microsoft.AnalysisServices.AdomdClient.Cell
                Dim tmpMeasure As QueryMeasure
                Dim tmpMeasureCellStyle As CellStyle
                Dim currentCellStyle As CellStyle
                currentrow = mvarFixedRowCount
                For r = 0 To mvarRowCount - 1
                    currentcol = mvarFixedColumnCount
                    For c = 0 To mvarColumnCount - 1
                        tmpcell = Nothing
                        tmpMeasure = Nothing
                        ' Each cell starts with its cell and measure references reset to Nothing,
                        ' so a value found for the previous cell is never reused.
                        tmpMeasureCellStyle = currentCellStyle
                        If Not MyGridControl.GetUserData(currentrow, currentcol) Is Nothing Then
                            If MyGridControl.GetUserData(currentrow, currentcol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                tmpcell = MyGridControl.GetUserData(currentrow, currentcol)
                            End If
                        End If

                        If Not tmpcell Is Nothing Then
                            tmpMeasure = GetFastQueryMeasure(MyGridControl, currentrow, currentcol)
                        End If
                        If Not tmpMeasure Is Nothing Then
                            ' A cell whose Value cannot be read is skipped through ne, keeping the
                            ' column count in step.
                            Try
                                If Not tmpcell.Value Is Nothing Then

                                End If
                            Catch ex As Exception
                                GoTo ne
                            End Try

                            If tmpMeasure.IsNumeric AndAlso tmpcell.Value Is Nothing Then

                                If IsItReplaceNULLwithZeros Then
                                    ' Writes go to the grid cell's displayed item only. The ADOMD
                                    ' Cell kept as user data is not changed, so later calls still
                                    ' see it as empty.
                                    MyGridControl.Item(currentrow, currentcol) = 0
                                Else
                                    MyGridControl.Item(currentrow, currentcol) = Nothing
                                End If
                            End If
                        End If
ne:
                        currentcol += 1
                    Next
                    currentrow += 1
                Next
                .Redraw = True
            End With

        End Sub


#End Region


#Region "Merge Section"

        ''' <summary>
        ''' Stores the row-merge flag in mvarMergeRows. Setting it does not touch the grid by
        ''' itself.
        ''' </summary>
        Public Property bMergeRows As Boolean
            Get
                Return mvarMergeRows
            End Get
            Set(ByVal value As Boolean)
                mvarMergeRows = value
            End Set
        End Property

        ''' <summary>
        ''' Stores the column-merge flag in mvarMergeColumns. Like bMergeRows, the value is only
        ''' kept here.
        ''' </summary>
        Public Property bMergeColumns As Boolean
            Get
                Return mvarMergeColumns
            End Get
            Set(ByVal value As Boolean)
                mvarMergeColumns = value
            End Set
        End Property
#End Region
#Region "Custom Formatting Section"

        ''' <summary>
        ''' For every measure, each grid style whose name contains the measure caption or measure
        ''' name followed by "_" gets the measure's FormatStringToUse. This covers its _MAXIMUM,
        ''' _MINIMUM and _MeasureStyle styles in one sweep. Because the test is a substring match,
        ''' caption "Sales" also matches "Net Sales_MAXIMUM", and the measure later in QueryMeasures
        ''' sets the format last.
        ''' </summary>
        Public Overloads Sub DisplayNewMeasureFormat(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
            Try
                Dim currentQueryMeasure As QueryMeasure = Nothing

                MyGridControl.Redraw = False

                For Each currentQueryMeasure In Me.QueryMeasures

                    ' The inner loop scans every style in the grid once per measure, so the cost
                    ' grows with measures times styles.
                    For Each currentCellStyle As CellStyle In MyGridControl.Styles
                        If currentCellStyle.Name.Contains(currentQueryMeasure.MeasureCaption & "_") Or
 currentCellStyle.Name.Contains(currentQueryMeasure.MeasureName & "_") Then
                            currentCellStyle.Format = currentQueryMeasure.FormatStringToUse
                        End If
                    Next
                Next

            Catch ex As Exception

            End Try
            ' Auto-sizing runs after the Try block, so it still happens when a format assignment
            ' fails, letting columns fit the newly formatted text.
            AutoSizeRandC(MyGridControl)
            MyGridControl.Redraw = True
        End Sub
        ''' <summary>
        ''' Turns off redraw, lets AllowMerge and AutoSizeRandC rework the grid, then redraws once.
        ''' Any exception raised inside is caught and not passed to the caller.
        ''' </summary>
        Public Overloads Sub DisplayMergeUnmerge(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
            Try
                MyGridControl.Redraw = False
                AllowMerge(MyGridControl)
                AutoSizeRandC(MyGridControl)
                MyGridControl.Redraw = True
            Catch ex As Exception

            End Try
        End Sub
#End Region

#End Region

    End Class


End Namespace
