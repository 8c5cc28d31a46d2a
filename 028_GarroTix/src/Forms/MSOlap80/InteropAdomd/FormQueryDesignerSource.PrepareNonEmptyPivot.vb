' Builds the MDX command for a pivot layout from the designer's column, row, filter and measure
' data sources, then hands it to the query designer, the query editor and optionally the results
' table. Each source yields three collections: query objects for building, a "for save" set passed
' to the query designer, and a "with" set for hidden WITH members. A column ParserDesigner and
' then a row ParserDesigner turn their axes into select and WITH fragments, and filters become
' either a WHERE clause or a FROM subselect. The pieces are joined with "|" as separator and
' passed through CommonRoutines optimizing and formatting. Three separate Try blocks keep a build
' error from stopping execution and caption updates.
Imports GarroTix.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Common
Imports GarroTix.Common.Graphics

Namespace Forms.MSOlap80.InteropAdomd

Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region "Ribbon Bar Add-in's"

#Region "Validate and Execute we actual query "

    ''' <summary>
    ''' Rebuilds the whole query from the current designer state each time it runs: PivotHcolumns,
    ''' PivotHrows and the MdxCommand texts are overwritten, not merged with earlier results. When
    ''' the layout has no column axis, the work goes to OnPrepareNonEmptyNoColumns and this method
    ''' returns at once.
    ''' </summary>
    Private Sub OnPrepareNonEmpty_Pivot()

        ' pcs collects the cube hierarchies found on the column axis and rs those on the row axis;
        ' they are later passed to QueryTableResult as its column and row hierarchies.
        Dim pcs As CPQueryHierarchies = New CPQueryHierarchies()
        Dim rs As CPQueryHierarchies = New CPQueryHierarchies()
        Dim isValidHierarchyTupleColumns As Boolean = False
        Dim isValidHierarchyTupleRows As Boolean = False
        Dim isValidMeasureTupleColumns As Boolean = False
        Dim isValidMeasureTupleRows As Boolean = False


        ' Working collections for the three kinds of parser objects per source: plain ones that
        ' build the select, "_forsave" ones that are passed to the query designer, and "_with"
        ' ones that feed WithFromHidenWithMembers.
        Dim _ParserFilterMember As ParserFilterMember
        Dim _ParserFilterMembers As ParserFilterMembers
        Dim _ParserFunctions As ParserFunctions
        Dim _ParserFunctionsColumn As ParserFunctions
        Dim _ParserMemberProperties As ParserMemberProperties
        Dim _MemberPropertyCount As Integer = 0
        Dim _ColumnParserObjects As ParserObjects, _RowParserObjects As ParserObjects
        Dim _FilterParserObjects As ParserObjects
        Dim _ColumnParserObjects_forsave As ParserObjects, _RowParserObjects_forsave As ParserObjects
        Dim _FilterParserObjects_forsave As ParserObjects
        Dim _MeasuresQueries As ParserObjects, _MeasuresQueries_forsave As ParserObjects
        Dim _ColumnParserObjects_with As ParserObjects, _RowParserObjects_with As ParserObjects
        Dim _FilterParserObjects_with As ParserObjects
        Dim _MeasuresQueries_with As ParserObjects
        Dim _ParserDesigner As ParserDesigner
        Dim _hierarchies_Rmdx As String, _hierarchies_Cmdx As String
        Dim DimensionsInColumnOrRows As New List(Of String)
        Dim DimensionsInColumn As New List(Of String)
        Dim MeasuresInColumnOrRows As New List(Of String)
        Dim MeasuresInColumn As New List(Of String)
        Dim innerquery As String = ""
        Dim q As String = ""
        Dim _qqquery As String = ""
        ' The four WITH fragments are built up separately and merged in a fixed order near the
        ' end: sets into members, members into _with, then filter expressions and hidden members
        ' into xx3.
        Dim _with As String = "", _withmember As String = "", _withset As String = ""
        Dim _mdxfilter As String = ""
        Dim _CPHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Dim _ParserMemberPropertiesWith As ParserMemberProperties
        Dim _ParserHeirarchy As ParserHeirarchy
        ' ilist receives the measure tuples taken from the column axis and ilist1 those from the
        ' row axis; both go to FillQueryMeasures when a mixed table is rebuilt.
        Dim ilist As New Generic.Dictionary(Of String, String)
        Dim ilist1 As New Generic.Dictionary(Of String, String)
        Dim _QueryTableResult As QueryTableResult

        Try

            ' Both lists are cleared first, so if an axis fails to build its headers stay empty
            ' instead of keeping values from the previous run.
            PivotHcolumns.Clear()
            PivotHrows.Clear()

            ' The order matters: the dimension source arranges member properties from the row and
            ' column items first, and the data and measure sources then read its
            ' ParserMemberProperties. The returned count is only used for the tab title below.
            _MemberPropertyCount = mvarMemberPropertyDimensionSource.ArrangeMemberProperties(RowDataSource.DataItems, ColumnDataSource.DataItems)
            mvarMemberPropertyDataSource.PrepareParserObjects(mvarMemberPropertyDimensionSource.ParserMemberProperties)
            mvarMemberPropertyDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)
            mvarMeasureDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)

            ' The tab title shows the member property count in parentheses, e.g. a count of 3
            ' gives the localized tab name, " (3) ", then the localized items word.
            mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES & " (" & _MemberPropertyCount & ") " & My.Resources.CubePlayerLocalization.ELEMENT_ITEMS

            ' Any of these may be Nothing when a source has no items, which is why every later use
            ' is guarded by a null check.
            _ColumnParserObjects = ColumnDataSource.GetParserObjects
            _RowParserObjects = RowDataSource.GetParserObjects
            _FilterParserObjects = FilterDataSource.GetParserObjects
            _MeasuresQueries = MeasureDataSource.GetParserObjects

            _ColumnParserObjects_forsave = ColumnDataSource.GetParserObjects_forSave
            _RowParserObjects_forsave = RowDataSource.GetParserObjects_forSave
            _FilterParserObjects_forsave = FilterDataSource.GetParserObjects_forSave
            _MeasuresQueries_forsave = MeasureDataSource.GetParserObjects_forSave

            _ColumnParserObjects_with = ColumnDataSource.GetParserObjects_With
            _RowParserObjects_with = RowDataSource.GetParserObjects_With
            _FilterParserObjects_with = FilterDataSource.GetParserObjects_With
            _MeasuresQueries_with = MeasureDataSource.GetParserObjects_With

            _ParserFunctions = QueryRowFunctionSelector.ParserFunctions
            _ParserFunctionsColumn = QueryColumnFunctionSelector.ParserFunctions

            ' The measures hierarchy name is pushed into every existing collection before any of
            ' them is parsed.
            If _ColumnParserObjects IsNot Nothing Then _ColumnParserObjects.measureHUName = measuresHUn
            If _RowParserObjects IsNot Nothing Then _RowParserObjects.measureHUName = measuresHUn
            If _FilterParserObjects IsNot Nothing Then _FilterParserObjects.measureHUName = measuresHUn
            If _MeasuresQueries IsNot Nothing Then _MeasuresQueries.measureHUName = measuresHUn

            ' With no column, row or measure objects there is nothing to select, so both editor
            ' texts are blanked; the method still continues, and with no column objects it builds
            ' no new text.
            If _ColumnParserObjects Is Nothing AndAlso _RowParserObjects Is Nothing AndAlso _MeasuresQueries Is Nothing Then
                QueryEditorSource.MdxCommand = ""
                QueryDesigner.MdxCommand = ""
            End If

            ' Both hierarchy strings stay empty when there is no query designer.
            _hierarchies_Rmdx = "" : _hierarchies_Cmdx = ""

            ' The query designer receives the saveable members and both function lists before any
            ' MDX is built.
            If mvarQueryDesigner IsNot Nothing Then

                mvarQueryDesigner.AddRowMembers(_RowParserObjects_forsave)
                mvarQueryDesigner.AddColumnMembers(_ColumnParserObjects_forsave)
                mvarQueryDesigner.AddFilterMembers(_FilterParserObjects_forsave)
                mvarQueryDesigner.AddDataMembers(_MeasuresQueries_forsave)

                mvarQueryDesigner.AddRowFunctions(_ParserFunctions)
                mvarQueryDesigner.AddColumnFunctions(_ParserFunctionsColumn)
                _hierarchies_Rmdx = RowHierarchiesString
                _hierarchies_Cmdx = ColHierarchiesString

                ' Three layouts have no column axis: rows alone, measures alone placed in rows, or
                ' rows plus measures placed in rows. Each is handled by
                ' OnPrepareNonEmptyNoColumns, and Exit Sub skips everything below, including the
                ' execution and caption steps.
                If (_ColumnParserObjects Is Nothing AndAlso _RowParserObjects IsNot Nothing AndAlso _MeasuresQueries Is Nothing) _
                    Or (_ColumnParserObjects Is Nothing AndAlso _RowParserObjects Is Nothing AndAlso _MeasuresQueries IsNot Nothing AndAlso IsMeasureInRow) _
                    Or (_ColumnParserObjects Is Nothing AndAlso _RowParserObjects IsNot Nothing AndAlso _MeasuresQueries IsNot Nothing AndAlso IsMeasureInRow) Then
                    OnPrepareNonEmptyNoColumns()
                    Exit Sub
                End If

                ' Filter inner queries are not given to the designer for Essbase cubes. For every
                ' other server type the second argument tells the designer whether the filter is
                ' off (Not UseFilter).
                If mvarQueryDesigner.Cube.ServerType <> OlapServerType.Essbase_Olap Then
                    mvarQueryDesigner.AddDesignerInnerQueries(FilterDataSource.DesignerInnerQueries, Not FilterDataSource.UseFilter)
                End If

                ' The generate flag is always passed, but the axis hierarchies only when a
                ' dimension function is defined; otherwise Nothing is sent so the designer gets no
                ' stale hierarchies.
                If RowDataSource.IsDimensionFunctionDefined Then
                    mvarQueryDesigner.AddRowCPHeirarchies(RowDataSource.CPHeirarchies, RowDataSource.UseGenerateFunction)
                Else
                    mvarQueryDesigner.AddRowCPHeirarchies(Nothing, RowDataSource.UseGenerateFunction)
                End If

                If ColumnDataSource.IsDimensionFunctionDefined Then
                    mvarQueryDesigner.AddColumnCPHeirarchies(ColumnDataSource.CPHeirarchies, ColumnDataSource.UseGenerateFunction)
                Else
                    mvarQueryDesigner.AddColumnCPHeirarchies(Nothing, ColumnDataSource.UseGenerateFunction)
                End If

            End If

            ' With-expressions are extracted before the designers receive these functions. A
            ' failure is passed to the outer handler, which reports it and stops the build.
            If _ParserFunctions IsNot Nothing AndAlso _ParserFunctions.Count > 0 Then
                ' The row functions work against QueryDesigner.Cube. Every function in both lists
                ' is processed before either ParserDesigner is created.
                Dim a As ParserFunction
                For Each a In _ParserFunctions
                    a.ExtractWithExpression(QueryDesigner.Cube)
                Next
            End If
            If _ParserFunctionsColumn IsNot Nothing AndAlso _ParserFunctionsColumn.Count > 0 Then
                Dim aa As ParserFunction
                For Each aa In _ParserFunctionsColumn
                    aa.ExtractWithExpression(QueryDesigner.Cube)
                Next
            End If

            ' Measures join whichever axis IsMeasureInColumn selects. If that axis had no objects,
            ' a new ParserObjects(True, True) is created for it, so a layout with only measures in
            ' columns still reaches the column branch below.
            If _MeasuresQueries IsNot Nothing AndAlso _MeasuresQueries.Count > 0 Then
                Dim item As ParserObject

                For Each item In _MeasuresQueries
                    If IsMeasureInColumn Then
                        If _ColumnParserObjects Is Nothing Then _ColumnParserObjects = New ParserObjects(True, True)
                        _ColumnParserObjects.Add(item)
                    Else
                        If _RowParserObjects Is Nothing Then _RowParserObjects = New ParserObjects(True, True)
                        _RowParserObjects.Add(item)
                    End If
                Next
            End If
            ' All later assembly, including rows, filters, WITH merging and FROM, is nested inside
            ' this check. If the column axis has no objects, _qqquery stays empty and the later
            ' steps receive an empty command.
            If _ColumnParserObjects IsNot Nothing Then
                If _ColumnParserObjects.Count() > 0 Then
                    ' _ParserFilterMembers is created here and later collects the filter members
                    ' that the filter designer produces.
                    _ParserFilterMembers = New ParserFilterMembers

                    ' Both start as Nothing before GetParserMemberProperties. Afterwards the
                    ' column designer uses _ParserMemberProperties and the row designer uses
                    ' _ParserMemberPropertiesWith.
                    _ParserMemberPropertiesWith = Nothing
                    _ParserMemberProperties = Nothing

                    mvarMemberPropertyDataSource.GetParserMemberProperties(_ParserMemberPropertiesWith, _ParserMemberProperties)
                    ' The column designer gets IsPivotTable as its last argument, whereas the row
                    ' designer below gets the wider bIsMixedTable flag.
                    _ParserDesigner = New ParserDesigner(PivotHcolumns, _ColumnParserObjects, _hierarchies_Rmdx, _hierarchies_Cmdx, IsAllMembers, IsShortNames, Me.IsPivotTable)
                    ' The discard-empty-columns option is what makes the column axis nullable in
                    ' the generated command.
                    _ParserDesigner.IsNullableAxis = IsDiscardEmptyColumn
                    _ParserDesigner.EnableDistinctMembers = IsDistinctMembers
                    _ParserDesigner.OrganizeDimensions = ColumnDataSource.OrganizeDimensions
                    If ColumnDataSource.IsDimensionFunctionDefined Then
                        _ParserDesigner.CPHeirarchies = ColumnDataSource.CPHeirarchies
                    End If
                    _ParserDesigner.UseGenerateFunction = ColumnDataSource.UseGenerateFunction

                    If _ParserMemberProperties IsNot Nothing Then _ParserDesigner.ParserMemberProperties = _ParserMemberProperties
                    If _ParserFunctionsColumn IsNot Nothing Then _ParserDesigner.ParserFunctions = _ParserFunctionsColumn
                    ' When measures sit on columns, every member property flagged IncludeInMeasure
                    ' is turned into a ParserObject and added as an extra column item. Objects
                    ' that fail IsValidObject are dropped. Both the plain and the With property
                    ' lists contribute, and this happens before PrepareMdxCommand runs.
                    If IsMeasureInColumn Then
                        If _ParserMemberProperties.Count > 0 Then
                            For Each item As ParserMemberProperty In _ParserMemberProperties
                                If item.IncludeInMeasure Then
                                    Dim qq As ParserObject = New ParserObject(item)
                                    If qq.IsValidObject Then
                                        _ColumnParserObjects.Add(qq)
                                    End If
                                End If
                            Next
                        End If
                        If _ParserMemberPropertiesWith.Count > 0 Then
                            For Each item As ParserMemberProperty In _ParserMemberPropertiesWith
                                If item.IncludeInMeasure Then
                                    Dim qq As ParserObject = New ParserObject(item)
                                    If qq.IsValidObject Then
                                        _ColumnParserObjects.Add(qq)
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' The fragments are read back only when PrepareMdxCommand succeeds. On failure
                    ' the column select and WITH strings stay empty, but the row axis is still
                    ' built.
                    If _ParserDesigner.PrepareMdxCommand(ParserAxisIndex.Column, "") Then
                        PivotHcolumns = _ParserDesigner.PivotHcolumns
                        _qqquery = _ParserDesigner.SelectClause
                        _with = _ParserDesigner.WithClause
                        _withmember = _ParserDesigner.WithMemberClause
                        _withset = _ParserDesigner.WithSetClause

                        ' The hierarchy and measure tuple lists are captured now, after measures
                        ' and member properties have been added to the collection.
                        DimensionsInColumn = _ColumnParserObjects.HierarchyTuplesList
                        MeasuresInColumn = _ColumnParserObjects.MeasureTupleList
                        ' Each hierarchy the designer used is resolved by unique name against the
                        ' query designer's cube and recorded in pcs.
                        For Each _ParserHeirarchy In _ParserDesigner.ParserHeirarchies
                            _CPHeirarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(_ParserHeirarchy.UniqueName)
                            pcs.Add(_CPHeirarchy)
                        Next

                        isValidHierarchyTupleColumns = _ColumnParserObjects.DoWeHaveTuple
                        ' TupleMeasuresExtract fills ilist from the column measure tuples;
                        ' TupleHierarchiesExtract then works with the column tuples and pcs.
                        isValidMeasureTupleColumns = Me.TupleMeasuresExtract(MeasuresInColumn, ilist)
                        Me.TupleHierarchiesExtract(DimensionsInColumn, pcs)
                    End If

                    ' The row designer treats the table as mixed when it is a pivot table or when
                    ' IsMixedTable(False) is true.
                    Dim bIsMixedTable As Boolean = IsPivotTable Or IsMixedTable(False)
                    If _RowParserObjects IsNot Nothing Then
                        If _RowParserObjects.Count > 0 Then
                            _ParserDesigner = New ParserDesigner(PivotHrows, _RowParserObjects, _hierarchies_Rmdx, _hierarchies_Cmdx, IsAllMembers, IsShortNames, bIsMixedTable)
                            _ParserDesigner.IsNullableAxis = IsDiscardEmptyRows
                            _ParserDesigner.EnableDistinctMembers = IsDistinctMembers
                            _ParserDesigner.OrganizeDimensions = RowDataSource.OrganizeDimensions
                            If RowDataSource.IsDimensionFunctionDefined Then
                                _ParserDesigner.CPHeirarchies = RowDataSource.CPHeirarchies
                            End If
                            _ParserDesigner.UseGenerateFunction = RowDataSource.UseGenerateFunction

                            ' Unlike the column axis, the row designer receives the With variant
                            ' of the member properties.
                            If _ParserMemberPropertiesWith IsNot Nothing Then _ParserDesigner.ParserMemberProperties = _ParserMemberPropertiesWith
                            If _ParserFunctions IsNot Nothing Then _ParserDesigner.ParserFunctions = _ParserFunctions
                            ' The row mirror of the column step: flagged, valid member properties
                            ' become extra row items when measures sit on rows.
                            If IsMeasureInRow Then
                                If _ParserMemberProperties.Count > 0 Then
                                    For Each item As ParserMemberProperty In _ParserMemberProperties
                                        If item.IncludeInMeasure Then
                                            Dim qq As ParserObject = New ParserObject(item)
                                            If qq.IsValidObject Then
                                                _RowParserObjects.Add(qq)
                                            End If
                                        End If
                                    Next
                                End If
                                If _ParserMemberPropertiesWith.Count > 0 Then
                                    For Each item As ParserMemberProperty In _ParserMemberPropertiesWith
                                        If item.IncludeInMeasure Then
                                            Dim qq As ParserObject = New ParserObject(item)
                                            If qq.IsValidObject Then
                                                _RowParserObjects.Add(qq)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                            Dim qp2 As Boolean = False
                            Dim q2 As String = ""
                            If _ParserDesigner.PrepareMdxCommand(ParserAxisIndex.Row, q2) Then
                                PivotHrows = _ParserDesigner.PivotHrows
                                ' The row select is appended straight after the column select with
                                ' no separator, so the column axis text always comes first.
                                _qqquery = _qqquery & _ParserDesigner.SelectClause
                                ' When the column WITH clause is empty, the row clause is used as
                                ' is; otherwise the two are joined with "|". For example "A" and
                                ' "B" give "A|B", and "A" with an empty row clause gives "A|".
                                If _with.Equals(String.Empty) Then
                                    _with = _ParserDesigner.WithClause
                                Else
                                    _with = _with & "|" & _ParserDesigner.WithClause
                                End If
                                ' Member and set clauses get a trailing "|" each time a part is
                                ' added. Column "M1" then row "M2" becomes "M1|M2|"; only row "M2"
                                ' becomes "M2|".
                                If _ParserDesigner.WithMemberClause <> "" Then
                                    If Not _withmember = "" Then
                                        _withmember = _withmember & "|" & _ParserDesigner.WithMemberClause & "|"
                                    Else
                                        _withmember = _ParserDesigner.WithMemberClause & "|"
                                    End If
                                End If
                                If _ParserDesigner.WithSetClause <> "" Then
                                    If Not _withset = "" Then
                                        _withset = _withset & "|" & _ParserDesigner.WithSetClause & "|"
                                    Else
                                        _withset = _ParserDesigner.WithSetClause & "|"
                                    End If
                                End If

                                ' Despite their names, these two lists hold the row axis tuples;
                                ' they feed ilist1 and rs in the same way the column lists feed
                                ' ilist and pcs.
                                DimensionsInColumnOrRows = _RowParserObjects.HierarchyTuplesList
                                MeasuresInColumnOrRows = _RowParserObjects.MeasureTupleList
                                For Each _ParserHeirarchy In _ParserDesigner.ParserHeirarchies
                                    _CPHeirarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(_ParserHeirarchy.UniqueName)
                                    rs.Add(_CPHeirarchy)
                                Next

                                isValidHierarchyTupleRows = _RowParserObjects.DoWeHaveTuple
                                isValidMeasureTupleRows = Me.TupleMeasuresExtract(MeasuresInColumnOrRows, ilist1)
                                Me.TupleHierarchiesExtract(DimensionsInColumnOrRows, rs)
                            End If
                        End If
                    End If
                    ' Filters go one of two ways. With UseFilter on and filter objects present,
                    ' they become a WHERE clause (innerquery) plus WITH members. The subselect
                    ' text from FilterDataSource.InnerClause is taken when UseFilter is off.
                    If _FilterParserObjects IsNot Nothing AndAlso _FilterParserObjects.Count > 0 Then
                        If FilterDataSource.UseFilter Then
                            ' This designer is built only for the WHERE clause and filter WITH
                            ' members. Its measures name and pivot flag are set before WhereClause
                            ' is called.
                            _ParserDesigner = New ParserDesigner(IsAllMembers, True)
                            _ParserDesigner.measuresHUN = measuresHUn
                            _ParserDesigner.IsPivotTable = Me.IsPivotTable
                            innerquery = _ParserDesigner.WhereClause(_FilterParserObjects, True)
                            ' Filter members produced while building the WHERE clause are copied
                            ' into the shared _ParserFilterMembers, which then becomes a single
                            ' WITH command in _mdxfilter.
                            If _ParserDesigner.ParserFilterMembers IsNot Nothing AndAlso _ParserDesigner.ParserFilterMembers.Count > 0 Then
                                For Each _ParserFilterMember In _ParserDesigner.ParserFilterMembers
                                    _ParserFilterMembers.Add(_ParserFilterMember)
                                Next
                            End If
                            If _ParserFilterMembers IsNot Nothing AndAlso _ParserFilterMembers.Count > 0 Then
                                _mdxfilter = _ParserDesigner.GetFilterWithCommand(_ParserFilterMembers)
                            End If

                            ' Each filter object can add its own WITH text to _mdxfilter. Every
                            ' addition follows the same rule: the first one becomes "X|", and each
                            ' later one adds "|Y|", so X then Y gives "X||Y|".
                            For Each d4 As ParserObject In _FilterParserObjects
                                If d4.ServerObject IsNot Nothing Then
                                    Dim cpSelectCase As Boolean = True
                                    ' Select Case True runs the first Case whose expression is
                                    ' True. GetType Is compares exact types, so an object of a
                                    ' derived type matches none of these cases and adds nothing.
                                    Select Case cpSelectCase
                                        Case d4.ServerObject.GetType Is GetType(RangeMember)
                                            ' For range members on 2005-and-up servers,
                                            ' expressions are added only when the default action
                                            ' is the parallel period expression. On older servers
                                            ' both the member expression and, if parallel periods
                                            ' exist, PPWithMemberExpression1 are always
                                            ' considered.
                                            If ServerType2005AndUp Then
                                                If CType(d4.ServerObject, RangeMember).DefaultAction = CPParallelPeriod.CPOption.Parallel_Period_Expression Then
                                                    If Not CType(d4.ServerObject, RangeMember).WithMemberExpression = String.Empty Then
                                                        If _mdxfilter <> "" Then
                                                            _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, RangeMember).WithMemberExpression & "|"
                                                        Else
                                                            _mdxfilter = CType(d4.ServerObject, RangeMember).WithMemberExpression & "|"
                                                        End If

                                                    End If
                                                    If CType(d4.ServerObject, RangeMember).CPParallelPeriods.Count > 0 Then
                                                        If _mdxfilter <> "" Then
                                                            _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, RangeMember).PPWithMemberExpression1 & "|"
                                                        Else
                                                            _mdxfilter = CType(d4.ServerObject, RangeMember).PPWithMemberExpression1 & "|"
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                If Not CType(d4.ServerObject, RangeMember).WithMemberExpression = String.Empty Then
                                                    If _mdxfilter <> "" Then
                                                        _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, RangeMember).WithMemberExpression & "|"
                                                    Else
                                                        _mdxfilter = CType(d4.ServerObject, RangeMember).WithMemberExpression & "|"
                                                    End If

                                                End If
                                                If CType(d4.ServerObject, RangeMember).CPParallelPeriods.Count > 0 Then
                                                    If _mdxfilter <> "" Then
                                                        _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, RangeMember).PPWithMemberExpression1 & "|"
                                                    Else
                                                        _mdxfilter = CType(d4.ServerObject, RangeMember).PPWithMemberExpression1 & "|"
                                                    End If
                                                End If
                                            End If
                                            Exit Select
                                        Case d4.ServerObject.GetType Is GetType(TimeMember)
                                            ' Time members follow the same server rule, but add
                                            ' their period-to-date expression and the
                                            ' WithMemberExpression read through the BaseObject
                                            ' cast.
                                            If ServerType2005AndUp Then
                                                If CType(d4.ServerObject, TimeMember).DefaultAction = CPParallelPeriod.CPOption.Parallel_Period_Expression Then
                                                    If Not CType(d4.ServerObject, TimeMember).PTDWithMemberExpression = String.Empty Then
                                                        If _mdxfilter <> "" Then
                                                            _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, TimeMember).PTDWithMemberExpression & "|"
                                                        Else
                                                            _mdxfilter = CType(d4.ServerObject, TimeMember).PTDWithMemberExpression & "|"
                                                        End If
                                                    End If
                                                    If Not CType(d4.ServerObject, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).WithMemberExpression = String.Empty Then
                                                        If _mdxfilter <> "" Then
                                                            _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).WithMemberExpression & "|"
                                                        Else
                                                            _mdxfilter = CType(d4.ServerObject, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).WithMemberExpression & "|"
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                If Not CType(d4.ServerObject, TimeMember).PTDWithMemberExpression = String.Empty Then
                                                    If _mdxfilter <> "" Then
                                                        _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, TimeMember).PTDWithMemberExpression & "|"
                                                    Else
                                                        _mdxfilter = CType(d4.ServerObject, TimeMember).PTDWithMemberExpression & "|"
                                                    End If
                                                End If
                                                If Not CType(d4.ServerObject, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).WithMemberExpression = String.Empty Then
                                                    If _mdxfilter <> "" Then
                                                        _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).WithMemberExpression & "|"
                                                    Else
                                                        _mdxfilter = CType(d4.ServerObject, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).WithMemberExpression & "|"
                                                    End If
                                                End If
                                            End If
                                            Exit Select
                                        ' Calculated members, local sets, local members and named
                                        ' sets each add one expression. Local sets use
                                        ' WithFilterExpression and named sets use
                                        ' WithSetExpression.
                                        Case d4.ServerObject.GetType Is GetType(CPMember)
                                            If Not CType(d4.ServerObject, CPMember).WithMemberExpression = String.Empty Then
                                                If _mdxfilter <> "" Then
                                                    _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, CPMember).WithMemberExpression & "|"
                                                Else
                                                    _mdxfilter = CType(d4.ServerObject, CPMember).WithMemberExpression & "|"
                                                End If
                                            End If
                                            Exit Select
                                        Case d4.ServerObject.GetType Is GetType(LocalCalculatedSet)
                                            If Not CType(d4.ServerObject, LocalCalculatedSet).WithFilterExpression = String.Empty Then
                                                If _mdxfilter <> "" Then
                                                    _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                                Else
                                                    _mdxfilter = CType(d4.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                                End If
                                            End If
                                            Exit Select
                                        Case d4.ServerObject.GetType Is GetType(LocalCalculatedMember)
                                            If Not CType(d4.ServerObject, LocalCalculatedMember).WithMemberExpression = String.Empty Then
                                                If _mdxfilter <> "" Then
                                                    _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                                Else
                                                    _mdxfilter = CType(d4.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                                End If
                                            End If
                                            Exit Select
                                        Case d4.ServerObject.GetType Is GetType(NamedSet)
                                            If Not CType(d4.ServerObject, NamedSet).WithSetExpression = String.Empty Then
                                                If _mdxfilter <> "" Then
                                                    _mdxfilter = _mdxfilter & "|" & CType(d4.ServerObject, NamedSet).WithSetExpression & "|"
                                                Else
                                                    _mdxfilter = CType(d4.ServerObject, NamedSet).WithSetExpression & "|"
                                                End If
                                            End If
                                            Exit Select
                                    End Select
                                End If
                            Next
                        Else
                            ' With the filter turned off, the filter source's inner clause is used
                            ' as a FROM subselect instead of a WHERE clause.
                            q = FilterDataSource.InnerClause
                        End If
                    Else
                        ' Even with no filter objects, a turned-off filter still supplies its
                        ' inner clause, so subselect text from the filter source can apply without
                        ' visible filter items.
                        If Not FilterDataSource.UseFilter Then q = FilterDataSource.InnerClause
                    End If

                    ' Sets are folded into the member string and members into _with. For example
                    ' _withmember "M|" and _withset "S|" give "M||S||", and then _with "A" becomes
                    ' "A|M||S|||". The repeated separators are left for OptimizeMdxCommand.
                    If Not _withset.Equals(String.Empty) Then
                        If Not _withmember.Equals(String.Empty) Then
                            _withmember += "|"
                        End If
                        _withmember += _withset + "|"
                    End If

                    If Not _withmember.Equals(String.Empty) Then
                        If Not _with.Equals(String.Empty) Then
                            _with += "|"
                        End If
                        _with += _withmember + "|"
                    End If


                    ' xx3 is the full WITH block text: _with first, then the filter expressions,
                    ' each part followed by "|". It stays empty when both are empty.
                    Dim xx3 As String = ""
                    If Not _with.Equals(String.Empty) Then
                        If _mdxfilter <> "" Then
                            xx3 = _with & "|" & _mdxfilter & "|"
                        Else
                            xx3 = _with & "|"
                        End If
                    Else
                        If _mdxfilter <> "" Then
                            xx3 = _mdxfilter & "|"
                        End If
                    End If

                    ' Hidden WITH members from all four "_with" collections are concatenated
                    ' without separators, in column, row, filter, measure order, and added after
                    ' any existing WITH text.
                    Dim _WithMemberWith As String = ""

                    _WithMemberWith &= WithFromHidenWithMembers(_ColumnParserObjects_with)
                    _WithMemberWith &= WithFromHidenWithMembers(_RowParserObjects_with)
                    _WithMemberWith &= WithFromHidenWithMembers(_FilterParserObjects_with)
                    _WithMemberWith &= WithFromHidenWithMembers(_MeasuresQueries_with)
                    If _WithMemberWith <> "" Then
                        If Not String.IsNullOrEmpty(xx3) Then
                            xx3 &= "|" & _WithMemberWith
                        Else
                            xx3 = _WithMemberWith
                        End If
                    End If

                    ' Optimization and GetWithMdx run only on a non-empty block, so a query with
                    ' no WITH parts gets no WITH prefix.
                    If xx3 <> "" Then
                        xx3 = CommonRoutines.OptimizeMdxCommand(xx3)
                        xx3 = GetWithMdx(xx3)
                    End If

                    ' The WITH block goes in front of the combined column and row select text.
                    If xx3 <> "" Then
                        _qqquery = xx3 & "|" & _qqquery
                    End If
                    ' q and innerquery never both have content: q is set only when the filter is
                    ' off, and innerquery only when it is on. So the query gets either a
                    ' parenthesised subselect after FROM or a FROM cube clause followed by the
                    ' WHERE text.
                    If q <> "" Then
                        q = "FROM " + "|" + "(" + "|" + q + "|" + ")"
                        _qqquery = _qqquery + "|" + q 's djelovi iz filtera koji su prebaceni u from
                    Else
                        ' _ParserDesigner here is the last one created: the filter designer if it
                        ' was built, otherwise the row designer, otherwise the column designer.
                        ' Any of them supplies the FROM clause for the selected cube's name.
                        _qqquery = _qqquery + "|" + _ParserDesigner.FromClause(Me.SelectedCube.Name)
                        If innerquery <> "" Then
                            _qqquery = _qqquery + "|" + innerquery
                        End If
                    End If
                    _qqquery = CommonRoutines.OptimizeMdxCommand(_qqquery)

                End If
            End If

        Catch ex As Exception
            ' A build error is reported, and execution continues into the next block with whatever
            ' _qqquery holds at that point, which may be empty or partly built.
            MessageBox.Show("NECJ - 1" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            If mvarQueryDesigner IsNot Nothing Then
                ' The query designer keeps the unformatted command with cell properties added. The
                ' editor text set here is replaced a few lines below by the formatted version.
                _qqquery = Me.Prepare_CELL_PROPERTIES(_qqquery)
                mvarQueryDesigner.MdxCommand = _qqquery
                QueryEditorSource.MdxCommand = _qqquery
            End If

            ' Formatting runs even without a query designer, so the editor always shows the
            ' formatted text of whatever was built.
            _qqquery = CommonRoutines.FormatMdxSyntax(_qqquery)
            QueryEditorSource.MdxCommand = _qqquery

            ' For mixed tables the stored table operations are unpacked from their packed form.
            ' Extra rows and columns are calculated only when a results source exists, the command
            ' is not empty, and at least one operation is stored.
            If IsMixedTable Then
                mvarQueryDesigner.TableOperationsList = CubePlayerResultsTableSource.TableOperationsList_UnPack(mvarQueryDesigner.TableOperationsListPacked)
                If CubePlayerResultsTableSource IsNot Nothing AndAlso _qqquery <> "" AndAlso mvarQueryDesigner.TableOperationsList.Count > 0 Then
                    Dim r_TableOperationsList_custom As String = ""
                    If CubePlayerResultsTableSource.QueryTableResult IsNot Nothing AndAlso Me.IsAutoExecution AndAlso 1 <> 1 Then
                        Dim QueryState2 As String = ""
                        QueryTableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
                        _QueryTableResult = New QueryTableResult(SelectedCube, _qqquery, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                        _QueryTableResult.DisplayMode = mvarQueryDesigner.QueryDisplayMode
                        _QueryTableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
                        For Each item As QueryMeasure In QueryTableResult.QueryMeasures
                            If Not item.MeasureCaption.Contains(CubePlayerResultsTableSource.SUMA_STRING) Or Not item.MeasureCaption.Contains(CubePlayerResultsTableSource.AVG_STRING) Then
                                _QueryTableResult.QueryMeasures.Add(item)
                            End If
                        Next
                        r_TableOperationsList_custom = CubePlayerResultsTableSource.AdditionalRowsAndColumnsCalculation(Me, Nothing, _QueryTableResult, _qqquery)
                    Else
                        ' Both branches build a fresh QueryTableResult from the new command with
                        ' rs as row and pcs as column hierarchies, clear its measures, and refill
                        ' them from ilist and ilist1. The first branch also pushes the operations
                        ' list into the existing result.
                        If CubePlayerResultsTableSource.QueryTableResult IsNot Nothing Then
                            Dim QueryState As String = ""
                            QueryTableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
                            _QueryTableResult = New QueryTableResult(SelectedCube, _qqquery, rs, pcs, False)
                            _QueryTableResult.DisplayMode = mvarQueryDesigner.QueryDisplayMode
                            _QueryTableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
                            _QueryTableResult.QueryMeasures.Clear()
                            Me.FillQueryMeasures(_QueryTableResult, ilist, ilist1, _qqquery)
                            ' AdditionalRowsAndColumnsCalculation may return a replacement command
                            ' that includes the extra rows and columns; an empty result keeps the
                            ' base command.
                            r_TableOperationsList_custom = CubePlayerResultsTableSource.AdditionalRowsAndColumnsCalculation(Me, Nothing, _QueryTableResult, _qqquery)
                        Else
                            _QueryTableResult = New QueryTableResult(SelectedCube, _qqquery, rs, pcs, False)
                            _QueryTableResult.DisplayMode = mvarQueryDesigner.QueryDisplayMode
                            _QueryTableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
                            _QueryTableResult.QueryMeasures.Clear()
                            Me.FillQueryMeasures(_QueryTableResult, ilist, ilist1, _qqquery)
                            r_TableOperationsList_custom = CubePlayerResultsTableSource.AdditionalRowsAndColumnsCalculation(Me, Nothing, _QueryTableResult, _qqquery)
                        End If
                    End If
                    ' The table style stores the base command before any replacement below, so
                    ' TableOperationsBaseMDX always holds the query without the extra rows and
                    ' columns.
                    If CubePlayerResultsTableSource.IQueryTableStyle IsNot Nothing Then
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("TableOperationsList", mvarQueryDesigner.TableOperationsList)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("TableOperationsBaseMDX", _qqquery)
                    End If
                    If Not String.IsNullOrEmpty(r_TableOperationsList_custom) Then _qqquery = r_TableOperationsList_custom
                    mvarQueryDesigner.MdxCommand = _qqquery
                End If
            End If

            ' The query runs only when auto execution is on and the results source reports it is
            ' not busy, and the pivot headers are passed to it before executing. Otherwise only
            ' the menus are adjusted to the new state.
            If Me.IsAutoExecution AndAlso CubePlayerResultsTableSource.IsQuery2000Busy = False Then
                CubePlayerResultsTableSource.SetTableModFromDesigner(PivotHrows, PivotHcolumns, Me.IsPivotTable, Me.IsMixedTable)
                CubePlayerResultsTableSource.ExecuteQuery(mvarQueryDesigner)
            Else
                OnGeneralPropertyChanged(GeneralPropertyEnum.AdjustMenus, "", Nothing, Nothing)
            End If

            If RecordChanges = True Then
                Me.OnRecordChanges()
            End If


        Catch ex As Exception
            MessageBox.Show("NECJ - 2 " & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            ' Measure captions are set in their own block, so they are refreshed even when
            ' building or executing failed, and a caption error cannot undo the command already
            ' stored.
            Me.PostaviCaptionZaMjere()
        Catch ex As Exception
            MessageBox.Show("NECJ - 3 - Caption Mjere" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

#End Region

End Class

End Namespace
