' Adds the summary (sum) rows and columns to a result grid and provides the helpers that style its
' cells, plus small types used for ranking values. Each ShowSummary…Fast_1 routine does the same
' steps in the same order. It checks that column hierarchies exist, decides from
' MeasureAxisPosition how many sum rows and sum columns to add, and resizes the grid. It then
' builds the named region styles and fills the header and sum cells between BeginUpdate and
' EndUpdate. The shared fields mvarSumRowCount and mvarSumColumnCount are reset and set on every
' call, so they always describe the layout drawn most recently. The three plain ShowSummary…
' wrappers call the Fast_1 versions without an image list.
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common.AlphaImageList.ImageListExtensions

Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdClasses


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        Implements ITableResult

#Region "I. DEKLARACIJE"

        '''
        ''' Class fot Sorting 
        ''' 
        Private Class RankComparer
            Implements IComparer(Of RankSetter)

            ''' <summary>
            ''' Orders entries by Value in ascending order, for use with List.Sort. IsNull is not
            ''' looked at, so an entry whose Value was never set sorts as 0.0.
            ''' </summary>
            Public Function Compare(ByVal x As RankSetter, ByVal y As RankSetter) As Integer Implements System.Collections.Generic.IComparer(Of RankSetter).Compare

                Return x.Value.CompareTo(y.Value)

            End Function

        End Class

        '''
        ''' Class for sorting - used in function SetRankings()
        ''' 
        Private Class RankSetter
            Implements IComparable(Of Double)

            ''' <summary>
            ''' Position of the ranked item in its source, kept so a ranked entry can be traced back
            ''' after the list has been sorted.
            ''' </summary>
            Public Property Index As Integer = 0
            Public Property Value As Double = 0.0
            Public Property Rank As Integer = 0
            ''' <summary>
            ''' Starts as True, so an entry counts as null until a caller clears this flag;
            ''' SetRankForFamily skips entries that are still null.
            ''' </summary>
            Public Property IsNull As Boolean = True

            ''' <summary>
            ''' VB names are not case-sensitive, so value here resolves to the Value property and
            ''' not to the argument; the result is Value compared with the given Double.
            ''' </summary>
            Public Function CompareTo(ByVal other As System.Double) As Integer Implements System.IComparable(Of System.Double).CompareTo

                'so that we can use the "Value" property of the Item in the List
                Return value.CompareTo(other)

            End Function

            ''' <summary>
            ''' Gives every non-null entry that has the same Value the same Rank as this entry, so
            ''' ties share one rank. For example, with values 10, 7, 7, 3 and the first 7 ranked 2,
            ''' the second 7 also gets rank 2. Null entries with an equal Value keep their own Rank.
            ''' The list is changed in place through its elements.
            ''' </summary>
            Public Sub SetRankForFamily(ByRef MyMembers As RankSetters)

                For Each rS In MyMembers

                    If Not rS.IsNull AndAlso rS.Value = Me.Value Then
                        rS.Rank = Me.Rank
                    End If

                Next

            End Sub

        End Class

        ''' <summary>
        ''' Named list type for RankSetter entries, used as the argument of SetRankForFamily.
        ''' </summary>
        Private Class RankSetters
            Inherits List(Of RankSetter)
        End Class

        ''' <summary>
        ''' Holds one grid coordinate (Row, Column) with a numeric Value; all three default to zero.
        ''' </summary>
        Private Class DifferenceSetter

            Public Property Row As Integer = 0
            Public Property Column As Integer = 0
            Public Property Value As Double = 0.0

        End Class

        '
        '-- number of datasource columns

#End Region


        ''' <summary>
        ''' Applies one shared, named style per measure (prefix plus MeasureName) to a single cell.
        ''' The passed cStyle is used only as the base when the named style does not exist yet.
        ''' Because the style is shared, changing its Format affects every cell of that measure that
        ''' uses it.
        ''' </summary>
        Private Sub SetOnlyCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")

            Try
                ' Looks the style up by name first, so repeated calls reuse one style instead of
                ' adding a new style for each cell.
                If ThisGrid.Styles(StyleStrig & ThisQM.MeasureName) IsNot Nothing Then
                    cStyle = ThisGrid.Styles(StyleStrig & ThisQM.MeasureName)
                Else
                    cStyle = ThisGrid.Styles.Add(StyleStrig & ThisQM.MeasureName, cStyle)
                End If

                ' An explicit measure format wins; without one, the format is cleared in both
                ' remaining cases.
                If ThisQM.FormatStringToUse <> "" Then
                    cStyle.Format = ThisQM.FormatStringToUse
                ElseIf ThisQM.IsNumeric Then
                    cStyle.Format = ""
                Else
                    cStyle.Format = ""
                End If

                ThisGrid.SetCellStyle(Row, Column, cStyle)
                ' Grows the row, but never shrinks it, so that the style's font plus the
                ' RowHeightConstant padding fits. A taller row that an earlier cell set is kept.
                If cStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + RowHeightConstant
                End If
            Catch ex As Exception
                ' Errors are reported and swallowed, so the caller carries on with the remaining
                ' cells.
                ErrorMessage("Set Only Cell Style Static", ex.Message, " ")
            End Try


        End Sub

        ''' <summary>
        ''' Reformats the style that the cell already carries. If the cell has no style of its own,
        ''' nothing is changed. Numeric measures without their own format get "n", the standard
        ''' number format with group separators.
        ''' </summary>
        Private Sub GetAndSetCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, Optional ByVal StyleStrig As String = "My_Style_")

            Dim cStyle As C1.Win.C1FlexGrid.CellStyle
            Try
                cStyle = ThisGrid.GetCellStyle(Row, Column)
                If cStyle IsNot Nothing Then
                    If ThisQM.FormatStringToUse <> "" Then
                        cStyle.Format = ThisQM.FormatStringToUse
                    ElseIf ThisQM.IsNumeric Then
                        cStyle.Format = "n"
                    Else
                        cStyle.Format = ""
                    End If
                    ThisGrid.SetCellStyle(Row, Column, cStyle)
                End If
            Catch ex As Exception
                ErrorMessage("GetAndSetCellStyleStatic", ex.Message, " ")
            End Try

        End Sub

        ''' <summary>
        ''' Returns a style formatted as a percentage. When no style is passed, the named
        ''' per-measure style is reused or created without a base. With the custom format "0.00%",
        ''' .NET multiplies by 100, so 0.1234 displays as 12.34%. If an error occurs, the style is
        ''' returned as far as it was built and may be Nothing.
        ''' </summary>
        Private Function GetAndSetPercentageCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleString As String = "My_Style_") As C1.Win.C1FlexGrid.CellStyle

            Try
                If cStyle Is Nothing Then
                    If ThisGrid.Styles(StyleString & ThisQM.MeasureName) IsNot Nothing Then
                        cStyle = ThisGrid.Styles(StyleString & ThisQM.MeasureName)
                    Else
                        cStyle = ThisGrid.Styles.Add(StyleString & ThisQM.MeasureName)
                    End If
                    cStyle.Format = "0.00%"
                Else
                    cStyle.Format = "0.00%"
                End If

            Catch ex As Exception
                ErrorMessage("GetAndSetPercentageStyle", ex.Message, " ")
            End Try

            Return cStyle

        End Function
        '
        '------------- SUMS BOTTOM RIGHT, ROWS, COLUMNS OVERVIEWS
        ' 

        Private Sub ShowSummaryRightDataFast_1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)

            Dim iRowIndex, k As Integer
            Dim Tmp_STR As String
            Dim ThisQM As QueryMeasure

            Dim cStyleObligatory As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleVariable As C1.Win.C1FlexGrid.CellStyle

            Dim cStyleRightBottom As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleRight As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleBottom As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleNumber1, cStyleNumber2, cStyleNumber3 As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleFixed As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleFixed1 As C1.Win.C1FlexGrid.CellStyle

            Dim dxx As Double = 0.0
            Dim do_number_3 As Boolean = False
            ' Without column hierarchies there is no result layout to size against, so nothing is
            ' drawn and the sum counts keep their previous values.
            If mvarColumnHeirarchies Is Nothing Then
                Exit Sub
            Else

                ' Both counts are reset before the Select, so a MeasureAxisPosition other than 0
                ' or 1 adds no sum rows or columns.
                mvarSumRowCount = 0
                mvarSumColumnCount = 0

                If mvarColumnHeirarchies Is Nothing Then
                    Exit Sub
                End If

                ' With measures on the column axis (0), one right sum column is added per measure.
                ' With measures on rows (1), a single right column holds the sums for all
                ' measures.
                Select Case MeasureAxisPosition
                    Case 0

                        mvarSumRowCount = 0 ' Sums bottom measures - axis 0 does not initate bottom sums
                        mvarSumColumnCount = QueryMeasures.Count ' Sums right (summary) measures - axis 0 initiates right sums

                    Case 1

                        mvarSumRowCount = 0
                        mvarSumColumnCount = 1

                End Select

                With MyGridControl
                    ' Total columns are the data, fixed and sum columns together. For example, 5
                    ' data columns, 2 fixed columns and 3 measures on axis 0 give 10 columns.
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                End With

                ' The region styles are created or fetched by name up front, so that the fill
                ' routines below share them.
                cStyleBottom = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                cStyleRight = StyleRight(MyGridControl, "QuerySumsRightStyle")
                cStyleRightBottom = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")

                cStyleFixed1 = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                cStyleFixed = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                Select Case MeasureAxisPosition

                    Case 0

                        Try
                            With MyGridControl
                                .BeginUpdate()
                                AllowMerge(MyGridControl)
                                MeasuresInCOLSsetFixedRows(MyGridControl, cStyleFixed1)
                                ' The right-hand sum column is filled after its fixed header rows
                                ' are set up, and uses the "SUM" aggregation with its own
                                ' style-name prefix.
                                MeasuresInCOLSdataRight(MyGridControl, cStyleRight, "This_Sum_Right_Column_Style_", "SUM")
                            End With

                            ' Filters are switched on only when measures lie on columns; the rows
                            ' layout below switches them off.
                            SetFiltersOnGridOn(MyGridControl)
                            SetPartialViewFilterFormatedView(MyGridControl, "")
                            RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0.0, 0.0, "")

                        Catch ex As Exception
                            ErrorMessage("SumsRight", ex.Message, "Axis 0")
                        End Try

                    Case 1 'QueryAxisType.ROWs

                        Try
                            With MyGridControl
                                .BeginUpdate()
                                AllowMerge(MyGridControl)
                                MeasuresInROWSsetFixedRows(MyGridControl, cStyleFixed1, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
                                MeasuresInROWSdataRight(MyGridControl, cStyleRight, "This_SumRight_Right_Column_Style_", "SUM")
                            End With

                            SetFiltersOnGridOff(MyGridControl)
                        Catch ex As Exception
                            ErrorMessage("SumsRight", ex.Message, "Axis 1")
                        End Try

                End Select

                ' EndUpdate sits after the Select and outside both Try blocks, so the grid redraws
                ' even when a fill step failed and the error was already reported.
                MyGridControl.EndUpdate()

            End If


        End Sub

        Private Sub ShowSummaryRightData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            ' Draws only the right-hand sums, without passing an image list.
            ShowSummaryRightDataFast_1(MyGridControl)
        End Sub

        '
        '--------------------------------------------------------------------------------
        Private Sub ShowSummaryBottomDataFast_1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)

            Dim ii, jj, iRowIndex, k As Integer
            Dim Tmp_STR As String
            Dim ThisQM As QueryMeasure

            Dim cStyleObligatory As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleVariable As C1.Win.C1FlexGrid.CellStyle

            Dim cStyleRightBottom As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleRight As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleBottom As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleNumber1, cStyleNumber2, cStyleNumber3 As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleFixed As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleFixed1 As C1.Win.C1FlexGrid.CellStyle

            Dim dxx As Double = 0.0
            If mvarColumnHeirarchies Is Nothing Then
                Exit Sub
            Else

                ' Same reset as in the right-sum routine; here only sum rows are added.
                mvarSumRowCount = 0
                mvarSumColumnCount = 0

                If mvarColumnHeirarchies Is Nothing Then
                    Exit Sub
                End If

                ' With measures on columns, one bottom row holds the sums for all measures. With
                ' measures on rows, one bottom row is added per measure. For example, 3 measures
                ' on rows with 4 data rows and 1 fixed row give 4 + 1 + 3 = 8 rows.
                Select Case MeasureAxisPosition
                    Case 0

                        mvarSumRowCount = 1 ' Sums bottom measures - axis 0 does initate bottom sums
                        mvarSumColumnCount = 0 ' Sums right (summary) measures - axis 0 does not initate right sums

                    Case 1

                        mvarSumRowCount = QueryMeasures.Count
                        mvarSumColumnCount = 0

                End Select

                With MyGridControl
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                End With
                '
                cStyleBottom = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                cStyleRight = StyleRight(MyGridControl, "QuerySumsRightStyle")
                cStyleRightBottom = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
                cStyleFixed1 = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                cStyleFixed = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                Select Case MeasureAxisPosition

                    Case 0

                        Try  ' Sums bottom measures - axis 0 does initate bottom sums
                            With MyGridControl
                                .BeginUpdate()
                                AllowMerge(MyGridControl)
                                MeasuresInCOLSsetFixedCols(MyGridControl, cStyleFixed, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
                                ' Bottom sums are filled after the fixed header columns that label
                                ' them have been set.
                                MeasuresInCOLSdataBottom(MyGridControl, cStyleBottom, "This_Sum_Bottom_Row_Style_", "SUM")
                            End With

                            SetFiltersOnGridOn(MyGridControl)
                            SetPartialViewFilterFormatedView(MyGridControl, "")
                        Catch ex As Exception
                            ErrorMessage("Sums Bottom Measures", ex.Message, "Axis 0")
                        End Try

                    Case 1 'QueryAxisType.ROWs

                        Try
                            With MyGridControl
                                .BeginUpdate()
                                AllowMerge(MyGridControl)
                                MeasuresInROWSsetFIXEDCols(MyGridControl, cStyleFixed)
                                MeasuresInROWSdataBottom(MyGridControl, cStyleBottom, "This_Sum_Right_Bottom_", "SUM")
                            End With

                            SetFiltersOnGridOff(MyGridControl)
                        Catch ex As Exception
                            ErrorMessage("Sums Bottom Measures", ex.Message, "Axis 1")
                        End Try

                End Select


                ' Runs outside the Try blocks, like in the right-sum routine, so updating resumes
                ' after a reported error.
                MyGridControl.EndUpdate()

            End If

        End Sub
        '
        '--------------------------------------------------------------------------------
        Private Sub ShowSummaryBottomData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            ' Draws only the bottom sums, without passing an image list.
            ShowSummaryBottomDataFast_1(MyGridControl)
        End Sub
        '
        '--------------------------------------------------------------------------------
        Private Sub ShowSummaryBothDataFast_1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)

            Dim ii, jj, iRowIndex, k As Integer
            Dim Tmp_STR As String
            Dim ThisQM As QueryMeasure

            Dim cStyleObligatory As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleVariable As C1.Win.C1FlexGrid.CellStyle

            Dim cStyleRightBottom As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleRight As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleBottom As C1.Win.C1FlexGrid.CellStyle

            Dim cStyleNumber1, cStyleNumber2, cStyleNumber3 As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleFixed As C1.Win.C1FlexGrid.CellStyle
            Dim cStyleFixed1 As C1.Win.C1FlexGrid.CellStyle

            If mvarColumnHeirarchies Is Nothing Then
                Exit Sub
            Else

                mvarSumRowCount = 0
                mvarSumColumnCount = 0

                If mvarColumnHeirarchies Is Nothing Then
                    Exit Sub
                End If

                ' Combines both layouts. On axis 0 this means one bottom row plus one right column
                ' per measure; on axis 1 it means one bottom row per measure plus a single right
                ' column.
                Select Case MeasureAxisPosition
                    Case 0

                        mvarSumRowCount = 1 ' Sums bottom measures - axis 0 does initate bottom sums
                        mvarSumColumnCount = QueryMeasures.Count ' Sums right (summary) measures - axis 0 initiates right sums

                    Case 1

                        mvarSumRowCount = QueryMeasures.Count
                        mvarSumColumnCount = 1

                End Select

                With MyGridControl
                    ' For example, 3 measures on axis 0 with 5 data columns, 2 fixed columns, 4
                    ' data rows and 1 fixed row give 10 columns and 6 rows.
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                End With

                cStyleBottom = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                cStyleRight = StyleRight(MyGridControl, "QuerySumsRightStyle")
                cStyleRightBottom = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
                cStyleFixed1 = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                cStyleFixed = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")


                Select Case MeasureAxisPosition

                    ' There is no Try here, unlike the single-sided routines, so an exception
                    ' while filling reaches the caller instead of being reported in this method.
                    Case 0

                        With MyGridControl
                            .BeginUpdate()
                            AllowMerge(MyGridControl)
                            ' Headers for both sides are set first; then come the right sums, the
                            ' bottom sums, and finally the corner cell where the two regions
                            ' cross, which has its own corner style.
                            MeasuresInCOLSsetFixedCols(MyGridControl, cStyleFixed, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
                            MeasuresInCOLSsetFixedRows(MyGridControl, cStyleFixed1)
                            MeasuresInCOLSdataRight(MyGridControl, cStyleRight, "This_Sum_Right_Column_Style_", "SUM")
                            MeasuresInCOLSdataBottom(MyGridControl, cStyleBottom, "This_Sum_Bottom_Row_Style_", "SUM")
                            MeasuresInCOLSdataRightCorner(MyGridControl, cStyleRightBottom, "This_Sum_Right_Corner_", "SUM")
                        End With

                        SetFiltersOnGridOn(MyGridControl)
                        SetPartialViewFilterFormatedView(MyGridControl, "")
                        RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0.0, 0.0, "")

                    Case 1 'QueryAxisType.ROWs

                        With MyGridControl
                            .BeginUpdate()
                            AllowMerge(MyGridControl)
                            ' On the rows axis the order is row headers, column headers, bottom
                            ' sums, right sums and then the corner.
                            MeasuresInROWSsetFixedRows(MyGridControl, cStyleFixed1, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
                            MeasuresInROWSsetFIXEDCols(MyGridControl, cStyleFixed)
                            MeasuresInROWSdataBottom(MyGridControl, cStyleBottom, "This_Sum_Right_Bottom_", "SUM")
                            MeasuresInROWSdataRight(MyGridControl, cStyleRight, "This_Sum_Right_Column_Style_", "SUM")
                            MeasuresInROWSdataRightCorner(MyGridControl, cStyleRightBottom, "This_Sum_Right_Corner_", "SUM")
                        End With

                        SetFiltersOnGridOff(MyGridControl)

                End Select

                MyGridControl.EndUpdate()

            End If

        End Sub

        Private Sub ShowSummaryBothData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            ' Draws the right sums, the bottom sums and the corner together, without passing an
            ' image list.
            ShowSummaryBothDataFast_1(MyGridControl)
        End Sub

    End Class

End Namespace
