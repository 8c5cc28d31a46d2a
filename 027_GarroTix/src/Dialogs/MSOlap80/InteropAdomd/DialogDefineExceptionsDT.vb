' Lets the user define exception rules for the numeric drill-through measures of a query measure
' collection: minimum and maximum thresholds with their back and fore colors, plus an
' exclude-empty-cells flag. The constructor lists those measures in a grid, one row each showing
' minimum, average, maximum and an Enabled check. It also copies each measure into a working array
' whose index is the grid row minus one. Row clicks run CheckValues, which enables the editing
' group boxes for checked rows and loads them from the working copy; the editors and pickers write
' only into that copy. Only OK validates the copies and pushes them into the caller's collection,
' and both OK and Cancel hide the form rather than close it.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Form used to define exceptions...
''' </summary>
''' <remarks>
''' </remarks>
Partial Public Class DialogDefineExceptionsDT
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Public constructors"

    ''' <summary>
    ''' Column indexes in the grid (0 based)
    ''' </summary>
    ''' <remarks></remarks>
    Private Const FIELD_NUMBER As Integer = 0
    ''' <summary>
    ''' Grid column indexes. Column 0 is the fixed row-number column, so data columns start at 1 and
    ''' the Enabled check box sits in the last of the six columns.
    ''' </summary>
    Private Const FIELD_DISPLAY As Integer = 1
    Private Const FIELD_MINIMUM As Integer = 2
    Private Const FIELD_AVERAGE As Integer = 3
    Private Const FIELD_MAXIMUM As Integer = 4
    Private Const FIELD_CHECKED As Integer = 5

#End Region

#Region "Question choice constructor"
    ''' <summary>
    ''' The Query Measures collection...
    ''' </summary>
    ''' <remarks></remarks>
    Private mvarQueryMeasures As QueryMeasures
    ''' <summary>
    ''' Temporary measures
    ''' </summary>
    ''' <remarks></remarks>
    Private mvarTempMeasures As QueryMeasure()

    ''' <summary>
    ''' Stays True for the whole constructor, so that CheckState changes raised while controls are
    ''' being filled are ignored by CheckBoxExcludeEmptyCells_CheckStateChanged. It is cleared only
    ''' after InitialiseControlState has run.
    ''' </summary>
    Private mvarFirstPass As Boolean = True

    ''' <summary>
    ''' The cell style...
    ''' </summary>
    ''' <remarks></remarks>
    Private mvarCellStyle As C1.Win.C1FlexGrid.CellStyle

    ''' <summary>
    ''' Grid that supplies the row count used as the divisor for the Average column.
    ''' </summary>
    Private GridSource As C1.Win.C1FlexGrid.C1FlexGrid

    Private mvarMouseRow As Integer
    Private mvarMouseCol As Integer

    ''' <summary>
    ''' Builds the whole dialog. Any exception from initialisation, header icons or grid filling is
    ''' caught here and reported with a single message box, after which the form is still finished
    ''' and colored.
    ''' </summary>
    Public Sub New(ByRef MyQueryMeasures As QueryMeasures, ByVal cellStyle As C1.Win.C1FlexGrid.CellStyle, ByVal C1Cols As C1.Win.C1FlexGrid.ColumnCollection, ByVal GridControlSource As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim MinValue As Double = 0
        Dim MinimumValueNull As Boolean = False
        Try

            ' Kept for the selected item's font and border color. These are shown in the Style
            ' boxes but never written back to a measure.
            Me.mvarCellStyle = cellStyle

            ' The caller's collection is kept by reference and is only modified in
            ' OnButtonOkClick. A Nothing argument becomes an empty collection, so the Count checks
            ' on OK never see Nothing.
            mvarQueryMeasures = MyQueryMeasures
            If mvarQueryMeasures Is Nothing Then mvarQueryMeasures = New QueryMeasures
            ' Must be set before InitialiseControlState, because the Average column divides by
            ' this grid's row count.
            GridSource = GridControlSource
            InitializeComponent()

            Me.Cursor = Cursors.WaitCursor


            Me.Cursor = Cursors.Default
            ' Sends key presses to the form first, so OnMeKeyDown can map Enter, Escape and F1
            ' even when a child control has focus.
            Me.KeyPreview = True

            ' Fills the grid and the working copies, then loads the first row's editors.
            ' PrepareHeaderIcons runs only if this does not throw.
            InitialiseControlState()
            PrepareHeaderIcons()

        Catch ex As Exception

            MessageBox.Show("Init Dialog Exceptions", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        '' Always the last one
        mvarFirstPass = False
        ' Runs outside the Try, after the first-pass flag is cleared.
        InitColors()

    End Sub

    ''' <summary>
    ''' Picks the ribbon visual style by the exact runtime type of the current ToolStrip renderer;
    ''' any other renderer gets Office2010Blue. The back color ends up white on every path,
    ''' including when the type checks throw.
    ''' </summary>
    Public Sub InitColors()
        Try
            Select Case True
                ' Select Case True runs the first Case whose comparison is True. The comparison
                ' uses Is on Type objects, so a renderer subclassed from one of these types does
                ' not match.
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver

                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue

            End Select

            ' Overrides any back color set in the cases above, so the form is white whatever style
            ' was chosen.
            Me.BackColor = Color.White

        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub


    ''' <summary>
    ''' Loads the header icon from the assembly's embedded resource into ImageList32 and shows it in
    ''' the top panel.
    ''' </summary>
    Private Sub PrepareHeaderIcons()
        'Set up the resource
        ImageList32.Images.Clear()
        ImageList32.ColorDepth = ColorDepth.Depth32Bit
        ' The image list format is set after Clear and before any image is added, so the icon is
        ' stored as 32x32 with 32-bit color.
        ImageList32.ImageSize = New Size(32, 32)
        ' Populate from resource 
        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ' The resource name must match the manifest name exactly. A failure here is caught by the
        ' constructor's Try.
        Dim myStream As IO.Stream = myAssembly.GetManifestResourceStream("TableExceptions32.ico")
        Dim ico As New Icon(myStream)
        ' Both the icon and the stream are disposed right after this call, so AddFromImage has to
        ' take what it needs from them before it returns.
        Call GarroTix.Common.AlphaImagelist.AddFromImage(ico, ImageList32)
        ico.Dispose()
        myStream.Dispose()

        ' Index 0 is used because the list was cleared above, so the first image can only come
        ' from the icon just added.
        PanelTop.Image = ImageList32.Images(0)
    End Sub

    '' Init Control state UI and controls
    Private Sub InitialiseControlState()

        ' Sets the localized captions, builds the grid styles and rows, fills mvarTempMeasures,
        ' and selects and loads row 1 when there is at least one row. A failure while setting
        ' captions is swallowed, and the labels then keep their designer text.
        Dim fixedStyle As CellStyle = Nothing
        Try
            '' Initialise labels

            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_DEFINE_EXCEPTIONS_CAPTION

            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_DEFINE_EXCEPTIONS_TITLE

            LabelAvailableMeasures.Text = My.Resources.CubePlayerLocalization.ELEMENT_AVAILABLE_MEASURES
            LabelMaxBackColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_BACKCOLOR
            LabelMaxBorderColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_BORDERCOLOR
            LabelMaxFont.Text = My.Resources.CubePlayerLocalization.ELEMENT_FONT
            LabelMaxForeColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_FORECOLOR
            LabelMaxPreview.Text = My.Resources.CubePlayerLocalization.ELEMENT_PREVIEW
            LabelMaxValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_VALUE

            LabelMinBackColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_BACKCOLOR
            LabelMinBorderColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_BORDERCOLOR
            LabelMinFont.Text = My.Resources.CubePlayerLocalization.ELEMENT_FONT
            LabelMinForeColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_FORECOLOR
            LabelMinPreview.Text = My.Resources.CubePlayerLocalization.ELEMENT_PREVIEW
            LabelMinValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_VALUE

            LabelSelectedMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_MEASURE

            LabelSelectMaximumBackColorHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            LabelSelectMaximumBorderColorHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            LabelSelectMaximumFontHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            LabelSelectMaximumForeColorHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT

            LabelSelectMinimumBackColorHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            LabelSelectMinimumBorderColorHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            LabelSelectMinimumFontHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            LabelSelectMinimumForeColorHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT

            GBMaxStyle.Text = My.Resources.CubePlayerLocalization.ELEMENT_STYLE
            GBMinStyle.Text = My.Resources.CubePlayerLocalization.ELEMENT_STYLE

            GroupBoxMaximum.Text = My.Resources.CubePlayerLocalization.ELEMENT_MAXIMUM
            GroupBoxMinimum.Text = My.Resources.CubePlayerLocalization.ELEMENT_MINIMUM

            CheckBoxExcludeEmptyCells.Text = My.Resources.CubePlayerLocalization.ELEMENT_EXCLUDE_EMPTY_CELLS

            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

        Catch ex As Exception
        End Try

        '' Initialise appereance of the grid

        fixedStyle = C1FlexSubstitutionList.Styles.Add("FixedRow")
        ' Each style gets a new regular-weight font made from the grid's own font, so bold or
        ' italic in the grid font does not carry over.
        fixedStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        fixedStyle.BackColor = Color.DarkBlue
        fixedStyle.ForeColor = Color.White
        fixedStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

        Dim fixedColStyle As CellStyle = C1FlexSubstitutionList.Styles.Add("FixedCol")
        fixedColStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        fixedColStyle.BackColor = Color.DarkBlue
        fixedColStyle.ForeColor = Color.White
        fixedColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

        ' Base style for the per-measure minimum and maximum cell styles made in ReturnCellStyle.
        Dim measureColumnStyle As CellStyle = C1FlexSubstitutionList.Styles.Add("MeasureCol")
        measureColumnStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        measureColumnStyle.BackColor = Color.White
        measureColumnStyle.ForeColor = Color.Black
        measureColumnStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

        Dim measureAvgColumnStyle As CellStyle = C1FlexSubstitutionList.Styles.Add("MeasureAvgCol")
        measureAvgColumnStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        measureAvgColumnStyle.BackColor = Color.LightYellow
        measureAvgColumnStyle.ForeColor = Color.Black
        measureAvgColumnStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

        Dim measureNumericColumnStyle As CellStyle = C1FlexSubstitutionList.Styles.Add("NumericCol")
        measureNumericColumnStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        measureColumnStyle.BackColor = Color.White
        measureColumnStyle.ForeColor = Color.Black
        ' With a Double data type and format "n", the numeric columns show grouped numbers with
        ' two decimals unless a per-cell style overrides the format.
        measureNumericColumnStyle.DataType = GetType(Double)
        measureNumericColumnStyle.Format = "n"
        measureNumericColumnStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter


        Dim measureBooleanColumnStyle As CellStyle = C1FlexSubstitutionList.Styles.Add("BooleanCol")
        measureBooleanColumnStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        measureBooleanColumnStyle.BackColor = Color.LightSteelBlue
        measureBooleanColumnStyle.ForeColor = Color.Black
        ' A Boolean data type makes the grid draw the Enabled column as check boxes. MouseUp
        ' toggles them with CType to Boolean.
        measureBooleanColumnStyle.DataType = System.Type.GetType("System.Boolean")
        measureBooleanColumnStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter


        With C1FlexSubstitutionList

            ' Painting is suspended while rows are rebuilt. Each exit path of this method turns it
            ' back on.
            .Redraw = False

            ' Standard initialisation
            .Rows.Count = 0
            ' The grid is reset to zero rows and columns and cleared first, so earlier content
            ' cannot remain.
            .Rows.Fixed = 0
            .Cols.Count = 0
            .Cols.Fixed = 0
            .Clear()
            ' Clear all previous styles
            .Styles.Clear()
            ' The styles created above are still held in local variables and are assigned to rows
            ' and columns directly below. Per-measure styles are added to the now-empty collection
            ' later by ReturnCellStyle.
            .Styles.EmptyArea.BackColor = Color.LightSteelBlue

            ' One fixed header row and one fixed number column. Data rows are appended one by one,
            ' so grid row r always maps to mvarTempMeasures(r - 1).
            .Rows.Count = 1
            .Cols.Count = 6
            .Rows.Fixed = 1
            .Cols.Fixed = 1
            .Cols(FIELD_NUMBER).Width = 30
            .Cols(FIELD_DISPLAY).Width = 130
            .Cols(FIELD_MINIMUM).Width = 120
            .Cols(FIELD_AVERAGE).Width = 120
            .Cols(FIELD_MAXIMUM).Width = 120
            .Cols(FIELD_CHECKED).Width = 50

            '' Apply styles to columns
            .Rows(0).Style = fixedStyle
            .Cols(FIELD_NUMBER).Style = fixedColStyle
            ' Gives the top-left corner cell the column style (left aligned) instead of the header
            ' row's centered style.
            .SetCellStyle(0, 0, fixedColStyle)
            .Cols(FIELD_DISPLAY).Style = measureColumnStyle
            .Cols(FIELD_MINIMUM).Style = measureNumericColumnStyle
            .Cols(FIELD_AVERAGE).Style = measureNumericColumnStyle
            .Cols(FIELD_MAXIMUM).Style = measureNumericColumnStyle
            .Cols(FIELD_CHECKED).Style = measureBooleanColumnStyle

            '' Fill grid with data
            .Item(0, FIELD_NUMBER) = "No"
            ' The header texts are literal English, unlike the localized labels above.
            .Item(0, FIELD_DISPLAY) = "Measure Caption"
            .Item(0, FIELD_MINIMUM) = "Minimum"
            .Item(0, FIELD_AVERAGE) = "Average"
            .Item(0, FIELD_MAXIMUM) = "Maximum"
            .Item(0, FIELD_CHECKED) = "Enabled"

            ' First pass over the collection only counts numeric drill-through measures, so the
            ' working array can be sized exactly before rows are added.
            If Not mvarQueryMeasures Is Nothing AndAlso mvarQueryMeasures.Count > 0 Then
                Dim Counter As Integer = 0
                For Each QueryMeasure As QueryMeasure In mvarQueryMeasures
                    If Not (QueryMeasure.IsNumericDrillThrough) Then
                        GoTo skip_measure_2
                    Else
                        Counter += 1
                    End If
skip_measure_2:
                Next
                ' With no numeric drill-through measures the method returns here. mvarTempMeasures
                ' stays Nothing, redraw is turned back on here, and the row selection below is not reached.
                If Counter = 0 Then .Redraw = True : Exit Sub
                ' Sized to Counter elements (0 to Counter - 1). The QueryMeasure property relies
                ' on this length equalling the data row count.
                ReDim mvarTempMeasures(Counter - 1)
                ' Assign to temp 
                For Each QueryMeasure As QueryMeasure In mvarQueryMeasures

                    If Not (QueryMeasure.IsNumericDrillThrough) Then
                        GoTo skip_last
                    Else

                        ' Rows.Count - 1 is the next free array index: it starts at 0 with only
                        ' the header row present and grows with the Rows.Count += 1 below. For
                        ' example, the third numeric measure goes to index 2 and grid row 3.
                        mvarTempMeasures((.Rows.Count - 1)) = New QueryMeasure
                        mvarTempMeasures((.Rows.Count - 1)).MeasureName = QueryMeasure.MeasureName
                        mvarTempMeasures((.Rows.Count - 1)).MeasureCaption = QueryMeasure.MeasureCaption
                        mvarTempMeasures((.Rows.Count - 1)).ExcludeEmptyCells = QueryMeasure.ExcludeEmptyCells
                        mvarTempMeasures((.Rows.Count - 1)).IsExceptionDefined = QueryMeasure.IsExceptionDefined
                        ' If a getter throws part way, the remaining fields of the copy keep their
                        ' defaults. A message is shown, but the row is still added.
                        Try
                            mvarTempMeasures((.Rows.Count - 1)).MaximumBackColor = QueryMeasure.MaximumBackColor
                            mvarTempMeasures((.Rows.Count - 1)).MaximumForeColor = QueryMeasure.MaximumForeColor
                            mvarTempMeasures((.Rows.Count - 1)).MaximumValue = QueryMeasure.MaximumValue
                            mvarTempMeasures((.Rows.Count - 1)).MinimumBackColor = QueryMeasure.MinimumBackColor
                            mvarTempMeasures((.Rows.Count - 1)).MinimumForeColor = QueryMeasure.MinimumForeColor
                            mvarTempMeasures((.Rows.Count - 1)).MinimumValue = QueryMeasure.MinimumValue
                            mvarTempMeasures((.Rows.Count - 1)).FormatString = QueryMeasure.FormatString
                        Catch ex As Exception
                            MessageBox.Show("SetColors Dialog Exception", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                        ' The row is added after the copy, so the index used above and the new row
                        ' number (Rows.Count - 1) refer to the same measure.
                        .Rows.Count += 1

                        '' Create Style
                        Dim styleMinimum As CellStyle = ReturnCellStyle(C1FlexSubstitutionList, QueryMeasure, (C1FlexSubstitutionList.Rows.Count - 1), FIELD_MINIMUM, measureColumnStyle)
                        ' Gets or creates per-measure styles named prefix plus MeasureName:
                        ' "My_Style_" on the measure column base for minimum and maximum, and
                        ' "MeasureAvgCol" on the yellow average base. Measures sharing a
                        ' MeasureName therefore share a style.
                        Dim styleAverage As CellStyle = ReturnCellStyle(C1FlexSubstitutionList, QueryMeasure, (C1FlexSubstitutionList.Rows.Count - 1), FIELD_MINIMUM, measureAvgColumnStyle, "MeasureAvgCol")

                        ' Replaces the measure's own FormatString that ReturnCellStyle just
                        ' applied, so the grid shows these numbers with two to four decimals.
                        If Not styleMinimum Is Nothing Then styleMinimum.Format = "#,##0.00##"
                        If Not styleMinimum Is Nothing Then styleAverage.Format = "#,##0.00##"

                        .Item((.Rows.Count - 1), FIELD_NUMBER) = (.Rows.Count - 1)
                        .Item((.Rows.Count - 1), FIELD_DISPLAY) = QueryMeasure.MeasureCaption
                        .Item((.Rows.Count - 1), FIELD_MINIMUM) = QueryMeasure.MeasureMinValue
                        ' The divisor is the source grid's row count minus two. For example, a
                        ' MeasureTotalSum of 250 with a source grid of 12 rows shows 250 / 10 =
                        ' 25.
                        .Item((.Rows.Count - 1), FIELD_AVERAGE) = QueryMeasure.MeasureTotalSum / (GridSource.Rows.Count - 1 - 1) ' There is additional
                        .Item((.Rows.Count - 1), FIELD_MAXIMUM) = QueryMeasure.MeasureMaxValue

                        .SetCellStyle((.Rows.Count - 1), FIELD_MINIMUM, styleMinimum)
                        .SetCellStyle((.Rows.Count - 1), FIELD_AVERAGE, styleAverage)
                        ' The maximum cell reuses the minimum style, so both share the same format
                        ' and colors.
                        .SetCellStyle((.Rows.Count - 1), FIELD_MAXIMUM, styleMinimum)

                        ' The Enabled cell starts from the measure's saved IsExceptionDefined.
                        ' CheckValues later copies it back into the working measure for the
                        ' selected row.
                        .Item((.Rows.Count - 1), FIELD_CHECKED) = QueryMeasure.IsExceptionDefined
                    End If
skip_last:
                Next

                ' Selects the first data row. This is reached only when at least one row was
                ' added, because an empty list exits earlier.
                .Row = 1
            End If

            .Refresh()
            .Redraw = True
        End With

        ' Loads the editors for row 1 after redraw is back on. With no data rows the Row property
        ' is not 1, so the group boxes keep their designer state.
        If C1FlexSubstitutionList.Row = 1 Then CheckValues()
    End Sub

    ''' <summary>
    ''' Returns the grid style named StyleStrig &amp; MeasureName, creating it from ThisBaseStyle
    ''' when the lookup gives Nothing, then sets its Format to the measure's FormatString. Any
    ''' exception is swallowed, and the result may then be Nothing or a style without the new
    ''' format.
    ''' </summary>
    Private Function ReturnCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, _
                                    ByVal ThisBaseStyle As CellStyle, Optional StyleStrig As String = "My_Style_") As CellStyle
        Dim ThisStyle As CellStyle = Nothing
        Try
            'Does the style already exist ?
            If Not ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName) Is Nothing Then
                ' Reusing an existing name means a second call for the same measure name changes
                ' the style already assigned to earlier cells.
                ThisStyle = ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName)
            Else
                ' Add it
                ThisStyle = ThisGrid.Styles.Add(StyleStrig & ThisQM.MeasureName, ThisBaseStyle)
            End If

            ' Callers may replace this format afterwards, as InitialiseControlState does.
            ThisStyle.Format = ThisQM.FormatString
        Catch ex As Exception

        End Try
        Return ThisStyle
    End Function


    ''' <summary>
    ''' Loads the Minimum and Maximum editors for the selected row. The local variable QueryMeasure
    ''' hides the property of the same name, so unqualified uses mean the matching measure from the
    ''' caller's collection, while Me.QueryMeasure is the working copy.
    ''' </summary>
    Private Sub InitialiseSelectedItem()
        Dim QueryMeasure As QueryMeasure

        ' Me.QueryMeasure is Nothing when no data row is selected, so the editors then keep their
        ' previous contents.
        If Not Me.QueryMeasure Is Nothing Then

            ' Should populate with properties from the list associated with the QUeryMeasures...
            ' retrieve measure from the List of query measures, because is it a reference type or value type...

            Try
                ' Finds the caller's measure with the same caption. It supplies the colors and the
                ' first editor values, while formats, caption and flags come from the working
                ' copy.
                For Each QueryMeasure In mvarQueryMeasures
                    If QueryMeasure.MeasureCaption = Me.QueryMeasure.MeasureCaption Then
                        Exit For
                    End If
                Next

                ' If null, do default...
                If QueryMeasure Is Nothing Then QueryMeasure = Me.QueryMeasure

                ' The font boxes always show the shared cell style's font; measures carry no font
                ' of their own.
                Me.TextBoxMinimumFontHeader.Font = mvarCellStyle.Font
                Me.TextBoxMinimumFontHeader.Text = Me.TextBoxMinimumFontHeader.Font.FontFamily.Name

                ' The colored text boxes act as swatches: their BackColor holds the chosen color,
                ' and UpdateButtonStatus reads it back from there.
                Me.TextBoxMinimumBackColorHeader.BackColor = QueryMeasure.MinimumBackColor
                Me.TextBoxMinimumForeColorHeader.BackColor = QueryMeasure.MinimumForeColor

                ' Should have set up its row
                Me.LabelPreviewMinimumHeader.Font = Me.TextBoxMinimumFontHeader.Font
                Me.LabelPreviewMinimumHeader.BackColor = Me.TextBoxMinimumBackColorHeader.BackColor
                Me.LabelPreviewMinimumHeader.ForeColor = Me.TextBoxMinimumForeColorHeader.BackColor
                Me.LabelPreviewMinimumHeader.Text = "12345"


                ' Should have set up its row
                Me.C1MinimumValue.BackColor = Me.TextBoxMinimumBackColorHeader.BackColor
                Me.C1MinimumValue.ForeColor = Me.TextBoxMinimumForeColorHeader.BackColor

                Me.C1MinimumValue.Value = QueryMeasure.MinimumValue
                ' "Currency" and "Standard" (any case) map to fixed .NET formats. Any other
                ' FormatString is used as the display format text unchanged.
                If Me.QueryMeasure.FormatString.ToUpper = "CURRENCY" Then
                    C1MinimumValue.DisplayFormat.CustomFormat = "c"
                ElseIf Me.QueryMeasure.FormatString.ToUpper = "STANDARD" Then
                    C1MinimumValue.DisplayFormat.CustomFormat = "#,##0.00"
                Else
                    CType(C1MinimumValue, C1.Win.C1Input.C1TextBox).DisplayFormat.CustomFormat = Me.QueryMeasure.FormatString
                End If

                ' Percent formats are recognised by a "%" anywhere or by an exact "p" or
                ' "percent". For example, "0.0%" matches the first test and gets an edit mask
                ' ending in %. Or evaluates all three tests, so a Nothing FormatString throws here
                ' and ends in the message box below.
                If Me.QueryMeasure.FormatString.Contains("%") Or Me.QueryMeasure.FormatString.ToLower() = "p" Or Me.QueryMeasure.FormatString.ToLower() = "percent" Then
                    C1MinimumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########%"
                    C1MinimumValue.DisplayFormat.NullText = "0"
                Else
                    C1MinimumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########"
                    C1MinimumValue.DisplayFormat.NullText = "0"
                End If

                ' The maximum side repeats the minimum setup above using the maximum colors and
                ' value.
                Me.TextBoxMaximumFontHeader.Font = mvarCellStyle.Font
                Me.TextBoxMaximumFontHeader.Text = Me.TextBoxMaximumFontHeader.Font.FontFamily.Name

                Me.TextBoxMaximumBackColorHeader.BackColor = QueryMeasure.MaximumBackColor
                Me.TextBoxMaximumForeColorHeader.BackColor = QueryMeasure.MaximumForeColor
                ' Only the maximum border swatch is set in this method; InitialiseSelectedItem_1
                ' sets both border swatches.
                Me.TextBoxMaximumBorderColorHeader.BackColor = mvarCellStyle.Border.Color

                ' Should have set up its row
                Me.LabelPreviewMaximumHeader.Font = Me.TextBoxMaximumFontHeader.Font
                Me.LabelPreviewMaximumHeader.BackColor = Me.TextBoxMaximumBackColorHeader.BackColor
                Me.LabelPreviewMaximumHeader.ForeColor = Me.TextBoxMaximumForeColorHeader.BackColor

                Me.LabelPreviewMaximumHeader.Text = "12345"


                ' Should have set up its row
                Me.C1MaximumValue.BackColor = Me.TextBoxMaximumBackColorHeader.BackColor
                Me.C1MaximumValue.ForeColor = Me.TextBoxMaximumForeColorHeader.BackColor

                Me.C1MaximumValue.Value = QueryMeasure.MaximumValue
                If Me.QueryMeasure.FormatString.ToUpper = "CURRENCY" Then
                    C1MaximumValue.DisplayFormat.CustomFormat = "c"
                ElseIf Me.QueryMeasure.FormatString.ToUpper = "STANDARD" Then
                    C1MaximumValue.DisplayFormat.CustomFormat = "#,##0.00"
                Else
                    CType(C1MaximumValue, C1.Win.C1Input.C1TextBox).DisplayFormat.CustomFormat = Me.QueryMeasure.FormatString
                End If
                '' RULES for drive editings and
                If Me.QueryMeasure.FormatString.Contains("%") Or Me.QueryMeasure.FormatString.ToLower() = "p" Or Me.QueryMeasure.FormatString.ToLower() = "percent" Then
                    C1MaximumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########%"
                    C1MaximumValue.DisplayFormat.NullText = "0"
                Else
                    C1MaximumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########"
                    C1MaximumValue.DisplayFormat.NullText = "0"
                End If

                ' The selected-measure label is prefixed with the localized text, with an empty
                ' string between them.
                Me.LabelSelectedMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_MEASURE & "" & Me.QueryMeasure.MeasureCaption
                ' These last assignments decide what the editors show: the working copy's
                ' thresholds, not the collection's.
                Me.C1MinimumValue.Value = Me.QueryMeasure.MinimumValue
                Me.C1MaximumValue.Value = Me.QueryMeasure.MaximumValue

                ' Setting Checked raises CheckStateChanged when the state changes. After the
                ' constructor that writes the same value back into the working copy.
                Me.CheckBoxExcludeEmptyCells.Checked = Me.QueryMeasure.ExcludeEmptyCells

            Catch
                ' Any failure while loading leaves the editors partly filled and shows a generic
                ' message.
                MessageBox.Show("Init Exception values", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the editors from the working copy only, since no local variable hides the property
    ''' here. The threshold values in the editors are left as they are. The color pickers call it
    ''' after a pick, so the swatches, previews and formats always reflect the copy.
    ''' </summary>
    Private Sub InitialiseSelectedItem_1()

        ' Does nothing when no data row is selected.
        If Not Me.QueryMeasure Is Nothing Then

            ' Should populate with properties from the list associated with the QUeryMeasures...
            ' retrieve measure from the List of query measures, because is it a reference type or value type...

            Try
                ' The font boxes go back to the cell style's font, so a font picked in the font
                ' dialog is shown only until the next color pick.
                Me.TextBoxMinimumFontHeader.Font = mvarCellStyle.Font
                Me.TextBoxMinimumFontHeader.Text = Me.TextBoxMinimumFontHeader.Font.FontFamily.Name

                ' Unqualified QueryMeasure is the property here, so these colors come from the
                ' working copy that UpdateButtonStatus has just written.
                Me.TextBoxMinimumBackColorHeader.BackColor = QueryMeasure.MinimumBackColor
                Me.TextBoxMinimumForeColorHeader.BackColor = QueryMeasure.MinimumForeColor
                ' Both border swatches show the shared cell style's border color. No border color
                ' is stored per measure.
                Me.TextBoxMinimumBorderColorHeader.BackColor = mvarCellStyle.Border.Color

                ' Should have set up its row
                Me.LabelPreviewMinimumHeader.Font = Me.TextBoxMinimumFontHeader.Font
                Me.LabelPreviewMinimumHeader.BackColor = Me.TextBoxMinimumBackColorHeader.BackColor
                Me.LabelPreviewMinimumHeader.ForeColor = Me.TextBoxMinimumForeColorHeader.BackColor
                Me.LabelPreviewMinimumHeader.Text = "12345"


                ' Should have set up its row
                Me.C1MinimumValue.BackColor = Me.TextBoxMinimumBackColorHeader.BackColor
                Me.C1MinimumValue.ForeColor = Me.TextBoxMinimumForeColorHeader.BackColor

                ' Unlike InitialiseSelectedItem, "Currency" and "Standard" are not mapped to fixed
                ' formats here, so the raw FormatString becomes the display format.
                CType(C1MinimumValue, C1.Win.C1Input.C1TextBox).DisplayFormat.CustomFormat = Me.QueryMeasure.FormatString
                If QueryMeasure.FormatString.Contains("%") Or QueryMeasure.FormatString.ToLower() = "p" Or QueryMeasure.FormatString.ToLower() = "percent" Then
                    C1MinimumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########%"
                    C1MinimumValue.DisplayFormat.NullText = "0"
                Else
                    C1MinimumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########"
                    C1MinimumValue.DisplayFormat.NullText = "0"
                End If

                Me.TextBoxMaximumFontHeader.Font = mvarCellStyle.Font
                Me.TextBoxMaximumFontHeader.Text = Me.TextBoxMaximumFontHeader.Font.FontFamily.Name

                Me.TextBoxMaximumBackColorHeader.BackColor = QueryMeasure.MaximumBackColor
                Me.TextBoxMaximumForeColorHeader.BackColor = QueryMeasure.MaximumForeColor
                Me.TextBoxMaximumBorderColorHeader.BackColor = mvarCellStyle.Border.Color

                ' Should have set up its row
                Me.LabelPreviewMaximumHeader.Font = Me.TextBoxMaximumFontHeader.Font
                Me.LabelPreviewMaximumHeader.BackColor = Me.TextBoxMaximumBackColorHeader.BackColor
                Me.LabelPreviewMaximumHeader.ForeColor = Me.TextBoxMaximumForeColorHeader.BackColor

                Me.LabelPreviewMaximumHeader.Text = "12345"


                ' Should have set up its row
                Me.C1MaximumValue.BackColor = Me.TextBoxMaximumBackColorHeader.BackColor
                Me.C1MaximumValue.ForeColor = Me.TextBoxMaximumForeColorHeader.BackColor

                CType(C1MaximumValue, C1.Win.C1Input.C1TextBox).DisplayFormat.CustomFormat = Me.QueryMeasure.FormatString
                '' RULES for drive editings and
                If QueryMeasure.FormatString.Contains("%") Or QueryMeasure.FormatString.ToLower() = "p" Or QueryMeasure.FormatString.ToLower() = "percent" Then
                    C1MaximumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########%"
                    C1MaximumValue.DisplayFormat.NullText = "0"
                Else
                    C1MaximumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########"
                    C1MaximumValue.DisplayFormat.NullText = "0"
                End If

                ' Same label text as in InitialiseSelectedItem, taken from the working copy's
                ' caption.
                Me.LabelSelectedMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_MEASURE & "" & QueryMeasure.MeasureCaption

                ' Assigning Checked can raise CheckStateChanged, which writes the same value back
                ' to the working copy.
                Me.CheckBoxExcludeEmptyCells.Checked = QueryMeasure.ExcludeEmptyCells

            Catch
                MessageBox.Show("Init Exception values", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Copies the swatch colors and fonts into both preview labels, then stores the preview back
    ''' and fore colors in the selected working copy. The swatches are the source of truth; fonts
    ''' are shown but not stored.
    ''' </summary>
    Private Sub UpdateButtonStatus()

        ' Should have set up its row
        Me.LabelPreviewMaximumHeader.Font = Me.TextBoxMaximumFontHeader.Font
        ' A swatch's BackColor is used for the preview's ForeColor as well, because each color,
        ' fore or back, is held as a swatch's BackColor.
        Me.LabelPreviewMaximumHeader.BackColor = Me.TextBoxMaximumBackColorHeader.BackColor
        Me.LabelPreviewMaximumHeader.ForeColor = Me.TextBoxMaximumForeColorHeader.BackColor
        Me.LabelPreviewMaximumHeader.Text = "12345"

        ' Should have set up its row
        Me.LabelPreviewMinimumHeader.Font = Me.TextBoxMinimumFontHeader.Font
        Me.LabelPreviewMinimumHeader.BackColor = Me.TextBoxMinimumBackColorHeader.BackColor
        Me.LabelPreviewMinimumHeader.ForeColor = Me.TextBoxMinimumForeColorHeader.BackColor
        Me.LabelPreviewMinimumHeader.Text = "12345"

        ' Without a selected row the previews still update, but no measure changes.
        If Not Me.QueryMeasure Is Nothing Then
            Me.QueryMeasure.MaximumBackColor = Me.LabelPreviewMaximumHeader.BackColor
            Me.QueryMeasure.MaximumForeColor = Me.LabelPreviewMaximumHeader.ForeColor
            Me.QueryMeasure.MinimumBackColor = Me.LabelPreviewMinimumHeader.BackColor
            Me.QueryMeasure.MinimumForeColor = Me.LabelPreviewMinimumHeader.ForeColor
        End If

    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Decides whether a value can be read as a number. Numeric types return True, and strings
    ''' return True when they convert to Double after one or more "%" signs are removed. A
    ''' conversion that throws gives False, as do all other types, since the function falls through
    ''' with its default result.
    ''' </summary>
    Private Function IsNumericVariant(ByVal VariantValue As Object) As Boolean
        Try
            Select Case VarType(VariantValue)

                ' IsNumeric on a Double that was just converted always succeeds, so for these
                ' types the result depends only on the conversion.
                Case Is = vbInteger, vbSingle, vbDouble, vbCurrency, vbDecimal, vbLong
                    Dim val As Double = CType(VariantValue, Double)
                    If IsNumeric(val) Then
                        Return True
                    End If

                ' String values are the only path used in this file, because the TextChanged
                ' handlers pass the editors' Text.
                Case Is = vbString
                    ' More custom treatment...

                    If VariantValue.ToString().Contains("%") Then
                        ' Example: "12.5%" becomes "12.5", converts to 0.125, and returns True.
                        ' "abc" throws in the conversion and returns False through the Catch.
                        VariantValue = Replace(VariantValue.ToString(), "%", "")

                        ' The division by 100 has no effect on the result, which depends only on
                        ' whether the conversion succeeds.
                        Dim val As Double = CType(VariantValue, Double) / 100.0
                        If IsNumeric(val) Then
                            Return True
                        End If

                    Else

                        Dim val As Double = CType(VariantValue, Double)
                        If IsNumeric(val) Then
                            Return True
                        End If

                    End If
                Case Else
            End Select

        Catch ex As Exception
            ' Catches the InvalidCastException raised for text that does not convert.
            IsNumericVariant = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Syncs the selected row with the editors. With no data row both group boxes are disabled.
    ''' Otherwise the row's Enabled cell is written into the working copy's IsExceptionDefined, the
    ''' group boxes follow that flag, and the editors are reloaded.
    ''' </summary>
    Private Sub CheckValues()

        Dim value As Boolean
        ' Row is 0 or less when the header row or nothing is selected.
        If Me.C1FlexSubstitutionList.Row <= 0 Then
            Me.LabelSelectedMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_MEASURE
            ' value has not been assigned on this path, so it is False and both group boxes are
            ' disabled.
            Me.GroupBoxMinimum.Enabled = value
            Me.GroupBoxMaximum.Enabled = value
            Exit Sub
        Else
            ' should have checked property...
            value = CType(C1FlexSubstitutionList.Item(C1FlexSubstitutionList.Row, FIELD_CHECKED), Boolean)
            ' The grid cell, not the working copy, is the source for IsExceptionDefined; this is
            ' how Enabled clicks reach the copy that OK validates.
            If Not QueryMeasure Is Nothing Then
                QueryMeasure.IsExceptionDefined = value
                Me.LabelSelectedMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_MEASURE & QueryMeasure.MeasureCaption
            End If

            ' Thresholds and colors can only be edited while the row's Enabled box is checked.
            Me.GroupBoxMinimum.Enabled = value
            Me.GroupBoxMaximum.Enabled = value
            ' Reloads the editors for the row even when they are disabled, so the values stay
            ' visible.
            InitialiseSelectedItem()
        End If


    End Sub

#End Region

#Region "Properties of a dialog"

    ''' <summary>
    ''' Maps the grid's current row to its working copy: row r gives mvarTempMeasures(r - 1), so for
    ''' example row 3 gives index 2. It returns Nothing for the header row or when the array length
    ''' differs from the data row count.
    ''' </summary>
    Private ReadOnly Property QueryMeasure() As QueryMeasure
        Get
            If Me.C1FlexSubstitutionList.Row <= 0 Then
                Return Nothing
            Else
                ' The length check keeps the index in range if rows and copies ever differ in
                ' number.
                If mvarTempMeasures.Length = C1FlexSubstitutionList.Rows.Count - 1 Then
                    Return mvarTempMeasures(C1FlexSubstitutionList.Row - 1)
                Else
                    Return Nothing

                End If
            End If
        End Get
    End Property

#End Region

#Region "Default events for a dialog"

    ''' <summary>
    ''' Hides the form rather than disposing it, so the owner can still read the dialog result flag.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Edits made so far live only in mvarTempMeasures, so cancelling leaves the caller's
        ' collection as it was.
        MyBase.mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Opens the help topic in Croatian only for the exact culture name "hr-HR". Every other case,
    ''' including a Nothing culture and the invariant culture's empty name, falls through to
    ''' English. Errors from the help call are swallowed.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            If My.Resources.CubePlayerLocalization.Culture Is Nothing = False Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString

                    Case "hr-HR"
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.DEFINE_EXCEPTIONS, LanguageEnum.HR)
                        Exit Sub

                    Case ""
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.DEFINE_EXCEPTIONS, LanguageEnum.EN)
                        Exit Sub
                End Select
            End If
            HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.DEFINE_EXCEPTIONS, LanguageEnum.EN)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Accepts the dialog in three steps. First it rejects any enabled copy whose maximum is below
    ''' its minimum. Then it clears IsExceptionDefined and sets ExcludeEmptyCells on every measure
    ''' in the caller's collection. Finally it copies values back from the enabled copies only.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        '' Check if the highest value is not smaller then the minimum...

        '' RULE FOR NOW: NO EXCEPTION DEFINEED MEANS EXCEPTIONS ARE RESETED

        If mvarTempMeasures IsNot Nothing AndAlso mvarTempMeasures.Length > 0 Then


            Dim Counter As Integer
            ' Only copies flagged by IsExceptionDefined are checked, so disabled rows may hold any
            ' values.
            For Counter = mvarTempMeasures.GetLowerBound(0) To mvarTempMeasures.GetUpperBound(0)

                If mvarTempMeasures(Counter).IsExceptionDefined Then
                    ' The comparison is strict, so equal bounds pass. For example, minimum 100
                    ' with maximum 50 is rejected, while 100 and 100 are accepted.
                    If mvarTempMeasures(Counter).MaximumValue < mvarTempMeasures(Counter).MinimumValue Then
                        Dim StrError As String = "In the selected measure '" & mvarTempMeasures(Counter).MeasureCaption & "'" & vbNewLine
                        StrError &= "Maximum value is less then mimimum value." & vbNewLine
                        StrError &= "Please enter correct values (Maximum>Minimum)"
                        MessageBox.Show(Me, StrError, "Exception Violation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Leaves the dialog open with every copy unchanged, so the user can
                        ' correct the values and press OK again.
                        Exit Sub
                    End If
                End If
            Next

        End If
        ' Resets every measure, including those not listed because they are not numeric
        ' drill-through. After OK, only enabled rows carry exceptions, and all others have
        ' ExcludeEmptyCells True whatever their check box showed.
        If mvarQueryMeasures.Count > 0 Then
            For Each m As QueryMeasure In mvarQueryMeasures
                m.IsExceptionDefined = False
                m.ExcludeEmptyCells = True
            Next
        End If
        ' Update The QueryMeasures REAL, Connected to the cube instance...

        If mvarTempMeasures IsNot Nothing AndAlso mvarTempMeasures.Length > 0 AndAlso mvarQueryMeasures.Count > 0 Then

            ' Matches copies to collection members by MeasureName, comparing every pair.
            Dim Counter As Integer
            For Counter = mvarTempMeasures.GetLowerBound(0) To mvarTempMeasures.GetUpperBound(0)

                For Each m As QueryMeasure In mvarQueryMeasures
                    ' Disabled copies are skipped, so their edits are dropped and the reset above
                    ' stands.
                    If mvarTempMeasures(Counter).MeasureName.Equals(m.MeasureName) AndAlso mvarTempMeasures(Counter).IsExceptionDefined Then
                        m.IsExceptionDefined = mvarTempMeasures(Counter).IsExceptionDefined
                        m.MaximumBackColor = mvarTempMeasures(Counter).MaximumBackColor
                        m.MaximumForeColor = mvarTempMeasures(Counter).MaximumForeColor
                        m.MaximumValue = mvarTempMeasures(Counter).MaximumValue
                        m.MinimumBackColor = mvarTempMeasures(Counter).MinimumBackColor
                        m.MinimumForeColor = mvarTempMeasures(Counter).MinimumForeColor
                        m.MinimumValue = mvarTempMeasures(Counter).MinimumValue
                        ' FormatString is not copied back; the copies only read it for display.
                        m.ExcludeEmptyCells = mvarTempMeasures(Counter).ExcludeEmptyCells
                    End If

                Next
            Next
        End If

        ' Reached only after validation passes, so a True flag means the collection was updated.
        MyBase.mvarDialogOk = True
        Me.Hide()



    End Sub


#End Region

#Region "Specific dialog designer events"

    ''' <summary>
    ''' Lets the user pick the maximum font. It refreshes the previews through UpdateButtonStatus,
    ''' but the font itself is not stored in any measure.
    ''' </summary>
    Private Sub OnLabelSelectMaximumFontHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelectMaximumFontHeader.Click
        ' Set the font
        DialogSelectFont.Font = Me.TextBoxMaximumFontHeader.Font
        ' Any result other than Cancel is treated as acceptance.
        If DialogSelectFont.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            Me.TextBoxMaximumFontHeader.Text = DialogSelectFont.Font.FontFamily.Name
            Me.TextBoxMaximumFontHeader.Font = DialogSelectFont.Font
            UpdateButtonStatus()

        End If

    End Sub

    ''' <summary>
    ''' Picks the maximum back color. It stores the current editor value first, then after an OK
    ''' pick saves the color through UpdateButtonStatus, and finally reloads everything from the
    ''' working copy.
    ''' </summary>
    Private Sub OnLabelSelectMaximumbackColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelectMaximumBackColorHeader.Click
        ' Set the color 
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = Me.TextBoxMaximumBackColorHeader.BackColor
        ' Calls the TextChanged handler directly so the text typed in the maximum editor reaches
        ' the working copy before the reload below.
        C1MaximumValueTextChanged(sender, Nothing)

        ' Only OK updates the swatch. Cancelling still runs the reload below.
        If DialogSelectColor.ShowDialog = DialogResult.OK Then
            Me.TextBoxMaximumBackColorHeader.BackColor = DialogSelectColor.Color
            UpdateButtonStatus()

        End If
        ' Runs whatever the dialog result, so the swatches are reset from the copy. A cancelled
        ' pick therefore leaves the copy's color in place.
        InitialiseSelectedItem_1()


    End Sub

    ''' <summary>
    ''' Same flow as the back-color picker for the maximum fore color, without storing the editor
    ''' value first.
    ''' </summary>
    Private Sub OnLabelSelectMaximumForeColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelectMaximumForeColorHeader.Click
        ' Set the color 
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = Me.TextBoxMaximumForeColorHeader.BackColor
        If DialogSelectColor.ShowDialog = DialogResult.OK Then
            Me.TextBoxMaximumForeColorHeader.BackColor = DialogSelectColor.Color
            UpdateButtonStatus()
        End If
        ' Reloads from the working copy whatever the dialog result.
        InitialiseSelectedItem_1()

    End Sub

    Private Sub OnLabelSelectMaximumBorderColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelectMaximumBorderColorHeader.Click

    End Sub


    Private Sub OnLabelSelectMinimumFontHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelectMinimumFontHeader.Click
        DialogSelectFont.Font = Me.TextBoxMinimumFontHeader.Font

    End Sub

    ''' <summary>
    ''' Picks the minimum back color. On OK, UpdateButtonStatus stores it in the working copy, and
    ''' the reload then redraws all editors from that copy.
    ''' </summary>
    Private Sub OnLabelSelectMinimumbackColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelectMinimumBackColorHeader.Click
        ' Set the color
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = Me.TextBoxMinimumBackColorHeader.BackColor


        If DialogSelectColor.ShowDialog = DialogResult.OK Then
            Me.TextBoxMinimumBackColorHeader.BackColor = DialogSelectColor.Color
            UpdateButtonStatus()
        End If
        ' Runs after Cancel as well, resetting the swatches to the copy's stored colors.
        InitialiseSelectedItem_1()

    End Sub

    ''' <summary>
    ''' Picks the minimum fore color with the same save-then-reload flow.
    ''' </summary>
    Private Sub OnLabelSelectMinimumForeColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelectMinimumForeColorHeader.Click
        ' Set the color
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = Me.TextBoxMinimumForeColorHeader.BackColor
        If DialogSelectColor.ShowDialog = DialogResult.OK Then
            Me.TextBoxMinimumForeColorHeader.BackColor = DialogSelectColor.Color
            UpdateButtonStatus()
        End If

        ' The reload reads the color UpdateButtonStatus has just stored.
        InitialiseSelectedItem_1()
    End Sub

    Private Sub OnLabelSelectMinimumBorderColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelectMinimumBorderColorHeader.Click

    End Sub


    ''This event handles row selection changes
    Private Sub C1FlexSubstitutionList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles C1FlexSubstitutionList.MouseUp
        ' MouseRow and MouseCol give the cell under the pointer, which can differ from the current
        ' selection.
        Dim mouseRow, mouseCol As Integer
        Dim checkedItem As Boolean
        ' The grid has already moved its selection by this point, so the first CheckValues call
        ' loads the editors for the clicked row.
        mouseRow = C1FlexSubstitutionList.MouseRow
        mouseCol = C1FlexSubstitutionList.MouseCol
        '' Initialise on click
        CheckValues()
        ' Clicks on the header row only refresh the editors.
        If mouseRow <= 0 Then
            Exit Sub
        End If

        ' Clicks on the fixed number column stop here after the first refresh.
        If mouseCol <= 0 Then
            Exit Sub
        ElseIf mouseCol = FIELD_CHECKED Then
            ' Makes sure the toggled cell is the current row before CheckValues reads it.
            C1FlexSubstitutionList.Select(mouseRow, mouseCol)
            checkedItem = CType(C1FlexSubstitutionList.Item(mouseRow, FIELD_CHECKED), Boolean)
            ' Example: clicking an unchecked Enabled cell sets it to True, and the CheckValues
            ' call below then sets IsExceptionDefined on that row's copy and enables both group
            ' boxes.
            C1FlexSubstitutionList.Item(mouseRow, FIELD_CHECKED) = Not checkedItem
        End If
        ' Runs a second time so the working copy and group boxes follow the toggled value. For
        ' other columns it just repeats the first refresh.
        CheckValues()
    End Sub

    ''' <summary>
    ''' Copies the maximum editor's value into the selected working copy whenever its text reads as
    ''' a number. Also called directly by the maximum back-color picker.
    ''' </summary>
    Private Sub C1MaximumValueTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1MaximumValue.TextChanged
        Dim strFormat As String = Me.C1MaximumValue.Text
        Dim doubleValue As Double = CDbl(Me.C1MaximumValue.Value)

        ' Text that does not parse, for example during partial input, is ignored and the copy
        ' keeps its last good value.
        If Not Me.C1MaximumValue.Text Is Nothing AndAlso IsNumericVariant(C1MaximumValue.Text) AndAlso Not Me.QueryMeasure Is Nothing Then
            QueryMeasure.MaximumValue = CDbl(Me.C1MaximumValue.Value)

        End If

    End Sub

    ''' <summary>
    ''' Minimum counterpart of C1MaximumValueTextChanged. The copy is updated only for text that
    ''' parses and while a data row is selected.
    ''' </summary>
    Private Sub C1MinimumValueTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1MinimumValue.TextChanged
        Dim strFormat As String = Me.C1MinimumValue.Text

        If Not Me.C1MinimumValue.Text Is Nothing AndAlso IsNumericVariant(C1MinimumValue.Text) AndAlso Not Me.QueryMeasure Is Nothing Then
            QueryMeasure.MinimumValue = CDbl(Me.C1MinimumValue.Value)

        End If
    End Sub

    ''This event handles a button's OnKeyDown events
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Works because KeyPreview was set in the constructor; the key still goes on to the
        ' focused control afterwards.
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter accepts only while the OK button is enabled, and then runs the same
                ' validation as a click.
                If Not ButtonOk.Enabled Then Exit Sub
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

    ''This event handles checkboxes for excluding empty cells
    Private Sub CheckBoxExcludeEmptyCells_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxExcludeEmptyCells.CheckStateChanged
        ' Skips the changes raised while the constructor fills the controls.
        If mvarFirstPass Then Exit Sub
        ' Stores the flag on the selected working copy. OK only keeps it for rows whose Enabled
        ' box is checked.
        If Not Me.QueryMeasure Is Nothing Then
            QueryMeasure.ExcludeEmptyCells = CheckBoxExcludeEmptyCells.Checked
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Sets the three button images from ImageList16 by ImageIndex and the form icon. Any failure
    ''' is swallowed and leaves the images unset.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
            ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
            ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()

        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
