' Builds the MDX command for the query designer when a column axis exists, from parser objects
' drawn from the row, column, filter and measure data sources. It first arranges member properties
' and loads saved members, functions and hierarchies into the designer, then hands off to
' OnPrepareNonEmptyNoColumns when only rows, or rows and measures placed in rows, are present.
' Otherwise measures are merged into one axis and a ParserDesigner runs per axis; the WITH members
' and sets, filter WITH expressions, hidden WITH members, SELECT text and a FROM/WHERE or
' subselect are joined with "|" separators and optimized. The result goes to the editor and
' designer, may be replaced by table-operation MDX, is formatted, and is then executed or followed
' by a menu refresh.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports CommonRoutinesQueryContext = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

    ''' <summary>
    ''' Returns nothing and works only through side effects: it reads the four data sources and the
    ''' function selectors, and writes MdxCommand on QueryEditorSource and the designer, plus the
    ''' designer's table operation state.
    ''' </summary>
    Protected Overridable Sub OnPrepareNonEmptyCrossJoin()
        ' Variables suffixed _Row are filled from the column pass below, and the unsuffixed tuple
        ' lists and dictionary from the row pass; FillQueryMeasures later receives both
        ' dictionaries in that order.
        Dim mdxCommand As String = ""
        Dim cPHeirarchies_Row As New CPQueryHierarchies
        Dim cPHeirarchies_Column As New CPQueryHierarchies
        Dim hierarchyTupleList As New List(Of String)
        Dim measureTupleList As New List(Of String)
        Dim hierarchyTupleList_Row As New List(Of String)
        Dim measureTupleList_Row As New List(Of String)
        Dim measureTupleDictionary_Row As New Dictionary(Of String, String)
        Dim measureTupleDictionary As New Dictionary(Of String, String)
        ' Holds the growing command: column SELECT text first, row SELECT text appended, WITH text
        ' prefixed and the FROM part appended at the end.
        Dim fromHidenWithMembers As String = ""
        Dim columns As Integer = 0
        Dim strWithClause As String = ""
        Dim strWithMemberClause As String = ""
        Dim strWithSetClause As String = ""
        Dim strInnerWhere As String = ""
        Dim strFilter As String = ""
        Dim strInnerClause As String = ""
        Dim tuplesExtracted As Boolean = False
        Dim tuplesExtracted_Row As Boolean = False
        Dim measuresTupleInRow As Boolean = False
        Dim measuresTupleInColumn As Boolean = False

        ' The returned count is used only for the tab title. The dimension source arranges first
        ' because the next three calls consume its ParserMemberProperties, and the data source
        ' must prepare parser objects before arranging them.
        columns = Me.mvarMemberPropertyDimensionSource.ArrangeMemberProperties(Me.RowDataSource.DataItems, Me.ColumnDataSource.DataItems)
        Me.mvarMemberPropertyDataSource.PrepareParserObjects(Me.mvarMemberPropertyDimensionSource.ParserMemberProperties)
        Me.mvarMemberPropertyDataSource.ArrangeMemberProperties(Me.mvarMemberPropertyDimensionSource.ParserMemberProperties)
        Me.mvarMeasureDataSource.ArrangeMemberProperties(Me.mvarMemberPropertyDimensionSource.ParserMemberProperties)
        ' With columns = 3 the title becomes the localized tab text, then " (3) ", then the
        ' localized items text.
        Me.mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES & " (" & CStr(columns) & ") " & My.Resources.CubePlayerLocalization.ELEMENT_ITEMS

        ' Each data source yields three sets: the plain set builds the MDX, the _forSave set goes
        ' to the designer for persistence, and the _With set supplies hidden WITH members joined
        ' at the end. Any of them may be Nothing.
        Dim cubeColumnParserObjects As ParserObjects = Me.ColumnDataSource.GetParserObjects()
        Dim cubeRowParserObjects As ParserObjects = Me.RowDataSource.GetParserObjects()
        Dim cubeFilterParserObjects As ParserObjects = Me.FilterDataSource.GetParserObjects()
        Dim cubeMeasureParserObjects As ParserObjects = Me.MeasureDataSource.GetParserObjects()
        Dim cubeColumnParserObjects_forSave As ParserObjects = Me.ColumnDataSource.GetParserObjects_forSave()
        Dim cubeRowParserObjects_forSave As ParserObjects = Me.RowDataSource.GetParserObjects_forSave()
        Dim cubeFilterParserObjects_forSave As ParserObjects = Me.FilterDataSource.GetParserObjects_forSave()
        Dim cubeMeasureParserObjects_forSave As ParserObjects = Me.MeasureDataSource.GetParserObjects_forSave()
        Dim cubeColumnParserObjects_With As ParserObjects = Me.ColumnDataSource.GetParserObjects_With()
        Dim cubeRowParserObjects_With As ParserObjects = Me.RowDataSource.GetParserObjects_With()
        Dim cubeFilterParserObjects_With As ParserObjects = Me.FilterDataSource.GetParserObjects_With()
        Dim cubeMeasureParserObjects_With As ParserObjects = Me.MeasureDataSource.GetParserObjects_With()
        ' Either ParserFunctions collection may be Nothing; every later use checks for that first.
        Dim rowParserFunctions As ParserFunctions = Me.QueryRowFunctionSelector.ParserFunctions
        Dim colParserFunctions As ParserFunctions = Me.QueryColumnFunctionSelector.ParserFunctions

        ' The measures hierarchy unique name is stamped on each non-null set before any parsing;
        ' the filter-only designer created further down receives the same value through
        ' measuresHUN.
        If Not cubeColumnParserObjects Is Nothing Then cubeColumnParserObjects.measureHUName = Me.measuresHUn
        If Not cubeRowParserObjects Is Nothing Then cubeRowParserObjects.measureHUName = Me.measuresHUn
        If Not cubeFilterParserObjects Is Nothing Then cubeFilterParserObjects.measureHUName = Me.measuresHUn
        If Not cubeMeasureParserObjects Is Nothing Then cubeMeasureParserObjects.measureHUName = Me.measuresHUn

        Dim rowHierarchiesString As String = ""
        Dim colHierarchiesString As String = ""

        ' With no column, row or measure objects both commands are cleared, but the method goes
        ' on; the column block below is then skipped and the final command stays empty.
        If cubeColumnParserObjects Is Nothing AndAlso cubeRowParserObjects Is Nothing AndAlso cubeMeasureParserObjects Is Nothing Then
            Me.QueryEditorSource.MdxCommand = ""
            Me.QueryDesigner.MdxCommand = ""
        End If

        ' The designer receives the saved objects, functions and hierarchy settings before any MDX
        ' is built, so it holds the current layout even when no command is produced.
        If Not Me.mvarQueryDesigner Is Nothing Then
            Me.mvarQueryDesigner.AddRowMembers(cubeRowParserObjects_forSave)
            Me.mvarQueryDesigner.AddColumnMembers(cubeColumnParserObjects_forSave)
            Me.mvarQueryDesigner.AddFilterMembers(cubeFilterParserObjects_forSave)
            Me.mvarQueryDesigner.AddDataMembers(cubeMeasureParserObjects_forSave)
            Me.mvarQueryDesigner.AddRowFunctions(rowParserFunctions)
            Me.mvarQueryDesigner.AddColumnFunctions(colParserFunctions)

            ' These strings stay empty when there is no designer and are passed empty to every
            ' ParserDesigner.
            rowHierarchiesString = Me.RowHierarchiesString
            colHierarchiesString = Me.ColHierarchiesString

            ' Three layouts without columns go to the no-columns builder: rows alone, measures
            ' alone placed in rows, and rows plus measures placed in rows. For example rows
            ' {Product} with measures {Sales} and IsMeasureInRow set returns here; the same rows
            ' and measures with measures not in rows continue, and the measures become the column
            ' axis below.
            If (cubeColumnParserObjects Is Nothing AndAlso Not cubeRowParserObjects Is Nothing AndAlso cubeMeasureParserObjects Is Nothing) Or _
               (cubeColumnParserObjects Is Nothing AndAlso cubeRowParserObjects Is Nothing AndAlso Not cubeMeasureParserObjects Is Nothing AndAlso Me.IsMeasureInRow) Or _
               (cubeColumnParserObjects Is Nothing AndAlso Not cubeRowParserObjects Is Nothing AndAlso Not cubeMeasureParserObjects Is Nothing AndAlso Me.IsMeasureInRow) Then
                Me.OnPrepareNonEmptyNoColumns()
                Return
            End If

            ' Inner queries from the filter source are passed for every server type except
            ' AdomdNet; the second argument is True when UseFilter is off.
            If Me.mvarQueryDesigner.Cube.ServerType <> OlapServerType.AdomdNet Then
                Me.mvarQueryDesigner.AddDesignerInnerQueries(Me.FilterDataSource.DesignerInnerQueries, Not Me.FilterDataSource.UseFilter)
            End If

            ' When no dimension function is defined, Nothing replaces the source's CPHeirarchies,
            ' while the UseGenerateFunction flag is passed through in both cases; the column side
            ' follows the same rule.
            If Me.RowDataSource.IsDimensionFunctionDefined Then
                Me.mvarQueryDesigner.AddRowCPHeirarchies(Me.RowDataSource.CPHeirarchies, Me.RowDataSource.UseGenerateFunction)
            Else
                Me.mvarQueryDesigner.AddRowCPHeirarchies(Nothing, Me.RowDataSource.UseGenerateFunction)
            End If

            If Me.ColumnDataSource.IsDimensionFunctionDefined Then
                Me.mvarQueryDesigner.AddColumnCPHeirarchies(Me.ColumnDataSource.CPHeirarchies, Me.ColumnDataSource.UseGenerateFunction)
            Else
                Me.mvarQueryDesigner.AddColumnCPHeirarchies(Nothing, Me.ColumnDataSource.UseGenerateFunction)
            End If
        End If

        ' Any exception from ExtractWithExpression is swallowed. A failure for one function does
        ' not stop the remaining row or column functions.
        Try
            ' ExtractWithExpression runs against the designer's cube for each function before the
            ' collections are assigned to the axis designers further down.
            If Not rowParserFunctions Is Nothing AndAlso rowParserFunctions.Count > 0 Then
                For Each rowParserFunction As ParserFunction In rowParserFunctions
                    Try
                        rowParserFunction.ExtractWithExpression(Me.QueryDesigner.Cube)
                    Catch exRow As Exception
                    End Try
                Next
            End If
            If Not colParserFunctions Is Nothing AndAlso colParserFunctions.Count > 0 Then
                For Each colParserFunction As ParserFunction In colParserFunctions
                    Try
                        colParserFunction.ExtractWithExpression(Me.QueryDesigner.Cube)
                    Catch exCol As Exception
                    End Try
                Next
            End If
        Catch ex As Exception
        End Try

        ' Every measure joins the column set when IsMeasureInColumn is set and the row set
        ' otherwise, and a missing set is created first. Example: columns Nothing, rows {Product},
        ' measures {Sales, Cost} in columns gives columns {Sales, Cost}, so the column block below
        ' runs.
        If Not cubeMeasureParserObjects Is Nothing Then
            If cubeMeasureParserObjects.Count > 0 Then
                For Each measure As ParserObject In cubeMeasureParserObjects
                    If Me.IsMeasureInColumn Then
                        If cubeColumnParserObjects Is Nothing Then cubeColumnParserObjects = New ParserObjects(True, True)
                        cubeColumnParserObjects.Add(measure)
                    Else
                        If cubeRowParserObjects Is Nothing Then cubeRowParserObjects = New ParserObjects(True, True)
                        cubeRowParserObjects.Add(measure)
                    End If
                Next
            End If
        End If

        ' The whole MDX build lives inside this block; with no column objects fromHidenWithMembers
        ' stays empty and so does the command.
        If Not cubeColumnParserObjects Is Nothing Then
            If cubeColumnParserObjects.Count > 0 Then

                ' Collects the filter members that WhereClause reports, so GetFilterWithCommand
                ' can turn them into WITH text.
                Dim cubeFilterMembers As ParserFilterMembers = New ParserFilterMembers
                Dim cubeParserMemberProperties_forDesigner As ParserMemberProperties = Nothing
                Dim cubeFilterParserFilterFunctionsParserMemberProperties As ParserMemberProperties = Nothing
                ' Both ByRef arguments start as Nothing and are filled by the call: one set for
                ' the row designer and one set of filter-function member properties for the column
                ' designer.
                Me.mvarMemberPropertyDataSource.GetParserMemberProperties(cubeParserMemberProperties_forDesigner, cubeFilterParserFilterFunctionsParserMemberProperties)

                ' The column axis is built first; its SELECT text and WITH parts seed the values
                ' that the row pass appends to.
                Dim mdxDesigner As ParserDesigner = _
                    New ParserDesigner(cubeColumnParserObjects, rowHierarchiesString, colHierarchiesString, Me.IsAllMembers, Me.IsShortNames, False)
                mdxDesigner.IsNullableAxis = Me.IsDiscardEmptyColumn
                mdxDesigner.EnableDistinctMembers = Me.IsDistinctMembers

                mdxDesigner.OrganizeDimensions = Me.ColumnDataSource.OrganizeDimensions

                If Me.ColumnDataSource.IsDimensionFunctionDefined Then
                    mdxDesigner.CPHeirarchies = Me.ColumnDataSource.CPHeirarchies
                End If
                mdxDesigner.UseGenerateFunction = Me.ColumnDataSource.UseGenerateFunction

                ' The column designer receives the filter-function member properties, while the
                ' row designer below receives the _forDesigner set.
                If Not cubeFilterParserFilterFunctionsParserMemberProperties Is Nothing Then
                    mdxDesigner.ParserMemberProperties = cubeFilterParserFilterFunctionsParserMemberProperties
                End If
                If Not colParserFunctions Is Nothing Then mdxDesigner.ParserFunctions = colParserFunctions

                ' Member properties flagged IncludeInMeasure are added as objects only to the axis
                ' that carries the measures, and only when IsValidObject holds. That axis is built
                ' with PrepareMdxCommand, and the other axis with
                ' PrepareNonEmptyCrossJoinMdxCommand.
                If Me.IsMeasureInColumn Then
                    If cubeFilterParserFilterFunctionsParserMemberProperties.Count > 0 Then
                        For Each FilterMP As ParserMemberProperty In cubeFilterParserFilterFunctionsParserMemberProperties
                            If FilterMP.IncludeInMeasure Then
                                Dim poMeasureProperty As New ParserObject(FilterMP)
                                If poMeasureProperty.IsValidObject Then
                                    cubeColumnParserObjects.Add(poMeasureProperty)
                                End If
                            End If
                        Next
                    End If
                    If cubeParserMemberProperties_forDesigner.Count > 0 Then
                        For Each memberProperty As ParserMemberProperty In cubeParserMemberProperties_forDesigner
                            If memberProperty.IncludeInMeasure Then
                                Dim poMeasureProperty As New ParserObject(memberProperty)
                                If poMeasureProperty.IsValidObject Then
                                    cubeColumnParserObjects.Add(poMeasureProperty)
                                End If
                            End If
                        Next
                    End If

                    ' The properties were added to the same collection the designer was
                    ' constructed with, and this happens before the command is prepared. If
                    ' preparing fails, the SELECT and WITH values stay empty and later steps
                    ' proceed without column text.
                    If mdxDesigner.PrepareMdxCommand(ParserAxisIndex.Column, "") Then
                        fromHidenWithMembers = mdxDesigner.SelectClause
                        strWithClause = mdxDesigner.WithClause
                        strWithMemberClause = mdxDesigner.WithMemberClause
                        strWithSetClause = mdxDesigner.WithSetClause

                        ' Column-side tuple lists go into the _Row variables. Each ParserHeirarchy
                        ' is resolved through HeirarchyFromUniqueName into cPHeirarchies_Column,
                        ' which later feeds QueryTableResult.
                        hierarchyTupleList_Row = cubeColumnParserObjects.HierarchyTuplesList
                        measureTupleList_Row = cubeColumnParserObjects.MeasureTupleList
                        'BEGIN: CPHeirarchies for Column
                        For Each parserHeirarchyItem As ParserHeirarchy In mdxDesigner.ParserHeirarchies
                            Dim cubeHeirarchy As Heirarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(parserHeirarchyItem.UniqueName)
                            cPHeirarchies_Column.Add(cubeHeirarchy)
                        Next
                        'END: CPHeirarchies for Column

                        tuplesExtracted_Row = cubeColumnParserObjects.DoWeHaveTuple
                        ' TupleMeasuresExtract fills measureTupleDictionary_Row, one of the two
                        ' dictionaries FillQueryMeasures reads.
                        tuplesExtracted = Me.TupleMeasuresExtract(measureTupleList_Row, measureTupleDictionary_Row)
                        Me.TupleHierarchiesExtract(hierarchyTupleList_Row, cPHeirarchies_Column)
                    End If
                Else
                    ' Same capture as the PrepareMdxCommand branch, for a column axis without
                    ' measures.
                    If mdxDesigner.PrepareNonEmptyCrossJoinMdxCommand(ParserAxisIndex.Column) Then
                        fromHidenWithMembers = mdxDesigner.SelectClause
                        strWithClause = mdxDesigner.WithClause
                        strWithMemberClause = mdxDesigner.WithMemberClause
                        strWithSetClause = mdxDesigner.WithSetClause

                        hierarchyTupleList_Row = cubeColumnParserObjects.HierarchyTuplesList
                        measureTupleList_Row = cubeColumnParserObjects.MeasureTupleList
                        'BEGIN: CPHeirarchies for Column
                        For Each parserHeirarchyItem As ParserHeirarchy In mdxDesigner.ParserHeirarchies
                            Dim cubeHeirarchy As Heirarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(parserHeirarchyItem.UniqueName)
                            cPHeirarchies_Column.Add(cubeHeirarchy)
                        Next
                        'END: CPHeirarchies for Column

                        tuplesExtracted_Row = cubeColumnParserObjects.DoWeHaveTuple
                        tuplesExtracted = Me.TupleMeasuresExtract(measureTupleList_Row, measureTupleDictionary_Row)
                        Me.TupleHierarchiesExtract(hierarchyTupleList_Row, cPHeirarchies_Column)
                    End If
                End If


                ' mdxDesigner is reassigned here and again for filters, so the FROM clause taken
                ' at the end comes from whichever designer was created last.
                If Not cubeRowParserObjects Is Nothing Then
                    If cubeRowParserObjects.Count > 0 Then

                        mdxDesigner = _
                            New ParserDesigner(cubeRowParserObjects, rowHierarchiesString, colHierarchiesString, Me.IsAllMembers, Me.IsShortNames, False)
                        ' The row designer takes its empty-axis flag from IsDiscardEmptyRows,
                        ' while the column designer used IsDiscardEmptyColumn.
                        mdxDesigner.IsNullableAxis = Me.IsDiscardEmptyRows
                        mdxDesigner.EnableDistinctMembers = Me.IsDistinctMembers

                        mdxDesigner.OrganizeDimensions = Me.RowDataSource.OrganizeDimensions

                        If Me.RowDataSource.IsDimensionFunctionDefined Then
                            mdxDesigner.CPHeirarchies = Me.RowDataSource.CPHeirarchies
                        End If
                        mdxDesigner.UseGenerateFunction = Me.RowDataSource.UseGenerateFunction

                        If Not cubeParserMemberProperties_forDesigner Is Nothing Then
                            mdxDesigner.ParserMemberProperties = cubeParserMemberProperties_forDesigner
                        End If
                        If Not rowParserFunctions Is Nothing Then mdxDesigner.ParserFunctions = rowParserFunctions
                        If Me.IsMeasureInColumn Then
                            If mdxDesigner.PrepareNonEmptyCrossJoinMdxCommand(ParserAxisIndex.Row) Then
                                ' Row SELECT text is appended directly after the column SELECT
                                ' text, so columns stay ahead of rows in the command.
                                fromHidenWithMembers &= mdxDesigner.SelectClause
                                ' As in the PrepareMdxCommand branch below, the row WITH clause
                                ' is joined to the column one with "|", or used alone when the
                                ' column side produced none.
                                If strWithClause.Equals(String.Empty) Then
                                    strWithClause = mdxDesigner.WithClause
                                Else
                                    strWithClause &= "|" & mdxDesigner.WithClause
                                End If
                                ' Parts are joined and closed with "|". Column "A" and row "B"
                                ' give "A|B|"; an empty column part with row "B" gives "B|".
                                If mdxDesigner.WithMemberClause <> "" Then
                                    If strWithMemberClause <> "" Then
                                        strWithMemberClause &= "|" & mdxDesigner.WithMemberClause & "|"
                                    Else
                                        strWithMemberClause = mdxDesigner.WithMemberClause & "|"
                                    End If
                                End If
                                If mdxDesigner.WithSetClause <> "" Then
                                    If Not strWithSetClause = "" Then
                                        strWithSetClause &= "|" & mdxDesigner.WithSetClause & "|"
                                    Else
                                        strWithSetClause = mdxDesigner.WithSetClause & "|"
                                    End If
                                End If

                                ' Row-side tuple lists go into the unsuffixed variables, and the
                                ' resolved hierarchies into cPHeirarchies_Row.
                                hierarchyTupleList = cubeRowParserObjects.HierarchyTuplesList
                                measureTupleList = cubeRowParserObjects.MeasureTupleList
                                'BEGIN: CPHeirarchies for Row
                                For Each parserHeirarchyItem As ParserHeirarchy In mdxDesigner.ParserHeirarchies
                                    Dim cubeHeirarchy As Heirarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(parserHeirarchyItem.UniqueName)
                                    cPHeirarchies_Row.Add(cubeHeirarchy)
                                Next
                                'END: CPHeirarchies for Row

                                measuresTupleInColumn = Me.TupleMeasuresExtract(measureTupleList, measureTupleDictionary)
                                Me.TupleHierarchiesExtract(hierarchyTupleList, cPHeirarchies_Row)
                            End If
                        Else
                            ' Measures sit on rows in this branch, so the member properties
                            ' flagged IncludeInMeasure are appended to the row objects before the
                            ' row command is prepared.
                            If cubeFilterParserFilterFunctionsParserMemberProperties.Count > 0 Then
                                For Each filterMemberProperty As ParserMemberProperty In cubeFilterParserFilterFunctionsParserMemberProperties
                                    If filterMemberProperty.IncludeInMeasure Then
                                        Dim poMeasureProperty As New ParserObject(filterMemberProperty)
                                        If poMeasureProperty.IsValidObject Then
                                            cubeRowParserObjects.Add(poMeasureProperty)
                                        End If
                                    End If
                                Next
                            End If
                            If cubeParserMemberProperties_forDesigner.Count > 0 Then
                                For Each memberProperty As ParserMemberProperty In cubeParserMemberProperties_forDesigner
                                    If memberProperty.IncludeInMeasure Then
                                        Dim poMeasureProperty As New ParserObject(memberProperty)
                                        If poMeasureProperty.IsValidObject Then
                                            cubeRowParserObjects.Add(poMeasureProperty)
                                        End If
                                    End If
                                Next
                            End If
                            ' Uses the full PrepareMdxCommand because this axis carries the
                            ' measures; the WITH joining below matches the cross-join branch.
                            If mdxDesigner.PrepareMdxCommand(ParserAxisIndex.Row, "") Then
                                fromHidenWithMembers &= mdxDesigner.SelectClause
                                If strWithClause.Equals(String.Empty) Then
                                    strWithClause = mdxDesigner.WithClause
                                Else
                                    strWithClause &= "|" & mdxDesigner.WithClause
                                End If
                                If mdxDesigner.WithMemberClause <> "" Then
                                    If strWithMemberClause <> "" Then
                                        strWithMemberClause &= "|" & mdxDesigner.WithMemberClause & "|"
                                    Else
                                        strWithMemberClause = mdxDesigner.WithMemberClause & "|"
                                    End If
                                End If
                                If mdxDesigner.WithSetClause <> "" Then
                                    If Not strWithSetClause = "" Then
                                        strWithSetClause &= "|" & mdxDesigner.WithSetClause & "|"
                                    Else
                                        strWithSetClause = mdxDesigner.WithSetClause & "|"
                                    End If
                                End If

                                hierarchyTupleList = cubeRowParserObjects.HierarchyTuplesList
                                measureTupleList = cubeRowParserObjects.MeasureTupleList
                                'BEGIN: CPHeirarchies for Row
                                For Each parserHeirarchyItem As ParserHeirarchy In mdxDesigner.ParserHeirarchies
                                    Dim cubeHeirarchy As Heirarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(parserHeirarchyItem.UniqueName)
                                    cPHeirarchies_Row.Add(cubeHeirarchy)
                                Next
                                'END: CPHeirarchies for Row

                                measuresTupleInColumn = Me.TupleMeasuresExtract(measureTupleList, measureTupleDictionary)
                                Me.TupleHierarchiesExtract(hierarchyTupleList, cPHeirarchies_Row)
                            End If
                        End If

                    End If
                End If

                ' With filter objects and UseFilter on, a filter-only designer produces a WHERE
                ' clause in strFilter and WITH text in strInnerWhere; with UseFilter off, the
                ' source's InnerClause is used instead. strFilter and strInnerClause are therefore
                ' never both set.
                If Not cubeFilterParserObjects Is Nothing AndAlso cubeFilterParserObjects.Count > 0 Then
                    If Me.FilterDataSource.UseFilter Then
                        ' Created without axis objects; measuresHUN is set by hand so the filter
                        ' parse knows the measures hierarchy, as the stamped collections do.
                        mdxDesigner = New ParserDesigner(Me.IsAllMembers, True)
                        mdxDesigner.measuresHUN = Me.measuresHUn
                        strFilter = mdxDesigner.WhereClause(cubeFilterParserObjects, True)
                        If Not mdxDesigner.ParserFilterMembers Is Nothing AndAlso mdxDesigner.ParserFilterMembers.Count > 0 Then
                            For Each filterMember As ParserFilterMember In mdxDesigner.ParserFilterMembers
                                cubeFilterMembers.Add(filterMember)
                            Next
                        End If
                        ' cubeFilterMembers was created before this point, so the Count test alone
                        ' decides whether any filter WITH text is built.
                        If Not cubeFilterMembers Is Nothing AndAlso cubeFilterMembers.Count > 0 Then
                            strInnerWhere = mdxDesigner.GetFilterWithCommand(cubeFilterMembers)
                        End If

                        ' Adds the non-empty WITH expression of each filter object whose server
                        ' object is a RangeMember, LocalCalculatedSet or LocalCalculatedMember,
                        ' joined to strInnerWhere with "|" and ending in "|".
                        For Each filterParserObject As ParserObject In cubeFilterParserObjects
                            If Not filterParserObject.ServerObject Is Nothing Then
                                Dim isWithMember As Boolean = True

                                ' isWithMember is True, so each test reduces to an exact runtime
                                ' type check with GetType Is; a derived type matches none of the
                                ' branches.
                                If isWithMember = (filterParserObject.ServerObject.GetType Is GetType(RangeMember)) Then
                                    If DirectCast(filterParserObject.ServerObject, RangeMember).WithMemberExpression <> String.Empty Then
                                        If strInnerWhere <> "" Then
                                            strInnerWhere &= "|" & DirectCast(filterParserObject.ServerObject, RangeMember).WithMemberExpression & "|"
                                        Else
                                            strInnerWhere = DirectCast(filterParserObject.ServerObject, RangeMember).WithMemberExpression & "|"
                                        End If
                                    End If
                                ElseIf isWithMember = (filterParserObject.ServerObject.GetType Is GetType(LocalCalculatedSet)) Then
                                    If DirectCast(filterParserObject.ServerObject, LocalCalculatedSet).WithFilterExpression <> String.Empty Then
                                        If strInnerWhere <> "" Then
                                            strInnerWhere &= "|" & DirectCast(filterParserObject.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                        Else
                                            strInnerWhere = DirectCast(filterParserObject.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                        End If
                                    End If
                                ElseIf isWithMember = (filterParserObject.ServerObject.GetType Is GetType(LocalCalculatedMember)) Then
                                    If DirectCast(filterParserObject.ServerObject, LocalCalculatedMember).WithMemberExpression <> String.Empty Then
                                        If strInnerWhere <> "" Then
                                            strInnerWhere &= "|" & DirectCast(filterParserObject.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                        Else
                                            strInnerWhere = DirectCast(filterParserObject.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Else
                        ' UseFilter off with filter objects present: no WHERE clause is built, and
                        ' the inner clause later becomes a subselect.
                        strInnerClause = Me.FilterDataSource.InnerClause
                    End If
                Else
                    ' This Else runs only when there are no filter objects. The inner clause is
                    ' used only if UseFilter is off, and it then replaces the plain FROM cube
                    ' clause with a subselect, as it does when filter objects exist.
                    If Not Me.FilterDataSource.UseFilter Then
                        strInnerClause = Me.FilterDataSource.InnerClause
                    End If
                End If

                ' Sets are appended to members, then members to the WITH clause. Tracing with "W",
                ' member "M|" and set "S|": members become "M||S||", then the WITH clause becomes
                ' "W|M||S|||"; the repeated separators are passed to OptimizeMdxCommand below.
                If strWithSetClause.Equals(String.Empty) = False Then
                    If strWithMemberClause.Equals(String.Empty) = False Then
                        strWithMemberClause &= "|"
                    End If

                    strWithMemberClause &= strWithSetClause & "|"
                End If

                If strWithMemberClause.Equals(String.Empty) = False Then
                    If strWithClause.Equals(String.Empty) = False Then
                        strWithClause &= "|"
                    End If

                    strWithClause &= strWithMemberClause & "|"
                End If

                ' Adds the filter WITH text after the merged WITH clause; withMember stays empty
                ' only when both are empty.
                Dim withMember As String = ""
                If Not strWithClause.Equals(String.Empty) Then
                    If Not strInnerWhere = "" Then
                        withMember = strWithClause & "|" & strInnerWhere & "|"
                    Else
                        withMember = strWithClause & "|"
                    End If
                Else
                    If Not strInnerWhere = "" Then
                        withMember = strInnerWhere & "|"
                    End If
                End If
                ' Hidden WITH members from the _With sets are concatenated without separators in
                ' column, row, filter, measure order, then joined to withMember with one "|".
                Dim withFromHidenWithMembers As String = ""
                withFromHidenWithMembers &= Me.WithFromHidenWithMembers(cubeColumnParserObjects_With)
                withFromHidenWithMembers &= Me.WithFromHidenWithMembers(cubeRowParserObjects_With)
                withFromHidenWithMembers &= Me.WithFromHidenWithMembers(cubeFilterParserObjects_With)
                withFromHidenWithMembers &= Me.WithFromHidenWithMembers(cubeMeasureParserObjects_With)
                If withFromHidenWithMembers <> "" Then
                    If Not String.IsNullOrEmpty(withMember) Then
                        withMember &= "|" & withFromHidenWithMembers
                    Else
                        withMember = withFromHidenWithMembers
                    End If
                End If

                ' Only non-empty WITH text is optimized and passed through GetWithMdx before it is
                ' placed ahead of the SELECT text.
                If withMember <> "" Then
                    withMember = CommonRoutinesQueryContext.OptimizeMdxCommand(withMember)
                    withMember = Me.GetWithMdx(withMember)
                End If

                If withMember <> "" Then
                    fromHidenWithMembers = withMember & "|" & fromHidenWithMembers
                End If

                ' An inner clause becomes a subselect, so inner "X" gives "FROM |(|X|)", and no
                ' WHERE is appended. Otherwise FROM comes from the last designer created, using
                ' the selected cube's name, followed by strFilter when it is set.
                If Not strInnerClause = "" Then
                    strInnerClause = "FROM |(|" & strInnerClause & "|)"
                    fromHidenWithMembers &= "|" & strInnerClause
                Else
                    fromHidenWithMembers &= ("|" & mdxDesigner.FromClause(Me.SelectedCube.Name))
                    If Not strFilter = "" Then fromHidenWithMembers &= "|" & strFilter
                End If
                ' The command is optimized once more as a whole after the WITH, SELECT and FROM
                ' pieces are combined.
                fromHidenWithMembers = CommonRoutinesQueryContext.OptimizeMdxCommand(fromHidenWithMembers)
            End If
        End If

        ' Empty when the column block did not run or produced nothing.
        mdxCommand = fromHidenWithMembers

        ' The editor first gets the unformatted command. The designer's copy also goes through
        ' Prepare_CELL_PROPERTIES, and that version is the one carried forward.
        Me.QueryEditorSource.MdxCommand = mdxCommand
        If Not mvarQueryDesigner Is Nothing Then
            '---------------------------------------------------------------------------------------
            'BEGIN: Task-4147: Add cell properties to "with statement"
            mdxCommand = Me.Prepare_CELL_PROPERTIES(mdxCommand)
            mvarQueryDesigner.MdxCommand = mdxCommand
            'END: Task-4147: Add cell properties to "with statement"
            '---------------------------------------------------------------------------------------
        End If
        ' The table operations list is rebuilt from its packed form on every call that has a
        ' designer and a results table.
        If Not mvarQueryDesigner Is Nothing AndAlso Not CubePlayerResultsTableSource Is Nothing Then
            ' The unpacked list is what the count tests below and the table style read.
            mvarQueryDesigner.TableOperationsList = Me.CubePlayerResultsTableSource.TableOperationsList_UnPack(mvarQueryDesigner.TableOperationsListPacked)
        End If
        ' The table-operations path needs a designer, a results table, a non-empty command and at
        ' least one operation. It builds a QueryTableResult from the command and the hierarchies
        ' collected above, fills its measures from both tuple dictionaries and asks for additional
        ' MDX.
        If Not mvarQueryDesigner Is Nothing AndAlso Not CubePlayerResultsTableSource Is Nothing AndAlso mdxCommand <> "" AndAlso mvarQueryDesigner.TableOperationsList.Count > 0 Then
            Dim additionalMDX As String = ""
            If Not Me.CubePlayerResultsTableSource.QueryTableResult Is Nothing AndAlso IsAutoExecution AndAlso False Then

            ElseIf Not Me.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                Dim withClauseSummationTotals As String = ""
                ' The form's own QueryTableResult receives the operations list too; apart from
                ' that, this branch builds the same result as the Else branch.
                Me.QueryTableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
                ' QueryMeasures is cleared so that FillQueryMeasures fills it only from the
                ' column-side and row-side dictionaries of this call.
                Dim nonOptimizedQueryTableResult As New QueryTableResult(Me.SelectedCube, mdxCommand, cPHeirarchies_Row, cPHeirarchies_Column, False)
                nonOptimizedQueryTableResult.DisplayMode = mvarQueryDesigner.QueryDisplayMode
                nonOptimizedQueryTableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
                nonOptimizedQueryTableResult.QueryMeasures.Clear()
                Me.FillQueryMeasures(nonOptimizedQueryTableResult, measureTupleDictionary_Row, measureTupleDictionary, mdxCommand)

                additionalMDX = Me.CubePlayerResultsTableSource.AdditionalRowsAndColumnsCalculation(Me, Nothing, nonOptimizedQueryTableResult, mdxCommand)

                ' The base command is stored before any additional MDX replaces it.
                mvarQueryDesigner.TableOperationsBaseMDX = mdxCommand
            Else
                Dim nonOptimizedQueryTableResult As New QueryTableResult(Me.SelectedCube, mdxCommand, cPHeirarchies_Row, cPHeirarchies_Column, False)
                nonOptimizedQueryTableResult.DisplayMode = mvarQueryDesigner.QueryDisplayMode
                nonOptimizedQueryTableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
                nonOptimizedQueryTableResult.QueryMeasures.Clear()
                Me.FillQueryMeasures(nonOptimizedQueryTableResult, measureTupleDictionary_Row, measureTupleDictionary, mdxCommand)

                additionalMDX = Me.CubePlayerResultsTableSource.AdditionalRowsAndColumnsCalculation(Me, Nothing, nonOptimizedQueryTableResult, mdxCommand)

                mvarQueryDesigner.TableOperationsBaseMDX = mdxCommand
            End If
            ' The results table receives the operations with the base command; after that,
            ' non-empty additional MDX replaces the command that the designer and the editor
            ' receive.
            If Not Me.CubePlayerResultsTableSource Is Nothing Then Me.CubePlayerResultsTableSource.SetTableOperationsFromDesigner(mvarQueryDesigner.TableOperationsList, mdxCommand)
            If Not String.IsNullOrEmpty(additionalMDX) Then mdxCommand = additionalMDX

            '===========================================================================================
            'Case-112: Setting designer MDX to Cube Player MDX command
            mvarQueryDesigner.MdxCommand = mdxCommand
            '===========================================================================================

        ElseIf Not mvarQueryDesigner Is Nothing AndAlso Not Me.CubePlayerResultsTableSource.IQueryTableStyle Is Nothing Then
            '===========================================================================================
            'Case-112: Setting designer MDX to Table Style for saving to project
            Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("TableOperationsList", mvarQueryDesigner.TableOperationsList)

            ' Without operations, the list is still stored in the table style, but an empty base
            ' command is passed in place of the current one.
            If mvarQueryDesigner.TableOperationsList.Count > 0 Then
                Me.CubePlayerResultsTableSource.SetTableOperationsFromDesigner(mvarQueryDesigner.TableOperationsList, mdxCommand)
            Else
                Me.CubePlayerResultsTableSource.SetTableOperationsFromDesigner(mvarQueryDesigner.TableOperationsList, "")
            End If
            '===========================================================================================
        End If
        '-----------------------------------------------------------------------------------
        'BEGIN Indent MDX
        mdxCommand = CommonRoutinesQueryContext.FormatMdxSyntax(mdxCommand)
        '-----------------------------------------------------------------------------------
        Me.QueryEditorSource.MdxCommand = mdxCommand

        ' Auto execution runs the query through the designer only when the results table is not
        ' busy; otherwise AdjustMenus is raised so the menus reflect the new command.
        If IsAutoExecution AndAlso Not Me.CubePlayerResultsTableSource.IsQuery2000Busy Then
            Me.CubePlayerResultsTableSource.ExecuteQuery(mvarQueryDesigner)
        Else
            Me.OnGeneralPropertyChanged(GeneralPropertyEnum.AdjustMenus, "", Nothing, Nothing)
        End If

        ' Change recording runs after the final command has been set on the editor and the
        ' designer.
        If Me.RecordChanges Then OnRecordChanges()

        ' Runs last, after the command, execution and change recording are settled.
        Me.PostaviCaptionZaMjere()
    End Sub

End Class
End Namespace
