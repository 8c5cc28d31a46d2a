' Builds and exports the tables of a range analysis. PrepareAxisXGrid fills GridRangeSelected with
' one range's rows: each row's value for the active measure, its share of the range total, and its
' share of the measure's overall descriptive-statistics sum. OnRBExportExcel saves the main
' results grid, then renders each selected range into that same grid in turn and saves each as its
' own sheet. It then restores the range that was on screen, which it read from the grid's Tag.
' ResetLocalization sets the ribbon and panel captions from the localized resources.
Imports GarroTixInteropAdomdDimensionSource.Microsoft.AnalysisServices.AdomdClient
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports CubePlayer.Viewer
Imports GarroTix.CP3.Expressions

Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Common
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CubePlayer.Common.Interfaces
Imports GarroTix.Controls.MSOLAP80.InteropAdomdServerSource
Imports GarroTix.Controls.MSOlap80.InteropAdomdFunctionSource
Imports GarroTix.Orion.Core.Licensing
Imports GarroTix.DataModel.Projects
Imports GarroTix.DataModel.DWDB
Imports GarroTix.DataModel.Licensing
Imports GarroTix.Common.Encryption
Imports GarroTix.Utility
Imports GarroTix.CubePlayer.Viewer.ServerInteraction
Imports GarroTix.CubePlayer.Viewer.ServerInteraction.Reporting
Imports GarroTix.Common
Imports GarroTix.DataModel


Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisViewStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Shared by every cell style that PrepareAxisXGrid creates; each call disposes the previous
    ''' font and builds a new one from the grid's own font.
    ''' </summary>
    Private RangeGridFont As Font

    Private Sub PrepareAxisXGrid(ByRef MyRange As RangeStatic, ByVal MyHeader As String)
        Try
            Dim CSFixedRow As CellStyle
            Dim CSFixedCol As CellStyle
            Dim CSAxisX As CellStyle
            Dim CSAxisY As CellStyle
            Dim CSValue As CellStyle
            Dim CSPercentage As CellStyle

            With GridRangeSelected
                ' The styles are cleared before the old font is disposed, so no remaining style
                ' still points at a disposed font.
                .Styles.Clear()
                If RangeGridFont IsNot Nothing Then RangeGridFont.Dispose()
                RangeGridFont = New Font(.Font, FontStyle.Regular)

                CSFixedRow = .Styles.Add("FixedRow")
                CSFixedRow.Font = RangeGridFont
                CSFixedRow.BackColor = Color.DarkBlue
                CSFixedRow.ForeColor = Color.White
                CSFixedRow.TextAlign = TextAlignEnum.CenterCenter

                CSFixedCol = .Styles.Add("FixedCol")
                CSFixedCol.Font = RangeGridFont
                CSFixedCol.BackColor = Color.DarkBlue
                CSFixedCol.ForeColor = Color.White
                CSFixedCol.TextAlign = TextAlignEnum.LeftCenter

                CSAxisX = .Styles.Add("XAxisCol")
                CSAxisX.Font = RangeGridFont
                CSAxisX.BackColor = Color.White
                CSAxisX.ForeColor = Color.Black
                CSAxisX.TextAlign = TextAlignEnum.LeftCenter

                CSAxisY = .Styles.Add("YAxisCol")
                CSAxisY.Font = RangeGridFont
                CSAxisY.BackColor = Color.White
                CSAxisY.ForeColor = Color.Black
                CSAxisY.TextAlign = TextAlignEnum.LeftCenter

                CSValue = .Styles.Add("ValueCol")
                CSValue.Font = RangeGridFont
                CSValue.BackColor = Color.White
                CSValue.ForeColor = SystemColors.ControlText
                CSValue.DataType = GetType(Double)
                CSValue.Format = "n"
                CSValue.TextAlign = TextAlignEnum.RightCenter

                CSPercentage = .Styles.Add("PercentageCol")
                CSPercentage.Font = RangeGridFont
                CSPercentage.BackColor = Color.White
                CSPercentage.ForeColor = SystemColors.ControlText
                CSPercentage.TextAlign = TextAlignEnum.RightCenter


            End With




            ' The Tag keeps the displayed range so that OnRBExportExcel can redraw it after
            ' exporting other ranges. Counts are zeroed before Clear so that no rows, columns or
            ' fixed areas from the previous range survive.
            With GridRangeSelected
                .Tag = MyRange
                .Redraw = False
                .Rows.Count = 0
                .Rows.Fixed = 0
                .Cols.Count = 0
                .Cols.Fixed = 0
                .Clear()
                .Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)
                ' The layout is two fixed header rows (group caption, then column titles) and five
                ' columns: row number, member caption, value, percent of the range total and
                ' percent of the measure's overall sum.
                .Rows.Count = 2
                .Cols.Count = 5
                .Rows.Fixed = 2
                .Cols.Fixed = 1
                .Cols(0).Width = 30
                .Cols(1).Width = 130
                .Cols(2).Width = 130
                .Cols(3).Width = 130
                .Cols(4).Width = 130
                .Rows(0).Style = CSFixedRow
                .Rows(1).Style = CSFixedRow
                .Cols(0).Style = CSFixedCol
                .SetCellStyle(0, 0, CSFixedRow)
                .Cols(1).Style = CSAxisX
                .Cols(2).Style = CSValue
                .Cols(3).Style = CSPercentage
                .Cols(4).Style = CSPercentage

                .Item(0, 0) = ""
                ' The same caption is written into columns 1 to 4 so that free merging, enabled
                ' for row 0 below, joins them into one header cell.
                .Item(0, 1) = MyHeader
                .Item(0, 2) = MyHeader
                .Item(0, 3) = MyHeader
                .Item(0, 4) = MyHeader

                .Item(1, 0) = "No"
                .SetCellStyle(1, 0, CSFixedRow)

                .Item(1, 1) = "Members"
                .Item(1, 2) = "Value"
                .Item(1, 3) = "Percent (Series)"
                .Item(1, 4) = "  Percent (Set)  "

                .AllowMerging = AllowMergingEnum.Free

                ' Rows are added after the two fixed rows, one per range row. For example, 3 range
                ' rows give Rows.Count = 5, with data in rows 2 to 4.
                .Rows.Count += MyRange.RangeRowsStatic.Count

                Dim RangeCaptions As New GarroTix.Strings.StringCollection
                Dim MaxValue As Double
                Dim Value As Double
                Dim MaxPercentage As Double
                Dim TotalValue As Double = 0
                Dim MinPercentage As Double
                Dim PercentageValue As Double
                Dim PercentageCol1 As Double

                Dim RangeRow As RangeRowStatic
                Dim RRMeasure As RangeRowMeasureStatic

                Dim c As Integer
                Dim r As Integer

                ' Data rows start at index 2, below the fixed headers. For now the user data of
                ' column 2 holds the measure object; the second loop reads it back and replaces it
                ' with the plain value.
                c = 2
                For Each RangeRow In MyRange.RangeRowsStatic

                    ' Every range row must hold an entry keyed by the active measure's UniqueName.
                    ' Any exception is reported by the Catch below, and the grid keeps whatever
                    ' state it had reached.
                    .Item(c, 2) = RangeRow.RangeRowMeasuresStatic(RangeMeasureStatic.UniqueName).Value
                    .SetUserData(c, 2, RangeRow.RangeRowMeasuresStatic(RangeMeasureStatic.UniqueName))
                    TotalValue += RangeRow.RangeRowMeasuresStatic(RangeMeasureStatic.UniqueName).Value
                    RangeCaptions.Add(RangeRow.Caption)
                    c += 1

                Next
                ' These start at Double.MinValue, so if no row passes the checks below, MaxValue
                ' is still Double.MinValue when it is stored on column 2.
                MaxValue = Double.MinValue
                MaxPercentage = Double.MinValue
                MinPercentage = Double.MinValue

                Dim CSValueCell As CellStyle = Nothing
                Dim CSPercentageCell As CellStyle = Nothing


                ' These are the same style objects already assigned to columns 2 to 4, so setting
                ' Format here also changes those column styles.
                CSValueCell = CSValue
                CSPercentageCell = CSPercentage


                ' Values are shown with the query measure's own format string rather than the
                ' plain "n" set above.
                CSValueCell.Format = RangeMeasureStatic.QueryMeasure.FormatString
                CSPercentageCell.Format = "0.00%"

                ' RangeCaptions was filled in the same order as the rows, so row r takes caption r
                ' - 2.
                For r = 2 To .Rows.Count - 1
                    .Item(r, 0) = r - 1
                    .Item(r, 1) = RangeCaptions(r - 2)
                    ' If the range total is zero, no value is processed: the percent cells stay
                    ' empty, and column 2's user data stays the measure object.
                    If TotalValue <> 0 AndAlso Not .GetUserData(r, 2) Is Nothing Then
                        ' The type check makes sure the user data is still the measure object that
                        ' the first loop stored, not a value already converted.
                        If .GetUserData(r, 2).GetType Is GetType(RangeRowMeasureStatic) Then
                            Value = 0
                            PercentageValue = 0
                            PercentageCol1 = 0

                            RRMeasure = CType(.GetUserData(r, 2), RangeRowMeasureStatic)
                            Value = RRMeasure.Value
                            ' Percent (Series) is the share of this range's total. For example,
                            ' values 10, 30 and 60 give a total of 100, so the row with 10 shows
                            ' 10.00%.
                            If Value <> 0 AndAlso TotalValue <> 0 Then
                                PercentageValue = 100 * (Value / TotalValue)
                            End If
                            ' Percent (Set) is the share of the measure's overall sum across all
                            ' data. With a sum of 200, the same value of 10 gives 5.00%. A zero
                            ' sum leaves the cell at 0.
                            If Value <> 0 AndAlso RangeMeasureStatic.DescriptiveStatistics.Sum <> 0 Then
                                PercentageCol1 = 100 * (Value / RangeMeasureStatic.DescriptiveStatistics.Sum)
                            End If

                            MaxValue = Math.Max(MaxValue, Value)
                            MaxPercentage = Math.Max(MaxPercentage, PercentageValue)
                            MinPercentage = Math.Max(MinPercentage, PercentageCol1)
                            .Item(r, 3) = FormatNumber(PercentageValue, 2, TriState.True, TriState.False, TriState.True) & "%"
                            .Item(r, 4) = FormatNumber(PercentageCol1, 2, TriState.True, TriState.False, TriState.True) & "%"


                            ' The measure object in the user data is replaced by the raw Double.
                            ' Column 3 and column 4 keep the unformatted percentages beside their
                            ' text.
                            .SetUserData(r, 2, Value)
                            .SetCellStyle(r, 2, CSValueCell)
                            .SetUserData(r, 3, PercentageValue)
                            .SetCellStyle(r, 3, CSPercentageCell)
                            .SetUserData(r, 4, PercentageCol1)
                            .SetCellStyle(r, 4, CSPercentageCell)


                        End If
                    End If
                Next

                ' The column user data holds the scale for each column: the largest value for
                ' column 2, and 100 for the two percentage columns.
                .Cols(2).UserData = MaxValue
                .Cols(3).UserData = 100.0#
                .Cols(4).UserData = 100.0#

                .Rows(0).AllowMerging = True

                ' Columns are auto-sized only after all cells are filled, so the widths fit the
                ' final content.
                For c = 0 To .Cols.Count - 1
                    .AutoSizeCol(c)
                Next

                .Redraw = True

            End With
        Catch ex As Exception
            ' Redraw is switched back on here too, so that a failure part-way through does not
            ' leave the grid frozen.
            GridRangeSelected.Redraw = True
            MessageBox.Show(Me, "Error during range display" & vbCrLf & vbCrLf & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    Private Sub OnRBExportExcel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBExportExcel.Click

        Dim arrpath As String = ""
        Dim arrName As String = ""
        Dim Open As Boolean
        Try
            ' Exporting requires at least one row in the main results grid.
            If GridQueryResults.Rows.Count <= 0 Then Exit Sub

            ' This is the suggested file name, which the user can change in the dialog.
            arrName = "Range Analysis - " & RangeMeasureStatic.Caption

            'Select File Location
            Dim dlg As New DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, Nothing)
            dlg.AllowReplacing = True

            If arrName <> "" Then
                dlg.txtItemName.Text = arrName
            End If

            dlg.ShowDialog(Me)

            If dlg.DialogOk() Then
                arrpath = dlg.ItemFile
                Open = dlg.OpenDocument
            End If

            ' The dialog was shown with this form as its owner, so it is detached from the form
            ' before it is disposed.
            Me.RemoveOwnedForm(dlg)
            dlg.Dispose()

            ' The path stays empty when the dialog was cancelled, so nothing is written.
            If arrpath = "" Then
                Exit Sub
            End If

            SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
            Dim f As New QueryContextExcelBook()
            ' The main results grid becomes the first sheet of the workbook.
            f.SaveSheetForRangeAnalysis(GridQueryResults, "Range Analysis")

            Try
                ' The range now on screen is captured from the Tag before the loop below
                ' overwrites the grid.
                Dim rs As RangeStatic = Nothing
                With GridRangeSelected
                    If Not .Tag Is Nothing AndAlso .Tag.GetType Is GetType(RangeStatic) Then
                        rs = CType(.Tag, RangeStatic)
                    End If
                End With
                If Not RangeMeasureStatic Is Nothing AndAlso RangeMeasureStatic.RangesStatic.Count > 0 Then
                    Dim index As Integer
                    For Each r As RangeStatic In RangeMeasureStatic.RangesStatic
                        ' The index counts every range, not only the selected ones, so sheet names
                        ' follow each range's position. For example, if only the second range is
                        ' selected, its sheet is named "Selected Range 2".
                        index += 1
                        If r.IsSelected AndAlso r.RangeRowsStatic.Count > 0 Then
                            ClearAxisControls(True, False)
                            ' Each selected range is drawn into the visible grid, and that grid is
                            ' then saved. Export therefore depends on PrepareAxisXGrid producing
                            ' the same layout as on screen.
                            PrepareAxisXGrid(r, r.Caption)
                            With GridRangeSelected
                                If Not .Rows Is Nothing AndAlso .Rows.Count > 0 Then
                                    f.SaveSheetForRangeAnalysisSelected(GridRangeSelected, "Selected Range " & index.ToString)
                                End If
                            End With
                        End If
                    Next
                    ' The previously displayed range is restored. If none was displayed, the grid
                    ' keeps the last exported range.
                    If Not rs Is Nothing Then
                        ClearAxisControls(True, False)
                        PrepareAxisXGrid(rs, rs.Caption)
                    End If
                End If

            Catch ex As Exception


            End Try

            f.Save(arrpath)
            If Open Then
                ' The saved file is opened with the application that the system associates with
                ' it.
                System.Diagnostics.Process.Start(arrpath)
            End If

        Catch ex As Exception
            ' The status is cleared on both the error path and the normal path.
            SetPanelStatus("")
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        SetPanelStatus("")

    End Sub

    Private Sub ResetLocalization()
        Try
            RibbonTab1.Text = My.Resources.CubePlayerLocalization.ELEMENT_HOME
            RGActiveMeasure.Text = My.Resources.CubePlayerLocalization.Z00038_ACTIVE
            RMSelectedMeasure.Text = "Measure"


            RGRange.Text = My.Resources.CubePlayerLocalization.Z00038_RANGE
            RBAddRange.Text = My.Resources.CubePlayerLocalization.MENU_ADD

            RBDeleteRange.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE

            RBAutoRange.Text = My.Resources.CubePlayerLocalization.Z00038_AUTO

            RBCheckAll.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL

            RBUncheckAll.Text = My.Resources.CubePlayerLocalization.Z00038_UNCHECK_ALL

            RBRangeSettings.Text = My.Resources.CubePlayerLocalization.Z00038_CALCULATION

            ' Periods are stripped from these resource texts, for example a trailing ellipsis on a
            ' menu caption.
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

            STPSimulationSource.Title = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")
            CydalioCaptionBar3.Caption = My.Resources.CubePlayerLocalization.Z00038_RANGE_DATA
            Label1.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            ButtonApplyRange.Text = My.Resources.CubePlayerLocalization.Z00038_APPLY


            LabelMinForeColor.Text = My.Resources.CubePlayerLocalization.Z00037_FORECOLOR
            LabelMinBackColor.Text = My.Resources.CubePlayerLocalization.Z00037_BACKCOLOR
            LabelMinFont.Text = My.Resources.CubePlayerLocalization.Z00037_FONT
            CydalioCaptionBar2.Caption = My.Resources.CubePlayerLocalization.ELEMENT_SETTINGS
            LabelMaxValue.Text = My.Resources.CubePlayerLocalization.Z00038_TO
            LabelMinValue.Text = My.Resources.CubePlayerLocalization.Z00038_FROM


            SuperTabPage6.Title = My.Resources.CubePlayerLocalization.Z00038_SELECTED_RANGE_DATA
            SuperTabPage5.Title = My.Resources.CubePlayerLocalization.Z00038_SELECTED_RANGE_GRAPH
            GBAvailableStyles.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
            SuperTabPage4.Title = My.Resources.CubePlayerLocalization.Z00038_GRAPH_3D
            CydalioCaptionBar1.Caption = My.Resources.CubePlayerLocalization.Z00038_GRAPH



        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
