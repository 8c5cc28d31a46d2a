' Builds and runs a rank query for the results table when a rank menu item is chosen. OnRank finds
' the clicked measure from the menu item's Tag and picks a working result. That result is either
' rebuilt from the stored table-operations base MDX or is the live QueryTableResult. From its
' axis, WITH, WHERE and cell-properties text the handler writes named sets, one Rank member per
' measure, and a rebuilt axis that lists each measure beside its rank. These are joined as
' "|"-separated MDX text, passed through GetWithMdx and CommonRoutines.OptimizeMdxCommand, and run
' by ExecuteInternalQuery after mvarQueryInternalBase is replaced with a new history entry.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource

#Region "Rank Calculations"


    ''' <summary>
    ''' Handles a rank menu item. The item's Tag names the measure that was clicked. Each measure on
    ''' the working result then gets a "&lt;caption&gt; Rank" member, and the axis holding the
    ''' measures is rebuilt to list every measure next to its rank. The new query runs as an
    ''' internal query with its own history entry. A missing piece ends the handler without a
    ''' message; an exception shows its message and puts the previous history entry and stored
    ''' base query back.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnRank(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sender must be exactly a ToolStripMenuItem. The test compares types with Is, so a
        ' class derived from ToolStripMenuItem also ends the handler here.
        If (sender Is Nothing) Then Exit Sub
        If (Not (sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem))) Then Exit Sub
        Dim menuParent As System.Windows.Forms.ToolStripMenuItem = sender
        If (menuParent Is Nothing) Then Exit Sub
        ' A menu item without a Tag carries no measure, so there is nothing to rank.
        If (menuParent.Tag Is Nothing) Then Exit Sub
        Dim selectedMeasureUniqueName As String = ""
        Dim selectedMeasureCaption As String = ""
        Dim measureDefinition As String = ""
        ' These five values are filled by one of the two Tag branches below. If the Tag is of
        ' neither type, they keep these defaults and the checks after the working result is chosen
        ' end the handler.
        Dim selectedHeirarchy As Server.Heirarchy = Nothing
        ' -1 is the "not set" marker. It is tested once the working result has been chosen.
        Dim selectedMemberTableAxisIndex As TableAxisIndexEnum = -1
        ' Saved before any change so that the Catch block can put the current history entry back
        ' if building or running the new query throws.
        Dim previousQueryInternalBase As Solutions.QueryHistory = mvarQueryInternalBase
        ' These two values and baseMdxReplaced are only set once the stored base MDX is about to
        ' be overwritten. The Catch block restores them only when baseMdxReplaced is True.
        Dim previousStyleBaseMdx As String = Nothing
        Dim previousTableOperationsBaseMDX As String = Nothing
        Dim baseMdxReplaced As Boolean = False
        Try
            ' The Tag type must match exactly. A parsed table member already carries its level,
            ' hierarchy and table axis, so they are read straight from it.
            If (menuParent.Tag.GetType Is GetType(QueryContext.QueryTableParserMember)) Then
                Dim selectedMember As QueryContext.QueryTableParserMember = menuParent.Tag
                If selectedMember Is Nothing Then Exit Sub
                If selectedMember.Level Is Nothing Then Exit Sub
                ' Ranking only applies to members of the measures level. Any other member ends the
                ' handler quietly.
                If (Not (selectedMember.Level.IsMeasureLevel)) Then Exit Sub
                selectedMeasureUniqueName = selectedMember.UniqueName
                selectedMeasureCaption = selectedMember.Caption
                selectedHeirarchy = selectedMember.Level.Heirarchy
                selectedMemberTableAxisIndex = selectedMember.TableAxisIndex
            ElseIf (menuParent.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then
                ' An ADOMD client member does not carry the wrapper's level. The level is looked
                ' up by name in the selected cube, and the axis is found through
                ' GetTableAxisIndex.
                Dim selectedMember As Microsoft.AnalysisServices.AdomdClient.Member = menuParent.Tag
                If selectedMember Is Nothing Then Exit Sub
                Dim currentLevel As Server.Level = Nothing
                currentLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(selectedMember.LevelName)
                ' A level name that the cube cannot resolve ends the handler, just like a member
                ' that is not a measure.
                If currentLevel Is Nothing Then Exit Sub
                If (Not (currentLevel.IsMeasureLevel)) Then Exit Sub
                selectedMeasureUniqueName = selectedMember.UniqueName
                selectedMeasureCaption = selectedMember.Caption
                selectedHeirarchy = currentLevel.Heirarchy
                selectedMemberTableAxisIndex = GetTableAxisIndex(selectedMember)
            End If
            Dim workingQueryTableResult As QueryTableResult = Nothing
            ' A separate working result is built only when table operations are present and a
            ' non-empty base MDX is stored under the style key. The rank query is then built from
            ' that base, not from the query currently on screen.
            If (QueryTableResult.TableOperationsList.Count > 0) AndAlso (Not (String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")))) Then
                Dim workingMdx As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                ' The working result is parsed from the stored MDX and takes the current cube and
                ' the row and column query hierarchies. Display mode and the operations list are
                ' then set from the current result.
                workingQueryTableResult = New QueryContext.QueryTableResult(QueryTableResult.SelectedCube, workingMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                workingQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                workingQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    ' Measures whose captions contain SUMA_STRING or AVG_STRING are left off the
                    ' working result, so they get no rank member and do not appear in the rebuilt
                    ' axis.
                    For Each existingMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        ' Any exception while copying measures is swallowed by the empty Catch.
                        ' The working result keeps whatever measures were added before the
                        ' failure.
                        If (Not ((existingMeasure.MeasureCaption.Contains(SUMA_STRING)) OrElse (existingMeasure.MeasureCaption.Contains(AVG_STRING)))) Then
                            workingQueryTableResult.QueryMeasures.Add(existingMeasure)
                        End If
                    Next
                Catch ex As Exception
                End Try

            Else
                ' Without table operations, the live result object itself is used, so every later
                ' read comes straight from the current query.
                workingQueryTableResult = QueryTableResult
            End If
            ' These checks run only after the working result is chosen. An unrecognised Tag type
            ' or a member that failed the earlier tests ends the handler here with nothing
            ' changed.
            If (selectedHeirarchy Is Nothing) Then Exit Sub
            If (selectedMeasureUniqueName = "") Then Exit Sub
            If (selectedMeasureCaption = "") Then Exit Sub
            If (selectedMemberTableAxisIndex = -1) Then Exit Sub

            Dim axisRowDimensions As String = ""
            Dim axisColumnDimensions As String = ""
            Dim axisRowProperties As String = ""
            Dim axisColumnProperties As String = ""

            ' Query axis 0 gives the column text and axis 1 gives the row text. The "no dimension
            ' properties" string is the set expression, and the properties string is kept apart so
            ' it can be added back after the axis is rebuilt.
            If (workingQueryTableResult.QueryAxisObjects.Count > 0) Then
                axisColumnDimensions = workingQueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                axisColumnProperties &= workingQueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
            End If
            If (workingQueryTableResult.QueryAxisObjects.Count > 1) Then
                axisRowDimensions = workingQueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                axisRowProperties &= workingQueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
            End If
            ' A query with no column axis cannot be rebuilt, because the final SELECT always needs
            ' an AXIS(0) definition.
            If (axisColumnDimensions = "") Then Exit Sub

            Dim withClause As String = ""
            Dim axisColumnStringList As New Strings.CPStrings
            Dim tupleWithClauseRow As String = ""
            Dim tupleWithClause As String = ""
            Dim tupleWithClauseColumn As String = ""
            Dim totalWithClauseColumn As String = ""
            Dim axisColumnTotalName As String = ""
            Dim totalWithDefinitionColumn As String = ""


            ' This first pass defines two named sets, each under a name returned by
            ' GetSetUniqueName. For tiRowAxis, the row set is defined as AXIS(1) and the column
            ' set as the column dimension text. For tiColumnAxis, the row set is the row dimension
            ' text and the column set is AXIS(0). An empty name from GetSetUniqueName ends the
            ' handler.
            Select Case selectedMemberTableAxisIndex

                Case TableAxisIndexEnum.tiRowAxis

                    ' The row set is only defined when the query has a row axis. With no rows,
                    ' tupleWithClauseRow also stays empty and the handler ends before any MDX is
                    ' built.
                    If (Not (axisRowDimensions = "")) Then
                        tupleWithClauseColumn &= "CubePlayerRowSet"
                        ' GetSetUniqueName receives the proposed name and the working result. Its
                        ' return value replaces the base name, so the text used in the WITH clause
                        ' is whatever it returns.
                        tupleWithClauseColumn = GetSetUniqueName(tupleWithClauseColumn, workingQueryTableResult)
                        If (tupleWithClauseColumn = "") Then Exit Sub
                        ' Each definition is written as "|"-separated tokens, for example
                        ' "SET|name|AS|'|AXIS(1)|'|". The whole query keeps this form until it
                        ' reaches GetWithMdx and OptimizeMdxCommand.
                        totalWithClauseColumn &= "SET|"
                        totalWithClauseColumn &= tupleWithClauseColumn & "|"
                        totalWithClauseColumn &= "AS|"
                        totalWithClauseColumn &= "'|"
                        totalWithClauseColumn &= "AXIS(1)|"
                        totalWithClauseColumn &= "'|"
                    End If


                    ' For tiRowAxis, the column set is always defined, even though only the row
                    ' set is used as TOTAL_SET_| in the rank formula for this axis.
                    axisColumnTotalName &= "CubePlayerColumnSet"
                    axisColumnTotalName = GetSetUniqueName(axisColumnTotalName, workingQueryTableResult)
                    If (axisColumnTotalName = "") Then Exit Sub
                    totalWithDefinitionColumn &= "SET|"
                    totalWithDefinitionColumn &= axisColumnTotalName & "|"
                    totalWithDefinitionColumn &= "AS|"
                    totalWithDefinitionColumn &= "'|"
                    totalWithDefinitionColumn &= axisColumnDimensions & "|"
                    totalWithDefinitionColumn &= "'|"

                Case TableAxisIndexEnum.tiColumnAxis

                    ' This mirrors the tiRowAxis branch: here the row set holds the literal row
                    ' dimension text and the column set is AXIS(0). The column set becomes the set
                    ' that is ordered in the rank formula.
                    If (Not (axisRowDimensions = "")) Then
                        tupleWithClauseColumn &= "CubePlayerRowSet"
                        tupleWithClauseColumn = GetSetUniqueName(tupleWithClauseColumn, workingQueryTableResult)
                        If (tupleWithClauseColumn = "") Then Exit Sub
                        totalWithClauseColumn &= "SET|"
                        totalWithClauseColumn &= tupleWithClauseColumn & "|"
                        totalWithClauseColumn &= "AS|"
                        totalWithClauseColumn &= "'|"
                        totalWithClauseColumn &= axisRowDimensions & "|"
                        totalWithClauseColumn &= "'|"
                    End If


                    axisColumnTotalName &= "CubePlayerColumnSet"
                    axisColumnTotalName = GetSetUniqueName(axisColumnTotalName, workingQueryTableResult)
                    If (axisColumnTotalName = "") Then Exit Sub
                    totalWithDefinitionColumn &= "SET|"
                    totalWithDefinitionColumn &= axisColumnTotalName & "|"
                    totalWithDefinitionColumn &= "AS|"
                    totalWithDefinitionColumn &= "'|"
                    totalWithDefinitionColumn &= "AXIS(0)|"
                    totalWithDefinitionColumn &= "'|"

            End Select

            ' The second pass builds two member lists. Each name is written as
            ' "hierarchy.CurrentMember" and the measures hierarchy is always left out.
            ' tupleWithClause comes from the axis that holds the measures, and tupleWithClauseRow
            ' comes from the other axis and is wrapped in parentheses.
            Select Case selectedMemberTableAxisIndex
                Case TableAxisIndexEnum.tiRowAxis
                    If (Not (axisColumnDimensions = "")) Then
                        Dim dimensionCollection As New Strings.CPStrings
                        workingQueryTableResult.ExtractColumnDimensions(dimensionCollection, True)
                        ' The axis holding the measures needs more than one hierarchy. With only
                        ' the measures hierarchy on it there are no other members to pair with the
                        ' measure, so tupleWithClause stays empty.
                        If Not (dimensionCollection Is Nothing) AndAlso (dimensionCollection.Count > 1) Then
                            Dim dimnesionStringList As New Strings.CPStrings
                            For index As Integer = 0 To dimensionCollection.Count - 1 Step 1
                                ' String.Equals here is an ordinal, case-sensitive comparison. A
                                ' hierarchy name that differs from the selected hierarchy only in
                                ' case would be kept in the tuple.
                                If Not (selectedHeirarchy.UniqueName.Equals(dimensionCollection(index))) Then
                                    If Not (tupleWithClause = "") Then tupleWithClause &= ","
                                    tupleWithClause &= dimensionCollection(index) & ".CurrentMember"
                                    dimnesionStringList.Add(dimensionCollection(index))
                                End If
                            Next
                        End If
                    End If

                    If (Not (axisRowDimensions = "")) Then
                        Dim dimensionCollection As New Strings.CPStrings
                        workingQueryTableResult.ExtractRowDimensions(dimensionCollection, True)
                        ' One hierarchy is enough on the other axis. For example, row hierarchies
                        ' [Store] and [Time] give "([Store].CurrentMember,[Time].CurrentMember)".
                        If Not (dimensionCollection Is Nothing) AndAlso (dimensionCollection.Count > 0) Then
                            Dim dimnesionStringList As New Strings.CPStrings
                            For index As Integer = 0 To dimensionCollection.Count - 1 Step 1
                                If Not (selectedHeirarchy.UniqueName.Equals(dimensionCollection(index))) Then
                                    If Not (tupleWithClauseRow = "") Then tupleWithClauseRow &= ","
                                    tupleWithClauseRow &= dimensionCollection(index) & ".CurrentMember"
                                    dimnesionStringList.Add(dimensionCollection(index))
                                End If
                            Next
                            ' The parentheses turn the comma list into a single tuple, so it can
                            ' stand as the first argument of Rank.
                            If Not (tupleWithClauseRow = "") Then tupleWithClauseRow = "(" & tupleWithClauseRow & ")"
                        End If
                    End If
                Case TableAxisIndexEnum.tiColumnAxis
                    If (Not (axisRowDimensions = "")) Then
                        Dim dimensionCollection As New Strings.CPStrings
                        workingQueryTableResult.ExtractRowDimensions(dimensionCollection, True)
                        ' This is the column-axis counterpart of the block above. The measures are
                        ' expected on the rows, so tupleWithClause is drawn from the row
                        ' hierarchies and needs more than one of them.
                        If Not (dimensionCollection Is Nothing) AndAlso (dimensionCollection.Count > 1) Then
                            Dim dimnesionStringList As New Strings.CPStrings
                            For index As Integer = 0 To dimensionCollection.Count - 1 Step 1
                                If Not (selectedHeirarchy.UniqueName.Equals(dimensionCollection(index))) Then
                                    If Not (tupleWithClause = "") Then tupleWithClause &= ","
                                    tupleWithClause &= dimensionCollection(index) & ".CurrentMember"
                                    dimnesionStringList.Add(dimensionCollection(index))
                                End If
                            Next
                        End If
                    End If

                    If (Not (axisColumnDimensions = "")) Then
                        Dim dimensionCollection As New Strings.CPStrings
                        workingQueryTableResult.ExtractColumnDimensions(dimensionCollection, True)
                        ' The row tuple for a column-axis rank is built from the column
                        ' hierarchies, again without the measures hierarchy.
                        If Not (dimensionCollection Is Nothing) AndAlso (dimensionCollection.Count > 0) Then
                            Dim dimnesionStringList As New Strings.CPStrings
                            For index As Integer = 0 To dimensionCollection.Count - 1 Step 1
                                If Not (selectedHeirarchy.UniqueName.Equals(dimensionCollection(index))) Then
                                    If Not (tupleWithClauseRow = "") Then tupleWithClauseRow &= ","
                                    tupleWithClauseRow &= dimensionCollection(index) & ".CurrentMember"
                                    dimnesionStringList.Add(dimensionCollection(index))
                                End If
                            Next
                            If Not (tupleWithClauseRow = "") Then tupleWithClauseRow = "(" & tupleWithClauseRow & ")"
                        End If
                    End If

            End Select

            ' Without a tuple from the other axis there is nothing to rank by, so the handler ends
            ' before any state changes. Every Exit Sub in this method comes before the fields are
            ' touched, so the Catch restore is only needed after that point.
            If (tupleWithClauseRow = "") Then Exit Sub

            Dim selectedMeasures As String = ""
            Dim rankQueryMeasure As String = ""

            ' For each measure on the working result, a Rank member is created. selectedMeasures
            ' collects pairs such as "M1,|M1 Rank,|M2,|M2 Rank", which later fill the rebuilt
            ' axis.
            For Each selectedMeasure As QueryMeasure In workingQueryTableResult.QueryMeasures

                If Not (selectedMeasures = "") Then selectedMeasures &= ",|"
                selectedMeasures &= selectedMeasure.MeasureName

                ' The clicked measure's caption is reused here as scratch space. Its only earlier
                ' use was the empty check before the axis work.
                selectedMeasureCaption = selectedMeasure.MeasureCaption
                selectedMeasureCaption &= " Rank"
                ' The rank member's name is the one GetMemberUniqueName returns for the caption
                ' plus " Rank" in [Measures]. If it returns an empty name, the whole handler ends.
                selectedMeasureCaption = GetMemberUniqueName("[Measures]", selectedMeasureCaption, workingQueryTableResult)
                If selectedMeasureCaption = "" Then Exit Sub

                selectedMeasures &= ",|"
                selectedMeasures &= selectedMeasureCaption

                rankQueryMeasure = ""
                rankQueryMeasure &= "'|"
                ' This is the formula template. The placeholders are replaced in a fixed order:
                ' MEASURE_|_TUPLE goes before MEASURE_|, because the shorter text is a prefix of
                ' the longer one and replacing it first would leave "_TUPLE" behind.
                rankQueryMeasure &= "Rank (TUPLE_|,Order(TOTAL_SET_|,MEASURE_|_TUPLE,BDESC), MEASURE_|_TUPLE)"
                rankQueryMeasure &= "'|"
                Select Case selectedMemberTableAxisIndex
                    Case TableAxisIndexEnum.tiRowAxis
                        ' In the row case, ranking orders the set defined as AXIS(1). For example,
                        ' [Measures].[Sales] with row tuple ([Store].CurrentMember) and no
                        ' other-axis tuple gives Rank
                        ' (([Store].CurrentMember),Order(rowSet,([Measures].[Sales]),BDESC),
                        ' ([Measures].[Sales])).
                        rankQueryMeasure = Replace(rankQueryMeasure, "TOTAL_SET_|", tupleWithClauseColumn)
                        If Not (tupleWithClause = "") Then
                            ' When the measures axis has other hierarchies, their current members
                            ' are put in front of the measure inside the tuple. The value being
                            ' ranked is then read at those positions, not at the default member.
                            rankQueryMeasure = Replace(rankQueryMeasure, "MEASURE_|_TUPLE", "(" & tupleWithClause & "," & selectedMeasure.MeasureName & ")")
                        Else
                            rankQueryMeasure = Replace(rankQueryMeasure, "MEASURE_|_TUPLE", "(" & selectedMeasure.MeasureName & ")")
                        End If
                        rankQueryMeasure = Replace(rankQueryMeasure, "MEASURE_|", selectedMeasure.MeasureName)
                        rankQueryMeasure = Replace(rankQueryMeasure, "TUPLE_|", tupleWithClauseRow)
                    Case TableAxisIndexEnum.tiColumnAxis
                        ' In the column case, the ranked set is the named column set, which was
                        ' defined as AXIS(0) in the first pass.
                        rankQueryMeasure = Replace(rankQueryMeasure, "TOTAL_SET_|", axisColumnTotalName)
                        If Not (tupleWithClause = "") Then
                            rankQueryMeasure = Replace(rankQueryMeasure, "MEASURE_|_TUPLE", "(" & tupleWithClause & "," & selectedMeasure.MeasureName & ")")
                        Else
                            rankQueryMeasure = Replace(rankQueryMeasure, "MEASURE_|_TUPLE", "(" & selectedMeasure.MeasureName & ")")
                        End If
                        rankQueryMeasure = Replace(rankQueryMeasure, "MEASURE_|", selectedMeasure.MeasureName)
                        rankQueryMeasure = Replace(rankQueryMeasure, "TUPLE_|", tupleWithClauseRow)
                End Select
                ' The result is one calculated-member definition, "MEMBER|name|AS|'|Rank(...)|'".
                ' The definitions are chained with "|" and emitted after the named sets in the
                ' WITH clause.
                rankQueryMeasure = "MEMBER|" & selectedMeasureCaption & "|AS|" & rankQueryMeasure

                If Not (measureDefinition = "") Then measureDefinition &= "|"
                measureDefinition &= rankQueryMeasure

            Next

            Dim axisColumnWithDefinition As String = ""
            Dim axisRowWithDefinition As String = ""

            ' The third pass rebuilds the axes. The axis without the measures keeps its original
            ' set, NON EMPTY flag and properties. The axis with the measures is rebuilt from its
            ' hierarchies, with the measure-and-rank list put in where the measures hierarchy
            ' stood.
            Select Case selectedMemberTableAxisIndex
                Case TableAxisIndexEnum.tiRowAxis

                    ' For tiRowAxis the row axis is copied unchanged. NON EMPTY is added only if
                    ' the working result had it on that axis.
                    If Not (axisRowDimensions = "") Then
                        axisRowWithDefinition = ""
                        If (workingQueryTableResult.IsNonEmptyDefinedOnRow) Then axisRowWithDefinition &= "NON EMPTY|"
                        axisRowWithDefinition &= axisRowDimensions & "|"
                        If Not (axisRowProperties = "") Then
                            axisRowWithDefinition &= "DIMENSION PROPERTIES|"
                            axisRowWithDefinition &= axisRowProperties & "|"
                        End If
                    End If

                    ' The column axis is rebuilt only when there is a measure list to insert. If
                    ' it stays empty, the check after the rebuild ends the handler.
                    If Not (axisColumnDimensions = "") AndAlso Not (selectedMeasures = "") Then
                        Dim dimensionCollection As New Strings.CPStrings
                        workingQueryTableResult.ExtractColumnDimensions(dimensionCollection, True)
                        axisColumnWithDefinition = ""
                        If Not (dimensionCollection Is Nothing) AndAlso (dimensionCollection.Count > 0) Then
                            If (workingQueryTableResult.IsNonEmptyDefinedOnColumn) Then axisColumnWithDefinition &= "NON EMPTY|"
                            ' With one hierarchy, that hierarchy is taken to be the measures, and
                            ' the axis becomes just the braced measure-and-rank list.
                            Select Case dimensionCollection.Count
                                Case 1
                                    axisColumnWithDefinition &= "{|"
                                    axisColumnWithDefinition &= selectedMeasures & "|"
                                    axisColumnWithDefinition &= "}|"
                                ' With two hierarchies, the list takes the measures' position in a
                                ' single CrossJoin. If the measures hierarchy is not found (cjo_1
                                ' stays -1), the Else branch runs and the list takes the second
                                ' place.
                                Case 2
                                    axisColumnWithDefinition &= "CrossJoin|"
                                    axisColumnWithDefinition &= "(|"
                                    Dim cjo_1 As Integer = -1
                                    For index As Integer = 0 To dimensionCollection.Count - 1 Step 1
                                        If (dimensionCollection(index).Equals(selectedHeirarchy.UniqueName)) Then
                                            cjo_1 = index
                                            Exit For
                                        End If
                                    Next
                                    If (cjo_1 = 0) Then
                                        axisColumnWithDefinition &= "{|"
                                        axisColumnWithDefinition &= selectedMeasures & "|"
                                        axisColumnWithDefinition &= "}|"
                                        axisColumnWithDefinition &= ",|"
                                        ' The remaining hierarchy's part of the original axis
                                        ' comes from GetExtractString on query axis 0, which
                                        ' receives the hierarchy name.
                                        axisColumnWithDefinition &= workingQueryTableResult.QueryAxisObjects(0).GetExtractString(dimensionCollection(dimensionCollection.Count - 1))
                                    Else
                                        axisColumnWithDefinition &= workingQueryTableResult.QueryAxisObjects(0).GetExtractString(dimensionCollection(0))
                                        axisColumnWithDefinition &= ",|"
                                        axisColumnWithDefinition &= "{|"
                                        axisColumnWithDefinition &= selectedMeasures & "|"
                                        axisColumnWithDefinition &= "}|"
                                    End If
                                    axisColumnWithDefinition &= ")|"
                                ' With three or more hierarchies, useLeadingBreak is always True.
                                ' The first two tests therefore reduce to "measures first" and
                                ' "measures last", and each of these needs only one CrossJoin with
                                ' the other hierarchies extracted together.
                                Case Is > 2
                                    Dim cjo_1 As Integer = -1
                                    For index As Integer = 0 To dimensionCollection.Count - 1 Step 1
                                        If (dimensionCollection(index).Equals(selectedHeirarchy.UniqueName)) Then
                                            cjo_1 = index
                                            Exit For
                                        End If
                                    Next
                                    Dim workingString As String = ""
                                    Dim useLeadingBreak As Boolean = True
                                    If (useLeadingBreak = (cjo_1 = 0)) Then
                                        axisColumnWithDefinition &= "CrossJoin|"
                                        axisColumnWithDefinition &= "(|"
                                        axisColumnWithDefinition &= "{|"
                                        axisColumnWithDefinition &= selectedMeasures & "|"
                                        axisColumnWithDefinition &= "}|"
                                        axisColumnWithDefinition &= ",|"
                                        ' When the measures come first, the other hierarchy names
                                        ' are joined with commas and passed to GetExtractString in
                                        ' one call. For [Measures],[A],[B] that is "[A],[B]".
                                        For i2 As Integer = 1 To dimensionCollection.Count - 1 Step 1
                                            If Not (workingString = "") Then workingString &= ","
                                            workingString &= dimensionCollection(i2)
                                        Next
                                        axisColumnWithDefinition &= workingQueryTableResult.QueryAxisObjects(0).GetExtractString(workingString)
                                        axisColumnWithDefinition &= ")|"
                                    ElseIf (useLeadingBreak = (cjo_1 = dimensionCollection.Count - 1)) Then
                                        axisColumnWithDefinition &= "CrossJoin|"
                                        axisColumnWithDefinition &= "(|"
                                        For i2 As Integer = 0 To dimensionCollection.Count - 2 Step 1
                                            If Not (workingString = "") Then workingString &= ","
                                            workingString &= dimensionCollection(i2)
                                        Next
                                        axisColumnWithDefinition &= workingQueryTableResult.QueryAxisObjects(0).GetExtractString(workingString)
                                        axisColumnWithDefinition &= ",|"
                                        axisColumnWithDefinition &= "{|"
                                        axisColumnWithDefinition &= selectedMeasures & "|"
                                        axisColumnWithDefinition &= "}|"
                                        axisColumnWithDefinition &= ")|"
                                    Else
                                        Dim leadingString As String = ""
                                        leadingString &= "CrossJoin|"
                                        leadingString &= "(|"
                                        leadingString &= workingQueryTableResult.QueryAxisObjects(0).GetExtractString(dimensionCollection(0))
                                        leadingString &= ",|"
                                        ' The measure list replaces the second entry of the
                                        ' innermost pair when the measures are at index 1.
                                        ' Otherwise that entry is extracted from the original
                                        ' axis.
                                        If (cjo_1 = 1) Then
                                            leadingString &= "{|"
                                            leadingString &= selectedMeasures & "|"
                                            leadingString &= "}|"
                                        Else
                                            leadingString &= workingQueryTableResult.QueryAxisObjects(0).GetExtractString(dimensionCollection(1))
                                        End If
                                        leadingString &= ")|"
                                        ' Because this branch needs at least three hierarchies,
                                        ' testcount is never negative here. The count of opening
                                        ' CrossJoins written always matches the count of closing
                                        ' ")" tokens added in the loop below.
                                        Dim testcount As Integer = dimensionCollection.Count - 3
                                        If (testcount >= 0) Then
                                            For i2 As Integer = 2 To dimensionCollection.Count - 1 Step 1
                                                axisColumnWithDefinition &= "CrossJoin|"
                                                axisColumnWithDefinition &= "(|"
                                            Next
                                            axisColumnWithDefinition &= leadingString
                                            For i2 As Integer = 2 To dimensionCollection.Count - 1 Step 1
                                                workingString = dimensionCollection(i2)
                                                axisColumnWithDefinition &= ",|"
                                                ' Each later entry is compared with the measures
                                                ' hierarchy by name. The matching one becomes the
                                                ' braced list, and all others are extracted from
                                                ' axis 0. If the measures hierarchy is not found, no
                                                ' list is placed.
                                                If (workingString.Equals(selectedHeirarchy.UniqueName)) Then
                                                    axisColumnWithDefinition &= "{|"
                                                    axisColumnWithDefinition &= selectedMeasures & "|"
                                                    axisColumnWithDefinition &= "}|"
                                                Else
                                                    axisColumnWithDefinition &= workingQueryTableResult.QueryAxisObjects(0).GetExtractString(workingString)
                                                End If
                                                axisColumnWithDefinition &= ")|"
                                            Next
                                        End If
                                    End If
                            End Select
                            ' The dimension properties taken from the original column axis are
                            ' added back after the rebuilt set, as the MDX DIMENSION PROPERTIES
                            ' syntax requires.
                            If Not (axisColumnWithDefinition = "") AndAlso Not (axisColumnProperties = "") Then
                                axisColumnWithDefinition &= "DIMENSION PROPERTIES|"
                                axisColumnWithDefinition &= axisColumnProperties & "|"
                            End If
                        End If
                    End If
                ' For tiColumnAxis the roles swap. The column axis is copied unchanged, and the
                ' row axis (query axis 1) is rebuilt around the measure list using the same
                ' count-based layouts.
                Case TableAxisIndexEnum.tiColumnAxis
                    If Not (axisColumnDimensions = "") Then
                        axisColumnWithDefinition = ""
                        If (workingQueryTableResult.IsNonEmptyDefinedOnColumn) Then axisColumnWithDefinition &= "NON EMPTY|"
                        axisColumnWithDefinition &= axisColumnDimensions & "|"
                        If Not (axisColumnProperties = "") Then
                            axisColumnWithDefinition &= "DIMENSION PROPERTIES|"
                            axisColumnWithDefinition &= axisColumnProperties & "|"
                        End If
                    End If

                    If Not (axisRowDimensions = "") AndAlso Not (selectedMeasures = "") Then
                        Dim dimensionCollection As New Strings.CPStrings
                        ' The rest of this branch follows the tiRowAxis rebuild step by step, but
                        ' reads row hierarchies and extracts text from query axis 1.
                        workingQueryTableResult.ExtractRowDimensions(dimensionCollection, True)
                        axisRowWithDefinition = ""
                        If Not (dimensionCollection Is Nothing) AndAlso (dimensionCollection.Count > 0) Then
                            If (workingQueryTableResult.IsNonEmptyDefinedOnRow) Then axisRowWithDefinition &= "NON EMPTY|"
                            Select Case dimensionCollection.Count
                                Case 1
                                    axisRowWithDefinition &= "{|"
                                    axisRowWithDefinition &= selectedMeasures & "|"
                                    axisRowWithDefinition &= "}|"
                                Case 2
                                    axisRowWithDefinition &= "CrossJoin|"
                                    axisRowWithDefinition &= "(|"
                                    Dim cjo_1 As Integer = -1
                                    For index As Integer = 0 To dimensionCollection.Count - 1 Step 1
                                        If (dimensionCollection(index).Equals(selectedHeirarchy.UniqueName)) Then
                                            cjo_1 = index
                                            Exit For
                                        End If
                                    Next
                                    If (cjo_1 = 0) Then
                                        axisRowWithDefinition &= "{|"
                                        axisRowWithDefinition &= selectedMeasures & "|"
                                        axisRowWithDefinition &= "}|"
                                        axisRowWithDefinition &= ",|"
                                        axisRowWithDefinition &= workingQueryTableResult.QueryAxisObjects(1).GetExtractString(dimensionCollection(dimensionCollection.Count - 1))
                                    Else
                                        axisRowWithDefinition &= workingQueryTableResult.QueryAxisObjects(1).GetExtractString(dimensionCollection(0))
                                        axisRowWithDefinition &= ",|"
                                        axisRowWithDefinition &= "{|"
                                        axisRowWithDefinition &= selectedMeasures & "|"
                                        axisRowWithDefinition &= "}|"
                                    End If
                                    axisRowWithDefinition &= ")|"
                                Case Is > 2
                                    Dim cjo_1 As Integer = -1
                                    For index As Integer = 0 To dimensionCollection.Count - 1 Step 1
                                        If (dimensionCollection(index).Equals(selectedHeirarchy.UniqueName)) Then
                                            cjo_1 = index
                                            Exit For
                                        End If
                                    Next
                                    Dim workingString As String = ""
                                    Dim useLeadingBreak As Boolean = True
                                    ' As in the column rebuild, useLeadingBreak is True, so this
                                    ' tests only whether the measures are the first row hierarchy.
                                    If (useLeadingBreak = (cjo_1 = 0)) Then
                                        axisRowWithDefinition &= "CrossJoin|"
                                        axisRowWithDefinition &= "(|"
                                        axisRowWithDefinition &= "{|"
                                        axisRowWithDefinition &= selectedMeasures & "|"
                                        axisRowWithDefinition &= "}|"
                                        axisRowWithDefinition &= ",|"
                                        For i2 As Integer = 1 To dimensionCollection.Count - 1 Step 1
                                            If Not (workingString = "") Then workingString &= ","
                                            workingString &= dimensionCollection(i2)
                                        Next
                                        axisRowWithDefinition &= workingQueryTableResult.QueryAxisObjects(1).GetExtractString(workingString)
                                        axisRowWithDefinition &= ")|"
                                    ElseIf (useLeadingBreak = (cjo_1 = dimensionCollection.Count - 1)) Then
                                        axisRowWithDefinition &= "CrossJoin|"
                                        axisRowWithDefinition &= "(|"
                                        For i2 As Integer = 0 To dimensionCollection.Count - 2 Step 1
                                            If Not (workingString = "") Then workingString &= ","
                                            workingString &= dimensionCollection(i2)
                                        Next
                                        axisRowWithDefinition &= workingQueryTableResult.QueryAxisObjects(1).GetExtractString(workingString)
                                        axisRowWithDefinition &= ",|"
                                        axisRowWithDefinition &= "{|"
                                        axisRowWithDefinition &= selectedMeasures & "|"
                                        axisRowWithDefinition &= "}|"
                                        axisRowWithDefinition &= ")|"
                                    Else
                                        Dim leadingString As String = ""
                                        leadingString &= "CrossJoin|"
                                        leadingString &= "(|"
                                        leadingString &= workingQueryTableResult.QueryAxisObjects(1).GetExtractString(dimensionCollection(0))
                                        leadingString &= ",|"
                                        If (cjo_1 = 1) Then
                                            leadingString &= "{|"
                                            leadingString &= selectedMeasures & "|"
                                            leadingString &= "}|"
                                        Else
                                            leadingString &= workingQueryTableResult.QueryAxisObjects(1).GetExtractString(dimensionCollection(1))
                                        End If
                                        leadingString &= ")|"
                                        ' With three or more row hierarchies, testcount is never
                                        ' negative and the nested CrossJoins always close evenly.
                                        Dim testcount As Integer = dimensionCollection.Count - 3
                                        If (testcount >= 0) Then
                                            For i2 As Integer = 2 To dimensionCollection.Count - 1 Step 1
                                                axisRowWithDefinition &= "CrossJoin|"
                                                axisRowWithDefinition &= "(|"
                                            Next
                                            axisRowWithDefinition &= leadingString
                                            For i2 As Integer = 2 To dimensionCollection.Count - 1 Step 1
                                                workingString = dimensionCollection(i2)
                                                axisRowWithDefinition &= ",|"
                                                If (workingString.Equals(selectedHeirarchy.UniqueName)) Then
                                                    axisRowWithDefinition &= "{|"
                                                    axisRowWithDefinition &= selectedMeasures & "|"
                                                    axisRowWithDefinition &= "}|"
                                                Else
                                                    axisRowWithDefinition &= workingQueryTableResult.QueryAxisObjects(1).GetExtractString(workingString)
                                                End If
                                                axisRowWithDefinition &= ")|"
                                            Next
                                        End If
                                    End If
                            End Select
                            ' The row dimension properties go after the rebuilt row set in the
                            ' same way as for columns.
                            If Not (axisRowWithDefinition = "") AndAlso Not (axisRowProperties = "") Then
                                axisRowWithDefinition &= "DIMENSION PROPERTIES|"
                                axisRowWithDefinition &= axisRowProperties & "|"
                            End If
                        End If
                    End If
            End Select

            ' The query always needs an AXIS(0). The rank MDX is not built if the column
            ' definition came out empty, for example when the column hierarchy list was empty.
            If (axisColumnWithDefinition = "") Then Exit Sub

            ' The WITH clause keeps the working result's own definitions first, then the row set,
            ' the column set and the rank members. "WITH|" is written only once, before whichever
            ' part comes first, and the named sets come before the members that use them.
            Dim withMDX As String = ""
            If Not (workingQueryTableResult.WithClause = "") Then withMDX &= "WITH|" & workingQueryTableResult.WithClause & "|"
            If Not (totalWithClauseColumn = "") Then
                If (withMDX = "") Then withMDX &= "WITH|"
                withMDX &= totalWithClauseColumn & "|"
            End If
            If Not (totalWithDefinitionColumn = "") Then
                If (withMDX = "") Then withMDX &= "WITH|"
                withMDX &= totalWithDefinitionColumn & "|"
            End If
            If Not (withClause = "") Then
                If (withMDX = "") Then withMDX &= "WITH|"
                withMDX &= withClause & "|"
            End If
            If Not (measureDefinition = "") Then
                If (withMDX = "") Then withMDX &= "WITH|"
                withMDX &= measureDefinition & "|"
            End If

            ' The assembled WITH text is passed through GetWithMdx before SELECT is added, and its
            ' return value replaces it.
            If Not (withMDX = "") Then withMDX = GetWithMdx(withMDX)

            withMDX &= "SELECT|"
            withMDX &= axisColumnWithDefinition & "|"
            withMDX &= "ON AXIS(0)|"
            ' The row axis is optional. A query with only AXIS(0) is still sent when the row
            ' definition is empty.
            If Not (axisRowWithDefinition = "") Then
                withMDX &= ",|"
                withMDX &= axisRowWithDefinition & "|"
                withMDX &= "ON AXIS(1)|"
            End If
            withMDX &= "FROM|"
            withMDX &= workingQueryTableResult.CubeName & "|"
            ' The working result's WHERE slicer is kept as it is, so the rank query runs under the
            ' same filter as the source query.
            If Not (workingQueryTableResult.WhereClause = "") Then withMDX &= "WHERE|" & workingQueryTableResult.WhereClause
            ' OptimizeMdxCommand receives the whole "|"-token text. The cell-properties clause is
            ' added after this call, with line breaks instead of "|", so it does not pass through
            ' the optimiser.
            withMDX = CommonRoutines.OptimizeMdxCommand(withMDX)

            If Not (workingQueryTableResult.CellPropertiesClause = "") Then
                withMDX &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & workingQueryTableResult.CellPropertiesClause
            End If

            ' From here on the class state changes. previousQueryInternalBase holds the old entry
            ' so the Catch can bring it back if anything below throws.
            If Not (mvarQueryInternalBase Is Nothing) Then
                mvarQueryInternalBase = Nothing
            End If
            ' The new history entry is created under the same parent as mvarQueryHistories and
            ' marked as an internal query.
            mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.idQueryInternal)

            ' The short name is the measure's unique name with "[Measures]", dots and brackets
            ' removed. For example, "[Measures].[Unit Sales]" becomes "Unit Sales".
            mvarQueryInternalBase.ShortName = Replace(selectedMeasureUniqueName, "[Measures]", "")
            mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
            mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
            mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")

            mvarQueryInternalBase.ItemUniqueName = selectedMeasureUniqueName
            ' The friendly name is the localised rank-calculations text followed by the short name
            ' in parentheses, for example "...(Unit Sales)".
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_RANK_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"

            ' With the sum-and-average option on and table operations present, the rank MDX
            ' becomes the new stored base in both the style value and the TableOperationsBaseMDX
            ' member. The old values are kept and flagged first so the Catch can undo both.
            If TestingMod_SumAndAverage Then
                If workingQueryTableResult.TableOperationsList.Count > 0 Then
                    previousStyleBaseMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    previousTableOperationsBaseMDX = TableOperationsBaseMDX
                    baseMdxReplaced = True
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", withMDX)
                    TableOperationsBaseMDX = withMDX
                    ' AdditionalRowsAndColumnsCalculation gets the new MDX and the working result.
                    ' Its return value is the query that is actually run, and an empty return
                    ' means nothing runs.
                    withMDX = AdditionalRowsAndColumnsCalculation(sender, e, workingQueryTableResult, withMDX)
                End If
            End If

            ' Only a non-empty query is passed to ExecuteInternalQuery. If it throws, the Catch
            ' below still restores the saved state.
            If Not (withMDX = "") Then ExecuteInternalQuery(withMDX, False)


        Catch ex As Exception
            ' The history entry is always restored, while the stored base MDX is restored only if
            ' it was replaced above. This undoes the changes before the exception is handed on.
            mvarQueryInternalBase = previousQueryInternalBase
            If baseMdxReplaced Then
                IQueryTableStyle.SetValue("TableOperationsBaseMDX", previousStyleBaseMdx)
                TableOperationsBaseMDX = previousTableOperationsBaseMDX
            End If
            ' The exception is given to Utility.E only after the saved history entry and base MDX
            ' are back in place.
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

#End Region

End Class
End Namespace
