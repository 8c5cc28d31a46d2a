' Declares the contract between a query result laid out as a table and the C1FlexGrid that shows
' it. Methods receive the grid ByRef to fill, repaint, filter, style or read it. Properties carry
' display switches, row and column counts, header lengths, and corrections between grid positions
' and result positions. Views reach these members only through this interface, whether the object
' behind it is a table result or a static report result.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    ''' <summary>
    ''' A query's result laid out as a grid table: the table and static report results implement it,
    ''' and the table views read and repaint the grid through it.
    ''' </summary>
    Public Interface ITableResult
        Sub DisplayTime_AddValue(ByVal QueryDisplayTime As Double)
        Sub DisplayTime_SetValue(ByVal QueryDisplayTime As Double)
        ''' <summary>
        ''' The optional ByRef parameter defaults to Nothing. Being ByRef, it can also pass a
        ''' QueryAdomdCellMembers back to the caller alongside the returned String.
        ''' </summary>
        Function GetFastMembersSubTotals(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryAdomdCellMembers = Nothing) As String
        ''' <summary>
        ''' Returns QueryTableParserMembers and also takes an optional ByRef argument of the same
        ''' type, which is Nothing when omitted.
        ''' </summary>
        Function GetFullMembers(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryTableParserMembers = Nothing) As QueryTableParserMembers
        ''' <summary>
        ''' The column and row variants each take a single index instead of a cell position.
        ''' </summary>
        Function GetFullMembersCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer) As QueryTableParserMembers
        Function GetFullMembersRow(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer) As QueryTableParserMembers
        Function GetFullMembersSubTotals(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryAdomdCellMembers = Nothing) As String
        Function GetFastQueryMeasure(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer) As QueryMeasure
        ''' <summary>
        ''' Settable, unlike ResultsMode, which is read-only. Both use GridResultsModeEnum.
        ''' </summary>
        Property ResultModePrevious() As GridResultsModeEnum
        Property LockFilter() As Boolean
        Property SkipNormalView() As Boolean
        Property DataRowsInserted() As Integer
        Property DataColsInserted() As Integer
        ''' <summary>
        ''' All three corrections are read-only here, so callers can apply them but not change them.
        ''' </summary>
        ReadOnly Property GridColumnNumberCorrection() As Integer
        ReadOnly Property GridRowNumberCorrection() As Integer
        ReadOnly Property GridFixedColumnNumberCorrection() As Integer
        ''' <summary>
        ''' Both the grid and the QueryStaticReportPanel are passed ByRef, so the implementation may
        ''' replace either reference.
        ''' </summary>
        Sub AddTableHeaderMembers(ByRef MyGridControl As C1FlexGrid, ByRef MyPanel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel)
        Sub AddTableDataMembers(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyPanel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel)
        Property GraphColorSchemaName() As String
        ''' <summary>
        ''' Maps integer keys to colours. The schema's name is a separate property.
        ''' </summary>
        Property GraphColorSchema() As Dictionary(Of Integer, Color)
        ''' <summary>
        ''' MyIncludeData is False when omitted, here and in DisplayZerosInsteadNULLs.
        ''' </summary>
        Sub DisplayExceptions(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        Sub DisplayZerosInsteadNULLs(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        Property DoIHaveSubtotalsGrouping() As Boolean
        Property SubtotalsGroupingColumn() As Integer
        Property SubtotalsGroupingColumnString() As String
        Property DoIHaveSubtotalsColumnsType() As Boolean
        Property SubtotalsColumnsTypeNumber() As Integer
        ''' <summary>
        ''' Add, Remove and Clear all take the same key and value pair, Clear included.
        ''' </summary>
        Sub SubTotalsColTypesAdd(ByVal Kkey As String, ByVal Vvalue As String)
        Sub SubTotalsColTypesRemove(ByVal Kkey As String, ByVal Vvalue As String)
        Sub SubTotalsColTypesClear(ByVal Kkey As String, ByVal Vvalue As String)
        Property ImaLiCellProperties() As Boolean
        ''' <summary>
        ''' The Off and On calls form a pair on the same grid argument.
        ''' </summary>
        Sub SetFiltersOnGridOff(ByRef ThisgridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        Sub SetFiltersOnGridOn(ByRef ThisgridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        ''' <summary>
        ''' The image list is Nothing when omitted.
        ''' </summary>
        Sub ShowMiniGraphNumericNoMergeFast(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing, Optional ByVal ControlQueryMeasureUN As String = "")
        Sub ShowPercentInSeriesDataFast(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
        Property IsPivotMode() As Boolean
        ''' <summary>
        ''' ControlString is optional on all three repaint methods.
        ''' </summary>
        Sub RepaintGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "")
        Sub RepaintRowHeaders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "")
        Sub RepaintColumnHeaders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "")
        ''' <summary>
        ''' Returns an untyped System.Array, so callers must cast its elements.
        ''' </summary>
        Function GetMeasureData(ByRef MyMeasure As QueryMeasure, ByRef MyGridControl As C1FlexGrid) As System.Array
        Sub CleanupALL()
        Property IsNormalPlusSubTotalView_PreviousView() As Boolean
        Property IsNormalPlusSubTotalView() As Boolean
        Property IsNonFormatedValue() As Boolean
        Property IsFormatShortNoZeros() As Boolean
        Property IsFormatShort() As Boolean
        Property IsCPNonFormatedValue() As Boolean
        ReadOnly Property ObjectType As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ObjectTypeEnum
        Property TableRowHeaderLength() As Integer
        Property TableColumnHeaderLength() As Integer
        ReadOnly Property IsCheckRowLength() As Boolean
        ReadOnly Property IsCheckColumnLength() As Boolean
        ReadOnly Property IsKPIdefined() As Boolean
        ReadOnly Property IsRankCalculated() As Boolean
        Property LastMeasureName() As String
        ReadOnly Property ResultsMode() As GridResultsModeEnum
        ReadOnly Property QueryGraph2DAllMembers() As QueryGraph2DAllMembers
        ReadOnly Property IsExceptionDefined() As Boolean
        ReadOnly Property SumRowCount() As Integer
        ReadOnly Property SumColumnCount() As Integer
        ''' <summary>
        ''' A read-only property with a parameter: it is read as IsTrueTableMember(member), not
        ''' called like a method.
        ''' </summary>
        ReadOnly Property IsTrueTableMember(ByVal MyMember As QueryTableParserMember) As Boolean
        Property SortMode() As SortModeEnum
        Property IsGridFiltered() As Boolean
        Sub SetHierarchyStyles(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        ''' <summary>
        ''' One overload takes a query Heirarchy and the other a QueryStaticReportHierarchy, so
        ''' table and static layouts style hierarchies through the same call.
        ''' </summary>
        Overloads Sub SetHierarchyStyle(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal IsRow As Boolean, ByVal hh As Heirarchy, ByVal hierarchyFormatString As String)
        Overloads Sub SetHierarchyStyle(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal IsRow As Boolean, ByVal hh As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy, ByVal hierarchyFormatString As String)
        ReadOnly Property FilterCaption As String
        ReadOnly Property RowCount As Integer
        ReadOnly Property ColumnCount As Integer
        ''' <summary>
        ''' FixedRowCount and FixedColumnCount can be set, while the Actual counts below are
        ''' read-only and separate members.
        ''' </summary>
        Property FixedRowCount As Integer
        Property FixedColumnCount As Integer
        ReadOnly Property ActualFixedRowCount As Integer
        ReadOnly Property ActualFixedColumnCount As Integer
        ReadOnly Property ColumnHeirarchies As QueryStaticReportHeirarchies
        ReadOnly Property RowHeirarchies As QueryStaticReportHeirarchies
        ReadOnly Property QueryMeasures As QueryMeasures
        ReadOnly Property IsValid As Boolean
        ReadOnly Property MeasureSpecified As Boolean
        ReadOnly Property MeasureAxisPosition As Integer
        ReadOnly Property MeasureInFilter As Boolean
        Property DisplayMode As DisplayModeEnum
        ''' <summary>
        ''' The image list is Nothing when omitted.
        ''' </summary>
        Sub DisplayCellset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
    End Interface
End Namespace
