' Holds the display, grid and chart settings of a static OLAP query result as plain get/set
' properties over backing fields. It also derives a few read-only values from the result's column
' and row hierarchy collections and its measure collection. Filter caption, the measure-in-filter
' test, validity and the fixed header counts are all computed from those collections, so they
' depend on the collections being populated first. Changing the display mode runs one of three
' grid-preparation routines. Private helpers normalise measure names by stripping "[Measures]",
' dots and brackets, or split packed measure-description strings on runs of pipe characters to
' find a unique name or a format string.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ADOMD
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports C1.C1Preview

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryStaticResult
        Implements ITableResult

#Region "New properties"

        ''' <summary>
        ''' Like UserGroupsName and the flag DoIHaveUserGroups, this is a plain store: any string,
        ''' including Nothing, is kept as given, and nothing else is updated when it changes.
        ''' </summary>
        Public Property UserGroupsHierarchy As String
            Get
                Return bUserGroupsHierarchy
            End Get
            Set(value As String)
                bUserGroupsHierarchy = value
            End Set
        End Property

        ''' <summary>
        ''' Only a flag; setting it reorders nothing here.
        ''' </summary>
        Public Property DoIhaveNewColumnsOrder As Boolean
            Get
                Return bDoIhaveNewColumnsOrder
            End Get
            Set(value As Boolean)
                bDoIhaveNewColumnsOrder = value
            End Set
        End Property

        Public Property UserGroupsName As String
            Get
                Return sUserGroupsName
            End Get
            Set(value As String)
                sUserGroupsName = value
            End Set
        End Property

        ''' <summary>
        ''' The two DoIHave...Numbers flags and the two ...NumbersType strings are independent
        ''' stores, and nothing here checks that a type is set while its flag is true.
        ''' </summary>
        Public Property DoIHaveColNumbers As Boolean
            Get
                Return bDoIHaveColNumbers
            End Get
            Set(value As Boolean)
                bDoIHaveColNumbers = value
            End Set
        End Property

        Public Property DoIHaveRowNumbers As Boolean
            Get
                Return bDoIHaveRowNumbers
            End Get
            Set(value As Boolean)
                bDoIHaveRowNumbers = value
            End Set
        End Property

        Public Property ColNumbersType As String
            Get
                Return sColNumbersType
            End Get
            Set(value As String)
                sColNumbersType = value
            End Set
        End Property

        Public Property RowNumbersType As String
            Get
                Return sRowNumbersType
            End Get
            Set(value As String)
                sRowNumbersType = value
            End Set
        End Property

        ''' <summary>
        ''' ColumnWrap and RowWrap hand their values straight to and from their fields, with no
        ''' parsing or check here.
        ''' </summary>
        Public Property ColumnWrap As String
            Get
                Return bColumnWrap
            End Get
            Set(value As String)
                bColumnWrap = value
            End Set
        End Property

        Public Property RowWrap As String
            Get
                Return bRowWrap
            End Get
            Set(value As String)
                bRowWrap = value
            End Set
        End Property

        ''' <summary>
        ''' Only records the flag; the column and row hierarchy collections are not exchanged by
        ''' this setter.
        ''' </summary>
        Public Property DoIHaveSwapedAxes As Boolean
            Get
                Return bDoIHaveSwapedAxes
            End Get
            Set(value As Boolean)
                bDoIHaveSwapedAxes = value
            End Set
        End Property

        Public Property DoIHaveUserGroups As Boolean
            Get
                Return bDoIHaveUserGroups
            End Get
            Set(value As Boolean)
                bDoIHaveUserGroups = value
            End Set
        End Property

        Public Property LastTab As String
            Get
                Return sLastTab
            End Get
            Set(value As String)
                sLastTab = value
            End Set
        End Property

        ''' <summary>
        ''' Always reads position 0 of QueryMeasures, the same measure FilterCaption appends when no
        ''' measure hierarchy is on an axis. A Nothing measure collection makes this read throw.
        ''' </summary>
        Public ReadOnly Property DefaultQueryMeasure() As QueryMeasure
            Get
                Return Me.QueryMeasures(0)
            End Get
        End Property

        ''' <summary>
        ''' IsGridFiltered and LockFilter belong to ITableResult and are plain flags, so filter
        ''' state changes only through these setters or the class's own code.
        ''' </summary>
        Public Property IsGridFiltered As Boolean Implements ITableResult.IsGridFiltered
            Get
                Return mvarIsGridFiltered
            End Get
            Set(value As Boolean)
                mvarIsGridFiltered = value
            End Set
        End Property

        Public Property LockFilter As Boolean Implements ITableResult.LockFilter
            Get
                Return mvarLockFilter
            End Get
            Set(value As Boolean)
                mvarLockFilter = value
            End Set
        End Property

        ''' <summary>
        ''' PairsM1UN, PairsM2UN and their two Format counterparts are four independent strings.
        ''' DoWeHavePairs is a separate flag, and nothing here keeps them in step.
        ''' </summary>
        Public Property PairsM1UN As String
            Get
                Return mvarPairsM1UN
            End Get
            Set(value As String)
                mvarPairsM1UN = value
            End Set
        End Property

        Public Property PairsM2UN As String
            Get
                Return mvarPairsM2UN
            End Get
            Set(value As String)
                mvarPairsM2UN = value
            End Set
        End Property

        Public Property PairsM1Format As String
            Get
                Return mvarPairsM1Format
            End Get
            Set(value As String)
                mvarPairsM1Format = value
            End Set
        End Property

        Public Property PairsM2Format As String
            Get
                Return mvarPairsM2Format
            End Get
            Set(value As String)
                mvarPairsM2Format = value
            End Set
        End Property

        Public Property MeasurePairSeparatePoints As Boolean
            Get
                Return mvarMeasurePairSeparatePoints
            End Get
            Set(value As Boolean)
                mvarMeasurePairSeparatePoints = value
            End Set
        End Property

        Public Property DoWeHaveMax As Boolean
            Get
                Return bDoWeHaveMax
            End Get
            Set(value As Boolean)
                bDoWeHaveMax = value
            End Set
        End Property

        Public Property DoWeHavePairs As Boolean
            Get
                Return bDoWeHavePairs
            End Get
            Set(value As Boolean)
                bDoWeHavePairs = value
            End Set
        End Property

        ''' <summary>
        ''' Created on first read, so callers can add entries without a null check. The setter keeps
        ''' the caller's dictionary reference itself, replacing any earlier one, so later changes
        ''' made by the caller show here. A Nothing passed in is stored and then replaced by a fresh
        ''' empty dictionary at the next read.
        ''' </summary>
        Public Property ColumnHierarchyWidthCollection As Dictionary(Of String, Integer)
            Get
                If mvarColumnHierarchyWidthCollection Is Nothing Then
                    mvarColumnHierarchyWidthCollection = New Dictionary(Of String, Integer)
                End If
                Return mvarColumnHierarchyWidthCollection
            End Get
            Set(value As Dictionary(Of String, Integer))
                If mvarColumnHierarchyWidthCollection Is Nothing Then
                    mvarColumnHierarchyWidthCollection = New Dictionary(Of String, Integer)
                End If
                mvarColumnHierarchyWidthCollection = value
            End Set
        End Property

        ''' <summary>
        ''' Same lazy creation and replace-on-set rules as ColumnHierarchyWidthCollection. Nothing
        ''' checks that a key names an existing row hierarchy or that a width is positive.
        ''' </summary>
        Public Property RowHierarchyWidthCollection As Dictionary(Of String, Integer)
            Get
                If mvarRowHierarchyWidthCollection Is Nothing Then
                    mvarRowHierarchyWidthCollection = New Dictionary(Of String, Integer)
                End If
                Return mvarRowHierarchyWidthCollection
            End Get
            Set(value As Dictionary(Of String, Integer))
                If mvarRowHierarchyWidthCollection Is Nothing Then
                    mvarRowHierarchyWidthCollection = New Dictionary(Of String, Integer)
                End If
                mvarRowHierarchyWidthCollection = value
            End Set
        End Property

        ''' <summary>
        ''' Each doWeHave... flag stands beside a value property (LineThickness, PointSize,
        ''' Labels_angle). The value is kept even while its flag is false, and no range is checked.
        ''' </summary>
        Public Property doWeHaveLineThickness As Boolean
            Get
                Return bdoWeHaveLineThickness
            End Get
            Set(value As Boolean)
                bdoWeHaveLineThickness = value
            End Set
        End Property

        Public Property LineThickness As Integer
            Get
                Return dLineThickness
            End Get
            Set(value As Integer)
                dLineThickness = value
            End Set
        End Property

        Public Property doWeHavePointSize As Boolean
            Get
                Return bdoWeHavePointSize
            End Get
            Set(value As Boolean)
                bdoWeHavePointSize = value
            End Set
        End Property

        Public Property PointSize As Integer
            Get
                Return dPointSize
            End Get
            Set(value As Integer)
                dPointSize = value
            End Set
        End Property

        Public Property doWeHaveLabelsAngle As Boolean
            Get
                Return bdoWeHaveLabelsAngle
            End Get
            Set(value As Boolean)
                bdoWeHaveLabelsAngle = value
            End Set
        End Property

        Public Property Labels_angle As Integer
            Get
                Return dLabels_angle
            End Get
            Set(value As Integer)
                dLabels_angle = value
            End Set
        End Property

        ''' <summary>
        ''' Three flags cover four values: Low and High each have one value, while Mid has both
        ''' Mid_Low and Mid_High. No ordering between the values is enforced here.
        ''' </summary>
        Public Property DoWeHave_Reference_Line_Graph_Low As Boolean
            Get
                Return bDoWeHave_Reference_Line_Graph_Low
            End Get
            Set(value As Boolean)
                bDoWeHave_Reference_Line_Graph_Low = value
            End Set
        End Property

        Public Property DoWeHave_Reference_Line_Graph_Mid As Boolean
            Get
                Return bDoWeHave_Reference_Line_Graph_Mid
            End Get
            Set(value As Boolean)
                bDoWeHave_Reference_Line_Graph_Mid = value
            End Set
        End Property

        Public Property DoWeHave_Reference_Line_Graph_High As Boolean
            Get
                Return bDoWeHave_Reference_Line_Graph_High
            End Get
            Set(value As Boolean)
                bDoWeHave_Reference_Line_Graph_High = value
            End Set
        End Property

        Public Property Reference_Line_Graph_Value_Low As Double
            Get
                Return dReference_Line_Graph_Value_Low
            End Get
            Set(value As Double)
                dReference_Line_Graph_Value_Low = value
            End Set
        End Property

        Public Property Reference_Line_Graph_Value_High As Double
            Get
                Return dReference_Line_Graph_Value_High
            End Get
            Set(value As Double)
                dReference_Line_Graph_Value_High = value
            End Set
        End Property

        Public Property Reference_Line_Graph_Value_Mid_Low As Double
            Get
                Return dReference_Line_Graph_Value_Mid_Low
            End Get
            Set(value As Double)
                dReference_Line_Graph_Value_Mid_Low = value
            End Set
        End Property

        Public Property Reference_Line_Graph_Value_Mid_High As Double
            Get
                Return dReference_Line_Graph_Value_Mid_High
            End Get
            Set(value As Double)
                dReference_Line_Graph_Value_Mid_High = value
            End Set
        End Property

        ''' <summary>
        ''' ScatterGraph, StDev, Graph3D, WatterFalls, Pareto and IfStacked are independent flags;
        ''' setting one does not clear another, so several can be true at once.
        ''' </summary>
        Public Property ScatterGraph As Boolean
            Get
                Return bScatterGraph
            End Get
            Set(value As Boolean)
                bScatterGraph = value
            End Set
        End Property

        Public Property StDev As Boolean
            Get
                Return bStDev
            End Get
            Set(value As Boolean)
                bStDev = value
            End Set
        End Property

        Public Property DoWeHave3DsplitterPosition As Boolean
            Get
                Return bDoWeHave3DsplitterPosition
            End Get
            Set(value As Boolean)
                bDoWeHave3DsplitterPosition = value
            End Set
        End Property

        ''' <summary>
        ''' Stored whether or not DoWeHave3DsplitterPosition is set, and accepted without a range
        ''' check.
        ''' </summary>
        Public Property Graph3DSplitterPosition As Integer
            Get
                Return iGraph3DSplitterPosition
            End Get
            Set(value As Integer)
                iGraph3DSplitterPosition = value
            End Set
        End Property

        Public Property Graph3D As Boolean
            Get
                Return bGraph3D
            End Get
            Set(value As Boolean)
                bGraph3D = value
            End Set
        End Property

        Public Property WatterFalls As Boolean
            Get
                Return bWatterFalls
            End Get
            Set(value As Boolean)
                bWatterFalls = value
            End Set
        End Property

        Public Property DoIHaveMergedRowsMode As Boolean
            Get
                Return bDoIHaveMergedRowsMode
            End Get
            Set(value As Boolean)
                bDoIHaveMergedRowsMode = value
            End Set
        End Property

        Public Property Pareto As Boolean
            Get
                Return bPareto
            End Get
            Set(value As Boolean)
                bPareto = value
            End Set
        End Property

        Public Property MeasureAsLabel As Boolean
            Get
                Return bMeasureAsLabel
            End Get
            Set(value As Boolean)
                bMeasureAsLabel = value
            End Set
        End Property

        ''' <summary>
        ''' MeasureAsLabelFormat is kept regardless of this flag. Only code that reads both decides
        ''' whether the format applies.
        ''' </summary>
        Public Property DoWeHaveMeasureAsLabelFormat As Boolean
            Get
                Return bDoWeHaveMeasureAsLabelFormat
            End Get
            Set(value As Boolean)
                bDoWeHaveMeasureAsLabelFormat = value
            End Set
        End Property

        Public Property MeasureAsLabelFormat As String
            Get
                Return sMeasureAsLabelFormat
            End Get
            Set(value As String)
                sMeasureAsLabelFormat = value
            End Set
        End Property

        Public Property IfStacked As Boolean
            Get
                Return mvarIfStacked
            End Get
            Set(value As Boolean)
                mvarIfStacked = value
            End Set
        End Property

        Public Property DoWeHaveAverage As Boolean
            Get
                Return bDoWeHaveAverage
            End Get
            Set(value As Boolean)
                bDoWeHaveAverage = value
            End Set
        End Property

        Public Property DoWeHaveMin As Boolean
            Get
                Return bDoWeHaveMin
            End Get
            Set(value As Boolean)
                bDoWeHaveMin = value
            End Set
        End Property

        ''' <summary>
        ''' ForecastType and ForecastPeriods are plain stores; zero or negative periods are accepted
        ''' as given.
        ''' </summary>
        Public Property ForecastType As String
            Get
                Return sForecastType
            End Get
            Set(value As String)
                sForecastType = value
            End Set
        End Property

        Public Property DoWeHaveTrends As Boolean
            Get
                Return bDoWeHaveTrends
            End Get
            Set(value As Boolean)
                bDoWeHaveTrends = value
            End Set
        End Property

        Public Property ForecastPeriods As Integer
            Get
                Return intForecastPeriods
            End Get
            Set(value As Integer)
                intForecastPeriods = value
            End Set
        End Property

        ''' <summary>
        ''' Row and column colour flags are separate from the hierarchy and member strings below,
        ''' which are stored even while these flags are false.
        ''' </summary>
        Public Property DoIHaveRowColors As Boolean
            Get
                Return bDoIHaveRowColors
            End Get
            Set(value As Boolean)
                bDoIHaveRowColors = value
            End Set
        End Property

        Public Property DoIHaveColumnColors As Boolean
            Get
                Return bDoIHaveColumnColors
            End Get
            Set(value As Boolean)
                bDoIHaveColumnColors = value
            End Set
        End Property

        'columns
        Public Property ColumnColorsHierarchySet As String
            Set(value As String)
                ' Writes straight into ColumnColorsHierarchy, so this property and that member
                ' always hold the same string.
                ColumnColorsHierarchy = value
            End Set
            Get
                Return ColumnColorsHierarchy
            End Get
        End Property

        Public Property ColumnColorsMembersSet As String
            Set(value As String)
                ColumnColorsMembers = value
            End Set
            Get
                Return ColumnColorsMembers
            End Get
        End Property

        'Rows
        Public Property RowColorsHierarchySet As String
            Set(value As String)
                ' Same pass-through as the column pair: RowColorsHierarchy is read and written
                ' directly, with no check.
                RowColorsHierarchy = value
            End Set
            Get
                Return RowColorsHierarchy
            End Get
        End Property

        Public Property RowColorsMembersSet As String
            Set(value As String)
                RowColorsMembers = value
            End Set
            Get
                Return RowColorsMembers
            End Get
        End Property

        ''' <summary>
        ''' Changes only when set directly. Nothing here copies IsNormalPlusSubTotalView into it
        ''' when that flag changes.
        ''' </summary>
        Public Property IsNormalPlusSubTotalView_PreviousView As Boolean Implements ITableResult.IsNormalPlusSubTotalView_PreviousView
            Get
                Return bNormalPlusSubTotalView_PreviousView
            End Get
            Set(value As Boolean)
                bNormalPlusSubTotalView_PreviousView = value
            End Set
        End Property

        Public Property IsNormalPlusSubTotalView As Boolean Implements ITableResult.IsNormalPlusSubTotalView
            Get
                Return bNormalPlusSubTotalView
            End Get
            Set(value As Boolean)
                bNormalPlusSubTotalView = value
            End Set
        End Property

        ''' <summary>
        ''' IsNonFormatedValue, IsFormatShortNoZeros, IsFormatShort and IsCPNonFormatedValue are
        ''' separate flags. None of these setters clears the others.
        ''' </summary>
        Public Property IsNonFormatedValue As Boolean Implements ITableResult.IsNonFormatedValue
            Get
                Return bIsNonFormatedValue
            End Get
            Set(value As Boolean)
                bIsNonFormatedValue = value
            End Set
        End Property

        Public Property IsFormatShortNoZeros As Boolean Implements ITableResult.IsFormatShortNoZeros
            Get
                Return bIsFormatShortNoZeros
            End Get
            Set(value As Boolean)
                bIsFormatShortNoZeros = value
            End Set
        End Property

        Public Property IsFormatShort As Boolean Implements ITableResult.IsFormatShort
            Get
                Return bIsFormatShort
            End Get
            Set(value As Boolean)
                bIsFormatShort = value
            End Set
        End Property

        Public Property IsCPNonFormatedValue As Boolean Implements ITableResult.IsCPNonFormatedValue
            Get
                Return bIsCPNonFormatedValue
            End Get
            Set(value As Boolean)
                bIsCPNonFormatedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the caption once and keeps it in mvarFilterCaption, so later reads return that
        ''' text even if the filters change. It joins every member caption of every filter
        ''' hierarchy, in collection order, with ", ", then adds the first measure's caption when no
        ''' measure hierarchy is on rows or columns. Example: members Europe and Retail with measure
        ''' Sales give "Europe, Retail, Sales".
        ''' </summary>
        Public ReadOnly Property FilterCaption As String Implements ITableResult.FilterCaption
            Get
                Try
                    ' A caption that stays empty, with no filter members and no measure added, is
                    ' rebuilt on every read.
                    If mvarFilterCaption <> "" Then
                        Return mvarFilterCaption
                    End If

                    If (Not mvarFilterHeirarchies Is Nothing) AndAlso mvarFilterHeirarchies.Count > 0 Then
                        For Each mvarQueryStaticReportHeirarchy As QueryStaticReportHierarchy In mvarFilterHeirarchies
                            ' A hierarchy with no members adds nothing, not even a separator.
                            If mvarQueryStaticReportHeirarchy.QueryStaticReportMembers.Count > 0 Then
                                For Each mvarQueryStaticReportMember As QueryStaticReportMember In mvarQueryStaticReportHeirarchy.QueryStaticReportMembers
                                    If mvarFilterCaption <> "" Then
                                        mvarFilterCaption = mvarFilterCaption & ", "
                                    End If
                                    mvarFilterCaption = mvarFilterCaption & mvarQueryStaticReportMember.MemberCaption
                                Next
                            End If
                        Next
                    End If
                    ' MeasureInFilter walks both axis collections. If either is Nothing, the
                    ' exception lands in the Catch below, and the members gathered so far are
                    ' returned.
                    If MeasureInFilter Then
                        If mvarFilterCaption <> "" Then
                            mvarFilterCaption = mvarFilterCaption & ", "
                        End If
                        ' Indexing a Nothing measure collection throws here; that exception is
                        ' also absorbed by the Catch.
                        If Not QueryMeasures(0) Is Nothing Then
                            mvarFilterCaption = mvarFilterCaption & QueryMeasures(0).MeasureCaption
                        End If
                    End If
                Catch ex As Exception

                End Try
                ' After an exception, any partly built text is both returned and kept in the
                ' field, so it is served unchanged from then on.
                Return mvarFilterCaption
            End Get
        End Property

        ''' <summary>
        ''' Sets LastMeasureName to the stripped form of MyMeasureName when it names one query
        ''' measure, or names all of them as a comma list in collection order; otherwise it stays
        ''' "". Example: "[Measures].[Sales]" becomes "Sales" and matches a measure named
        ''' "[measures].[SALES]". With measures Sales and Cost, "Sales,Cost" matches but
        ''' "Cost,Sales" does not.
        ''' </summary>
        Friend Sub SetLastMeasure(ByVal MyMeasureName As String)
            ' Cleared first, so every early exit below, including a missing or empty measure
            ' collection and an empty name, leaves no earlier measure behind.
            mvarLastMeasureName = ""
            If (QueryMeasures Is Nothing) Then Exit Sub
            If QueryMeasures.Count = 0 Then Exit Sub
            Dim TheMeasure As String = ""
            Dim StdM As String = ""
            Dim StdM2 As String = ""

            ' Same stripping as ExtractMeasureCaption: it removes "[Measures]", every dot and
            ' every bracket. So "[Measures].[Avg. Price]" becomes "Avg Price", and dots inside
            ' names are lost too.
            TheMeasure = Replace(MyMeasureName, "[Measures]", "")
            TheMeasure = Replace(TheMeasure, ".", "")
            TheMeasure = Replace(TheMeasure, "[", "")
            TheMeasure = Replace(TheMeasure, "]", "")
            ' A name made only of "[Measures]", dots and brackets strips to "" and matches
            ' nothing.
            If TheMeasure = "" Then Exit Sub

            Dim i As Integer
            For i = 0 To QueryMeasures.Count - 1

                StdM = Replace(QueryMeasures(i).MeasureName, "[Measures]", "")
                StdM = Replace(StdM, ".", "")
                StdM = Replace(StdM, "[", "")
                StdM = Replace(StdM, "]", "")

                ' The comparison ignores case through ToUpper. The value stored is the caller's
                ' stripped text, not the measure's own name.
                If TheMeasure.ToUpper().Equals(StdM.ToUpper()) Then
                    mvarLastMeasureName = TheMeasure
                    Exit For
                End If
            Next

            ' A single-name match was found, so the comma-list check is skipped.
            If mvarLastMeasureName <> "" Then Exit Sub
            StdM2 = ""
            ' Joins the stripped names with "," and no spaces, so a caller's "Sales, Cost" with a
            ' space does not match.
            For i = 0 To QueryMeasures.Count - 1
                StdM = Replace(QueryMeasures(i).MeasureName, "[Measures]", "")
                StdM = Replace(StdM, ".", "")
                StdM = Replace(StdM, "[", "")
                StdM = Replace(StdM, "]", "")

                If StdM2 <> "" Then StdM2 = StdM2 & ","
                StdM2 = StdM2 & StdM
            Next

            If StdM2 = "" Then Exit Sub
            If TheMeasure.ToUpper().Equals(StdM2.ToUpper()) Then mvarLastMeasureName = TheMeasure
        End Sub

        Public Property LastMeasureName As String Implements ITableResult.LastMeasureName
            Get
                Return mvarLastMeasureName
            End Get
            Set(value As String)
                mvarLastMeasureName = value
            End Set
        End Property

#End Region

#Region "Column & Row Count"
        ''' <summary>
        ''' Read-only here; mvarRowCount changes only through code inside the class.
        ''' </summary>
        Public Overridable ReadOnly Property RowCount As Integer Implements ITableResult.RowCount
            Get
                Return mvarRowCount
            End Get
        End Property

        Public Overridable ReadOnly Property ColumnCount As Integer Implements ITableResult.ColumnCount
            Get
                Return mvarColumnCount
            End Get
        End Property

        ''' <summary>
        ''' Settable counterpart of ActualFixedRowCount. The two are not kept in step, and
        ''' AddMembersToDataArray uses the panel's FixedRowCount rather than either of them.
        ''' </summary>
        Public Property FixedRowCount As Integer Implements ITableResult.FixedRowCount
            Get
                Return mvarFixedRowCount
            End Get
            Set(value As Integer)
                mvarFixedRowCount = value
            End Set
        End Property

        Public Property FixedColumnCount As Integer Implements ITableResult.FixedColumnCount
            Get
                Return mvarFixedColumnCount
            End Get
            Set(value As Integer)
                mvarFixedColumnCount = value
            End Set
        End Property

        Public ReadOnly Property SumRowCount As Integer Implements ITableResult.SumRowCount
            Get
                Return mvarSumRowCount
            End Get
        End Property

        Public ReadOnly Property SumColumnCount As Integer Implements ITableResult.SumColumnCount
            Get
                Return mvarSumColumnCount
            End Get
        End Property

        ''' <summary>
        ''' Derived, not stored: one fixed row per column hierarchy, and 0 when the collection is
        ''' Nothing or empty. Example: two column hierarchies give 2.
        ''' </summary>
        Public ReadOnly Property ActualFixedRowCount As Integer Implements ITableResult.ActualFixedRowCount
            Get
                Dim LocalCount As Integer = 0
                If mvarColumnHeirarchies Is Nothing Then
                    Return LocalCount
                Else
                    If mvarColumnHeirarchies.Count <= 0 Then Return LocalCount
                    LocalCount = LocalCount + mvarColumnHeirarchies.Count
                    Return LocalCount
                End If
            End Get
        End Property

        ''' <summary>
        ''' Mirror of ActualFixedRowCount: one fixed column per row hierarchy, so three row
        ''' hierarchies give 3, and a Nothing or empty collection gives 0.
        ''' </summary>
        Public ReadOnly Property ActualFixedColumnCount As Integer Implements ITableResult.ActualFixedColumnCount
            Get
                Dim LocalCount As Integer = 0
                If mvarRowHeirarchies Is Nothing Then
                    Return LocalCount
                Else
                    If mvarRowHeirarchies.Count <= 0 Then Return LocalCount
                    LocalCount = LocalCount + mvarRowHeirarchies.Count
                    Return LocalCount
                End If
            End Get
        End Property
#End Region

#Region "Column & Row Hierarchies collection"
        ''' <summary>
        ''' Returns the field itself, which may be Nothing before the result is built.
        ''' ActualFixedRowCount, IsValid and MeasureInFilter all read it.
        ''' </summary>
        Public ReadOnly Property ColumnHeirarchies As QueryStaticReportHeirarchies Implements ITableResult.ColumnHeirarchies
            Get
                Return mvarColumnHeirarchies
            End Get
        End Property

        Public ReadOnly Property RowHeirarchies As QueryStaticReportHeirarchies Implements ITableResult.RowHeirarchies
            Get
                Return mvarRowHeirarchies
            End Get
        End Property
#End Region

#Region "Collection of measures"
        ''' <summary>
        ''' May be Nothing. SetLastMeasure and IsExceptionDefined check for that, while
        ''' DefaultQueryMeasure and FilterCaption index it directly.
        ''' </summary>
        Public ReadOnly Property QueryMeasures As QueryMeasures Implements ITableResult.QueryMeasures
            Get
                Return mvarQueryMeasures
            End Get
        End Property

        ''' <summary>
        ''' Returns the array reference, not a copy. AddMembersToDataArray reads cells from it by
        ''' two-dimensional index.
        ''' </summary>
        Public ReadOnly Property DataArray As Array
            Get
                Return (mvarDataArray)
            End Get
        End Property
#End Region

#Region "Is valid property"
        ''' <summary>
        ''' Latches: it is false until column hierarchies exist, then true. This getter never sets
        ''' it back to False, even if the collection later becomes Nothing.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean Implements ITableResult.IsValid
            Get
                If mvarIsValid = False Then
                    If mvarColumnHeirarchies Is Nothing Then Return False
                    mvarIsValid = True
                End If
                Return mvarIsValid
            End Get
        End Property
#End Region

#Region "Measure definition"
        Public ReadOnly Property MeasureSpecified As Boolean Implements ITableResult.MeasureSpecified
            Get
                Return mvarMeasureSpecified
            End Get
        End Property

        Public ReadOnly Property MeasureAxisPosition As Integer Implements ITableResult.MeasureAxisPosition
            Get
                Return mvarMeasureAxisPosition
            End Get
        End Property

        ''' <summary>
        ''' True when no hierarchy on either axis is a measure hierarchy, including when both axes
        ''' are empty. A Nothing collection on either axis makes For Each throw, so callers reading
        ''' this before the axes exist get an exception.
        ''' </summary>
        Public ReadOnly Property MeasureInFilter As Boolean Implements ITableResult.MeasureInFilter
            Get
                Dim mvarQueryStaticReportHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy
                Dim mvarQueryStaticReportHeirarchy2 As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy
                For Each mvarQueryStaticReportHeirarchy In ColumnHeirarchies
                    If mvarQueryStaticReportHeirarchy.IsMeasureHeirarchy Then
                        Return (False)
                    End If
                Next
                For Each mvarQueryStaticReportHeirarchy2 In RowHeirarchies
                    If mvarQueryStaticReportHeirarchy2.IsMeasureHeirarchy Then
                        Return (False)
                    End If
                Next

                Return (True)
            End Get
        End Property
#End Region

#Region "Graph for ViewDetails"
        ''' <summary>
        ''' Created on first read with this result passed in, then the same instance is returned on
        ''' every later read.
        ''' </summary>
        Public ReadOnly Property QueryGraph2DAllMembers As QueryGraph2DAllMembers Implements ITableResult.QueryGraph2DAllMembers
            Get
                If mvarQueryGraph2DAllMembers Is Nothing Then
                    mvarQueryGraph2DAllMembers = New QueryGraph2DAllMembers(Me)
                End If
                Return mvarQueryGraph2DAllMembers
            End Get
        End Property
#End Region

#Region "Display and results mode"
        ''' <summary>
        ''' The getter reports the panel's QueryDisplayMode, while the setter compares against and
        ''' stores mvarDisplayMode, so the two can differ. A set is skipped only when the stored
        ''' field already holds the value.
        ''' </summary>
        Public Overridable Property DisplayMode As DisplayModeEnum Implements ITableResult.DisplayMode
            Get
                Return mvarQueryStaticReportPanel.QueryDisplayMode
            End Get
            Set(ByVal value As DisplayModeEnum)
                ' Skipping an unchanged value avoids re-running the grid preparation for the same
                ' mode.
                If mvarDisplayMode = value Then
                    Exit Property
                End If

                mvarDisplayMode = value
                ' Each of the three modes runs its own preparation. Any other enum value is stored
                ' with no preparation.
                Select Case mvarDisplayMode
                    Case DisplayModeEnum.Simple
                        PrepareSimpleGridInfo()
                    Case DisplayModeEnum.Partial
                        PreparePartialGridInfo()
                    Case DisplayModeEnum.Full
                        PrepareFullGridInfo()
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Stored only; changing it triggers no preparation, unlike DisplayMode.
        ''' </summary>
        Public Overridable Property ResultsMode As GridResultsModeEnum Implements ITableResult.ResultsMode
            Get
                Return mvarResultsMode
            End Get
            Set(value As GridResultsModeEnum)
                mvarResultsMode = value
            End Set
        End Property
#End Region

#Region "Exceptions"
        ''' <summary>
        ''' True as soon as any measure reports an exception definition, checked in collection
        ''' order. False for a Nothing or empty measure collection.
        ''' </summary>
        Public ReadOnly Property IsExceptionDefined As Boolean Implements ITableResult.IsExceptionDefined
            Get
                If QueryMeasures Is Nothing Then
                    Return False
                Else
                    If QueryMeasures.Count <= 0 Then
                        Return False
                    End If
                    Dim ii As Integer
                    For ii = 0 To QueryMeasures.Count - 1
                        If QueryMeasures(ii).IsExceptionDefined Then
                            Return True
                        End If

                    Next
                    Return False
                End If

            End Get
        End Property
#End Region

        ''' <summary>
        ''' The panel supplies the fixed offsets used by AddMembersToDataArray and the mode returned
        ''' by DisplayMode; a Nothing panel makes both of those throw.
        ''' </summary>
        Public ReadOnly Property QueryStaticReportPanel() As QueryStaticReportPanel
            Get
                Return mvarQueryStaticReportPanel
            End Get
        End Property

        Public ReadOnly Property IsKPIdefined() As Boolean Implements ITableResult.IsKPIdefined
            Get
                Return mvarIsKPIdefined
            End Get
        End Property

#Region "Column width"
        ''' <summary>
        ''' Auto-implemented ITableResult widths, 0 until set.
        ''' </summary>
        Public Property TableRowHeaderLength As Integer Implements ITableResult.TableRowHeaderLength
        Public Property TableColumnHeaderLength As Integer Implements ITableResult.TableColumnHeaderLength
#End Region

#Region "Column Freez"
        ''' <summary>
        ''' This flag and NumberOfFrozenColumns are separate stores. The count is kept even while
        ''' the flag is false, and nothing ties it to ColumnCount.
        ''' </summary>
        Public Property DoWeFrozenColumns As Boolean
            Get
                Return bDoWeHaveFrozenColumns
            End Get
            Set(value As Boolean)
                bDoWeHaveFrozenColumns = value
            End Set
        End Property

        ''' <summary>
        ''' Plain flag; nothing in this class reads it.
        ''' </summary>
        Public Property DoNotSortMeasuresMiniGraph As Boolean
            Get
                Return bDoNotSortMeasuresMiniGraph
            End Get
            Set(value As Boolean)
                bDoNotSortMeasuresMiniGraph = value
            End Set
        End Property

        Public Property NumberOfFrozenColumns As Integer
            Get
                Return iNumberOfFrozenColumns
            End Get
            Set(value As Integer)
                iNumberOfFrozenColumns = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Walks every position of DataArray and reads the cell shifted by the panel's fixed row
        ''' and column counts. It then hands that cell the members GetDrillElementsForDisplay
        ''' returns for the unshifted position. Example: with 2 fixed rows and 1 fixed column,
        ''' position (0,0) reads cell (2,1) and asks for the members of (0,0).
        ''' </summary>
        Protected Overridable Sub AddMembersToDataArray()
            ' A Nothing or empty array ends the walk before the panel is touched.
            If DataArray Is Nothing Then Exit Sub
            If DataArray.Length <= 0 Then Exit Sub
            Dim RowC As Integer = mvarQueryStaticReportPanel.FixedRowCount
            Dim ColC As Integer
            Dim objStaticReportCell As QueryStaticReportCell
            Dim mColCount As Integer
            Dim rCount As Integer
            Dim mvarQueryStaticReportMembers As QueryStaticReportMembers

            ' Each cell is handed the row and column members of its place, as the table result
            ' hands its cells theirs; the graph's labels and the tooltips read them.
            ColC = mvarQueryStaticReportPanel.FixedColumnCount
            For rCount = 0 To DataArray.GetLength(0) - 1
                For mColCount = 0 To DataArray.GetLength(1) - 1
                    ' CType passes a Nothing entry through as Nothing, and the check below skips
                    ' it. An entry of another type makes CType throw.
                    objStaticReportCell = CType(DataArray.GetValue(RowC + rCount, ColC + mColCount), QueryStaticReportCell)
                    mvarQueryStaticReportMembers = GetDrillElementsForDisplay(rCount, mColCount)
                    If Not objStaticReportCell Is Nothing Then objStaticReportCell.UpdateCellMembers(mvarQueryStaticReportMembers)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Strips "[Measures]", every dot and every bracket, the same normalisation SetLastMeasure
        ''' uses, so "[Measures].[Sales]" gives "Sales". Being Overridable, a subclass can change
        ''' how captions are derived.
        ''' </summary>
        Protected Overridable Function ExtractMeasureCaption(MyMeasure As String) As String
            'Extract Measure caption from measure name.
            ExtractMeasureCaption = MyMeasure
            ExtractMeasureCaption = Replace(MyMeasure, "[Measures]", "")
            ExtractMeasureCaption = Replace(ExtractMeasureCaption, ".", "")
            ExtractMeasureCaption = Replace(ExtractMeasureCaption, "[", "")
            ExtractMeasureCaption = Replace(ExtractMeasureCaption, "]", "")
        End Function

        ''' <summary>
        ''' Returns the UNAME value from the segment after the first "||||". Only that one segment
        ''' is examined, and only if it starts with "UNAME" in any case. Example:
        ''' "x||||UNAME=[Measures].[Sales]||FMU=#,##0" yields "[Measures].[Sales]". Returns "" when
        ''' there is no second segment, no UNAME field, or on any exception.
        ''' </summary>
        Private Function MjereZaStatickiUniqueName(ByVal MojeMjere As String, ByVal ImeMjere As String) As String
            Dim TempMojeMjereArray() As String
            Dim temp2String() As String
            Dim TempMojeMjere2 As String = ""
            Dim MyFMU As String = ""
            Dim myImeMjere As String = ""

            Try
                TempMojeMjereArray = Split(MojeMjere, "||||")
                If TempMojeMjereArray.Length > 1 Then
                    If TempMojeMjereArray(1).Length > 0 Then
                        ' The prefix test ignores case, but the Replace below removes only the
                        ' exact text "UNAME=". So a field written "uname=..." is returned with its
                        ' prefix still on.
                        If TempMojeMjereArray(1).ToUpper().StartsWith("UNAME") Then
                            temp2String = Split(TempMojeMjereArray(1), "||")
                            If temp2String.Length > 0 Then
                                Dim j As Integer
                                For j = 0 To temp2String.Length - 1
                                    ' The first UNAME field within the segment wins; later ones
                                    ' are ignored.
                                    If temp2String(j).ToUpper().StartsWith("UNAME") Then
                                        myImeMjere = Replace(temp2String(j), "UNAME=", "")
                                        Return (myImeMjere)
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Return (myImeMjere)
            End Try
            Return (myImeMjere)

        End Function

        ''' <summary>
        ''' Splits on five pipes and returns all parts when there are at least two. Input with no
        ''' separator, or an exception, gives Nothing, so callers must check. Example:
        ''' "a|||||b|||||c" gives three strings.
        ''' </summary>
        Private Function MjereZaStatickiInfo_New(ByVal MojeMjere As String) As String()
            Dim TempMojeMjereArray() As String
            Dim TempMojeMjereArray3() As String
            Dim TempMojeMjere2 As String = ""
            Dim MyFMU As String = ""
            Dim myImeMjere As String = ""
            Try
                TempMojeMjereArray = Split(MojeMjere, "|||||")
                If TempMojeMjereArray.Length > 1 Then
                    Return (TempMojeMjereArray)
                End If

            Catch ex As Exception
                Return (Nothing)
            End Try

            Return (Nothing)
        End Function

        ''' <summary>
        ''' Reads the FMU value of one measure from a packed string. Segments after the first "||||"
        ''' each describe a measure, with fields separated by "||". For
        ''' "x||||UNAME=[Measures].[Sales]||FMU=#,##0" and ImeMjere "[Measures].[Sales]" the result
        ''' is "#,##0". Returns "" when nothing matches or on any exception.
        ''' </summary>
        Private Function MjereZaStatickiFMU(ByVal MojeMjere As String, ByVal ImeMjere As String) As String
            Dim TempMojeMjereArray() As String
            Dim temp2String() As String
            Dim TempMojeMjere2 As String = ""
            Dim MyFMU As String = ""
            Dim myImeMjere As String = ""

            Try
                ' Segment 0, before the first "||||", is never searched; every later segment is a
                ' candidate measure.
                TempMojeMjereArray = Split(MojeMjere, "||||")
                If TempMojeMjereArray.Length > 1 Then
                    ' An empty first measure segment ends the search with "", even if later
                    ' segments would match.
                    If TempMojeMjereArray(1).Length > 0 Then
                        For i As Integer = 1 To TempMojeMjereArray.Length - 1
                            MyFMU = TempMojeMjereArray(i)
                            ' A whole "||" field must equal the name, alone or after "UNAME=",
                            ' ignoring case, so "Sales" does not match a segment for "Net Sales".
                            ' The first matching segment in order wins. A segment that matches but
                            ' has no FMU field lets the search go on to the next one. A Nothing
                            ' ImeMjere throws here and ends in the Catch with "".
                            If MjeraImaIme(TempMojeMjereArray(i), ImeMjere) Then

                                temp2String = Split(TempMojeMjereArray(i), "||")
                                If temp2String.Length > 0 Then
                                    For j As Integer = 0 To temp2String.Length - 1
                                        ' Unlike the UNAME test elsewhere, this prefix check is
                                        ' case-sensitive, so only fields starting with "FMU" in
                                        ' capitals count.
                                        If temp2String(j).StartsWith("FMU") Then
                                            ' The first FMU field of the matching segment wins,
                                            ' and its value after "FMU=" is returned as it stands,
                                            ' commas included.
                                            myImeMjere = Replace(temp2String(j), "FMU=", "")
                                            Return (myImeMjere)
                                        End If
                                    Next
                                End If

                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                Return (myImeMjere)
            End Try
            Return (myImeMjere)
        End Function

    End Class

End Namespace
