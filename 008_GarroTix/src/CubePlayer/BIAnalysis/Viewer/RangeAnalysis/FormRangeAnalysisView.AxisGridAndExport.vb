' Builds the selected-range grid and exports the analysis to an Excel workbook, as part of the
' range analysis form. PrepareAxisXGrid fills GridRangeSelected with one numbered row per range
' row, showing the member caption, the measure value and two percentage columns. It stores the
' displayed Range in the grid's Tag. The Excel export saves GridQueryResults as the first sheet.
' It then reuses PrepareAxisXGrid to rebuild the grid for each selected range and save it as a
' sheet, and finally rebuilds the grid for the range read from the Tag. ResetLocalization sets
' ribbon and panel captions from the localization resources.
Imports GarroTix.CubePlayer.Viewer.RangeAnalysis
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.CP3.Expressions

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Variables & constants"
    ''' <summary>
    ''' Font shared by every cell style of GridRangeSelected; the form owns it, and PrepareAxisXGrid
    ''' disposes it and creates a new one on each call.
    ''' </summary>
    Private RangeGridFont As Font

#End Region

#Region "Controls"
#End Region

#Region "Functions"

    ''' <summary>
    ''' PrepareAxisXGrid
    ''' </summary>
    Private Sub PrepareAxisXGrid(ByRef MyRange As Range, ByVal MyHeader As String)

        ' Rebuilds GridRangeSelected from scratch for one range: two fixed header rows, one fixed
        ' number column, and four data columns (caption, value, percent of the summed rows,
        ' percent of the measure's descriptive Sum). Any exception restores drawing and shows an
        ' error box instead of propagating, so callers cannot tell that it failed.
        Try
            With GridRangeSelected
                Dim MyStyle As C1.Win.C1FlexGrid.CellStyle
                Dim MyStyleRowFixed As C1.Win.C1FlexGrid.CellStyle
                Dim MyStyleColFixed As C1.Win.C1FlexGrid.CellStyle
                Dim MyStyleColXAxis As C1.Win.C1FlexGrid.CellStyle
                Dim MyStyleColYAxis As C1.Win.C1FlexGrid.CellStyle
                Dim MyStyleColValue As C1.Win.C1FlexGrid.CellStyle

                ' Styles are cleared before the old font is disposed, so no remaining style still
                ' points at the disposed font.
                .Styles.Clear()
                If RangeGridFont IsNot Nothing Then RangeGridFont.Dispose()
                RangeGridFont = New Font(.Font, FontStyle.Regular)

                MyStyleRowFixed = .Styles.Add("FixedRow")
                MyStyleRowFixed.Font = RangeGridFont
                MyStyleRowFixed.BackColor = Color.DarkBlue
                MyStyleRowFixed.ForeColor = Color.White
                MyStyleRowFixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                MyStyleColFixed = .Styles.Add("FixedCol")
                MyStyleColFixed.Font = RangeGridFont
                MyStyleColFixed.BackColor = Color.DarkBlue
                MyStyleColFixed.ForeColor = Color.White
                MyStyleColFixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                MyStyleColXAxis = .Styles.Add("XAxisCol")
                MyStyleColXAxis.Font = RangeGridFont
                MyStyleColXAxis.BackColor = Color.White
                MyStyleColXAxis.ForeColor = Color.Black
                MyStyleColXAxis.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                MyStyleColYAxis = .Styles.Add("YAxisCol")
                MyStyleColYAxis.Font = RangeGridFont
                MyStyleColYAxis.BackColor = Color.White
                MyStyleColYAxis.ForeColor = Color.Black
                MyStyleColYAxis.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                MyStyleColValue = .Styles.Add("ValueCol")
                MyStyleColValue.Font = RangeGridFont
                MyStyleColValue.BackColor = Color.White
                MyStyleColValue.ForeColor = SystemColors.ControlText
                MyStyleColValue.DataType = GetType(Double)
                MyStyleColValue.Format = "n"
                MyStyleColValue.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

                Dim MyStyleColPercentage As C1.Win.C1FlexGrid.CellStyle
                MyStyleColPercentage = .Styles.Add("PercentageCol")
                MyStyleColPercentage.Font = RangeGridFont
                MyStyleColPercentage.BackColor = Color.White
                MyStyleColPercentage.ForeColor = SystemColors.ControlText
                MyStyleColPercentage.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

                ' The export handler reads this Tag back to restore the range that was on screen
                ' after it has rebuilt the grid for other ranges.
                .Tag = MyRange
                ' get the strings to insert
                Dim MyRangeRow As RangeRow
                ' Drawing stays off while rows, columns and styles are reset; both the normal path
                ' and the Catch turn it back on.
                .Redraw = False
                .Rows.Count = 0
                .Rows.Fixed = 0
                .Cols.Count = 0
                .Cols.Fixed = 0

                .Clear()

                .Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)

                .Rows.Count = 2
                .Cols.Count = 5

                ' Row 0 holds the header caption and row 1 the column labels, so data rows start
                ' at index 2 throughout this method.
                .Rows.Fixed = 2
                .Cols.Fixed = 1

                .Cols(0).Width = 30
                .Cols(1).Width = 130
                .Cols(2).Width = 130
                .Cols(3).Width = 130
                .Cols(4).Width = 130

                .Rows(0).Style = MyStyleRowFixed
                .Rows(1).Style = MyStyleRowFixed
                .Cols(0).Style = MyStyleColFixed
                .SetCellStyle(0, 0, MyStyleRowFixed)
                .Cols(1).Style = MyStyleColXAxis
                .Cols(2).Style = MyStyleColValue
                .Cols(3).Style = MyStyleColPercentage
                .Cols(4).Style = MyStyleColPercentage

                ' The same header text goes into columns 1 to 4 so that free merging, enabled on
                ' row 0 below, shows it as one caption spanning the data columns.
                .SetData(0, 0, "")
                .SetData(0, 1, MyHeader)
                .SetData(0, 2, MyHeader)
                .SetData(0, 3, MyHeader)
                .SetData(0, 4, MyHeader)

                .SetData(1, 0, "No")
                .SetCellStyle(1, 0, MyStyleRowFixed)
                .SetData(1, 1, "Members")
                .SetData(1, 2, "Value")
                .SetData(1, 3, "Percent (Series)")
                .SetData(1, 4, "  Percent (Set)  ")

                .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free

                ' The grid gets one row per range row, added after the two fixed rows, so for 3
                ' range rows Rows.Count becomes 5.
                .Rows.Count += MyRange.RangeRows.Count

                ' temporary list containing the caption of the range rows
                Dim MyCaptionList As New GarroTix.Strings.StringCollection
                Dim RowIndex As Integer
                Dim TotalValue As Double = 0
                RowIndex = 2
                ' First pass: the total of all values is needed before any percentage can be
                ' computed, so values, total and captions are gathered here and percentages are
                ' computed in a second pass.
                For Each MyRangeRow In MyRange.RangeRows
                    ' The measure is looked up by RangeMeasure.UniqueName in every range row. A
                    ' row without that key fails the whole build, and the Catch below reports the
                    ' error.
                    .SetData(RowIndex, 2, MyRangeRow.RangeRowMeasures(Me.RangeMeasure.UniqueName).Value)
                    ' The RangeRowMeasure object is parked in the cell's user data only until the
                    ' second pass, which recognizes it by type and replaces it with the plain
                    ' Double value.
                    .SetUserData(RowIndex, 2, MyRangeRow.RangeRowMeasures(Me.RangeMeasure.UniqueName))
                    TotalValue += MyRangeRow.RangeRowMeasures(Me.RangeMeasure.UniqueName).Value
                    MyCaptionList.Add(MyRangeRow.Caption)
                    RowIndex += 1
                Next

                ' save the max values of each column in the user data of the cell
                Dim MyMaxValueInSet As Double = Double.MinValue
                Dim MyMaxPercentageInSet As Double = Double.MinValue
                Dim MyMaxPercentageAllInSet As Double = Double.MinValue

                ' provide automatic formatting to the cell
                Dim ValueColStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
                Dim PercentageColStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
                ValueColStyle = MyStyleColValue
                PercentageColStyle = MyStyleColPercentage

                ' ValueColStyle is the same CellStyle object as MyStyleColValue, so this replaces
                ' the "n" format set earlier with the measure's own format string for the whole
                ' column.
                ValueColStyle.Format = Me.RangeMeasure.QueryMeasure.FormatString
                PercentageColStyle.Format = "0.00%"

                ' Second pass over the data rows: column 0 gets a 1-based number (row 2 shows 1),
                ' and the caption list is read with offset 2 because the list starts at 0 while
                ' the data rows start at 2.
                For MyIndexRow As Integer = 2 To .Rows.Count - 1
                    .SetData(MyIndexRow, 0, MyIndexRow - 1)
                    .SetData(MyIndexRow, 1, MyCaptionList.Item(MyIndexRow - 2))

                    ' to preserve the user data of the cell for exporting purposes
                    If TotalValue Then
                        If .GetUserData(MyIndexRow, 2) IsNot Nothing Then
                            If .GetUserData(MyIndexRow, 2).GetType = GetType(RangeRowMeasure) Then
                                Dim MyValue As Double = 0
                                Dim MyPercentage As Double = 0
                                Dim MyPercentageAll As Double = 0
                                Dim MyRangeRowMeasure As RangeRowMeasure = .GetUserData(MyIndexRow, 2)

                                MyValue = MyRangeRowMeasure.Value
                                ' The zero checks avoid dividing by a zero total. For example, a
                                ' value of 25 and a total of 200 give MyPercentage = 100 * 0.125 =
                                ' 12.5.
                                If MyValue AndAlso TotalValue Then
                                    MyPercentage = 100 * (MyValue / TotalValue)
                                End If
                                ' This percentage is taken against the measure's
                                ' DescriptiveStatistics.Sum rather than the sum of this range's
                                ' rows, so it shows the row's share of the whole set.
                                If MyValue AndAlso Me.RangeMeasure.DescriptiveStatistics.Sum Then
                                    MyPercentageAll = 100 * (MyValue / Me.RangeMeasure.DescriptiveStatistics.Sum)
                                End If

                                ' saving the max values
                                MyMaxValueInSet = Math.Max(MyMaxValueInSet, MyValue)
                                MyMaxPercentageInSet = Math.Max(MyMaxPercentageInSet, MyPercentage)
                                MyMaxPercentageAllInSet = Math.Max(MyMaxPercentageAllInSet, MyPercentageAll)

                                ' Percent text is built with two decimals, a leading zero and
                                ' digit grouping, with no parentheses for negatives; 12.5 becomes
                                ' "12.50%".
                                .SetData(MyIndexRow, 3, FormatNumber(MyPercentage, 2, TriState.True, TriState.False, TriState.True) & "%")
                                .SetData(MyIndexRow, 4, FormatNumber(MyPercentageAll, 2, TriState.True, TriState.False, TriState.True) & "%")

                                ' From here on, the user data of columns 2, 3 and 4 holds plain
                                ' Doubles, which keeps the numeric values next to the formatted
                                ' text for the export.
                                .SetUserData(MyIndexRow, 2, MyValue)
                                .SetCellStyle(MyIndexRow, 2, ValueColStyle)

                                .SetUserData(MyIndexRow, 3, MyPercentage)
                                .SetCellStyle(MyIndexRow, 3, PercentageColStyle)
                                .SetUserData(MyIndexRow, 4, MyPercentageAll)
                                .SetCellStyle(MyIndexRow, 4, PercentageColStyle)

                            End If
                        End If
                    End If
                Next
                ' The column user data holds the largest value found, while both percentage
                ' columns get a fixed ceiling of 100.
                .Cols(2).UserData = MyMaxValueInSet
                .Cols(3).UserData = 100.0
                .Cols(4).UserData = 100.0

                ' merging the cells into fixed column
                .Rows(0).AllowMerging = True
                ' Column widths are fitted after all content is in place, which overrides the
                ' fixed widths set earlier.
                For MyIndexCol As Integer = 0 To .Cols.Count - 1
                    .AutoSizeCol(MyIndexCol)
                Next
                .Redraw = True
            End With

        Catch exp As Exception
            ' Redraw is switched back on here because an exception thrown part-way through would
            ' otherwise leave the grid frozen.
            GridRangeSelected.Redraw = True
            MessageBox.Show("Error during range display" & vbCrLf & vbCrLf & exp.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Asks for a target file, then writes the query results and one sheet per selected range with
    ''' rows into a workbook, saves it, and optionally opens it.
    ''' </summary>
    Private Sub OnRBExportExcel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBExportExcel.Click
        Dim SavingFileLocation As String = ""
        Dim OpenDocumentAfterSaving As Boolean
        Dim SuggestedName As String = ""

        Try
            ' Nothing is exported when the query result grid has no rows.
            If GridQueryResults.Rows.Count <= 0 Then Exit Sub

            SuggestedName = "Range Analysis" & " - " & Me.RangeMeasure.Caption
            Dim MyDialog As New GarroTix.CubePlayer.Viewer.DialogFileLocation(GarroTix.CubePlayer.Viewer.DialogFileLocation.FileTypeEnum.Excel, Nothing)
            With MyDialog
                .AllowReplacing = True
                If SuggestedName <> String.Empty Then .txtItemName.Text = SuggestedName
                .Location = LastExcelLocationToSave
                .ShowDialog(Me)
                ' The file, the open-after-save flag and the folder are taken only when the dialog
                ' was confirmed; the folder is kept in LastExcelLocationToSave for the next
                ' export.
                If .DialogOk Then
                    SavingFileLocation = .ItemFile
                    OpenDocumentAfterSaving = .OpenDocument
                    LastExcelLocationToSave = .ItemLocation
                End If
                Me.RemoveOwnedForm(MyDialog)
            End With
            MyDialog.Dispose()
            ' An empty path means the dialog was cancelled, so nothing is generated.
            If SavingFileLocation = "" Then Exit Sub

            SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
            Dim MyExcel As New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextExcelBook()
            ' The query results sheet is written first, so it precedes the range sheets in the
            ' book.
            MyExcel.SaveSheetForRangeAnalysis(GridQueryResults, "Range Analysis")

            Try
                Dim MyRange As Range = Nothing

                ' Remembers the range currently displayed so the grid can be put back after the
                ' loop overwrites it.
                With GridRangeSelected
                    If .Tag IsNot Nothing AndAlso .Tag.GetType Is GetType(Range) Then MyRange = .Tag
                End With

                If Me.RangeMeasure IsNot Nothing AndAlso Me.RangeMeasure.Ranges.Count > 0 Then
                    Dim MyRangeIndex As Integer = 0
                    For Each MyCurrentRange As Range In Me.RangeMeasure.Ranges
                        ' The index is incremented before the selection check, so sheet names
                        ' follow each range's position in the whole list. If the first and third
                        ' ranges are selected, the sheets are "Selected Range 1" and "Selected
                        ' Range 3".
                        MyRangeIndex += 1
                        If MyCurrentRange.IsSelected AndAlso MyCurrentRange.RangeRows.Count > 0 Then
                            ClearAxisControls(True, False)

                            ' The visible grid itself serves as the rendering step for each sheet,
                            ' so the grid briefly shows every selected range in turn.
                            PrepareAxisXGrid(MyCurrentRange, MyCurrentRange.Caption)

                            With GridRangeSelected
                                If .Rows IsNot Nothing AndAlso .Rows.Count > 0 Then MyExcel.SaveSheetForRangeAnalysisSelected(GridRangeSelected, "Selected Range " & MyRangeIndex.ToString)
                            End With

                        End If
                    Next

                    ' Restores the grid to the range that was shown before the export; this is
                    ' skipped when the Tag held no Range.
                    If MyRange IsNot Nothing Then
                        ClearAxisControls(True, False)

                        PrepareAxisXGrid(MyRange, MyRange.Caption)
                    End If

                End If
            Catch exp As Exception

            End Try

            ' The workbook is saved even if building the range sheets failed, because that inner
            ' block swallows its exceptions.
            MyExcel.Save(SavingFileLocation)
            If OpenDocumentAfterSaving Then
                ' Process.Start with a file path opens the file in the program associated with its
                ' extension.
                Process.Start(SavingFileLocation)
            End If
        Catch exp As Exception
            ' The status text is cleared before the error box appears, so the "generating" message
            ' does not remain on screen behind it.
            SetPanelStatus("")
            MessageBox.Show("Error during export" & vbCrLf & vbCrLf & exp.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Also reached after a successful save to clear the status set during generation; the
        ' early Exit Sub paths leave before any status was set.
        SetPanelStatus("")
    End Sub

    ''' <summary>
    ''' Applies the localized captions to the ribbon groups, buttons, labels and tab pages. Any
    ''' exception is swallowed, so a failing resource lookup leaves the remaining captions
    ''' unchanged.
    ''' </summary>
    Private Sub ResetLocalization()
        Try
            ' Left pane
            RibbonTab1.Text = My.Resources.CubePlayerLocalization.ELEMENT_HOME
            RGActiveMeasure.Text = My.Resources.CubePlayerLocalization.Z00038_ACTIVE
            ' This caption is a fixed English text rather than a resource lookup.
            RMSelectedMeasure.Text = "Measure"
            RGRange.Text = My.Resources.CubePlayerLocalization.Z00038_RANGE
            RBAddRange.Text = My.Resources.CubePlayerLocalization.MENU_ADD
            RBDeleteRange.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
            RBAutoRange.Text = My.Resources.CubePlayerLocalization.Z00038_AUTO
            RBCheckAll.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            RBUncheckAll.Text = My.Resources.CubePlayerLocalization.Z00038_UNCHECK_ALL
            RBRangeSettings.Text = My.Resources.CubePlayerLocalization.Z00038_CALCULATION

            ' Every period is removed from the resource text, so a value such as "Run..." is shown
            ' as "Run".
            RGRun.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")
            RBRun.Text = Replace(My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN, ".", "")

            RGLowArea.Text = My.Resources.CubePlayerLocalization.Z00038_LOW_AREA
            RLLowSegments.Text = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS
            RibbonLabel6.Text = My.Resources.CubePlayerLocalization.Z00038_END_COLOR
            RGHighArea.Text = My.Resources.CubePlayerLocalization.Z00038_HIGH_AREA
            RLHASegments.Text = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS
            RLHAColor.Text = My.Resources.CubePlayerLocalization.Z00038_END_COLOR

            RGReferencePoint.Text = My.Resources.CubePlayerLocalization.Z00038_REFERENCE_POINT
            RLParameters.Text = My.Resources.CubePlayerLocalization.Z00038_PARAMETER

            RGExport.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_EXPORT
            ' The same period-stripped options text is reused as the title of the simulation
            ' source tab page.
            STPSimulationSource.Title = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")

            ' tab 6 Range Data
            CydalioCaptionBar3.Caption = My.Resources.CubePlayerLocalization.Z00038_RANGE_DATA
            Label1.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            ButtonApplyRange.Text = My.Resources.CubePlayerLocalization.Z00038_APPLY

            LabelMinForeColor.Text = My.Resources.CubePlayerLocalization.Z00037_FORECOLOR
            LabelMinBackColor.Text = My.Resources.CubePlayerLocalization.Z00037_BACKCOLOR
            LabelMinFont.Text = My.Resources.CubePlayerLocalization.Z00037_FONT

            CydalioCaptionBar2.Caption = My.Resources.CubePlayerLocalization.ELEMENT_SETTINGS
            LabelMaxValue.Text = My.Resources.CubePlayerLocalization.Z00038_TO
            LabelMinValue.Text = My.Resources.CubePlayerLocalization.Z00038_FROM

            ' Titles of the tab pages that show the selected range as data and as a graph.
            SuperTabPage6.Title = My.Resources.CubePlayerLocalization.Z00038_SELECTED_RANGE_DATA
            SuperTabPage5.Title = My.Resources.CubePlayerLocalization.Z00038_SELECTED_RANGE_GRAPH

            GBAvailableStyles.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
            SuperTabPage4.Title = My.Resources.CubePlayerLocalization.Z00038_GRAPH_3D
            CydalioCaptionBar1.Caption = My.Resources.CubePlayerLocalization.Z00038_GRAPH
        Catch exp As Exception

        End Try
    End Sub

End Class
End Namespace
