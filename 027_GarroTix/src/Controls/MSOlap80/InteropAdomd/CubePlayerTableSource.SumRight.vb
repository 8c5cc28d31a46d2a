' Builds a variant of the current query whose column axis also shows summed values. It reads one
' recorded table operation to find the hierarchy to total, then rebuilds axis 0 as a Union of the
' existing column set with a CrossJoin of calculated members. Axis 1, the cube, WHERE and CELL
' PROPERTIES are carried over unchanged. Query text is built as "|"-separated pieces, which
' CommonRoutines.OptimizeMdxCommand turns into the final command. The column set is named before
' the members because their formulas refer to it, and that name is kept in CPcolumnSetCreatedName
' so a later call reuses it. IndexKK chooses the operation, mvarCurrentCube resolves its
' hierarchy, and mvarQueryInternalBase receives the new history step.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Strings
Imports GarroTix.Shapes
Imports GarroTix.StringFunctions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

        ''' <summary>
        ''' Returns a new MDX query whose axis 0 is the current column set unioned with per-measure
        ''' sum members and "Total" members. It returns the mdx passed in unchanged when inputs are
        ''' missing, a unique name cannot be made or an exception occurs. On success it also
        ''' replaces the pending history step.
        ''' </summary>
        Public Function OnSumRight_Only(ByVal sender As Object, ByVal e As System.EventArgs, ByVal qtr As QueryTableResult, ByVal mdx As String) As String

            ' Filled from field 1 of the operation. Besides gating the build, it only feeds the
            ' history step's ItemUniqueName and ShortName at the end.
            Dim col As String = ""
            ' First holds field 2 of the operation, which must be non-empty. Inside the member
            ' loops it is reused for each generated sum member name.
            Dim col_NONAME As String = ""
            Dim withClause As String = ""
            ' -1 is a sentinel meaning no operation was parsed. A parsed record always sets it to
            ' one of the three enum values.
            Dim axisIndex As TableAxisIndexEnum = -1

            ' With no qtr passed, the QueryTableResult of this source is used.
            If qtr Is Nothing Then qtr = QueryTableResult

            ' Without measures no sum member can be built.
            If qtr.QueryMeasures Is Nothing Then Return mdx
            If qtr.QueryMeasures.Count <= 0 Then Return mdx

            ' Resolved from field 3 of the operation. It decides which column hierarchy gets
            ' per-measure sum members and which ones get "Total" members.
            Dim dimensionNow As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing

            ' From here on any exception is caught and the caller gets mdx back, including an
            ' index read past the end of the split fields. The measure checks above sit outside
            ' this block, so a qtr that is still Nothing after the fallback fails there and the
            ' exception reaches the caller.
            Try

                ' The list is read at IndexKK without a bounds check, so an IndexKK past the end
                ' throws and the Catch returns mdx.
                If qtr.TableOperationsList Is Nothing Then Return mdx
                If qtr.TableOperationsList.Count < 1 Then Return mdx

                ' Each TableOperationsList entry holds fields joined by "||||". Field 1 is the
                ' column unique name, field 2 the column without name, field 3 the hierarchy
                ' string and field 4 the axis name. Field 0 is not read here.
                Const firstSeparator As String = "||||"

                ' IndexKK picks which recorded operation drives this query.
                Dim tableOprs As String = qtr.TableOperationsList(IndexKK)


                ' Split on the four-character separator. A record with fewer than five fields
                ' makes one of the reads below throw, which ends in the Catch returning mdx.
                Dim tableOpr() As String = Split(tableOprs, firstSeparator)
                If tableOpr.Length > 0 Then
                    col = tableOpr(1)
                    col_NONAME = tableOpr(2)
                    dimensionNow = mvarCurrentCube.GetHeirarchyFromString(tableOpr(3))
                    ' Column axis is the default; only the exact names in field 4 change it, so an
                    ' unknown name still counts as a column operation.
                    axisIndex = TableAxisIndexEnum.AxisIndexColumn
                    If tableOpr(4) = "AxisIndexColumn" Then axisIndex = TableAxisIndexEnum.AxisIndexColumn
                    If tableOpr(4) = "AxisIndexRow" Then axisIndex = TableAxisIndexEnum.AxisIndexRow
                    If tableOpr(4) = "AxisIndexFilter" Then axisIndex = TableAxisIndexEnum.AxisIndexFilter
                End If
                ' These checks run in order and each returns mdx untouched. An operation must
                ' supply a hierarchy, a column and a column without name before any query text is
                ' built.
                If dimensionNow Is Nothing Then Return mdx
                If col = "" Then Return mdx
                If col_NONAME = "" Then Return mdx
                ' After a record is parsed axisIndex is never -1, so this check only fires when
                ' Split produced no fields.
                If axisIndex = -1 Then Return mdx

                ' Row axis text without DIMENSION PROPERTIES. It stays empty when the query has
                ' fewer than two axes, and then the new query has only axis 0.
                Dim onRowsClause As String = ""
                Dim onColumnsClause_NONAME As String = ""
                Dim RowDimensionProperties As String = ""
                Dim DimensionProperties As String = ""

                ' Axis 0 gives the column set and axis 1 the row set, both without DIMENSION
                ' PROPERTIES. The properties are kept apart so they can be appended after each
                ' rebuilt set.
                If qtr.QueryAxisObjects.Count > 0 Then
                    ' Only this property-free text is reused. It becomes the body of a newly
                    ' defined set or, when a set already exists, the Union's first argument.
                    onColumnsClause_NONAME = qtr.QueryAxisObjects(0).NoDimensionPropertiesString
                    DimensionProperties &= qtr.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If
                ' The row axis is read only when a second axis object exists. Otherwise
                ' SelectAxisClause stays empty and the new query has no AXIS(1).
                If qtr.QueryAxisObjects.Count > 1 Then
                    onRowsClause = qtr.QueryAxisObjects(1).NoDimensionPropertiesString
                    RowDimensionProperties &= qtr.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                ' Final axis 0 text. It stays empty for the filter axis or when nothing was added,
                ' and that empty value is what makes the method return mdx.
                Dim onColumnsClause As String = ""
                Dim SelectAxisClause As String = ""
                Dim WithMembers As String = ""
                Dim WithSets As String = ""
                ' True when a set from an earlier call is reused. It switches the Union's first
                ' argument from the set name to the column text.
                Dim definedColumnSet As Boolean = False
                ' Set only when a fresh set is defined in this call. It is copied to
                ' CPcolumnSetCreatedName after a successful build, never on an early return.
                Dim newColumnSetName As String = ""

                ' There is no Case for AxisIndexFilter, so a filter operation builds nothing and
                ' reaches the early return below.
                Select Case axisIndex
                    Case TableAxisIndexEnum.AxisIndexColumn
                        ' The row axis is carried over as it was, with its NON EMPTY flag and
                        ' properties restored.
                        If onRowsClause <> "" Then
                            ' The pieces go NON EMPTY, set, DIMENSION PROPERTIES, each ending in
                            ' "|". Once the clause is placed in the SELECT, the properties come
                            ' before ON AXIS(1).
                            SelectAxisClause = ""
                            If qtr.IsNonEmptyDefinedOnRow Then SelectAxisClause &= "NON EMPTY|"
                            SelectAxisClause &= onRowsClause & "|"
                            If RowDimensionProperties <> "" Then
                                SelectAxisClause &= "DIMENSION PROPERTIES|"
                                SelectAxisClause &= RowDimensionProperties & "|"
                            End If
                        End If
                        ' Without column text there is nothing to union with. The column axis then
                        ' stays empty and the method returns mdx.
                        If onColumnsClause_NONAME <> "" Then
                            ' Both CPStrings lists are local to this branch. dim_d_uniques is
                            ' filled by qtr, and addedColumns collects one axis entry per
                            ' hierarchy.
                            Dim dim_d_uniques As New CPStrings
                            Dim addedMember As String = ""
                            Dim addedSetName As String = ""
                            Dim addedColumns As New CPStrings
                            Dim addedSet As String = ""
                            ' Fills dim_d_uniques with the names that the loop compares against
                            ' dimensionNow.UniqueName. The loop adds exactly one entry to
                            ' addedColumns per name, in this order.
                            qtr.ExtractColumnDimensions(dim_d_uniques, True)
                            Dim columnMeasures_ColsEXTRACT As String = ""
                            ' This expression is placed as the second argument of Extract in every
                            ' sum member formula, so it decides which hierarchies the summed
                            ' tuples keep.
                            columnMeasures_ColsEXTRACT = qtr.ExtractColumnExtractExpression(False)
                            If Not dim_d_uniques Is Nothing AndAlso dim_d_uniques.Count > 0 Then
                                ' When a set exists from an earlier call, its name is reused and
                                ' no SET text is written. The formulas below then refer to that
                                ' earlier name.
                                If CPcolumnSetCreated Then
                                    addedSetName = CPcolumnSetCreatedName
                                    addedSet = ""
                                    definedColumnSet = True
                                Else
                                    ' The fixed base name goes to GetSetUniqueName, and its result
                                    ' is the name actually used in the set text and the formulas.
                                    addedSetName &= "CubePlayerΣColumnSet"
                                    ' GetSetUniqueName returning "" aborts the whole build with
                                    ' the original mdx.
                                    addedSetName = GetSetUniqueName(addedSetName, qtr)
                                    If addedSetName = "" Then Return mdx
                                    newColumnSetName = addedSetName
                                    ' Set text is "SET|name|AS|'|<column expression>|'|", with the
                                    ' expression quoted. It is the column axis without its
                                    ' DIMENSION PROPERTIES.
                                    addedSet &= "SET|"
                                    addedSet &= addedSetName & "|"
                                    addedSet &= "AS|"
                                    addedSet &= "'|"
                                    addedSet &= onColumnsClause_NONAME & "|"
                                    addedSet &= "'|"
                                End If
                                ' One pass per column hierarchy. A single empty member name
                                ' anywhere returns mdx, so the rebuilt axis is produced either
                                ' whole or not at all.
                                For i As Integer = 0 To dim_d_uniques.Count - 1
                                    addedMember = ""
                                    col_NONAME = ""
                                    ' The hierarchy named by the selected operation gets one sum
                                    ' member per measure. Every other column hierarchy gets a
                                    ' single "Total" member, so each hierarchy adds exactly one
                                    ' entry to addedColumns.
                                    If dimensionNow.UniqueName.Equals(dim_d_uniques(i)) Then
                                        ' Measures are visited in qtr.QueryMeasures order, which
                                        ' sets the order of the sum members inside this
                                        ' hierarchy's entry.
                                        For Each qm As QueryMeasure In qtr.QueryMeasures
                                            col_NONAME = ""
                                            ' An empty name from GetSumMemberUniqueName for any
                                            ' measure aborts with the original mdx, even if other
                                            ' members were already built.
                                            col_NONAME = GetSumMemberUniqueName(dim_d_uniques(i), qm.MeasureCaption, SUMA_STRING, qtr)
                                            If col_NONAME = "" Then Return mdx
                                            ' Formula text for one measure, wrapped in "'|" pieces
                                            ' like the set text.
                                            Dim SUM_LNKSET_MES As String = ""
                                            SUM_LNKSET_MES &= "'|"
                                            ' For set name S, extract expression E and measure
                                            ' [Measures].[Sales], this becomes "'|Sum(Extract(S,
                                            ' E), [Measures].[Sales])'|". The "|" pieces stay as
                                            ' separators until OptimizeMdxCommand runs.
                                            SUM_LNKSET_MES &= "Sum(Extract(SET_|, " & columnMeasures_ColsEXTRACT & "), MEASURE_|)"
                                            SUM_LNKSET_MES &= "'|"
                                            ' MEASURE_| takes the measure's unique name, while the
                                            ' caption only shapes the member's name. When the set
                                            ' is reused, SET_| takes CPcolumnSetCreatedName.
                                            SUM_LNKSET_MES = Replace(SUM_LNKSET_MES, "MEASURE_|", qm.MeasureName)
                                            SUM_LNKSET_MES = Replace(SUM_LNKSET_MES, "SET_|", addedSetName)
                                            ' Each entry is "MEMBER|name|AS|" followed by its
                                            ' quoted formula. Entries simply follow one another in
                                            ' WithMembers.
                                            WithMembers &= "MEMBER|" & col_NONAME & "|AS|" & SUM_LNKSET_MES

                                            ' FORMAT_STRING is written only for Analysis2005 and
                                            ' only when the measure has one. It follows the quoted
                                            ' formula, so it binds to this member.
                                            If qtr.SelectedCube.ServerType = OlapServerType.Analysis2005 Then
                                                If Not qm.FormatString = "" Then
                                                    WithMembers &= ",FORMAT_STRING= '" & qm.FormatString & "'"
                                                End If
                                            End If


                                            ' The sum members of the selected hierarchy are
                                            ' comma-joined into one entry, so they form a single
                                            ' set inside the CrossJoin.
                                            If Not addedMember = "" Then addedMember &= ","
                                            addedMember &= col_NONAME
                                        Next
                                        ' For two measures whose sum members are S1 and S2, this
                                        ' entry is "S1,S2". The axis code below wraps it as
                                        ' "{S1,S2}".
                                        addedColumns.Add(addedMember)
                                    Else
                                        ' An empty "Total" member name aborts with the original
                                        ' mdx.
                                        addedMember = GetMemberUniqueName(dim_d_uniques(i), "Total", qtr)
                                        If addedMember = "" Then Return mdx
                                        ' The "Total" name is this hierarchy's axis entry, and its
                                        ' formula is built next.
                                        addedColumns.Add(addedMember)
                                        Dim SUM_LNKSET As String = ""
                                        ' Analysis2000 sums the set through Generate over the
                                        ' current member of that hierarchy; Analysis2005 uses
                                        ' Aggregate over the set. Only these two server types get
                                        ' a formula.
                                        Select Case qtr.SelectedCube.ServerType
                                            Case OlapServerType.Analysis2000
                                                SUM_LNKSET &= "'|"
                                                SUM_LNKSET &= "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                                SUM_LNKSET &= "'|"
                                                ' For hierarchy H and set S this gives
                                                ' "'|Sum(Generate(S,{H.CurrentMember}))'|".
                                                SUM_LNKSET = Replace(SUM_LNKSET, "DIMENSION_|", dim_d_uniques(i))
                                                SUM_LNKSET = Replace(SUM_LNKSET, "SET_|", addedSetName)
                                            Case OlapServerType.Analysis2005
                                                SUM_LNKSET &= "'|"
                                                SUM_LNKSET &= "Aggregate(SET_|)"
                                                SUM_LNKSET &= "'|"
                                                ' The Aggregate template has no DIMENSION_|
                                                ' placeholder, so only the set name changes, giving
                                                ' "'|Aggregate(S)'|".
                                                SUM_LNKSET = Replace(SUM_LNKSET, "DIMENSION_|", dim_d_uniques(i))
                                                SUM_LNKSET = Replace(SUM_LNKSET, "SET_|", addedSetName)
                                        End Select

                                        WithMembers &= "MEMBER|" & addedMember & "|AS|" & SUM_LNKSET
                                    End If
                                Next
                            End If
                            ' A reused set leaves addedSet empty, so WITH then holds only the new
                            ' members.
                            If Not addedSet = "" Then WithSets &= addedSet
                            ' The count equals dim_d_uniques.Count when the loop finishes, because
                            ' each pass either adds exactly one entry or returns.
                            If addedColumns.Count > 0 Then
                                onColumnsClause = ""
                                ' NON EMPTY is copied from the original column axis and applies to
                                ' the whole Union.
                                If qtr.IsNonEmptyDefinedOnColumn Then onColumnsClause &= "NON EMPTY|"


                                ' The Union's first argument is the current column set; the
                                ' CrossJoin of added members is its second.
                                If definedColumnSet AndAlso Not onColumnsClause_NONAME = "" Then
                                    ' The set already exists from an earlier call, so the column
                                    ' text itself is the first argument.
                                    onColumnsClause &= "Union(" & onColumnsClause_NONAME & ","
                                Else
                                    ' A freshly defined set is referenced by name. Its body is the
                                    ' same column text, so both paths union the same columns.
                                    onColumnsClause &= "Union(" & addedSetName & ","
                                End If


                                ' The added entries are nested left to right in dim_d_uniques
                                ' order. For four entries A, B, C, D the text is
                                ' "CrossJoin(CrossJoin(CrossJoin({A},{B}),{C}),{D})". One entry is
                                ' just "{A}".
                                Select Case addedColumns.Count

                                    ' A single column hierarchy needs no CrossJoin, so its entry
                                    ' is braced directly.
                                    Case 1
                                        onColumnsClause &= "{"
                                        onColumnsClause &= addedColumns(0)
                                        onColumnsClause &= "}"
                                    ' For two entries A and B this writes "CrossJoin({A},{B})".
                                    Case 2
                                        onColumnsClause &= "CrossJoin"
                                        onColumnsClause &= "("
                                        onColumnsClause &= "{"
                                        onColumnsClause &= addedColumns(0)
                                        onColumnsClause &= "}"

                                        onColumnsClause &= ","

                                        onColumnsClause &= "{"
                                        onColumnsClause &= addedColumns(1)
                                        onColumnsClause &= "}"

                                        onColumnsClause &= ")"

                                    Case Is > 2
                                        ' mm holds the innermost CrossJoin of the first two
                                        ' entries. Every further entry wraps it from outside.
                                        Dim mm As String = ""
                                        mm &= "CrossJoin"
                                        mm &= "("
                                        mm &= "{"
                                        mm &= addedColumns(0)
                                        mm &= "}"

                                        mm &= ","

                                        mm &= "{"
                                        mm &= addedColumns(1)
                                        mm &= "}"

                                        mm &= ")"

                                        If (addedColumns.Count - 3) >= 0 Then
                                            ' Openers and closers must match. N-2 "CrossJoin("
                                            ' openers are written here and the second loop closes
                                            ' each one, or the Union's closing parenthesis below
                                            ' would pair with the wrong opener.
                                            For i As Integer = 2 To addedColumns.Count - 1
                                                onColumnsClause &= "CrossJoin"
                                                onColumnsClause &= "("
                                            Next
                                            ' After the openers, mm supplies the first two entries
                                            ' as the innermost argument.
                                            onColumnsClause &= mm
                                            For i As Integer = 2 To addedColumns.Count - 1
                                                onColumnsClause &= ","

                                                onColumnsClause &= "{"
                                                onColumnsClause &= addedColumns(i)
                                                onColumnsClause &= "}"

                                                onColumnsClause &= ")"
                                            Next
                                        End If
                                End Select
                                ' Closes the Union opened above.
                                onColumnsClause &= ")|"

                                ' The column DIMENSION PROPERTIES go after the closing Union, so
                                ' they cover the whole rebuilt axis, including the added members.
                                If DimensionProperties <> "" Then
                                    onColumnsClause &= "DIMENSION PROPERTIES|"
                                    onColumnsClause &= DimensionProperties & "|"
                                End If
                            End If
                        End If
                    ' This branch builds the same text as the column branch: the added members go
                    ' on axis 0 and the row axis is copied unchanged.
                    Case TableAxisIndexEnum.AxisIndexRow
                        ' The code matches the column branch. A change to either branch has to be
                        ' made in both, or the two operations will produce different queries.
                        If onRowsClause <> "" Then
                            SelectAxisClause = ""
                            If qtr.IsNonEmptyDefinedOnRow Then SelectAxisClause &= "NON EMPTY|"
                            SelectAxisClause &= onRowsClause & "|"
                            If RowDimensionProperties <> "" Then
                                SelectAxisClause &= "DIMENSION PROPERTIES|"
                                SelectAxisClause &= RowDimensionProperties & "|"
                            End If
                        End If
                        If onColumnsClause_NONAME <> "" Then
                            Dim dim_d_uniques As New CPStrings
                            Dim addedMember As String = ""
                            Dim addedSetName As String = ""
                            Dim addedColumns As New CPStrings
                            Dim addedSet As String = ""
                            ' dim_d_uniques is filled exactly as in the column branch, so the
                            ' entry order is the same.
                            qtr.ExtractColumnDimensions(dim_d_uniques, True)
                            Dim columnMeasures_ColsEXTRACT As String = ""
                            columnMeasures_ColsEXTRACT = qtr.ExtractColumnExtractExpression(False)
                            If Not dim_d_uniques Is Nothing AndAlso dim_d_uniques.Count > 0 Then
                                ' Same reuse rule as the column branch: CPcolumnSetCreated chooses
                                ' between the earlier set name and a new SET definition.
                                If CPcolumnSetCreated Then
                                    addedSetName = CPcolumnSetCreatedName
                                    addedSet = ""
                                    definedColumnSet = True
                                Else
                                    addedSetName &= "CubePlayerΣColumnSet"
                                    addedSetName = GetSetUniqueName(addedSetName, qtr)
                                    If addedSetName = "" Then Return mdx
                                    newColumnSetName = addedSetName
                                    addedSet &= "SET|"
                                    addedSet &= addedSetName & "|"
                                    addedSet &= "AS|"
                                    addedSet &= "'|"
                                    addedSet &= onColumnsClause_NONAME & "|"
                                    addedSet &= "'|"
                                End If
                                For i As Integer = 0 To dim_d_uniques.Count - 1
                                    addedMember = ""
                                    col_NONAME = ""
                                    If dimensionNow.UniqueName.Equals(dim_d_uniques(i)) Then
                                        For Each qm As QueryMeasure In qtr.QueryMeasures
                                            col_NONAME = ""
                                            ' Same sum member naming as above. An empty name for
                                            ' any measure returns mdx.
                                            col_NONAME = GetSumMemberUniqueName(dim_d_uniques(i), qm.MeasureCaption, SUMA_STRING, qtr)
                                            If col_NONAME = "" Then Return mdx
                                            Dim SUM_LNKSET_MES As String = ""
                                            SUM_LNKSET_MES &= "'|"
                                            SUM_LNKSET_MES &= "Sum(Extract(SET_|, " & columnMeasures_ColsEXTRACT & "), MEASURE_|)"
                                            SUM_LNKSET_MES &= "'|"
                                            SUM_LNKSET_MES = Replace(SUM_LNKSET_MES, "MEASURE_|", qm.MeasureName)
                                            SUM_LNKSET_MES = Replace(SUM_LNKSET_MES, "SET_|", addedSetName)
                                            WithMembers &= "MEMBER|" & col_NONAME & "|AS|" & SUM_LNKSET_MES

                                            If qtr.SelectedCube.ServerType = OlapServerType.Analysis2005 Then
                                                If Not qm.FormatString = "" Then
                                                    WithMembers &= ",FORMAT_STRING= '" & qm.FormatString & "'"
                                                End If
                                            End If


                                            If Not addedMember = "" Then addedMember &= ","
                                            addedMember &= col_NONAME
                                        Next
                                        addedColumns.Add(addedMember)
                                    Else
                                        addedMember = GetMemberUniqueName(dim_d_uniques(i), "Total", qtr)
                                        If addedMember = "" Then Return mdx
                                        addedColumns.Add(addedMember)
                                        Dim SUM_LNKSET As String = ""
                                        ' Same server-type split as the column branch: Generate
                                        ' for Analysis2000 and Aggregate for Analysis2005.
                                        Select Case qtr.SelectedCube.ServerType
                                            Case OlapServerType.Analysis2000
                                                SUM_LNKSET &= "'|"
                                                SUM_LNKSET &= "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                                SUM_LNKSET &= "'|"
                                                SUM_LNKSET = Replace(SUM_LNKSET, "DIMENSION_|", dim_d_uniques(i))
                                                SUM_LNKSET = Replace(SUM_LNKSET, "SET_|", addedSetName)
                                            Case OlapServerType.Analysis2005
                                                SUM_LNKSET &= "'|"
                                                SUM_LNKSET &= "Aggregate(SET_|)"
                                                SUM_LNKSET &= "'|"
                                                SUM_LNKSET = Replace(SUM_LNKSET, "DIMENSION_|", dim_d_uniques(i))
                                                SUM_LNKSET = Replace(SUM_LNKSET, "SET_|", addedSetName)
                                        End Select

                                        WithMembers &= "MEMBER|" & addedMember & "|AS|" & SUM_LNKSET
                                    End If
                                Next
                            End If
                            If Not addedSet = "" Then WithSets &= addedSet
                            If addedColumns.Count > 0 Then
                                onColumnsClause = ""
                                If qtr.IsNonEmptyDefinedOnColumn Then onColumnsClause &= "NON EMPTY|"


                                ' The Union's first argument is chosen by definedColumnSet, as in
                                ' the column branch.
                                If definedColumnSet AndAlso Not onColumnsClause_NONAME = "" Then
                                    onColumnsClause &= "Union(" & onColumnsClause_NONAME & ","
                                Else
                                    onColumnsClause &= "Union(" & addedSetName & ","
                                End If


                                ' Same nesting as in the column branch: entries are CrossJoined
                                ' left to right in dim_d_uniques order.
                                Select Case addedColumns.Count

                                    Case 1
                                        onColumnsClause &= "{"
                                        onColumnsClause &= addedColumns(0)
                                        onColumnsClause &= "}"
                                    Case 2
                                        onColumnsClause &= "CrossJoin"
                                        onColumnsClause &= "("
                                        onColumnsClause &= "{"
                                        onColumnsClause &= addedColumns(0)
                                        onColumnsClause &= "}"

                                        onColumnsClause &= ","

                                        onColumnsClause &= "{"
                                        onColumnsClause &= addedColumns(1)
                                        onColumnsClause &= "}"

                                        onColumnsClause &= ")"

                                    Case Is > 2
                                        Dim mm As String = ""
                                        mm &= "CrossJoin"
                                        mm &= "("
                                        mm &= "{"
                                        mm &= addedColumns(0)
                                        mm &= "}"

                                        mm &= ","

                                        mm &= "{"
                                        mm &= addedColumns(1)
                                        mm &= "}"

                                        mm &= ")"

                                        If (addedColumns.Count - 3) >= 0 Then
                                            For i As Integer = 2 To addedColumns.Count - 1
                                                onColumnsClause &= "CrossJoin"
                                                onColumnsClause &= "("
                                            Next
                                            onColumnsClause &= mm
                                            For i As Integer = 2 To addedColumns.Count - 1
                                                onColumnsClause &= ","

                                                onColumnsClause &= "{"
                                                onColumnsClause &= addedColumns(i)
                                                onColumnsClause &= "}"

                                                onColumnsClause &= ")"
                                            Next
                                        End If
                                End Select
                                ' Closes the Union, as in the column branch.
                                onColumnsClause &= ")|"

                                If DimensionProperties <> "" Then
                                    onColumnsClause &= "DIMENSION PROPERTIES|"
                                    onColumnsClause &= DimensionProperties & "|"
                                End If
                            End If
                        End If
                End Select

                ' Nothing was added to the column axis (no column set, no column hierarchies, or
                ' filter axis), so the query is left as it was.
                If onColumnsClause = "" Then Return mdx



                ' The command is assembled as WITH, SELECT, FROM and WHERE. Every piece ends with
                ' "|", so OptimizeMdxCommand receives separated tokens.
                Dim mdxNew As String = ""

                ' WITH is written at most once: the existing WITH clause comes first, then the new
                ' set, then the members that name it.
                If Not qtr.WithClause = "" Then mdxNew &= "WITH|" & qtr.WithClause & "|"
                ' The SET must come before the members because their formulas name it.
                If Not WithSets = "" Then
                    If mdxNew = "" Then mdxNew &= "WITH|"
                    mdxNew &= WithSets & "|"
                End If
                ' Members come after any new SET and after the query's own WITH contents.
                If Not WithMembers = "" Then
                    If mdxNew = "" Then mdxNew &= "WITH|"
                    mdxNew &= WithMembers & "|"
                End If
                If Not withClause = "" Then
                    If mdxNew = "" Then mdxNew &= "WITH|"
                    mdxNew &= withClause & "|"
                End If

                If Not mdxNew = "" Then
                    ' GetWithMdx is applied only to the WITH part, before SELECT is appended.
                    mdxNew = GetWithMdx(mdxNew)
                End If

                ' Axis 0 is always present, because an empty onColumnsClause has already returned
                ' mdx.
                mdxNew &= "SELECT|"
                mdxNew &= onColumnsClause & "|"
                mdxNew &= "ON AXIS(0)|"

                ' When the original query has no row axis, the new query has only AXIS(0).
                If Not SelectAxisClause = "" Then
                    mdxNew &= ",|"
                    mdxNew &= SelectAxisClause & "|"
                    mdxNew &= "ON AXIS(1)|"
                End If

                ' qtr.CubeName is written as given, with no brackets added.
                mdxNew &= "FROM|" & qtr.CubeName & "|"
                ' The WHERE text gets no trailing "|" because it is the last piece passed to
                ' OptimizeMdxCommand.
                If Not qtr.WhereClause = "" Then mdxNew &= "WHERE|" & qtr.WhereClause

                ' CELL PROPERTIES is appended after optimizing and uses line breaks rather than
                ' "|" separators, so it is left out of OptimizeMdxCommand.
                mdxNew = CommonRoutines.OptimizeMdxCommand(mdxNew)

                ' Two line breaks separate CELL PROPERTIES from the optimized body.
                If Not qtr.CellPropertiesClause = "" Then mdxNew &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & qtr.CellPropertiesClause


                ' Any earlier history step is dropped. A new one is made only when
                ' mvarQueryHistories exists, otherwise mvarQueryInternalBase stays Nothing.
                If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing

                ' Without mvarQueryHistories no step is created, but the set state below is still
                ' recorded.
                If Not mvarQueryHistories Is Nothing Then
                    ' The step shares the parent of mvarQueryHistories and is tagged
                    ' InternalDrillCustomMeasureLeftNonEmptyRight. This method only builds it and
                    ' leaves it in mvarQueryInternalBase.
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.InternalDrillCustomMeasureLeftNonEmptyRight)
                    ' Strips "[Measures]", dots and brackets from col. For example,
                    ' "[Measures].[Sales]" becomes "Sales".
                    mvarQueryInternalBase.ShortName = Replace(col, "[Measures]", "")
                    mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                    mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                    mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
                    ' ItemUniqueName keeps col as it was read, brackets included.
                    mvarQueryInternalBase.ItemUniqueName = col
                    ' For a ShortName of "Sales", FriendlyName is the localized
                    ' MEASURE_SUM_CALCULATIONS_RIGHT text followed by "(Sales)".
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS_RIGHT & "(" & mvarQueryInternalBase.ShortName & ")"
                End If

                ' Recorded last, after every early return, so an aborted build never marks a set
                ' as created. The next call then reuses this name through the CPcolumnSetCreated
                ' branch.
                If newColumnSetName <> "" Then
                    CPcolumnSetCreatedName = newColumnSetName
                    CPcolumnSetCreated = True
                End If

                ' The result is the optimized command plus any CELL PROPERTIES.
                Return mdxNew
            Catch ex As Exception
                ' Returns mdx unchanged. State changed earlier in the Try, such as the cleared
                ' mvarQueryInternalBase, is not restored.
                Return mdx
            End Try


        End Function

    End Class

End Namespace
