' Holds the state of one MDX query against a cube: the query text and its clauses, the helper
' objects for axes, measures and drill-down/up, the ADOMD cell set with its row, column and filter
' axes, a two-dimensional array of table cells, and timing figures. Both constructors build the
' helper collections, passing in this instance, and reset clause, timing and flag fields. Clause
' setters normalise text by trimming it and passing it through StripLeadingTokens. The WithClause
' setter also empties the four WITH-related collections. Three cleanup routines release different
' subsets of this state, and Dispose runs CleanupALL.
Imports GarroTix.Globals
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.ErrorInfo.Errors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings
Partial Public Class QueryResult : Inherits BaseObject : Implements IDisposable, IQueryMeasures
    ' The proper way to handle disposing is described as:
    ' Cleanup all managed types, and set all strong references to nothing (to aid the garbage collector)
    ' Cleanup all unmanaged types
    ' Prevent your finalizer from being called as it is no longer necessary.
    ' In short:
    ' call CleanupALL in Dispose() - to handle deterministic finalization
    ' Suppress your finalizer
#Region "Module Variables"
    ''' <summary>
    ''' Protected constant set to 1; nothing in this part of the class reads it.
    ''' </summary>
    Protected Const ERROR_CODE_DISPLAY_UNDEFINED = 1
    ''' <summary>
    ''' A single space character, kept as a named constant for building query text.
    ''' </summary>
    Protected Const EMPTY_SPACE As String = " "

    ''' <summary>
    ''' Fixed name string. ModuleName does not return it: it reports the runtime type name, which
    ''' differs for a derived class.
    ''' </summary>
    Protected Const DECLARED_MODULE_NAME As String = "QueryResult"
    ''' <summary>
    ''' Set through OrginalMdx, whose setter ignores Nothing, so once a value is assigned it can
    ''' only be replaced, not cleared, through the property.
    ''' </summary>
    Protected mvarOrginalMdx As String
    Protected mvarSourceMdx As String
    Protected mvarWithClause As String
    Protected mvarSelectClause As String
    ''' <summary>
    ''' Starts as an empty string in both constructors, so CubeName returns an empty string until a
    ''' FROM clause is stored.
    ''' </summary>
    Protected mvarFromClause As String       ' Cube (or subcube?) name
    Protected mvarWhereClause As String

    Protected mvarCellPropertiesClause As String
    Protected mvarMeasureNotSpecified As Boolean
    Protected mvarMeasureInFilter As Boolean  ' Measure is used inside (Measures().Current in [Measures].[Сумма_Приход]) WHERE clause

    ''' <summary>
    ''' Public field assigned from the constructor argument; none of the cleanup routines shown here
    ''' clear it.
    ''' </summary>
    Public mvarSelectedCube As Server.Cube
    Protected mvarQueryAxisObjects As QueryAxisObjects
    Protected mvarQueryMeasures As QueryMeasures
    Protected mvarDefaultQueryMeasure As QueryMeasure
    Protected mvarQueryDrillDown As QueryDrillDown
    Protected mvarQueryDrillUp As QueryDrillUp
    Protected mvarLastError As VirtualErrorInfoBase

    Protected mvarFixedRowCount As Integer
    Protected mvarFixedColumnCount As Integer
    Protected mvarRowCount As Integer
    Protected mvarColumnCount As Integer

    ''' <summary>
    ''' Four timing accumulators, set to 0 in both constructors.
    ''' </summary>
    Protected mvarQueryParseTime As Double
    Protected mvarQueryPrepareGridTime As Double
    Protected mvarQueryDisplayTime As Double
    Protected mvarQueryPrepareDataTime As Double

    ''' <summary>
    ''' ADOMD cell set for the executed query. The three axis fields below are cleared together with
    ''' it in CleanupALL and CleanupALLinternal, and only when the cell set itself is not Nothing.
    ''' </summary>
    Protected mvarCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
    Protected mvarColumnAxis As Microsoft.AnalysisServices.AdomdClient.Axis
    Protected mvarRowAxis As Microsoft.AnalysisServices.AdomdClient.Axis
    Protected mvarFilterAxis As Microsoft.AnalysisServices.AdomdClient.Axis

    ''' <summary>
    ''' Two-dimensional array whose elements are QueryTableCell objects. Each cleanup routine
    ''' disposes every element before dropping the array.
    ''' </summary>
    Protected mvarDataArray As Array
    ''' <summary>
    ''' Created empty in both constructors and cleared, then set to Nothing, by all three cleanup
    ''' routines.
    ''' </summary>
    Protected mvarPartialArrayList As ArrayList
    Protected mvarTableColumnParser As QueryTableParser
    Protected mvarTableRowParser As QueryTableParser

    Protected mvarDisplayMode As DisplayModeEnum
    Protected mvarSortMode As SortModeEnum

    ''' <summary>
    ''' Set to False by both constructors.
    ''' </summary>
    Protected mvarIsInternalExecution As Boolean

    ''' <summary>
    ''' The four WITH collections are created on demand and emptied whenever WithClause is assigned.
    ''' WithMembers and WithMeasures also create their collections lazily when read.
    ''' </summary>
    Protected mvarWithMemberClauses As StringCollection
    Protected mvarWithMeasureClauses As StringCollection

    Protected mvarWithMembers As StringCollection
    Protected mvarWithMeasures As StringCollection

    Protected mvarQueryWithMembers As QueryWithMembers

    Private mvarQueryTableFilters As QueryTableFilters

    Private mvarColumnQueryHierarchies As CPQueryHierarchies
    Private mvarRowQueryHierarchies As CPQueryHierarchies

    ''' <summary>
    ''' Public field that is also exposed through DimensionsAndHierarchies. Both constructors set it
    ''' to Nothing, and no cleanup routine touches it.
    ''' </summary>
    Public mvarDimensionsAndHierarchies As QueryStrings
    Private mvarDimensionsStrings As QueryStrings
    Private mvarHierarchiesString As QueryStrings

    ''' <summary>
    ''' Starts as True in both constructors; it is read and written only through
    ''' ClearedAfterExecution.
    ''' </summary>
    Public mvarClearedAfterExecution As Boolean

#End Region
    ' IDisposable
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Defaults to True and is exposed as IsItExcelTestQR.
    ''' </summary>
    Private bIsItExcelTest As Boolean = True

    ''' <summary>
    ''' Marker that DoubleSquareBrackets_Remove puts in place of each "]]" and
    ''' DoubleSquareBrackets_BringBack turns back into "]]". Both methods read this public field, so
    ''' it must not change between the two calls. Text that already contains the marker will not
    ''' come back as it was.
    ''' </summary>
    Public ReplaceDoubleBracketsString As String = "€€|\|||€€€\|||"
    ''' <summary>
    ''' Public flags that default to True.
    ''' </summary>
    Public IsPivotTable As Boolean = True
    Public IsMixedTable As Boolean = True

    ''' <summary>
    ''' Dropped only by CleanupALLinternal; CleanupALL and CleanupSOME leave it in place.
    ''' </summary>
    Private mvarCPAsynQuery As Server.CPAsynQuery
    Private mvarCPTableMemberProperties As CPTableMemberProperties
#Region "Creation/Initialization/Destruction"
    ''' <summary>
    ''' The MDX command argument is not stored here; query text reaches the object through
    ''' OrginalMdx, SourceMdx and the clause properties.
    ''' </summary>
    Public Sub New(ByRef MySelectedCube As Server.Cube, ByVal MyMdxCommand As String)
        MyBase.New()
        mvarSelectedCube = MySelectedCube
        mvarDisplayMode = DisplayModeEnum.Undefined
        mvarSortMode = SortModeEnum.Undefined

        mvarQueryParseTime = 0
        mvarQueryPrepareGridTime = 0
        mvarQueryDisplayTime = 0
        mvarQueryPrepareDataTime = 0
        ' Each helper gets a reference to this instance, so the helpers and this object refer to
        ' each other until a cleanup routine sets the fields to Nothing.
        mvarQueryAxisObjects = New QueryAxisObjects(Me)
        mvarQueryMeasures = New QueryMeasures(Me)
        mvarQueryDrillDown = New QueryDrillDown(Me)
        mvarQueryDrillUp = New QueryDrillUp(Me)
        mvarPartialArrayList = New ArrayList
        mvarIsInternalExecution = False
        mvarFromClause = ""
        mvarOrginalMdx = ""
        mvarDimensionsAndHierarchies = Nothing
        ' A new instance is marked as cleared until execution code sets ClearedAfterExecution
        ' otherwise.
        mvarClearedAfterExecution = True
    End Sub
    ''' <summary>
    ''' Same initialisation as the other constructor, and the row and column hierarchy collections
    ''' become the objects passed in. Any of the cleanup routines clears them, so the caller's
    ''' collections are emptied as well.
    ''' </summary>
    Public Sub New(ByRef MySelectedCube As Server.Cube, ByVal MyMdxCommand As String, ByVal rowHierarchies As CPQueryHierarchies, ByVal columnHierarchies As CPQueryHierarchies)
        MyBase.New()
        mvarSelectedCube = MySelectedCube
        mvarDisplayMode = DisplayModeEnum.Undefined
        mvarSortMode = SortModeEnum.Undefined

        mvarQueryParseTime = 0
        mvarQueryPrepareGridTime = 0
        mvarQueryDisplayTime = 0
        mvarQueryPrepareDataTime = 0
        mvarQueryAxisObjects = New QueryAxisObjects(Me)
        mvarQueryMeasures = New QueryMeasures(Me)
        mvarQueryDrillDown = New QueryDrillDown(Me)
        mvarQueryDrillUp = New QueryDrillUp(Me)
        mvarPartialArrayList = New ArrayList
        mvarIsInternalExecution = False
        mvarFromClause = ""
        mvarOrginalMdx = ""

        mvarColumnQueryHierarchies = New CPQueryHierarchies
        mvarRowQueryHierarchies = New CPQueryHierarchies

        mvarColumnQueryHierarchies = columnHierarchies
        mvarRowQueryHierarchies = rowHierarchies
        mvarDimensionsAndHierarchies = Nothing
        mvarClearedAfterExecution = True
    End Sub
    ''' <summary>
    ''' Runs CleanupALL only when disposing is True. Any exception it raises is caught here, so
    ''' Dispose always returns normally.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                CleanupALL()
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point of the IDisposable pattern: it disposes managed state and then tells the
    ''' garbage collector not to finalise this instance.
    ''' </summary>
    Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in CleanupALL() above.
        Dispose(True)
        ' Called after cleanup, so a finaliser never repeats the work.
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Full release used by Dispose. It differs from CleanupALLinternal in three ways: it calls the
    ''' base cleanup first, leaves the drill-down and drill-up objects and the async query in place,
    ''' and sets the table filters to Nothing without clearing them first. Neither routine touches
    ''' the measures collection; only CleanupSOME releases it.
    ''' </summary>
    Public Overrides Sub CleanupALL()
        ' Base cleanup runs before any field of this class is released.
        MyBase.CleanupALL()

        ' The loops use GetLowerBound and GetUpperBound, so they work for arrays that do not start
        ' at zero. Any exception, for example from a Nothing element or an array that is not
        ' two-dimensional, ends the loop early and is ignored. The array is then dropped anyway.
        If Not mvarDataArray Is Nothing Then
            Try
                Dim i As Integer
                Dim j As Integer
                Dim cell As QueryTableCell

                ' Row dimension outer, column dimension inner; for a 3 by 2 array this disposes
                ' cells (0,0),(0,1),(1,0) and so on through (2,1).
                For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                        cell = mvarDataArray.GetValue(i, j)
                        cell.Dispose()
                        cell = Nothing
                    Next j
                Next i
            Catch exp As Exception
            End Try
            ' Runs whether or not the disposal loop finished.
            mvarDataArray = Nothing
        End If

        ' The collection is emptied before the reference is dropped, so other holders of the same
        ' collection also see it empty.
        If Not mvarQueryAxisObjects Is Nothing Then
            If mvarQueryAxisObjects.Count > 0 Then mvarQueryAxisObjects.Clear()
            mvarQueryAxisObjects = Nothing
        End If

        If Not mvarPartialArrayList Is Nothing Then
            mvarPartialArrayList.Clear()
            mvarPartialArrayList = Nothing
        End If
        ' Both parsers are disposed, not just dereferenced, and the TableColumnParser and
        ' TableRowParser properties return Nothing afterwards.
        If Not mvarTableColumnParser Is Nothing Then
            mvarTableColumnParser.Dispose()
            mvarTableColumnParser = Nothing
        End If
        If Not mvarTableRowParser Is Nothing Then
            mvarTableRowParser.Dispose()
            mvarTableRowParser = Nothing
        End If

        ' These collections may be the ones passed into the second constructor, so clearing them
        ' also empties the caller's objects.
        If Not mvarColumnQueryHierarchies Is Nothing Then
            mvarColumnQueryHierarchies.Clear()
            mvarColumnQueryHierarchies = Nothing
        End If

        If Not mvarRowQueryHierarchies Is Nothing Then
            mvarRowQueryHierarchies.Clear()
            mvarRowQueryHierarchies = Nothing
        End If

        If Not mvarWithMemberClauses Is Nothing Then
            mvarWithMemberClauses.Clear()
            mvarWithMemberClauses = Nothing
        End If

        If Not mvarWithMeasureClauses Is Nothing Then
            mvarWithMeasureClauses.Clear()
            mvarWithMeasureClauses = Nothing
        End If

        If Not mvarWithMembers Is Nothing Then
            mvarWithMembers.Clear()
            mvarWithMembers = Nothing
        End If

        If Not mvarWithMeasures Is Nothing Then
            mvarWithMeasures.Clear()
            mvarWithMeasures = Nothing
        End If

        If Not mvarCPTableMemberProperties Is Nothing Then
            mvarCPTableMemberProperties.Clear()
            mvarCPTableMemberProperties = Nothing
        End If


        ' If the cell set is already Nothing, the axis fields are left unchanged.
        If Not mvarCellSet Is Nothing Then
            If Not mvarRowAxis Is Nothing Then mvarRowAxis = Nothing
            If Not mvarColumnAxis Is Nothing Then mvarColumnAxis = Nothing
            If Not mvarFilterAxis Is Nothing Then mvarFilterAxis = Nothing
            mvarCellSet = Nothing
        End If

        If Not mvarCellPropertiesClause Is Nothing Then
            mvarCellPropertiesClause = Nothing
        End If
        If Not mvarLongTooltip Is Nothing Then
            mvarLongTooltip = Nothing
        End If

        If Not mvarWhereClause Is Nothing Then
            mvarWhereClause = Nothing
        End If

        ' Plain references and strings are dropped here without any disposal.
        If Not mvarDefaultQueryMeasure Is Nothing Then mvarDefaultQueryMeasure = Nothing
        If Not mvarFromClause Is Nothing Then mvarFromClause = Nothing
        If Not mvarQueryTableFilters Is Nothing Then mvarQueryTableFilters = Nothing
        If Not mvarOrginalMdx Is Nothing Then mvarOrginalMdx = Nothing
        If Not mvarSelectClause Is Nothing Then mvarSelectClause = Nothing
        If Not mvarSourceMdx Is Nothing Then mvarSourceMdx = Nothing

        If Not mvarShortTooltip Is Nothing Then
            mvarShortTooltip = Nothing
        End If
        If Not mvarLongTooltip Is Nothing Then
            mvarLongTooltip = Nothing
        End If
        ' These two collections are emptied but the references are kept, so the objects assigned
        ' through DimensionsStrings and HierarchiesStrings stay usable, though empty.
        If Not mvarDimensionsStrings Is Nothing Then
            mvarDimensionsStrings.Clear()
        End If
        If Not mvarHierarchiesString Is Nothing Then
            mvarHierarchiesString.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Partial release. Unlike the other two routines, it empties the measures collection and
    ''' clears table filters, drill objects, hierarchies, the WITH collections and the tooltips. It
    ''' keeps the cell set, the axes, the clause strings and the dimension and hierarchy strings.
    ''' </summary>
    Private Sub CleanupSOME()


        If Not mvarDataArray Is Nothing Then
            Try
                Dim i As Integer
                Dim j As Integer
                Dim cell As QueryTableCell

                For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                        cell = mvarDataArray.GetValue(i, j)
                        cell.Dispose()
                        cell = Nothing
                    Next j
                Next i
            Catch exp As Exception
            End Try
            mvarDataArray = Nothing
        End If
        If Not mvarQueryAxisObjects Is Nothing Then
            If mvarQueryAxisObjects.Count > 0 Then mvarQueryAxisObjects.Clear()
            mvarQueryAxisObjects = Nothing
        End If
        ' Each measure's Display and Style are dropped before the collection is cleared, which
        ' releases those objects even if a measure is still referenced elsewhere.
        If Not mvarQueryMeasures Is Nothing Then
            If mvarQueryMeasures.Count > 0 Then
                Dim queryMeasure As QueryMeasure
                For Each queryMeasure In mvarQueryMeasures
                    If Not queryMeasure.Display Is Nothing Then queryMeasure.Display = Nothing
                    If Not queryMeasure.Style Is Nothing Then queryMeasure.Style = Nothing
                Next
                mvarQueryMeasures.Clear()
            End If
            mvarQueryMeasures = Nothing
        End If
        ' The drill helpers are set to Nothing without being cleared or disposed.
        If Not mvarQueryDrillDown Is Nothing Then
            mvarQueryDrillDown = Nothing
        End If

        If Not mvarQueryDrillUp Is Nothing Then
            mvarQueryDrillUp = Nothing
        End If

        If Not mvarPartialArrayList Is Nothing Then
            mvarPartialArrayList.Clear()
            mvarPartialArrayList = Nothing
        End If
        If Not mvarTableColumnParser Is Nothing Then
            mvarTableColumnParser.Dispose()
            mvarTableColumnParser = Nothing
        End If
        If Not mvarTableRowParser Is Nothing Then
            mvarTableRowParser.Dispose()
            mvarTableRowParser = Nothing
        End If

        ' Filters are cleared before being dropped, which empties the collection for any other
        ' holder.
        If Not mvarQueryTableFilters Is Nothing Then
            mvarQueryTableFilters.Clear()
            mvarQueryTableFilters = Nothing
        End If

        If Not mvarColumnQueryHierarchies Is Nothing Then
            mvarColumnQueryHierarchies.Clear()
            mvarColumnQueryHierarchies = Nothing
        End If

        If Not mvarRowQueryHierarchies Is Nothing Then
            mvarRowQueryHierarchies.Clear()
            mvarRowQueryHierarchies = Nothing
        End If

        If Not mvarWithMemberClauses Is Nothing Then
            mvarWithMemberClauses.Clear()
            mvarWithMemberClauses = Nothing
        End If

        If Not mvarWithMeasureClauses Is Nothing Then
            mvarWithMeasureClauses.Clear()
            mvarWithMeasureClauses = Nothing
        End If

        If Not mvarWithMembers Is Nothing Then
            mvarWithMembers.Clear()
            mvarWithMembers = Nothing
        End If

        If Not mvarWithMeasures Is Nothing Then
            mvarWithMeasures.Clear()
            mvarWithMeasures = Nothing
        End If

        If Not mvarCPTableMemberProperties Is Nothing Then
            mvarCPTableMemberProperties.Clear()
            mvarCPTableMemberProperties = Nothing
        End If

        If Not mvarLongTooltip Is Nothing Then
            mvarLongTooltip = Nothing
        End If
        If Not mvarShortTooltip Is Nothing Then
            mvarShortTooltip = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Public variant of CleanupALL that does not call the base cleanup. It also drops the
    ''' drill-down and drill-up objects, clears the table filters and releases the async query
    ''' object. The measures collection is left untouched.
    ''' </summary>
    Public Sub CleanupALLinternal()

        If Not mvarDataArray Is Nothing Then
            Try
                Dim i As Integer
                Dim j As Integer
                Dim cell As QueryTableCell

                For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                        cell = mvarDataArray.GetValue(i, j)
                        cell.Dispose()
                        cell = Nothing
                    Next j
                Next i
            Catch exp As Exception
            End Try
            mvarDataArray = Nothing
        End If

        If Not mvarQueryAxisObjects Is Nothing Then
            If mvarQueryAxisObjects.Count > 0 Then mvarQueryAxisObjects.Clear()
            mvarQueryAxisObjects = Nothing
        End If


        ' Unlike CleanupALL, the drill helpers are released here as well.
        If Not mvarQueryDrillDown Is Nothing Then
            mvarQueryDrillDown = Nothing
        End If

        If Not mvarQueryDrillUp Is Nothing Then
            mvarQueryDrillUp = Nothing
        End If

        If Not mvarPartialArrayList Is Nothing Then
            mvarPartialArrayList.Clear()
            mvarPartialArrayList = Nothing
        End If
        If Not mvarTableColumnParser Is Nothing Then
            mvarTableColumnParser.Dispose()
            mvarTableColumnParser = Nothing
        End If
        If Not mvarTableRowParser Is Nothing Then
            mvarTableRowParser.Dispose()
            mvarTableRowParser = Nothing
        End If

        ' Cleared here and set to Nothing; a later line sets it to Nothing again, which has no
        ' further effect.
        If Not mvarQueryTableFilters Is Nothing Then
            mvarQueryTableFilters.Clear()
            mvarQueryTableFilters = Nothing
        End If

        If Not mvarColumnQueryHierarchies Is Nothing Then
            mvarColumnQueryHierarchies.Clear()
            mvarColumnQueryHierarchies = Nothing
        End If

        If Not mvarRowQueryHierarchies Is Nothing Then
            mvarRowQueryHierarchies.Clear()
            mvarRowQueryHierarchies = Nothing
        End If

        If Not mvarWithMemberClauses Is Nothing Then
            mvarWithMemberClauses.Clear()
            mvarWithMemberClauses = Nothing
        End If

        If Not mvarWithMeasureClauses Is Nothing Then
            mvarWithMeasureClauses.Clear()
            mvarWithMeasureClauses = Nothing
        End If

        If Not mvarWithMembers Is Nothing Then
            mvarWithMembers.Clear()
            mvarWithMembers = Nothing
        End If

        If Not mvarWithMeasures Is Nothing Then
            mvarWithMeasures.Clear()
            mvarWithMeasures = Nothing
        End If

        If Not mvarCPTableMemberProperties Is Nothing Then
            mvarCPTableMemberProperties.Clear()
            mvarCPTableMemberProperties = Nothing
        End If


        ' Same rule as in CleanupALL: axes are released only when a cell set is present.
        If Not mvarCellSet Is Nothing Then
            If Not mvarRowAxis Is Nothing Then mvarRowAxis = Nothing
            If Not mvarColumnAxis Is Nothing Then mvarColumnAxis = Nothing
            If Not mvarFilterAxis Is Nothing Then mvarFilterAxis = Nothing
            mvarCellSet = Nothing
        End If

        If Not mvarCellPropertiesClause Is Nothing Then
            mvarCellPropertiesClause = Nothing
        End If
        If Not mvarLongTooltip Is Nothing Then
            mvarLongTooltip = Nothing
        End If

        If Not mvarWhereClause Is Nothing Then
            mvarWhereClause = Nothing
        End If

        If Not mvarDefaultQueryMeasure Is Nothing Then mvarDefaultQueryMeasure = Nothing
        If Not mvarFromClause Is Nothing Then mvarFromClause = Nothing
        If Not mvarQueryTableFilters Is Nothing Then mvarQueryTableFilters = Nothing
        If Not mvarOrginalMdx Is Nothing Then mvarOrginalMdx = Nothing
        If Not mvarSelectClause Is Nothing Then mvarSelectClause = Nothing
        If Not mvarSourceMdx Is Nothing Then mvarSourceMdx = Nothing

        ' Only this routine drops the async query reference.
        If Not mvarCPAsynQuery Is Nothing Then mvarCPAsynQuery = Nothing

        If Not mvarShortTooltip Is Nothing Then
            mvarShortTooltip = Nothing
        End If
        If Not mvarLongTooltip Is Nothing Then
            mvarLongTooltip = Nothing
        End If
        ' As in CleanupALL, these collections are emptied but still referenced.
        If Not mvarDimensionsStrings Is Nothing Then
            mvarDimensionsStrings.Clear()
        End If
        If Not mvarHierarchiesString Is Nothing Then
            mvarHierarchiesString.Clear()
        End If
    End Sub
#End Region


#Region "Perpetual module properties"
    ''' <summary>
    ''' Wraps a flag that defaults to True.
    ''' </summary>
    Public Property IsItExcelTestQR() As Boolean
        Get
            Return bIsItExcelTest
        End Get
        Set(ByVal Value As Boolean)
            bIsItExcelTest = Value
        End Set
    End Property

    ''' <summary>
    ''' Property over a public field, so code can also bypass it and write the field directly.
    ''' </summary>
    Public Property DimensionsAndHierarchies() As QueryStrings
        Get
            Return mvarDimensionsAndHierarchies
        End Get
        Set(ByVal Value As QueryStrings)
            mvarDimensionsAndHierarchies = Value
        End Set
    End Property

    ''' <summary>
    ''' CleanupALL and CleanupALLinternal empty whatever collection is assigned here.
    ''' </summary>
    Public Property DimensionsStrings() As QueryStrings
        Get
            Return mvarDimensionsStrings
        End Get
        Set(ByVal Value As QueryStrings)
            mvarDimensionsStrings = Value
        End Set
    End Property

    Public Property HierarchiesStrings() As QueryStrings
        Get
            Return mvarHierarchiesString
        End Get
        Set(ByVal Value As QueryStrings)
            mvarHierarchiesString = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts True after construction; the cleanup routines do not change it.
    ''' </summary>
    Public Property ClearedAfterExecution() As Boolean
        Get
            Return mvarClearedAfterExecution
        End Get
        Set(ByVal Value As Boolean)
            mvarClearedAfterExecution = Value
        End Set
    End Property

    ''' <summary>
    ''' Constant type tag used by the base class hierarchy.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryResult
        End Get
    End Property

    ''' <summary>
    ''' Uses the runtime type, so a subclass reports its own class name, not DECLARED_MODULE_NAME.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return [GetType]().Name
        End Get
    End Property

    ''' <summary>
    ''' Nothing until execution code assigns the axis, and Nothing again after CleanupALL or
    ''' CleanupALLinternal when a cell set was present.
    ''' </summary>
    Public Overridable ReadOnly Property RowAxis() As Microsoft.AnalysisServices.AdomdClient.Axis
        Get
            Return mvarRowAxis
        End Get
    End Property

    Public Overridable ReadOnly Property ColumnAxis() As Microsoft.AnalysisServices.AdomdClient.Axis
        Get
            Return mvarColumnAxis
        End Get
    End Property

    Public Overridable ReadOnly Property FilterAxis() As Microsoft.AnalysisServices.AdomdClient.Axis
        Get
            Return mvarFilterAxis
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing before the parsers are built and after any cleanup routine has disposed
    ''' them.
    ''' </summary>
    Public Overridable ReadOnly Property TableColumnParser() As QueryTableParser
        Get
            Return mvarTableColumnParser
        End Get
    End Property

    Public Overridable ReadOnly Property TableRowParser() As QueryTableParser
        Get
            Return mvarTableRowParser
        End Get
    End Property

    ''' <summary>
    ''' Creates the collection on first read, so callers never receive Nothing. Assigning WithClause
    ''' empties the collection, so entries must be added after the clause is set.
    ''' </summary>
    Public ReadOnly Property WithMembers() As StringCollection
        Get
            If mvarWithMembers Is Nothing Then
                mvarWithMembers = New StringCollection
            End If
            Return mvarWithMembers
        End Get
    End Property

    Public ReadOnly Property WithMeasures() As StringCollection
        Get
            If mvarWithMeasures Is Nothing Then
                mvarWithMeasures = New StringCollection
            End If
            Return mvarWithMeasures
        End Get
    End Property
    ''' <summary>
    ''' The getter returns the stored text unchanged; all normalisation happens in the setter.
    ''' </summary>
    Public Overridable Property OrginalMdx() As String
        Get
            Return mvarOrginalMdx
        End Get
        Set(ByVal Value As String)
            ' Nothing is ignored and the previous value is kept; SourceMdx, WithClause and
            ' SelectClause assign Nothing straight through.
            If Not Value Is Nothing Then
                mvarOrginalMdx = Value
                mvarOrginalMdx = Trim(mvarOrginalMdx)
                ' Strips leading CRLF, then CR, LF, CR again and tab. Putting CRLF first handles a
                ' Windows line break as one unit, and the text is trimmed both before and after
                ' these passes.
                mvarOrginalMdx = StripLeadingTokens(mvarOrginalMdx, "" & vbCrLf & "")
                mvarOrginalMdx = StripLeadingTokens(mvarOrginalMdx, "" & vbCr & "")
                mvarOrginalMdx = StripLeadingTokens(mvarOrginalMdx, "" & vbLf & "")
                mvarOrginalMdx = StripLeadingTokens(mvarOrginalMdx, "" & vbCr & "")
                mvarOrginalMdx = StripLeadingTokens(mvarOrginalMdx, "" & vbTab & "")
                mvarOrginalMdx = Trim(mvarOrginalMdx)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same normalisation as OrginalMdx, but without a guard for Nothing.
    ''' </summary>
    Public Overridable Property SourceMdx() As String
        Get
            Return mvarSourceMdx
        End Get
        Set(ByVal Value As String)
            mvarSourceMdx = Value
            mvarSourceMdx = Trim(mvarSourceMdx)
            mvarSourceMdx = StripLeadingTokens(mvarSourceMdx, "" & vbCrLf & "")
            mvarSourceMdx = StripLeadingTokens(mvarSourceMdx, "" & vbCr & "")
            mvarSourceMdx = StripLeadingTokens(mvarSourceMdx, "" & vbLf & "")
            mvarSourceMdx = StripLeadingTokens(mvarSourceMdx, "" & vbCr & "")
            mvarSourceMdx = StripLeadingTokens(mvarSourceMdx, "" & vbTab & "")
            mvarSourceMdx = Trim(mvarSourceMdx)
        End Set
    End Property
    ''' <summary>
    ''' The getter never returns Nothing: an unset clause becomes an empty string on first read.
    ''' </summary>
    Public Overridable Property WithClause() As String
        Get
            ' Stores the empty string, so later reads skip this branch.
            If mvarWithClause Is Nothing Then
                mvarWithClause = String.Empty
            End If
            Return mvarWithClause
        End Get
        Set(ByVal Value As String)
            mvarWithClause = Value
            mvarWithClause = Trim(mvarWithClause)
            mvarWithClause = StripLeadingTokens(mvarWithClause, "" & vbCrLf & "")
            mvarWithClause = StripLeadingTokens(mvarWithClause, "" & vbCr & "")
            mvarWithClause = StripLeadingTokens(mvarWithClause, "" & vbLf & "")
            mvarWithClause = StripLeadingTokens(mvarWithClause, "" & vbCr & "")
            mvarWithClause = StripLeadingTokens(mvarWithClause, "" & vbTab & "")
            mvarWithClause = Trim(mvarWithClause)

            ' Assigning a new WITH clause discards every member and measure collected from the
            ' previous one, creating any collection that does not exist yet. Code that fills these
            ' collections must run after this setter.
            If mvarWithMemberClauses Is Nothing Then
                mvarWithMemberClauses = New StringCollection
            End If
            If mvarWithMemberClauses.Count > 0 Then
                mvarWithMemberClauses.Clear()
            End If

            If mvarWithMeasureClauses Is Nothing Then
                mvarWithMeasureClauses = New StringCollection
            End If
            If mvarWithMeasureClauses.Count > 0 Then
                mvarWithMeasureClauses.Clear()
            End If

            If mvarWithMembers Is Nothing Then
                mvarWithMembers = New StringCollection
            End If
            If mvarWithMembers.Count > 0 Then
                mvarWithMembers.Clear()
            End If

            If mvarWithMeasures Is Nothing Then
                mvarWithMeasures = New StringCollection
            End If
            If mvarWithMeasures.Count > 0 Then
                mvarWithMeasures.Clear()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Normalised the same way as the other clause properties.
    ''' </summary>
    Public Overridable Property SelectClause() As String
        Get
            Return mvarSelectClause
        End Get
        Set(ByVal Value As String)
            mvarSelectClause = Value
            mvarSelectClause = Trim(mvarSelectClause)
            mvarSelectClause = StripLeadingTokens(mvarSelectClause, "" & vbCrLf & "")
            mvarSelectClause = StripLeadingTokens(mvarSelectClause, "" & vbCr & "")
            mvarSelectClause = StripLeadingTokens(mvarSelectClause, "" & vbLf & "")
            mvarSelectClause = StripLeadingTokens(mvarSelectClause, "" & vbCr & "")
            mvarSelectClause = StripLeadingTokens(mvarSelectClause, "" & vbTab & "")
            mvarSelectClause = Trim(mvarSelectClause)
        End Set
    End Property
    ''' <summary>
    ''' Wraps the FROM clause in square brackets unless it starts with an opening parenthesis. For
    ''' example, Sales gives [Sales], while (SELECT ...) is returned unchanged. Nothing and an empty
    ''' clause both give an empty string.
    ''' </summary>
    Public Overridable ReadOnly Property CubeName() As String
        Get
            Dim result As String = ""
            If mvarFromClause Is Nothing Then
                Return result
            End If
            If mvarFromClause = "" Then
                Return result
            End If
            result = mvarFromClause
            ' InStr is one-based, so a result of 1 means the parenthesis is the first character.
            If (InStr(result, "(") = 1) Then Return result
            ' Only a parenthesis at the very start is checked; any other text is bracketed.
            Return "[" & result & "]"
        End Get
    End Property
#End Region

    ''' <summary>
    ''' In MDX, "]]" inside a bracketed name stands for a literal "]". Replacing it with the marker
    ''' leaves every remaining "]" as a real closing bracket. For example, [A]]B] becomes [A, the
    ''' marker, then B]. A Nothing argument throws.
    ''' </summary>
    Public Function DoubleSquareBrackets_Remove(ByVal s As String) As String
        Return s.Replace("]]", ReplaceDoubleBracketsString)
    End Function

    ''' <summary>
    ''' Reverses DoubleSquareBrackets_Remove by turning each marker back into "]]". It relies on
    ''' ReplaceDoubleBracketsString holding the same value as during the removal.
    ''' </summary>
    Public Function DoubleSquareBrackets_BringBack(ByVal s As String) As String
        Return s.Replace(ReplaceDoubleBracketsString, "]]")
    End Function
End Class
