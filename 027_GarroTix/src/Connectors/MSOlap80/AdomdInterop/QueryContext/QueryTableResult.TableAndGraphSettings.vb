' Holds the table and graph display settings of a query table result, and a few members that
' compute answers from them. Dictionaries for inserted, hidden, sized and excluded rows, columns
' and series are created on first read. Most other settings are flag and value pairs kept in
' separate backing fields. Some members derive their result: IsCheckRowLength and
' IsCheckColumnLength test the header lengths, IsExceptionDefined reads and writes across
' QueryMeasures, IsTrueTableMember looks a member up in the row or column parser, and
' IsShowIconsonGrid weighs GDI headroom against the result size. SetLastMeasure fills
' LastMeasureName by comparing stripped measure names, and GetRowHeaderCaption and
' GetColumnHeaderCaption cut captions to the stored header lengths.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Common.Tooltips


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult


#Region "Class Properties"

#Region ""

    ''' <summary>
    ''' The dictionary properties in this region are created empty on first Get, so callers can add
    ''' entries without a null check. The setter stores the caller's own instance, not a copy, so
    ''' later changes through either reference are shared.
    ''' </summary>
    Public Property InsertedRowsList() As Dictionary(Of String, String)
        Get
            If mvarInsertedRowsList Is Nothing Then mvarInsertedRowsList = New Dictionary(Of String, String)
            Return mvarInsertedRowsList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            If mvarInsertedRowsList Is Nothing Then mvarInsertedRowsList = New Dictionary(Of String, String)
            ' Assigning Nothing is stored as it is. The next Get then hands back a fresh empty
            ' dictionary, and entries added to it are kept from then on.
            mvarInsertedRowsList = value
        End Set
    End Property

    ''' <summary>
    ''' Works like InsertedRowsList, with String keys and String values.
    ''' </summary>
    Public Property InsertedColsList() As Dictionary(Of String, String)
        Get
            If mvarInsertedColsList Is Nothing Then mvarInsertedColsList = New Dictionary(Of String, String)
            Return mvarInsertedColsList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            If mvarInsertedColsList Is Nothing Then mvarInsertedColsList = New Dictionary(Of String, String)
            mvarInsertedColsList = value
        End Set
    End Property

    ''' <summary>
    ''' Integer values keyed by String. A width changed through the returned dictionary is seen by
    ''' every holder of that reference, because the Get and the Set never copy.
    ''' </summary>
    Public Property ColumnHierarchyWidthCollection() As Dictionary(Of String, Integer)
        Get
            If mvarColumnHierarchyWidthCollection Is Nothing Then mvarColumnHierarchyWidthCollection = New Dictionary(Of String, Integer)
            Return mvarColumnHierarchyWidthCollection
        End Get
        Set(ByVal value As Dictionary(Of String, Integer))
            If mvarColumnHierarchyWidthCollection Is Nothing Then mvarColumnHierarchyWidthCollection = New Dictionary(Of String, Integer)
            mvarColumnHierarchyWidthCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Row counterpart of ColumnHierarchyWidthCollection, with the same lazy Get and the same Set
    ''' that stores the reference.
    ''' </summary>
    Public Property RowHierarchyWidthCollection() As Dictionary(Of String, Integer)
        Get
            If mvarRowHierarchyWidthCollection Is Nothing Then mvarRowHierarchyWidthCollection = New Dictionary(Of String, Integer)
            Return mvarRowHierarchyWidthCollection
        End Get
        Set(ByVal value As Dictionary(Of String, Integer))
            If mvarRowHierarchyWidthCollection Is Nothing Then mvarRowHierarchyWidthCollection = New Dictionary(Of String, Integer)
            mvarRowHierarchyWidthCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Integer-to-Integer map. Dictionary.Add throws ArgumentException on a key that is already
    ''' present, so an existing entry must be changed through the indexer, which overwrites it.
    ''' </summary>
    Public Property ColumnWidthCollection() As Dictionary(Of Integer, Integer)
        Get
            If mvarColumnWidthCollection Is Nothing Then mvarColumnWidthCollection = New Dictionary(Of Integer, Integer)
            Return mvarColumnWidthCollection
        End Get
        Set(ByVal value As Dictionary(Of Integer, Integer))
            If mvarColumnWidthCollection Is Nothing Then mvarColumnWidthCollection = New Dictionary(Of Integer, Integer)
            mvarColumnWidthCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy creation and the same reference-storing Set as ColumnWidthCollection. The same Add
    ''' rule applies when a key repeats.
    ''' </summary>
    Public Property RowHeightCollection() As Dictionary(Of Integer, Integer)
        Get
            If mvarRowHeightCollection Is Nothing Then mvarRowHeightCollection = New Dictionary(Of Integer, Integer)
            Return mvarRowHeightCollection
        End Get
        Set(ByVal value As Dictionary(Of Integer, Integer))
            If mvarRowHeightCollection Is Nothing Then mvarRowHeightCollection = New Dictionary(Of Integer, Integer)
            mvarRowHeightCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Integer keys with String values. It is created empty on first read, so a graph with nothing
    ''' excluded reads as a dictionary with Count 0, never Nothing.
    ''' </summary>
    Public Property GraphExcludedSeriesList() As Dictionary(Of Integer, String)
        Get
            If mvarGraphExcludedSeriesList Is Nothing Then mvarGraphExcludedSeriesList = New Dictionary(Of Integer, String)
            Return mvarGraphExcludedSeriesList
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            If mvarGraphExcludedSeriesList Is Nothing Then mvarGraphExcludedSeriesList = New Dictionary(Of Integer, String)
            mvarGraphExcludedSeriesList = value
        End Set
    End Property

    ''' <summary>
    ''' String-to-String map with the same lazy Get. Replacing it through the setter drops every
    ''' entry held in the previous dictionary.
    ''' </summary>
    Public Property HidenRowsList() As Dictionary(Of String, String)
        Get
            If mvarHidenRowsList Is Nothing Then mvarHidenRowsList = New Dictionary(Of String, String)
            Return mvarHidenRowsList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            If mvarHidenRowsList Is Nothing Then mvarHidenRowsList = New Dictionary(Of String, String)
            mvarHidenRowsList = value
        End Set
    End Property

    ''' <summary>
    ''' Column counterpart of HidenRowsList, built and replaced the same way.
    ''' </summary>
    Public Property HidenColsList() As Dictionary(Of String, String)
        Get
            If mvarHidenColsList Is Nothing Then mvarHidenColsList = New Dictionary(Of String, String)
            Return mvarHidenColsList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            If mvarHidenColsList Is Nothing Then mvarHidenColsList = New Dictionary(Of String, String)
            mvarHidenColsList = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no check. Setting this count does not touch InsertedRowsList, and
    ''' adding to that dictionary does not change the count.
    ''' </summary>
    Public Property InsertedRowsNumber() As Integer
        Get
            Return mvarInsertedRowsNumber
        End Get
        Set(ByVal value As Integer)
            mvarInsertedRowsNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Column counterpart of InsertedRowsNumber, also independent of InsertedColsList.
    ''' </summary>
    Public Property InsertedColsNumber() As Integer
        Get
            Return mvarInsertedColsNumber
        End Get
        Set(ByVal value As Integer)
            mvarInsertedColsNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag store with no side effects on the sort-related members.
    ''' </summary>
    Public Property DoWeHaveRowSortOrder() As Boolean
        Get
            Return bDoWeHaveRowSortOrder
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveRowSortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Not derived from InsertedRowsList.Count, so this can read True while the dictionary is
    ''' empty, or False while it holds entries.
    ''' </summary>
    Public Property DoIHaveInsertedRows() As Boolean
        Get
            Return mvarDoIHaveInsertedRows
        End Get
        Set(ByVal value As Boolean)
            mvarDoIHaveInsertedRows = value
        End Set
    End Property

    ''' <summary>
    ''' Column counterpart of DoIHaveInsertedRows, also independent of its dictionary.
    ''' </summary>
    Public Property DoIHaveInsertedCols() As Boolean
        Get
            Return mvarDoIHaveInsertedCols
        End Get
        Set(ByVal value As Boolean)
            mvarDoIHaveInsertedCols = value
        End Set
    End Property

    Public Property DoWeHaveColSortOrder() As Boolean
        Get
            Return bDoWeHaveColSortOrder
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveColSortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from Y_Start_For_Graph. Assigning a start value does not raise this flag, so the
    ''' two must be set together.
    ''' </summary>
    Public Property DoWeHaveY_StartFor_Graph() As Boolean
        Get
            Return bDoWeHaveY_StartFor_Graph
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveY_StartFor_Graph = value
        End Set
    End Property

    ''' <summary>
    ''' Any Double is stored unchanged, including negative values and zero.
    ''' </summary>
    Public Property Y_Start_For_Graph() As Double
        Get
            Return bY_Start_For_Graph
        End Get
        Set(ByVal value As Double)
            bY_Start_For_Graph = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from Labels_angle, which holds the actual value.
    ''' </summary>
    Public Property doWeHaveLabelsAngle() As Boolean
        Get
            Return bdoWeHaveLabelsAngle
        End Get
        Set(ByVal value As Boolean)
            bdoWeHaveLabelsAngle = value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is kept. There is no range check, and values are not normalised into a 0 to 359
    ''' range.
    ''' </summary>
    Public Property Labels_angle() As Integer
        Get
            Return dLabels_angle
        End Get
        Set(ByVal value As Integer)
            dLabels_angle = value
        End Set
    End Property

    ''' <summary>
    ''' The Low, Mid and High line flags are stored independently of one another and of the value
    ''' properties further down.
    ''' </summary>
    Public Property DoWeHave_Reference_Line_Graph_Low() As Boolean
        Get
            Return bDoWeHave_Reference_Line_Graph_Low
        End Get
        Set(ByVal value As Boolean)
            bDoWeHave_Reference_Line_Graph_Low = value
        End Set
    End Property

    ''' <summary>
    ''' One flag covers two values, Reference_Line_Graph_Value_Mid_Low and
    ''' Reference_Line_Graph_Value_Mid_High.
    ''' </summary>
    Public Property DoWeHave_Reference_Line_Graph_Mid() As Boolean
        Get
            Return bDoWeHave_Reference_Line_Graph_Mid
        End Get
        Set(ByVal value As Boolean)
            bDoWeHave_Reference_Line_Graph_Mid = value
        End Set
    End Property

    Public Property DoWeHave_Reference_Line_Graph_High() As Boolean
        Get
            Return bDoWeHave_Reference_Line_Graph_High
        End Get
        Set(ByVal value As Boolean)
            bDoWeHave_Reference_Line_Graph_High = value
        End Set
    End Property

    ''' <summary>
    ''' Stored unchanged. Nothing compares it with the Mid or High values.
    ''' </summary>
    Public Property Reference_Line_Graph_Value_Low() As Double
        Get
            Return dReference_Line_Graph_Value_Low
        End Get
        Set(ByVal value As Double)
            dReference_Line_Graph_Value_Low = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from MeasureAsLabelFormat and from the MeasureAsLabel flag.
    ''' </summary>
    Public Property DoWeHaveMeasureAsLabelFormat() As Boolean
        Get
            Return bDoWeHaveMeasureAsLabelFormat
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveMeasureAsLabelFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. Nothing and an empty string are both accepted.
    ''' </summary>
    Public Property MeasureAsLabelFormat() As String
        Get
            Return sMeasureAsLabelFormat
        End Get
        Set(ByVal value As String)
            sMeasureAsLabelFormat = value
        End Set
    End Property

    ''' <summary>
    ''' No order is enforced among the reference values: Low 50 with High 10 is kept exactly as set.
    ''' </summary>
    Public Property Reference_Line_Graph_Value_High() As Double
        Get
            Return dReference_Line_Graph_Value_High
        End Get
        Set(ByVal value As Double)
            dReference_Line_Graph_Value_High = value
        End Set
    End Property

    ''' <summary>
    ''' Together with Reference_Line_Graph_Value_Mid_High this gives the Mid line a low and a high
    ''' bound. Neither setter checks that low stays at or below high.
    ''' </summary>
    Public Property Reference_Line_Graph_Value_Mid_Low() As Double
        Get
            Return dReference_Line_Graph_Value_Mid_Low
        End Get
        Set(ByVal value As Double)
            dReference_Line_Graph_Value_Mid_Low = value
        End Set
    End Property

    Public Property Reference_Line_Graph_Value_Mid_High() As Double
        Get
            Return dReference_Line_Graph_Value_Mid_High
        End Get
        Set(ByVal value As Double)
            dReference_Line_Graph_Value_Mid_High = value
        End Set
    End Property

    ''' <summary>
    ''' Plain string store. Nothing is accepted.
    ''' </summary>
    Public Property LastTab() As String
        Get
            Return sLastTab
        End Get
        Set(ByVal value As String)
            sLastTab = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag store. Nothing in this code resets it after a pass, so it keeps its last assigned
    ''' value.
    ''' </summary>
    Public Property GraphExecutionFirstPass() As Boolean
        Get
            Return mvarGraphExecutionFirstPass
        End Get
        Set(ByVal value As Boolean)
            mvarGraphExecutionFirstPass = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag store with no link to the other graph flags.
    ''' </summary>
    Public Property IfStacked() As Boolean
        Get
            Return mvarIfStacked
        End Get
        Set(ByVal value As Boolean)
            mvarIfStacked = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no parsing or format check.
    ''' </summary>
    Public Property CPVersion1() As String
        Get
            Return sCPVersion1
        End Get
        Set(ByVal value As String)
            sCPVersion1 = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property ZabraniViewove() As Boolean
        Get
            Return bZabraniViewove
        End Get
        Set(ByVal value As Boolean)
            bZabraniViewove = value
        End Set
    End Property


    ''' <summary>
    ''' Public access to ImamLi_CellProperties, returning and setting the same value.
    ''' </summary>
    Public Property ImamLi_Cell_Property() As Boolean
        Get
            Return ImamLi_CellProperties
        End Get
        Set(ByVal value As Boolean)
            ImamLi_CellProperties = value
        End Set
    End Property

    ''' <summary>
    ''' Public access to ImamLi_FormatShort. It is kept apart from IsFormatShort and
    ''' IsFormatShortNoZeros below.
    ''' </summary>
    Public Property ImamLi_Format_Short() As Boolean
        Get
            Return ImamLi_FormatShort
        End Get
        Set(ByVal value As Boolean)
            ImamLi_FormatShort = value
        End Set
    End Property
    ''' <summary>
    ''' Private, so MeasureFormatShort can be read or written through this property only from inside
    ''' the class.
    ''' </summary>
    Private Property Measure_FormatShort() As String
        Get
            Return MeasureFormatShort
        End Get
        Set(ByVal value As String)
            MeasureFormatShort = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property ColapsExpandExtraColumns() As Boolean
        Get
            Return bColapsExpandExtraColumns
        End Get
        Set(ByVal value As Boolean)
            bColapsExpandExtraColumns = value
        End Set
    End Property


    ''' <summary>
    ''' A String property backed by bUserGroupsHierarchy. Any string, including Nothing, is stored
    ''' unchanged.
    ''' </summary>
    Public Property UserGroupsHierarchy() As String
        Get
            Return bUserGroupsHierarchy
        End Get
        Set(ByVal value As String)
            bUserGroupsHierarchy = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property DoIhaveNewColumnsOrder() As Boolean
        Get
            Return bDoIhaveNewColumnsOrder
        End Get
        Set(ByVal value As Boolean)
            bDoIhaveNewColumnsOrder = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store with no effect on IsItDashboard.
    ''' </summary>
    Public Property IsItDAmode() As Boolean
        Get
            Return bIsItDAmode
        End Get
        Set(ByVal value As Boolean)
            bIsItDAmode = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store with no effect on IsItDAmode.
    ''' </summary>
    Public Property IsItDashboard() As Boolean
        Get
            Return bIsItDashboard
        End Get
        Set(ByVal value As Boolean)
            bIsItDashboard = value
        End Set
    End Property


    ''' <summary>
    ''' PairsM1UN, PairsM2UN and their two format strings are four independent fields. Nothing ties
    ''' a format to its unique name or checks that either is set.
    ''' </summary>
    Public Property PairsM1UN() As String
        Get
            Return mvarPairsM1UN
        End Get
        Set(ByVal value As String)
            mvarPairsM1UN = value
        End Set
    End Property

    ''' <summary>
    ''' Second unique name of the pair, stored as given.
    ''' </summary>
    Public Property PairsM2UN() As String
        Get
            Return mvarPairsM2UN
        End Get
        Set(ByVal value As String)
            mvarPairsM2UN = value
        End Set
    End Property

    ''' <summary>
    ''' Format for the first member of the pair, stored unchanged.
    ''' </summary>
    Public Property PairsM1Format() As String
        Get
            Return mvarPairsM1Format
        End Get
        Set(ByVal value As String)
            mvarPairsM1Format = value
        End Set
    End Property


    ''' <summary>
    ''' Format for the second member of the pair, stored unchanged.
    ''' </summary>
    Public Property PairsM2Format() As String
        Get
            Return mvarPairsM2Format
        End Get
        Set(ByVal value As String)
            mvarPairsM2Format = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property MeasurePairSeparatePoints() As Boolean
        Get
            Return mvarMeasurePairSeparatePoints
        End Get
        Set(ByVal value As Boolean)
            mvarMeasurePairSeparatePoints = value
        End Set
    End Property


    ''' <summary>
    ''' Reads and writes bDoWeHaveFrozenColumns. NumberOfFrozenColumns is stored separately, so a
    ''' count above zero does not turn this on.
    ''' </summary>
    Public Property DoWeFrozenColumns() As Boolean
        Get
            Return bDoWeHaveFrozenColumns
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveFrozenColumns = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property DoNotSortMeasuresMiniGraph() As Boolean
        Get
            Return bDoNotSortMeasuresMiniGraph
        End Get
        Set(ByVal value As Boolean)
            bDoNotSortMeasuresMiniGraph = value
        End Set
    End Property


    ''' <summary>
    ''' Any Integer is kept, including zero or a negative value. DoWeHaveRowheight is not raised by
    ''' setting it.
    ''' </summary>
    Public Property RowHeight() As Integer
        Get
            Return mvarRowHeight
        End Get
        Set(ByVal value As Integer)
            mvarRowHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from RowHeight, which holds the value.
    ''' </summary>
    Public Property DoWeHaveRowheight() As Boolean
        Get
            Return bDoWeHaveRowHeight
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveRowHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Stored without a range check and without regard to DoWeFrozenColumns.
    ''' </summary>
    Public Property NumberOfFrozenColumns() As Integer
        Get
            Return iNumberOfFrozenColumns
        End Get
        Set(ByVal value As Integer)
            iNumberOfFrozenColumns = value
        End Set
    End Property


    ''' <summary>
    ''' DoWeHaveMax, DoWeHaveMin and DoWeHaveAverage are independent flags, so any combination of
    ''' them can be on at once.
    ''' </summary>
    Public Property DoWeHaveMax() As Boolean
        Get
            Return bDoWeHaveMax
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveMax = value
        End Set
    End Property


    ''' <summary>
    ''' Kept apart from the Pairs name and format strings above.
    ''' </summary>
    Public Property DoWeHavePairs() As Boolean
        Get
            Return bDoWeHavePairs
        End Get
        Set(ByVal value As Boolean)
            bDoWeHavePairs = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property ScatterGraph() As Boolean
        Get
            Return bScatterGraph
        End Get
        Set(ByVal value As Boolean)
            bScatterGraph = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property DoIHaveMergedRowsMode() As Boolean
        Get
            Return bDoIHaveMergedRowsMode
        End Get
        Set(ByVal value As Boolean)
            bDoIHaveMergedRowsMode = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property WatterFalls() As Boolean
        Get
            Return bWatterFalls
        End Get
        Set(ByVal value As Boolean)
            bWatterFalls = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from Graph3DSplitterPosition, which holds the value.
    ''' </summary>
    Public Property DoWeHave3DsplitterPosition() As Boolean
        Get
            Return bDoWeHave3DsplitterPosition
        End Get
        Set(ByVal value As Boolean)
            bDoWeHave3DsplitterPosition = value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is stored. Setting it does not raise DoWeHave3DsplitterPosition.
    ''' </summary>
    Public Property Graph3DSplitterPosition() As Integer
        Get
            Return iGraph3DSplitterPosition
        End Get
        Set(ByVal value As Integer)
            iGraph3DSplitterPosition = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag store with no effect on the splitter settings.
    ''' </summary>
    Public Property Graph3D() As Boolean
        Get
            Return bGraph3D
        End Get
        Set(ByVal value As Boolean)
            bGraph3D = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property StDev() As Boolean
        Get
            Return bStDev
        End Get
        Set(ByVal value As Boolean)
            bStDev = value
        End Set
    End Property


    ''' <summary>
    ''' Plain flag store.
    ''' </summary>
    Public Property Pareto() As Boolean
        Get
            Return bPareto
        End Get
        Set(ByVal value As Boolean)
            bPareto = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from LineThickness.
    ''' </summary>
    Public Property doWeHaveLineThickness() As Boolean
        Get
            Return bdoWeHaveLineThickness
        End Get
        Set(ByVal value As Boolean)
            bdoWeHaveLineThickness = value
        End Set
    End Property

    ''' <summary>
    ''' Integer stored without a range check. Zero and negative values are kept.
    ''' </summary>
    Public Property LineThickness() As Integer
        Get
            Return dLineThickness
        End Get
        Set(ByVal value As Integer)
            dLineThickness = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from PointSize.
    ''' </summary>
    Public Property doWeHavePointSize() As Boolean
        Get
            Return bdoWeHavePointSize
        End Get
        Set(ByVal value As Boolean)
            bdoWeHavePointSize = value
        End Set
    End Property

    ''' <summary>
    ''' Integer stored without a range check.
    ''' </summary>
    Public Property PointSize() As Integer
        Get
            Return dPointSize
        End Get
        Set(ByVal value As Integer)
            dPointSize = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from ReferentnaLinijaVrijednost, and also from the Low, Mid and High reference
    ''' line members above.
    ''' </summary>
    Public Property ReferentnaLinija() As Boolean
        Get
            Return bReferentnaLinija
        End Get
        Set(ByVal value As Boolean)
            bReferentnaLinija = value
        End Set
    End Property


    ''' <summary>
    ''' Stored unchanged.
    ''' </summary>
    Public Property ReferentnaLinijaVrijednost() As Double
        Get
            Return dReferentnaLinijaVrijednost
        End Get
        Set(ByVal value As Double)
            dReferentnaLinijaVrijednost = value
        End Set
    End Property


    ''' <summary>
    ''' Kept apart from DoWeHaveMeasureAsLabelFormat and MeasureAsLabelFormat.
    ''' </summary>
    Public Property MeasureAsLabel() As Boolean
        Get
            Return bMeasureAsLabel
        End Get
        Set(ByVal value As Boolean)
            bMeasureAsLabel = value
        End Set
    End Property


    ''' <summary>
    ''' Independent of DoWeHaveMax and DoWeHaveMin.
    ''' </summary>
    Public Property DoWeHaveAverage() As Boolean
        Get
            Return bDoWeHaveAverage
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveAverage = value
        End Set
    End Property


    ''' <summary>
    ''' Independent of DoWeHaveMax and DoWeHaveAverage.
    ''' </summary>
    Public Property DoWeHaveMin() As Boolean
        Get
            Return bDoWeHaveMin
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveMin = value
        End Set
    End Property


    ''' <summary>
    ''' Stored as given. No list of allowed values is checked here.
    ''' </summary>
    Public Property ForecastType() As String
        Get
            Return sForecastType
        End Get
        Set(ByVal value As String)
            sForecastType = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag store with no link to ForecastType or ForecastPeriods.
    ''' </summary>
    Public Property DoWeHaveTrends() As Boolean
        Get
            Return bDoWeHaveTrends
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveTrends = value
        End Set
    End Property

    ''' <summary>
    ''' Stored without a check, so zero and negative period counts are kept.
    ''' </summary>
    Public Property ForecastPeriods() As Integer
        Get
            Return intForecastPeriods
        End Get
        Set(ByVal value As Integer)
            intForecastPeriods = value
        End Set
    End Property

    ''' <summary>
    ''' The Get reads only bIsItExcelTest. Assigning IsItExcelTestQR directly, without going through
    ''' this setter, leaves bIsItExcelTest unchanged.
    ''' </summary>
    Public Property IsItExcelTest() As Boolean
        Get
            Return bIsItExcelTest
        End Get
        Set(ByVal value As Boolean)
            bIsItExcelTest = value
            ' Setting this also sets IsItExcelTestQR to the same value, so both read alike after
            ' any assignment here.
            IsItExcelTestQR = value
        End Set
    End Property
    ''' <summary>
    ''' Kept apart from UserGroupsHierarchy and DoIHaveUserGroups.
    ''' </summary>
    Public Property UserGroupsName() As String
        Get
            Return sUserGroupsName
        End Get
        Set(ByVal value As String)
            sUserGroupsName = value
        End Set
    End Property


    ''' <summary>
    ''' Kept apart from RowNumbersType.
    ''' </summary>
    Public Property DoIHaveRowNumbers() As Boolean
        Get
            Return bDoIHaveRowNumbers
        End Get
        Set(ByVal value As Boolean)
            bDoIHaveRowNumbers = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from ColNumbersType.
    ''' </summary>
    Public Property DoIHaveColNumbers() As Boolean
        Get
            Return bDoIHaveColNumbers
        End Get
        Set(ByVal value As Boolean)
            bDoIHaveColNumbers = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no check against a set of types.
    ''' </summary>
    Public Property RowNumbersType() As String
        Get
            Return sRowNumbersType
        End Get
        Set(ByVal value As String)
            sRowNumbersType = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given, with no check against a set of types.
    ''' </summary>
    Public Property ColNumbersType() As String
        Get
            Return sColNumbersType
        End Get
        Set(ByVal value As String)
            sColNumbersType = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag store. Setting it does not exchange any of the row and column settings in this
    ''' class.
    ''' </summary>
    Public Property DoIHaveSwapedAxes() As Boolean
        Get
            Return bDoIHaveSwapedAxes
        End Get
        Set(ByVal value As Boolean)
            bDoIHaveSwapedAxes = value
        End Set
    End Property
    ''' <summary>
    ''' Plain flag store, independent of the UserGroups strings.
    ''' </summary>
    Public Property DoIHaveUserGroups() As Boolean
        Get
            Return bDoIHaveUserGroups
        End Get
        Set(ByVal value As Boolean)
            bDoIHaveUserGroups = value
        End Set
    End Property


    Public Property DoIHaveRowColors() As Boolean
        Get
            Return bDoIHaveColumnColors
        End Get
        Set(ByVal value As Boolean)
            bDoIHaveColumnColors = value
        End Set
    End Property

    Public Property DoIHaveColumnColors() As Boolean
        Get
            Return bDoIHaveRowColors
        End Get
        Set(ByVal value As Boolean)
            bDoIHaveRowColors = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given.
    ''' </summary>
    Public Property RowColorsHierarchySet() As String
        Get
            Return RowColorsHierarchy
        End Get
        Set(ByVal value As String)
            RowColorsHierarchy = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given. Nothing here checks that it belongs to RowColorsHierarchySet.
    ''' </summary>
    Public Property RowColorsMembersSet() As String
        Get
            Return RowColorsMembers
        End Get
        Set(ByVal value As String)
            RowColorsMembers = value
        End Set
    End Property

    ''' <summary>
    ''' Implements ITableResult, so code that holds only the interface reads and writes this same
    ''' field.
    ''' </summary>
    Public Property IsNormalPlusSubTotalView_PreviousView() As Boolean Implements ITableResult.IsNormalPlusSubTotalView_PreviousView
        Get
            Return bNormalPlusSubTotalView_PreviousView
        End Get
        Set(ByVal value As Boolean)
            bNormalPlusSubTotalView_PreviousView = value
        End Set
    End Property

    ''' <summary>
    ''' Interface-backed flag, kept apart from IsNormalPlusSubTotalView_PreviousView. Setting this
    ''' does not copy the old value into it.
    ''' </summary>
    Public Property IsNormalPlusSubTotalView() As Boolean Implements ITableResult.IsNormalPlusSubTotalView
        Get
            Return bNormalPlusSubTotalView
        End Get
        Set(ByVal value As Boolean)
            bNormalPlusSubTotalView = value
        End Set
    End Property

    ''' <summary>
    ''' Interface-backed flag, independent of IsCPNonFormatedValue.
    ''' </summary>
    Public Property IsNonFormatedValue() As Boolean Implements ITableResult.IsNonFormatedValue
        Get
            Return bIsNonFormatedValue
        End Get
        Set(ByVal value As Boolean)
            bIsNonFormatedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Interface-backed flag, independent of IsFormatShort and of ImamLi_Format_Short.
    ''' </summary>
    Public Property IsFormatShortNoZeros() As Boolean Implements ITableResult.IsFormatShortNoZeros
        Get
            Return bIsFormatShortNoZeros
        End Get
        Set(ByVal value As Boolean)
            bIsFormatShortNoZeros = value
        End Set
    End Property


    ''' <summary>
    ''' Interface-backed flag. Setting it does not change IsFormatShortNoZeros.
    ''' </summary>
    Public Property IsFormatShort() As Boolean Implements ITableResult.IsFormatShort
        Get
            Return bIsFormatShort
        End Get
        Set(ByVal value As Boolean)
            bIsFormatShort = value
        End Set
    End Property


    ''' <summary>
    ''' Interface-backed flag, independent of IsNonFormatedValue.
    ''' </summary>
    Public Property IsCPNonFormatedValue() As Boolean Implements ITableResult.IsCPNonFormatedValue
        Get
            Return bIsCPNonFormatedValue
        End Get
        Set(ByVal value As Boolean)
            bIsCPNonFormatedValue = value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' A public field rather than a property. Interfaces in Visual Basic cannot declare fields, so
    ''' this is not reachable through ITableResult, and any holder of the object can change it
    ''' directly.
    ''' </summary>
    Public bIsSetReled As Boolean


    ''' <summary>
    ''' Always TableResult whatever the runtime type, unlike ModuleName, which follows the actual
    ''' type.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectType As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ObjectTypeEnum Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult.ObjectType
        Get
            Return ObjectTypeEnum.TableResult
        End Get
    End Property
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ' Reports the runtime type name, so a derived class returns its own name rather than
            ' "QueryTableResult".
            Return Me.GetType().Name
        End Get
    End Property


    ''' <summary>
    ''' Maximum length of row header caption shown in grid resullts on table 
    ''' </summary>
    Public Property TableRowHeaderLength() As Integer Implements ITableResult.TableRowHeaderLength
        Get
            ' Returns the stored length without a range check. IsCheckRowLength is the member that
            ' tests the range.
            Return mvarTableRowHeaderLength
        End Get
        Set(ByVal value As Integer)
            mvarTableRowHeaderLength = value
        End Set
    End Property

    ''' <summary>
    ''' Maximum length of column header caption shown in grid resullts on table 
    ''' </summary>
    Public Property TableColumnHeaderLength() As Integer Implements ITableResult.TableColumnHeaderLength
        Get
            ' Returns the stored length without a range check. IsCheckColumnLength tests the
            ' range.
            Return mvarTableColumnHeaderLength
        End Get
        Set(ByVal value As Integer)
            mvarTableColumnHeaderLength = value
        End Set
    End Property
    ''' <summary>
    ''' True only for lengths 1 through 1000 inclusive. Zero or less also means GetRowHeaderCaption
    ''' leaves captions untouched.
    ''' </summary>
    Public ReadOnly Property IsCheckRowLength() As Boolean Implements ITableResult.IsCheckRowLength
        Get
            ' Worked values: 0 gives False, 1 gives True, 1000 gives True and 1001 gives False.
            If mvarTableRowHeaderLength <= 0 Then Return False
            If mvarTableRowHeaderLength > 1000 Then Return False

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Same 1 to 1000 range, applied to the column header length.
    ''' </summary>
    Public ReadOnly Property IsCheckColumnLength() As Boolean Implements ITableResult.IsCheckColumnLength
        Get
            ' Worked values: -5 gives False, 200 gives True and 1500 gives False.
            If mvarTableColumnHeaderLength <= 0 Then Return False
            If mvarTableColumnHeaderLength > 1000 Then Return False

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Read-only here, so the value comes only from assignments to mvarIsKPIdefined inside the
    ''' class.
    ''' </summary>
    Public ReadOnly Property IsKPIdefined() As Boolean Implements ITableResult.IsKPIdefined
        Get
            Return mvarIsKPIdefined
        End Get
    End Property

    ''' <summary>
    ''' Read-only, returning mvarIsRankCalculated as it was last assigned inside the class.
    ''' </summary>
    Public ReadOnly Property IsRankCalculated() As Boolean Implements ITableResult.IsRankCalculated
        Get

            Return mvarIsRankCalculated
        End Get
    End Property

    ''' <summary>
    ''' Turns "[Measures].[Sales]" into "Sales" by removing the "[Measures].[" prefix and then
    ''' dropping the final character, whatever it is. An empty string makes Substring get length -1
    ''' and throw ArgumentOutOfRangeException.
    ''' </summary>
    Private Function MeasureCaptionFromUniqueNameString(ByVal measureName As String) As String
        Dim rez As String = ""

        rez = measureName

        ' Replace removes every occurrence of the prefix, not only a leading one.
        rez = rez.Replace("[Measures].[", "")

        ' A name without the prefix still loses its last character: "Sales" becomes "Sale".
        rez = rez.Substring(0, rez.Length - 1)

        Return rez

    End Function

    ''' <summary>
    ''' LastMeasureName is an internal property that used to find last measure property. If not passed we try to find it from this
    ''' properties. Since this is internal pass this value, if there are not properly passed  
    ''' </summary>
    Friend Sub SetLastMeasure(ByVal MyMeasureName As String)
        ' Whatever is passed is stored first, so LastMeasureName holds the caller's value even
        ' when the method leaves early below.
        mvarLastMeasureName = ""

        mvarLastMeasureName = MyMeasureName

        Dim i As Integer
        Dim strFromName As String = ""
        Dim strValueM As String = ""
        Dim strNewSubTotalMeasure As String = ""
        Dim intLowerB, intUpperB As Integer

        ' A non-empty argument is kept as passed, brackets and the "[Measures]" prefix included,
        ' and nothing further runs.
        If mvarLastMeasureName <> "" Then
            Exit Sub
        End If


        ' With no query measures there is nothing to match against, and the stored name stays as
        ' assigned above.
        If QueryMeasures Is Nothing Then
            Exit Sub
        End If
        If QueryMeasures.Count = 0 Then
            Exit Sub
        End If

        strFromName = ""
        strValueM = ""
        strNewSubTotalMeasure = ""

        ' Reduces a unique name to bare text: "[Measures].[Sales Amount]" becomes "Sales Amount".
        ' Dots inside the name go too, so "[Measures].[Avg.Price]" becomes "AvgPrice".
        strFromName = Replace(MyMeasureName, "[Measures]", "")
        strFromName = Replace(strFromName, ".", "")
        strFromName = Replace(strFromName, "[", "")
        strFromName = Replace(strFromName, "]", "")

        If strFromName = "" Then
            Exit Sub
        End If


        ' Only numeric measures are candidates. The comparison ignores case and the first match
        ' wins, storing the stripped form rather than the original unique name.
        For i = 0 To QueryMeasures.Count - 1
            ' IsNumeric here is the measure item's own property compared with True, not the Visual
            ' Basic IsNumeric function.
            If QueryMeasures.Item(i).IsNumeric = True Then
                strValueM = Replace(QueryMeasures.Item(i).MeasureName, "[Measures]", "")
                strValueM = Replace(strValueM, ".", "")
                strValueM = Replace(strValueM, "[", "")
                strValueM = Replace(strValueM, "]", "")

                ' ToUpper on both sides lets "sales" match "SALES". ToUpper without an argument
                ' uses the current culture's casing rules.
                If strFromName.ToUpper.Equals(strValueM.ToUpper) Then
                    mvarLastMeasureName = strFromName
                    Exit For
                End If
            End If
        Next

        ' A match found in the loop above skips the list comparison below.
        If mvarLastMeasureName <> "" Then
            Exit Sub
        End If

        strNewSubTotalMeasure = ""

        ' Builds a comma-separated list of all numeric measures in query order, each stripped the
        ' same way, for example "Sales,Cost,Margin".
        For i = 0 To QueryMeasures.Count - 1
            If QueryMeasures.Item(i).IsNumeric = True Then
                strValueM = Replace(QueryMeasures.Item(i).MeasureName, "[Measures]", "")
                strValueM = Replace(strValueM, ".", "")
                strValueM = Replace(strValueM, "[", "")
                strValueM = Replace(strValueM, "]", "")

                ' The comma goes in before every item except the first, so the list never ends
                ' with a comma.
                If strNewSubTotalMeasure <> "" Then
                    strNewSubTotalMeasure = strNewSubTotalMeasure + ","
                End If

                strNewSubTotalMeasure = strNewSubTotalMeasure + strValueM

            End If
        Next


        If strNewSubTotalMeasure = "" Then
            Exit Sub
        End If

        ' Matches only when the stripped name equals the whole list. A single numeric measure
        ' "Sales" matches "Sales", and "Sales,Cost" matches only when those are the two numeric
        ' measures in that order.
        If strFromName.ToUpper.Equals(strNewSubTotalMeasure.ToUpper) Then
            mvarLastMeasureName = strFromName
        End If

    End Sub

    ''' <summary>
    ''' The setter bypasses the matching done in SetLastMeasure and stores the value exactly as
    ''' given.
    ''' </summary>
    Public Property LastMeasureName() As String Implements ITableResult.LastMeasureName
        Get
            ' Returns whatever SetLastMeasure or the setter stored last. It may hold brackets or
            ' be empty.
            Return mvarLastMeasureName
        End Get
        Set(ByVal value As String)
            mvarLastMeasureName = value
        End Set
    End Property


    ''' <summary>
    ''' No setter, so the mode comes only from assignments to mvarResultsMode inside the class.
    ''' </summary>
    Public ReadOnly Property ResultsMode() As GridResultsModeEnum Implements ITableResult.ResultsMode
        Get
            Return mvarResultsMode
        End Get
    End Property

    Public ReadOnly Property QueryGraph2DAllMembers() As QueryGraph2DAllMembers Implements ITableResult.QueryGraph2DAllMembers
        Get
            ' Created once on first read, with this instance passed for both constructor
            ' arguments. Later reads return that same object.
            If mvarQueryGraph2DAllMembers Is Nothing Then
                mvarQueryGraph2DAllMembers = New QueryGraph2DAllMembers(Me, Me)
            End If

            Return mvarQueryGraph2DAllMembers
        End Get
    End Property

    Public Property IsExceptionDefined() As Boolean Implements ITableResult.IsExceptionDefined
        Get
            Dim i, UpperB As Integer
            ' True as soon as any one measure has an exception defined; False when there are no
            ' measures.
            If QueryMeasures Is Nothing Then Return False
            If QueryMeasures.Count <= 0 Then Return False

            For i = 0 To QueryMeasures.Count - 1
                ' Returns on the first measure whose flag is True, so the measures after it are
                ' not read.
                If QueryMeasures.Item(i).IsExceptionDefined = True Then Return True
            Next

            Return False
        End Get
        Set(ByVal value As Boolean)
            Dim i, UpperB As Integer
            ' The setter pushes the value to every measure. With no measures nothing is stored, so
            ' the getter keeps returning False afterwards.
            If QueryMeasures Is Nothing OrElse QueryMeasures.Count <= 0 Then
                value = False
                Exit Property
            End If
            ' Overwrites the flag on all measures, so setting False clears exceptions that were
            ' defined on individual measures.
            For i = 0 To QueryMeasures.Count - 1
                QueryMeasures.Item(i).IsExceptionDefined = value
            Next
        End Set

    End Property


    ''' <summary>
    ''' Read-only. It returns mvarSumRowCount as last assigned inside the class.
    ''' </summary>
    Public ReadOnly Property SumRowCount() As Integer Implements ITableResult.SumRowCount
        Get
            Return mvarSumRowCount
        End Get
    End Property

    ''' <summary>
    ''' Read-only column counterpart of SumRowCount.
    ''' </summary>
    Public ReadOnly Property SumColumnCount() As Integer Implements ITableResult.SumColumnCount
        Get
            Return mvarSumColumnCount
        End Get
    End Property


    ''' <summary>
    ''' Default property, so callers can write result(member). MyMember must not be Nothing, because
    ''' its TableAxisIndex is read before any check. Only the rows and columns axes can hold a table
    ''' member; any other axis gives False.
    ''' </summary>
    Default Public ReadOnly Property IsTrueTableMember(ByVal MyMember As QueryTableParserMember) As Boolean Implements ITableResult.IsTrueTableMember
        Get
            Select Case MyMember.TableAxisIndex
                Case TableAxisIndexEnum.CCROWS : GoTo getRowsMember
                Case TableAxisIndexEnum.CCCOLUMNS : GoTo getColumnsMember
                Case Else
                    Return False
            End Select

' A row member is looked up only in the row parser, first by hierarchy unique name and then by
' member unique name, and the first missing level gives False. Every path in this block returns,
' so execution never falls through into the column checks.
getRowsMember:
            If mvarTableRowParser Is Nothing Then
                Return False
            End If
            If mvarTableRowParser.Hierarchies Is Nothing Then
                Return False
            End If
            If mvarTableRowParser.Hierarchies.Count <= 0 Then
                Return False
            End If

            ' Each of the following checks resolves Hierarchies.Item with the same
            ' HierarchyUniqueName key again, so one call can make up to four lookups on that key.
            If mvarTableRowParser.Hierarchies.Item(MyMember.HierarchyUniqueName) Is Nothing Then
                Return False
            End If
            If mvarTableRowParser.Hierarchies.Item(MyMember.HierarchyUniqueName).ParserMembers Is Nothing Then
                Return False
            End If
            If mvarTableRowParser.Hierarchies.Item(MyMember.HierarchyUniqueName).ParserMembers.Count <= 0 Then
                Return False
            End If
            If mvarTableRowParser.Hierarchies.Item(MyMember.HierarchyUniqueName).ParserMembers.Item(MyMember.UniqueName) Is Nothing Then
                Return False
            End If
            Return True

' Same chain of checks as for rows, run against the column parser.
getColumnsMember:
            If mvarTableColumnParser Is Nothing Then
                Return False
            End If
            If mvarTableColumnParser.Hierarchies Is Nothing Then
                Return False
            End If
            If mvarTableColumnParser.Hierarchies.Count <= 0 Then
                Return False
            End If

            ' As on the rows path, the hierarchy key is resolved again on each of the next checks.
            If mvarTableColumnParser.Hierarchies.Item(MyMember.HierarchyUniqueName) Is Nothing Then
                Return False
            End If
            If mvarTableColumnParser.Hierarchies.Item(MyMember.HierarchyUniqueName).ParserMembers Is Nothing Then
                Return False
            End If
            If mvarTableColumnParser.Hierarchies.Item(MyMember.HierarchyUniqueName).ParserMembers.Count <= 0 Then
                Return False
            End If
            If mvarTableColumnParser.Hierarchies.Item(MyMember.HierarchyUniqueName).ParserMembers.Item(MyMember.UniqueName) Is Nothing Then
                Return False
            End If
            Return True

        End Get
    End Property


    ''' <summary>
    ''' Backing field for this override. It starts at the enum's default value until a different
    ''' mode is assigned.
    ''' </summary>
    Private mvarSortMode As SortModeEnum
    ''' <summary>
    ''' Overrides the base SortMode and keeps the value in this class's own field.
    ''' </summary>
    Public Overrides Property SortMode() As SortModeEnum Implements ITableResult.SortMode
        Get
            Return mvarSortMode
        End Get
        Set(ByVal value As SortModeEnum)
            ' Assigning the current mode returns at once, so only a real change reaches the code
            ' below.
            If mvarSortMode = value Then
                Exit Property
            End If

            mvarSortMode = value

            Select Case mvarSortMode
                Case SortModeEnum.SortModeNone
                Case SortModeEnum.SortModeAscending
                Case SortModeEnum.SortModeDescending
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Icons are allowed only while at least 1000 GDI objects of headroom remain below the limit
    ''' reported by GDICounter, and only for results of at most 200 rows and at most 200 columns.
    ''' </summary>
    Public ReadOnly Property IsShowIconsonGrid(ByVal MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid) As Boolean
        Get

            ' Each read of this property creates a new GDICounter, so its counts are taken at the
            ' time of that call.
            Dim MyCounter As New GDICounter

            If MyCounter Is Nothing Then
                Return False
            End If

            ' With a limit of 10000, icons are refused once the current count reaches 9000.
            If (MyCounter.GDICount + 1000) >= MyCounter.RegistryGDICount Then
                Return False
            End If

            ' The checks run on this result's RowCount and ColumnCount, so exactly 200 rows or 200
            ' columns still passes.
            If Me.RowCount > 200 Then
                Return False
            End If

            ' Checked only after the row test, so a result that is too large on both axes leaves
            ' at the row check.
            If Me.ColumnCount > 200 Then
                Return False
            End If

            Return True
        End Get
    End Property

#End Region ' class properties

    ''' <summary>
    ''' The cut text gets "..." appended, so the result can be three characters longer than
    ''' TableRowHeaderLength. With a length of 10, "Total Revenue Europe" becomes "Total Reve...". A
    ''' length of 0 or less returns the caption unchanged. With a positive length, a caption of
    ''' Nothing throws when .Length is read.
    ''' </summary>
    Protected Overridable Function GetRowHeaderCaption(ByVal MyCaption As String) As String
        ' strRez starts as the caller's string, so a caption at or under the limit comes back
        ' unchanged. With a limit of 10, a 10-character caption gets no "...".
        Dim strRez As String = MyCaption
        ' Only the lower bound is checked here, so a length above 1000 still truncates even though
        ' IsCheckRowLength reports False for it.
        If TableRowHeaderLength > 0 Then
            ' Only captions strictly longer than the limit are cut. Here Math.Min always yields
            ' TableRowHeaderLength, because the length has already been checked to exceed it.
            If strRez.Length > TableRowHeaderLength Then
                strRez = strRez.Substring(0, System.Math.Min(TableRowHeaderLength, strRez.Length)) + "..."
            End If

        End If
        Return strRez

    End Function
    ''' <summary>
    ''' Same rule as GetRowHeaderCaption, using TableColumnHeaderLength.
    ''' </summary>
    Protected Overridable Function GetColumnHeaderCaption(ByVal MyCaption As String) As String
        ' Worked example: with a length of 5, "Quarter" becomes "Quart...", while "Month" stays
        ' "Month".
        Dim strRez As String = MyCaption
        If TableColumnHeaderLength > 0 Then
            ' As with rows, Nothing throws here once the length is positive, and a caption equal
            ' in length to the limit is returned untouched.
            If strRez.Length > TableColumnHeaderLength Then
                strRez = strRez.Substring(0, System.Math.Min(TableColumnHeaderLength, strRez.Length)) + "..."
            End If

        End If
        Return strRez

    End Function


End Class
End Namespace
