' Colours drill-through grid cells that fall outside per-measure limits, and adds one summary row
' at the bottom of the grid. ResetExceptions reads the exception documents in QueryExceptionsDT
' and builds a caption_MAXIMUM and caption_MINIMUM cell style for each matching measure. It also
' copies colours and limits onto the measure objects in mvarQmeasures. DisplayFastExceptions later
' rebuilds those styles from the measure values and applies them cell by cell, but only to
' measures whose IsExceptionDefined flag ResetExceptions has set. The two Show methods resize the
' grid to hold one sum row and fill it through MeasuresInCOLSdataBottom, passing "SUM" or "PSER".
#Region " Logical Imports "
Imports GarroTix.DataValidation.Validations
Imports GarroTix.Data
Imports GarroTix.Data.Enumerators

#End Region
#Region " Imports "

Imports System.Runtime.InteropServices

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGridPrintable
Imports C1.C1Excel
Imports C1.Win.C1Preview

Imports GarroTix.Common
Imports GarroTix.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.ABC.Analysis
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.ReportingServices
Imports GarroTix.CubePlayer.Viewer

#End Region
#Region " Main class Object "
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ControlDrillThrough
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

#Region " Variable Declarations "

#Region " New Variables "
#End Region
#Region " Object Traduced "
#End Region

    ''' <summary>
    ''' First grid row and column that hold data; DisplayFastExceptions starts its scan at these
    ''' indexes.
    ''' </summary>
    Private mvarFixedRowCount As Integer
    Private mvarFixedColumnCount As Integer
    ''' <summary>
    ''' Number of summary rows and columns added after the data; both Show methods set one bottom
    ''' row and no right column.
    ''' </summary>
    Private mvarSumRowCount As Integer
    Private mvarSumColumnCount As Integer

    ''' <summary>
    ''' Names of the grid styles for extra column headers, the summary column, the summary row and
    ''' their corner cell; each is passed to its own style helper in the Show methods.
    ''' </summary>
    Private Const ATTRIBUTE_TABLE_EXTRA_COLUMN_HEADER_STYLE As String = "TableExtraColumnHeaderStyle"
    Private Const ATTRIBUTE_TABLE_SUMS_RIGHT_STYLE As String = "QuerySumsRightStyle"
    Private Const ATTRIBUTE_TABLE_SUMS_BOTTOM_STYLE As String = "QuerySumsBottomStyle"
    Private Const ATTRIBUTE_TABLE_SUMS_RIGHT_BOTTOM_STYLE As String = "QuerySumsRightBottomStyle"

#End Region

#Region " Public Procedures "

#Region " Exceptions "
#Region " Exceptions Display Fast "
    ''' <summary>
    ''' Walks the data area column by column and gives each cell of a numeric drill-through measure
    ''' either its measure style or a minimum or maximum highlight style.
    ''' </summary>
    Private Sub DisplayFastExceptions(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional MyIncludeData As Boolean = False)
        Dim tmpValue As Double = 0.0
        Dim aRowLBound As Integer
        Dim aColLBound As Integer

        Dim aR As Integer
        Dim aC As Integer

        Dim mCellStyle_DEFAULT As C1.Win.C1FlexGrid.CellStyle

        Dim aR1 As Integer

        Dim mCellStyle_MAX As C1.Win.C1FlexGrid.CellStyle
        Dim mCellStyle_MIN As C1.Win.C1FlexGrid.CellStyle

        Dim tmpQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

        Dim aCellStyle As C1.Win.C1FlexGrid.CellStyle

        Dim tmpCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell

        If QueryMeasures Is Nothing Then
            QueryMeasures = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures
        End If
        QueryMeasures = mvarQmeasures

        ' Returns before any style is created or removed, so a grid with fewer than two columns
        ' keeps whatever styles it already had.
        If MyGridControl.Cols.Count < 2 Then
            Exit Sub
        End If

        ' Reuses the grid's data style when it exists; otherwise creates it with a regular font,
        ' white background and right-aligned text, so every limit style below has a base to copy.
        If Not MyGridControl.Styles(ATTRIBUTE_TABLE_DATA_STYLE) Is Nothing Then
            mCellStyle_DEFAULT = MyGridControl.Styles(ATTRIBUTE_TABLE_DATA_STYLE)
        Else
            mCellStyle_DEFAULT = MyGridControl.Styles.Add(ATTRIBUTE_TABLE_DATA_STYLE)

            mCellStyle_DEFAULT.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
            mCellStyle_DEFAULT.BackColor = Color.White
            mCellStyle_DEFAULT.ForeColor = SystemColors.ControlText
            mCellStyle_DEFAULT.TextAlign = TextAlignEnum.RightCenter
            mCellStyle_DEFAULT.Border.Color = SystemColors.Control
        End If


        ' Drops every measure's old limit styles first, so none from an earlier layout or
        ' exception set survive into this pass.
        For aR1 = 0 To mvarQmeasures.Count - 1
            If Not MyGridControl.Styles(mvarQmeasures.Item(aR1).MeasureCaption & "_MAXIMUM") Is Nothing Then

                MyGridControl.Styles.Remove(mvarQmeasures.Item(aR1).MeasureCaption & "_MAXIMUM")

            End If
            If Not MyGridControl.Styles(mvarQmeasures.Item(aR1).MeasureCaption & "_MINIMUM") Is Nothing Then
                MyGridControl.Styles.Remove(mvarQmeasures.Item(aR1).MeasureCaption & "_MINIMUM")
            End If
        Next

        ' Rebuilds limit styles only for numeric drill-through measures, copying the default style
        ' and taking colours from the measure; alignment follows the measure's _MeasureStyle when
        ' it exists, so highlighted cells line up with normal ones.
        For aR1 = 0 To mvarQmeasures.Count - 1
            If Not QueryMeasures.Item(aR1).IsNumericDrillThrough Then
                Continue For
            End If

            mCellStyle_MAX = MyGridControl.Styles.Add(QueryMeasures.Item(aR1).MeasureCaption & "_MAXIMUM", mCellStyle_DEFAULT)
            mCellStyle_MAX.Font = mCellStyle_DEFAULT.Font
            mCellStyle_MAX.BackColor = QueryMeasures.Item(aR1).MaximumBackColor
            mCellStyle_MAX.ForeColor = QueryMeasures.Item(aR1).MaximumForeColor
            mCellStyle_MAX.Border.Color = mCellStyle_DEFAULT.Border.Color

            mCellStyle_MIN = MyGridControl.Styles.Add(QueryMeasures.Item(aR1).MeasureCaption & "_MINIMUM", mCellStyle_DEFAULT)
            mCellStyle_MIN.Font = mCellStyle_DEFAULT.Font
            mCellStyle_MIN.BackColor = QueryMeasures.Item(aR1).MinimumBackColor
            mCellStyle_MIN.ForeColor = QueryMeasures.Item(aR1).MinimumForeColor
            mCellStyle_MIN.Border.Color = mCellStyle_DEFAULT.Border.Color

            mCellStyle_MAX.TextAlign = mCellStyle_DEFAULT.TextAlign
            mCellStyle_MIN.TextAlign = mCellStyle_DEFAULT.TextAlign

            If Not MyGridControl.Styles(QueryMeasures.Item(aR1).MeasureCaption & "_MeasureStyle") Is Nothing Then
                mCellStyle_MAX.TextAlign = MyGridControl.Styles(QueryMeasures.Item(aR1).MeasureCaption & "_MeasureStyle").TextAlign
                mCellStyle_MIN.TextAlign = MyGridControl.Styles(QueryMeasures.Item(aR1).MeasureCaption & "_MeasureStyle").TextAlign
            End If
        Next

        With MyGridControl
            ' Painting stays suspended while styles are set cell by cell and is resumed at the end
            ' of the With block.
            .Redraw = False

            aColLBound = mvarFixedColumnCount
            ' aC only counts the iterations, mvarColumnCount - 1 of them, while aColLBound holds
            ' the real grid column, starting at the first non-fixed column.
            For aC = 0 To mvarColumnCount - 1 - 1
                aRowLBound = mvarFixedRowCount

                ' The measure is resolved once per column from its first data cell, so every cell
                ' in a column is judged by the same limits.
                tmpQueryMeasure = Me.GetFastQueryMeasureQM(MyGridControl, aRowLBound, aColLBound)

                ' Covers mvarRowCount - 2 rows from the first data row; with one fixed row and
                ' mvarRowCount of 12, that is rows 1 to 10, leaving row 11 (the bottom sum row)
                ' untouched.
                For aR = 0 To mvarRowCount - 1 - 1 - 1

                    ' A non-numeric measure leaves the whole column with the styles it already
                    ' had.
                    If Not tmpQueryMeasure.IsNumericDrillThrough Then
                        Exit For
                    End If

                    ' Each cell starts from the default data style and switches to the measure's
                    ' own style when the grid has one.
                    aCellStyle = mCellStyle_DEFAULT
                    ' An empty cell counts as 0, as does text that CDbl cannot convert, which
                    ' falls below any positive MinimumValue.
                    If .Item(aRowLBound, aColLBound) IsNot Nothing Then
                        Try
                            tmpValue = CDbl(.Item(aRowLBound, aColLBound))
                        Catch ex As Exception
                            tmpValue = 0
                        End Try
                    Else
                        tmpValue = 0
                    End If

                    If Not tmpQueryMeasure Is Nothing Then
                        If Not .Styles(tmpQueryMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                            aCellStyle = .Styles(tmpQueryMeasure.MeasureCaption & "_MeasureStyle")
                        End If

                        ' Limit styles are fetched, or recreated if missing, and given the
                        ' measure's format string every time, so a highlighted value keeps its
                        ' number format.
                        If tmpQueryMeasure.IsExceptionDefined Then

                            If Not MyGridControl.Styles(tmpQueryMeasure.MeasureCaption & "_MAXIMUM") Is Nothing Then
                                mCellStyle_MAX = MyGridControl.Styles(tmpQueryMeasure.MeasureCaption & "_MAXIMUM")
                                mCellStyle_MAX.Format = tmpQueryMeasure.FormatStringToUse

                            Else
                                mCellStyle_MAX = MyGridControl.Styles.Add(tmpQueryMeasure.MeasureCaption & "_MAXIMUM", mCellStyle_DEFAULT)

                                mCellStyle_MAX.Font = mCellStyle_DEFAULT.Font
                                mCellStyle_MAX.BackColor = tmpQueryMeasure.MaximumBackColor
                                mCellStyle_MAX.ForeColor = tmpQueryMeasure.MaximumForeColor
                                mCellStyle_MAX.Border.Color = mCellStyle_DEFAULT.Border.Color
                                mCellStyle_MAX.Format = tmpQueryMeasure.FormatStringToUse
                            End If

                            If Not MyGridControl.Styles(tmpQueryMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                mCellStyle_MIN = MyGridControl.Styles(tmpQueryMeasure.MeasureCaption & "_MINIMUM")
                                mCellStyle_MIN.Format = tmpQueryMeasure.FormatStringToUse
                            Else
                                mCellStyle_MIN = MyGridControl.Styles.Add(tmpQueryMeasure.MeasureCaption & "_MINIMUM", mCellStyle_DEFAULT)

                                mCellStyle_MIN.Font = mCellStyle_DEFAULT.Font
                                mCellStyle_MIN.BackColor = tmpQueryMeasure.MinimumBackColor
                                mCellStyle_MIN.ForeColor = tmpQueryMeasure.MinimumForeColor
                                mCellStyle_MIN.Border.Color = mCellStyle_DEFAULT.Border.Color
                                mCellStyle_MIN.Format = tmpQueryMeasure.FormatStringToUse
                            End If

                            If tmpQueryMeasure.IsNumericDrillThrough = True Then

                                ' Select Case True takes the first branch that matches. With
                                ' MinimumValue 10 and MaximumValue 100, a value of 5 gets the
                                ' minimum style, 150 gets the maximum style, and 50 or exactly 100
                                ' keeps the measure style. The minimum test runs first, so it wins
                                ' if the limits overlap.
                                Select Case True
                                    Case tmpValue < tmpQueryMeasure.MinimumValue

                                        .SetCellStyle(aRowLBound, aColLBound, mCellStyle_MIN)

                                        ' Grows the row to the taller highlight font plus two
                                        ' pixels so the text fits; rows are never made shorter
                                        ' here.
                                        If mCellStyle_MIN.Font.Height > aCellStyle.Font.Height Then
                                            .Rows.Item(aRowLBound).Height = mCellStyle_MIN.Font.Height + 2
                                        End If
                                    Case tmpValue > tmpQueryMeasure.MaximumValue

                                        .SetCellStyle(aRowLBound, aColLBound, mCellStyle_MAX)

                                        If mCellStyle_MAX.Font.Height > aCellStyle.Font.Height Then
                                            .Rows.Item(aRowLBound).Height = mCellStyle_MAX.Font.Height + 2
                                        End If
                                    Case Else
                                        .SetCellStyle(aRowLBound, aColLBound, aCellStyle)
                                End Select

                            Else
                                If tmpQueryMeasure.ExcludeEmptyCells Then

                                    .SetCellStyle(aRowLBound, aColLBound, aCellStyle)

                                Else

                                    .SetCellStyle(aRowLBound, aColLBound, mCellStyle_MIN)
                                    If mCellStyle_MIN.Font.Height > aCellStyle.Font.Height Then
                                        .Rows.Item(aRowLBound).Height = mCellStyle_MIN.Font.Height + 2
                                    End If
                                End If

                            End If

                        Else
                            ' Measures without exceptions still get their measure style set again,
                            ' which replaces any highlight left on the cell from an earlier pass.
                            .SetCellStyle(aRowLBound, aColLBound, aCellStyle)
                        End If
                    End If
                    ' aRowLBound moves down with the inner loop and goes back to the first data
                    ' row for each new column.
                    aRowLBound += 1
                Next

                aColLBound += 1
            Next

            .Redraw = True
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the limit styles of GridQueryResults from the exception documents and copies their
    ''' colours and limits onto the matching measures, which DisplayFastExceptions then reads.
    ''' </summary>
    Private Sub ResetExceptions()
        Dim tmpQueryException As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryException
        Dim tmpQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Dim aR As Integer

        Dim mCellStyle_MAX As C1.Win.C1FlexGrid.CellStyle
        Dim mCellStyle_MIN As C1.Win.C1FlexGrid.CellStyle

        Dim tmpStr_Max As String = ""
        Dim tmpStr_Min As String = ""

        Try
            ' Returns with nothing changed when there is no grid, when exceptions are switched
            ' off, or when the exception list is missing or empty; old limit styles then stay in
            ' place.
            If GridQueryResults Is Nothing Then

                Exit Sub

            End If

            If Not IsExceptionsDefined Then

                Exit Sub

            End If

            If QueryExceptionsDT Is Nothing Then

                Exit Sub

            End If

            If QueryExceptionsDT.Count = 0 Then

                Exit Sub

            End If

            mCellStyle_MAX = Nothing
            mCellStyle_MIN = Nothing

            ' Every measure loses its limit styles here, so a measure with no valid exception
            ' document ends up with none.
            For aR = 0 To mvarQmeasures.Count - 1
                If Not GridQueryResults.Styles(mvarQmeasures.Item(aR).MeasureCaption & "_MAXIMUM") Is Nothing Then

                    GridQueryResults.Styles.Remove(mvarQmeasures.Item(aR).MeasureCaption & "_MAXIMUM")

                End If
                If Not GridQueryResults.Styles(mvarQmeasures.Item(aR).MeasureCaption & "_MINIMUM") Is Nothing Then
                    GridQueryResults.Styles.Remove(mvarQmeasures.Item(aR).MeasureCaption & "_MINIMUM")
                End If
            Next

            For Each tmpQueryException In QueryExceptionsDT

                ' Only valid documents are applied. Each is matched by MeasureName against
                ' ItemUniqueName, and the Exit For further down stops at the first measure that
                ' matches.
                If tmpQueryException.IsValidDocument Then
                    For Each tmpQueryMeasure In mvarQmeasures
                        If tmpQueryMeasure.MeasureName.Equals(tmpQueryException.ItemUniqueName) Then

                            tmpQueryMeasure.ExcludeEmptyCells = tmpQueryException.ExcludeEmptyCells

                            Try
                                ' C1FlexGrid parses the stored style string. A failed parse or an
                                ' error ends the whole reset, so documents after it are not
                                ' applied; on an error the half-built style is removed first.
                                mCellStyle_MAX = GridQueryResults.Styles.Add(tmpQueryMeasure.MeasureCaption & "_MAXIMUM")

                                If Not mCellStyle_MAX.ParseString(tmpQueryException.MaxStyle) Then
                                    Exit Sub
                                End If

                            Catch ex As Exception
                                If Not mCellStyle_MAX Is Nothing Then
                                    GridQueryResults.Styles.Remove(mCellStyle_MAX)
                                End If
                                Exit Sub
                            End Try

                            Try
                                mCellStyle_MIN = GridQueryResults.Styles.Add(tmpQueryMeasure.MeasureCaption & "_MINIMUM")
                                If Not mCellStyle_MIN.ParseString(tmpQueryException.MinStyle) Then
                                    Exit Sub
                                End If

                                ' Pulls a plain colour name out of each style string. The string
                                ' is split on semicolons and its BackColor part is kept; that part
                                ' loses its label when it holds fewer than three comma parts, so
                                ' "BackColor:Red" becomes "Red" while "BackColor:255,0,0" stays
                                ' whole.
                                If True Then
                                    tmpStr_Max = tmpQueryException.MaxStyle
                                    tmpStr_Min = tmpQueryException.MinStyle

                                    Dim tmpArray_Max As String() = Split(tmpStr_Max, ";")
                                    Dim tmpArray_Min As String() = Split(tmpStr_Min, ";")
                                    Dim aExistsFormatMax As Boolean = False
                                    Dim aExistsBackColorMin As Boolean = False
                                    Dim aExistsBackColorMax As Boolean = False

                                    ' A leading Format part shifts the colour one position further
                                    ' along, which the positional fallback below relies on.
                                    If tmpArray_Max(0).Contains("Format") Then
                                        aExistsFormatMax = True
                                    End If

                                    ' Only strings with more than two parts are searched; shorter
                                    ' ones are kept whole and reach the colour lookup unchanged.
                                    If tmpArray_Max.Length > 2 Then
                                        For aR = 0 To tmpArray_Max.Length - 1
                                            If tmpArray_Max(aR).Contains("BackColor") Then
                                                tmpStr_Max = tmpArray_Max(aR)
                                                aExistsBackColorMax = True
                                                Exit For
                                            End If
                                        Next
                                        If aExistsBackColorMax Then
                                            Dim tmpArrayMaxForeColor As String() = Split(tmpStr_Max, ",")
                                            If tmpArrayMaxForeColor.Length < 3 Then
                                                tmpStr_Max = Replace(tmpStr_Max, "BackColor:", "")
                                            End If
                                        Else
                                            ' With no BackColor part, the colour is taken by
                                            ' position: the third part after a leading Format,
                                            ' otherwise the second.
                                            If aExistsFormatMax Then
                                                tmpStr_Max = tmpArray_Max(2)
                                            Else
                                                tmpStr_Max = tmpArray_Max(1)
                                            End If
                                        End If

                                    End If

                                    ' Same extraction for the minimum string, which tests its own
                                    ' first part for Format.
                                    If tmpArray_Min.Length > 2 Then
                                        For aR = 0 To tmpArray_Min.Length - 1
                                            If tmpArray_Min(aR).Contains("BackColor") Then
                                                tmpStr_Min = tmpArray_Min(aR)
                                                aExistsBackColorMin = True
                                                Exit For
                                            End If
                                        Next
                                        If aExistsBackColorMin Then
                                            Dim tmpArrayMinForeColor As String() = Split(tmpStr_Min, ",")
                                            If tmpArrayMinForeColor.Length < 3 Then
                                                tmpStr_Min = Replace(tmpStr_Min, "BackColor:", "")
                                            End If
                                        Else
                                            If tmpArray_Min(0).Contains("Format") Then
                                                tmpStr_Min = tmpArray_Min(2)
                                            Else
                                                tmpStr_Min = tmpArray_Min(1)
                                            End If
                                        End If

                                    End If


                                End If

                            Catch ex As Exception
                                If Not mCellStyle_MIN Is Nothing Then

                                    GridQueryResults.Styles.Remove(mCellStyle_MIN)
                                End If
                                Exit Sub
                            End Try

                            If Not mCellStyle_MAX Is Nothing AndAlso Not mCellStyle_MIN Is Nothing Then

                                ' Strings that still start with BackColor, such as an RGB triple,
                                ' are skipped and keep the colour ParseString gave them; any other
                                ' string is looked up as a colour name through Color.FromName.
                                If Not tmpStr_Max.StartsWith("BackColor") Then
                                    Dim tmpColorMax As Color = System.Drawing.Color.FromName(tmpStr_Max)
                                    mCellStyle_MAX.BackColor = tmpColorMax
                                End If

                                If Not tmpStr_Min.StartsWith("BackColor") Then
                                    Dim tmpColorMin As Color = System.Drawing.Color.FromName(tmpStr_Min)
                                    Dim tmpHex As String = (tmpColorMin.R).ToString + (tmpColorMin.G).ToString + (tmpColorMin.B).ToString
                                    mCellStyle_MIN.BackColor = tmpColorMin
                                End If

                                ' Marks the measure as having exceptions and copies the parsed
                                ' colours and the document's limits onto it; DisplayFastExceptions
                                ' compares cell values against these.
                                tmpQueryMeasure.IsExceptionDefined = True
                                tmpQueryMeasure.MaximumBackColor = mCellStyle_MAX.BackColor
                                tmpQueryMeasure.MaximumForeColor = mCellStyle_MAX.ForeColor
                                tmpQueryMeasure.MaximumValue = tmpQueryException.MaxValue
                                tmpQueryMeasure.MinimumBackColor = mCellStyle_MIN.BackColor
                                tmpQueryMeasure.MinimumForeColor = mCellStyle_MIN.ForeColor
                                tmpQueryMeasure.MinimumValue = tmpQueryException.MinValue

                                ' Alignment follows the measure style, or else the table data
                                ' style; if neither exists, the parsed alignment stays.
                                If Not GridQueryResults.Styles(tmpQueryMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                    mCellStyle_MIN.TextAlign = GridQueryResults.Styles(tmpQueryMeasure.MeasureCaption & "_MeasureStyle").TextAlign
                                    mCellStyle_MAX.TextAlign = GridQueryResults.Styles(tmpQueryMeasure.MeasureCaption & "_MeasureStyle").TextAlign
                                Else
                                    If Not GridQueryResults.Styles.Item(ATTRIBUTE_TABLE_DATA_STYLE) Is Nothing Then
                                        mCellStyle_MIN.TextAlign = GridQueryResults.Styles.Item(ATTRIBUTE_TABLE_DATA_STYLE).TextAlign
                                        mCellStyle_MAX.TextAlign = GridQueryResults.Styles.Item(ATTRIBUTE_TABLE_DATA_STYLE).TextAlign
                                    End If
                                End If
                            End If

                            Exit For

                        End If
                    Next
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region " Show Summary Bottom Data Fast "

    ''' <summary>
    ''' Resizes the grid, prepares the summary styles and fills the bottom row: fixed cells with
    ''' mode "S", then the data cells with mode "SUM".
    ''' </summary>
    Public Sub ShowSummaryBottomDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

        Dim tmpValue As Double = 0.0

        Dim tmpSumRowStyleQueryContextLevel As C1.Win.C1FlexGrid.CellStyle
        Dim tmpSumRowFixedExtraColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
        Dim tmpSumRowFixedExtraRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
        Dim tmpSumColStyle As C1.Win.C1FlexGrid.CellStyle
        Dim tmpSumRowStyleRemainingStyle As C1.Win.C1FlexGrid.CellStyle

        ' One bottom row and no right column; the row count below reads this value, so it must be
        ' set first.
        mvarSumRowCount = 1
        mvarSumColumnCount = 0

        With MyGridControl
            .Cols.Count = mvarColumnCount
            ' For example, mvarRowCount 12 gives 12 - 1 + 1 = 12 rows, so the last index, 11, is
            ' the sum row.
            .Rows.Count = mvarRowCount - 1 + mvarSumRowCount
        End With

        ' These helpers run before the Try, so an error in them leaves this method without the
        ' ErrorMessage report.
        tmpSumRowStyleQueryContextLevel = StyleBottom(MyGridControl, ATTRIBUTE_TABLE_SUMS_BOTTOM_STYLE)
        tmpSumColStyle = StyleRight(MyGridControl, ATTRIBUTE_TABLE_SUMS_RIGHT_STYLE)
        tmpSumRowStyleRemainingStyle = StyleRightBottom(MyGridControl, ATTRIBUTE_TABLE_SUMS_RIGHT_BOTTOM_STYLE)
        tmpSumRowFixedExtraColumnHeaderStyle = StyleFixedExtraCol(MyGridControl, ATTRIBUTE_TABLE_EXTRA_COLUMN_HEADER_STYLE)
        tmpSumRowFixedExtraRowHeaderStyle = StyleFixedExtraRow(MyGridControl, ATTRIBUTE_TABLE_EXTRA_ROW_HEADER_STYLE)

        Try
            With MyGridControl
                .Redraw = False
                ' Only fixed cells may merge, so equal values in the data and sum rows stay as
                ' separate cells.
                .AllowMerging = AllowMergingEnum.FixedOnly

                'ROWS AND COLS ALLWAYS MEASURES.

                MeasuresInCOLSsetFixedCols(MyGridControl, tmpSumRowFixedExtraRowHeaderStyle, "S")
                ' Writes the bottom row with mode "SUM", using This_Sum_Bottom_Row_Style_ as its
                ' style prefix, after the fixed columns have been set.
                MeasuresInCOLSdataBottom(MyGridControl, tmpSumRowFixedExtraRowHeaderStyle, "This_Sum_Bottom_Row_Style_", "SUM")

            End With
        Catch ex As Exception
            ' Errors are shown with a caption and the exception message and are not rethrown.
            ErrorMessage("Sums Bottom Measures", ex.Message, "Axis 0")
        End Try


        ' Placed outside the Try, so painting is turned back on even after an error.
        MyGridControl.Redraw = True

    End Sub

    ''' <summary>
    ''' Uses the same sizing and styles as ShowSummaryBottomDataFast, but skips the fixed-column
    ''' step and fills the bottom row with mode "PSER".
    ''' </summary>
    Public Sub ShowPercentSeries(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

        Dim tmpValue As Double = 0.0

        Dim tmpSumRowStyleQueryContextLevel As C1.Win.C1FlexGrid.CellStyle
        Dim tmpSumRowFixedExtraColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
        Dim tmpSumRowFixedExtraRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
        Dim tmpSumColStyle As C1.Win.C1FlexGrid.CellStyle
        Dim tmpSumRowStyleRemainingStyle As C1.Win.C1FlexGrid.CellStyle

        mvarSumRowCount = 1
        mvarSumColumnCount = 0

        With MyGridControl
            .Cols.Count = mvarColumnCount
            .Rows.Count = mvarRowCount - 1 + mvarSumRowCount
        End With

        tmpSumRowStyleQueryContextLevel = StyleBottom(MyGridControl, ATTRIBUTE_TABLE_SUMS_BOTTOM_STYLE)
        tmpSumColStyle = StyleRight(MyGridControl, ATTRIBUTE_TABLE_SUMS_RIGHT_STYLE)
        tmpSumRowStyleRemainingStyle = StyleRightBottom(MyGridControl, ATTRIBUTE_TABLE_SUMS_RIGHT_BOTTOM_STYLE)
        tmpSumRowFixedExtraColumnHeaderStyle = StyleFixedExtraCol(MyGridControl, ATTRIBUTE_TABLE_EXTRA_COLUMN_HEADER_STYLE)
        tmpSumRowFixedExtraRowHeaderStyle = StyleFixedExtraRow(MyGridControl, ATTRIBUTE_TABLE_EXTRA_ROW_HEADER_STYLE)

        Try
            With MyGridControl
                .Redraw = False
                .AllowMerging = AllowMergingEnum.FixedOnly

                'ROWS AND COLS ALLWAYS MEASURES.

                MeasuresInCOLSdataBottom(MyGridControl, tmpSumRowFixedExtraRowHeaderStyle, "This_Sum_Bottom_Row_Style_", "PSER")

            End With
        Catch ex As Exception
            ' Reported under the same caption as the sum method, so the two cannot be told apart
            ' from the message alone.
            ErrorMessage("Sums Bottom Measures", ex.Message, "Axis 0")
        End Try


        ' Placed after the Try, so painting resumes whether or not filling the row failed.
        MyGridControl.Redraw = True

    End Sub

#End Region

#End Region

End Class
End Namespace
#End Region
