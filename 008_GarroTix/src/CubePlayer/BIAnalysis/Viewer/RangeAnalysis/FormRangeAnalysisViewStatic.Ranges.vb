' The range grid's ribbon commands and the form's activation, as FormRangeAnalysisView has them for
' its ranges; CheckValues and InitialiseSelectedItem as FormRangeAnalysisViewStatic.Run.vb (its own for
' the SG4 version only) has them.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.CubePlayer.Viewer

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisViewStatic

        ''' <summary>
        ''' Runs its setup only on the first activation after mvarPrepare is set. The flag is
        ''' cleared before InitialiseControlState, so later activations pass straight through. The
        ''' main form's cursor and status show the wait while the visual style is copied and the
        ''' controls are set up.
        ''' </summary>
        Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

            If mvarPrepare Then
                FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00102_RA_VIEW)
                mvarPrepare = False

                Me.VisualStyle = FormMain.MainForm.VisualStyle

                Me.InitialiseControlState()
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
            End If

        End Sub

        Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        End Sub

        Private Sub OnRBAutoRange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBAutoRange.Click

            ' The split runs only when there is a measure with range data, and the trimmed group
            ' name is passed along. Errors are swallowed and the grid is rebuilt either way, so
            ' the grid shows RangesStatic as it now stands.
            Try
                If Me.RangeMeasureStatic IsNot Nothing AndAlso Me.RangeMeasureStatic.RangeData IsNot Nothing Then
                    Me.RangeMeasureStatic.PrepareDistributionRanges(Me.GridRange, txtGroupName.Text.Trim)
                End If
            Catch ex As Exception

            End Try

            Call Me.PrepareRangeGrid()

        End Sub

        Private Sub OnRBDeleteRange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBDeleteRange.Click

            Dim r As Integer
            Dim c As Integer
            Dim MyRange As RangeStatic

            Try


                r = 0
                c = 0

                ' r keeps the first selected row from before the removal, so the selection can
                ' return to the same position afterwards.
                r = Me.GridRange.Selection.r1
                c = Me.GridRange.Selection.r2

                r = Me.GridRange.Selection.r1
                c = Me.GridRange.Selection.r2

                If Not Me.RangeMeasureStatic Is Nothing Then
                    With Me.GridRange
                        .Redraw = False

                        If .Row > 0 Then
                            ' A current row that holds no exact RangeStatic in its UserData is
                            ' left in place.
                            If ((.Rows(Me.GridRange.Row).UserData Is Nothing) OrElse (Not (.Rows(Me.GridRange.Row).UserData.GetType() Is GetType(RangeStatic)))) Then

                            Else

                                MyRange = CType(Me.GridRange.Rows(Me.GridRange.Row).UserData, RangeStatic)
                                ' The range leaves the measure's list and the grid together, which
                                ' keeps RangesStatic and the grid rows in step.
                                Me.RangeMeasureStatic.RangesStatic.Remove(MyRange)
                                .RemoveItem(.Row)
                                ' The selection stays at the old index when a row still exists
                                ' there, and goes back to row 1 otherwise. For example, with four
                                ' ranges (Rows.Count 5), deleting row 2 leaves Rows.Count 4 and
                                ' selects row 2, the former row 3. Deleting row 4 finds that 4 is
                                ' not below 4 and selects row 1.
                                If .Row > 0 AndAlso r < Me.GridRange.Rows.Count Then
                                    .Row = r
                                    .Select(r, 1, r, 4)
                                ElseIf .Row > 0 Then
                                    .Row = 1
                                    .Select(1, 1, 1, 4)

                                End If
                            End If

                        End If

                        ' Column 0 is renumbered 1, 2, 3 from the top, so no gap is left after the
                        ' removal.
                        If .Rows.Count > 0 Then
                            Dim r2 As Integer
                            Dim ub As Integer
                            r2 = 1
                            For ub = 1 To .Rows.Count - 1
                                .Item(r2, 0) = CStr(r2)
                                r2 += 1
                            Next
                        End If

                        For c = 0 To .Cols.Count - 1
                            .AutoSizeCol(c)
                        Next

                        .Redraw = True
                    End With

                End If

            Catch ex As Exception

            End Try

            ' CheckValues then refreshes the panel and the button states for whatever row is now
            ' current.
            Call Me.CheckValues()

        End Sub

        ''' <summary>
        ''' Appends one range to RangesStatic and one row to the grid. The row's UserData points at
        ''' the range, so CheckValues and the delete command can find it. The new range gets its own
        ''' cell style, keyed by its ID, on its column 2 cell.
        ''' </summary>
        Private Sub OnRBAddRange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBAddRange.Click
            Dim i As Integer
            Dim MyRange As RangeStatic
            If Not Me.RangeMeasureStatic Is Nothing Then
                With Me.GridRange
                    .Redraw = False
                    .Rows.Count += 1

                    MyRange = New RangeStatic

                    Dim MyStyle As C1.Win.C1FlexGrid.CellStyle

                    MyStyle = Me.GridRange.Styles.Add(MyRange.ID)
                    MyStyle.Font = New Font(Me.GridRange.Font, FontStyle.Regular)
                    MyStyle.BackColor = Color.Bisque
                    MyStyle.ForeColor = Color.Black
                    MyStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                    MyStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
                    MyRange.LowValue = 0R
                    MyRange.HighValue = 0R
                    MyRange.IsSelected = True
                    MyRange.IsFound = False
                    MyRange.Style = MyStyle

                    ' The bounds are set in order, each step overriding the one before: first 0
                    ' and 0, then the statistics' Min and Max, then a Low equal to the last
                    ' range's High so the ranges follow on. For example, with statistics from 10
                    ' to 200 and a last range ending at 50, the new range runs from 50 to 200.
                    If Me.RangeMeasureStatic IsNot Nothing AndAlso Me.RangeMeasureStatic.DescriptiveStatistics IsNot Nothing Then
                        MyRange.LowValue = Me.RangeMeasureStatic.DescriptiveStatistics.Min
                        MyRange.HighValue = Me.RangeMeasureStatic.DescriptiveStatistics.Max
                    End If

                    If Me.RangeMeasureStatic.RangesStatic.Count > 0 Then
                        Try
                            MyRange.LowValue = Me.RangeMeasureStatic.RangesStatic(Me.RangeMeasureStatic.RangesStatic.Count - 1).HighValue
                        Catch ex As Exception
                            MyRange.LowValue = 0R
                        End Try
                    End If

                    Me.RangeMeasureStatic.RangesStatic.Add(MyRange)

                    ' The columns follow the PrepareRangeGrid layout: 0 number, 1 From, 2 check, 3
                    ' To and 4 row count. A new range starts with 0 rows.
                    .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                    .Item(.Rows.Count - 1, 1) = MyRange.LowValue
                    .Item(.Rows.Count - 1, 3) = MyRange.HighValue
                    .Item(.Rows.Count - 1, 4) = MyRange.RangeRowsStatic.Count
                    .Item(.Rows.Count - 1, 2) = MyRange.IsSelected
                    .SetCellStyle(.Rows.Count - 1, 2, MyRange.Style)

                    .Rows(.Rows.Count - 1).UserData = MyRange

                    For i = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next

                    ' Making the new row current lets the CheckValues call below load it into the
                    ' settings panel.
                    .Row = .Rows.Count - 1
                    .Redraw = True

                End With

            End If

            Call Me.CheckValues()

        End Sub

        ''' <summary>
        ''' Ticks every data row's check cell and makes row 1 current, then lets CheckValues copy
        ''' the ticks into each range's IsSelected. The flag is lowered before CheckValues, which
        ''' raises and lowers it again itself.
        ''' </summary>
        Private Sub OnRBCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBCheckAll.Click

            mvarIsPreparingRangeGrid = True

            Try
                With Me.GridRange
                    If .Rows.Count > 1 Then
                        Dim i As Integer
                        For i = 1 To .Rows.Count - 1
                            GridRange.Item(i, 2) = True
                        Next

                        .Row = 1
                    End If
                End With

            Catch ex As Exception

            End Try

            mvarIsPreparingRangeGrid = False

            Call Me.CheckValues()
        End Sub

        ''' <summary>
        ''' Works as OnRBCheckAll does, but clears every check cell instead.
        ''' </summary>
        Private Sub OnRBUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBUncheckAll.Click

            mvarIsPreparingRangeGrid = True

            Try
                With Me.GridRange
                    If .Rows.Count > 1 Then
                        Dim i As Integer
                        For i = 1 To .Rows.Count - 1
                            GridRange.Item(i, 2) = False
                        Next

                        .Row = 1
                    End If
                End With

            Catch ex As Exception

            End Try

            mvarIsPreparingRangeGrid = False

            Call Me.CheckValues()
        End Sub

        ''' <summary>
        ''' The two toggle buttons work as a pair that can't both be released. When a click leaves
        ''' neither pressed, the clicked button is pressed again, or the first one when the sender
        ''' is of another type. Nothing happens during the first pass.
        ''' </summary>
        Private Sub OnRBRangeSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBRangeSettings1.Click, RBRangeSettings2.Click

            Dim MyButton As RibbonToggleButton

            If mvarFirstPass Then
                'DO NOTHING
            Else

                If Not (RBRangeSettings1.Pressed) AndAlso
                      Not (RBRangeSettings2.Pressed) Then
                    If sender.GetType Is GetType(RibbonToggleButton) Then
                        MyButton = CType(sender, RibbonToggleButton)
                        MyButton.Pressed = True
                    Else
                        RBRangeSettings1.Pressed = True
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Rebuilds GridRange from RangesStatic. It clears the grid and its styles, lays out a
        ''' fixed header row and number column over five columns, and writes one row per range with
        ''' the range in the row's UserData. It then sets the two value inputs' formats from the
        ''' measure's format string. MyIsUpdating lets the error path end an open update before the
        ''' message box, and CheckValues runs last in every case.
        ''' </summary>
        Private Sub PrepareRangeGrid()

            Dim MyIsUpdating As Boolean = False

            Try
                ' Make a drawing grid
                ' First we clear and dump the object's contents to screen
                Call GridHelperClass.ClearGrid(Me.GridRange)
                Call GridHelperClass.ClearGridStyles(Me.GridRange)

                ' Holds each Styles object
                Dim NavigationStyle As C1.Win.C1FlexGrid.CellStyle
                Dim FixedRowStyle As C1.Win.C1FlexGrid.CellStyle
                Dim FixedColStyle As C1.Win.C1FlexGrid.CellStyle
                Dim RangeColStyle As C1.Win.C1FlexGrid.CellStyle
                Dim ColorColStyle As C1.Win.C1FlexGrid.CellStyle
                Dim MeasureColStyle As C1.Win.C1FlexGrid.CellStyle

                Me.GridRange.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
                Me.GridRange.Styles.EmptyArea.BackColor = Color.LightSteelBlue

                FixedRowStyle = Me.GridRange.Styles.Add("FixedRow")
                FixedRowStyle.Font = New Font(Me.GridRange.Font, FontStyle.Regular)
                FixedRowStyle.BackColor = Color.DarkBlue
                FixedRowStyle.ForeColor = Color.White
                FixedRowStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                FixedColStyle = Me.GridRange.Styles.Add("FixedCol")
                FixedColStyle.Font = New Font(Me.GridRange.Font, FontStyle.Regular)
                FixedColStyle.BackColor = Color.DarkBlue
                FixedColStyle.ForeColor = Color.White
                FixedColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                MeasureColStyle = Me.GridRange.Styles.Add("RangeCol")
                MeasureColStyle.Font = New Font(Me.GridRange.Font, FontStyle.Regular)
                MeasureColStyle.BackColor = Color.White
                MeasureColStyle.ForeColor = Color.Black
                MeasureColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                MeasureColStyle.Format = Me.RangeMeasureStatic.QueryMeasure.FormatString

                ColorColStyle = Me.GridRange.Styles.Add("ColorCol")
                ColorColStyle.Font = New Font(Me.GridRange.Font, FontStyle.Regular)
                ColorColStyle.BackColor = Color.White
                ColorColStyle.ForeColor = SystemColors.ControlText
                ColorColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                ' A Boolean data type makes column 2 show its values as check boxes, which
                ' CheckValues reads back with CBool.
                ColorColStyle.DataType = Type.GetType("System.Boolean")
                ColorColStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter

                RangeColStyle = Me.GridRange.Styles.Add("RangeCol")
                RangeColStyle.Font = New Font(Me.GridRange.Font, FontStyle.Regular)
                RangeColStyle.BackColor = Color.White
                RangeColStyle.ForeColor = Color.Black
                RangeColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                RangeColStyle.Format = Me.RangeMeasureStatic.QueryMeasure.FormatString

                NavigationStyle = Me.GridRange.Styles.Add("BooleanCol")
                NavigationStyle.Font = New Font(Me.GridRange.Font, FontStyle.Regular)
                NavigationStyle.BackColor = Color.White
                NavigationStyle.ForeColor = Color.Black
                NavigationStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

                With GridRange
                    .BeginUpdate()
                    MyIsUpdating = True
                    ' The grid goes to zero rows and columns before the new layout, so no cells or
                    ' fixed settings from the previous build remain.
                    .Rows.Count = 0
                    .Rows.Fixed = 0
                    .Cols.Count = 0
                    .Cols.Fixed = 0
                    .Clear()

                    .Styles.EmptyArea.BackColor = Color.LightSteelBlue
                    .Rows.Count = 1
                    .Cols.Count = 5
                    .Rows.Fixed = 1
                    .Cols.Fixed = 1
                    .Cols(0).Width = 30
                    .Cols(1).Width = 130
                    .Cols(2).Width = 120
                    .Cols(3).Width = 130
                    .Cols(4).Width = 50
                    .Rows(0).Style = FixedRowStyle
                    .Cols(0).Style = FixedColStyle

                    .SetCellStyle(0, 0, FixedColStyle)

                    .Cols(1).Style = MeasureColStyle
                    .Cols(2).Style = ColorColStyle
                    .Cols(3).Style = RangeColStyle
                    .Cols(4).Style = NavigationStyle

                    .Item(0, 0) = "No"
                    .Item(0, 1) = "From"
                    .Item(0, 2) = "Color"
                    .Item(0, 3) = "To"
                    .Item(0, 4) = "Rows"

                    .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
                    .Row = 0

                    Dim r As Integer
                    If Me.RangeMeasureStatic IsNot Nothing AndAlso Me.RangeMeasureStatic.RangesStatic.Count > 0 Then

                        r = 1
                        For Each MyRange As RangeStatic In Me.RangeMeasureStatic.RangesStatic

                            .Rows.Count += 1
                            ' Ranges are numbered from 1 in list order, so grid row i holds
                            ' RangesStatic item i - 1.
                            .Item(.Rows.Count - 1, 0) = r
                            .Item(.Rows.Count - 1, 1) = MyRange.LowValue
                            .Item(.Rows.Count - 1, 3) = MyRange.HighValue
                            .Item(.Rows.Count - 1, 4) = MyRange.RangeRowsStatic.Count
                            .Item(.Rows.Count - 1, 2) = MyRange.IsSelected
                            .SetCellStyle(.Rows.Count - 1, 2, MyRange.Style)

                            .Rows(.Rows.Count - 1).UserData = MyRange

                            r = r + 1
                        Next

                        .Row = 1

                    End If

                    .Cols(0).AllowMerging = True
                    Dim i As Integer

                    For i = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next

                    .EndUpdate()
                    MyIsUpdating = False

                End With

                ' Selection covers whole rows, and row 1 is marked when at least one range exists.
                Me.GridRange.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row

                If Me.GridRange.Rows.Count > 1 Then
                    Me.GridRange.Rows(1).Selected = True
                End If

                Me.C1MinimumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
                Me.C1MaximumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat

                ' A percent measure is one whose format string contains % or is p or percent, case
                ' aside. It displays with its own format and edits with a percent pattern.
                If (Me.RangeMeasureStatic.QueryMeasure.FormatString.Contains("%")) Or
                   (Me.RangeMeasureStatic.QueryMeasure.FormatString.ToLower = "p") Or
                   (Me.RangeMeasureStatic.QueryMeasure.FormatString.ToLower = "percent") Then

                    Me.C1MinimumValue.CustomFormat = Me.RangeMeasureStatic.QueryMeasure.FormatString
                    Me.C1MaximumValue.CustomFormat = Me.RangeMeasureStatic.QueryMeasure.FormatString
                    Me.C1MinimumValue.EditFormat.CustomFormat = "#,###,###,###,###,###,###0.00#######%"
                    Me.C1MaximumValue.EditFormat.CustomFormat = "#,###,###,###,###,##0.00#########%"

                Else

                    Me.C1MinimumValue.CustomFormat = Me.RangeMeasureStatic.QueryMeasure.FormatString
                    Me.C1MaximumValue.CustomFormat = Me.RangeMeasureStatic.QueryMeasure.FormatString

                    ' Named formats are mapped by a case-blind comparison: CURRENCY to the
                    ' standard currency format c, and STANDARD to two decimals with grouping. Any
                    ' other string is used as it is.
                    If Me.RangeMeasureStatic.QueryMeasure.FormatString.ToUpper = "CURRENCY" Then
                        Me.C1MinimumValue.DisplayFormat.CustomFormat = "c"
                        Me.C1MaximumValue.CustomFormat = "c"
                    ElseIf Me.RangeMeasureStatic.QueryMeasure.FormatString.ToUpper = "STANDARD" Then
                        Me.C1MinimumValue.DisplayFormat.CustomFormat = "#,##0.00"
                        Me.C1MaximumValue.CustomFormat = "#,##0.00"
                    Else
                        Me.C1MinimumValue.DisplayFormat.CustomFormat = Me.RangeMeasureStatic.QueryMeasure.FormatString
                        Me.C1MaximumValue.DisplayFormat.CustomFormat = Me.RangeMeasureStatic.QueryMeasure.FormatString
                    End If
                    Me.C1MinimumValue.EditFormat.CustomFormat = "#,###,###,###,###,###,###0.00#######"
                    Me.C1MaximumValue.EditFormat.CustomFormat = "#,###,###,###,###,##0.00#########"
                End If

            Catch ex As Exception
                ' The grid update is ended only if the error came while it was open, so the grid
                ' doesn't stay frozen.
                If MyIsUpdating Then
                    Me.GridRange.EndUpdate()
                End If
                System.Windows.Forms.MessageBox.Show(ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try

            Call Me.CheckValues()

        End Sub

        ''' <summary>
        ''' Empties the selected range's grid and the 2D graph, each in its own Try, as FormRangeAnalysisView does.
        ''' </summary>
        Private Sub ClearAxisControls(Optional ByVal MyClearGrid As Boolean = True, Optional ByVal MyClearGraph As Boolean = True)
            If MyClearGrid Then
                Try
                    Me.GridRangeSelected.Tag = Nothing
                    Call GridHelperClass.ClearGrid(Me.GridRangeSelected)
                    Call GridHelperClass.ClearGridStyles(Me.GridRangeSelected)
                    Me.GridRangeSelected.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
                    Me.GridRangeSelected.Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)
                Catch ex As Exception
                End Try
            End If
            If MyClearGraph Then
                Try
                    Me.Graph2DSeriesX.ChartGroups(0).ChartData.SeriesList.Clear()
                    Me.Graph2DSeriesX.ChartGroups(1).ChartData.SeriesList.Clear()
                    Me.Graph2DSeriesX.Header.Text = ""
                    Me.Graph2DSeriesX.Header.Visible = False
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The delimiter repeated once per level depth of the report member; empty at depth 0.
        ''' </summary>
        Private Function GetTokenSpace(ByRef Mymember As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember, Optional ByVal MyDelimiter As String = " ") As String
            Dim MySpace As String = String.Empty
            ' A depth of 0 or less runs no iterations; depth 3 with the default delimiter gives
            ' three spaces.
            For i As Integer = 1 To Mymember.LevelDepth
                MySpace &= MyDelimiter
            Next
            Return MySpace
        End Function

        ''' <summary>
        ''' Any text sets the progress bar to 50, and empty text resets it to 0. The status bar is
        ''' refreshed at once, so the text shows before the caller's work goes on.
        ''' </summary>
        Friend Sub SetPanelStatus(Optional ByVal MyText As String = "")
            Me.SBPanelStatus.Text = MyText
            If Me.SBPanelStatus.Text = "" Then
                Me.SBPanelProgressBar.Value = 0
            Else
                Me.SBPanelProgressBar.Value = 50
            End If
            Me.CPStatusbar.Refresh()
        End Sub

#If SGVERSION <> "SG4" Then
        ''' <summary>
        ''' Copies each data row's check cell into the exact RangeStatic held in that row's
        ''' UserData. It then enables the settings panel, and fills it, only when a data row is
        ''' current. Both Try blocks swallow errors, so the button states are still set when the
        ''' first part fails.
        ''' </summary>
        Private Sub CheckValues()
            mvarIsPreparingRangeGrid = True

            Try

                If Me.GridRange.Rows.Count > 1 Then
                    Dim myIndex As Integer
                    Dim myRange As RangeStatic

                    For myIndex = 1 To Me.GridRange.Rows.Count - 1
                        If Not CType(Me.GridRange.Rows(myIndex), C1.Win.C1FlexGrid.RowCol).UserData Is Nothing AndAlso _
                            CType(Me.GridRange.Rows(myIndex), C1.Win.C1FlexGrid.RowCol).UserData.GetType Is GetType(RangeStatic) Then
                            myRange = CType(CType(Me.GridRange.Rows(myIndex), C1.Win.C1FlexGrid.RowCol).UserData, RangeStatic)
                            myRange.IsSelected = CBool(Me.GridRange(myIndex, 2))
                        End If
                    Next myIndex
                End If

                If Me.GridRange.Row <= 0 Then
                    Me.PanelRangeSettings.Enabled = False

                Else
                    Me.PanelRangeSettings.Enabled = True
                    Call Me.InitialiseSelectedItem()

                End If
            Catch ex As Exception

            End Try

            Try

                Me.RBCheckAll.Enabled = (Me.GridRange.Rows.Count > 1)
                Me.RBUncheckAll.Enabled = (Me.GridRange.Rows.Count > 1)
                ' Delete needs at least one range and a current data row; a grid with only its
                ' header row disables check all, uncheck all and delete.
                Me.RBDeleteRange.Enabled = (Me.GridRange.Rows.Count > 1 AndAlso Me.GridRange.Row > 0)

            Catch ex As Exception

            End Try

            mvarIsPreparingRangeGrid = False

        End Sub

        ''' <summary>
        ''' Loads the current row's RangeStatic name, font, colors and bounds into the panel; a row
        ''' without one leaves the panel's previous values. The fore color shows as the back color
        ''' of its sample box.
        ''' </summary>
        Private Sub InitialiseSelectedItem()
            Dim myRange As RangeStatic

            Try
                If Not CType(Me.GridRange.Rows(Me.GridRange.Row), C1.Win.C1FlexGrid.RowCol).UserData Is Nothing AndAlso _
                                                                       CType(Me.GridRange.Rows(Me.GridRange.Row), C1.Win.C1FlexGrid.RowCol).UserData.GetType Is GetType(RangeStatic) Then
                    myRange = CType(CType(Me.GridRange.Rows(Me.GridRange.Row), C1.Win.C1FlexGrid.RowCol).UserData, RangeStatic)

                    Me.txtGroupName.Text = myRange.Name
                    Me.TextBoxMinimumFontHeader.Font = myRange.Font
                    Me.TextBoxMinimumFontHeader.Text = myRange.Font.FontFamily.Name

                    Me.TextBoxMinimumBackColorHeader.BackColor = myRange.BackColor
                    Me.TextBoxMinimumForeColorHeader.BackColor = myRange.ForeColor

                    Me.C1MinimumValue.Value = myRange.LowValue
                    Me.C1MaximumValue.Value = myRange.HighValue
                End If

            Catch ex As Exception
            End Try

        End Sub

#End If
End Class
End Namespace
