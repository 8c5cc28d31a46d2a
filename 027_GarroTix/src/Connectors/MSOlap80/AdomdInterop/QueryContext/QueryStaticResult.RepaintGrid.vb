' Sets up the named C1FlexGrid cell styles that a static query result is drawn with, and sets row
' heights so the tallest font in each area fits. RepaintGrid first finds or adds the table header
' and data styles. It takes the tallest data font from DataStyle and from any per-measure maximum
' and minimum styles, then sizes the header and data rows according to DisplayMode. Next it loads
' the style set for the current ResultsMode, sizes the sum rows, resizes the header and data rows
' again when sum columns exist, and finally autosizes columns and rows. Styles are stored by name
' in the grid's Styles collection, so they outlast each call, and later blocks overwrite heights
' set by earlier ones, so the order of the blocks decides the final height.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SolutionLevel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MetadataContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.StandaloneMetadataObjects
Imports GarroTix.Common.Tooltips

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        Implements ITableResult

#Region "Repaint Grid Method"

        ''' <summary>
        ''' Applies the named cell styles this result needs and sizes the grid rows to fit the
        ''' tallest font in use. A style is created only when the grid has none of that name; an
        ''' existing style is reused as it is, so settings changed on it after creation survive
        ''' every repaint. A new style takes its font from the grid font at the moment it is
        ''' created, so a later change to the grid font does not reach styles that already exist.
        ''' Each path out of this method, including the catch, sets Redraw back to True; any new
        ''' early exit must do the same.
        ''' </summary>
        Friend Sub RepaintGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "") Implements ITableResult.RepaintGrid

            ' These six references point into the grid's Styles collection. Setting a property on
            ' one of them right after Styles.Add is what gives that named style its look, and the
            ' reuse path on later calls depends on those settings staying with the name.
            Dim RowCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim RowRightCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim RowRightBottomCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim ColHeaderCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim RowHeaderCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim DataCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            ' MyGrid is a second reference to the same grid object that was passed in. Heights set
            ' through MyGrid and through MyGridControl land on the same control.
            Dim MyGrid As C1.Win.C1FlexGrid.C1FlexGrid

            ' The whole method runs inside one Try. An exception at any step skips every remaining
            ' step, keeps whatever styles and heights were already applied, and falls to the catch
            ' at the end.
            Try
                Dim I As Integer
                Dim J As Integer
                ' Each IsOK flag records only whether a style of that name existed at the moment
                ' it was tested. The flags are read right after being set, and two of them are
                ' reassigned later for the TableExtra styles.
                Dim RowHeaderCellStyleIsOK As Boolean
                Dim ColHeaderCellStyleIsOK As Boolean
                Dim DataCellStyleIsOK As Boolean
                Dim RowCellStyleIsOK As Boolean
                Dim RowRightCellStyleIsOK As Boolean
                Dim RowRightBottomCellStyleIsOK As Boolean

                ' A lookup of a missing name returns Nothing, and that is the only test used to
                ' decide between reusing and creating a style.
                RowHeaderCellStyleIsOK = Not MyGridControl.Styles("TableRowHeaderStyle") Is Nothing

                ' A style found at this point is used exactly as it stands, even if its font,
                ' colours or alignment differ from the defaults set in the Else branch.
                If RowHeaderCellStyleIsOK Then
                    RowHeaderCellStyle = MyGridControl.Styles("TableRowHeaderStyle")
                Else
                    ' Styles.Add registers the name in the grid before any property is set. If one
                    ' of the settings below throws, the partly set style stays in the collection,
                    ' and every later call reuses it as it is, because only the name is tested.
                    RowHeaderCellStyle = MyGridControl.Styles.Add("TableRowHeaderStyle")
                    ' The new Font copies the family and size of the grid font but forces Regular.
                    ' A bold or italic grid font therefore does not carry into this style, while
                    ' its Height still follows the grid font's size.
                    RowHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                    RowHeaderCellStyle.BackColor = SystemColors.ControlLight
                    RowHeaderCellStyle.ForeColor = SystemColors.ControlText
                    ' Row header text is centred both ways. The column header style below is
                    ' defined the same way except that it aligns left.
                    RowHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                End If

                ColHeaderCellStyleIsOK = Not MyGridControl.Styles("TableColumnHeaderStyle") Is Nothing
                ' At this stage ColHeaderCellStyle is TableColumnHeaderStyle, and that is the
                ' style the display-mode sizing reads. It is replaced by the TableExtra column
                ' header style inside the results-mode branches.
                If ColHeaderCellStyleIsOK Then
                    ColHeaderCellStyle = MyGridControl.Styles("TableColumnHeaderStyle")
                Else
                    ColHeaderCellStyle = MyGridControl.Styles.Add("TableColumnHeaderStyle")
                    ColHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                    ColHeaderCellStyle.BackColor = SystemColors.ControlLight
                    ColHeaderCellStyle.ForeColor = SystemColors.ControlText
                    ColHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                End If


                ' DataStyle is the base for the data-area height: its font height becomes the
                ' starting value of J, whether the style was found or created here.
                DataCellStyleIsOK = Not MyGridControl.Styles("DataStyle") Is Nothing

                If DataCellStyleIsOK Then
                    DataCellStyle = MyGridControl.Styles("DataStyle")
                Else
                    DataCellStyle = MyGridControl.Styles.Add("DataStyle")
                    DataCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                    ' The white back colour, right alignment and border colour apply only when
                    ' DataStyle is created here. A DataStyle added earlier keeps its own look and
                    ' still supplies the starting height for J.
                    DataCellStyle.BackColor = Color.White
                    DataCellStyle.ForeColor = SystemColors.ControlText
                    DataCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    DataCellStyle.Border.Color = SystemColors.Control
                End If

                ' J tracks the tallest data-area font height. It starts at the DataStyle height
                ' and can only grow through the per-measure extreme styles below.
                J = DataCellStyle.Font.Height

                ' The extreme styles are keyed by measure caption plus "_MAXIMUM" or "_MINIMUM",
                ' so two measures with the same caption share one style. Captions with no such
                ' style are skipped and leave J unchanged.
                If IsExceptionDefined Then
                    ' This inner Try stops a failure in the measure loop from reaching the outer
                    ' catch. The rest of the method then still runs, with J set back to the
                    ' DataStyle height.
                    Try
                        ' With no measures the loop makes no passes and J stays at the DataStyle
                        ' height. For example, DataStyle 15 and one measure whose maximum style is
                        ' 18 and whose minimum style is 16 give J = 18.
                        For I = 0 To QueryMeasures.Count - 1

                            ' The Nothing test and the height test are nested rather than joined
                            ' with And. VB's And evaluates both sides, so joining them would read
                            ' Font on a missing style. Each name is looked up up to three times.
                            If Not MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MAXIMUM") Is _
                               Nothing Then
                                If MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MAXIMUM").Font.Height > J Then
                                    J = MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MAXIMUM").Font.Height
                                End If
                            End If


                            If Not MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MINIMUM") Is _
                               Nothing Then
                                If MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MINIMUM").Font.Height > J Then
                                    J = MyGridControl.Styles(QueryMeasures(I).MeasureCaption & "_MINIMUM").Font.Height
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ' A failure part way through the loop discards any taller height already
                        ' found, not only the height of the failing measure.
                        J = DataCellStyle.Font.Height
                    End Try
                End If

                ' MyGrid is set only here, so an exception raised while loading the styles above
                ' reaches the catch before MyGrid is assigned.
                MyGrid = MyGridControl
                ' If DisplayMode matches neither group, no header or data row is resized here. Row
                ' height is always a font height plus 2 pixels of padding; for example, a 15-pixel
                ' font gives a 17-pixel row.
                Select Case DisplayMode
                    ' In this branch the header sizing reads TableRowHeaderStyle and
                    ' TableColumnHeaderStyle, because the TableExtra styles are not loaded until
                    ' the ResultsMode Select.
                    Case DisplayModeEnum.ClassicModeWithLongCaption, DisplayModeEnum.ClassicModeWithOutCaption
                        ' A row is resized only when its style font is taller than the grid font,
                        ' so rows are never shrunk below what the grid font already gives them.
                        If MyGrid.Font.Height < RowHeaderCellStyle.Font.Height And FixedRowCount > 0 Then
                            ' Rows 0 to FixedRowCount - 1 are the fixed header rows. With a grid
                            ' font of 13 and a row header font of 15, each gets height 17. With a
                            ' row header font of 13 or less, they keep their current height.
                            For I = 0 To FixedRowCount - 1
                                MyGrid.Rows(I).Height = RowHeaderCellStyle.Font.Height + 2
                            Next
                        End If
                        ' In the classic modes this step needs more than one fixed column; the
                        ' modern modes need only one. Otherwise the two branches are the same.
                        If MyGrid.Font.Height < ColHeaderCellStyle.Font.Height And FixedColumnCount > 1 And _
                            RowCount > 0 Then
                            ' The range runs to the last grid row, so it also covers any sum rows
                            ' at the bottom. The sum sizing after the ResultsMode Select can set
                            ' those rows again.
                            For I = FixedRowCount To MyGrid.Rows.Count - 1
                                MyGrid.Rows(I).Height = ColHeaderCellStyle.Font.Height + 2
                            Next
                        End If
                        ' This runs after the step above over the same rows, so when both
                        ' conditions hold, J + 2 is the height that remains. J must be taller than
                        ' the row header font as well as the grid font.
                        If MyGrid.Font.Height < J And J > RowHeaderCellStyle.Font.Height And ColumnCount > 0 And RowCount > 0 Then
                            ' Worked through: grid font 12, column header 14, J 16 and row header
                            ' 13 set the data rows first to 16 and then to 18. With J 14 and a row
                            ' header of 15, this step is skipped and the rows stay at 16.
                            For I = FixedRowCount To MyGrid.Rows.Count - 1
                                MyGrid.Rows(I).Height = J + 2
                            Next
                        End If
                    ' The modern modes run the same three steps in the same order as the classic
                    ' branch and produce the same heights.
                    Case DisplayModeEnum.ModernMode1, DisplayModeEnum.ModernMode2, DisplayModeEnum.ModernMode3
                        If MyGrid.Font.Height < RowHeaderCellStyle.Font.Height And FixedRowCount > 0 Then
                            For I = 0 To FixedRowCount - 1
                                MyGrid.Rows(I).Height = RowHeaderCellStyle.Font.Height + 2
                            Next
                        End If
                        If MyGrid.Font.Height < ColHeaderCellStyle.Font.Height And FixedColumnCount > 0 And _
                            RowCount > 0 Then
                            ' As in the classic branch, this covers every row from FixedRowCount
                            ' to the end, sum rows included.
                            For I = FixedRowCount To MyGrid.Rows.Count - 1
                                MyGrid.Rows(I).Height = ColHeaderCellStyle.Font.Height + 2
                            Next
                        End If
                        If MyGrid.Font.Height < J And J > RowHeaderCellStyle.Font.Height And ColumnCount > 0 And RowCount > 0 Then
                            ' RowCount and ColumnCount only gate this step. The loop bounds come
                            ' from the grid's own Rows.Count, so which rows are touched does not
                            ' depend on RowCount's value.
                            For I = FixedRowCount To MyGrid.Rows.Count - 1
                                MyGrid.Rows(I).Height = J + 2
                            Next
                        End If
                End Select
                ' Each results mode chooses its own styles for the bottom sum row, the right sum
                ' column and their corner. All modes share the two "TableExtra" header styles,
                ' which are defined the same way in every branch, so it does not matter which mode
                ' creates them first. From here on, ColHeaderCellStyle and RowHeaderCellStyle
                ' refer to the "TableExtra" styles, not the table header styles loaded above, and
                ' the sum sizing below compares against those.
                Select Case ResultsMode
                    ' In each branch that falls through, the three sum styles are bold copies of
                    ' the grid font created on first use. Their heights, together with the
                    ' TableExtra header styles, drive the sum sizing after this Select.
                    Case GridResultsModeEnum.ResultsTotals
                        ' Style names differ per results mode. Switching ResultsMode between calls
                        ' therefore adds a new set of names, and the earlier set stays in the grid
                        ' untouched by this method.
                        RowCellStyleIsOK = Not MyGridControl.Styles("QueryAverageBottomStyle") Is Nothing
                        If RowCellStyleIsOK Then
                            RowCellStyle = MyGridControl.Styles("QueryAverageBottomStyle")
                        Else
                            RowCellStyle = MyGridControl.Styles.Add("QueryAverageBottomStyle")
                            RowCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowCellStyle.BackColor = System.Drawing.Color.Yellow
                            RowCellStyle.ForeColor = System.Drawing.Color.Black
                            RowCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightCellStyleIsOK = Not MyGridControl.Styles("QueryAverageRightStyle") Is Nothing
                        If RowRightCellStyleIsOK Then
                            RowRightCellStyle = MyGridControl.Styles("QueryAverageRightStyle")
                        Else
                            RowRightCellStyle = MyGridControl.Styles.Add("QueryAverageRightStyle")
                            ' The right column and corner styles share SteelBlue with white text.
                            ' Only the bottom row style is yellow with black text.
                            RowRightCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightBottomCellStyleIsOK = Not MyGridControl.Styles("QueryAverageRightBottomStyle") Is Nothing
                        If RowRightBottomCellStyleIsOK Then
                            RowRightBottomCellStyle = MyGridControl.Styles("QueryAverageRightBottomStyle")
                        Else
                            RowRightBottomCellStyle = MyGridControl.Styles.Add("QueryAverageRightBottomStyle")
                            RowRightBottomCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightBottomCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightBottomCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightBottomCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        ' TableExtraColumnHeaderStyle is the only style in this method that turns
                        ' on word wrapping and turns off trimming, and it gets those settings only
                        ' when it is created in this call.
                        ColHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraColumnHeaderStyle") Is Nothing
                        If ColHeaderCellStyleIsOK Then
                            ColHeaderCellStyle = MyGridControl.Styles("TableExtraColumnHeaderStyle")
                        Else
                            ColHeaderCellStyle = MyGridControl.Styles.Add("TableExtraColumnHeaderStyle")
                            ColHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            ColHeaderCellStyle.BackColor = SystemColors.ControlLight
                            ColHeaderCellStyle.ForeColor = SystemColors.ControlText
                            ColHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            ' Trimming None with WordWrap on lets long header text break over
                            ' lines instead of being cut short. A row height set below from this
                            ' style's font is still one font height plus 2.
                            ColHeaderCellStyle.Trimming = StringTrimming.None
                            ColHeaderCellStyle.WordWrap = True
                        End If
                        ' TableExtraRowHeaderStyle has the same look as TableRowHeaderStyle but is
                        ' a separate name, so a change to one leaves the other as it is. It is the
                        ' header font the sum rows are sized against.
                        RowHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraRowHeaderStyle") Is Nothing
                        If RowHeaderCellStyleIsOK Then
                            RowHeaderCellStyle = MyGridControl.Styles("TableExtraRowHeaderStyle")
                        Else
                            RowHeaderCellStyle = MyGridControl.Styles.Add("TableExtraRowHeaderStyle")
                            RowHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            RowHeaderCellStyle.BackColor = SystemColors.ControlLight
                            RowHeaderCellStyle.ForeColor = SystemColors.ControlText
                            RowHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                        End If
                    ' Apart from the style names, this branch sets the same fonts, colours and
                    ' alignment as the totals branch.
                    Case GridResultsModeEnum.ResultsDifferences
                        RowCellStyleIsOK = Not MyGridControl.Styles("QueryDifferenceBottomStyle") Is Nothing
                        If RowCellStyleIsOK Then
                            RowCellStyle = MyGridControl.Styles("QueryDifferenceBottomStyle")
                        Else
                            RowCellStyle = MyGridControl.Styles.Add("QueryDifferenceBottomStyle")
                            RowCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowCellStyle.BackColor = System.Drawing.Color.Yellow
                            RowCellStyle.ForeColor = System.Drawing.Color.Black
                            RowCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightCellStyleIsOK = Not MyGridControl.Styles("QueryDifferenceRightStyle") Is Nothing
                        If RowRightCellStyleIsOK Then
                            RowRightCellStyle = MyGridControl.Styles("QueryDifferenceRightStyle")
                        Else
                            RowRightCellStyle = MyGridControl.Styles.Add("QueryDifferenceRightStyle")
                            RowRightCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightBottomCellStyleIsOK = Not MyGridControl.Styles("QueryDifferenceRightBottomStyle") Is Nothing
                        If RowRightBottomCellStyleIsOK Then
                            RowRightBottomCellStyle = MyGridControl.Styles("QueryDifferenceRightBottomStyle")
                        Else
                            RowRightBottomCellStyle = MyGridControl.Styles.Add("QueryDifferenceRightBottomStyle")
                            RowRightBottomCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightBottomCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightBottomCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightBottomCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        ColHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraColumnHeaderStyle") Is Nothing
                        If ColHeaderCellStyleIsOK Then
                            ColHeaderCellStyle = MyGridControl.Styles("TableExtraColumnHeaderStyle")
                        Else
                            ColHeaderCellStyle = MyGridControl.Styles.Add("TableExtraColumnHeaderStyle")
                            ColHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            ColHeaderCellStyle.BackColor = SystemColors.ControlLight
                            ColHeaderCellStyle.ForeColor = SystemColors.ControlText
                            ColHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            ColHeaderCellStyle.Trimming = StringTrimming.None
                            ColHeaderCellStyle.WordWrap = True
                        End If
                        RowHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraRowHeaderStyle") Is Nothing
                        If RowHeaderCellStyleIsOK Then
                            RowHeaderCellStyle = MyGridControl.Styles("TableExtraRowHeaderStyle")
                        Else
                            RowHeaderCellStyle = MyGridControl.Styles.Add("TableExtraRowHeaderStyle")
                            RowHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            RowHeaderCellStyle.BackColor = SystemColors.ControlLight
                            RowHeaderCellStyle.ForeColor = SystemColors.ControlText
                            RowHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                        End If
                    Case GridResultsModeEnum.ResultsMaxMin
                        ' In this mode RowCellStyle holds the maximum style and RowRightCellStyle
                        ' holds the minimum style. No corner style is loaded, because this branch
                        ' returns before the sum sizing.
                        RowCellStyleIsOK = Not MyGridControl.Styles("QueryMaxStyle") Is Nothing
                        ' QueryMaxStyle is red with white text and QueryMinStyle is blue with
                        ' white text. Both are bold copies of the grid font and separate from the
                        ' per-measure _MAXIMUM and _MINIMUM styles read into J.
                        If RowCellStyleIsOK Then
                            RowCellStyle = MyGridControl.Styles("QueryMaxStyle")
                        Else
                            RowCellStyle = MyGridControl.Styles.Add("QueryMaxStyle")
                            RowCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowCellStyle.BackColor = System.Drawing.Color.Red
                            RowCellStyle.ForeColor = System.Drawing.Color.White
                            RowCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightCellStyleIsOK = Not MyGridControl.Styles("QueryMinStyle") Is Nothing
                        If RowRightCellStyleIsOK Then
                            RowRightCellStyle = MyGridControl.Styles("QueryMinStyle")
                        Else
                            RowRightCellStyle = MyGridControl.Styles.Add("QueryMinStyle")
                            RowRightCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightCellStyle.BackColor = System.Drawing.Color.Blue
                            RowRightCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        ' Data rows are sized to the taller of the maximum and minimum fonts, but
                        ' only when that font is taller than both J and the grid font. The equal
                        ' branch gives the same result as the first branch. For example, with J =
                        ' 15, a maximum of 17 and a minimum of 16, rows become 19.
                        If RowCellStyle.Font.Height > RowRightCellStyle.Font.Height Then
                            ' With grid font 12, J 15, maximum 14 and minimum 13, the maximum is
                            ' the taller of the two but not taller than J. The rows then keep
                            ' whatever height the display-mode step gave them.
                            If MyGrid.Font.Height < RowCellStyle.Font.Height And RowCellStyle.Font.Height > J And ColumnCount > 0 And RowCount > 0 Then
                                For I = FixedRowCount To MyGrid.Rows.Count - 1
                                    MyGrid.Rows(I).Height = RowCellStyle.Font.Height + 2
                                Next
                            End If
                        ElseIf RowCellStyle.Font.Height < RowRightCellStyle.Font.Height Then
                            ' Reached when the minimum font is the taller one. For example,
                            ' maximum 14, minimum 18, J 15 and grid 12 give rows of 20.
                            If MyGrid.Font.Height < RowRightCellStyle.Font.Height And RowRightCellStyle.Font.Height > J And ColumnCount > 0 And RowCount > 0 Then
                                For I = FixedRowCount To MyGrid.Rows.Count - 1
                                    MyGrid.Rows(I).Height = RowRightCellStyle.Font.Height + 2
                                Next
                            End If
                        ElseIf RowCellStyle.Font.Height = RowRightCellStyle.Font.Height Then
                            If MyGrid.Font.Height < RowCellStyle.Font.Height And RowCellStyle.Font.Height > J And ColumnCount > 0 And RowCount > 0 Then
                                For I = FixedRowCount To MyGrid.Rows.Count - 1
                                    MyGrid.Rows(I).Height = RowCellStyle.Font.Height + 2
                                Next
                            End If
                        End If
                        ' This mode sizes columns one at a time and returns here. It skips the
                        ' sum-row and sum-column sizing and the final AutoSizeCols and
                        ' AutoSizeRows.
                        For I = 0 To MyGrid.Cols.Count - 1
                            ' AutoSizeCol is called for every column, fixed columns included,
                            ' because the loop starts at 0.
                            MyGrid.AutoSizeCol(I)
                        Next

                        MyGridControl.Redraw = True
                        Exit Sub

                    ' This branch has the same look as the totals branch; only the style names
                    ' change.
                    Case GridResultsModeEnum.ResultsPercentages
                        RowCellStyleIsOK = Not MyGridControl.Styles("QueryPercentInSeriesBottomStyle") Is Nothing
                        If RowCellStyleIsOK Then
                            RowCellStyle = MyGridControl.Styles("QueryPercentInSeriesBottomStyle")
                        Else
                            RowCellStyle = MyGridControl.Styles.Add("QueryPercentInSeriesBottomStyle")
                            RowCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowCellStyle.BackColor = System.Drawing.Color.Yellow
                            RowCellStyle.ForeColor = System.Drawing.Color.Black
                            RowCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightCellStyleIsOK = Not MyGridControl.Styles("QueryPercentInSeriesRightStyle") Is Nothing
                        If RowRightCellStyleIsOK Then
                            RowRightCellStyle = MyGridControl.Styles("QueryPercentInSeriesRightStyle")
                        Else
                            RowRightCellStyle = MyGridControl.Styles.Add("QueryPercentInSeriesRightStyle")
                            RowRightCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightBottomCellStyleIsOK = Not MyGridControl.Styles("QueryPercentInSeriesRightBottomStyle") Is Nothing
                        If RowRightBottomCellStyleIsOK Then
                            RowRightBottomCellStyle = MyGridControl.Styles("QueryPercentInSeriesRightBottomStyle")
                        Else
                            RowRightBottomCellStyle = MyGridControl.Styles.Add("QueryPercentInSeriesRightBottomStyle")
                            RowRightBottomCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightBottomCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightBottomCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightBottomCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        ColHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraColumnHeaderStyle") Is Nothing
                        If ColHeaderCellStyleIsOK Then
                            ColHeaderCellStyle = MyGridControl.Styles("TableExtraColumnHeaderStyle")
                        Else
                            ColHeaderCellStyle = MyGridControl.Styles.Add("TableExtraColumnHeaderStyle")
                            ColHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            ColHeaderCellStyle.BackColor = SystemColors.ControlLight
                            ColHeaderCellStyle.ForeColor = SystemColors.ControlText
                            ColHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            ColHeaderCellStyle.Trimming = StringTrimming.None
                            ColHeaderCellStyle.WordWrap = True
                        End If
                        RowHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraRowHeaderStyle") Is Nothing
                        If RowHeaderCellStyleIsOK Then
                            RowHeaderCellStyle = MyGridControl.Styles("TableExtraRowHeaderStyle")
                        Else
                            RowHeaderCellStyle = MyGridControl.Styles.Add("TableExtraRowHeaderStyle")
                            RowHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            RowHeaderCellStyle.BackColor = SystemColors.ControlLight
                            RowHeaderCellStyle.ForeColor = SystemColors.ControlText
                            RowHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                        End If
                    ' This branch also follows the totals branch's look under its own style names.
                    Case GridResultsModeEnum.ResultsPercentagesInSetOnly
                        RowCellStyleIsOK = Not MyGridControl.Styles("QueryPercentInSetBottomStyle") Is Nothing
                        If RowCellStyleIsOK Then
                            RowCellStyle = MyGridControl.Styles("QueryPercentInSetBottomStyle")
                        Else
                            RowCellStyle = MyGridControl.Styles.Add("QueryPercentInSetBottomStyle")
                            RowCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowCellStyle.BackColor = System.Drawing.Color.Yellow
                            RowCellStyle.ForeColor = System.Drawing.Color.Black
                            RowCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightCellStyleIsOK = Not MyGridControl.Styles("QueryPercentInSetRightStyle") Is Nothing
                        If RowRightCellStyleIsOK Then
                            RowRightCellStyle = MyGridControl.Styles("QueryPercentInSetRightStyle")
                        Else
                            RowRightCellStyle = MyGridControl.Styles.Add("QueryPercentInSetRightStyle")
                            RowRightCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightBottomCellStyleIsOK = Not MyGridControl.Styles("QueryPercentInSetRightBottomStyle") Is Nothing
                        If RowRightBottomCellStyleIsOK Then
                            RowRightBottomCellStyle = MyGridControl.Styles("QueryPercentInSetRightBottomStyle")
                        Else
                            RowRightBottomCellStyle = MyGridControl.Styles.Add("QueryPercentInSetRightBottomStyle")
                            RowRightBottomCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightBottomCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightBottomCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightBottomCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        ColHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraColumnHeaderStyle") Is Nothing
                        If ColHeaderCellStyleIsOK Then
                            ColHeaderCellStyle = MyGridControl.Styles("TableExtraColumnHeaderStyle")
                        Else
                            ColHeaderCellStyle = MyGridControl.Styles.Add("TableExtraColumnHeaderStyle")
                            ColHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            ColHeaderCellStyle.BackColor = SystemColors.ControlLight
                            ColHeaderCellStyle.ForeColor = SystemColors.ControlText
                            ColHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            ColHeaderCellStyle.Trimming = StringTrimming.None
                            ColHeaderCellStyle.WordWrap = True
                        End If
                        RowHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraRowHeaderStyle") Is Nothing
                        If RowHeaderCellStyleIsOK Then
                            RowHeaderCellStyle = MyGridControl.Styles("TableExtraRowHeaderStyle")
                        Else
                            RowHeaderCellStyle = MyGridControl.Styles.Add("TableExtraRowHeaderStyle")
                            RowHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            RowHeaderCellStyle.BackColor = SystemColors.ControlLight
                            RowHeaderCellStyle.ForeColor = SystemColors.ControlText
                            RowHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                        End If
                    ' This branch likewise differs from the totals branch only in its style names.
                    Case GridResultsModeEnum.ResultsRank
                        RowCellStyleIsOK = Not MyGridControl.Styles("QueryRankBottomStyle") Is Nothing
                        If RowCellStyleIsOK Then
                            RowCellStyle = MyGridControl.Styles("QueryRankBottomStyle")
                        Else
                            RowCellStyle = MyGridControl.Styles.Add("QueryRankBottomStyle")
                            RowCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowCellStyle.BackColor = System.Drawing.Color.Yellow
                            RowCellStyle.ForeColor = System.Drawing.Color.Black
                            RowCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightCellStyleIsOK = Not MyGridControl.Styles("QueryRankRightStyle") Is Nothing
                        If RowRightCellStyleIsOK Then
                            RowRightCellStyle = MyGridControl.Styles("QueryRankRightStyle")
                        Else
                            RowRightCellStyle = MyGridControl.Styles.Add("QueryRankRightStyle")
                            RowRightCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightBottomCellStyleIsOK = Not MyGridControl.Styles("QueryRankRightBottomStyle") Is Nothing
                        If RowRightBottomCellStyleIsOK Then
                            RowRightBottomCellStyle = MyGridControl.Styles("QueryRankRightBottomStyle")
                        Else
                            RowRightBottomCellStyle = MyGridControl.Styles.Add("QueryRankRightBottomStyle")
                            RowRightBottomCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightBottomCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightBottomCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightBottomCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        ColHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraColumnHeaderStyle") Is Nothing
                        If ColHeaderCellStyleIsOK Then
                            ColHeaderCellStyle = MyGridControl.Styles("TableExtraColumnHeaderStyle")
                        Else
                            ColHeaderCellStyle = MyGridControl.Styles.Add("TableExtraColumnHeaderStyle")
                            ColHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            ColHeaderCellStyle.BackColor = SystemColors.ControlLight
                            ColHeaderCellStyle.ForeColor = SystemColors.ControlText
                            ColHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            ColHeaderCellStyle.Trimming = StringTrimming.None
                            ColHeaderCellStyle.WordWrap = True
                        End If
                        RowHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraRowHeaderStyle") Is Nothing
                        If RowHeaderCellStyleIsOK Then
                            RowHeaderCellStyle = MyGridControl.Styles("TableExtraRowHeaderStyle")
                        Else
                            RowHeaderCellStyle = MyGridControl.Styles.Add("TableExtraRowHeaderStyle")
                            RowHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            RowHeaderCellStyle.BackColor = SystemColors.ControlLight
                            RowHeaderCellStyle.ForeColor = SystemColors.ControlText
                            RowHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                        End If
                    ' Three results modes share this branch and therefore share one set of sum
                    ' styles, so a change made to QuerySumsBottomStyle shows in all three.
                    Case GridResultsModeEnum.ResultsSumsBottomOnly, GridResultsModeEnum.ResultsSubTotalsBottomOnly, GridResultsModeEnum.ResultsLeafsBottomOnly
                        RowCellStyleIsOK = Not MyGridControl.Styles("QuerySumsBottomStyle") Is Nothing
                        If RowCellStyleIsOK Then
                            RowCellStyle = MyGridControl.Styles("QuerySumsBottomStyle")
                        Else
                            RowCellStyle = MyGridControl.Styles.Add("QuerySumsBottomStyle")
                            RowCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowCellStyle.BackColor = System.Drawing.Color.Yellow
                            RowCellStyle.ForeColor = System.Drawing.Color.Black
                            RowCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightCellStyleIsOK = Not MyGridControl.Styles("QuerySumsRightStyle") Is Nothing
                        If RowRightCellStyleIsOK Then
                            RowRightCellStyle = MyGridControl.Styles("QuerySumsRightStyle")
                        Else
                            RowRightCellStyle = MyGridControl.Styles.Add("QuerySumsRightStyle")
                            RowRightCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        RowRightBottomCellStyleIsOK = Not MyGridControl.Styles("QuerySumsRightBottomStyle") Is Nothing
                        If RowRightBottomCellStyleIsOK Then
                            RowRightBottomCellStyle = MyGridControl.Styles("QuerySumsRightBottomStyle")
                        Else
                            RowRightBottomCellStyle = MyGridControl.Styles.Add("QuerySumsRightBottomStyle")
                            RowRightBottomCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                            RowRightBottomCellStyle.BackColor = System.Drawing.Color.SteelBlue
                            RowRightBottomCellStyle.ForeColor = System.Drawing.Color.White
                            RowRightBottomCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If
                        ColHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraColumnHeaderStyle") Is Nothing
                        If ColHeaderCellStyleIsOK Then
                            ColHeaderCellStyle = MyGridControl.Styles("TableExtraColumnHeaderStyle")
                        Else
                            ColHeaderCellStyle = MyGridControl.Styles.Add("TableExtraColumnHeaderStyle")
                            ColHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            ColHeaderCellStyle.BackColor = SystemColors.ControlLight
                            ColHeaderCellStyle.ForeColor = SystemColors.ControlText
                            ColHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            ColHeaderCellStyle.Trimming = StringTrimming.None
                            ColHeaderCellStyle.WordWrap = True
                        End If
                        RowHeaderCellStyleIsOK = Not MyGridControl.Styles("TableExtraRowHeaderStyle") Is Nothing
                        If RowHeaderCellStyleIsOK Then
                            RowHeaderCellStyle = MyGridControl.Styles("TableExtraRowHeaderStyle")
                        Else
                            RowHeaderCellStyle = MyGridControl.Styles.Add("TableExtraRowHeaderStyle")
                            RowHeaderCellStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                            RowHeaderCellStyle.BackColor = SystemColors.ControlLight
                            RowHeaderCellStyle.ForeColor = SystemColors.ControlText
                            RowHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                        End If

                    ' Select Case takes the first case that matches. This case is reached only
                    ' when ResultsMode equals one of these values and matched none of the cases
                    ' above.
                    Case DisplayModeEnum.ClassicModeWithLongCaption, DisplayModeEnum.ClassicModeWithOutCaption
                        ' Rows that hold indicators are raised to at least 36 pixels, and taller
                        ' rows are left alone. The range stops before the last mvarSumRowCount
                        ' rows, so sum rows keep their own height.
                        If IsKPIdefined Then
                            ' The upper bound is Rows.Count - 1 - mvarSumRowCount. With 20 grid
                            ' rows, FixedRowCount 2 and 3 sum rows, rows 2 to 16 are checked.
                            For I = FixedRowCount To MyGrid.Rows.Count - 1 - mvarSumRowCount
                                If MyGrid.Rows(I).Height < 36 Then
                                    MyGrid.Rows(I).Height = 36
                                End If
                            Next
                        End If
                        ' This branch returns after the indicator sizing and skips the sum sizing
                        ' and autosizing below.
                        MyGridControl.Redraw = True
                        Exit Sub

                End Select

                ' A results mode with no branch above leaves the sum styles as Nothing. These
                ' checks then make the method return with only the header and data rows sized.
                If RowCellStyle Is Nothing Then
                    MyGridControl.Redraw = True
                    Exit Sub
                End If
                ' Every branch that falls through to this point sets all five styles. These checks
                ' therefore end the method only when ResultsMode matched no case.
                If RowRightCellStyle Is Nothing Then
                    MyGridControl.Redraw = True
                    Exit Sub
                End If
                If RowRightBottomCellStyle Is Nothing Then
                    MyGridControl.Redraw = True
                    Exit Sub
                End If
                If ColHeaderCellStyle Is Nothing Then
                    MyGridControl.Redraw = True
                    Exit Sub
                End If
                If RowHeaderCellStyle Is Nothing Then
                    MyGridControl.Redraw = True
                    Exit Sub
                End If


                ' Rows from mvarRowCount + mvarFixedRowCount to the end are treated as the sum
                ' rows. Each of the three steps below overwrites the previous one, and a later
                ' step runs only when its font is taller than the fonts already applied. The
                ' result is the tallest of the header, bottom and corner fonts plus 2. For
                ' example, with a grid font of 12, a header of 13, a bottom of 15 and a corner of
                ' 14, the rows go to 15, then to 17, and the corner step is skipped, leaving 17.
                If mvarSumRowCount > 0 Then

                    ' Sum rows start at mvarRowCount + mvarFixedRowCount, which comes from the
                    ' mvar fields rather than from the FixedRowCount and RowCount used above. If
                    ' that start is past the last row, the loop does nothing.
                    If MyGrid.Font.Height < RowHeaderCellStyle.Font.Height Then
                        For I = mvarRowCount + mvarFixedRowCount To MyGrid.Rows.Count - 1
                            MyGrid.Rows(I).Height = RowHeaderCellStyle.Font.Height + 2
                        Next
                    End If

                    ' The bottom style is compared with the TableExtra row header font, not with
                    ' the height already on the row. So with a header of 16, a bottom of 15 and a
                    ' corner no taller, the rows keep 18.
                    If MyGrid.Font.Height < RowCellStyle.Font.Height And RowCellStyle.Font.Height > RowHeaderCellStyle.Font.Height Then
                        For I = mvarRowCount + mvarFixedRowCount To MyGrid.Rows.Count - 1
                            MyGrid.Rows(I).Height = RowCellStyle.Font.Height + 2
                        Next
                    End If

                    ' The corner test is nested under the grid font test. A corner font no taller
                    ' than the grid font never changes these rows, whatever the other fonts are.
                    If MyGrid.Font.Height < RowRightBottomCellStyle.Font.Height Then
                        If RowRightBottomCellStyle.Font.Height > RowHeaderCellStyle.Font.Height And RowRightBottomCellStyle.Font.Height > RowCellStyle.Font.Height Then
                            For I = mvarRowCount + mvarFixedRowCount To MyGrid.Rows.Count - 1
                                MyGrid.Rows(I).Height = RowRightBottomCellStyle.Font.Height + 2
                            Next
                        End If
                    End If
                End If

                ' When there are sum columns, the fixed header rows take the extra column header
                ' height only if that font is taller than the grid font and also taller than
                ' TableRowHeaderStyle. If TableRowHeaderStyle is missing, the header rows are not
                ' touched.
                If mvarSumColumnCount > 0 Then
                    ' This step runs after the display-mode step on the same rows 0 to
                    ' FixedRowCount - 1, so it can replace the heights set there.
                    If MyGrid.Font.Height < ColHeaderCellStyle.Font.Height Then
                        ' TableRowHeaderStyle is looked up again by name because
                        ' RowHeaderCellStyle now points at the TableExtra style. The nested Ifs
                        ' keep Font from being read on a missing style, since And would evaluate
                        ' both sides.
                        If Not MyGridControl.Styles("TableRowHeaderStyle") Is Nothing Then
                            If MyGridControl.Styles("TableRowHeaderStyle").Font.Height < ColHeaderCellStyle.Font.Height Then
                                ' With grid 12, TableRowHeaderStyle 14 and an extra column header
                                ' of 16, the header rows become 18. With a TableRowHeaderStyle of
                                ' 16 they keep what the earlier steps set.
                                For I = 0 To FixedRowCount - 1
                                    MyGrid.Rows(I).Height = ColHeaderCellStyle.Font.Height + 2
                                Next
                            End If
                        End If
                    End If
                    ' Non-sum data rows take the right sum column font height when that font is
                    ' taller than the grid font and also taller than DataStyle. This can replace
                    ' the J-based height set earlier, because J is not compared here.
                    If MyGrid.Font.Height < RowRightCellStyle.Font.Height And RowCount > 0 Then
                        ' The nested Ifs keep Font from being read when no style named DataStyle
                        ' is found.
                        If Not MyGridControl.Styles("DataStyle") Is Nothing Then
                            If MyGridControl.Styles("DataStyle").Font.Height < RowRightCellStyle.Font.Height Then
                                ' Example: grid 12, DataStyle 13, right sum font 14, 20 rows, 2
                                ' fixed and 3 sum rows. Rows 2 to 16 get height 16, even if J + 2
                                ' had set them to 20 earlier.
                                For I = FixedRowCount To MyGrid.Rows.Count - 1 - mvarSumRowCount
                                    MyGrid.Rows(I).Height = RowRightCellStyle.Font.Height + 2
                                Next
                            End If
                        End If
                    End If
                End If
                ' On the full path Redraw is turned back on before the autosize calls, so those
                ' calls run with drawing enabled.
                MyGridControl.Redraw = True


                ' Clearing MyGrid drops only the local reference. MyGridControl still refers to
                ' the grid for the calls below.
                MyGrid = Nothing
                ' These autosize calls run only on this full path, after all the explicit heights
                ' above have been set.
                MyGridControl.AutoSizeCols()
                ' Only results modes that fall through the ResultsMode Select with all five styles
                ' set reach these two calls.
                MyGridControl.AutoSizeRows()
            Catch ex As Exception
                ' The exception is swallowed here. The caller returns normally with whatever
                ' styles and heights were applied before the failure, and with Redraw back on.
                MyGridControl.Redraw = True
            End Try
        End Sub

#End Region


    End Class
End Namespace
