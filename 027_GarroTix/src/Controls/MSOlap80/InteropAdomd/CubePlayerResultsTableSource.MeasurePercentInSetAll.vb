' Adds a percent-in-set calculated measure to the results table and runs the new query when a
' header menu item is picked. It reads the measure from the item's Tag and uses either the
' displayed QueryTableResult or one rebuilt from a stored base MDX when table operations are
' active. From these it assembles named sets, per-dimension Total members and the percent member
' as WITH-clause text. Both axes are rebuilt so the new measure sits beside its source and a
' totals row or column is unioned in, and the finished script goes to ExecuteInternalQuery.
' Throughout, the pieces are joined with | markers and only passed to GetWithMdx and
' CommonRoutines.OptimizeMdxCommand at the end; each successful run also replaces
' mvarQueryInternalBase with a new QueryHistory.
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Strings
Imports GarroTix.WinForms
Imports System.IO
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports GarroTix.Controls


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource

#Region "-- HEADER MENU EVENT IMPLEMENTATIONS --"

#Region "-- MEASURE % IN SET FUNCTIONALITY --"

#Region "-- MEASURE % IN SET FOR ALL --"
    ''' <summary>
    ''' Each Exit Sub taken before the query-history step leaves mvarQueryInternalBase and the
    ''' displayed table as they were. The work happens in a fixed order: read the measure from the
    ''' Tag, pick the source result, build the numerator tuple and denominator set, write the
    ''' formula, rebuild the axes, assemble the script, record history, then execute.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnMeasurePercentInSetAll(sender As Object, e As EventArgs)
        Dim measureName As String = ""
        Dim measureCaption As String = ""
        Dim expression As String = ""
        ' -1 marks that no axis has been found yet. The guard after the base-query setup tests for
        ' it, so a Tag whose axis cannot be resolved ends the handler there.
        Dim tableAxisIndex As TableAxisIndexEnum = -1
        Dim dimension As Heirarchy = Nothing
        ' Holds the whole script as it is assembled. It is reassigned after OptimizeMdxCommand and
        ' again by AdditionalRowsAndColumnsCalculation when that step runs.
        Dim scriptBuffer As String

        If sender Is Nothing Then
            'usually one will call with sender = Nothing when this is loaded from a solution file
            Exit Sub
        End If
        ' The test compares exact runtime types, so an instance of a class derived from
        ' ToolStripMenuItem is rejected just like any other kind of sender.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then
            Exit Sub
        End If

        ' After the exact type check this conversion cannot produce Nothing, so the test below
        ' only guards the later member accesses.
        Dim menuItem As ToolStripMenuItem = sender
        If menuItem Is Nothing Then
            Exit Sub
        End If
        ' The Tag carries the measure the command applies to. It can be a QueryTableParserMember
        ' from the table layout or an ADOMD Member, and the two cases below handle each kind.
        If menuItem.Tag Is Nothing Then
            Exit Sub
        End If
        ' Everything after the sender checks runs inside this Try. Its Catch is empty, so any
        ' exception while building or running the query ends the handler with no message from this
        ' method.
        Try
            ' Select Case True runs the first case whose type test holds. A Tag of any other type
            ' matches neither case, so dimension stays Nothing, the guard after the base-query
            ' setup fires and the handler ends.
            Select Case True
                Case menuItem.Tag.GetType Is GetType(QueryTableParserMember)

                    Dim parserMember As QueryTableParserMember = menuItem.Tag
                    If parserMember Is Nothing Then Exit Sub
                    If parserMember.Level Is Nothing Then Exit Sub
                    ' Only members on a measure level qualify. The hierarchy of that level is
                    ' later compared with each axis dimension to find where the measure sits among
                    ' them.
                    If Not parserMember.Level.IsMeasureLevel Then Exit Sub

                    ' The unique name is used in the tuple, the formula, the measure list and the
                    ' history record. The caption is only used to name the new calculated member.
                    measureName = parserMember.UniqueName
                    measureCaption = parserMember.Caption
                    dimension = parserMember.Level.Heirarchy
                    ' A parser member already knows its own axis, so no lookup is needed here,
                    ' unlike the ADOMD case below.
                    tableAxisIndex = parserMember.TableAxisIndex

                Case menuItem.Tag.GetType Is GetType(AdomdClient.Member)

                    Dim tagMember As AdomdClient.Member = menuItem.Tag
                    If tagMember Is Nothing Then Exit Sub
                    Dim tagLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                    ' An ADOMD member only carries its level's name, so the level object is looked
                    ' up on the selected cube to test IsMeasureLevel and to reach its hierarchy. A
                    ' level name that the cube does not resolve gives Nothing and ends the
                    ' handler.
                    tagLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(tagMember.LevelName)
                    If tagLevel Is Nothing Then Exit Sub
                    If Not tagLevel.IsMeasureLevel Then Exit Sub
                    measureName = tagMember.UniqueName
                    measureCaption = tagMember.Caption
                    dimension = tagLevel.Heirarchy
                    ' GetTableAxisIndex must return something other than -1 for this member,
                    ' otherwise the guard further down stops the command.
                    tableAxisIndex = Me.GetTableAxisIndex(tagMember)

            End Select

            Dim queryTemp1 As QueryTableResult
            ' When table operations are active and a base MDX is stored in the style, the percent
            ' query is built from that base instead of the displayed result. Near the end, the
            ' generated script is written back as the base before
            ' AdditionalRowsAndColumnsCalculation transforms it. The next command therefore starts
            ' from the untransformed script, not from its own transformed output.
            If QueryTableResult.TableOperationsList.Count > 0 _
                AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then

                Dim baseMDX As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                queryTemp1 = New QueryTableResult(QueryTableResult.SelectedCube, baseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                queryTemp1.DisplayMode = QueryTableResult.DisplayMode
                ' Display mode and the table operations list are carried over. The later check on
                ' TableOperationsList.Count, which decides whether
                ' AdditionalRowsAndColumnsCalculation runs, therefore sees the same operations as
                ' the displayed result.
                queryTemp1.TableOperationsList = QueryTableResult.TableOperationsList
                'we need to add to the query table result all the measures besides the summed and averaged
                Try
                    For Each measureItem As QueryMeasure In QueryTableResult.QueryMeasures
                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out,
                        ' and the others are added in their original order, which becomes the
                        ' order on the new axis. An exception partway through is swallowed and
                        ' keeps the measures added so far.
                        If Not measureItem.MeasureCaption.Contains(SUMA_STRING) AndAlso Not measureItem.MeasureCaption.Contains(AVG_STRING) Then
                            queryTemp1.QueryMeasures.Add(measureItem)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                ' Without stored table operations, the displayed result is read directly as the
                ' source for every axis, clause and name below.
                queryTemp1 = QueryTableResult
            End If
            ' Both Tag cases must have filled in the hierarchy, name, caption and axis. If any one
            ' is missing, the handler ends before any MDX is built.
            If dimension Is Nothing Then Exit Sub

            If measureName = "" Then Exit Sub
            If measureCaption = "" Then Exit Sub
            If tableAxisIndex = -1 Then Exit Sub

            Dim strRowPart As String = ""
            Dim strColumnPart As String = ""
            Dim strRowPart2 As String = ""
            Dim strColumnPart2 As String = ""

            ' Axis item 0 is the column axis and item 1 the row axis, which matches where they are
            ' placed as ON AXIS(0) and ON AXIS(1) below. The first string serves as a set
            ' expression, for example the body of a named set. The second is written after
            ' DIMENSION PROPERTIES when that axis is rebuilt.
            If queryTemp1.QueryAxisObjects.Count > 0 Then
                strColumnPart = queryTemp1.QueryAxisObjects.Item(0).NoDimensionPropertiesString
                ' strColumnPart2 starts empty, so after this line it holds just the properties
                ' string of axis 0. The same holds for strRowPart2 on axis 1.
                strColumnPart2 = strColumnPart2 & queryTemp1.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
            End If

            If queryTemp1.QueryAxisObjects.Count > 1 Then
                strRowPart = queryTemp1.QueryAxisObjects.Item(1).NoDimensionPropertiesString
                strRowPart2 = strRowPart2 & queryTemp1.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
            End If

            ' Both branches below need the column axis text. On rows it is the fallback
            ' denominator set, and on columns it is the source of the rebuilt axis, so a query
            ' without it cannot be handled.
            If strColumnPart = "" Then Exit Sub

            Dim strTotalSet As String = ""
            Dim strWithCurrentMember As String = ""
            Dim strWith As String = ""
            ' Collects the unique names of the Total members defined for each dimension of the
            ' non-measure axis. These are cross-joined into the extra totals row or column.
            Dim cpStringsTotalMember As New CPStrings
            Dim strTuple As String = ""
            ' Builds the numerator tuple and the TotalSet denominator for the axis that holds the
            ' measure. This only happens when that axis has more than one dimension. Otherwise
            ' strTuple stays empty and the fallback after the formula builds the denominator from
            ' the opposite axis.
            Select Case tableAxisIndex
                Case TableAxisIndexEnum.ColumnsIndex
                    'if we are on columns, we have to see the other measure
                    Dim columnDimensions As New CPStrings
                    queryTemp1.ExtractColumnDimensions(columnDimensions, True)
                    ' With the measure hierarchy alone on the axis the count is 1, so this block
                    ' is skipped and strTuple remains empty.
                    If Not (columnDimensions Is Nothing) AndAlso columnDimensions.Count > 1 Then
                        Dim notEmptyColumnDimensions As New CPStrings
                        ' The tuple takes every dimension on the axis, so the numerator is the
                        ' exact cell. The set takes every dimension except the measure's own
                        ' hierarchy, so the denominator sums the measure over the visible members
                        ' of the other dimensions. For example, with [Measures] and [Time] on
                        ' columns, the tuple is ([Measures].[X],[Time].CurrentMember) for measure X
                        ' and the set is built from the [Time] part of the axis.
                        For ordinal As Integer = 0 To columnDimensions.Count - 1
                            If strTuple <> "" Then strTuple &= ","
                            ' The match against the hierarchy's unique name is an exact,
                            ' case-sensitive string comparison. Any axis dimension whose text
                            ' differs gets .CurrentMember in the tuple and is added to the set
                            ' list.
                            strTuple &= If(dimension.UniqueName.Equals(columnDimensions(ordinal)), measureName, columnDimensions.Item(ordinal) & ".CurrentMember")
                            If Not dimension.UniqueName.Equals(columnDimensions(ordinal)) Then
                                notEmptyColumnDimensions.Add(columnDimensions.Item(ordinal))
                            End If
                        Next
                        If strTuple <> "" Then strTuple = "(" & strTuple & ")"
                        ' When the set list is empty, no TotalSet is defined. strTotalSet then
                        ' stays empty and the fallback below is used instead.
                        If notEmptyColumnDimensions.Count > 0 Then
                            strWithCurrentMember = ""
                            Dim strNotEmpty As String = ""
                            ' With E(x) meaning the axis-0 extract string for dimension x, the
                            ' shape depends on the count. One dimension gives {E(a)} and two give
                            ' CrossJoin({E(a)},{E(b)}). More than two nest to the left, so three
                            ' give CrossJoin(CrossJoin({E(a)},{E(b)}),{E(c)}).
                            Select Case notEmptyColumnDimensions.Count
                                Case 1
                                    strNotEmpty &= "{|"
                                    strNotEmpty &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(notEmptyColumnDimensions.Item(0))
                                    strNotEmpty &= "|"
                                    strNotEmpty &= "}|"
                                Case 2
                                    strNotEmpty &= "CrossJoin|"
                                    strNotEmpty &= "(|"
                                    strNotEmpty &= "{|"
                                    strNotEmpty &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(notEmptyColumnDimensions.Item(0))
                                    strNotEmpty &= "|"
                                    strNotEmpty &= "}|"
                                    strNotEmpty &= ",|"
                                    strNotEmpty &= "{|"
                                    strNotEmpty &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(notEmptyColumnDimensions.Item(1))
                                    strNotEmpty &= "|"
                                    strNotEmpty &= "}|"
                                    strNotEmpty &= ")|"
                                Case Is > 2
                                    Dim strNotEmptyTemp As String = ""
                                    strNotEmptyTemp &= "CrossJoin|"
                                    strNotEmptyTemp &= "(|"
                                    strNotEmptyTemp &= "{|"
                                    strNotEmptyTemp &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(notEmptyColumnDimensions.Item(0))
                                    strNotEmptyTemp &= "|"
                                    strNotEmptyTemp &= "}|"
                                    strNotEmptyTemp &= ",|"
                                    strNotEmptyTemp &= "{|"
                                    strNotEmptyTemp &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(notEmptyColumnDimensions.Item(1))
                                    strNotEmptyTemp &= "|"
                                    strNotEmptyTemp &= "}|"
                                    strNotEmptyTemp &= ")|"
                                    ' This branch only runs for more than two dimensions, so
                                    ' lastCommaPos is at least 0 and the block always runs. The
                                    ' first loop writes one CrossJoin( per dimension past the
                                    ' second, the inner pair goes in the middle, and the second
                                    ' loop closes each level with ,{E(x)}).
                                    Dim lastCommaPos As Integer = notEmptyColumnDimensions.Count - 3
                                    If lastCommaPos >= 0 Then
                                        For iterator As Integer = 2 To notEmptyColumnDimensions.Count - 1
                                            strNotEmpty &= "CrossJoin|"
                                            strNotEmpty &= "(|"
                                        Next
                                        strNotEmpty &= strNotEmptyTemp
                                        For iterator As Integer = 2 To notEmptyColumnDimensions.Count - 1
                                            strNotEmpty &= ",|"
                                            strNotEmpty &= "{|"
                                            strNotEmpty &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(notEmptyColumnDimensions.Item(iterator))
                                            strNotEmpty &= "|"
                                            strNotEmpty &= "}|"
                                            strNotEmpty &= ")|"
                                        Next
                                    End If
                            End Select
                            strTotalSet &= "TotalSet"
                            ' strTotalSet starts empty, so the base name passed in is exactly
                            ' TotalSet. The returned name is the one used in the SET definition
                            ' and in every later reference, and an empty return ends the handler.
                            strTotalSet = GetSetUniqueName(strTotalSet, queryTemp1)
                            If strTotalSet = "" Then Exit Sub
                            ' The definition reads SET name AS ' set ', with each token followed
                            ' by a | marker. It is later placed in the WITH clause ahead of the
                            ' calculated members whose formulas name the set.
                            strWithCurrentMember &= "SET|"
                            strWithCurrentMember &= strTotalSet
                            strWithCurrentMember &= "|"
                            strWithCurrentMember &= "AS|"
                            strWithCurrentMember &= "'|"
                            strWithCurrentMember &= strNotEmpty
                            strWithCurrentMember &= "|"
                            strWithCurrentMember &= "'|"
                        End If
                    End If
                ' Mirrors the column case on the row axis. The tuple and set follow the same
                ' rules, but the extract strings come from axis item 1.
                Case TableAxisIndexEnum.RowsIndex
                    'if we are on rows, we have to see the other measure
                    Dim rowDimensions As New CPStrings
                    queryTemp1.ExtractRowDimensions(rowDimensions, True)
                    If Not (rowDimensions Is Nothing) AndAlso rowDimensions.Count > 1 Then
                        Dim notEmptyRowDimensions As New CPStrings
                        For ordinal As Integer = 0 To rowDimensions.Count - 1
                            If strTuple <> "" Then strTuple &= ","
                            strTuple &= If(dimension.UniqueName.Equals(rowDimensions(ordinal)), measureName, rowDimensions.Item(ordinal) & ".CurrentMember")
                            If Not dimension.UniqueName.Equals(rowDimensions(ordinal)) Then
                                notEmptyRowDimensions.Add(rowDimensions.Item(ordinal))
                            End If
                        Next
                        If strTuple <> "" Then strTuple = "(" & strTuple & ")"
                        If notEmptyRowDimensions.Count > 0 Then
                            strWithCurrentMember = ""
                            Dim strNotEmpty As String = ""
                            ' Same nesting as on columns. For example, row dimensions
                            ' [Measures],[Product],[Time],[Geography] leave three set dimensions
                            ' and give
                            ' CrossJoin(CrossJoin({E(Product)},{E(Time)}),{E(Geography)}).
                            Select Case notEmptyRowDimensions.Count
                                Case 1
                                    strNotEmpty &= "{|"
                                    strNotEmpty &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(notEmptyRowDimensions.Item(0))
                                    strNotEmpty &= "|"
                                    strNotEmpty &= "}|"
                                Case 2
                                    strNotEmpty &= "CrossJoin|"
                                    strNotEmpty &= "(|"
                                    strNotEmpty &= "{|"
                                    strNotEmpty &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(notEmptyRowDimensions.Item(0))
                                    strNotEmpty &= "|"
                                    strNotEmpty &= "}|"
                                    strNotEmpty &= ",|"
                                    strNotEmpty &= "{|"
                                    strNotEmpty &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(notEmptyRowDimensions.Item(1))
                                    strNotEmpty &= "|"
                                    strNotEmpty &= "}|"
                                    strNotEmpty &= ")|"
                                Case Is > 2
                                    Dim strNotEmptyTemp As String = ""
                                    strNotEmptyTemp &= "CrossJoin|"
                                    strNotEmptyTemp &= "(|"
                                    strNotEmptyTemp &= "{|"
                                    strNotEmptyTemp &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(notEmptyRowDimensions.Item(0))
                                    strNotEmptyTemp &= "|"
                                    strNotEmptyTemp &= "}|"
                                    strNotEmptyTemp &= ",|"
                                    strNotEmptyTemp &= "{|"
                                    strNotEmptyTemp &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(notEmptyRowDimensions.Item(1))
                                    strNotEmptyTemp &= "|"
                                    strNotEmptyTemp &= "}|"
                                    strNotEmptyTemp &= ")|"
                                    Dim lastCommaPos As Integer = notEmptyRowDimensions.Count - 3
                                    If lastCommaPos >= 0 Then
                                        For iterator As Integer = 2 To notEmptyRowDimensions.Count - 1
                                            strNotEmpty &= "CrossJoin|"
                                            strNotEmpty &= "(|"
                                        Next
                                        strNotEmpty &= strNotEmptyTemp
                                        For iterator As Integer = 2 To notEmptyRowDimensions.Count - 1
                                            strNotEmpty &= ",|"
                                            strNotEmpty &= "{|"
                                            strNotEmpty &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(notEmptyRowDimensions.Item(iterator))
                                            strNotEmpty &= "|"
                                            strNotEmpty &= "}|"
                                            strNotEmpty &= ")|"
                                        Next
                                    End If
                            End Select

                            strTotalSet &= "TotalSet"
                            strTotalSet = GetSetUniqueName(strTotalSet, queryTemp1)
                            If strTotalSet = "" Then Exit Sub
                            strWithCurrentMember &= "SET|"
                            strWithCurrentMember &= strTotalSet
                            strWithCurrentMember &= "|"
                            strWithCurrentMember &= "AS|"
                            strWithCurrentMember &= "'|"
                            strWithCurrentMember &= strNotEmpty
                            strWithCurrentMember &= "|"
                            strWithCurrentMember &= "'|"
                        End If
                    End If
            End Select

            'we will have to recalculate the measure with this formula
            expression &= "'|"
            ' The percent is the tuple value divided by the measure summed over the set. When the
            ' sum is 0 or the tuple is 0, the result is NULL instead. For example, a cell value of
            ' 25 over a set sum of 200 gives 0.125, which the PERCENT format shows as 12.5%.
            expression &= "IIF(SUM(TOTAL_SET_|,MEASURE_|)<>0,IIF(TUPLE_| = 0,NULL,TUPLE_| / SUM(TOTAL_SET_|,MEASURE_|)),NULL)"
            expression &= "'|"
            ' The format string comes after the closing quote, so it becomes a property of the
            ' calculated member rather than part of its formula.
            expression &= ",FORMAT_STRING='PERCENT'|"

            'we will have to replace measureName in the text we have above
            If strTotalSet <> "" AndAlso strTuple <> "" Then
                ' The placeholders all end in |, so none of them matches inside another. Replace
                ' swaps every occurrence, which fills both TUPLE_| uses and both TOTAL_SET_| uses.
                expression = Replace(expression, "MEASURE_|", measureName)
                expression = Replace(expression, "TOTAL_SET_|", strTotalSet)
                expression = Replace(expression, "TUPLE_|", strTuple)
            Else
                ' Reached when the measure's axis has no other dimension. strTotalSet is still
                ' empty here because it is only set where a tuple was also built. Appending the
                ' base name below therefore gives exactly that name.
                Select Case tableAxisIndex
                    Case TableAxisIndexEnum.ColumnsIndex
                        ' With the measure alone on columns, the denominator set is the whole row
                        ' axis. Without a row axis there is nothing to total over, so the handler
                        ' ends.
                        If strRowPart = "" Then Exit Sub
                        strTotalSet &= "CubePlayerRowSet"
                        strTotalSet = GetSetUniqueName(strTotalSet, queryTemp1)
                        If strTotalSet = "" Then Exit Sub
                        strWithCurrentMember &= "SET|"
                        strWithCurrentMember &= strTotalSet
                        strWithCurrentMember &= "|"
                        strWithCurrentMember &= "AS|"
                        strWithCurrentMember &= "'|"
                        strWithCurrentMember &= strRowPart
                        strWithCurrentMember &= "|"
                        strWithCurrentMember &= "'|"
                        ' With nothing else on the axis, the tuple is just the source measure,
                        ' which gives its value for the current cell.
                        strTuple = "(" & measureName & ")"
                        expression = Replace(expression, "MEASURE_|", measureName)
                        expression = Replace(expression, "TOTAL_SET_|", strTotalSet)
                        expression = Replace(expression, "TUPLE_|", strTuple)
                    ' With the measure alone on rows, the whole column axis becomes the
                    ' denominator set. The earlier column check guarantees that this text is not
                    ' empty.
                    Case TableAxisIndexEnum.RowsIndex
                        strTotalSet &= "CubePlayerColumnSet"
                        strTotalSet = GetSetUniqueName(strTotalSet, queryTemp1)
                        If strTotalSet = "" Then Exit Sub
                        strWithCurrentMember &= "SET|"
                        strWithCurrentMember &= strTotalSet
                        strWithCurrentMember &= "|"
                        strWithCurrentMember &= "AS|"
                        strWithCurrentMember &= "'|"
                        strWithCurrentMember &= strColumnPart
                        strWithCurrentMember &= "|"
                        strWithCurrentMember &= "'|"
                        ' As on columns, each cell's percent here is its measure value divided by
                        ' that measure summed over the column set.
                        strTuple = "(" & measureName & ")"
                        expression = Replace(expression, "MEASURE_|", measureName)
                        expression = Replace(expression, "TOTAL_SET_|", strTotalSet)
                        expression = Replace(expression, "TUPLE_|", strTuple)
                End Select

            End If
            ' The new member's name is the source caption with " % InSet" appended, made unique
            ' under [Measures] for this query. For a caption Sales, GetMemberUniqueName is asked
            ' for Sales % InSet.
            measureCaption &= " % InSet"
            measureCaption = GetMemberUniqueName("[Measures]", measureCaption, queryTemp1)
            ' An empty name ends the handler. Otherwise the member text reads MEMBER name AS
            ' 'formula' ,FORMAT_STRING='PERCENT' and goes last in the WITH clause, after the sets
            ' it refers to.
            If measureCaption = "" Then Exit Sub

            'with the measure recalculated with the tuple
            expression = "MEMBER|" & measureCaption & "|AS|" & expression

            ' The measure list is joined with ,| separators and later placed inside braces on the
            ' measure's axis.
            Dim newTableQueryMeasures As String = ""
            ' Each measure is listed in order, and the new member goes right after the one whose
            ' unique name equals measureName. For measures [A],[B],[C] with [B] chosen, the list
            ' reads [A],[B],new,[C]. If no measure matches, the member is still defined but
            ' appears on no axis.
            For Each measureItem As QueryMeasure In queryTemp1.QueryMeasures
                If newTableQueryMeasures <> "" Then newTableQueryMeasures &= ",|"
                newTableQueryMeasures &= measureItem.MeasureName
                If measureItem.MeasureName.Equals(measureName) Then
                    newTableQueryMeasures &= ",|"
                    newTableQueryMeasures &= measureCaption
                End If
            Next

            Dim newTableQueryColumns As String = ""
            Dim newTableQueryRows As String = ""
            ' Both axes are rebuilt here. The axis without the measure becomes its named set
            ' unioned with a cross join of per-dimension Total members. The measure's axis is
            ' rebuilt with the extended measure list in the measure hierarchy's position.
            Select Case tableAxisIndex
                Case TableAxisIndexEnum.ColumnsIndex
                    ' Without a row axis, no totals row is built and newTableQueryRows stays
                    ' empty, so the script has only a column axis.
                    If strRowPart <> "" Then
                        Dim CPStortedQueryAxisDimensions As New CPStrings
                        Dim rowSetName = ""
                        queryTemp1.ExtractRowDimensions(CPStortedQueryAxisDimensions, False)
                        ' A named set over the row axis text is defined, then the loop adds one
                        ' Total member per row dimension. Each Total sums the current measure over
                        ' that dimension's members drawn from the set by Generate. For [Product]
                        ' this gives MEMBER name AS
                        ' 'Sum(Generate(set,{[Product].CurrentMember}))'.
                        If Not (CPStortedQueryAxisDimensions Is Nothing) AndAlso CPStortedQueryAxisDimensions.Count > 0 Then
                            strTotalSet &= "CubePlayerRowSet"
                            strTotalSet = GetSetUniqueName(strTotalSet, queryTemp1)
                            If strTotalSet = "" Then Exit Sub
                            strWithCurrentMember &= "SET|"
                            strWithCurrentMember &= strTotalSet
                            strWithCurrentMember &= "|"
                            strWithCurrentMember &= "AS|"
                            strWithCurrentMember &= "'|"
                            strWithCurrentMember &= strRowPart
                            strWithCurrentMember &= "|"
                            strWithCurrentMember &= "'|"
                            'first, we need to recalculate all the the totals of these dimensions
                            For ordinal As Integer = 0 To CPStortedQueryAxisDimensions.Count - 1
                                rowSetName = ""
                                ' A member named Total is requested under each dimension. If any
                                ' dimension returns an empty name, the handler ends, so a partial
                                ' set of totals is never used.
                                rowSetName = GetMemberUniqueName(CPStortedQueryAxisDimensions(ordinal), "Total", queryTemp1)
                                If rowSetName = "" Then Exit Sub
                                cpStringsTotalMember.Add(rowSetName)
                                Dim totalFormula As String = ""
                                totalFormula &= "'|"
                                totalFormula &= "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                totalFormula &= "'|"
                                ' Each dimension gets a fresh copy of the formula template, so
                                ' filling in DIMENSION_| and SET_| for one dimension never affects
                                ' the next.
                                totalFormula = Replace(totalFormula, "DIMENSION_|", CPStortedQueryAxisDimensions(ordinal))
                                totalFormula = Replace(totalFormula, "SET_|", strTotalSet)
                                strWith &= "MEMBER|" & rowSetName & "|AS|" & totalFormula
                            Next
                        End If
                        ' The rows become Union(set, totals), which keeps every original row and
                        ' adds one row built from the Total members. Two dimensions give
                        ' CrossJoin({T1},{T2}), and three give
                        ' CrossJoin(CrossJoin({T1},{T2}),{T3}). These pieces carry no | markers.
                        If cpStringsTotalMember.Count > 0 Then
                            newTableQueryRows = ""
                            ' NON EMPTY is only kept when the original query declared it on the
                            ' row axis.
                            If queryTemp1.IsNonEmptyDefinedOnRow Then newTableQueryRows &= "NON EMPTY|"
                            newTableQueryRows &= "Union(" & strTotalSet & ","
                            Select Case cpStringsTotalMember.Count
                                Case 1
                                    newTableQueryRows &= "{"
                                    newTableQueryRows &= cpStringsTotalMember.Item(0)
                                    newTableQueryRows &= "}"
                                Case 2
                                    newTableQueryRows &= "CrossJoin"
                                    newTableQueryRows &= "("
                                    newTableQueryRows &= "{"
                                    newTableQueryRows &= cpStringsTotalMember.Item(0)
                                    newTableQueryRows &= "}"
                                    newTableQueryRows &= ","
                                    newTableQueryRows &= "{"
                                    newTableQueryRows &= cpStringsTotalMember.Item(1)
                                    newTableQueryRows &= "}"
                                    newTableQueryRows &= ")"
                                Case Is > 2
                                    Dim tempRows As String = ""
                                    tempRows &= "CrossJoin"
                                    tempRows &= "("
                                    tempRows &= "{"
                                    tempRows &= cpStringsTotalMember.Item(0)
                                    tempRows &= "}"
                                    tempRows &= ","
                                    tempRows &= "{"
                                    tempRows &= cpStringsTotalMember.Item(1)
                                    tempRows &= "}"
                                    tempRows &= ")"
                                    Dim lastCommaPos As Integer = cpStringsTotalMember.Count - 3
                                    If lastCommaPos >= 0 Then
                                        For iterator As Integer = 2 To cpStringsTotalMember.Count - 1
                                            newTableQueryRows &= "CrossJoin"
                                            newTableQueryRows &= "("
                                        Next
                                        newTableQueryRows &= tempRows
                                        For iterator As Integer = 2 To cpStringsTotalMember.Count - 1
                                            newTableQueryRows &= ","
                                            newTableQueryRows &= "{"
                                            newTableQueryRows &= cpStringsTotalMember.Item(iterator)
                                            newTableQueryRows &= "}"
                                            newTableQueryRows &= ")"
                                        Next
                                    End If
                            End Select
                            newTableQueryRows &= ")|"
                            ' The original row axis's dimension properties are written after the
                            ' Union's closing parenthesis.
                            If strRowPart2 <> "" Then
                                newTableQueryRows &= "DIMENSION PROPERTIES|" & strRowPart2 & "|"
                            End If
                        End If
                    End If
                    ' Rebuilds the column axis with the measure list placed where the measure
                    ' hierarchy sits among the column dimensions. This way the percent member
                    ' appears next to its source within every cross-joined group.
                    If strColumnPart <> "" AndAlso newTableQueryMeasures <> "" Then
                        Dim CPStrtedQueryAxisDimensions As New CPStrings
                        queryTemp1.ExtractColumnDimensions(CPStrtedQueryAxisDimensions, True)
                        newTableQueryColumns = ""

                        If Not (CPStrtedQueryAxisDimensions Is Nothing) AndAlso CPStrtedQueryAxisDimensions.Count > 0 Then
                            If queryTemp1.IsNonEmptyDefinedOnColumn Then newTableQueryColumns &= "NON EMPTY|"
                            Select Case CPStrtedQueryAxisDimensions.Count
                                ' With a single column dimension, the axis is just {measure list}.
                                Case 1
                                    newTableQueryColumns &= "{|"
                                    newTableQueryColumns &= newTableQueryMeasures
                                    newTableQueryColumns &= "|"
                                    newTableQueryColumns &= "}|"
                                Case 2
                                    newTableQueryColumns &= "CrossJoin|"
                                    newTableQueryColumns &= "(|"
                                    Dim dimensionPos As Integer
                                    ' This loop finds the measure hierarchy's index. If the
                                    ' hierarchy is absent, the For loop ends with dimensionPos
                                    ' equal to Count.
                                    For dimensionPos = 0 To CPStrtedQueryAxisDimensions.Count - 1
                                        If CPStrtedQueryAxisDimensions(dimensionPos).Equals(dimension.UniqueName) Then Exit For
                                    Next
                                    ' Position 0 puts {measures} first and the other dimension's
                                    ' extract second. Any other value, including the not-found
                                    ' Count, puts the first dimension's extract before {measures}.
                                    If dimensionPos = 0 Then
                                        newTableQueryColumns &= "{|"
                                        newTableQueryColumns &= newTableQueryMeasures
                                        newTableQueryColumns &= "|"
                                        newTableQueryColumns &= "}|"
                                        newTableQueryColumns &= ",|"
                                        newTableQueryColumns &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(CPStrtedQueryAxisDimensions(CPStrtedQueryAxisDimensions.Count - 1))
                                    Else
                                        newTableQueryColumns &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(CPStrtedQueryAxisDimensions(0))
                                        newTableQueryColumns &= ",|"
                                        newTableQueryColumns &= "{|"
                                        newTableQueryColumns &= newTableQueryMeasures
                                        newTableQueryColumns &= "|"
                                        newTableQueryColumns &= "}|"
                                    End If
                                    newTableQueryColumns &= ")|"
                                Case Is > 2
                                    Dim dimensionPos As Integer
                                    For dimensionPos = 0 To CPStrtedQueryAxisDimensions.Count - 1
                                        If CPStrtedQueryAxisDimensions(dimensionPos).Equals(dimension.UniqueName) Then Exit For
                                    Next
                                    Dim strDimensionForNewQuery As String = ""
                                    ' Position 0 gives CrossJoin({measures},E(d1,...,dn)). The
                                    ' remaining dimension names are joined with commas and passed
                                    ' to GetExtractString as a single argument.
                                    If dimensionPos = 0 Then
                                        newTableQueryColumns &= "CrossJoin|"
                                        newTableQueryColumns &= "(|"
                                        newTableQueryColumns &= "{|"
                                        newTableQueryColumns &= newTableQueryMeasures
                                        newTableQueryColumns &= "|"
                                        newTableQueryColumns &= "}|"
                                        newTableQueryColumns &= ",|"
                                        For iterator As Integer = 1 To CPStrtedQueryAxisDimensions.Count - 1
                                            If strDimensionForNewQuery <> "" Then strDimensionForNewQuery &= ","
                                            strDimensionForNewQuery &= CPStrtedQueryAxisDimensions(iterator)
                                        Next
                                        newTableQueryColumns &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(strDimensionForNewQuery)
                                        newTableQueryColumns &= ")|"
                                    ElseIf dimensionPos = CPStrtedQueryAxisDimensions.Count - 1 Then
                                        newTableQueryColumns &= "CrossJoin|"
                                        newTableQueryColumns &= "(|"
                                        For iterator As Integer = 0 To CPStrtedQueryAxisDimensions.Count - 2
                                            If strDimensionForNewQuery <> "" Then strDimensionForNewQuery &= ","
                                            strDimensionForNewQuery &= CPStrtedQueryAxisDimensions(iterator)
                                        Next
                                        newTableQueryColumns &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(strDimensionForNewQuery)
                                        newTableQueryColumns &= ",|"
                                        newTableQueryColumns &= "{|"
                                        newTableQueryColumns &= newTableQueryMeasures
                                        newTableQueryColumns &= "|"
                                        newTableQueryColumns &= "}|"
                                        newTableQueryColumns &= ")|"
                                    Else
                                        ' Any other position, including not found, wraps one level
                                        ' per dimension and substitutes {measures} for the
                                        ' matching dimension. For [Product],[Measures],[Time] this
                                        ' gives
                                        ' CrossJoin(CrossJoin(E(Product),{measures}),E(Time)).
                                        Dim strDimensionPos0 As String = ""
                                        strDimensionPos0 &= "CrossJoin|"
                                        strDimensionPos0 &= "(|"
                                        strDimensionPos0 &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(CPStrtedQueryAxisDimensions(0))
                                        strDimensionPos0 &= ",|"
                                        If dimensionPos = 1 Then
                                            strDimensionPos0 &= "{|"
                                            strDimensionPos0 &= newTableQueryMeasures
                                            strDimensionPos0 &= "|"
                                            strDimensionPos0 &= "}|"
                                        Else
                                            strDimensionPos0 &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(CPStrtedQueryAxisDimensions(1))
                                        End If
                                        strDimensionPos0 &= ")|"
                                        Dim lastCommaPos As Integer = CPStrtedQueryAxisDimensions.Count - 3
                                        If lastCommaPos >= 0 Then
                                            For iterator As Integer = 2 To CPStrtedQueryAxisDimensions.Count - 1
                                                newTableQueryColumns &= "CrossJoin|"
                                                newTableQueryColumns &= "(|"
                                            Next
                                            newTableQueryColumns &= strDimensionPos0
                                            For iterator As Integer = 2 To CPStrtedQueryAxisDimensions.Count - 1
                                                strDimensionForNewQuery = CPStrtedQueryAxisDimensions(iterator)
                                                newTableQueryColumns &= ",|"
                                                If strDimensionForNewQuery.Equals(dimension.UniqueName) Then
                                                    newTableQueryColumns &= "{|"
                                                    newTableQueryColumns &= newTableQueryMeasures
                                                    newTableQueryColumns &= "|"
                                                    newTableQueryColumns &= "}|"
                                                Else
                                                    newTableQueryColumns &= queryTemp1.QueryAxisObjects.Item(0).GetExtractString(strDimensionForNewQuery)
                                                End If
                                                newTableQueryColumns &= ")|"
                                            Next
                                        End If
                                    End If
                            End Select
                            ' Dimension properties are appended only when some column axis text
                            ' was produced.
                            If newTableQueryColumns <> "" AndAlso strColumnPart2 <> "" Then
                                newTableQueryColumns &= "DIMENSION PROPERTIES|"
                                newTableQueryColumns &= strColumnPart2
                                newTableQueryColumns &= "|"
                            End If
                        End If
                    End If
                ' Mirrors the column case with the axes swapped. The column axis becomes a named
                ' set unioned with a column of Total members, and the rows are rebuilt around the
                ' measure list using axis item 1.
                Case TableAxisIndexEnum.RowsIndex
                    If strColumnPart <> "" Then
                        Dim CPStortedQueryAxisDimensions As New CPStrings
                        Dim cubeSetName As String = ""
                        queryTemp1.ExtractColumnDimensions(CPStortedQueryAxisDimensions, False)
                        If Not (CPStortedQueryAxisDimensions Is Nothing) AndAlso CPStortedQueryAxisDimensions.Count > 0 Then
                            strTotalSet &= "CubePlayerColumnSet"
                            strTotalSet = GetSetUniqueName(strTotalSet, queryTemp1)
                            If strTotalSet = "" Then Exit Sub
                            strWithCurrentMember &= "SET|"
                            strWithCurrentMember &= strTotalSet
                            strWithCurrentMember &= "|"
                            strWithCurrentMember &= "AS|"
                            strWithCurrentMember &= "'|"
                            strWithCurrentMember &= strColumnPart
                            strWithCurrentMember &= "|"
                            strWithCurrentMember &= "'|"

                            'first, we need to recalculate all the the totals of these dimensions
                            For ordinal As Integer = 0 To CPStortedQueryAxisDimensions.Count - 1
                                cubeSetName = ""
                                ' Same Total-member rule as for rows. Each column dimension needs
                                ' a non-empty name, and each Total sums the current measure over
                                ' that dimension's members within the column set.
                                cubeSetName = GetMemberUniqueName(CPStortedQueryAxisDimensions(ordinal), "Total", queryTemp1)
                                If cubeSetName = "" Then Exit Sub
                                cpStringsTotalMember.Add(cubeSetName)
                                Dim totalFormula As String = ""
                                totalFormula &= "'|"
                                totalFormula &= "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                totalFormula &= "'|"
                                totalFormula = Replace(totalFormula, "DIMENSION_|", CPStortedQueryAxisDimensions(ordinal))
                                totalFormula = Replace(totalFormula, "SET_|", strTotalSet)
                                strWith &= "MEMBER|" & cubeSetName & "|AS|" & totalFormula
                            Next
                        End If
                        ' The column axis is only written when Total members exist. If the column
                        ' dimension list came back empty, newTableQueryColumns stays empty and the
                        ' check after this block ends the handler.
                        If cpStringsTotalMember.Count > 0 Then
                            newTableQueryColumns = ""
                            If queryTemp1.IsNonEmptyDefinedOnColumn Then newTableQueryColumns &= "NON EMPTY|"
                            newTableQueryColumns &= "Union(" & strTotalSet & ","
                            Select Case cpStringsTotalMember.Count
                                Case 1
                                    newTableQueryColumns &= "{"
                                    newTableQueryColumns &= cpStringsTotalMember.Item(0)
                                    newTableQueryColumns &= "}"
                                Case 2
                                    newTableQueryColumns &= "CrossJoin"
                                    newTableQueryColumns &= "("
                                    newTableQueryColumns &= "{"
                                    newTableQueryColumns &= cpStringsTotalMember.Item(0)
                                    newTableQueryColumns &= "}"
                                    newTableQueryColumns &= ","
                                    newTableQueryColumns &= "{"
                                    newTableQueryColumns &= cpStringsTotalMember.Item(1)
                                    newTableQueryColumns &= "}"
                                    newTableQueryColumns &= ")"
                                Case Is > 2
                                    Dim tempRows As String = ""
                                    tempRows &= "CrossJoin"
                                    tempRows &= "("
                                    tempRows &= "{"
                                    tempRows &= cpStringsTotalMember.Item(0)
                                    tempRows &= "}"
                                    tempRows &= ","
                                    tempRows &= "{"
                                    tempRows &= cpStringsTotalMember.Item(1)
                                    tempRows &= "}"
                                    tempRows &= ")"
                                    Dim lastCommaPos As Integer = cpStringsTotalMember.Count - 3
                                    If lastCommaPos >= 0 Then
                                        For iterator As Integer = 2 To cpStringsTotalMember.Count - 1
                                            newTableQueryColumns &= "CrossJoin"
                                            newTableQueryColumns &= "("
                                        Next
                                        newTableQueryColumns &= tempRows
                                        For iterator As Integer = 2 To cpStringsTotalMember.Count - 1
                                            newTableQueryColumns &= ","
                                            newTableQueryColumns &= "{"
                                            newTableQueryColumns &= cpStringsTotalMember.Item(iterator)
                                            newTableQueryColumns &= "}"
                                            newTableQueryColumns &= ")"
                                        Next
                                    End If
                            End Select

                            newTableQueryColumns &= ")|"
                            If strColumnPart2 <> "" Then
                                newTableQueryColumns &= "DIMENSION PROPERTIES|"
                                newTableQueryColumns &= strColumnPart2
                                newTableQueryColumns &= "|"
                            End If
                        End If
                    End If
                    ' Rows are rebuilt around the measure list with the same position rules as the
                    ' column case. The extract strings come from axis item 1, and NON EMPTY is
                    ' taken from the original row axis.
                    If strRowPart <> "" AndAlso newTableQueryMeasures <> "" Then
                        Dim rowAxisDimensions As New CPStrings
                        queryTemp1.ExtractRowDimensions(rowAxisDimensions, True)
                        newTableQueryRows = ""
                        If Not (rowAxisDimensions Is Nothing) AndAlso rowAxisDimensions.Count > 0 Then
                            If queryTemp1.IsNonEmptyDefinedOnRow Then newTableQueryRows &= "NON EMPTY|"
                            Select Case rowAxisDimensions.Count
                                Case 1
                                    newTableQueryRows &= "{|"
                                    newTableQueryRows &= newTableQueryMeasures
                                    newTableQueryRows &= "|"
                                    newTableQueryRows &= "}|"
                                Case 2
                                    newTableQueryRows &= "CrossJoin|"
                                    newTableQueryRows &= "(|"
                                    Dim dimensionPos As Integer
                                    For dimensionPos = 0 To rowAxisDimensions.Count - 1
                                        If rowAxisDimensions(dimensionPos).Equals(dimension.UniqueName) Then Exit For
                                    Next
                                    If dimensionPos = 0 Then
                                        newTableQueryRows &= "{|"
                                        newTableQueryRows &= newTableQueryMeasures
                                        newTableQueryRows &= "|"
                                        newTableQueryRows &= "}|"
                                        newTableQueryRows &= ",|"
                                        newTableQueryRows &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(rowAxisDimensions(rowAxisDimensions.Count - 1))
                                    Else
                                        newTableQueryRows &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(rowAxisDimensions(0))
                                        newTableQueryRows &= ",|"
                                        newTableQueryRows &= "{|"
                                        newTableQueryRows &= newTableQueryMeasures
                                        newTableQueryRows &= "|"
                                        newTableQueryRows &= "}|"
                                    End If
                                    newTableQueryRows &= ")|"
                                Case Is > 2
                                    Dim dimensionPos As Integer
                                    For dimensionPos = 0 To rowAxisDimensions.Count - 1
                                        If rowAxisDimensions(dimensionPos).Equals(dimension.UniqueName) Then Exit For
                                    Next
                                    Dim strDimensionForNewQuery As String = ""
                                    If dimensionPos = 0 Then
                                        newTableQueryRows &= "CrossJoin|"
                                        newTableQueryRows &= "(|"
                                        newTableQueryRows &= "{|"
                                        newTableQueryRows &= newTableQueryMeasures
                                        newTableQueryRows &= "|"
                                        newTableQueryRows &= "}|"
                                        newTableQueryRows &= ",|"
                                        For iterator As Integer = 1 To rowAxisDimensions.Count - 1
                                            If strDimensionForNewQuery <> "" Then strDimensionForNewQuery &= ","
                                            strDimensionForNewQuery &= rowAxisDimensions(iterator)
                                        Next
                                        newTableQueryRows &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(strDimensionForNewQuery)
                                        newTableQueryRows &= ")|"
                                    ElseIf dimensionPos = rowAxisDimensions.Count - 1 Then
                                        newTableQueryRows &= "CrossJoin|"
                                        newTableQueryRows &= "(|"
                                        For iterator As Integer = 0 To rowAxisDimensions.Count - 2
                                            If strDimensionForNewQuery <> "" Then strDimensionForNewQuery &= ","
                                            strDimensionForNewQuery &= rowAxisDimensions(iterator)
                                        Next
                                        newTableQueryRows &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(strDimensionForNewQuery)
                                        newTableQueryRows &= ",|"
                                        newTableQueryRows &= "{|"
                                        newTableQueryRows &= newTableQueryMeasures
                                        newTableQueryRows &= "|"
                                        newTableQueryRows &= "}|"
                                        newTableQueryRows &= ")|"
                                    Else
                                        Dim strDimensionPos0 As String = ""
                                        strDimensionPos0 &= "CrossJoin|"
                                        strDimensionPos0 &= "(|"
                                        strDimensionPos0 &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(rowAxisDimensions(0))
                                        strDimensionPos0 &= ",|"
                                        If dimensionPos = 1 Then
                                            strDimensionPos0 &= "{|"
                                            strDimensionPos0 &= newTableQueryMeasures
                                            strDimensionPos0 &= "|"
                                            strDimensionPos0 &= "}|"
                                        Else
                                            strDimensionPos0 &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(rowAxisDimensions(1))
                                        End If
                                        strDimensionPos0 &= ")|"
                                        Dim lastCommaPos As Integer = rowAxisDimensions.Count - 3
                                        If lastCommaPos >= 0 Then
                                            For iterator As Integer = 2 To rowAxisDimensions.Count - 1
                                                newTableQueryRows &= "CrossJoin|"
                                                newTableQueryRows &= "(|"
                                            Next
                                            newTableQueryRows &= strDimensionPos0
                                            For iterator As Integer = 2 To rowAxisDimensions.Count - 1
                                                strDimensionForNewQuery = rowAxisDimensions(iterator)
                                                newTableQueryRows &= ",|"
                                                If strDimensionForNewQuery.Equals(dimension.UniqueName) Then
                                                    newTableQueryRows &= "{|"
                                                    newTableQueryRows &= newTableQueryMeasures
                                                    newTableQueryRows &= "|"
                                                    newTableQueryRows &= "}|"
                                                Else
                                                    newTableQueryRows &= queryTemp1.QueryAxisObjects.Item(1).GetExtractString(strDimensionForNewQuery)
                                                End If
                                                newTableQueryRows &= ")|"
                                            Next
                                        End If
                                    End If
                            End Select
                            If newTableQueryRows <> "" AndAlso strRowPart2 <> "" Then
                                newTableQueryRows &= "DIMENSION PROPERTIES|"
                                newTableQueryRows &= strRowPart2
                                newTableQueryRows &= "|"
                            End If
                        End If
                    End If
            End Select

            ' Both branches must produce a column axis, so a script is never sent with rows alone.
            If newTableQueryColumns = "" Then Exit Sub

            'if we have calculation - in with clause
            Dim calculatedMembers As String = ""
            ' Add the With Clause
            If queryTemp1.WithClause <> "" Then
                ' The WITH parts go in this order: the original calculations, the denominator
                ' sets, the Total members and then the percent member. Sets therefore come before
                ' the members whose formulas name them, and WITH| is written only once, by
                ' whichever part comes first.
                calculatedMembers &= "WITH|" & queryTemp1.WithClause & "|"
            End If
            If strWithCurrentMember <> "" Then
                If calculatedMembers = "" Then calculatedMembers &= "WITH|"
                calculatedMembers &= strWithCurrentMember & "|"
            End If
            If strWith <> "" Then
                If calculatedMembers = "" Then calculatedMembers &= "WITH|"
                calculatedMembers &= strWith & "|"
            End If
            If expression <> "" Then
                If calculatedMembers = "" Then calculatedMembers &= "WITH|"
                calculatedMembers &= expression & "|"
            End If

            'Build the Mdx

            'Add the With Clause
            If calculatedMembers <> "" Then
                ' GetWithMdx receives the whole |-marked WITH text, and its return value replaces
                ' that text.
                calculatedMembers = GetWithMdx(calculatedMembers)
            End If

            ' The script continues as SELECT columns ON AXIS(0), then rows ON AXIS(1) when
            ' present, then FROM the source cube, then the original WHERE clause.
            scriptBuffer = calculatedMembers

            ' Add the Column Axis
            scriptBuffer &= "SELECT|" & newTableQueryColumns
            scriptBuffer &= "|"

            ' Add the Rows Axis
            scriptBuffer &= "ON AXIS(0)|"
            ' The row axis is optional. When no row text was built, the SELECT has a single axis.
            If newTableQueryRows <> "" Then
                scriptBuffer &= ",|"
                scriptBuffer &= newTableQueryRows
                scriptBuffer &= "|"
                scriptBuffer &= "ON AXIS(1)|"
            End If

            ' Add the From Clause
            scriptBuffer &= "FROM|" & queryTemp1.CubeName & "|"

            ' Add the Where Clause
            If queryTemp1.WhereClause <> "" Then
                ' The original slicer is kept, so the percent is computed under the same WHERE
                ' filter as the source table.
                scriptBuffer &= "WHERE|" & queryTemp1.WhereClause
            End If

            ' OptimizeMdxCommand runs before the CELL PROPERTIES clause is added. That clause is
            ' joined with vbCrLf rather than | markers and is never passed through it.
            scriptBuffer = CommonRoutines.OptimizeMdxCommand(scriptBuffer)

            ' Add the cell properties clause
            If queryTemp1.CellPropertiesClause <> "" Then
                scriptBuffer &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & queryTemp1.CellPropertiesClause
            End If

            ' The previous history object is dropped and replaced, so mvarQueryInternalBase only
            ' records the latest percent command.
            If Not Me.mvarQueryInternalBase Is Nothing Then
                Me.mvarQueryInternalBase = Nothing
            End If

            'create query history
            Me.mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(Me.mvarQueryHistories.Parent, 26)
            ' The short name strips [Measures], every dot and every bracket. For [Measures].[Sales
            ' Amount], the steps give .[Sales Amount], then [Sales Amount], then Sales Amount.
            Me.mvarQueryInternalBase.ShortName = Replace(measureName, "[Measures]", "")

            Me.mvarQueryInternalBase.ShortName = Replace(Me.mvarQueryInternalBase.ShortName, ".", "")
            Me.mvarQueryInternalBase.ShortName = Replace(Me.mvarQueryInternalBase.ShortName, "[", "")
            Me.mvarQueryInternalBase.ShortName = Replace(Me.mvarQueryInternalBase.ShortName, "]", "")
            Me.mvarQueryInternalBase.ItemUniqueName = measureName
            ' The friendly name is the localized label followed by the short name in parentheses,
            ' for example label(Sales Amount).
            Me.mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_PERCENT_IN_SET_CALCULATIONS _
                & "(" _
                & Me.mvarQueryInternalBase.ShortName _
                & ")"

            ' Only when TestingMod_SumAndAverage is set and the source result has table operations
            ' is the script saved as the new base, both in the style and in
            ' TableOperationsBaseMDX. After that it is passed through
            ' AdditionalRowsAndColumnsCalculation with the same sender and event arguments.
            If TestingMod_SumAndAverage Then

                'execute the query locally
                If queryTemp1.TableOperationsList.Count > 0 Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", scriptBuffer)
                    TableOperationsBaseMDX = scriptBuffer
                    scriptBuffer = AdditionalRowsAndColumnsCalculation(sender, e, queryTemp1, scriptBuffer)
                End If


            End If

            ' If the script is empty after the previous step, nothing is executed. Otherwise
            ' ExecuteInternalQuery runs it with False as its second argument.
            If scriptBuffer <> "" Then
                ExecuteInternalQuery(scriptBuffer, False)
                'end of execute locally
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#End Region
#End Region

End Class
End Namespace
