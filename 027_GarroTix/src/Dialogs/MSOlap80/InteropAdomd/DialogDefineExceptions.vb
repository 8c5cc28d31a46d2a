' Implements a modal popup that lets the user mark measures of a query for exception highlighting
' and set, per measure, a minimum and maximum threshold with back and fore colors and an
' exclude-empty-cells flag. The constructor copies each caller-supplied measure into a working
' array and lists it in a grid, one row per measure, where grid row r maps to array index r - 1
' through the QueryMeasure property. Grid clicks, color pickers, value editors and the checkbox
' edit only those working copies, while CheckValues and the InitialiseSelectedItem routines push
' the selected copy into the detail panels. Only the OK handler validates the copies and writes
' the checked ones back into the caller's collection; both OK and Cancel set the dialog flag and
' hide the form.
Option Strict On
Option Explicit On
Imports System.Drawing.Font
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogDefineExceptions
    Inherits Forms.FormBase.DialogPopupBaseNoTab

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Column indexes of the measure grid: column 0 is the fixed row-number column, and column 5
    ''' holds the checkbox whose value becomes the measure's IsExceptionDefined.
    ''' </summary>
    Private Const FIELD_NUMBER As Integer = 0
    Private Const FIELD_DISPLAY As Integer = 1
    Private Const FIELD_MINIMUM As Integer = 2
    Private Const FIELD_AVERAGE As Integer = 3
    Private Const FIELD_MAXIMUM As Integer = 4
    Private Const FIELD_CHECKED As Integer = 5

    ''' <summary>
    ''' The caller's measure collection; nothing is written into its items until OnButtonOkClick
    ''' copies the accepted settings back.
    ''' </summary>
    Private mvarQueryMeasures As QueryMeasures
    ''' <summary>
    ''' Working copies, one per grid data row in grid order, so grid row r edits element r - 1;
    ''' every edit lands here, so Cancel leaves the caller's measures untouched.
    ''' </summary>
    Private mvarTempMeasures() As QueryMeasure
    ''' <summary>
    ''' True only while the constructor runs, so that checkbox state changes fired while the form is
    ''' being filled are not written back into a measure.
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' Style passed in by the caller; its font and border color seed the font and border boxes of
    ''' both the minimum and maximum panels for every measure.
    ''' </summary>
    Private cellStyle As CellStyle
    Private FirstPass As Boolean
    Private mvarMouseRow As Integer
    Private mvarMouseCol As Integer

    ''' <summary>
    ''' The order matters: cellStyle must be stored before InitialiseControlState, because that call
    ''' ends in CheckValues, which reads cellStyle for the first selected measure. Any exception
    ''' from initialisation or the header icon is shown in a message box together with its inner
    ''' exception, and construction continues.
    ''' </summary>
    Public Sub New(ByRef MyQueryMeasures As QueryMeasures, ByVal cellStyle As CellStyle)

        MyBase.New()
        FirstPass = False
        mvarFirstPass = True

        Try
            Me.cellStyle = cellStyle
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            mvarQueryMeasures = MyQueryMeasures
            Me.KeyPreview = True
            'Add any initialization after the InitializeComponent() call
            InitialiseControlState()
            PrepareHeaderIcons()
        Catch ex As Exception
            MessageBox.Show("Init Dialog Exceptions" & ControlChars.CrLf & ControlChars.CrLf & ex.Message & ControlChars.CrLf & ControlChars.CrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
        ' Cleared after initialisation, even after a failure, so later checkbox clicks update the
        ' selected measure.
        mvarFirstPass = False

        ' InitColors runs outside the Try, so the theme is applied even when initialisation
        ' failed.
        InitColors()
    End Sub

    ''' <summary>
    ''' Picks the ribbon visual style from the type of the current ToolStripManager renderer. Since
    ''' iVisualeStyle is always True, each branch is taken only when the renderer is exactly that
    ''' type, because Is compares the Type objects and a subclass does not match. The dark and light
    ''' branches also recolor the top and bottom panels, and an unknown renderer falls back to the
    ''' blue style. Whichever branch runs, and also when the type lookup throws, the form back color
    ''' ends white.
    ''' </summary>
    Public Sub InitColors()
        Try
            Dim iVisualeStyle As Boolean
            iVisualeStyle = True

            If iVisualeStyle = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                'Black
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf iVisualeStyle = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                'Dark
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
            ElseIf iVisualeStyle = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                'Light
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
            ElseIf iVisualeStyle = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                'Blue
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                Me.BackColor = Color.White
            ElseIf iVisualeStyle = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                'Silver
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End If

            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Loads an embedded icon into a cleared 32-bit, 32-by-32 image list and shows the first image
    ''' of that list in the top panel. A missing resource yields a null stream, so the Icon
    ''' constructor throws and the exception reaches the constructor's handler.
    ''' </summary>
    Private Overloads Sub PrepareHeaderIcons()
        Dim _Current As System.Reflection.Assembly
        Dim _resourceStream As System.IO.Stream
        Dim trayIcon As System.Drawing.Icon

        ImageList32.Images.Clear()
        ImageList32.ColorDepth = ColorDepth.Depth32Bit
        ImageList32.ImageSize = New System.Drawing.Size(32, 32)

        _Current = System.Reflection.Assembly.GetExecutingAssembly()
        _resourceStream = _Current.GetManifestResourceStream("TableExceptions32.ico")
        trayIcon = New Drawing.Icon(_resourceStream)
        Common.AlphaImagelist.AddFromImage(trayIcon, ImageList32)
        trayIcon.Dispose()
        _resourceStream.Dispose()

        Me.PanelTop.Image = ImageList32.Images(0)
    End Sub

    ''' <summary>
    ''' Sets the localized captions, builds the grid styles, fills one row per measure while copying
    ''' each measure into mvarTempMeasures, and finally selects the first row so the detail panels
    ''' show it.
    ''' </summary>
    Private Sub InitialiseControlState()
        Dim st1 As CellStyle = Nothing
        Dim RowStyle As CellStyle
        Dim BoolStyle As CellStyle
        Dim ValueStyle As CellStyle
        Dim ValueStyle2 As CellStyle
        Dim MeasureStyle2 As CellStyle
        Dim MeasureStyle As CellStyle
        Dim header As CellStyle
        Dim CurrentSelMeasure As QueryMeasure
        ' Each assignment depends on a resource lookup, so because the handler is empty the first
        ' failing lookup skips every later caption in this block, while the grid below is still
        ' built.
        Try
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

        Catch ex2 As Exception
        End Try

        ' Header Style
        header = C1FlexSubstitutionList.Styles.Add("FixedRow")
        header.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        header.BackColor = Color.DarkBlue
        header.ForeColor = Color.White
        header.TextAlign = TextAlignEnum.CenterCenter

        ' Fixed Column Style
        RowStyle = C1FlexSubstitutionList.Styles.Add("FixedCol")
        RowStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        RowStyle.BackColor = Color.DarkBlue
        RowStyle.ForeColor = Color.White
        RowStyle.TextAlign = TextAlignEnum.LeftCenter

        'MeasureStyle
        MeasureStyle = C1FlexSubstitutionList.Styles.Add("MeasureCol")
        MeasureStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        MeasureStyle.BackColor = Color.White
        MeasureStyle.ForeColor = Color.Black
        MeasureStyle.TextAlign = TextAlignEnum.LeftCenter

        'MeasureStyle
        MeasureStyle2 = C1FlexSubstitutionList.Styles.Add("MeasureAvgCol")
        MeasureStyle2.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        MeasureStyle2.BackColor = Color.LightYellow
        MeasureStyle2.ForeColor = Color.Black
        MeasureStyle2.TextAlign = TextAlignEnum.LeftCenter


        ' Value Column Style
        ValueStyle = C1FlexSubstitutionList.Styles.Add("NumericCol")
        ValueStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        MeasureStyle.BackColor = Color.White
        MeasureStyle.ForeColor = Color.Black
        ValueStyle.DataType = GetType(Double)
        ValueStyle.Format = "n"
        ValueStyle.TextAlign = TextAlignEnum.RightCenter

        ' Boolean Column Style
        BoolStyle = C1FlexSubstitutionList.Styles.Add("BooleanCol")
        BoolStyle.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        BoolStyle.BackColor = Color.LightSteelBlue
        BoolStyle.ForeColor = Color.Black
        BoolStyle.DataType = System.Type.GetType("System.Boolean")
        BoolStyle.ImageAlign = ImageAlignEnum.CenterCenter


        ' Initialise the grid
        With C1FlexSubstitutionList
            ' BeginUpdate suspends repainting until EndUpdate below, so the grid is not redrawn
            ' for each added row.
            .BeginUpdate()
            .Rows.Count = 0
            .Rows.Fixed = 0
            .Cols.Count = 0
            .Cols.Fixed = 0
            .Clear()
            .Styles.Clear()

            .Styles.EmptyArea.BackColor = Color.LightSteelBlue


            ' One fixed header row and one fixed column for the row numbers; data rows are
            ' appended below row 0.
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

            .Rows(0).Style = header

            .Cols(FIELD_NUMBER).Style = RowStyle
            .SetCellStyle(0, 0, RowStyle)

            .Cols(FIELD_DISPLAY).Style = MeasureStyle

            .Cols(FIELD_MINIMUM).Style = ValueStyle
            .Cols(FIELD_AVERAGE).Style = ValueStyle
            .Cols(FIELD_MAXIMUM).Style = ValueStyle

            .Cols(FIELD_CHECKED).Style = BoolStyle

            .Item(0, FIELD_NUMBER) = My.Resources.CubePlayerLocalization.Z0071_ITEM
            .Item(0, FIELD_DISPLAY) = My.Resources.CubePlayerLocalization.ELEMENT_MEASURE
            .Item(0, FIELD_MINIMUM) = My.Resources.CubePlayerLocalization.ELEMENT_MINIMUM
            .Item(0, FIELD_AVERAGE) = My.Resources.CubePlayerLocalization.Z0039_COL_AVERAGE
            .Item(0, FIELD_MAXIMUM) = My.Resources.CubePlayerLocalization.ELEMENT_MAXIMUM
            .Item(0, FIELD_CHECKED) = My.Resources.CubePlayerLocalization.Z0071_ENABLED


            ' With an empty collection the grid keeps only its header and mvarTempMeasures stays
            ' unset, so OnButtonOkClick skips both its validation and its copy-back loops.
            If Not mvarQueryMeasures Is Nothing AndAlso mvarQueryMeasures.Count > 0 Then
                ReDim mvarTempMeasures(mvarQueryMeasures.Count - 1)
                For Each CurrentSelMeasure In mvarQueryMeasures
                    ' Rows.Count - 1 is read before the row is added, so it is the zero-based
                    ' array index: with only the header, Rows.Count is 1 and the first measure
                    ' goes to index 0; after the increment further down, that measure's grid row
                    ' is 1.
                    mvarTempMeasures(.Rows.Count - 1) = New QueryMeasure
                    mvarTempMeasures(.Rows.Count - 1).MeasureName = CurrentSelMeasure.MeasureName
                    mvarTempMeasures(.Rows.Count - 1).MeasureCaption = CurrentSelMeasure.MeasureCaption
                    mvarTempMeasures(.Rows.Count - 1).ExcludeEmptyCells = CurrentSelMeasure.ExcludeEmptyCells

                    mvarTempMeasures(.Rows.Count - 1).IsExceptionDefined = CurrentSelMeasure.IsExceptionDefined
                    ' If copying the colors, thresholds or format fails, the remaining fields of
                    ' the copy keep their New defaults, and the row is still added to the grid.
                    Try

                        mvarTempMeasures(.Rows.Count - 1).MaximumBackColor = CurrentSelMeasure.MaximumBackColor
                        mvarTempMeasures(.Rows.Count - 1).MaximumForeColor = CurrentSelMeasure.MaximumForeColor
                        mvarTempMeasures(.Rows.Count - 1).MaximumValue = CurrentSelMeasure.MaximumValue
                        mvarTempMeasures(.Rows.Count - 1).MinimumBackColor = CurrentSelMeasure.MinimumBackColor
                        mvarTempMeasures(.Rows.Count - 1).MinimumForeColor = CurrentSelMeasure.MinimumForeColor
                        mvarTempMeasures(.Rows.Count - 1).MinimumValue = CurrentSelMeasure.MinimumValue
                        mvarTempMeasures(.Rows.Count - 1).FormatString = CurrentSelMeasure.FormatString
                    Catch ex As Exception
                        MessageBox.Show("SetColors Dialog Exception", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    End Try
                    ' From here on, Rows.Count - 1 is the new grid row, one above the array index
                    ' used for the copy.
                    .Rows.Count += 1
                    ' Add the style to the control
                    st1 = ReturnCellStyle(C1FlexSubstitutionList, CurrentSelMeasure, C1FlexSubstitutionList.Rows.Count - 1, 2, MeasureStyle, "My_Style_")
                    ValueStyle2 = ReturnCellStyle(C1FlexSubstitutionList, CurrentSelMeasure, C1FlexSubstitutionList.Rows.Count - 1, 2, MeasureStyle2, "MeasureAvgCol")
                    ' Column 0 shows the 1-based row number and column 1 the caption; columns 2 to
                    ' 4 show MeasureMinValue, MeasureAverageValue and MeasureMaxValue, which are
                    ' separate properties from the thresholds MinimumValue and MaximumValue edited
                    ' in the panels.
                    .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                    .Item(.Rows.Count - 1, 1) = CurrentSelMeasure.MeasureCaption
                    .Item(.Rows.Count - 1, 2) = CurrentSelMeasure.MeasureMinValue
                    .Item(.Rows.Count - 1, 3) = CurrentSelMeasure.MeasureAverageValue
                    .Item(.Rows.Count - 1, 4) = CurrentSelMeasure.MeasureMaxValue

                    ' Minimum and maximum share the per-measure style, so both display with the
                    ' measure's format string; the average uses its own named style.
                    .SetCellStyle(.Rows.Count - 1, 2, st1)
                    .SetCellStyle(.Rows.Count - 1, 3, ValueStyle2)
                    .SetCellStyle(.Rows.Count - 1, 4, st1)

                    ' Item is checked.
                    .Item(.Rows.Count - 1, 5) = CurrentSelMeasure.IsExceptionDefined

                Next
                ' Selecting row 1 makes the check below true, so CheckValues opens the panels on
                ' the first measure.
                .Row = 1 ' Force to the top of the list.
            End If

            C1FlexSubstitutionList.Refresh()

            .EndUpdate()
        End With

        ' Force a check
        If C1FlexSubstitutionList.Row = 1 Then
            CheckValues()
        End If

    End Sub

    ''' <summary>
    ''' Returns the grid style named StyleStrig plus the measure name. It creates the style from
    ''' ThisBaseStyle on first use, reuses it afterwards, and then sets its Format to the measure's
    ''' format string. For example, the prefix "My_Style_" and the measure name "Sales" give the
    ''' style "My_Style_Sales". Exceptions are swallowed, and Nothing is returned when the lookup or
    ''' creation failed.
    ''' </summary>
    Private Function ReturnCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal ThisBaseStyle As CellStyle, Optional ByVal StyleStrig As String = "My_Style_") As CellStyle
        Dim cstl As CellStyle = Nothing
        Try
            If (ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName) Is Nothing) Then
                cstl = ThisGrid.Styles.Add((StyleStrig & ThisQM.MeasureName), ThisBaseStyle)
            Else
                cstl = ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName)
            End If
            cstl.Format = ThisQM.FormatString
        Catch ex As Exception
        End Try
        Return cstl
    End Function

    ''' <summary>
    ''' Loads the selected working copy into both detail panels. Font and border come from the
    ''' caller's cellStyle, the colors and threshold values come from the measure, and the measure's
    ''' format string goes to the value editors. "CURRENCY" maps to the "c" format and "STANDARD" to
    ''' two grouped decimals, matched case-insensitively, while any other string is passed through.
    ''' Nothing happens when no data row is selected.
    ''' </summary>
    Private Sub InitialiseSelectedItem()
        If Not QueryMeasure Is Nothing Then

            Try
                ' Min
                'Label
                TextBoxMinimumFontHeader.Font = cellStyle.Font

                TextBoxMinimumFontHeader.Text = TextBoxMinimumFontHeader.Font.FontFamily.Name
                TextBoxMinimumBackColorHeader.BackColor = QueryMeasure.MinimumBackColor
                TextBoxMinimumForeColorHeader.BackColor = QueryMeasure.MinimumForeColor
                TextBoxMinimumBorderColorHeader.BackColor = cellStyle.Border.Color
                LabelPreviewMinimumHeader.Font = TextBoxMinimumFontHeader.Font
                LabelPreviewMinimumHeader.BackColor = TextBoxMinimumBackColorHeader.BackColor
                LabelPreviewMinimumHeader.ForeColor = TextBoxMinimumForeColorHeader.BackColor

                ' Sample text, so the preview label shows the chosen font and colors on a number.
                LabelPreviewMinimumHeader.Text = "12345"
                C1MinimumValue.BackColor = TextBoxMinimumBackColorHeader.BackColor
                C1MinimumValue.ForeColor = TextBoxMinimumForeColorHeader.BackColor
                C1MinimumValue.Value = QueryMeasure.MinimumValue
                If (QueryMeasure.FormatString.ToUpper = "CURRENCY") Then
                    C1MinimumValue.DisplayFormat.CustomFormat = "c"
                ElseIf (QueryMeasure.FormatString.ToUpper = "STANDARD") Then
                    C1MinimumValue.DisplayFormat.CustomFormat = "#,##0.00"
                Else
                    C1MinimumValue.DisplayFormat.CustomFormat = (QueryMeasure.FormatString)
                End If

                ' A percent format is recognised by any "%" in it, or by "p" or "percent" in any
                ' case. The edit format then keeps the percent sign and allows up to eleven
                ' optional decimals, and an empty editor displays 0.
                If (QueryMeasure.FormatString.Contains("%")) Or (QueryMeasure.FormatString.ToLower = "p") Or (QueryMeasure.FormatString.ToLower = "percent") Then
                    C1MinimumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.###########%"
                    C1MinimumValue.DisplayFormat.NullText = "0"
                Else
                    C1MinimumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.###########"
                    C1MinimumValue.DisplayFormat.NullText = "0"
                End If


                ' Max
                'Label
                TextBoxMaximumFontHeader.Font = cellStyle.Font

                TextBoxMaximumFontHeader.Text = TextBoxMaximumFontHeader.Font.FontFamily.Name
                TextBoxMaximumBackColorHeader.BackColor = QueryMeasure.MaximumBackColor
                TextBoxMaximumForeColorHeader.BackColor = QueryMeasure.MaximumForeColor
                TextBoxMaximumBorderColorHeader.BackColor = cellStyle.Border.Color
                LabelPreviewMaximumHeader.Font = TextBoxMaximumFontHeader.Font
                LabelPreviewMaximumHeader.BackColor = TextBoxMaximumBackColorHeader.BackColor
                LabelPreviewMaximumHeader.ForeColor = TextBoxMaximumForeColorHeader.BackColor

                LabelPreviewMaximumHeader.Text = "12345"
                C1MaximumValue.BackColor = TextBoxMaximumBackColorHeader.BackColor
                C1MaximumValue.ForeColor = TextBoxMaximumForeColorHeader.BackColor
                C1MaximumValue.Value = QueryMeasure.MaximumValue
                If (QueryMeasure.FormatString.ToUpper = "CURRENCY") Then
                    C1MaximumValue.DisplayFormat.CustomFormat = "c"
                ElseIf (QueryMeasure.FormatString.ToUpper = "STANDARD") Then
                    C1MaximumValue.DisplayFormat.CustomFormat = "#,##0.00"
                Else
                    C1MaximumValue.DisplayFormat.CustomFormat = (QueryMeasure.FormatString)
                End If

                If (QueryMeasure.FormatString.Contains("%")) Or (QueryMeasure.FormatString.ToLower = "p") Or (QueryMeasure.FormatString.ToLower = "percent") Then
                    C1MaximumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.###########%"
                    C1MaximumValue.DisplayFormat.NullText = "0"
                Else
                    C1MaximumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.###########"
                    C1MaximumValue.DisplayFormat.NullText = "0"
                End If

                LabelSelectedMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_MEASURE + "" + QueryMeasure.MeasureCaption


                C1MaximumValue.Value = QueryMeasure.MaximumValue
                CheckBoxExcludeEmptyCells.Checked = QueryMeasure.ExcludeEmptyCells


            Catch ex As Exception
                MessageBox.Show("Init Exception values", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Performs the same panel refresh as InitialiseSelectedItem, with three differences. The
    ''' measure's format string goes to the display format unmapped, the edit format always shows at
    ''' least two decimals, and the editor values are not reloaded, so a threshold being typed is
    ''' not overwritten. It runs after each color picker closes.
    ''' </summary>
    Private Sub InitialiseSelectedItem_1()
        If Not QueryMeasure Is Nothing Then

            Try
                ' Min
                'Label
                TextBoxMinimumFontHeader.Font = cellStyle.Font
                TextBoxMinimumFontHeader.Text = TextBoxMinimumFontHeader.Font.FontFamily.Name
                TextBoxMinimumBackColorHeader.BackColor = QueryMeasure.MinimumBackColor
                TextBoxMinimumForeColorHeader.BackColor = QueryMeasure.MinimumForeColor
                TextBoxMinimumBorderColorHeader.BackColor = cellStyle.Border.Color
                LabelPreviewMinimumHeader.Font = TextBoxMinimumFontHeader.Font
                LabelPreviewMinimumHeader.BackColor = TextBoxMinimumBackColorHeader.BackColor
                LabelPreviewMinimumHeader.ForeColor = TextBoxMinimumForeColorHeader.BackColor

                LabelPreviewMinimumHeader.Text = "12345"
                C1MinimumValue.BackColor = TextBoxMinimumBackColorHeader.BackColor
                C1MinimumValue.ForeColor = TextBoxMinimumForeColorHeader.BackColor
                C1MinimumValue.DisplayFormat.CustomFormat = (QueryMeasure.FormatString)
                If (QueryMeasure.FormatString.Contains("%")) Or (QueryMeasure.FormatString.ToLower = "p") Or (QueryMeasure.FormatString.ToLower = "percent") Then
                    C1MinimumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########%"
                    C1MinimumValue.DisplayFormat.NullText = "0"
                Else
                    C1MinimumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########"
                    C1MinimumValue.DisplayFormat.NullText = "0"
                End If

                ' Max
                'Label
                TextBoxMaximumFontHeader.Font = cellStyle.Font
                TextBoxMaximumFontHeader.Text = TextBoxMaximumFontHeader.Font.FontFamily.Name
                TextBoxMaximumBackColorHeader.BackColor = QueryMeasure.MaximumBackColor
                TextBoxMaximumForeColorHeader.BackColor = QueryMeasure.MaximumForeColor
                TextBoxMaximumBorderColorHeader.BackColor = cellStyle.Border.Color
                LabelPreviewMaximumHeader.Font = TextBoxMaximumFontHeader.Font
                LabelPreviewMaximumHeader.BackColor = TextBoxMaximumBackColorHeader.BackColor
                LabelPreviewMaximumHeader.ForeColor = TextBoxMaximumForeColorHeader.BackColor

                LabelPreviewMaximumHeader.Text = "12345"
                C1MaximumValue.BackColor = TextBoxMaximumBackColorHeader.BackColor
                C1MaximumValue.ForeColor = TextBoxMaximumForeColorHeader.BackColor
                C1MaximumValue.DisplayFormat.CustomFormat = (QueryMeasure.FormatString)
                If (QueryMeasure.FormatString.Contains("%")) Or (QueryMeasure.FormatString.ToLower = "p") Or (QueryMeasure.FormatString.ToLower = "percent") Then
                    C1MaximumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########%"
                    C1MaximumValue.DisplayFormat.NullText = "0"
                Else
                    C1MaximumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########"
                    C1MaximumValue.DisplayFormat.NullText = "0"
                End If


                LabelSelectedMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_MEASURE + "" + QueryMeasure.MeasureCaption
                CheckBoxExcludeEmptyCells.Checked = QueryMeasure.ExcludeEmptyCells

            Catch ex As Exception
                MessageBox.Show("Init Exception values", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the header font and colors into both preview labels, then stores the four colors in
    ''' the selected working copy; fonts are shown in the previews but never stored in the measure.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        ' Max
        LabelPreviewMaximumHeader.Font = TextBoxMaximumFontHeader.Font
        LabelPreviewMaximumHeader.BackColor = TextBoxMaximumBackColorHeader.BackColor
        LabelPreviewMaximumHeader.ForeColor = TextBoxMaximumForeColorHeader.BackColor
        LabelPreviewMaximumHeader.Text = "12345"

        ' Min
        LabelPreviewMinimumHeader.Font = TextBoxMinimumFontHeader.Font
        LabelPreviewMinimumHeader.BackColor = TextBoxMinimumBackColorHeader.BackColor
        LabelPreviewMinimumHeader.ForeColor = TextBoxMinimumForeColorHeader.BackColor
        LabelPreviewMinimumHeader.Text = "12345"
        If Not QueryMeasure Is Nothing Then
            QueryMeasure.MaximumBackColor = LabelPreviewMaximumHeader.BackColor
            QueryMeasure.MaximumForeColor = LabelPreviewMaximumHeader.ForeColor
            QueryMeasure.MinimumBackColor = LabelPreviewMinimumHeader.BackColor
            QueryMeasure.MinimumForeColor = LabelPreviewMinimumHeader.ForeColor
        End If

    End Sub

    ''' <summary>
    ''' Reports whether a value can be read as a number. Numeric variant types are converted
    ''' directly; strings are parsed, with any "%" removed and the result divided by 100, so "25%"
    ''' gives 0.25 and True. A failed conversion, such as for "abc", yields False, and types outside
    ''' the listed ones, including Short, Boolean, Date and Nothing, fall through with the default
    ''' False. Because Value is already a Double, the IsNumeric checks succeed whenever the
    ''' conversion did.
    ''' </summary>
    Private Function IsNumericVariant(ByVal VariantValue As Object) As Boolean
        Dim Value As Double

        Try
            Select Case VarType(VariantValue)
                Case VariantType.Integer, VariantType.Long, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal
                    Value = CType(VariantValue, Double)
                    If IsNumeric(Value) Then IsNumericVariant = True
                Case VariantType.String
                    If VariantValue.ToString.Contains("%") Then
                        VariantValue = (Replace(VariantValue.ToString, "%", ""))
                        Value = CType(VariantValue, Double)
                        Value = Value / 100
                        If IsNumeric(Value) Then IsNumericVariant = True
                    Else
                        Value = CType(VariantValue, Double)
                        If IsNumeric(Value) Then IsNumericVariant = True
                    End If
            End Select
        Catch ex As Exception
            IsNumericVariant = False
        End Try
    End Function

    ''' <summary>
    ''' Syncs the detail panels with the selected grid row. With no data row selected, Checked keeps
    ''' its default False, so both threshold group boxes are disabled and the label names no
    ''' measure. Otherwise the checkbox in column 5 becomes the measure's IsExceptionDefined and
    ''' enables or disables both group boxes, and InitialiseSelectedItem reloads the panels.
    ''' </summary>
    Private Sub CheckValues()
        Dim Maximum As Double = 0.0
        Dim Minimum As Double = 0.0
        Dim Checked As Boolean

        If C1FlexSubstitutionList.Row <= 0 Then
            LabelSelectedMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_MEASURE
            GroupBoxMinimum.Enabled = Checked
            GroupBoxMaximum.Enabled = Checked
            Return
        End If

        Checked = CType(C1FlexSubstitutionList.Item(C1FlexSubstitutionList.Row, 5), Boolean)

        If Not QueryMeasure Is Nothing Then
            QueryMeasure.IsExceptionDefined = Checked
            LabelSelectedMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_MEASURE + QueryMeasure.MeasureCaption
            Maximum = QueryMeasure.MaximumValue
            Minimum = QueryMeasure.MinimumValue
        End If
        GroupBoxMinimum.Enabled = Checked
        GroupBoxMaximum.Enabled = Checked
        QueryMeasure.MaximumValue = Maximum
        QueryMeasure.MinimumValue = Minimum
        InitialiseSelectedItem()
    End Sub

    ' Measure List used for Exceptions
    Private ReadOnly Property QueryMeasure() As QueryMeasure
        Get
            ' Maps the selected grid row to its working copy. With a header and four measures,
            ' Rows.Count is 5 and the array length 4 matches 5 - 1, so row 3 returns element 2.
            ' Nothing is returned for the header row or when the array and grid sizes disagree.
            If C1FlexSubstitutionList.Row <= 0 Then
                Return Nothing
            End If
            With mvarTempMeasures
                If mvarTempMeasures.Length = C1FlexSubstitutionList.Rows.Count - 1 Then
                    Return mvarTempMeasures(C1FlexSubstitutionList.Row - 1)
                End If
            End With
            Return Nothing
        End Get
    End Property 'QueryMeasure as QueryMeasure

#End Region

    ''' <summary>
    ''' Flags the dialog as not accepted and hides it; the working copies are dropped and the
    ''' caller's measures stay as they were.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Hide()
    End Sub 'OnButtonCancelClick

    ''' <summary>
    ''' Opens the exceptions help topic in Croatian only when the resource culture is "hr-HR". Every
    ''' other culture, the invariant one and a missing culture all fall back to English, and errors
    ''' from the help call are ignored.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            If Not My.Resources.CubePlayerLocalization.Culture Is Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.mapexceptions, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                    Case ""
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.mapexceptions, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
                    Case Else
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.mapexceptions, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
                End Select
            Else
                GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.mapexceptions, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Accepts the dialog in two phases. First, each checked working copy must have a maximum not
    ''' below its minimum: equal values pass, and the first violation shows a message and returns
    ''' with the dialog still open and nothing written. Then every caller measure is reset, and each
    ''' checked copy overwrites the thresholds, colors and exclusion flag of every caller measure
    ''' with the same MeasureName.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Dim LowRow As Integer
        Dim HighRow As Integer
        Dim i As Integer
        Dim ErrorText As String
        Dim cQM As QueryMeasure

        If mvarTempMeasures IsNot Nothing AndAlso mvarTempMeasures.Length > 0 Then

            ' Validate the fields
            LowRow = mvarTempMeasures.GetLowerBound(0)
            HighRow = mvarTempMeasures.GetUpperBound(0)

            For i = LowRow To HighRow

                If mvarTempMeasures(i).IsExceptionDefined Then
                    'MinMax

                    If (mvarTempMeasures(i).MaximumValue < mvarTempMeasures(i).MinimumValue) Then
                        ErrorText = "In the selected measure '" & mvarTempMeasures(i).MeasureCaption & "'" & ControlChars.CrLf
                        ErrorText = ErrorText & "Maximum value is less then mimimum value." & ControlChars.CrLf
                        ErrorText = ErrorText & "Please enter correct values (Maximum>Minimum)"

                        MessageBox.Show(Me, ErrorText, "Exception Violation", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        Return
                    End If
                End If
            Next

        End If


        ' Because of this reset, a measure left unchecked ends with IsExceptionDefined False and
        ' ExcludeEmptyCells True, whatever its working copy holds.
        If mvarQueryMeasures.Count > 0 Then
            ' Clear all Unchecked
            For Each CurrentSelMeasure As QueryMeasure In mvarQueryMeasures
                CurrentSelMeasure.IsExceptionDefined = False
                CurrentSelMeasure.ExcludeEmptyCells = True
            Next

        End If

        If mvarTempMeasures IsNot Nothing AndAlso mvarTempMeasures.Length > 0 Then
            If mvarQueryMeasures.Count > 0 Then

                LowRow = mvarTempMeasures.GetLowerBound(0)
                HighRow = mvarTempMeasures.GetUpperBound(0)

                For i = LowRow To HighRow

                    ' Copies are matched by exact, case-sensitive name. For example, a checked
                    ' copy "Sales" with minimum 10 and maximum 100 sets those thresholds on the
                    ' caller's "Sales"; the caption and format string are not copied back.
                    For Each cQM In mvarQueryMeasures
                        If mvarTempMeasures(i).MeasureName.Equals(cQM.MeasureName) Then
                            If mvarTempMeasures(i).IsExceptionDefined Then
                                cQM.IsExceptionDefined = mvarTempMeasures(i).IsExceptionDefined
                                cQM.MaximumBackColor = mvarTempMeasures(i).MaximumBackColor
                                cQM.MaximumForeColor = mvarTempMeasures(i).MaximumForeColor
                                cQM.MaximumValue = mvarTempMeasures(i).MaximumValue
                                cQM.MinimumBackColor = mvarTempMeasures(i).MinimumBackColor
                                cQM.MinimumForeColor = mvarTempMeasures(i).MinimumForeColor
                                cQM.MinimumValue = mvarTempMeasures(i).MinimumValue
                                cQM.ExcludeEmptyCells = mvarTempMeasures(i).ExcludeEmptyCells
                            End If
                        End If
                    Next
                Next

            End If
        End If

        mvarDialogOk = True
        Hide()
    End Sub 'OnButtonOkClick

    ''' <summary>
    ''' Opens the font dialog seeded with the current maximum font. Unless the dialog is cancelled,
    ''' the chosen font goes to the header box and to the preview through UpdateButtonStatus, but it
    ''' is not saved in the measure.
    ''' </summary>
    Private Sub OnLabelSelectMaximumFontHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelectMaximumFontHeader.Click
        DialogSelectFont.Font = TextBoxMaximumFontHeader.Font
        If DialogSelectFont.ShowDialog() <> DialogResult.Cancel Then
            TextBoxMaximumFontHeader.Text = DialogSelectFont.Font.FontFamily.Name
            TextBoxMaximumFontHeader.Font = DialogSelectFont.Font
            UpdateButtonStatus()
        End If
    End Sub

    ''' <summary>
    ''' Before the color dialog opens, the text-changed handler pushes the currently typed maximum
    ''' into the selected measure. On OK the new back color goes to the box and, through
    ''' UpdateButtonStatus, into the measure. Either way, InitialiseSelectedItem_1 then redraws the
    ''' panels from the measure without resetting the typed values.
    ''' </summary>
    Private Sub OnLabelSelectMaximumbackColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectMaximumBackColorHeader.Click
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TextBoxMaximumBackColorHeader.BackColor
        C1MaximumValueTextChanged(sender, Nothing)
        If (DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            TextBoxMaximumBackColorHeader.BackColor = DialogSelectColor.Color
            UpdateButtonStatus()
        End If
        InitialiseSelectedItem_1()
    End Sub

    ''' <summary>
    ''' Follows the same flow for the maximum fore color, but without first storing the typed
    ''' maximum.
    ''' </summary>
    Private Sub OnLabelSelectMaximumForeColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectMaximumForeColorHeader.Click
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TextBoxMaximumForeColorHeader.BackColor
        If (DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            TextBoxMaximumForeColorHeader.BackColor = DialogSelectColor.Color
            UpdateButtonStatus()
        End If

        InitialiseSelectedItem_1()
    End Sub

    Private Sub OnLabelSelectMaximumBorderColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectMaximumBorderColorHeader.Click
    End Sub

    'Minimum evet handlers
    Private Sub OnLabelSelectMinimumFontHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectMinimumFontHeader.Click
        DialogSelectFont.Font = TextBoxMinimumFontHeader.Font
    End Sub

    ''' <summary>
    ''' The minimum back color picker follows the maximum flow: OK stores the color in the measure,
    ''' Cancel keeps the old color, and the panels are redrawn either way.
    ''' </summary>
    Private Sub OnLabelSelectMinimumbackColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectMinimumBackColorHeader.Click
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TextBoxMinimumBackColorHeader.BackColor
        If (DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            TextBoxMinimumBackColorHeader.BackColor = DialogSelectColor.Color
            UpdateButtonStatus()
        End If

        InitialiseSelectedItem_1()
    End Sub

    ''' <summary>
    ''' The minimum fore color picker follows the same flow, and its result reaches the measure
    ''' through UpdateButtonStatus.
    ''' </summary>
    Private Sub OnLabelSelectMinimumForeColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectMinimumForeColorHeader.Click
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TextBoxMinimumForeColorHeader.BackColor
        If (DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            TextBoxMinimumForeColorHeader.BackColor = DialogSelectColor.Color
            UpdateButtonStatus()
        End If

        InitialiseSelectedItem_1()
    End Sub

    Private Sub OnLabelSelectMinimumBorderColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectMinimumBorderColorHeader.Click
    End Sub

    ''' <summary>
    ''' MouseRow and MouseCol are read before CheckValues can change anything. CheckValues runs once
    ''' to sync the panels with the clicked row, and again after a click in column 5 toggles that
    ''' row's checkbox, so IsExceptionDefined and the enabled group boxes follow the new state at
    ''' once. Clicks on the header row or the row-number column stop after the first sync. For
    ''' example, clicking an unchecked box in row 2 sets it to True and enables both threshold
    ''' panels for element 1.
    ''' </summary>
    Private Sub C1FlexSubstitutionList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles C1FlexSubstitutionList.MouseUp
        Dim Row As Integer
        Dim Col As Integer
        Dim Checked As Boolean

        Row = C1FlexSubstitutionList.MouseRow
        Col = C1FlexSubstitutionList.MouseCol

        CheckValues()

        If Row <= 0 Then Exit Sub
        If Col <= 0 Then Exit Sub

        ' Checkbox is clicked, invert value.
        If Col = 5 Then
            C1FlexSubstitutionList.Select(Row, Col)
            Checked = CType(C1FlexSubstitutionList.Item(Row, 5), Boolean)
            C1FlexSubstitutionList.Item(Row, 5) = Not Checked
        End If
        CheckValues()

    End Sub

    ''' <summary>
    ''' On every text change, a valid typed maximum is stored in the selected working copy. A "%" is
    ''' removed and the number divided by 100, so "25%" stores 0.25 and "1500" stores 1500. Invalid
    ''' text, or no selected row, leaves the stored maximum unchanged.
    ''' </summary>
    Private Sub C1MaximumValueTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1MaximumValue.TextChanged
        Dim tmpString As String = C1MaximumValue.Text
        Dim tmpValue As Double = CDbl(C1MaximumValue.Value)
        If Not (C1MaximumValue.Text Is Nothing) Then
            If IsNumericVariant(C1MaximumValue.Text) = True AndAlso Not (QueryMeasure Is Nothing) Then
                If (C1MaximumValue.Text.Contains("%")) Then
                    tmpString = Replace(tmpString, "%", "")
                    QueryMeasure.MaximumValue = CType(tmpString, Double) / 100
                Else
                    QueryMeasure.MaximumValue = CType(tmpString, Double)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the maximum handler: "10%" stores 0.1 as the minimum, and invalid text or no
    ''' selected row keeps the previous minimum.
    ''' </summary>
    Private Sub C1MinimumValueTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1MinimumValue.TextChanged
        Dim tmpString As String = C1MinimumValue.Text
        If Not (C1MinimumValue.Text Is Nothing) Then
            If IsNumericVariant(C1MinimumValue.Text) = True AndAlso Not (QueryMeasure Is Nothing) Then
                If (C1MinimumValue.Text.Contains("%")) Then
                    tmpString = Replace(tmpString, "%", "")
                    QueryMeasure.MinimumValue = CType(tmpString, Double) / 100
                Else
                    QueryMeasure.MinimumValue = CType(tmpString, Double)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles keys pressed in any child control, because the constructor enables KeyPreview. Enter
    ''' accepts only while the OK button is enabled, Escape cancels and F1 opens help.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If Not ButtonOk.Enabled Then Exit Sub
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub 'OnMeKeyDown

    ''' <summary>
    ''' Assigns the 16-pixel button images and the form icon; if any assignment throws, the later
    ''' ones are skipped without notice.
    ''' </summary>
    Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
            ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
            ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the checkbox state into the selected working copy, except while the constructor is
    ''' filling the panels.
    ''' </summary>
    Private Sub CheckBoxExcludeEmptyCells_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxExcludeEmptyCells.CheckStateChanged
        ' Prevent null reference
        If mvarFirstPass Then Exit Sub
        If QueryMeasure Is Nothing Then Exit Sub
        QueryMeasure.ExcludeEmptyCells = CheckBoxExcludeEmptyCells.Checked
    End Sub
End Class
End Namespace
