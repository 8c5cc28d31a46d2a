' Switches a C1FlexGrid result table between display modes and paints exception highlighting on
' its data cells. Each mode first fills the grid with the query data, or on a cheaper path only
' finalizes a grid already showing plain sets. It then draws the mode's own figures (sums,
' percentages, max/min, differences, averages, rank, dissipation or subtotals) and autosizes rows
' and columns. The mvarResultsMode field holds the current mode and ModePrevious holds the mode
' the grid was last built in; together they decide whether a reload is needed. Exception
' highlighting rebuilds per-measure minimum and maximum styles from the grid's DataStyle and
' applies them cell by cell.
#Region "   Imports  "

Imports System.Data.OleDb
Imports SSO = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility.MyCrashingApp
Imports GarroTix.CP3.Expressions
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Util
Imports GarroTix.WinForms
Imports MD = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MetaDataSchema
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Controls.TreeControl

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult


#Region "   Declarations   "

#Region"		Private variables "

#End Region

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Changes the grid to the requested mode, reusing the current grid contents where the previous
    ''' mode allows it.
    ''' </summary>
    Friend Sub SetTableResultsMode(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyResultsMode As GridResultsModeEnum, Optional ByRef MyImageList16Olap As ImageList = Nothing, Optional ByRef MyImageList32Olap As ImageList = Nothing)

        Dim IsFullUpdateDone As Boolean = False

        ' A request for the mode already stored does nothing, so repeated calls cost nothing.
        ' SetTableResultsMode_TableExtended has no such test and always rebuilds.
        If mvarResultsMode <> MyResultsMode Then

            ' The counters for summary rows and columns are cleared before any overlay is drawn,
            ' so the new overlay starts counting from zero.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            mvarResultsMode = MyResultsMode

            ' The grid is reused without reloading only when it was last built as plain sets and
            ' shows no row numbers. For example, switching from _RegularSets to _Average only
            ' finalizes the existing grid and adds averages, while switching from _Average to Rank
            ' reloads the data first.
            If ModePrevious = GridResultsModeEnum._RegularSets AndAlso Not DoIHaveRowNumbers Then
                IsFullUpdateDone = True
            End If
            ' ModePrevious is updated only after the test above, so that test sees the mode the
            ' grid was built in before this call.
            ModePrevious = mvarResultsMode


            'Check Provided Mode
            Select Case mvarResultsMode

                ' Plain sets always reload, even when IsFullUpdateDone is set. Normal (Show As > Normal,
                ' and the table's fallback) is the same plain view.
                Case GridResultsModeEnum._RegularSets, GridResultsModeEnum.Normal
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)

                ' Each overlay mode takes the same two steps: rebuild the data (or finalize the
                ' reused plain grid), then draw its own figures. The overlay call must stay after
                ' that step.
                Case GridResultsModeEnum._RegularSumRow
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowSummaryRightData(MyGridControl)

                Case GridResultsModeEnum._RegularSumColumn
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowSummaryBottomData(MyGridControl)

                Case GridResultsModeEnum.Both
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowSummaryBothData(MyGridControl)

                ' The two percentage modes pass False as the second ShowQueryResultsData argument,
                ' where every other reloading mode passes True.
                Case GridResultsModeEnum._PercentInSet
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, False, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowPercentInSetData(MyGridControl)

                Case GridResultsModeEnum.PercentInSelection
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, False, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowPercentInSeriesData(MyGridControl)

                Case GridResultsModeEnum._MaxMin
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowMaxMinData(MyGridControl)

                Case GridResultsModeEnum._Difference
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowDifferenceData(MyGridControl)

                Case GridResultsModeEnum._Average
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowAverageData(MyGridControl)

                Case GridResultsModeEnum.Rank
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowRankData(MyGridControl)

                Case GridResultsModeEnum.DissipationSet
                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If
                    ShowDissipationInSetData(MyGridControl)

                Case GridResultsModeEnum.SubTotal

                    If Not IsFullUpdateDone Then
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                    Else
                        ShowQueryTableResult_Finalize(MyGridControl)
                    End If

                    ' Subtotals are computed with the same grid given as both source and target,
                    ' with zero offsets.
                    ShowQueryResultsSubTotals_test(MyGridControl, MyGridControl, 0, 0)

                ' None returns before autosizing, but mvarResultsMode is already None at this
                ' point, so a second None request stops at the equality test above. Enum values
                ' not listed in this Select skip straight to autosizing.
                Case GridResultsModeEnum.None
                    Exit Sub

            End Select

            ' Runs after the overlay so that row and column sizes cover whatever the overlay
            ' added.
            AutoSizeRandC(MyGridControl)

        End If

    End Sub

    ''' <summary>
    ''' Paints each data cell whose measure has exceptions defined with that measure's minimum or
    ''' maximum style. It walks mvarRowCount by mvarColumnCount cells, starting after the fixed rows
    ''' and columns. MyCellX holds the grid row index and MyCellY the column index. MyIncludeData
    ''' plays no part in the result.
    ''' </summary>
    Private Sub DisplayFastExceptions(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

        Dim I, MyCellX, MyCellY, MyCol As Integer
        Dim OriginalBaseStyle As C1.Win.C1FlexGrid.CellStyle
        Dim MinimumCellStyle, MaximumCellStyle, CurrentCellStyle As C1.Win.C1FlexGrid.CellStyle
        Dim CurrentQSRCell As SSO.QueryStaticReportCell
        Dim CurrentQueryMeasure As QueryMeasure
        Dim MyIsLowerOrEqualToMin As Boolean

        ' Nothing is created, removed or styled when ColumnHeirarchies is not set.
        If ColumnHeirarchies Is Nothing Then Exit Sub


        '----------------------- Build the Lower/Upper Styles according to DataStyle

        If Not MyGridControl.Styles("DataStyle") Is Nothing Then
            OriginalBaseStyle = MyGridControl.Styles("DataStyle")
        Else
            OriginalBaseStyle = MyGridControl.Styles.Add("DataStyle")
            OriginalBaseStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
            OriginalBaseStyle.BackColor = Color.White
            OriginalBaseStyle.ForeColor = SystemColors.ControlText
            OriginalBaseStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            OriginalBaseStyle.Border.Color = SystemColors.Control
        End If


        '----------------------- Erase / Create the Lower/Upper Styles
        For I = 0 To QueryMeasures.Count - 1
            If Not MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MAXIMUM") Is Nothing Then
                MyGridControl.Styles.Remove(QueryMeasures(I).MeasureCaption & "_MAXIMUM")
            End If
            If Not MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MINIMUM") Is Nothing Then
                MyGridControl.Styles.Remove(QueryMeasures(I).MeasureCaption & "_MINIMUM")
            End If
        Next I

        For I = 0 To QueryMeasures.Count - 1  '-- Create miminum/maximum cell style for each QueryMeasures

            ' New styles derive from DataStyle and take the measure's maximum or minimum colours.
            ' Font, border colour and alignment are copied from the base explicitly.
            MaximumCellStyle = MyGridControl.Styles.Add(QueryMeasures(I).MeasureCaption & "_MAXIMUM", OriginalBaseStyle)
            MaximumCellStyle.Font = OriginalBaseStyle.Font
            MaximumCellStyle.BackColor = QueryMeasures(I).MaximumBackColor
            MaximumCellStyle.ForeColor = QueryMeasures(I).MaximumForeColor
            MaximumCellStyle.Border.Color = OriginalBaseStyle.Border.Color

            MinimumCellStyle = MyGridControl.Styles.Add(QueryMeasures(I).MeasureCaption & "_MINIMUM", OriginalBaseStyle)
            MinimumCellStyle.Font = OriginalBaseStyle.Font
            MinimumCellStyle.BackColor = QueryMeasures(I).MinimumBackColor
            MinimumCellStyle.ForeColor = QueryMeasures(I).MinimumForeColor
            MinimumCellStyle.Border.Color = OriginalBaseStyle.Border.Color

            MaximumCellStyle.TextAlign = OriginalBaseStyle.TextAlign
            MinimumCellStyle.TextAlign = OriginalBaseStyle.TextAlign

            ' When a measure has its own _MeasureStyle, that style's alignment overrides the base
            ' alignment, so highlighted cells line up like the measure's normal cells.
            If Not (MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MeasureStyle") Is Nothing) Then
                MaximumCellStyle.TextAlign = MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MeasureStyle").TextAlign
                MinimumCellStyle.TextAlign = MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MeasureStyle").TextAlign
            End If

        Next I

        '----------------------- Display Min/Max

        With MyGridControl

            ' Redraw stays off while cells are styled, so the grid repaints once at the end
            ' instead of once per cell.
            .Redraw = False
            MyCellX = mvarFixedRowCount

            For I = 0 To mvarRowCount - 1
                MyCellY = mvarFixedColumnCount

                For MyCol = 0 To mvarColumnCount - 1

                    CurrentQSRCell = Nothing
                    CurrentQueryMeasure = Nothing
                    ' CurrentCellStyle is used only for the font-height comparisons below. It
                    ' starts as DataStyle and becomes the measure's _MeasureStyle when one exists.
                    CurrentCellStyle = OriginalBaseStyle

                    ' UserData must be exactly a QueryStaticReportCell, because GetType is
                    ' compared with Is. A subclass or any other object is skipped.
                    If Not (((.GetUserData(MyCellX, MyCellY)) Is Nothing)) AndAlso (((.GetUserData(MyCellX, MyCellY)).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell))) Then
                        CurrentQSRCell = .GetUserData(MyCellX, MyCellY)
                    End If

                    If Not (CurrentQSRCell Is Nothing) Then
                        ' The measure is resolved from the cell's grid position, and only cells
                        ' that carry report data look one up.
                        CurrentQueryMeasure = GetFastQueryMeasure(MyGridControl, MyCellX, MyCellY)
                    End If

                    If Not (CurrentQueryMeasure Is Nothing) Then

                        If Not (.Styles(CurrentQueryMeasure.MeasureCaption & "_MeasureStyle") Is Nothing) Then CurrentCellStyle = .Styles(CurrentQueryMeasure.MeasureCaption & "_MeasureStyle")

                        If CurrentQueryMeasure.IsExceptionDefined Then

                            ' If a measure's styles are missing here, for example because its
                            ' caption was not among QueryMeasures when the styles were built, they
                            ' are created on the spot. In both paths the measure's format string
                            ' is applied to the style.
                            If Not (MyGridControl.Styles(CurrentQueryMeasure.MeasureCaption & "_MAXIMUM") Is Nothing) Then
                                MaximumCellStyle = MyGridControl.Styles(CurrentQueryMeasure.MeasureCaption & "_MAXIMUM")
                                MaximumCellStyle.Format = CurrentQueryMeasure.FormatStringToUse
                            Else
                                MaximumCellStyle = MyGridControl.Styles.Add(CurrentQueryMeasure.MeasureCaption & "_MAXIMUM", OriginalBaseStyle)
                                MaximumCellStyle.Font = OriginalBaseStyle.Font
                                MaximumCellStyle.BackColor = CurrentQueryMeasure.MaximumBackColor
                                MaximumCellStyle.ForeColor = CurrentQueryMeasure.MaximumForeColor
                                MaximumCellStyle.Border.Color = OriginalBaseStyle.Border.Color
                                MaximumCellStyle.Format = CurrentQueryMeasure.FormatStringToUse
                            End If

                            If Not (MyGridControl.Styles(CurrentQueryMeasure.MeasureCaption & "_MINIMUM") Is Nothing) Then
                                MinimumCellStyle = MyGridControl.Styles(CurrentQueryMeasure.MeasureCaption & "_MINIMUM")
                                MinimumCellStyle.Format = CurrentQueryMeasure.FormatStringToUse
                            Else
                                MinimumCellStyle = MyGridControl.Styles.Add(CurrentQueryMeasure.MeasureCaption & "_MINIMUM", OriginalBaseStyle)
                                MinimumCellStyle.Font = OriginalBaseStyle.Font
                                MinimumCellStyle.BackColor = CurrentQueryMeasure.MinimumBackColor
                                MinimumCellStyle.ForeColor = CurrentQueryMeasure.MinimumForeColor
                                MinimumCellStyle.Border.Color = OriginalBaseStyle.Border.Color
                                MinimumCellStyle.Format = CurrentQueryMeasure.FormatStringToUse
                            End If

                            ' MyIsLowerOrEqualToMin is fixed at True, so the two tests reduce to
                            ' value <= MinimumValue and then value >= MaximumValue. Minimum is
                            ' tested first and wins when both hold. Example with min 10 and max
                            ' 100: a value of 5 gets the minimum style, 150 the maximum style, and
                            ' 50 keeps its current style.
                            If (CurrentQueryMeasure.IsNumeric AndAlso Not CurrentQSRCell.CellIsNull) Then

                                MyIsLowerOrEqualToMin = True

                                If MyIsLowerOrEqualToMin = (CurrentQSRCell.CellValue <= CurrentQueryMeasure.MinimumValue) Then

                                    .SetCellStyle(MyCellX, MyCellY, MinimumCellStyle)

                                    ' The row height is set to the exception font's height plus
                                    ' RowHeightConstant, but only when that font is taller than
                                    ' the cell's normal font.
                                    If MinimumCellStyle.Font.Height > CurrentCellStyle.Font.Height Then
                                        .Rows(MyCellX).Height = MinimumCellStyle.Font.Height + RowHeightConstant
                                    End If

                                Else

                                    If MyIsLowerOrEqualToMin = (CurrentQSRCell.CellValue >= CurrentQueryMeasure.MaximumValue) Then
                                        .SetCellStyle(MyCellX, MyCellY, MaximumCellStyle)

                                        If MaximumCellStyle.Font.Height > CurrentCellStyle.Font.Height Then
                                            .Rows(MyCellX).Height = MaximumCellStyle.Font.Height + RowHeightConstant
                                        End If

                                    Else

                                    End If

                                End If

                            Else

                                ' A null or non-numeric cell gets the minimum style, unless the
                                ' measure excludes empty cells; in that case the cell keeps its
                                ' current style.
                                If CurrentQueryMeasure.ExcludeEmptyCells Then

                                Else
                                    .SetCellStyle(MyCellX, MyCellY, MinimumCellStyle)

                                    If MinimumCellStyle.Font.Height > CurrentCellStyle.Font.Height Then
                                        .Rows(MyCellX).Height = MinimumCellStyle.Font.Height + RowHeightConstant
                                    End If
                                End If

                            End If

                        Else

                        End If

                    End If

                    MyCellY = MyCellY + 1
                Next MyCol

                MyCellX = MyCellX + 1
            Next I

            ' Turning Redraw back on repaints the grid once with all the new styles.
            .Redraw = True

        End With

    End Sub


    ''' <summary>
    ''' ITableResult entry point; it forwards both arguments to DisplayFastExceptions.
    ''' </summary>
    Public Sub DisplayExceptions(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False) Implements ITableResult.DisplayExceptions

		DisplayFastExceptions(MyGridControl, MyIncludeData)

    End Sub

    ''' <summary>
    ''' Rebuilds unconditionally. Unlike SetTableResultsMode, it has no equality test and does not
    ''' reset the summary counters. Every listed mode reloads the data through ShowQueryResultsData
    ''' before drawing its overlay. Normal, None and any unlisted mode draw nothing and only
    ''' autosize.
    ''' </summary>
    Public Sub SetTableResultsMode_TableExtended(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyResultsMode As GridResultsModeEnum, Optional ByRef MyImageList16Olap As ImageList = Nothing, Optional ByRef MyImageList32Olap As ImageList = Nothing)

		' The requested mode is stored first, so the MyResultsMode argument chooses the
		' branch.
		mvarResultsMode = MyResultsMode
		' ModePrevious is set equal to the new mode, so a later SetTableResultsMode call skips the
		' reload only when this mode was _RegularSets.
		ModePrevious = mvarResultsMode
		Select Case mvarResultsMode

			Case GridResultsModeEnum._RegularSets
				ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
			Case GridResultsModeEnum.SubTotal
                ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
                ' Subtotals are drawn in both branches. The only difference is that
                ' IsNormalPlusSubTotalView is set to True the first time.
                If IsNormalPlusSubTotalView Then
                    ShowQueryResultsSubTotals_test(MyGridControl, MyGridControl, 0, 0)
                Else
                    ShowQueryResultsSubTotals_test(MyGridControl, MyGridControl, 0, 0)
                    IsNormalPlusSubTotalView = True
                End If
			Case GridResultsModeEnum._RegularSumRow
				ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
				ShowSummaryRightData(MyGridControl)
			Case GridResultsModeEnum._RegularSumColumn
				ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
				ShowSummaryBottomData(MyGridControl)
			Case GridResultsModeEnum.Both
				ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
				ShowSummaryBothData(MyGridControl)
			Case GridResultsModeEnum._PercentInSet
				ShowQueryResultsData(MyGridControl, False, MyImageList16Olap, MyImageList32Olap)
				ShowPercentInSetData(MyGridControl)
			Case GridResultsModeEnum.PercentInSelection
				ShowQueryResultsData(MyGridControl, False, MyImageList16Olap, MyImageList32Olap)
				ShowPercentInSeriesData(MyGridControl)
			Case GridResultsModeEnum._MaxMin
				ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
				ShowMaxMinData(MyGridControl)
			Case GridResultsModeEnum._Difference
				ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
				ShowDifferenceData(MyGridControl)
			Case GridResultsModeEnum._Average
				ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
				ShowAverageData(MyGridControl)
			Case GridResultsModeEnum.Rank
				ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
				ShowRankData(MyGridControl)
			Case GridResultsModeEnum.DissipationSet
				ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap)
				ShowDissipationInSetData(MyGridControl)

		End Select

		' Autosizing runs for every mode here, including modes that drew nothing.
		AutoSizeRandC(MyGridControl)

	End Sub

#End Region

End Class
End Namespace
