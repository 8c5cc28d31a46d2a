' Fills a C1FlexGrid with the data cells of a query result and styles each one, reading the ADOMD
' Cell objects already stored as user data in the grid's data cells. It sizes the grid from the
' fixed and data row and column counts, fetches the header and data styles, and undoes stripe
' colouring left by an earlier run. Then the work splits by the cube's server type: the 2008 to
' 2014 types share one path, 2005 has its own, and any other type leaves the data cells untouched.
' Each path reads the cell properties from the first data cell, walks the data area by rows or by
' columns as MeasuresAxisPosition says, and finds the measure with GetFastQueryMeasure. It writes
' values through SetCellValue and gives each cell a per-measure style, or a derived named style
' when cell properties exist. The 2005 path can also swap KPI status and trend values for icons,
' and finalization and grid options always run last.
Imports System.Drawing
Imports System.Windows.Forms

Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Imports GarroTix.Utility
Imports GarroTix.WinForms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimension
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region "********FUNCTIONS******FAST"
        ''' <summary>
        ''' MyIncludeData decides whether SetCellValue writes values; when it is False, cells are
        ''' only styled. The two KPI image lists are read only on the 2005 path, and only when both
        ''' are supplied. PreskociAutoSize is passed through unchanged to AutoSizeColAndRedrawGrid.
        ''' </summary>
        Friend Overloads Sub ShowQueryResultsDataFast(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = True, Optional ByRef MyImageList16KPI As ImageList = Nothing, Optional ByRef MyImageList32KPI As ImageList = Nothing, Optional ByVal PreskociAutoSize As Boolean = False)
            ' Declared at method scope so that both 2005 branches can fill it with the "This_C_P_"
            ' style built for the current cell.
            Dim CellPropertiesStyle As CellStyle = Nothing
            ' Cleared on every call so that a KPI found in an earlier result cannot switch on icon
            ' drawing for this one.
            mvarIsKPIdefined = False

            ' These property positions are found again below by scanning the first data cell, so
            ' values from a previous result are cleared first.
            BackColorIndex = Nothing
            ForeColorIndex = Nothing
            FontSizeIndex = Nothing
            FormatIndex = Nothing

            ' Becomes True only when the scan below finds at least one of the back colour, fore
            ' colour, font size or format-string properties.
            ImaLiCellProperties = False
            Dim NumberOfCellProperties As Integer
            ' These local flags record which of the watched properties the first data cell
            ' carries. The positions found for that cell are then used for every cell in the grid.
            Dim ImaLiCellPropertyBackColor As Boolean = False
            Dim ImaLiCellPropertyForeColor As Boolean = False
            Dim ImaLiCellPropertyFontSize As Boolean = False
            ' The fallback styles for row headers, column headers and data cells, fetched once
            ' below and reused for every cell.
            Dim DodatniIlevelStyle As CellStyle
            Dim DodatniColumnStyle As CellStyle
            Dim DodatniMeasureStyle As CellStyle
            Dim DidWeHaveStripesRow As Boolean = False

            Try
                Dim i As Integer
                Dim j As Integer

                ' Called before the grid is resized or any data style is looked up or created in
                ' this method.
                ClearSpecificGridStyles(MyGridControl)

                Dim MyCell As Cell
                Dim CelijaProperty As Cell = Nothing
                Dim MerenaMjera As QueryMeasure
                Dim MyMeasureStyle As CellStyle

                ' Without a column axis there is nothing to lay out. The method returns before the
                ' grid is resized and before Redraw is touched.
                If mvarColumnAxis Is Nothing Then Exit Sub

                ' The sum counters start from zero on every fill.
                mvarSumRowCount = 0
                mvarSumColumnCount = 0
                ' The formats the cells are drawn in (short, non-formatted, user) chosen from the current flags, as ShowQueryResultsData does.
                If Me.QueryMeasures IsNot Nothing AndAlso Me.QueryMeasures.Count > 0 Then MeasuresPrepare()

                With MyGridControl
                    ' mvarFixedColumnCount is also the index of the first data column, and
                    ' mvarFixedRowCount is the index of the first data row. Every loop below
                    ' starts at those two indices.
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount

                    ' Unless CPVersion1 is "2.0", the header columns are frozen so they stay
                    ' visible while scrolling sideways. No rows are frozen.
                    If CPVersion1 <> "2.0" Then
                        .AllowFreezing = AllowFreezingEnum.Both
                        .Cols.Frozen = mvarFixedColumnCount
                        .Rows.Frozen = 0
                    End If

                End With

                ' These styles are looked up by name on this grid. A data cell keeps
                ' DodatniMeasureStyle whenever no measure-specific style is found for it.
                DodatniIlevelStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                DodatniColumnStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                DodatniMeasureStyle = StyleData(MyGridControl, "DataStyle")

                ' The repaint runs once after stripes were applied, and the flag is then cleared
                ' so the next fill does not repaint again.
                If bDidWeHaveStripesRow = True Then
                    RepaintRowsAfterStripes_Fast(MyGridControl, DodatniColumnStyle)
                    bDidWeHaveStripesRow = False
                End If

                ' Column stripes are handled the same way, but the repaint is given the row-header
                ' style instead of the column-header style.
                If DidWeHaveStripesCol = True Then
                    RepaintColsAfterStripes_Fast(MyGridControl, DodatniIlevelStyle)
                    DidWeHaveStripesCol = False
                End If
                ' Each supported server type has its own path. A type not listed here skips all
                ' cell filling and styling and goes straight to finalization.
                Select Case mvarSelectedCube.ServerType
                    Case OlapServerType.OlapServerType_SQL_2008R2, OlapServerType.OlapServerType_SQL_2008, OlapServerType.OlapServerType_SQL_2012, OlapServerType.OlapServerType_SQL_2014
                        '*******LOADING CELL PROPERTIES INFORMATION********************

                        Dim NoviMeasureStyle As CellStyle = Nothing

                        Dim MySTR As String = ""
                        Try
                            ' mvarIsKPIdefined becomes True as soon as any measure reports a KPI,
                            ' and later measures cannot set it back to False.
                            If (Not Me.QueryMeasures Is Nothing) AndAlso (Me.QueryMeasures.Count > 0) Then
                                For Each MerenaMjera In Me.QueryMeasures
                                    MerenaMjera.ExtractKPIInfo(mvarSelectedCube)
                                    If mvarIsKPIdefined = False Then
                                        mvarIsKPIdefined = Not MerenaMjera.KPI Is Nothing
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                        End Try

                        ' Nothing is drawn on this path unless there is a fixed header row and the
                        ' cellset holds at least one cell.
                        If mvarFixedRowCount > 0 AndAlso Not mvarCellSet Is Nothing AndAlso Not mvarCellSet.Cells Is Nothing AndAlso mvarCellSet.Cells.Count > 0 Then

                            ' The property layout is read only from the top-left data cell. The
                            ' GetType comparison requires exactly the ADOMD Cell type before the
                            ' cast.
                            If Not MyGridControl.GetUserData(mvarFixedRowCount, mvarFixedColumnCount) Is Nothing AndAlso MyGridControl.GetUserData(mvarFixedRowCount, mvarFixedColumnCount).GetType Is GetType(Cell) Then
                                MyCell = MyGridControl.GetUserData(mvarFixedRowCount, mvarFixedColumnCount)
                                NumberOfCellProperties = (MyCell.CellProperties.Count)

                                ' Property names are compared in upper case, so "back_color" and
                                ' "BACK_COLOR" both match. When a name repeats, the last position
                                ' wins.
                                For i = 0 To NumberOfCellProperties - 1
                                    If MyCell.CellProperties.Item(i).Name.ToUpper = "BACK_COLOR" Then
                                        ImaLiCellPropertyBackColor = True
                                        BackColorIndex = i

                                    End If
                                    If MyCell.CellProperties.Item(i).Name.ToUpper = "FORE_COLOR" Then
                                        ImaLiCellPropertyForeColor = True
                                        ForeColorIndex = i

                                    End If
                                    If MyCell.CellProperties.Item(i).Name.ToUpper = "FONT_SIZE" Then
                                        ImaLiCellPropertyFontSize = True
                                        FontSizeIndex = i

                                    End If
                                    If MyCell.CellProperties.Item(i).Name.ToUpper = "FORMAT_STRING" Then

                                        ImaLiCellFormat = True
                                        FormatIndex = i
                                    End If
                                Next
                            End If


                            ' A font-size property alone also turns on per-cell styling, even
                            ' though only the colours and the format string feed the style below.
                            If ImaLiCellPropertyBackColor = True OrElse ImaLiCellPropertyForeColor = True OrElse ImaLiCellPropertyFontSize = True OrElse ImaLiCellFormat Then
                                ImaLiCellProperties = True
                            End If

                            '******************************************************************
                            With MyGridControl
                                .Redraw = False

                                ' A value other than zero means the measures lie on the row axis,
                                ' so each grid row belongs to one measure and is filled across its
                                ' columns.
                                If MeasuresAxisPosition <> 0 Then 'ako nisu na columns
                                    AllowMerge(MyGridControl)
                                    Dim startRow As Integer = mvarFixedRowCount

                                    ' startRow moves on once per data row whether or not that row
                                    ' has a measure, so it always stays in step with i.
                                    For i = 0 To mvarRowCount - 1
                                        Dim startCol As Integer = mvarFixedColumnCount

                                        MerenaMjera = Nothing

                                        ' The row's measure is taken from its first data column
                                        ' and then used for every cell in that row.
                                        MerenaMjera = GetFastQueryMeasure(MyGridControl, startRow, startCol)

                                        ' A row without a measure is skipped completely: no value
                                        ' is written and the default data style is not set on its
                                        ' cells.
                                        If MerenaMjera Is Nothing Then
                                            startRow = startRow + 1
                                        Else
                                            For j = 0 To mvarColumnCount - 1
                                                MyCell = Nothing
                                                ' Each cell starts from the data style, so a cell
                                                ' with no Cell object or no named measure style
                                                ' still gets a defined style.
                                                MyMeasureStyle = DodatniMeasureStyle

                                                'DID WE HAVE ANY DRILLTHROUGH DATA????????????????????????????????????????????????????
                                                If MyIncludeData = True Then

                                                    ' The cell object is fetched before SetCellValue
                                                    ' because the same reference is needed below for the
                                                    ' measure style and for the cell properties.
                                                    If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then MyCell = .GetUserData(startRow, startCol) 'Added because we get bug - but not all the time
                                                    ' SetCellValue is called even when MyCell is
                                                    ' Nothing, so an empty position is handled by the
                                                    ' helper.
                                                    SetCellValue(MyGridControl, MyCell, startRow, startCol)

                                                End If

                                                ' This fetch only does something when MyIncludeData
                                                ' is False. The cell is still needed for styling
                                                ' even though no value was written.
                                                If MyCell Is Nothing Then
                                                    If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then
                                                        MyCell = .GetUserData(startRow, startCol)
                                                    End If
                                                End If

                                                If Not MyCell Is Nothing AndAlso Not MerenaMjera Is Nothing Then

                                                    ' The measure style is keyed by the measure's
                                                    ' caption plus "_MeasureStyle". If no style by that
                                                    ' name exists, the plain data style stays.
                                                    If Not .Styles.Item(MerenaMjera.MeasureCaption + "_MeasureStyle") Is Nothing Then

                                                        MyMeasureStyle = .Styles.Item(MerenaMjera.MeasureCaption + "_MeasureStyle")
                                                        ' The format is set on the shared per-measure style,
                                                        ' so every cell already given that style shows the
                                                        ' same format.
                                                        MyMeasureStyle.Format = MerenaMjera.FormatStringToUse

                                                    End If
                                                End If

                                                If ImaLiCellProperties = True Then
                                                    Dim FormatanjeBcFc As String = ""
                                                    Dim BcString As String = ""
                                                    Dim FcString As String = ""

                                                    Dim StariStil As String = MyMeasureStyle.Name
                                                    NoviMeasureStyle = MyMeasureStyle

                                                    'get the BackColor
                                                    If ImaLiCellPropertyBackColor = True AndAlso Not MyCell.CellProperties.Item(BackColorIndex).Value Is Nothing Then
                                                        ' The raw property value becomes part of the style
                                                        ' name, so cells with the same colour share one
                                                        ' style.
                                                        BcString = MyCell.CellProperties.Item(BackColorIndex).Value.ToString
                                                    End If

                                                    'get the ForeColor
                                                    If ImaLiCellPropertyForeColor = True AndAlso Not MyCell.CellProperties.Item(ForeColorIndex).Value Is Nothing Then
                                                        FcString = MyCell.CellProperties.Item(ForeColorIndex).Value.ToString()
                                                    End If

                                                    '****************New Guy for formating string-
                                                    Try
                                                        ' If reading or converting the format property
                                                        ' fails, the format part stays empty and the cell is
                                                        ' styled by its colours alone.
                                                        If ImaLiCellFormat = True AndAlso Not MyCell.CellProperties.Item(FormatIndex).Value Is Nothing Then
                                                            FormatanjeBcFc = ProvjeriFormatQTR(CType(MyCell.CellProperties.Item(FormatIndex).Value, String))
                                                        End If
                                                    Catch ex As Exception
                                                    End Try

                                                    ' The style name joins the base style name, the
                                                    ' format and both colour strings. For example,
                                                    ' "Sales_MeasureStyle", "#,0", a back colour of
                                                    ' "255" and no fore colour give
                                                    ' "This_Sales_MeasureStyle#,0255".
                                                    If Not .Styles("This_" + MyMeasureStyle.Name + FormatanjeBcFc + BcString + FcString) Is Nothing Then
                                                        NoviMeasureStyle = .Styles("This_" + MyMeasureStyle.Name + FormatanjeBcFc + BcString + FcString)
                                                    Else
                                                        ' The base style is shared by other cells, so only the new style takes
                                                        ' the cell's colours and format.
                                                        NoviMeasureStyle = .Styles.Add("This_" + MyMeasureStyle.Name + FormatanjeBcFc + BcString + FcString, NoviMeasureStyle)
                                                        ' Each colour is only set when its string is not
                                                        ' empty, so a missing property leaves the colour
                                                        ' copied from the base style.
                                                        If BcString <> "" Then NoviMeasureStyle.BackColor = VratiServerskuBoju(MyCell, NoviMeasureStyle, BackColorIndex)
                                                        If FcString <> "" Then NoviMeasureStyle.ForeColor = VratiServerskuBoju(MyCell, NoviMeasureStyle, ForeColorIndex)
                                                        ' The format comes from the cell property after
                                                        ' ProvjeriFormatQTR has processed it, and it
                                                        ' replaces the measure's own format in the new
                                                        ' style.
                                                        If FormatanjeBcFc <> "" Then NoviMeasureStyle.Format = FormatanjeBcFc

                                                    End If

                                                    ' From here on the cell uses the derived style, or
                                                    ' the reused one, instead of the shared measure
                                                    ' style.
                                                    MyMeasureStyle = NoviMeasureStyle

                                                End If
                                                ' Every visited cell gets a style set explicitly,
                                                ' whether it is the data style, the measure style or
                                                ' a derived style.
                                                .SetCellStyle(startRow, startCol, MyMeasureStyle)


                                                ' The column index moves across the data columns of
                                                ' the current row.
                                                startCol = startCol + 1
                                            Next
                                            startRow = startRow + 1

                                        End If
                                    Next
                                Else
                                    ' Here the measures lie on the column axis, so each grid
                                    ' column belongs to one measure and is filled down its rows.
                                    AllowMerge(MyGridControl)
                                    Dim startCol As Integer
                                    startCol = mvarFixedColumnCount

                                    For i = 0 To mvarColumnCount - 1
                                        Dim startRow As Integer = mvarFixedRowCount
                                        MerenaMjera = Nothing

                                        ' The column's measure is taken from its first data row
                                        ' and then used for every cell in the column.
                                        MerenaMjera = GetFastQueryMeasure(MyGridControl, startRow, startCol)

                                        ' A column without a measure is skipped: no values, styles
                                        ' or filter view are set for it.
                                        If MerenaMjera Is Nothing Then
                                            startCol = startCol + 1
                                        Else
                                            ' Each column with a measure gets its filter view set
                                            ' up before its cells are filled.
                                            SetFilterViewPartialAndSimple(MyGridControl, startCol, MerenaMjera)


                                            ' startRow was reset to the first data row for this
                                            ' column, so this loop walks the column from top to
                                            ' bottom.
                                            For j = 0 To mvarRowCount - 1
                                                MyCell = Nothing
                                                MyMeasureStyle = DodatniMeasureStyle

                                                'DID WE HAVE ANY DRILLTHROUGH DATA????????????????????????????????????????????????????
                                                If MyIncludeData = True Then

                                                    ' As on the row path, the Cell object is taken from
                                                    ' the grid's user data so it can be reused for
                                                    ' styling and cell properties.
                                                    If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then MyCell = .GetUserData(startRow, startCol) 'Added because we get bug - but not all the time
                                                    SetCellValue(MyGridControl, MyCell, startRow, startCol)


                                                End If

                                                ' This fallback only runs when MyIncludeData is
                                                ' False. It still provides the cell for styling.
                                                If MyCell Is Nothing Then
                                                    If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then
                                                        MyCell = .GetUserData(startRow, startCol)
                                                    End If
                                                End If
                                                If Not MyCell Is Nothing AndAlso Not MerenaMjera Is Nothing Then
                                                    If Not .Styles.Item(MerenaMjera.MeasureCaption + "_MeasureStyle") Is Nothing Then

                                                        MyMeasureStyle = .Styles.Item(MerenaMjera.MeasureCaption + "_MeasureStyle")
                                                        ' The format is set on the shared measure style, so
                                                        ' it applies to the whole column at once.
                                                        MyMeasureStyle.Format = MerenaMjera.FormatStringToUse

                                                    End If
                                                End If

                                                If ImaLiCellProperties = True Then

                                                    Dim FormatanjeBcFc As String = ""
                                                    Dim BcString As String = ""
                                                    Dim FcString As String = ""

                                                    Dim StariStil As String = MyMeasureStyle.Name
                                                    NoviMeasureStyle = MyMeasureStyle

                                                    'get the BackColor
                                                    If ImaLiCellPropertyBackColor = True AndAlso Not MyCell.CellProperties.Item(BackColorIndex).Value Is Nothing Then
                                                        ' The back-colour value is read from the position
                                                        ' found during the scan of the first data cell.
                                                        BcString = MyCell.CellProperties.Item(BackColorIndex).Value.ToString
                                                    End If

                                                    'get the ForeColor
                                                    If ImaLiCellPropertyForeColor = True AndAlso Not MyCell.CellProperties.Item(ForeColorIndex).Value Is Nothing Then
                                                        FcString = MyCell.CellProperties.Item(ForeColorIndex).Value.ToString()
                                                    End If


                                                    '****************New Guy for formating string-
                                                    Try
                                                        If ImaLiCellFormat = True AndAlso Not MyCell.CellProperties.Item(FormatIndex).Value Is Nothing Then
                                                            ' A failure while reading the format leaves
                                                            ' FormatanjeBcFc empty, so only the colours go into
                                                            ' the style name.
                                                            FormatanjeBcFc = ProvjeriFormatQTR(CType(MyCell.CellProperties.Item(FormatIndex).Value, String))
                                                        End If
                                                    Catch ex As Exception
                                                    End Try

                                                    ' This uses the same naming as the row path, so one
                                                    ' derived style can be shared by rows and columns
                                                    ' with matching settings.
                                                    If Not .Styles("This_" + MyMeasureStyle.Name + FormatanjeBcFc + BcString + FcString) Is Nothing Then
                                                        NoviMeasureStyle = .Styles("This_" + MyMeasureStyle.Name + FormatanjeBcFc + BcString + FcString)
                                                    Else
                                                        NoviMeasureStyle = .Styles.Add("This_" + MyMeasureStyle.Name + FormatanjeBcFc + BcString + FcString, NoviMeasureStyle)
                                                        If BcString <> "" Then NoviMeasureStyle.BackColor = VratiServerskuBoju(MyCell, NoviMeasureStyle, BackColorIndex)
                                                        If FcString <> "" Then NoviMeasureStyle.ForeColor = VratiServerskuBoju(MyCell, NoviMeasureStyle, ForeColorIndex)
                                                        If FormatanjeBcFc <> "" Then NoviMeasureStyle.Format = FormatanjeBcFc
                                                    End If

                                                    MyMeasureStyle = NoviMeasureStyle

                                                End If
                                                ' The style is set after the value so that the
                                                ' cell's final look comes from this style.
                                                .SetCellStyle(startRow, startCol, MyMeasureStyle)


                                                startRow = startRow + 1
                                            Next
                                            startCol = startCol + 1
                                        End If
                                    Next
                                End If
                                ' This brings painting back for the whole 2008 to 2014 path, after
                                ' either the row layout or the column layout.
                                AutoSizeColAndRedrawGrid(MyGridControl, PreskociAutoSize)

                            End With
                        End If
                    ' The 2005 path adds KPI icons and builds its cell-property style names
                    ' differently from the path above.
                    Case OlapServerType.OlapServerType_SQL_2005
                        ' Reset before the scan so that a failure part-way through leaves no
                        ' partial result.
                        mvarIsKPIdefined = False

                        '*******LOADING CELL PROPERTIES INFORMATION********************

                        Try
                            'this to simple try and cath because if there is measure based on the hierarchy than we have error-traing to find KPI where there is not KPIs

                            If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then
                                Dim MySTR As String = ""

                                For Each MerenaMjera In Me.QueryMeasures
                                    MerenaMjera.ExtractKPIInfo(mvarSelectedCube)
                                    If mvarIsKPIdefined = False Then
                                        mvarIsKPIdefined = Not MerenaMjera.KPI Is Nothing
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                            ' Unlike the path above, any exception during the KPI scan here turns
                            ' icon drawing off completely.
                            mvarIsKPIdefined = False
                        End Try

                        ' Besides the checks of the path above, this one also needs a first axis
                        ' that has at least one position.
                        If mvarFixedRowCount > 0 AndAlso Not mvarCellSet Is Nothing AndAlso mvarCellSet.Axes.Count > 0 AndAlso mvarCellSet.Axes.Item(0).Positions.Count > 0 AndAlso Not mvarCellSet.Cells Is Nothing AndAlso mvarCellSet.Cells.Count > 0 Then

                            ' The property positions are again read only from the top-left data
                            ' cell.
                            If Not MyGridControl.GetUserData(mvarFixedRowCount, mvarFixedColumnCount) Is Nothing AndAlso MyGridControl.GetUserData(mvarFixedRowCount, mvarFixedColumnCount).GetType Is GetType(Cell) Then
                                MyCell = MyGridControl.GetUserData(mvarFixedRowCount, mvarFixedColumnCount)
                                NumberOfCellProperties = (MyCell.CellProperties.Count)

                                For i = 0 To NumberOfCellProperties - 1
                                    If MyCell.CellProperties.Item(i).Name.ToUpper = "BACK_COLOR" Then
                                        ImaLiCellPropertyBackColor = True
                                        BackColorIndex = i

                                    End If
                                    If MyCell.CellProperties.Item(i).Name.ToUpper = "FORE_COLOR" Then
                                        ImaLiCellPropertyForeColor = True
                                        ForeColorIndex = i

                                    End If
                                    If MyCell.CellProperties.Item(i).Name.ToUpper = "FONT_SIZE" Then
                                        ImaLiCellPropertyFontSize = True
                                        FontSizeIndex = i

                                    End If
                                    If MyCell.CellProperties.Item(i).Name.ToUpper = "FORMAT_STRING" Then

                                        ImaLiCellFormat = True
                                        FormatIndex = i
                                    End If
                                Next
                            End If
                        Else
                            ' When the guard fails, no cell is filled or styled and control goes
                            ' to finalization after the Select.
                            Exit Select
                        End If
                        ' Per-cell styling needs only one of the watched properties to be present.
                        If ImaLiCellPropertyBackColor = True OrElse ImaLiCellPropertyForeColor = True OrElse ImaLiCellPropertyFontSize = True OrElse ImaLiCellFormat Then
                            ImaLiCellProperties = True
                        End If
                        '******************************************************************
                        'Icons for KPI functionality - only if defined
                        If IsKPIdefined AndAlso Not MyImageList16KPI Is Nothing AndAlso Not MyImageList32KPI Is Nothing AndAlso IsShowIconsonGrid(MyGridControl) Then
                            With MyGridControl
                                .Redraw = False
                                AllowMerge(MyGridControl)
                                ' This branch walks every data cell row by row, whichever axis the
                                ' measures lie on.
                                Dim startRow As Integer = mvarFixedRowCount

                                For i = 0 To mvarRowCount - 1
                                    Dim startCol As Integer = mvarFixedColumnCount

                                    For j = 0 To mvarColumnCount - 1
                                        MyCell = Nothing
                                        Dim MeasurPosition As QueryMeasure = Nothing
                                        MyMeasureStyle = DodatniMeasureStyle
                                        ' The measure is looked up for each cell rather than once
                                        ' per row, because here the measures may lie on either
                                        ' axis.
                                        MeasurPosition = GetFastQueryMeasure(MyGridControl, startRow, startCol)

                                        If MyIncludeData = True Then
                                            If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then MyCell = .GetUserData(startRow, startCol) 'Added because we get bug - but not all the time
                                            If Not MyCell Is Nothing Then
                                                If Not MeasurPosition Is Nothing AndAlso Not MeasurPosition.KPI Is Nothing Then

                                                    If Not .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle") Is Nothing Then


                                                        MyMeasureStyle = .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle")
                                                        ' This branch takes the format from FormatString,
                                                        ' while the other branches use FormatStringToUse.
                                                        MyMeasureStyle.Format = MeasurPosition.FormatString
                                                    End If

                                                    If Not MyCell.Value Is Nothing AndAlso MeasurPosition.IsNumeric Then
                                                        Dim MeasureState As Boolean
                                                        MeasureState = True
                                                        If MeasureState = MeasurPosition.IsKPIStatus Then
                                                            ' An index of -1 means no image fits the value, and
                                                            ' the raw value is shown instead.
                                                            Dim ImageIndex As Integer = Me.GetStatusIndex32(MeasurPosition.KPI, MyCell.Value)
                                                            If ImageIndex <> -1 Then
                                                                ' The text is cleared so that only the icon is
                                                                ' visible in the cell.
                                                                MyGridControl.Item(startRow, startCol) = ""
                                                                MyGridControl.SetCellImage(startRow, startCol, MyImageList32KPI.Images(ImageIndex))
                                                                ' The alignment is set on the shared measure style,
                                                                ' so every cell using that style centres its image.
                                                                MyMeasureStyle.ImageAlign = ImageAlignEnum.CenterCenter
                                                            Else
                                                                MyGridControl.Item(startRow, startCol) = MyCell.Value
                                                            End If
                                                        ElseIf MeasureState = MeasurPosition.IsKPITrend Then
                                                            ' Trend icons come from the same 32-pixel image
                                                            ' list, with the index returned by GetTrendIndex32.
                                                            Dim ImageIndex As Integer = Me.GetTrendIndex32(MeasurPosition.KPI, MyCell.Value)
                                                            If ImageIndex <> -1 Then
                                                                MyGridControl.Item(startRow, startCol) = ""
                                                                MyGridControl.SetCellImage(startRow, startCol, MyImageList32KPI.Images(ImageIndex))
                                                                MyMeasureStyle.ImageAlign = ImageAlignEnum.CenterCenter
                                                            Else
                                                                MyGridControl.Item(startRow, startCol) = MyCell.Value
                                                            End If
                                                        Else
                                                            ' A numeric KPI measure that is neither a status nor
                                                            ' a trend shows its value as plain text.
                                                            MyGridControl.Item(startRow, startCol) = MyCell.Value
                                                        End If
                                                    Else
                                                        MyGridControl.Item(startRow, startCol) = ""
                                                    End If
                                                Else
                                                    SetCellValue(MyGridControl, MyCell, startRow, startCol)
                                                End If
                                            Else
                                                ' A position with no Cell object is blanked out, not
                                                ' left with old text.
                                                MyGridControl.Item(startRow, startCol) = ""
                                            End If
                                        End If

                                        ' This fallback only helps when MyIncludeData is False,
                                        ' because the icon branch above already fetched the cell
                                        ' otherwise.
                                        If MyCell Is Nothing Then
                                            If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then
                                                MyCell = .GetUserData(startRow, startCol)
                                            End If
                                        End If
                                        ' Here the measure style is fetched again for styling, but
                                        ' without setting its format.
                                        If Not MyCell Is Nothing AndAlso Not MeasurPosition Is Nothing Then
                                            If Not .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle") Is Nothing Then
                                                MyMeasureStyle = .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle")

                                            End If
                                        End If
                                        If ImaLiCellProperties = True Then
                                            Dim NoviMeasureStyle As CellStyle = MyMeasureStyle

                                            If Not MyCell Is Nothing Then
                                                ' The style name here is built from tagged parts:
                                                ' "B" and the back-colour number, "F" and the
                                                ' fore-colour number, then the processed format.
                                                Dim BcFcTeFormatString As String = ""
                                                Dim MyBCRGB As Integer = 0
                                                Dim FormatanjeBcFc As String = ""

                                                If ImaLiCellPropertyBackColor = True AndAlso Not MyCell.CellProperties.Item(BackColorIndex).Value Is Nothing Then
                                                    ' The colour properties are cast to Integer, both
                                                    ' for the style name and for Color.FromArgb below.
                                                    MyBCRGB = CType(MyCell.CellProperties.Item(BackColorIndex).Value, Integer)
                                                    BcFcTeFormatString += "B" + MyBCRGB.ToString

                                                End If


                                                If ImaLiCellPropertyForeColor = True AndAlso Not MyCell.CellProperties.Item(ForeColorIndex).Value Is Nothing Then
                                                    MyBCRGB = CType(MyCell.CellProperties.Item(ForeColorIndex).Value, Integer)
                                                    BcFcTeFormatString += "F" + MyBCRGB.ToString
                                                End If

                                                '****************New Guy for formating string-
                                                Try
                                                    If ImaLiCellFormat = True AndAlso Not MyCell.CellProperties.Item(FormatIndex).Value Is Nothing Then
                                                        FormatanjeBcFc = ProvjeriFormatQTR(CType(MyCell.CellProperties.Item(FormatIndex).Value, String))
                                                        BcFcTeFormatString += FormatanjeBcFc
                                                    End If
                                                Catch ex As Exception
                                                End Try

                                                ' Cells with the same colours, format and measure
                                                ' name share one named style. For example, back
                                                ' 16777215, fore 0, format "0.00" and measure
                                                ' "Sales" give "This_C_P_B16777215F00.00_Sales".
                                                If Not .Styles("This_C_P_" + BcFcTeFormatString + "_" + MeasurPosition.MeasureName) Is Nothing Then
                                                    ' A matching style is reused, so the number of
                                                    ' styles grows with the distinct combinations of
                                                    ' colours, format and measure, not with the number
                                                    ' of cells.
                                                    CellPropertiesStyle = .Styles("This_C_P_" + BcFcTeFormatString + "_" + MeasurPosition.MeasureName)
                                                Else
                                                    ' The measure's style is shared by other cells, so only the new style
                                                    ' takes the cell's colours and format.
                                                    CellPropertiesStyle = .Styles.Add("This_C_P_" + BcFcTeFormatString + "_" + MeasurPosition.MeasureName, NoviMeasureStyle)
                                                    ' Color.FromArgb(Integer) reads the integer as
                                                    ' packed ARGB, with the alpha in the top byte.
                                                    If ImaLiCellPropertyBackColor = True AndAlso Not MyCell.CellProperties.Item(BackColorIndex).Value Is Nothing Then CellPropertiesStyle.BackColor = Color.FromArgb(CType(MyCell.CellProperties.Item(BackColorIndex).Value, Integer))
                                                    If ImaLiCellPropertyForeColor = True AndAlso Not MyCell.CellProperties.Item(ForeColorIndex).Value Is Nothing Then CellPropertiesStyle.ForeColor = Color.FromArgb(MyBCRGB)
                                                    ' The processed format string replaces whatever
                                                    ' format the copied measure style had.
                                                    If FormatanjeBcFc <> "" Then CellPropertiesStyle.Format = FormatanjeBcFc
                                                End If
                                            End If
                                            ' When MyCell is Nothing, CellPropertiesStyle is not
                                            ' set in this pass, and the cell gets whatever
                                            ' CellPropertiesStyle already holds.
                                            MyMeasureStyle = CellPropertiesStyle
                                        End If
                                        ' Every data cell is styled in this branch, including
                                        ' cells with no measure, which keep the data style.
                                        .SetCellStyle(startRow, startCol, MyMeasureStyle)

                                        startCol = startCol + 1
                                    Next
                                    ' Every row is visited here, because no row is skipped for a
                                    ' missing measure.
                                    startRow = startRow + 1
                                Next
                                ' This turns painting back on after the icon branch.
                                AutoSizeColAndRedrawGrid(MyGridControl, PreskociAutoSize)

                            End With

                        Else 'NO ICONS
                            ' The plain 2005 branch draws values as text only, with no KPI icons.
                            Dim MeasurPosition As QueryMeasure = Nothing
                            With MyGridControl
                                .Redraw = False
                                AllowMerge(MyGridControl)
                                ' With the measures on rows, every data cell is visited, and the
                                ' measure is looked up for each cell.
                                If MeasuresAxisPosition <> 0 Then 'ako nisu na columns

                                    Dim startRow As Integer = mvarFixedRowCount

                                    For i = 0 To mvarRowCount - 1
                                        Dim startCol As Integer = mvarFixedColumnCount

                                        For j = 0 To mvarColumnCount - 1
                                            MyCell = Nothing
                                            MeasurPosition = Nothing
                                            MyMeasureStyle = DodatniMeasureStyle

                                            ' Unlike the 2008 to 2014 row path, a row is not
                                            ' skipped when a cell has no measure; that cell simply
                                            ' keeps the data style.
                                            MeasurPosition = GetFastQueryMeasure(MyGridControl, startRow, startCol)
                                            If MyIncludeData = True Then
                                                If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then MyCell = .GetUserData(startRow, startCol) 'Added because we get bug - but not all the time
                                                ' Values are written through SetCellValue exactly as
                                                ' on the other paths.
                                                SetCellValue(MyGridControl, MyCell, startRow, startCol)
                                            End If
                                            If MyCell Is Nothing Then
                                                If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then
                                                    MyCell = .GetUserData(startRow, startCol)
                                                End If
                                            End If
                                            If Not MyCell Is Nothing AndAlso Not MeasurPosition Is Nothing Then
                                                If Not .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle") Is Nothing Then

                                                    MyMeasureStyle = .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle")
                                                    ' The format is set on the shared measure style, so
                                                    ' all cells of that measure show it.
                                                    MyMeasureStyle.Format = MeasurPosition.FormatStringToUse

                                                End If
                                            End If
                                            ' Cell-property styling here uses the "This_C_P_"
                                            ' names, built the same way as in the icon branch.
                                            If ImaLiCellProperties = True Then
                                                Dim NoviMeasureStyle As CellStyle = MyMeasureStyle
                                                Dim BcFcTeFormatString As String = ""
                                                Dim MyBCRGB As Integer = 0
                                                Dim FormatanjeBcFc As String = ""

                                                If ImaLiCellPropertyBackColor = True AndAlso Not MyCell.CellProperties.Item(BackColorIndex).Value Is Nothing Then
                                                    MyBCRGB = CType(MyCell.CellProperties.Item(BackColorIndex).Value, Integer)
                                                    BcFcTeFormatString += "B" + MyBCRGB.ToString

                                                End If


                                                If ImaLiCellPropertyForeColor = True AndAlso Not MyCell.CellProperties.Item(ForeColorIndex).Value Is Nothing Then
                                                    MyBCRGB = CType(MyCell.CellProperties.Item(ForeColorIndex).Value, Integer)
                                                    BcFcTeFormatString += "F" + MyBCRGB.ToString

                                                End If

                                                '****************New Guy for formating string-
                                                Try
                                                    If ImaLiCellFormat = True AndAlso Not MyCell.CellProperties.Item(FormatIndex).Value Is Nothing Then
                                                        FormatanjeBcFc = ProvjeriFormatQTR(CType(MyCell.CellProperties.Item(FormatIndex).Value, String))
                                                        BcFcTeFormatString += FormatanjeBcFc
                                                    End If
                                                Catch ex As Exception
                                                End Try

                                                ' The measure name ends the style key, so the same
                                                ' colours and format on two different measures give
                                                ' two separate styles.
                                                If Not .Styles("This_C_P_" + BcFcTeFormatString + "_" + MeasurPosition.MeasureName) Is Nothing Then
                                                    CellPropertiesStyle = .Styles("This_C_P_" + BcFcTeFormatString + "_" + MeasurPosition.MeasureName)
                                                Else
                                                    CellPropertiesStyle = .Styles.Add("This_C_P_" + BcFcTeFormatString + "_" + MeasurPosition.MeasureName, NoviMeasureStyle)
                                                    If ImaLiCellPropertyBackColor = True AndAlso Not MyCell.CellProperties.Item(BackColorIndex).Value Is Nothing Then CellPropertiesStyle.BackColor = Color.FromArgb(CType(MyCell.CellProperties.Item(BackColorIndex).Value, Integer))
                                                    If ImaLiCellPropertyForeColor = True AndAlso Not MyCell.CellProperties.Item(ForeColorIndex).Value Is Nothing Then CellPropertiesStyle.ForeColor = Color.FromArgb(MyBCRGB)
                                                    If FormatanjeBcFc <> "" Then CellPropertiesStyle.Format = FormatanjeBcFc
                                                End If
                                                ' The derived or reused style replaces the measure
                                                ' style for this cell.
                                                MyMeasureStyle = CellPropertiesStyle
                                            End If
                                            ' Every data cell on this row path has its style set
                                            ' explicitly.
                                            .SetCellStyle(startRow, startCol, MyMeasureStyle)

                                            startCol = startCol + 1
                                        Next
                                        startRow = startRow + 1
                                    Next

                                Else
                                    ' With the measures on columns, the work splits on whether
                                    ' per-cell property styling is needed.
                                    Dim startCol As Integer
                                    startCol = mvarFixedColumnCount
                                    If ImaLiCellProperties = True Then
                                        For i = 0 To mvarColumnCount - 1
                                            Dim startRow As Integer = mvarFixedRowCount
                                            MeasurPosition = Nothing

                                            ' The column's measure is read from its first data row
                                            ' and used for the whole column.
                                            MeasurPosition = GetFastQueryMeasure(MyGridControl, startRow, startCol)
                                            MyMeasureStyle = DodatniMeasureStyle
                                            ' A column without a measure is skipped entirely when
                                            ' per-cell styling is on.
                                            If MeasurPosition Is Nothing Then
                                                startCol = startCol + 1
                                            Else
                                                ' The filter view is set once per column before its
                                                ' cells are processed.
                                                SetFilterViewPartialAndSimple(MyGridControl, startCol, MeasurPosition)


                                                ' The measure style and its format are set once for
                                                ' the column and set again for each cell below.
                                                If Not .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle") Is Nothing Then
                                                    MyMeasureStyle = .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle")
                                                    MyMeasureStyle.Format = MeasurPosition.FormatStringToUse
                                                End If
                                                For j = 0 To mvarRowCount - 1
                                                    ' Each cell has its own Try, so an error on one cell
                                                    ' skips only that cell and the loop moves on.
                                                    Try
                                                        MyCell = Nothing
                                                        If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then MyCell = .GetUserData(startRow, startCol) 'Added because we get bug - but not all the time
                                                        '************************************************
                                                        If MyIncludeData = True Then

                                                            ' The value is written before the style is chosen,
                                                            ' so the style set below is what decides the cell's
                                                            ' final look.
                                                            SetCellValue(MyGridControl, MyCell, startRow, startCol)

                                                        End If
                                                        If Not MyCell Is Nothing Then
                                                            If Not MyCell Is Nothing AndAlso Not MeasurPosition Is Nothing Then
                                                                If Not .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle") Is Nothing Then

                                                                    MyMeasureStyle = .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle")
                                                                    MyMeasureStyle.Format = MeasurPosition.FormatStringToUse

                                                                End If
                                                            End If
                                                            ' ReturnCellPropertiesStyle receives the measure
                                                            ' style, the cell, the three property flags and the
                                                            ' measure name, and returns the style for this cell.
                                                            MyMeasureStyle = ReturnCellPropertiesStyle(MyGridControl, MyMeasureStyle, MyCell, ImaLiCellPropertyBackColor, ImaLiCellPropertyForeColor, ImaLiCellFormat, MeasurPosition.MeasureName)
                                                            .SetCellStyle(startRow, startCol, MyMeasureStyle)
                                                        Else
                                                            ' A position with no Cell object gets the plain data
                                                            ' style.
                                                            .SetCellStyle(startRow, startCol, DodatniMeasureStyle)
                                                        End If

                                                    Catch ex As Exception
                                                    End Try
                                                    ' The row index moves on even when the cell's Try
                                                    ' failed, so the loop stays aligned with j.
                                                    startRow = startRow + 1
                                                Next
                                                startCol = startCol + 1


                                            End If

                                        Next

                                    Else
                                        ' Without cell properties, one style is chosen per column
                                        ' and used for all of its cells.
                                        For i = 0 To mvarColumnCount - 1
                                            Dim startRow As Integer = mvarFixedRowCount
                                            MeasurPosition = Nothing

                                            MeasurPosition = GetFastQueryMeasure(MyGridControl, startRow, startCol)
                                            MyMeasureStyle = DodatniMeasureStyle

                                            ' A column with no measure is still filled below,
                                            ' using the plain data style and no filter view.
                                            If Not MeasurPosition Is Nothing Then

                                                If Not .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle") Is Nothing Then
                                                    MyMeasureStyle = .Styles.Item(MeasurPosition.MeasureCaption + "_MeasureStyle")
                                                    MyMeasureStyle.Format = MeasurPosition.FormatStringToUse
                                                End If


                                                SetFilterViewPartialAndSimple(MyGridControl, startCol, MeasurPosition)
                                            End If

                                            ' Every row of the column gets a value (when
                                            ' MyIncludeData is True) and the column's style.
                                            For j = 0 To mvarRowCount - 1
                                                MyCell = Nothing

                                                'DID WE HAVE ANY DRILLTHROUGH DATA????????????????????????????????????????????????????
                                                If MyIncludeData = True Then
                                                    If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then MyCell = .GetUserData(startRow, startCol) 'Added because we get bug - but not all the time
                                                    SetCellValue(MyGridControl, MyCell, startRow, startCol)

                                                Else
                                                    ' Without MyIncludeData no value is written. The
                                                    ' cell object is still fetched, but nothing below
                                                    ' uses it.
                                                    If Not .GetUserData(startRow, startCol) Is Nothing AndAlso .GetUserData(startRow, startCol).GetType Is GetType(Cell) Then MyCell = .GetUserData(startRow, startCol) 'Added because we get bug - but not all the time

                                                End If

                                                ' All cells in the column get the same style object,
                                                ' so later changes to that style apply to the whole
                                                ' column.
                                                .SetCellStyle(startRow, startCol, MyMeasureStyle)

                                                startRow = startRow + 1
                                            Next
                                            ' Each column moves on here, because this variant
                                            ' skips no columns.
                                            startCol = startCol + 1
                                        Next

                                    End If

                                End If
                            End With

                        End If
                End Select

                ' Finalization runs on every path that gets this far, including unsupported server
                ' types and the Exit Select case.
                ShowQueryTableResult_Finalize(MyGridControl)


                ' AutoSearch from the cursor makes typing jump to a matching cell, starting at the
                ' current one.
                MyGridControl.AutoSearch = AutoSearchEnum.FromCursor
                ' AutoClipboard lets the grid handle the clipboard keys itself.
                MyGridControl.AutoClipboard = True
                MyGridControl.ClipboardCopyMode = ClipboardCopyModeEnum.None

            Catch ex As Exception
                ' Any exception is reported under the name "ShowQueryResultDataFast" and is not
                ' rethrown, so the caller carries on.
                GarroTix.Orion.Utility.EMSG_SenderName(ex, "ShowQueryResultDataFast")
            End Try
            ' Placed after the Try so that painting comes back even when an exception ended the
            ' fill early.
            MyGridControl.Redraw = True
        End Sub

#End Region


    End Class


End Namespace
