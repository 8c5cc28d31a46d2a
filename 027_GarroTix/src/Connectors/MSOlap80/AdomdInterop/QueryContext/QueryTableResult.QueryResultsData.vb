' Refreshes the data area of a C1FlexGrid in place from the cached array mvarDataArray, rewriting
' cell values and cell styles. ShowQueryResultsData sizes the grid, repaints striped rows or
' columns back to header styles, then takes one of several fill loops. The loop is chosen by the
' cube's server type, by whether KPI icons can be shown, and by whether measures lie on rows. Each
' loop starts a cell from the plain data style and swaps in a named per-measure style when one
' exists. When ImamLi_Cell_Property is set it then uses a shared combined style keyed by the
' cell's server colours and format. SetFullViewFilter1 types one column before its cells are
' filled.
#Region "Imports"
Option Explicit On


Imports GarroTix.Utility.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdInstance
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdSolution
Imports GarroTix.Orion.Core


Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdResult
Imports C1.Win.C1FlexGrid
Imports System.Runtime.InteropServices
Imports GarroTix.Controls
Imports C1.C1Preview

Imports C1.Win.C1FlexGridPrintable
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.Common.Tooltips
#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult


        Implements ITableResult

#Region "Disposable"
#End Region

#Region "Delegates"
#End Region


#Region "Public Methods"
        '01
        '////////////////////////////////////////////////////////////////////////////////////////////
        '
        'Name:          ShowQueryResultsData
        '
        'Parameters:    MyGridControl as C1FlexGrid, Boolean By Val, optional imagelist for
        '               client KPI defined 16 abd 32 resolution(only for non old style KPI)
        'Returns:       NA
        '
        'Description:   Only refresh data keep grid properties and Styles
        '    
        '
        '/////////////////////////////////////////////////////////////////////////////////////////////
        ''' <summary>
        ''' Refills values and styles in place. It returns at once when there is no column axis, and
        ''' hands over to ShowQueryResultsDataFast when there is no data array. When MyIncludeData
        ''' is False, only styles and formats are applied again.
        ''' </summary>
        Private Sub ShowQueryResultsData(ByRef MyGridControl As C1FlexGrid, _
                                         Optional ByVal MyIncludeData As Boolean = True,
                                         Optional ByRef MyImageList16KPI As ImageList = Nothing,
                                         Optional ByRef MyImageList32KPI As ImageList = Nothing,
                                         Optional ByVal PreskociAutoSize As Boolean = False)


            ' c_d_cell_style holds the combined style found or made for the current cell,
            ' this_c_d_cell_style the style finally given to the cell, and this_d_cell_style the
            ' plain data style that every cell is reset to.
            Dim c_d_cell_style As CellStyle = Nothing
            Dim current_row, current_col As Int32
            Dim this_c_d_cell_style, this_f_r_header_style, this_f_c_cell_style, this_d_cell_style As CellStyle
            Dim mergeactual As Int32
            Dim mergepreveous As Int32
            Dim mergerows As Int32
            Dim i_try_merge_now As Boolean = False
            Dim i_did_found_desired_end_of_merge As Boolean = False
            Dim i_need_to_merge As Boolean = False
            ' ThisFormatCell collects the text of the current cell's server colours and per-cell
            ' format; it becomes the middle part of the combined style's name.
            Dim ThisFormatCell As String = ""
            ' number receives the image index returned for KPI status and trend cells, where -1
            ' means no image.
            Dim number, p1, dimensions_length, rows_length_without_measures As Int32
            Dim rows, cols, row_counter, col_counter As Int32
            Dim thiscell As QueryTableCell
            Dim current_measure_caption As String = ""
            ' current_measure_formatstring carries the format put on the measure style in the
            ' measures-on-rows loop without cell properties.
            Dim current_measure_formatstring As String = ""


            this_c_d_cell_style = Nothing
            mergeactual = 0
            mergerows = 0
            mergepreveous = 0
            dimensions_length = 0
            ImaLiCellProperties = False
            i_did_found_desired_end_of_merge = False
            i_need_to_merge = False
            i_try_merge_now = False
            rows_length_without_measures = 0
            p1 = 0
            Dim FPCell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
            ' The KPI flag is cleared on every call before any exit, so a value left by an earlier
            ' fill does not carry into this one.
            mvarIsKPIdefined = False

            Try

                ' With no column axis the method returns before the grid is resized or painting is
                ' switched off, so nothing needs restoring.
                If mvarColumnAxis Is Nothing Then Exit Sub
                ' ShowQueryResultsDataFast receives every argument unchanged, and nothing more is
                ' done here in that case, not even the search and clipboard settings applied at
                ' the end.
                If mvarDataArray Is Nothing Then
                    ShowQueryResultsDataFast(MyGridControl, MyIncludeData, MyImageList16KPI, MyImageList32KPI, PreskociAutoSize)
                    Exit Sub
                End If

                ' Runs before the resize and before the style lookups below, so its effect is in
                ' place when they search the Styles collection by name.
                ClearSpecificGridStyles(MyGridControl)


                ' The summary counters start at zero for each fill.
                mvarSumRowCount = 0
                mvarSumColumnCount = 0

                With MyGridControl
                    ' The grid gets one row or column per result cell plus the fixed header rows
                    ' and columns; for example 4 data columns and 2 fixed columns give 6 grid
                    ' columns.
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount
                End With

                ' *** ************************************************************************
                ' *** 
                ' *** PREPARE THE COLUMNS AX MUST BE PREPARED BEFORE ADDING THEM TO FLEXGRID NOW 
                ' *** 
                ' *** ************************************************************************

                this_f_r_header_style = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                ' The three base styles are fetched once per call; this_d_cell_style is the
                ' starting style every data cell is reset to in each loop.
                this_f_c_cell_style = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                this_d_cell_style = StyleData(MyGridControl, "DataStyle")

                '****************************************************************
                '*  BEGIN :: Added 2004.12.29 12 36
                '*
                '*  Reseting conditional format Style for rows
                '*  and columns that used Stripes if it occured
                '***************************************************************
                If bDidWeHaveStripesRow Then
                    ' Row stripes are undone by repainting with the fixed column style, and the
                    ' flag is cleared so this repaint happens only once per striping.
                    RepaintRowsAfterStripes_Fast(MyGridControl, this_f_c_cell_style)
                    bDidWeHaveStripesRow = False
                End If
                If DidWeHaveStripesCol Then
                    ' Column stripes are undone the same way with the fixed row style; the two
                    ' flags are checked independently, so both can be undone in one call.
                    RepaintColsAfterStripes_Fast(MyGridControl, this_f_r_header_style)

                    DidWeHaveStripesCol = False
                End If
                '****************************************************************
                '*  END :: Added 2004.12.29 12 36
                '***************************************************************

                '****************************************************************
                '
                ' NON SIMPLE  TABLE CASE WITH REAL DATA
                '
                '****************************************************************

                Select Case mvarSelectedCube.ServerType
                    ' These four server types share one loop. OEBUCube has its own loops below,
                    ' and any other server type fills no cells but still runs the finalize and
                    ' grid settings after the Select.
                    Case OlapServerType.SSAS2000, OlapServerType.SSAS2005, OlapServerType.MsmdPmdHm, OlapServerType.MsmdPmd
                        ' MeasuresPrepare runs only when the query has at least one measure; an
                        ' exception it raises here ends the whole fill through the outer Catch,
                        ' unlike the OEBUCube case.
                        If Me.QueryMeasures IsNot Nothing AndAlso Me.QueryMeasures.Count > 0 Then
                            MeasuresPrepare()
                        End If
                        With MyGridControl

                            ' Painting is switched off for the cell loop and turned back on after
                            ' the Select, or in the Catch if the fill fails.
                            .Redraw = False
                            AllowMerge(MyGridControl)
                            ' rows and cols are grid indices offset by the fixed header counts,
                            ' while row_counter and col_counter only count passes. With 2 fixed
                            ' rows and 1 fixed column the first data cell is grid cell (2, 1), and
                            ' mvarDataArray is read at that same index, so the array is laid out
                            ' in grid coordinates.
                            rows = mvarFixedRowCount
                            For row_counter = 0 To mvarRowCount - 1
                                cols = mvarFixedColumnCount
                                For col_counter = 0 To mvarColumnCount - 1
                                    thiscell = Nothing
                                    ' Each cell starts again from the plain data style so a
                                    ' measure or combined style chosen for the previous cell does
                                    ' not carry over.
                                    this_c_d_cell_style = this_d_cell_style
                                    If MyIncludeData Then
                                        ' DirectCast accepts a Nothing element but throws for any
                                        ' other type that is not a QueryTableCell, which ends the
                                        ' fill through the outer Catch.
                                        thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                        If thiscell IsNot Nothing Then
                                            ' The preformatted text is used only when it exists,
                                            ' unformatted display is off and the cell has no
                                            ' server format of its own; a cell with its own format
                                            ' shows its raw value, which the combined style's
                                            ' Format then formats.
                                            If thiscell.FormattedValueOriginal IsNot Nothing AndAlso _
                                                Not IsNonFormatedValue AndAlso _
                                                    Not thiscell.DaLiImaServerFormatSingleCell Then
                                                .Item(rows, cols) = thiscell.FormattedValueOriginal
                                            ElseIf thiscell.ValueOriginal IsNot Nothing Then
                                                .Item(rows, cols) = thiscell.ValueOriginal
                                            Else
                                                ' A cell whose formatted text and value are both
                                                ' Nothing gets Nothing, while a position with no
                                                ' cell object at all gets an empty string.
                                                .Item(rows, cols) = Nothing
                                            End If
                                        Else
                                            .Item(rows, cols) = ""
                                        End If
                                    End If
                                    '12457
                                    'this was missing causing NumberFormat problem 

                                    '2010.06.14. 15:34
                                    If thiscell Is Nothing Then
                                        ' When values were skipped because MyIncludeData is False,
                                        ' the cell is read here so its styles are still applied;
                                        ' for an empty position this second read again yields
                                        ' Nothing.
                                        thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                    End If
                                    If thiscell IsNot Nothing Then
                                        ' The per-measure style is looked up by the cell's measure
                                        ' caption plus _MeasureStyle; when no such style exists
                                        ' the cell keeps the plain data style.
                                        If .Styles.Item(thiscell.CellMeasureCaption & _
                                                        "_" & "MeasureStyle") IsNot Nothing Then
                                            this_c_d_cell_style = .Styles.Item(thiscell.CellMeasureCaption & _
                                                        "_" & "MeasureStyle")
                                            ' The Format is written to the named style object
                                            ' itself, so every cell carrying that style displays
                                            ' with this measure's FormatStringToUse.
                                            this_c_d_cell_style.Format = thiscell.QueryMeasure.FormatStringToUse
                                        End If
                                    End If
                                    '************************************************

                                    If ImamLi_Cell_Property Then
                                        ' this_c_d_cell_style is shared by many cells, so the
                                        ' cell's colours and format go only onto the combined
                                        ' style found or created below.
                                        c_d_cell_style = this_c_d_cell_style
                                        ' ThisFormatCell is rebuilt from empty for every cell so
                                        ' the key reflects only this cell's server properties.
                                        ThisFormatCell = ""
                                        number = 0
                                        ' For an empty position no key is built and the cell gets
                                        ' the measure or data style unchanged.
                                        If thiscell IsNot Nothing Then
                                            If thiscell.DaLiImaServerBackColor Then
                                                ThisFormatCell = ThisFormatCell & "B" & thiscell.ServerBackColor.ToString
                                            End If
                                            If thiscell.DaLiImaServerForeColor Then
                                                ThisFormatCell = ThisFormatCell & "F" & thiscell.ServerForeColor.ToString
                                            End If
                                            If thiscell.DaLiImaServerFormatSingleCell Then
                                                ThisFormatCell = ThisFormatCell & thiscell.ServerFormatPerSingleCell
                                            End If

                                            ' Cells with the same back colour, fore colour,
                                            ' per-cell format and measure share one style. The key
                                            ' joins the ToString text of each property that is
                                            ' set, the colours marked "B" and "F", in that order,
                                            ' then "_" and CellMeasure. For
                                            ' example, a cell with only a back colour and format
                                            ' "0.00" gets "This_C_P_B" & back colour text & "0.00"
                                            ' & "_" & CellMeasure. A cell with none of them gets
                                            ' "This_C_P__" & CellMeasure.
                                            If .Styles.Item("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure) IsNot Nothing Then
                                                c_d_cell_style = .Styles.Item("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure)
                                            Else
                                                ' The new style is based on this_c_d_cell_style and
                                                ' then takes the cell's colours and format.
                                                c_d_cell_style = .Styles.Add("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure, this_c_d_cell_style)
                                                If thiscell.DaLiImaServerBackColor Then c_d_cell_style.BackColor = thiscell.ServerBackColor
                                                If thiscell.DaLiImaServerForeColor Then c_d_cell_style.ForeColor = thiscell.ServerForeColor
                                                If thiscell.DaLiImaServerFormatSingleCell Then c_d_cell_style.Format = thiscell.ServerFormatPerSingleCell
                                            End If
                                        End If
                                        ' From here on the combined style, or the base style when
                                        ' the position was empty, is what SetCellStyle receives.
                                        this_c_d_cell_style = c_d_cell_style
                                    End If
                                    ' Every data cell, empty or not, gets a style set, so each
                                    ' position's style from the previous fill is replaced.
                                    .SetCellStyle(rows, cols, this_c_d_cell_style)
                                    cols += 1
                                Next
                                rows += 1
                            Next
                        End With


                    ' OEBUCube chooses between an icon loop and the full-view loops that show
                    ' values as text.
                    Case OlapServerType.OEBUCube '---------           ' See below OEBU USE CASE
                        '**************
                        '
                        ' OEBU USE CASE
                        '
                        '**************
                        mvarIsKPIdefined = False
                        ' Here a failure in MeasuresPrepare is caught and only clears
                        ' mvarIsKPIdefined, so the fill goes on.
                        Try
                            If Me.QueryMeasures IsNot Nothing AndAlso Me.QueryMeasures.Count > 0 Then
                                MeasuresPrepare()
                            End If
                        Catch ex As Exception
                            mvarIsKPIdefined = False
                        End Try
                        ' Icons are drawn only when IsKPIdefined is True, both image lists are
                        ' given and IsShowIconsonGrid allows it; otherwise the full-view loops in
                        ' the Else run.
                        If IsKPIdefined AndAlso MyImageList16KPI IsNot Nothing AndAlso _
                                MyImageList32KPI IsNot Nothing AndAlso IsShowIconsonGrid(MyGridControl) Then
                            With MyGridControl

                                .Redraw = False
                                AllowMerge(MyGridControl)
                                rows = mvarFixedRowCount
                                For row_counter = 0 To mvarRowCount - 1
                                    cols = mvarFixedColumnCount
                                    For col_counter = 0 To mvarColumnCount - 1
                                        thiscell = Nothing
                                        this_c_d_cell_style = this_d_cell_style


                                        If MyIncludeData Then
                                            thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                            If thiscell IsNot Nothing Then
                                                ' Cells whose measure has a KPI may show an icon;
                                                ' cells of other measures take the text path in the
                                                ' Else below.
                                                If Me.QueryMeasures.Item(thiscell.CellMeasure) IsNot Nothing AndAlso _
                                                            Me.QueryMeasures.Item(thiscell.CellMeasure).KPI IsNot Nothing Then

                                                    ' The measure style is fetched before the value is
                                                    ' set, so the icon alignment below is written onto
                                                    ' that style when it exists.
                                                    If .Styles.Item(thiscell.CellMeasureCaption & _
                                                                    "_" & "MeasureStyle") IsNot Nothing Then
                                                        this_c_d_cell_style = .Styles.Item(thiscell.CellMeasureCaption & _
                                                                    "_" & "MeasureStyle")
                                                    End If
                                                    ' Only numeric cells with a value are mapped to
                                                    ' icons; a KPI cell whose value is Nothing or not
                                                    ' numeric is shown as an empty string.
                                                    If thiscell.ValueOriginal IsNot Nothing AndAlso thiscell.IsNumericCell Then
                                                        ' Select Case True takes the first matching flag, so
                                                        ' a measure marked as both status and trend is
                                                        ' treated as status.
                                                        Select Case True
                                                            Case Me.QueryMeasures.Item(thiscell.CellMeasure).IsKPIStatus
                                                                ' CInt rounds the value to the nearest integer,
                                                                ' halves to even, before the lookup: 1.6 becomes 2
                                                                ' and 2.5 becomes 2. A value outside the Int32 range
                                                                ' throws and ends the fill through the outer Catch.
                                                                number = Me.GetStatusIndex32(Me.QueryMeasures.Item(thiscell.CellMeasure).KPI, _
                                                                        CInt(thiscell.ValueOriginal))
                                                                ' An index of -1 means no image; the raw value is
                                                                ' shown instead. Otherwise the text is cleared and
                                                                ' the image at that index in MyImageList32KPI is
                                                                ' drawn in the cell.
                                                                If number <> -1 Then
                                                                    .Item(rows, cols) = ""
                                                                    .SetCellImage(rows, cols, MyImageList32KPI.Images(number))
                                                                    ' ImageAlign is set on the current style object,
                                                                    ' which is the measure style when one was found,
                                                                    ' otherwise the plain data style.
                                                                    this_c_d_cell_style.ImageAlign = ImageAlignEnum.CenterCenter
                                                                Else
                                                                    .Item(rows, cols) = thiscell.ValueOriginal
                                                                End If
                                                            ' Trend cells follow the same rules, with the index
                                                            ' taken from GetTrendIndex32.
                                                            Case Me.QueryMeasures.Item(thiscell.CellMeasure).IsKPITrend
                                                                number = Me.GetTrendIndex32(Me.QueryMeasures.Item(thiscell.CellMeasure).KPI, _
                                                                        CInt(thiscell.ValueOriginal))
                                                                If number <> -1 Then
                                                                    .Item(rows, cols) = ""
                                                                    .SetCellImage(rows, cols, MyImageList32KPI.Images(number))
                                                                    this_c_d_cell_style.ImageAlign = ImageAlignEnum.CenterCenter
                                                                Else
                                                                    .Item(rows, cols) = thiscell.ValueOriginal
                                                                End If
                                                            ' A KPI measure that is neither status nor trend
                                                            ' shows its raw value, not formatted text.
                                                            Case Else
                                                                .Item(rows, cols) = thiscell.ValueOriginal
                                                        End Select
                                                    Else
                                                        .Item(rows, cols) = ""
                                                    End If

                                                Else
                                                    ' Non-KPI cells here prefer the formatted text
                                                    ' without checking IsNonFormatedValue or a per-cell
                                                    ' server format, and a cell with no value gets an
                                                    ' empty string rather than Nothing.
                                                    If thiscell.FormattedValueOriginal IsNot Nothing Then
                                                        .Item(rows, cols) = thiscell.FormattedValueOriginal
                                                    ElseIf thiscell.ValueOriginal IsNot Nothing Then
                                                        .Item(rows, cols) = thiscell.ValueOriginal
                                                    Else
                                                        .Item(rows, cols) = ""
                                                    End If
                                                End If
                                            Else
                                                .Item(rows, cols) = ""
                                            End If
                                        End If
                                        '12457
                                        'this was missing causing NumberFormat problem 
                                        '2010.06.14. 15:34
                                        If thiscell Is Nothing Then
                                            ' As in the first loop, a cell skipped when
                                            ' MyIncludeData is False is read here so its styles
                                            ' still apply.
                                            thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                        End If
                                        If thiscell IsNot Nothing Then
                                            If .Styles.Item(thiscell.CellMeasureCaption & _
                                                            "_" & "MeasureStyle") IsNot Nothing Then
                                                this_c_d_cell_style = .Styles.Item(thiscell.CellMeasureCaption & _
                                                            "_" & "MeasureStyle")
                                                ' Only Format is replaced here; an ImageAlign set
                                                ' above on the same style object stays as it was.
                                                this_c_d_cell_style.Format = thiscell.QueryMeasure.FormatStringToUse
                                            End If
                                        End If
                                        '************************************************

                                        If ImamLi_Cell_Property Then
                                            c_d_cell_style = this_c_d_cell_style
                                            ThisFormatCell = ""
                                            number = 0
                                            If thiscell IsNot Nothing Then
                                                If thiscell.DaLiImaServerBackColor Then
                                                    ThisFormatCell = ThisFormatCell & "B" & thiscell.ServerBackColor.ToString
                                                End If
                                                If thiscell.DaLiImaServerForeColor Then
                                                    ThisFormatCell = ThisFormatCell & "F" & thiscell.ServerForeColor.ToString
                                                End If
                                                If thiscell.DaLiImaServerFormatSingleCell Then
                                                    ThisFormatCell = ThisFormatCell & thiscell.ServerFormatPerSingleCell
                                                End If

                                                If .Styles.Item("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure) IsNot Nothing Then
                                                    c_d_cell_style = .Styles.Item("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure)
                                                Else
                                                    c_d_cell_style = .Styles.Add("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure, this_c_d_cell_style)
                                                    If thiscell.DaLiImaServerBackColor Then c_d_cell_style.BackColor = thiscell.ServerBackColor
                                                    If thiscell.DaLiImaServerForeColor Then c_d_cell_style.ForeColor = thiscell.ServerForeColor
                                                    If thiscell.DaLiImaServerFormatSingleCell Then c_d_cell_style.Format = thiscell.ServerFormatPerSingleCell
                                                End If
                                            End If
                                            this_c_d_cell_style = c_d_cell_style
                                        End If
                                        .SetCellStyle(rows, cols, this_c_d_cell_style)
                                        cols += 1
                                    Next
                                    rows += 1
                                Next
                                ' Of the fill loops here, only this one calls
                                ' AutoSizeColAndRedrawGrid, passing PreskociAutoSize through
                                ' unchanged.
                                AutoSizeColAndRedrawGrid(MyGridControl, PreskociAutoSize)
                            End With
                        Else
                            With MyGridControl

                                .Redraw = False
                                AllowMerge(MyGridControl)
                                ' The measure layout decides the loop order: when measures are not
                                ' on rows the cells are filled row by row; when they are on rows
                                ' they are filled column by column so SetFullViewFilter1 can type
                                ' each column before its cells are written.
                                If MeasuresAxisPosition <> AxisPositionValue.On_Rows Then
                                    rows = mvarFixedRowCount
                                    For row_counter = 0 To mvarRowCount - 1
                                        cols = mvarFixedColumnCount
                                        For col_counter = 0 To mvarColumnCount - 1
                                            thiscell = Nothing
                                            this_c_d_cell_style = this_d_cell_style
                                            If MyIncludeData Then
                                                thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                                ' SetCellValueFullView decides the value shown for
                                                ' this cell; the styles are then chosen in the same
                                                ' order as in the first loop.
                                                SetCellValueFullView(MyGridControl, thiscell, rows, cols)
                                            End If
                                            '12457
                                            'this was missing causing NumberFormat problem 
                                            '2010.06.14. 15:34
                                            If thiscell Is Nothing Then
                                                thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                            End If
                                            If thiscell IsNot Nothing Then
                                                If .Styles.Item(thiscell.CellMeasureCaption & _
                                                                "_" & "MeasureStyle") IsNot Nothing Then
                                                    this_c_d_cell_style = .Styles.Item(thiscell.CellMeasureCaption & _
                                                                "_" & "MeasureStyle")
                                                    this_c_d_cell_style.Format = thiscell.QueryMeasure.FormatStringToUse
                                                End If
                                            End If
                                            '************************************************

                                            If ImamLi_Cell_Property Then
                                                c_d_cell_style = this_c_d_cell_style
                                                ThisFormatCell = ""
                                                number = 0
                                                If thiscell IsNot Nothing Then
                                                    If thiscell.DaLiImaServerBackColor Then
                                                        ThisFormatCell = ThisFormatCell & "B" & thiscell.ServerBackColor.ToString
                                                    End If
                                                    If thiscell.DaLiImaServerForeColor Then
                                                        ThisFormatCell = ThisFormatCell & "F" & thiscell.ServerForeColor.ToString
                                                    End If
                                                    If thiscell.DaLiImaServerFormatSingleCell Then
                                                        ThisFormatCell = ThisFormatCell & thiscell.ServerFormatPerSingleCell
                                                    End If

                                                    If .Styles.Item("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure) IsNot Nothing Then
                                                        c_d_cell_style = .Styles.Item("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure)
                                                    Else
                                                        ' The new combined style is based on c_d_cell_style,
                                                        ' which at this point still holds the measure or
                                                        ' data style from above.
                                                        c_d_cell_style = .Styles.Add("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure, c_d_cell_style)
                                                        If thiscell.DaLiImaServerBackColor Then c_d_cell_style.BackColor = thiscell.ServerBackColor
                                                        If thiscell.DaLiImaServerForeColor Then c_d_cell_style.ForeColor = thiscell.ServerForeColor
                                                        If thiscell.DaLiImaServerFormatSingleCell Then c_d_cell_style.Format = thiscell.ServerFormatPerSingleCell
                                                    End If
                                                End If
                                                this_c_d_cell_style = c_d_cell_style
                                            End If
                                            .SetCellStyle(rows, cols, this_c_d_cell_style)

                                            cols += 1
                                        Next
                                        rows += 1
                                    Next
                                Else
                                    ' With measures on rows, ImamLi_Cell_Property picks between a
                                    ' loop that builds combined styles and one that only uses
                                    ' measure styles.
                                    If ImamLi_Cell_Property Then
                                        cols = mvarFixedColumnCount
                                        For col_counter = 0 To mvarColumnCount - 1
                                            current_measure_formatstring = ""
                                            rows = mvarFixedRowCount
                                            ' The column's DataType and Format are set once,
                                            ' before any of its cells is written.
                                            SetFullViewFilter1(MyGridControl, cols)
                                            For row_counter = 0 To mvarRowCount - 1
                                                c_d_cell_style = Nothing
                                                thiscell = Nothing
                                                this_c_d_cell_style = this_d_cell_style
                                                If MyIncludeData Then
                                                    thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                                    SetCellValueFullView(MyGridControl, thiscell, rows, cols)
                                                End If
                                                '12457
                                                'this was missing causing NumberFormat problem 
                                                '2010.06.14. 15:34
                                                If thiscell Is Nothing Then
                                                    thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                                End If
                                                If thiscell IsNot Nothing Then
                                                    If .Styles.Item(thiscell.CellMeasureCaption & _
                                                                    "_" & "MeasureStyle") IsNot Nothing Then
                                                        this_c_d_cell_style = .Styles.Item(thiscell.CellMeasureCaption & _
                                                                    "_" & "MeasureStyle")
                                                        this_c_d_cell_style.Format = thiscell.QueryMeasure.FormatStringToUse
                                                    End If
                                                End If
                                                '************************************************

                                                c_d_cell_style = this_c_d_cell_style
                                                ' The combined style step runs for every cell here
                                                ' without a further check, since
                                                ' ImamLi_Cell_Property was already tested for the
                                                ' whole loop.
                                                ThisFormatCell = ""
                                                number = 0
                                                If thiscell IsNot Nothing Then
                                                    If thiscell.DaLiImaServerBackColor Then
                                                        ThisFormatCell = ThisFormatCell & "B" & thiscell.ServerBackColor.ToString
                                                    End If
                                                    If thiscell.DaLiImaServerForeColor Then
                                                        ThisFormatCell = ThisFormatCell & "F" & thiscell.ServerForeColor.ToString
                                                    End If
                                                    If thiscell.DaLiImaServerFormatSingleCell Then
                                                        ThisFormatCell = ThisFormatCell & thiscell.ServerFormatPerSingleCell
                                                    End If

                                                    If .Styles.Item("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure) IsNot Nothing Then
                                                        c_d_cell_style = .Styles.Item("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure)
                                                    Else
                                                        c_d_cell_style = .Styles.Add("This_C_P_" & ThisFormatCell & "_" & thiscell.CellMeasure, c_d_cell_style)
                                                        If thiscell.DaLiImaServerBackColor Then c_d_cell_style.BackColor = thiscell.ServerBackColor
                                                        If thiscell.DaLiImaServerForeColor Then c_d_cell_style.ForeColor = thiscell.ServerForeColor
                                                        If thiscell.DaLiImaServerFormatSingleCell Then c_d_cell_style.Format = thiscell.ServerFormatPerSingleCell
                                                    End If
                                                End If
                                                this_c_d_cell_style = c_d_cell_style
                                                .SetCellStyle(rows, cols, this_c_d_cell_style)
                                                rows += 1
                                            Next
                                            cols += 1
                                        Next
                                    Else
                                        ' Without cell properties no combined styles are made;
                                        ' each cell gets its measure style, with a Format decided
                                        ' by which value was shown.
                                        cols = mvarFixedColumnCount
                                        For col_counter = 0 To mvarColumnCount - 1
                                            rows = mvarFixedRowCount
                                            SetFullViewFilter1(MyGridControl, cols)
                                            ' The format string is reset for each column but
                                            ' carries from row to row within it: a cell whose
                                            ' formatted text and value are both Nothing keeps the
                                            ' previous row's format.
                                            current_measure_formatstring = ""
                                            For row_counter = 0 To mvarRowCount - 1
                                                thiscell = Nothing
                                                this_c_d_cell_style = this_d_cell_style
                                                If MyIncludeData Then
                                                    thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                                    If thiscell IsNot Nothing Then
                                                        ' Showing preformatted text clears the format, and
                                                        ' showing the raw value uses the measure's
                                                        ' FormatStringToUse. For example, formatted text
                                                        ' 1,234.00 with IsNonFormatedValue False gives an
                                                        ' empty format, while with IsNonFormatedValue True
                                                        ' the raw 1234 is shown with FormatStringToUse.
                                                        If thiscell.FormattedValueOriginal IsNot Nothing AndAlso _
                                                            Not IsNonFormatedValue Then
                                                            .Item(rows, cols) = thiscell.FormattedValueOriginal
                                                            current_measure_formatstring = ""
                                                        ElseIf thiscell.ValueOriginal IsNot Nothing Then
                                                            .Item(rows, cols) = thiscell.ValueOriginal
                                                            current_measure_formatstring = thiscell.QueryMeasure.FormatStringToUse
                                                        Else
                                                            .Item(rows, cols) = Nothing
                                                        End If
                                                    Else
                                                        .Item(rows, cols) = ""
                                                    End If
                                                End If
                                                '12457
                                                'this was missing causing NumberFormat problem 
                                                If thiscell Is Nothing Then
                                                    ' With MyIncludeData False no value was written, so
                                                    ' the format comes from the measure, as it does for
                                                    ' a raw value.
                                                    thiscell = DirectCast(mvarDataArray.GetValue(rows, cols), QueryTableCell)
                                                    If thiscell IsNot Nothing Then
                                                        current_measure_formatstring = thiscell.QueryMeasure.FormatStringToUse
                                                    End If
                                                End If
                                                If thiscell IsNot Nothing Then
                                                    If .Styles.Item(thiscell.CellMeasureCaption & _
                                                                    "_" & "MeasureStyle") IsNot Nothing Then
                                                        this_c_d_cell_style = .Styles.Item(thiscell.CellMeasureCaption & _
                                                                    "_" & "MeasureStyle")
                                                        ' The format reaches only cells whose measure has a
                                                        ' named style; other cells keep the plain data
                                                        ' style.
                                                        this_c_d_cell_style.Format = current_measure_formatstring
                                                    End If
                                                End If
                                                '************************************************

                                                .SetCellStyle(rows, cols, this_c_d_cell_style)

                                                rows += 1
                                            Next
                                            cols += 1
                                        Next
                                    End If
                                End If
                            End With


                        End If
                End Select


                '****************
                ' OEBU USE CASE END
                '****************

                ShowQueryTableResult_Finalize(MyGridControl)

                'AutoSearch is changed to EXTENDED because of speed
                'BUT it influenced to grouping funtionality
                'SO after button click we reset this switch
                'for speed to more.
                With MyGridControl
                    .AutoSearch = AutoSearchEnum.FromCursor
                    .AutoClipboard = True
                    .ClipboardCopyMode = ClipboardCopyModeEnum.None
                    ' Painting resumes once, after all values and styles are in place, giving a
                    ' single repaint.
                    .Redraw = True
                End With
            Catch ex As Exception
                ' The exception is not rethrown. The caller returns normally with whatever cells
                ' were written before the failure. Only painting is restored, and the search and
                ' clipboard settings above are skipped.
                MyGridControl.Redraw = True
            End Try
        End Sub

        ''' <summary>
        ''' Sets the DataType and Format of every data column from the measure that
        ''' GetMeasureForColumnFullView finds for it, falling back to Decimal with #0.00. Fixed
        ''' columns 1 to mvarFixedColumnCount - 1 become string columns with no format. For example,
        ''' 2 fixed and 3 data columns type columns 2, 3 and 4 by measure and make column 1 a string
        ''' column.
        ''' </summary>
        Private Sub SetFullViewFilter(ByRef ThisControl As C1FlexGrid)
            Dim ThisMeasure As QueryMeasure = Nothing
            Dim counter As Int32 = 0
            Dim thiscol As Int32 = 0

            ' thiscol starts at the first data column and advances one step with each pass of
            ' counter.
            thiscol = mvarFixedColumnCount
            For counter = 0 To mvarColumnCount - 1
                ThisMeasure = GetMeasureForColumnFullView(ThisControl, thiscol)
                If ThisMeasure IsNot Nothing Then
                    ThisControl.Cols(thiscol).DataType = ThisMeasure.MeasureSystemType
                    ThisControl.Cols(thiscol).Format = ThisMeasure.FormatStringOriginal
                Else
                    ' A column with no measure is treated as a decimal with two places, so 3.456
                    ' displays as 3.46 and 0.5 as 0.50.
                    ThisControl.Cols(thiscol).DataType = GetType(Decimal)
                    ThisControl.Cols(thiscol).Format = "#0.00"
                End If
                thiscol += 1
            Next
            ' The loop starts at 1, so column 0 keeps its DataType and Format; with one fixed
            ' column it does not run at all.
            For counter = 1 To mvarFixedColumnCount - 1
                ThisControl.Cols(counter).DataType = GetType(String)
                ThisControl.Cols(counter).Format = ""
            Next
        End Sub

        ''' <summary>
        ''' Types the single grid column col, as SetFullViewFilter does for all data columns. The
        ''' three branches cover every combination of IsNonFormatedValue and ImamLi_CellProperties,
        ''' so the column is always set. With either flag True it is typed by its measure, or as
        ''' Decimal with #0.00. Otherwise it becomes a string column with no format.
        ''' </summary>
        Private Sub SetFullViewFilter1(ByRef ThisControl As C1FlexGrid, ByVal col As Int32)
            Dim ThisMeasure As QueryMeasure = Nothing
            Dim counter As Int32 = 0
            Dim thiscol As Int32 = 0

            thiscol = col
            ' Raw values are shown in this case, so the column takes the measure's system type and
            ' original format string.
            If IsNonFormatedValue Then
                ThisMeasure = GetMeasureForColumnFullView(ThisControl, thiscol)
                If ThisMeasure IsNot Nothing Then
                    ThisControl.Cols(thiscol).DataType = ThisMeasure.MeasureSystemType
                    ThisControl.Cols(thiscol).Format = ThisMeasure.FormatStringOriginal
                Else
                    ThisControl.Cols(thiscol).DataType = GetType(Decimal)
                    ThisControl.Cols(thiscol).Format = "#0.00"
                End If
            ElseIf Not IsNonFormatedValue AndAlso ImamLi_CellProperties Then
                ThisMeasure = GetMeasureForColumnFullView(ThisControl, thiscol)
                If ThisMeasure IsNot Nothing Then
                    ThisControl.Cols(thiscol).DataType = ThisMeasure.MeasureSystemType
                    ThisControl.Cols(thiscol).Format = ThisMeasure.FormatStringOriginal
                Else
                    ThisControl.Cols(thiscol).DataType = GetType(Decimal)
                    ThisControl.Cols(thiscol).Format = "#0.00"
                End If
            ElseIf Not IsNonFormatedValue AndAlso Not ImamLi_CellProperties Then
                ThisControl.Cols(thiscol).DataType = GetType(String)
                ThisControl.Cols(thiscol).Format = ""
            End If
        End Sub
#End Region

    End Class
End Namespace
#Region "Help for Blog"




#End Region
