' Builds and reads the cell grid behind a table-style query result shown in a C1FlexGrid.
' PrepareGridDataArrayFull walks the ADOMD CellSet of a one- or two-axis query, wraps each cell in
' a QueryTableCell with its measure, server colors and format, stores it in mvarDataArray at grid
' coordinates and attaches the same object to the grid as user data. GetMeasureData picks a reader
' by DisplayMode; the fast reader, GetMeasureDataFast, takes raw ADOMD cells back from grid user
' data and gathers one measure's numeric values into a 1-based Double array. Problems are reported
' by raising OnPropertyChanged with PropertyEnum.LastError.
#Region "Imports"

Option Strict On

Imports GarroTix.Connectors.MSOlap80.Parser
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.Runtime.InteropServices.Marshal

Imports GarroTix.CP3.Expressions
Imports GarroTix.Common.Tooltips


Imports GarroTix.Connectors.MSOlap80.QueryContext
Imports C1.Win.C1FlexGrid
Imports System.Runtime.InteropServices
Imports GarroTix.Connectors.MSOlap80.Constants
Imports Microsoft.AnalysisServices.AdomdClient


#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext


    Partial Public Class QueryTableResult
        Inherits QueryContext.QueryResult
        Implements ITableResult

#Region "ITableResult stuff"
        ''' <summary>
        ''' Retrieves array with numeric data for active leafs in given(in argument) QueryMeasue and Chart Grid.
        ''' Not use with other measure or other grid filled with same result.
        ''' </summary>
        ''' <param name="MyMeasure">Specifies measure for which we retrieve data</param>
        ''' <param name="MyGridControl">Specifies name of the grid filled with given result. </param>
        ''' <returns>Array od doubles for pasing event value on double </returns>
        ''' <remarks> Need to make copy, not to return real reference on private datastructure(ref).</remarks>
        Public Function GetMeasureData(ByRef MyMeasure As QueryMeasure, ByRef MyGridControl As C1FlexGrid) As System.Array Implements ITableResult.GetMeasureData
            ' The Color and Fast modes share one reader because both leave raw ADOMD cells in grid
            ' user data. Full mode leaves QueryTableCell objects there, so it needs its own
            ' reader.
            Select Case DisplayMode
                Case DisplayModeEnum.Color, DisplayModeEnum.Fast
                    Return GetMeasureDataFast(MyMeasure, MyGridControl)
                Case DisplayModeEnum.Full
                    Return GetMeasureDataFull(MyMeasure, MyGridControl)
            End Select
        End Function
#End Region

#Region "Work functions"


        ''' <summary>
        ''' Prepares array with data (Adomd cells) for filling C1FlexGrid control with normal look.
        ''' </summary>
        ''' <param name="MyGridControl">Instance of C1FlexGrid object which will be filled with data stored in QueryResult's CellSet and calculated measures</param>
        ''' <remarks>Function need for filling the grid. 
        ''' Function detects each cell and it's declaration (Axis, CellMode, NamedSet,...)
        ''' Result of function is array which contains QueryResultCells for every cell </remarks>
        Friend Overloads Sub PrepareGridDataArrayFull(ByRef MyGridControl As C1FlexGrid)

            Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
            Dim MyTableCell As QueryTableCell = Nothing
            ' PomGriddArray holds the lengths and RowColumnOffset the lower bounds for the
            ' multi-dimensional array created below.
            Dim PomGriddArray() As Integer
            Dim RowColumnOffset() As Integer
            Dim MyVerInfo As VirtualErrorInfoBase = Nothing

            ' These are ordinals of the server cell properties found on the first cell. They are
            ' reused for every cell, which assumes all cells in the CellSet list their properties
            ' in the same order.
            Dim CellBackColorOrd, CellForeColorOrd, CellFontSizeOrd, CellFormatStringOrd As Integer

            Dim imaLi_Cell_Boja As Boolean = False

            Dim imaLi_Boja_Pozadine, imaLi_Boja_Slova, imaLi_Font_Size, imaLi_Server_Format_String As Boolean

            Dim ServerCellStyle As CellStyle = Nothing

            Dim rowX As Integer
            Dim colY As Integer

            Dim MyRowElements As QueryTableParserMembers

            Dim MeasureNameForUniqueName As String = String.Empty

            Dim IsFromSingleAxis As Boolean = False
            ' The data array is sized RowCount by ColumnCount, and its lower bounds equal the
            ' fixed row and column counts so that its indexes match grid coordinates. Example:
            ' with 2 fixed rows, 1 fixed column and RowCount 3, the valid row indexes are 2 to 4
            ' and column indexes start at 1.
            ReDim PomGriddArray(1)
            ReDim RowColumnOffset(1)
            PomGriddArray(0) = RowCount
            PomGriddArray(1) = ColumnCount
            RowColumnOffset(0) = mvarFixedRowCount
            RowColumnOffset(1) = mvarFixedColumnCount

            ' A new array replaces any earlier one. Even when the method exits early below,
            ' callers find a freshly sized but empty array, not stale cells.
            If Not mvarDataArray Is Nothing Then
                mvarDataArray = Nothing
            End If

            mvarDataArray = Array.CreateInstance(GetType(QueryTableCell), PomGriddArray, RowColumnOffset)

            ' brojac is a running cell index in row-major order starting at 0. It becomes each
            ' QueryTableCell's CellIndex, so the third cell of a 4-column grid's second row gets
            ' 6.
            Dim brojac As Integer = 0

            Dim MyMeasure As QueryMeasure

            Try

                ' With no measures there is nothing to type or count cells against, so the empty
                ' array is left in place and no Grid change is raised.
                If Me.QueryMeasures.Count <= 0 Then
                    Exit Sub
                End If

                ' Each measure's cell count starts at zero, so the IncreaseTrueCellCount calls
                ' below count only the cells of this fill.
                If Me.QueryMeasures.Count > 0 Then
                    For Each MyMeasure In Me.QueryMeasures
                        MyMeasure.ResetCellCount()
                    Next

                End If

                ' Without a column axis no cell can be placed. The warning is stored in
                ' mvarLastError and raised, and the method returns with the empty array.
                If mvarColumnAxis Is Nothing Then
                    mvarLastError = New ApplicationError(ErrorTypeEnum.LogicError, ErrorSeverityEnum.Warning, 1, "Column Axis is not defined", "QueryResult", "Class: QueryResult" & vbNewLine & "Function: PrepareCompleteGridInfo()")
                    OnPropertyChanged(PropertyEnum.LastError, CObj(mvarLastError))
                    Exit Sub
                Else

                    ' When the query names no measure, every cell belongs to the first measure in
                    ' QueryMeasures.
                    If MeasureNotSpecified Then
                        'ako nema nareðenog WITH rada za query, uzmi prvu primjetivu meru
                        IsFromSingleAxis = True
                        MeasureNameForUniqueName = Me.QueryMeasures(0).MeasureName
                    End If

                    Dim colOffset As Integer = Me.GridColumnNumberCorrection

                    ' In the default-measure path no server cell properties are read and no
                    ' per-column measure lookup is made. Every cell is built the same way, then
                    ' Grid is raised and the method returns.
                    If MeasureNotSpecified Then

                        'niti jedna mjera nije stavljena u WITH MEMBER [MEASURES].[neka]Fin... SELECT...WHERE upit
                        'dakle ... radi se od default mjere
                        MyMeasure = Me.QueryMeasures(0)
                        MeasureNameForUniqueName = Me.QueryMeasures(0).MeasureName

                        ' Axes.Count - 1 is 0 for a single-axis query and 1 for a query with both
                        ' columns and rows. For any other axis count no cells are created, but
                        ' Grid is still raised.
                        Select Case CellSet.Axes.Count - 1

                            Case 0 'select from [kub]

                                rowX = mvarFixedRowCount
                                For rowCounter As Integer = 0 To mvarRowCount - 1
                                    colY = mvarFixedColumnCount
                                    For colCounter As Integer = 0 To mvarColumnCount - 1

                                        ' On a single axis the CellSet is indexed by column
                                        ' position alone, so every grid row of this loop reads the
                                        ' same sequence of cells.
                                        MyCell = CellSet(colCounter)
                                        MyTableCell = New QueryTableCell(Me, MyMeasure)
                                        MyTableCell.CellIndex = brojac
                                        If Not MyCell.Value Is Nothing Then
                                            MyTableCell.ValueOriginal = MyCell.Value

                                        End If
                                        If Not MyCell.FormattedValue Is Nothing Then
                                            MyTableCell.FormattedValueOriginal = MyCell.FormattedValue
                                        End If

                                        ' PrepareMeasureDataType runs only when the cell has a
                                        ' value, so empty cells keep whatever data type the
                                        ' QueryTableCell starts with.
                                        If Not MyCell.Value Is Nothing AndAlso Not MyMeasure Is Nothing Then MyMeasure.PrepareMeasureDataType(MyCell, MyTableCell, MyMeasure)

                                        If Not MyMeasure Is Nothing Then MyMeasure.IncreaseTrueCellCount(0.0)
                                        MyTableCell.CellRowOriginal = rowX
                                        MyTableCell.CellColumnOriginal = colY


                                        ' GetDrillElementsForFullDisplay gets zero-based data
                                        ' coordinates, made by subtracting the fixed row and
                                        ' column counts from grid coordinates.
                                        MyRowElements = GetDrillElementsForFullDisplay(rowX - mvarFixedRowCount, colY - mvarFixedColumnCount, Nothing)
                                        If Not MyRowElements Is Nothing Then
                                            MyTableCell.UpdateCellMembers(MyRowElements)
                                        End If

                                        ' The same QueryTableCell object goes into both
                                        ' mvarDataArray and the grid's user data, so a change
                                        ' through either one is seen through the other.
                                        mvarDataArray.SetValue(MyTableCell, rowX, colY)

                                        MyGridControl.SetUserData(rowX, colY, MyTableCell)
                                        colY += (1)
                                        brojac += (1)

                                    Next
                                    rowX += (1)

                                Next

                            Case 1 'select... on 0, ... on 1 from [kub]...

                                rowX = mvarFixedRowCount
                                For rowCounter As Integer = 0 To mvarRowCount - 1
                                    colY = mvarFixedColumnCount
                                    For colCounter As Integer = 0 To mvarColumnCount - 1

                                        ' Cells(column, row) takes the column position first,
                                        ' matching the ADOMD axis order of axis 0 then axis 1.
                                        MyCell = CellSet.Cells(colCounter, rowCounter)
                                        MyTableCell = New QueryTableCell(Me, MyMeasure)
                                        MyTableCell.CellIndex = brojac
                                        If Not MyCell.Value Is Nothing Then
                                            MyTableCell.ValueOriginal = MyCell.Value
                                        End If
                                        If Not MyCell.FormattedValue Is Nothing Then
                                            MyTableCell.FormattedValueOriginal = MyCell.FormattedValue
                                        End If

                                        If Not MyCell.Value Is Nothing AndAlso Not MyMeasure Is Nothing Then MyMeasure.PrepareMeasureDataType(MyCell, MyTableCell, MyMeasure)

                                        If Not MyMeasure Is Nothing Then MyMeasure.IncreaseTrueCellCount(0.0)
                                        MyTableCell.CellRowOriginal = rowX
                                        MyTableCell.CellColumnOriginal = colY

                                        MyRowElements = GetDrillElementsForFullDisplay(rowX - mvarFixedRowCount, colY - mvarFixedColumnCount, Nothing)
                                        If Not MyRowElements Is Nothing Then
                                            MyTableCell.UpdateCellMembers(MyRowElements)
                                        End If

                                        mvarDataArray.SetValue(MyTableCell, rowX, colY)

                                        MyGridControl.SetUserData(rowX, colY, MyTableCell)
                                        colY += (1)
                                        brojac += (1)

                                    Next
                                    rowX += (1)

                                Next

                        End Select
                        ' Listeners are told the grid content changed before the early return,
                        ' just as at the end of the normal path.
                        OnPropertyChanged(PropertyEnum.Grid, Nothing)
                        Exit Sub
                    End If

                    ' Only the first cell is checked for which optional server properties the
                    ' query returned. The ordinals found here are then used to read every other
                    ' cell.
                    If Not CellSet.Item(0) Is Nothing Then
                        MyCell = CellSet(0)

                        For i As Integer = 0 To MyCell.CellProperties.Count - 1
                            If MyCell.CellProperties(i).Name.ToUpper() = "BACK_COLOR" Then
                                imaLi_Boja_Pozadine = True
                                CellBackColorOrd = i
                            End If

                            If MyCell.CellProperties(i).Name.ToUpper() = "FORE_COLOR" Then
                                imaLi_Boja_Slova = True
                                CellForeColorOrd = i
                            End If

                            If MyCell.CellProperties(i).Name.ToUpper() = "FONT_SIZE" Then
                                imaLi_Font_Size = True
                                CellFontSizeOrd = i
                            End If

                            If MyCell.CellProperties(i).Name.ToUpper() = "FORMAT_STRING" Then
                                imaLi_Server_Format_String = True
                                CellFormatStringOrd = i
                            End If
                        Next
                    End If


                    ' ImamLi_Cell_Property is set here only when at least one property is present.
                    ' It is not cleared here when none are found.
                    If imaLi_Boja_Slova Or imaLi_Boja_Pozadine Or imaLi_Font_Size Or imaLi_Server_Format_String Then
                        imaLi_Cell_Boja = True
                        Me.ImamLi_Cell_Property = imaLi_Cell_Boja
                    End If

                    Select Case CellSet.Axes.Count - 1

                        Case 0 'select... from kub

                            rowX = mvarFixedRowCount
                            For rowCounter As Integer = 0 To mvarRowCount - 1
                                colY = mvarFixedColumnCount
                                For colCounter As Integer = 0 To mvarColumnCount - 1

                                    MyCell = CellSet.Item(colCounter)

                                    ' The first measure is the fallback. When the column parser
                                    ' has a measure level, the member at this column position
                                    ' names the cell's measure, and that unique name is looked up
                                    ' in QueryMeasures.
                                    MyMeasure = Me.QueryMeasures(0)
                                    MeasureNameForUniqueName = MyMeasure.MeasureName

                                    If Not Me.mvarTableColumnParser Is Nothing Then
                                        If Not Me.mvarTableColumnParser.TableMeasureLevel Is Nothing Then
                                            MeasureNameForUniqueName = Me.mvarTableColumnParser.TableMeasureLevel.ParserMembers(colCounter).UniqueName
                                            MyMeasure = Me.QueryMeasures(MeasureNameForUniqueName)
                                        End If
                                    End If

                                    MyTableCell = New QueryTableCell(Me, MyMeasure)
                                    MyTableCell.CellIndex = brojac

                                    ' Reading Value can throw when the server returns an error for
                                    ' a cell. The message then becomes both the value and the
                                    ' formatted text, the cell is marked non-numeric, and the jump
                                    ' skips measure typing, cell counting and server styling. The
                                    ' cell is still positioned and stored.
                                    Try
                                        If Not MyCell.Value Is Nothing Then
                                            MyTableCell.ValueOriginal = MyCell.Value
                                        End If
                                    Catch ex As Exception
                                        MyTableCell.ValueOriginal = ex.Message
                                        MyTableCell.FormattedValueOriginal = ex.Message
                                        MyTableCell.IsNumericCell = False
                                        MyTableCell.ErrorDescription = ex.Message
                                        GoTo SetCellPosition
                                    End Try

                                    If Not MyCell.Value Is Nothing Then
                                        MyTableCell.ValueOriginal = MyCell.Value
                                    End If

                                    If Not MyCell.FormattedValue Is Nothing Then
                                        MyTableCell.FormattedValueOriginal = MyCell.FormattedValue
                                    End If

                                    If Not MyCell.Value Is Nothing AndAlso Not MyMeasure Is Nothing Then MyMeasure.PrepareMeasureDataType(MyCell, MyTableCell, MyMeasure)

                                    If Not MyMeasure Is Nothing Then MyMeasure.IncreaseTrueCellCount(0.0)

                                    ' Server styling applies only when the first cell showed at
                                    ' least one of the optional properties. Each property is still
                                    ' copied only when this cell's own value for it is non-null.
                                    If imaLi_Cell_Boja Then

                                        If imaLi_Boja_Pozadine Then
                                            If Not MyCell.CellProperties.Item(CellBackColorOrd).Value Is Nothing Then
                                                ' VratiServerskuBoju turns the property at the given
                                                ' ordinal into the color kept on the cell. The
                                                ' DaLiImaServer flags tell later code that a server
                                                ' value exists.
                                                MyTableCell.ServerBackColor = VratiServerskuBoju(MyCell, ServerCellStyle, CellBackColorOrd)
                                                MyTableCell.DaLiImaServerBackColor = True
                                            End If
                                        End If

                                        If imaLi_Boja_Slova Then
                                            If Not MyCell.CellProperties.Item(CellForeColorOrd).Value Is Nothing Then
                                                MyTableCell.ServerForeColor = VratiServerskuBoju(MyCell, ServerCellStyle, CellForeColorOrd)
                                                MyTableCell.DaLiImaServerForeColor = True
                                            End If
                                        End If

                                        If imaLi_Server_Format_String Then
                                            If Not MyCell.CellProperties.Item(CellFormatStringOrd).Value Is Nothing Then
                                                ' The server format string is first passed through
                                                ' ProvjeriFormatQTR before it is stored as the
                                                ' cell's own format.
                                                MyTableCell.ServerFormatPerSingleCell = ProvjeriFormatQTR(CStr(MyCell.CellProperties.Item(CellFormatStringOrd).Value))
                                                MyTableCell.DaLiImaServerFormatSingleCell = True
                                            End If
                                        End If
                                    End If

' Error cells from the value read above land here, so they still get coordinates, drill members
' and a place in the array and grid.
SetCellPosition:
                                    MyTableCell.CellRowOriginal = rowX
                                    MyTableCell.CellColumnOriginal = colY

                                    MyRowElements = GetDrillElementsForFullDisplay(rowX - mvarFixedRowCount, colY - mvarFixedColumnCount, Nothing)
                                    If Not MyRowElements Is Nothing Then
                                        MyTableCell.UpdateCellMembers(MyRowElements)
                                    End If

                                    mvarDataArray.SetValue(MyTableCell, rowX, colY)
                                    MyGridControl.SetUserData(rowX, colY, MyTableCell)
                                    colY += (1)
                                    brojac += (1)

                                Next
                                rowX += (1)

                            Next


                        Case 1 'select ... on 0, ... on 1 from kub

                            rowX = mvarFixedRowCount
                            For rowCounter As Integer = 0 To mvarRowCount - 1
                                colY = mvarFixedColumnCount
                                For colCounter As Integer = 0 To mvarColumnCount - 1

                                    ' Each ADOMD read in the two-axis path is wrapped on its own,
                                    ' so a failure in one step does not stop the cell from being
                                    ' built and stored.
                                    Try
                                        MyCell = CellSet.Cells(colCounter, rowCounter)
                                    Catch oEx As Exception
                                    End Try


                                    MyMeasure = Me.QueryMeasures(0)
                                    MeasureNameForUniqueName = MyMeasure.MeasureName

                                    ' The measure comes from the column position when measures lie
                                    ' on columns and from the row position when they lie on rows.
                                    ' Example: with measures on rows, grid row 5 with 2 fixed rows
                                    ' uses the member at rowCounter 3 of the row parser's measure
                                    ' level.
                                    Select Case Me.MeasuresAxisPosition
                                        Case TableAxis.Columns
                                            If Not mvarTableColumnParser Is Nothing Then
                                                If Not mvarTableColumnParser.TableMeasureLevel Is Nothing Then
                                                    MeasureNameForUniqueName = mvarTableColumnParser.TableMeasureLevel.ParserMembers(colCounter).UniqueName
                                                    MyMeasure = Me.QueryMeasures(MeasureNameForUniqueName)
                                                End If
                                            End If
                                        Case TableAxis.Rows
                                            If Not mvarTableRowParser Is Nothing Then
                                                If Not mvarTableRowParser.TableMeasureLevel Is Nothing Then
                                                    MeasureNameForUniqueName = mvarTableRowParser.TableMeasureLevel.ParserMembers(rowCounter).UniqueName
                                                    MyMeasure = Me.QueryMeasures(MeasureNameForUniqueName)
                                                End If
                                            End If
                                    End Select

                                    MyTableCell = New QueryTableCell(Me, MyMeasure)
                                    MyTableCell.CellIndex = brojac

                                    Try
                                        If Not MyCell.Value Is Nothing Then
                                            MyTableCell.ValueOriginal = MyCell.Value
                                        End If
                                    Catch ex As Exception
                                        MyTableCell.ValueOriginal = Nothing
                                        MyTableCell.ErrorDescription = ex.Message
                                    End Try

                                    Try
                                        If Not MyCell.FormattedValue Is Nothing Then
                                            MyTableCell.FormattedValueOriginal = MyCell.FormattedValue
                                        End If
                                    Catch ex As Exception
                                    End Try

                                    Try

                                        If Not MyCell.Value Is Nothing AndAlso Not MyMeasure Is Nothing Then MyMeasure.PrepareMeasureDataType(MyCell, MyTableCell, MyMeasure)
                                    Catch oEx As Exception

                                    End Try


                                    ' Cells are counted for their measure even when the value read
                                    ' failed.
                                    If Not MyMeasure Is Nothing Then MyMeasure.IncreaseTrueCellCount(0.0)

                                    If imaLi_Cell_Boja Then
                                        If Not MyTableCell Is Nothing Then

                                            If imaLi_Boja_Pozadine Then
                                                If Not MyCell.CellProperties.Item(CellBackColorOrd).Value Is Nothing Then
                                                    MyTableCell.ServerBackColor = VratiServerskuBoju(MyCell, ServerCellStyle, CellBackColorOrd)
                                                    MyTableCell.DaLiImaServerBackColor = True
                                                End If

                                            End If

                                            If imaLi_Boja_Slova Then
                                                If Not MyCell.CellProperties.Item(CellForeColorOrd).Value Is Nothing Then
                                                    MyTableCell.ServerForeColor = VratiServerskuBoju(MyCell, ServerCellStyle, CellForeColorOrd)
                                                    MyTableCell.DaLiImaServerForeColor = True
                                                End If

                                            End If

                                            Try
                                                If imaLi_Server_Format_String Then
                                                    If Not MyCell.CellProperties.Item(CellFormatStringOrd).Value Is Nothing Then
                                                        MyTableCell.ServerFormatPerSingleCell = ProvjeriFormatQTR(CStr(MyCell.CellProperties.Item(CellFormatStringOrd).Value))
                                                        MyTableCell.DaLiImaServerFormatSingleCell = True
                                                    End If
                                                End If
                                            Catch oEx As Exception

                                            End Try

                                        End If
                                    End If

                                    MyTableCell.CellRowOriginal = rowX
                                    MyTableCell.CellColumnOriginal = colY


                                    MyRowElements = GetDrillElementsForFullDisplay(rowX - mvarFixedRowCount, colY - mvarFixedColumnCount, Nothing)
                                    If Not MyRowElements Is Nothing Then
                                        MyTableCell.UpdateCellMembers(MyRowElements)
                                    End If


                                    mvarDataArray.SetValue(MyTableCell, rowX, colY)
                                    MyGridControl.SetUserData(rowX, colY, MyTableCell)
                                    colY += (1)
                                    brojac += (1)

                                Next
                                rowX += (1)

                            Next

                    End Select
                    ' Grid is raised once after all cells are stored, so listeners redraw from a
                    ' complete array.
                    OnPropertyChanged(PropertyEnum.Grid, Nothing)

                End If

            Catch oEx As OutOfMemoryException
                MyVerInfo = New ApplicationError(ErrorTypeEnum.System, ErrorSeverityEnum.Warning, oEx, "PrepareGridDataArrayFull")
            Catch ex As Exception
                mvarLastError = New ApplicationError(ErrorTypeEnum.System, ErrorSeverityEnum.Warning, ex, "QueryResult")
                OnPropertyChanged(PropertyEnum.LastError, CObj(mvarLastError))
            Finally

                ' MyVerInfo is set only by the OutOfMemoryException handler, so the array is
                ' released only in that case.
                If Not MyVerInfo Is Nothing Then
                    If Not mvarDataArray Is Nothing Then
                        mvarDataArray = Nothing
                    End If

                    OnPropertyChanged(PropertyEnum.LastError, CObj(MyVerInfo))
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Retrieves array with numeric data of given measure from the grid filled in fast display mode.
        ''' </summary>
        ''' <param name="MyMeasure">Specifies measure for which we retrieve data</param>
        ''' <param name="MyGridControl">Specifies the grid filled with given result.</param>
        ''' <returns>Array of doubles with lower bounds 1</returns>
        Public Function GetMeasureDataFast(ByRef MyMeasure As QueryMeasure, ByRef MyGridControl As C1FlexGrid) As System.Array
            ' ArrayRow and ArrayColumn are 1-based positions in the result and advance only for
            ' cells that are kept. RowIndex and ColIndex walk grid coordinates.
            Dim RowIndex, ColIndex, ArrayColumn, MeasureColumnCount As Integer
            Dim MyData As System.Array = Nothing
            Dim RowAdded As Boolean
            Dim FirstColumn, FirstRow As Integer
            Dim CellMeasure As QueryMeasure
            Dim ArrayRow, MeasureRowCount As Integer
            Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell

            ' The array shape depends on where measures lie. On columns, its width is the number
            ' of matching measure columns and its height is all data rows. On rows, its height is
            ' the number of matching measure rows and its width is all data columns.
            Select Case MeasuresAxisPosition
                Case TableAxis.Columns
                    FirstRow = mvarFixedRowCount
                    FirstColumn = mvarFixedColumnCount
                    With MyGridControl
                        MeasureRowCount = 0
                        MeasureColumnCount = 0
                        ' Columns are scanned from the first fixed column up to the last one
                        ' before the trailing sum columns. Only the first data row is checked to
                        ' decide which columns carry the requested measure.
                        For ColIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                            CellMeasure = Nothing
                            ' Only user data that is an ADOMD Cell is used, the form fast display
                            ' stores. Anything else in user data is treated as empty.
                            If Not .GetUserData(FirstRow, ColIndex) Is Nothing AndAlso .GetUserData(FirstRow, ColIndex).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then CellMeasure = GetFastQueryMeasure(MyGridControl, FirstRow, ColIndex)
                            If Not CellMeasure Is Nothing AndAlso CellMeasure.MeasureName.Equals(MyMeasure.MeasureName) Then MeasureColumnCount += 1
                        Next

                        ' The height uses the grid's own fixed row count, while the loops start at
                        ' mvarFixedRowCount. The two must agree for every data row to fit in the
                        ' array.
                        MeasureRowCount = .Rows.Count - mvarSumRowCount - .Rows.Fixed
                        Dim Lengths() As Integer = {MeasureRowCount, MeasureColumnCount}
                        ' Lower bounds of 1 make the first value sit at (1, 1). Callers must index
                        ' from 1, not 0.
                        Dim LowerBounds() As Integer = {1, 1}
                        MyData = Array.CreateInstance(GetType(Double), Lengths, LowerBounds)

                        ArrayRow = 0
                        ArrayColumn = 0
                        ' ArrayRow advances for every data row, matching or not, so the row count
                        ' always equals MeasureRowCount.
                        For RowIndex = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                            ArrayRow += 1
                            ArrayColumn = 0
                            For ColIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                MyCell = Nothing
                                CellMeasure = Nothing
                                If Not .GetUserData(RowIndex, ColIndex) Is Nothing AndAlso .GetUserData(RowIndex, ColIndex).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then MyCell = CType(.GetUserData(RowIndex, ColIndex), Microsoft.AnalysisServices.AdomdClient.Cell)
                                If Not MyCell Is Nothing Then CellMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, ColIndex)

                                ' A cell is kept only when its measure has the requested name and
                                ' is numeric. This relies on each row holding the measure in the
                                ' same columns as the first row; a row with more matching cells
                                ' would step past MeasureColumnCount.
                                If Not CellMeasure Is Nothing AndAlso CellMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso CellMeasure.IsNumeric Then
                                    ArrayColumn += 1
                                    ' Zero is written first, so a kept cell with a null value
                                    ' still counts as 0 in the result.
                                    MyData.SetValue(0, ArrayRow, ArrayColumn)
                                    If CellMeasure.IsNumeric AndAlso Not MyCell.Value Is Nothing Then
                                        ' Values are clamped before storing. Below -1.0E+308
                                        ' becomes 0, and above 1.0E+308 becomes 1.0E+308. Example:
                                        ' 1.5E+308 is stored as 1.0E+308, and -1.5E+308 as 0.
                                        If CDbl(MyCell.Value) < -1.0E+308 Then
                                            MyData.SetValue(0, ArrayRow, ArrayColumn)
                                        ElseIf CDbl(MyCell.Value) > 1.0E+308 Then
                                            MyData.SetValue(1.0E+308, ArrayRow, ArrayColumn)
                                        Else
                                            MyData.SetValue(CDbl(MyCell.Value), ArrayRow, ArrayColumn)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End With

                Case TableAxis.Rows
                    FirstRow = mvarFixedRowCount
                    FirstColumn = mvarFixedColumnCount
                    With MyGridControl
                        MeasureRowCount = 0
                        MeasureColumnCount = 0
                        ' Only the first data column is checked to decide which rows carry the
                        ' requested measure.
                        For RowIndex = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                            CellMeasure = Nothing
                            If Not .GetUserData(RowIndex, FirstColumn) Is Nothing AndAlso .GetUserData(RowIndex, FirstColumn).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then CellMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, FirstColumn)
                            If Not CellMeasure Is Nothing AndAlso CellMeasure.MeasureName.Equals(MyMeasure.MeasureName) Then MeasureRowCount += 1
                        Next

                        ' With measures on rows, every data column between the fixed columns and
                        ' the sum columns gets a place in the array.
                        MeasureColumnCount = .Cols.Count - mvarSumColumnCount - mvarFixedColumnCount
                        Dim Lengths() As Integer = {MeasureRowCount, MeasureColumnCount}
                        Dim LowerBounds() As Integer = {1, 1}
                        MyData = Array.CreateInstance(GetType(Double), Lengths, LowerBounds)

                        ArrayRow = 0
                        ArrayColumn = 0
                        ' ArrayColumn restarts for each grid row, but ArrayRow advances only for
                        ' rows that hold at least one kept cell. Rows of other measures leave no
                        ' gap.
                        For RowIndex = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                            ArrayColumn = 0
                            RowAdded = False
                            For ColIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                MyCell = Nothing
                                CellMeasure = Nothing
                                If Not .GetUserData(RowIndex, ColIndex) Is Nothing AndAlso .GetUserData(RowIndex, ColIndex).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then MyCell = CType(.GetUserData(RowIndex, ColIndex), Microsoft.AnalysisServices.AdomdClient.Cell)
                                If Not MyCell Is Nothing Then CellMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, ColIndex)

                                If Not CellMeasure Is Nothing AndAlso CellMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso CellMeasure.IsNumeric Then
                                    ' RowAdded makes ArrayRow advance once per grid row, on its
                                    ' first kept cell. Example: grid rows for measures A, B, A
                                    ' give A the array rows 1 and 2.
                                    If Not RowAdded Then
                                        RowAdded = True
                                        ArrayRow += 1
                                    End If
                                    ArrayColumn += 1
                                    ' As in the column case, a kept cell starts at 0, so null
                                    ' values read as 0.
                                    MyData.SetValue(0, ArrayRow, ArrayColumn)
                                    If CellMeasure.IsNumeric AndAlso Not MyCell.Value Is Nothing Then
                                        ' The same clamping as the column case: below -1.0E+308
                                        ' becomes 0, above 1.0E+308 becomes 1.0E+308.
                                        If CDbl(MyCell.Value) < -1.0E+308 Then
                                            MyData.SetValue(0, ArrayRow, ArrayColumn)
                                        ElseIf CDbl(MyCell.Value) > 1.0E+308 Then
                                            MyData.SetValue(1.0E+308, ArrayRow, ArrayColumn)
                                        Else
                                            MyData.SetValue(CDbl(MyCell.Value), ArrayRow, ArrayColumn)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End With
            End Select

            ' For a MeasuresAxisPosition other than Columns or Rows no array is built, and Nothing
            ' is returned.
            Return MyData
        End Function


#End Region

    End Class

End Namespace
