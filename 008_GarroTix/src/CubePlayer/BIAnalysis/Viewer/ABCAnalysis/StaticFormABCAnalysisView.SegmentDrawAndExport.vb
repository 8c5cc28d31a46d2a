' Paints proportional bars behind segment-grid cells, exports the analysis to an Excel workbook,
' drives the status bar and applies localized captions to the ribbon, tabs and labels. Export
' writes the query-results grid first. It then calls PrepareSegmentSheets once per segment letter
' A to F. Each call refills GridSegmentData with the matching cells, and the export saves that
' grid as its own sheet. Afterwards the grid is rebuilt from the cells that were in its Tag before
' export began. All of these steps share GridSegmentData, whose column UserData holds a total and
' whose cell UserData holds each row's value, which the owner-draw handler reads.
Imports System.Drawing.Drawing2D
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports CubePlayer.Common
Imports CubePlayer.FilterSelectors
Imports GarroTix.ABCAnalysis
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.CP3.Expressions
Imports GarroTix.Utility
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class StaticFormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Columns 2, 3 and 4 each draw a horizontal bar whose length is the row's value as a share of
    ''' the column total. Column 2 uses light blue, column 3 a light-blue frame with a yellow fill,
    ''' and column 4 a red frame with a yellow fill. Other columns are not touched here.
    ''' </summary>
    Private Sub GridSegmentData_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridSegmentData.OwnerDrawCell
        Select Case e.Col
            Case 2
                ' Fixed header rows and columns with no total stored in UserData are skipped, so
                ' they keep the grid's normal drawing.
                If Not ((Me.GridSegmentData.Cols(2).UserData IsNot Nothing) AndAlso _
                        (e.Row >= Me.GridSegmentData.Rows.Fixed)) Then Exit Select
                Dim rc As Rectangle = e.Bounds
                Dim n As Double = CDbl(GridSegmentData.GetUserData(e.Row, 2))
                Dim dSumOfMeta As Double = CDbl(GridSegmentData.Cols(2).UserData)

                ' The bar width is the displayed column width times value over total, rounded
                ' down. For example, a width of 120, a value of 30 and a total of 200 give 18 px.
                ' A zero total makes the quotient non-finite, and CInt then raises an
                ' OverflowException.
                rc.Width = CInt(Math.Floor(GridSegmentData.Cols(2).WidthDisplay * n / dSumOfMeta))
                ' Background and border go first so the bar paints over them. The content is drawn
                ' last so the text stays visible on top of the bar.
                e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
                ' Inflate(-1, -1) trims one pixel from every side. The first inset leaves a
                ' light-blue outer fill, and the second inset leaves a one-pixel frame of it
                ' around the paler inner fill.
                rc.Inflate(-1, -1)
                Using brOuter As New SolidBrush(Color.FromArgb(193, 229, 255))
                    e.Graphics.FillRectangle(brOuter, rc)
                End Using
                rc.Inflate(-1, -1)
                Using brInner As New SolidBrush(Color.FromArgb(227, 239, 255))
                    e.Graphics.FillRectangle(brInner, rc)
                End Using
                ' Text is drawn after both fills so the bar never hides the value.
                e.DrawCell(DrawCellFlags.Content)

            Case 3
                If Not ((Me.GridSegmentData.Cols(3).UserData IsNot Nothing) AndAlso _
                        (e.Row >= Me.GridSegmentData.Rows.Fixed)) Then Exit Select

                Dim rc As Rectangle = e.Bounds
                Dim n As Double = CDbl(GridSegmentData.GetUserData(e.Row, 3))
                Dim dSumOfMeta As Double = CDbl(GridSegmentData.Cols(3).UserData)

                ' The display width is read once because it is used both for scaling and for the
                ' widening check below.
                Dim dColWidth As Integer = Me.GridSegmentData.Cols(3).WidthDisplay
                rc.Width = CInt(Math.Floor(dColWidth * n / dSumOfMeta))

                ' Two pixels are added back to offset the insets, but only when at least two
                ' pixels of the column remain. For example, a width of 100 at 50% gives 50, which
                ' becomes 52. A bar of 99 in a 100 px column stays at 99.
                If rc.Width < dColWidth AndAlso dColWidth - rc.Width >= 2 Then
                    rc.Width += 2
                End If

                e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
                rc.Inflate(-1, -1)
                Using brOuter As New SolidBrush(Color.FromArgb(193, 229, 255))
                    e.Graphics.FillRectangle(brOuter, rc)
                End Using
                rc.Inflate(-1, -1)
                ' Column 3 fills its inner area with a fixed system brush, so only the outer brush
                ' needs disposing.
                e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, rc)
                e.DrawCell(DrawCellFlags.Content)

            Case 4
                If Not ((Me.GridSegmentData.Cols(4).UserData IsNot Nothing) AndAlso _
                        (e.Row >= Me.GridSegmentData.Rows.Fixed)) Then Exit Select

                Dim rc As Rectangle = e.Bounds
                Dim n As Double = CDbl(GridSegmentData.GetUserData(e.Row, 4))
                Dim dSumOfMeta As Double = CDbl(GridSegmentData.Cols(4).UserData)

                Dim dColWidth As Integer = Me.GridSegmentData.Cols(4).WidthDisplay
                ' Unlike columns 2 and 3, this column rounds with CInt, which rounds halves to the
                ' nearest even number. So 52.5 becomes 52 and 55.5 becomes 56, instead of rounding
                ' down.
                rc.Width = CInt(dColWidth * n / dSumOfMeta)

                If rc.Width < dColWidth AndAlso dColWidth - rc.Width >= 2 Then
                    rc.Width += 2
                End If

                e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
                rc.Inflate(-1, -1)
                ' The red outer fill becomes a one-pixel red frame once the next inset is filled
                ' yellow.
                e.Graphics.FillRectangle(Brushes.Red, rc)
                rc.Inflate(-1, -1)
                e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, rc)
                e.DrawCell(DrawCellFlags.Content)
        End Select

    End Sub
    ''' <summary>
    ''' Builds a workbook with one results sheet and one sheet per segment, saves it to the chosen
    ''' file and can open it. Any failure outside the segment block clears the status and is
    ''' reported in a message box.
    ''' </summary>
    Private Sub OnRBExportExcel(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBExportExcel.Click
        Dim mDialog As DialogFileLocation
        Dim mFileName As String = ""
        Dim mItemCaption As String = ""
        Dim mOpenDocument As Boolean
        Try
            ' Nothing is exported, and no dialog appears, when the results grid has no rows.
            If GridQueryResults.Rows.Count <= 0 Then Exit Sub
            ' The default item name combines a fixed title with the current measure's caption.
            mItemCaption = "ABC+ Analysis View" & " - " & StaticABCAnalysisMeasure.Caption

            'Scegliamo dove salvare il nuovo file Excel
            mDialog = New DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, Nothing)
            ' Replacing is allowed so that an existing file of the same name can be chosen.
            mDialog.AllowReplacing = True
            If mItemCaption <> "" Then mDialog.txtItemName.Text = mItemCaption

            ' The file name and the open flag are taken only when the dialog reports OK. Otherwise
            ' the name stays empty and the method leaves after the dialog is released.
            mDialog.ShowDialog(Me)
            If mDialog.DialogOk Then
                mFileName = mDialog.ItemFile
                mOpenDocument = mDialog.OpenDocument
            End If
            ' The dialog is detached from this form's owned forms before it is disposed.
            RemoveOwnedForm(mDialog)
            mDialog.Dispose()
            If mFileName = "" Then Exit Sub

            ' A non-empty status text also sets the progress bar to its midpoint in
            ' SetPanelStatus.
            SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)

            ' The book collects sheets in memory, and nothing reaches disk until Save is called
            ' with the chosen name.
            Dim mQueryContextBook As New QueryContextExcelBook

            ' 1st sheet: filter params
            mQueryContextBook.SaveSheet(Me.GridQueryResults, "ABC+ Analysis", False, Nothing)

            ' Errors while building the segment sheets are swallowed here, so the workbook is
            ' still saved with the sheets already added.
            Try
                ' The segment that is shown now is captured before the loop below replaces the
                ' grid contents, so it can be restored afterwards.
                Dim mSegmentData As StaticABCAnalysisCells = Nothing
                With Me.GridSegmentData
                    ' The Tag is used only when its runtime type is exactly
                    ' StaticABCAnalysisCells.
                    If ((Not .Tag Is Nothing) AndAlso (.Tag.GetType() Is GetType(StaticABCAnalysisCells))) Then mSegmentData = CType(.Tag, StaticABCAnalysisCells)
                End With

                'sheet for A Segment
                PrepareSegmentSheets("AStyle")
                ' Order matters here. PrepareSegmentSheets must refill GridSegmentData before the
                ' grid is saved, because the save reads whatever the grid holds at that moment.
                If Me.GridSegmentData.Rows IsNot Nothing AndAlso Me.GridSegmentData.Rows.Count > 0 Then
                    mQueryContextBook.SaveSheetForDistibutionAnalysis(Me.GridSegmentData, "A Segment")
                End If
                'sheet for B Segment
                PrepareSegmentSheets("BStyle")
                ' The same prepare-then-save pair, now for segment B.
                If Me.GridSegmentData.Rows IsNot Nothing AndAlso Me.GridSegmentData.Rows.Count > 0 Then
                    mQueryContextBook.SaveSheetForDistibutionAnalysis(Me.GridSegmentData, "B Segment")
                End If
                'sheet for C Segment
                PrepareSegmentSheets("CStyle")
                ' The same prepare-then-save pair, now for segment C.
                If Me.GridSegmentData.Rows IsNot Nothing AndAlso Me.GridSegmentData.Rows.Count > 0 Then
                    mQueryContextBook.SaveSheetForDistibutionAnalysis(Me.GridSegmentData, "C Segment")
                End If
                'sheet for D Segment
                PrepareSegmentSheets("DStyle")
                ' Segments D to F only receive cells in the expected or found modes, because
                ' PrepareSegmentSheets has no plain ABC branch for them.
                If Me.GridSegmentData.Rows IsNot Nothing AndAlso Me.GridSegmentData.Rows.Count > 0 Then
                    mQueryContextBook.SaveSheetForDistibutionAnalysis(Me.GridSegmentData, "D Segment")
                End If
                'sheet for E Segment
                PrepareSegmentSheets("EStyle")
                ' The same prepare-then-save pair, now for segment E.
                If Me.GridSegmentData.Rows IsNot Nothing AndAlso Me.GridSegmentData.Rows.Count > 0 Then
                    mQueryContextBook.SaveSheetForDistibutionAnalysis(Me.GridSegmentData, "E Segment")
                End If
                'sheet for F Segment
                PrepareSegmentSheets("FStyle")
                ' The same prepare-then-save pair, now for segment F.
                If Me.GridSegmentData.Rows IsNot Nothing AndAlso Me.GridSegmentData.Rows.Count > 0 Then
                    mQueryContextBook.SaveSheetForDistibutionAnalysis(Me.GridSegmentData, "F Segment")
                End If
                ' The grid is rebuilt for the segment that was displayed before export. Its title
                ' comes from the first captured cell under the analysis mode that is currently
                ' pressed.
                If (mSegmentData IsNot Nothing) AndAlso (mSegmentData.Count > 0) Then
                    Dim mTitleSegment As String = ""

                    ' Select Case True takes the first pressed button in the order ABC, expected,
                    ' found.
                    Select Case True
                        Case RTBAnalysisABC.Pressed
                            ' In plain ABC mode only A, B and C map to a title. Any other type
                            ' leaves the title empty, and the grid is then not rebuilt.
                            Select Case mSegmentData(0).SegmentType 'The finder is always segment type for all the filtered cells
                                Case ABCSegmentTypeEnum.atypeA : mTitleSegment = "A " & "Segment"
                                Case ABCSegmentTypeEnum.atypeB : mTitleSegment = "B " & "Segment"
                                Case ABCSegmentTypeEnum.atypeC : mTitleSegment = "C " & "Segment"
                            End Select

                        Case RTBAnalysisABCExpected.Pressed
                            Select Case mSegmentData(0).ExpectedSegmentType 'The finder is always segment type for all the filtered cells
                                Case ABCSegmentTypeEnum.atypeA : mTitleSegment = "A " & "Segment"
                                Case ABCSegmentTypeEnum.atypeB : mTitleSegment = "B " & "Segment"
                                Case ABCSegmentTypeEnum.atypeC : mTitleSegment = "C " & "Segment"
                                Case ABCSegmentTypeEnum.atypeD : mTitleSegment = "D " & "Segment"
                                Case ABCSegmentTypeEnum.atypeE : mTitleSegment = "E " & "Segment"
                                Case ABCSegmentTypeEnum.atypeF : mTitleSegment = "F " & "Segment"
                            End Select

                        Case RTBAnalysisABCFound.Pressed
                            Select Case mSegmentData(0).FoundSegmentType 'The finder is always segment type for all the filtered cells
                                Case ABCSegmentTypeEnum.atypeA : mTitleSegment = "A " & "Segment"
                                Case ABCSegmentTypeEnum.atypeB : mTitleSegment = "B " & "Segment"
                                Case ABCSegmentTypeEnum.atypeC : mTitleSegment = "C " & "Segment"
                                Case ABCSegmentTypeEnum.atypeD : mTitleSegment = "D " & "Segment"
                                Case ABCSegmentTypeEnum.atypeE : mTitleSegment = "E " & "Segment"
                                Case ABCSegmentTypeEnum.atypeF : mTitleSegment = "F " & "Segment"
                            End Select
                    End Select
                    'Reset the axis selector and the accumulator selector for the finder
                    ClearAxisControls(True, True)
                    ' Both arguments are True here, unlike the call in PrepareSegmentSheets. The
                    ' grid is rebuilt only when a title was found.
                    If mSegmentData.Count > 0 AndAlso mTitleSegment <> "" Then   'SP_cDD_SP_22622
                        PrepareAxisXGrid(mSegmentData, mTitleSegment)
                    End If

                End If

            Catch exTables As Exception

            End Try

            ' We're done, save the file
            mQueryContextBook.Save(mFileName)

            ' Open item if requested
            If mOpenDocument Then System.Diagnostics.Process.Start(mFileName)

        Catch ex As Exception
            ' The status is cleared before the modal message so it no longer says it is
            ' generating. It is cleared once more after the Try block.
            SetPanelStatus()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try

        ' Done
        SetPanelStatus()

    End Sub
    ''' <summary>
    ''' Gathers every cell of the current measure whose segment type, chosen by the pressed analysis
    ''' mode, equals the letter in MyName. It then rebuilds the segment grid from them. A name
    ''' outside "AStyle" to "FStyle" leaves the collection empty.
    ''' </summary>
    Private Sub PrepareSegmentSheets(ByVal MyName As String)
        ' A fresh collection is built on each call, so no cells carry over from the previous
        ' segment.
        Dim mSegmentData As New StaticABCAnalysisCells
        Dim mTitleSegment As String = ""

        Select Case MyName
            Case "AStyle"
                mTitleSegment = "A " & "Segment"
                ' Only the first pressed mode is used. Cells are added in the measure's own order.
                Select Case True ' The order of these export actions affect the recalculation of ABCAnalysis
                    Case RTBAnalysisABC.Pressed
                        ' Plain ABC mode filters on SegmentType.
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.SegmentType = ABCSegmentTypeEnum.atypeA Then mSegmentData.Add(cell)
                        Next
                    ' Expected mode filters on ExpectedSegmentType.
                    Case RTBAnalysisABCExpected.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.ExpectedSegmentType = ABCSegmentTypeEnum.atypeA Then mSegmentData.Add(cell)
                        Next
                    ' Found mode filters on FoundSegmentType.
                    Case RTBAnalysisABCFound.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.FoundSegmentType = ABCSegmentTypeEnum.atypeA Then mSegmentData.Add(cell)
                        Next
                End Select
            Case "BStyle"
                mTitleSegment = "B " & "Segment"
                Select Case True ' The order of these export actions affect the recalculation of ABCAnalysis
                    Case RTBAnalysisABC.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.SegmentType = ABCSegmentTypeEnum.atypeB Then mSegmentData.Add(cell)
                        Next
                    Case RTBAnalysisABCExpected.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.ExpectedSegmentType = ABCSegmentTypeEnum.atypeB Then mSegmentData.Add(cell)
                        Next
                    Case RTBAnalysisABCFound.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.FoundSegmentType = ABCSegmentTypeEnum.atypeB Then mSegmentData.Add(cell)
                        Next
                End Select
            Case "CStyle"
                mTitleSegment = "C " & "Segment"
                Select Case True ' The order of these export actions affect the recalculation of ABCAnalysis
                    Case RTBAnalysisABC.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.SegmentType = ABCSegmentTypeEnum.atypeC Then mSegmentData.Add(cell)
                        Next
                    Case RTBAnalysisABCExpected.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.ExpectedSegmentType = ABCSegmentTypeEnum.atypeC Then mSegmentData.Add(cell)
                        Next
                    Case RTBAnalysisABCFound.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.FoundSegmentType = ABCSegmentTypeEnum.atypeC Then mSegmentData.Add(cell)
                        Next
                End Select
            Case "DStyle"
                mTitleSegment = "D " & "Segment"
                ' Only the expected and found modes produce D cells. In plain ABC mode the
                ' collection stays empty.
                Select Case True ' The order of these export actions affect the recalculation of ABCAnalysis
                    Case RTBAnalysisABCExpected.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.ExpectedSegmentType = ABCSegmentTypeEnum.atypeD Then mSegmentData.Add(cell)
                        Next
                    Case RTBAnalysisABCFound.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.FoundSegmentType = ABCSegmentTypeEnum.atypeD Then mSegmentData.Add(cell)
                        Next
                End Select

            Case "EStyle"
                mTitleSegment = "E " & "Segment"
                ' E, like D and F, exists only for the expected and found classifications.
                Select Case True ' The order of these export actions affect the recalculation of ABCAnalysis
                    Case RTBAnalysisABCExpected.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.ExpectedSegmentType = ABCSegmentTypeEnum.atypeE Then mSegmentData.Add(cell)
                        Next
                    Case RTBAnalysisABCFound.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.FoundSegmentType = ABCSegmentTypeEnum.atypeE Then mSegmentData.Add(cell)
                        Next
                End Select
            Case "FStyle"
                mTitleSegment = "F " & "Segment"
                ' F follows the same pattern as D and E. The plain ABC mode adds nothing here.
                Select Case True ' The order of these export actions affect the recalculation of ABCAnalysis
                    Case RTBAnalysisABCExpected.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.ExpectedSegmentType = ABCSegmentTypeEnum.atypeF Then mSegmentData.Add(cell)
                        Next
                    Case RTBAnalysisABCFound.Pressed
                        For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            If cell.FoundSegmentType = ABCSegmentTypeEnum.atypeF Then mSegmentData.Add(cell)
                        Next
                End Select
        End Select

        'Reset the axis selector and the accumulator selector for the finder
        ClearAxisControls(True, False)
        ' PrepareAxisXGrid runs only when at least one cell matched, so an empty segment never
        ' builds a grid.
        If mSegmentData.Count > 0 Then
            PrepareAxisXGrid(mSegmentData, mTitleSegment)
        End If
    End Sub
    '--------------------------------------------------------------------------
    Friend Sub SetPanelStatus(Optional ByVal MyText As String = "")
        ' Empty text resets the progress bar to 0, and any other text sets it to 50 as a fixed
        ' busy indicator.
        Me.SBPanelStatus.Text = MyText

        ' The test reads the panel's Text back after the assignment, not the parameter.
        If Me.SBPanelStatus.Text = "" Then
            Me.SBPanelProgressBar.Value = 0
        Else
            Me.SBPanelProgressBar.Value = 50
        End If

        ' The status bar is repainted at once, so the change is visible while long work continues
        ' on the same thread.
        Me.CPStatusbar.Refresh()
    End Sub
    '--------------------------------------------------------------------------
    Private Sub ResetLocalization()

        ' Errors while assigning captions are swallowed, so a failure in one resource leaves the
        ' remaining captions unset but does not stop the form.
        Try
            Me.RibbonTab1.Text = My.Resources.CubePlayerLocalization.ELEMENT_HOME
            ' Periods are removed from some resource strings, so a text such as "Select..." would
            ' show as "Select" on a group caption.
            Me.RibbonGroup1.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_SELECT, ".", "")
            ' Some captions are fixed English literals rather than resource lookups.
            Me.RMSelectedMeasure.Text = "Measure"
            Me.RMAnalysisType.Text = My.Resources.CubePlayerLocalization.Z00039_ANALYSIS_TYPE
            Me.RTBAnalysisABC.Text = "ABC"
            Me.RTBAnalysisABCExpected.Text = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
            Me.RTBAnalysisABCFound.Text = My.Resources.CubePlayerLocalization.Z00039_ABC_FOUND

            Me.RibbonGroup2.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")
            Me.RBRun.Text = Replace(My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN, ".", "")

            Me.RGExport.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_EXPORT
            Me.RBExportExcel.Text = "Excel"

            Me.RLMinimum.Text = "Minimum"
            Me.RLMaximum.Text = "Maximum"
            Me.RLAverage.Text = "Average"

            ' The segment tabs take their titles from resources.
            Me.SuperTabPage6.Title = My.Resources.CubePlayerLocalization.Z00039_SEGMENT_DATA
            Me.SuperTabPage5.Title = My.Resources.CubePlayerLocalization.Z00039_SEGMENT_GRAPH
            Me.SuperTabPage1.Title = My.Resources.CubePlayerLocalization.Z00039_SEGMENT_STYLES

            Me.ButtonApplyRange.Text = My.Resources.CubePlayerLocalization.Z00038_APPLY
            Me.LabelMinForeColor.Text = My.Resources.CubePlayerLocalization.Z00037_FORECOLOR
            Me.LabelMinBackColor.Text = My.Resources.CubePlayerLocalization.Z00037_BACKCOLOR
            Me.LabelMinFont.Text = My.Resources.CubePlayerLocalization.Z00037_FONT
            Me.CydalioCaptionBar2.Caption = My.Resources.CubePlayerLocalization.ELEMENT_SETTINGS
            Me.STPSimulationSource.Title = My.Resources.CubePlayerLocalization.ELEMENT_SIMULATION

            Me.SuperTabPage3.Title = My.Resources.CubePlayerLocalization.Z00035_TABLE
            Me.GBAvailableStyles.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
            Me.SuperTabPage4.Title = My.Resources.CubePlayerLocalization.Z00038_GRAPH_3D
            Me.CydalioCaptionBar1.Caption = My.Resources.CubePlayerLocalization.Z00038_GRAPH

            ' The three analysis-mode tabs use the same texts as the three mode buttons above.
            Me.SuperTabPage7.Title = "ABC"
            Me.SuperTabPage2.Title = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
            Me.SPGABCFound.Title = My.Resources.CubePlayerLocalization.Z00039_ABC_FOUND

        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
