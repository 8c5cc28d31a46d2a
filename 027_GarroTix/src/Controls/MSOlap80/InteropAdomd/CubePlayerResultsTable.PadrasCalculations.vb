' Adds or removes a bottom "sum" total for a measure in an OLAP results grid when a menu item is
' clicked. The measure is resolved from the clicked item's Tag, which is either a parsed query
' member or an ADOMD Member, and its unique name, caption, hierarchy and table axis are collected
' before anything else is done. In designer mode the request is packed into a string and handed to
' DesignerCommandClick. Otherwise a "SumBottom" entry is toggled in the table operations list, the
' base MDX is stored and rewritten by AdditionalRowsAndColumnsCalculation, and the result is run
' through ExecuteInternalQuery. When TestingMod_SumAndAverage is False, a further path builds
' pipe-separated MDX by hand: a named row set, calculated total members, and a Union of that set
' with crossjoined totals. That text goes through GetWithMdx and
' CommonRoutines.OptimizeMdxCommand, is recorded as a QueryHistory in mvarQueryInternalBase, and
' is executed.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerResultsTableSource
        Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource

#Region "IQueryTableSumAndAverageExecutable"
        ''' <summary>
        ''' Menu-click handler. It resolves the measure from the sender's Tag, then either forwards
        ''' the request to the designer, toggles the SumBottom table operation, or builds and runs
        ''' its own MDX. Every early exit returns without any message to the user.
        ''' </summary>
        Protected NotOverridable Overrides Sub OnMeasureSumBottom(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim MeasureUniqueName As String = ""
            Dim MeasureCaption As String = ""
            ' Starts empty and is appended to the WITH block only when it is non-empty.
            Dim mvarCurrentCalculatedMeasuresDefinitions As String = ""
            ' -1 is the "no axis found" marker; the guard before the MDX work returns when it is
            ' still -1.
            Dim mvarCurrentQueryAxisIndex As TableAxisIndexEnum = CType(-1, TableAxisIndexEnum)
            ' Set only when the Tag resolves to a measures-level member; it stays Nothing for any
            ' other Tag type and stops the handler.
            Dim mvarCurrentHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
            ' Collects every MEMBER definition across loop passes, so each new total member is
            ' appended after the earlier ones.
            Dim mvarMeasureDefinitionString As String = ""

            If sender Is Nothing Then
                Return
            End If

            ' This compares the exact runtime type, so an object of a class derived from
            ' ToolStripMenuItem is rejected here.
            If sender.GetType <> GetType(System.Windows.Forms.ToolStripMenuItem) Then
                Return
            End If

            Dim DesignerMenu As ToolStripMenuItem = sender

            If DesignerMenu Is Nothing Then
                Return
            End If

            ' The Tag carries the measure identity; without it there is nothing to total.
            If DesignerMenu.Tag Is Nothing Then
                Return
            End If

            Try
                ' Select Case True runs the first Case whose Tag type matches exactly. A Tag of
                ' any other type matches no Case and leaves the hierarchy Nothing, which the check
                ' after the Select ends.
                Select Case True
                    ' Parsed query member branch: the member must have a Level and that Level must
                    ' be a measures level. The axis index is read straight from the member.
                    Case DesignerMenu.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        Dim T As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember = DesignerMenu.Tag
                        If T Is Nothing Then
                            Return
                        End If
                        If T.Level Is Nothing Then
                            Return
                        End If
                        If T.Level.IsMeasureLevel = False Then
                            Return
                        End If

                        MeasureUniqueName = T.UniqueName
                        MeasureCaption = T.Caption
                        mvarCurrentHeirarchy = T.Level.Heirarchy
                        mvarCurrentQueryAxisIndex = T.TableAxisIndex
                    ' ADOMD Member branch: the level is looked up on the selected cube by the
                    ' member's LevelName and must be a measures level. The axis index is worked
                    ' out from the member by GetTableAxisIndex.
                    Case DesignerMenu.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Dim M As Microsoft.AnalysisServices.AdomdClient.Member = DesignerMenu.Tag
                        If M Is Nothing Then
                            Return
                        End If
                        Dim L As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

                        L = QueryTableResult.SelectedCube.LevelFromUniqueName(M.LevelName)
                        If L Is Nothing Then
                            Return
                        End If

                        If L.IsMeasureLevel = False Then
                            Return
                        End If

                        MeasureUniqueName = M.UniqueName
                        MeasureCaption = M.Caption
                        mvarCurrentHeirarchy = L.Heirarchy

                        mvarCurrentQueryAxisIndex = GetTableAxisIndex(M)

                End Select

                ' All four values must be filled before any query work starts. A missing
                ' hierarchy, empty name, empty caption or -1 axis ends the handler quietly.
                If mvarCurrentHeirarchy Is Nothing Then
                    Return
                End If

                If MeasureUniqueName = "" Then
                    Return
                End If

                If MeasureCaption = "" Then
                    Return
                End If

                If mvarCurrentQueryAxisIndex = -1 Then
                    Return
                End If

                ' setup all potential tree dimensions
                Dim TableRowDimension As String = ""
                Dim TableColumnDimension As String = ""
                Dim TableColumnDimensionOptions As String = ""
                Dim TableRowDimensionOptions As String = ""

                ' Query axis object 0 supplies the column set and object 1 the row set. Each gives
                ' both the set text and the DIMENSION PROPERTIES list. With fewer axis objects,
                ' the matching strings stay empty.
                If QueryTableResult.QueryAxisObjects.Count > 0 Then
                    TableColumnDimension = QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                    TableColumnDimensionOptions = TableColumnDimensionOptions & QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If

                If QueryTableResult.QueryAxisObjects.Count > 1 Then
                    TableRowDimension = QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                    TableRowDimensionOptions = TableRowDimensionOptions & QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                ' CheckForDesigner decides IsItDesigner. In designer mode the click is only
                ' forwarded and no query is run here.
                CheckForDesigner()

                If IsItDesigner = True Then
                    Try

                        ' flagSUM passes on whether a bottom sum already exists, so the designer
                        ' receives the current state rather than the wanted one.
                        Dim flagSUM As Boolean = False
                        If Me.hasSumBottom = True Then
                            flagSUM = True
                        End If
                        ' IsItDesigner is cleared before the forwarded call. The designer packet
                        ' is "unique||||caption||||hierarchy", for example
                        ' "[Measures].[Sales]||||Sales||||[Measures]", and the axis index goes
                        ' along as text.
                        IsItDesigner = False
                        Me.DesignerCommandClick(sender, Nothing, "SumBottom", flagSUM, _
                                MeasureUniqueName & "||||" & MeasureCaption & "||||" & mvarCurrentHeirarchy.UniqueName _
                                , Nothing, MeasureCaption, mvarCurrentQueryAxisIndex.ToString, Nothing, Nothing)
                    Catch ex As Exception
                        ' Errors from the designer call are reported through Utility.E. The
                        ' handler then returns either way, so a failed designer call never falls
                        ' through to query execution.
                        GarroTix.Orion.Utility.E(ex)
                    End Try
                    Return
                End If
                TestingMod_SumAndAverage = True

                Dim NegativeMdx, NegativeWithClause, NegativeRowsString, NegativeColumnsString As String
                Dim NegativeQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult


                ' A fresh result is rebuilt from the stored "TableOperationsBaseMDX" only when
                ' table operations already exist and that style value is non-empty. It keeps the
                ' same cube, row and column hierarchies, DisplayMode and operations list.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                    NegativeMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                    ' The current result, and with it the current MDX, may already hold earlier
                    ' sum or average members. Starting from the base MDX keeps those members from
                    ' being totalled a second time.
                    NegativeQueryTableResult = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(QueryTableResult.SelectedCube, NegativeMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    NegativeQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                    NegativeQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList


                    Try

                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are skipped,
                        ' so only the plain measures are carried over. An exception during the
                        ' copy is swallowed, and the new result keeps whatever was added before
                        ' it.
                        For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                            If qm.MeasureCaption.Contains(SUMA_STRING) OrElse qm.MeasureCaption.Contains(AVG_STRING) Then
                                Continue For
                            End If
                            NegativeQueryTableResult.QueryMeasures.Add(qm)
                        Next

                    Catch ex As Exception

                    End Try

                Else
                    ' With no operations or no stored base, the current result and its original
                    ' MDX act as the base.
                    NegativeQueryTableResult = QueryTableResult
                    NegativeMdx = QueryTableResult.OrginalMdx
                End If


                ' The operation string is "SumBottom||||unique||||caption||||hierarchy||||axis".
                ' For example, [Measures].[Sales] with caption Sales on axis 1 gives
                ' "SumBottom||||[Measures].[Sales]||||Sales||||[Measures]||||1".
                If TestingMod_SumAndAverage = True Then
                    Dim mystr As String
                    mystr = "SumBottom"
                    mystr = mystr & "||||" & MeasureUniqueName
                    mystr = mystr & "||||" & MeasureCaption
                    mystr = mystr & "||||" & mvarCurrentHeirarchy.UniqueName
                    mystr = mystr & "||||" & mvarCurrentQueryAxisIndex.ToString

                    ' This works as a toggle: an existing bottom sum is removed, and a missing one
                    ' is added.
                    If Me.hasSumBottom = True Then
                        Me.TableOperationsList_Remove("SumBottom", NegativeQueryTableResult)
                    Else
                        Me.TableOperationsList_Add("SumBottom", mystr, NegativeQueryTableResult)
                    End If

                    ' Packing runs after the add or remove, so the list holds the current
                    ' operations before they are applied.
                    Me.TableOperationsList_Pack(QueryTableResult.TableOperationsList)

                    Me.SetTableOperationsFromDesigner(NegativeQueryTableResult.TableOperationsList, NegativeMdx)
                    ' The base MDX is stored before AdditionalRowsAndColumnsCalculation rewrites
                    ' the local text. The stored value is therefore the text without the
                    ' operations applied.
                    Me.TableOperationsMDX_Set(NegativeMdx)

                    NegativeMdx = AdditionalRowsAndColumnsCalculation(sender, e, NegativeQueryTableResult, NegativeMdx)

                    ' The rewritten MDX is executed, and the handler returns before the hand-built
                    ' MDX path below.
                    ExecuteInternalQuery(NegativeMdx, False)

                    Return
                End If

                ' Reset the builders for the hand-built MDX path. Each piece is a pipe-separated
                ' token string that is assembled later.
                NegativeRowsString = ""
                NegativeWithClause = ""
                NegativeColumnsString = ""
                mvarMeasureDefinitionString = ""


                ' Only axis 0 (measure on columns) and axis 1 (measure on rows) build anything.
                ' Any other index leaves the column string empty, and the check after the Select
                ' returns.
                Select Case mvarCurrentQueryAxisIndex

                    ' Measure on columns: a total member is added for every row hierarchy, and the
                    ' totals become one extra row combination.
                    Case Is = 0

                        If TableRowDimension <> "" Then

                            Dim DimensionsParser As New GarroTix.Strings.CPStrings

                            Dim DimensionUniqueName As String = ""
                            Dim RecomendedSetName As String = ""

                            Dim TotalSetMdx As String = ""
                            Dim SumSetDefinitionsString As String = ""


                            Dim TotalSet As New GarroTix.Strings.CPStrings

                            Dim SumDefinitionString As String = ""

                            ' The row hierarchy names are gathered into DimensionsParser. The
                            ' False argument differs from the True used in the axis 1 case.
                            QueryTableResult.ExtractRowDimensions(DimensionsParser, False)

                            ' With no row hierarchies, row totals are skipped and only the column
                            ' axis is rebuilt.
                            If DimensionsParser Is Nothing OrElse DimensionsParser.Count <= 0 Then
                                GoTo NoRowDimensionSetUp
                            End If

                            RecomendedSetName = "CubePlayerRowSet"

                            ' GetSetUniqueName is seeded with "CubePlayerRowSet" and returns the
                            ' name to use for the set in this query. An empty answer aborts the
                            ' whole handler.
                            RecomendedSetName = GetSetUniqueName(RecomendedSetName, NegativeQueryTableResult)
                            If RecomendedSetName = "" Then
                                Return
                            End If

                            ' This produces, for example, "SET|CubePlayerRowSet|AS|'|<row
                            ' set>|'|": the original row set under a name that the totals and the
                            ' Union can refer to.
                            SumSetDefinitionsString = SumSetDefinitionsString & "SET|"
                            SumSetDefinitionsString = SumSetDefinitionsString & RecomendedSetName & "|"
                            SumSetDefinitionsString = SumSetDefinitionsString & "AS|"
                            SumSetDefinitionsString = SumSetDefinitionsString & "'|"
                            SumSetDefinitionsString = SumSetDefinitionsString & TableRowDimension & "|"
                            SumSetDefinitionsString = SumSetDefinitionsString & "'|"


                            For Index As Integer = 0 To DimensionsParser.Count - 1

                                DimensionUniqueName = ""

                                ' Each row hierarchy gets a calculated member named from "Total"
                                ' by GetMemberUniqueName. If any name comes back empty, the whole
                                ' handler stops.
                                DimensionUniqueName = GetMemberUniqueName(DimensionsParser(Index), _
                                                "Total", NegativeQueryTableResult)
                                If DimensionUniqueName = "" Then
                                    Return
                                End If

                                TotalSet.Add(DimensionUniqueName)


                                TotalSetMdx = ""

                                ' Devart servers sum the hierarchy's CurrentMember over the named
                                ' set, and ProClarity servers use Aggregate of the set. For any
                                ' other server type the formula stays empty, and the member text
                                ' ends at "AS|".
                                Select Case QueryTableResult.SelectedCube.ServerType
                                    Case OlapServerType.Devart
                                        TotalSetMdx = TotalSetMdx & "'|"
                                        TotalSetMdx = TotalSetMdx & "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                        TotalSetMdx = TotalSetMdx & "'|"
                                        TotalSetMdx = Replace(TotalSetMdx, "DIMENSION_|", DimensionsParser(Index))
                                        TotalSetMdx = Replace(TotalSetMdx, "SET_|", RecomendedSetName)
                                    Case OlapServerType.ProClarity

                                        TotalSetMdx = TotalSetMdx & "'|"
                                        TotalSetMdx = TotalSetMdx & "Aggregate(SET_|)"
                                        TotalSetMdx = TotalSetMdx & "'|"
                                        TotalSetMdx = Replace(TotalSetMdx, "SET_|", RecomendedSetName)

                                End Select

                                ' The MEMBER definition is appended to the accumulated
                                ' definitions, not put in their place, so there is one member per
                                ' row hierarchy.
                                SumDefinitionString = mvarMeasureDefinitionString
                                SumDefinitionString = SumDefinitionString & "MEMBER|"
                                SumDefinitionString = SumDefinitionString & DimensionUniqueName & "|"
                                SumDefinitionString = SumDefinitionString & "AS|"
                                SumDefinitionString = SumDefinitionString & TotalSetMdx
                                mvarMeasureDefinitionString = SumDefinitionString

                            Next

                            If SumSetDefinitionsString <> "" Then
                                NegativeWithClause = NegativeWithClause & SumSetDefinitionsString
                            End If


                            ' The rows become the named set followed by one tuple of all the
                            ' totals. The tuple is a single member, or a left-nested CrossJoin of
                            ' the totals.
                            If TotalSet.Count > 0 Then
                                NegativeRowsString = ""
                                If NegativeQueryTableResult.IsNonEmptyDefinedOnRow = True Then
                                    NegativeRowsString = NegativeRowsString & "NON EMPTY|"
                                End If

                                NegativeRowsString = NegativeRowsString & "Union(" & RecomendedSetName & ","


                                ' For 1 total the tuple is {T0}, and for 2 totals it is
                                ' CrossJoin({T0},{T1}).
                                Select Case TotalSet.Count
                                    Case Is = 1
                                        NegativeRowsString = NegativeRowsString & "{"
                                        NegativeRowsString = NegativeRowsString & TotalSet.Item(0)
                                        NegativeRowsString = NegativeRowsString & "}"

                                    Case Is = 2
                                        NegativeRowsString = NegativeRowsString & "CrossJoin"
                                        NegativeRowsString = NegativeRowsString & "("
                                        NegativeRowsString = NegativeRowsString & "{"
                                        NegativeRowsString = NegativeRowsString & TotalSet.Item(0)
                                        NegativeRowsString = NegativeRowsString & "}"
                                        NegativeRowsString = NegativeRowsString & ","
                                        NegativeRowsString = NegativeRowsString & "{"
                                        NegativeRowsString = NegativeRowsString & TotalSet.Item(1)
                                        NegativeRowsString = NegativeRowsString & "}"
                                        NegativeRowsString = NegativeRowsString & ")"
                                    ' For more than 2 totals, one extra "CrossJoin(" is opened for
                                    ' each total after the second, then the base pair is written,
                                    ' then each extra total closes one level. For 4 totals this
                                    ' gives CrossJoin(CrossJoin(CrossJoin({T0},{T1}),{T2}),{T3}).
                                    Case Is > 2
                                        Dim CrossjoinString As String = ""
                                        CrossjoinString = CrossjoinString & "CrossJoin"
                                        CrossjoinString = CrossjoinString & "("
                                        CrossjoinString = CrossjoinString & "{"
                                        CrossjoinString = CrossjoinString & TotalSet.Item(0)
                                        CrossjoinString = CrossjoinString & "}"
                                        CrossjoinString = CrossjoinString & ","
                                        CrossjoinString = CrossjoinString & "{"
                                        CrossjoinString = CrossjoinString & TotalSet.Item(1)
                                        CrossjoinString = CrossjoinString & "}"
                                        CrossjoinString = CrossjoinString & ")"

                                        Dim UbTotalSelt As Integer = TotalSet.Count - 3
                                        If UbTotalSelt >= 0 Then
                                            For Index As Integer = 2 To TotalSet.Count - 1
                                                NegativeRowsString = NegativeRowsString & "CrossJoin"
                                                NegativeRowsString = NegativeRowsString & "("
                                            Next
                                            NegativeRowsString = NegativeRowsString & CrossjoinString
                                            For Index As Integer = 2 To TotalSet.Count - 1
                                                NegativeRowsString = NegativeRowsString & ","
                                                NegativeRowsString = NegativeRowsString & "{"
                                                NegativeRowsString = NegativeRowsString & TotalSet.Item(Index)
                                                NegativeRowsString = NegativeRowsString & "}"
                                                NegativeRowsString = NegativeRowsString & ")"
                                            Next
                                        End If
                                End Select

                                ' This closes the Union. The row DIMENSION PROPERTIES are then
                                ' re-added so the row headers keep their member properties.
                                NegativeRowsString = NegativeRowsString & ")|"

                                If TableRowDimensionOptions <> "" Then
                                    NegativeRowsString = NegativeRowsString & "DIMENSION PROPERTIES|"
                                    NegativeRowsString = NegativeRowsString & TableRowDimensionOptions & "|"
                                End If

                            End If


                        End If


' This is reached after the row setup or by the jump when there are no row hierarchies. The column
' set is reused as it was, keeping NON EMPTY if the query had it on columns.
NoRowDimensionSetUp:

                        If TableColumnDimension <> "" Then
                            NegativeColumnsString = ""
                            If NegativeQueryTableResult.IsNonEmptyDefinedOnColumn = True Then
                                NegativeColumnsString = NegativeColumnsString & "NON EMPTY|"
                            End If

                            NegativeColumnsString = NegativeColumnsString & TableColumnDimension & "|"

                            If TableColumnDimensionOptions <> "" Then
                                NegativeColumnsString = NegativeColumnsString & "DIMENSION PROPERTIES|"
                                NegativeColumnsString = NegativeColumnsString & TableColumnDimensionOptions & "|"
                            End If

                        End If


                    ' Measure on rows: the measure's own hierarchy gets a sum member, and every
                    ' other row hierarchy gets a "Total" member.
                    Case Is = 1

                        If TableRowDimension <> "" Then

                            Dim DimensionsParser As New GarroTix.Strings.CPStrings

                            Dim DimensionUniqueName As String = ""
                            Dim RecomendedSetName As String = ""

                            Dim TotalSetMdx As String = ""
                            Dim SumSetDefinitionsString As String = ""

                            Dim TotalSet As New GarroTix.Strings.CPStrings

                            Dim SumDefinitionString As String = ""

                            ' The row hierarchy names are extracted with True, in contrast to the
                            ' False used in the axis 0 case.
                            QueryTableResult.ExtractRowDimensions(DimensionsParser, True)

                            If DimensionsParser Is Nothing OrElse DimensionsParser.Count <= 0 Then
                                GoTo NoRowMeasureSetUp
                            End If

                            RecomendedSetName = "CubePlayerRowSet"

                            RecomendedSetName = GetSetUniqueName(RecomendedSetName, NegativeQueryTableResult)
                            If RecomendedSetName = "" Then
                                Return
                            End If

                            SumSetDefinitionsString = SumSetDefinitionsString & "SET|"
                            SumSetDefinitionsString = SumSetDefinitionsString & RecomendedSetName & "|"
                            SumSetDefinitionsString = SumSetDefinitionsString & "AS|"
                            SumSetDefinitionsString = SumSetDefinitionsString & "'|"
                            SumSetDefinitionsString = SumSetDefinitionsString & TableRowDimension & "|"
                            SumSetDefinitionsString = SumSetDefinitionsString & "'|"

                            For Index As Integer = 0 To DimensionsParser.Count - 1

                                DimensionUniqueName = ""

                                ' The hierarchy that holds the measure gets a sum member named by
                                ' GetSumMemberUniqueName from the caption and SUMA_STRING. Its
                                ' formula sums the measure over the named set whatever the server
                                ' type.
                                If mvarCurrentHeirarchy.UniqueName.Equals(DimensionsParser(Index)) Then

                                    DimensionUniqueName = GetSumMemberUniqueName(DimensionsParser(Index), _
                                                    MeasureCaption, SUMA_STRING, NegativeQueryTableResult)

                                    If DimensionUniqueName = "" Then
                                        Return
                                    End If

                                    TotalSet.Add(DimensionUniqueName)

                                    TotalSetMdx = ""

                                    TotalSetMdx = TotalSetMdx & "'|"
                                    TotalSetMdx = TotalSetMdx & "Sum(Generate(SET_|,{MEASURE_|}))"
                                    TotalSetMdx = TotalSetMdx & "'|"
                                    TotalSetMdx = Replace(TotalSetMdx, "MEASURE_|", MeasureUniqueName)
                                    TotalSetMdx = Replace(TotalSetMdx, "SET_|", RecomendedSetName)

                                    SumDefinitionString = mvarMeasureDefinitionString
                                    SumDefinitionString = SumDefinitionString & "MEMBER|"
                                    SumDefinitionString = SumDefinitionString & DimensionUniqueName & "|"
                                    SumDefinitionString = SumDefinitionString & "AS|"
                                    SumDefinitionString = SumDefinitionString & TotalSetMdx
                                    mvarMeasureDefinitionString = SumDefinitionString


                                    ' On ProClarity the sum member takes the FORMAT_STRING of the
                                    ' matching query measure, found by unique name. If the measure
                                    ' is not found or has no format string, nothing is added.
                                    If QueryTableResult.SelectedCube.ServerType = OlapServerType.ProClarity Then

                                        Dim CurrentQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing

                                        CurrentQueryMeasure = QueryTableResult.QueryMeasures.Item(MeasureUniqueName)

                                        If CurrentQueryMeasure Is Nothing OrElse CurrentQueryMeasure.FormatString = "" Then
                                            'Nothing to do.
                                        Else
                                            ' The format text is appended right after the formula,
                                            ' so it belongs to the MEMBER just written. For
                                            ' example:
                                            ' "...'Sum(Generate(CubePlayerRowSet,{[Measures].[Sales]}))'|,FORMAT_STRING=
                                            ' '#,##0'".
                                            mvarMeasureDefinitionString = mvarMeasureDefinitionString & ",FORMAT_STRING= '" & CurrentQueryMeasure.FormatString & "'"
                                        End If

                                    End If

                                Else


                                    ' Hierarchies other than the measure's get a "Total" member,
                                    ' as in the axis 0 case.
                                    DimensionUniqueName = GetMemberUniqueName(DimensionsParser(Index), _
                                                    "Total", NegativeQueryTableResult)

                                    If DimensionUniqueName = "" Then
                                        Return
                                    End If

                                    TotalSet.Add(DimensionUniqueName)

                                    TotalSetMdx = ""

                                    Select Case QueryTableResult.SelectedCube.ServerType
                                        Case OlapServerType.Devart
                                            TotalSetMdx = TotalSetMdx & "'|"
                                            TotalSetMdx = TotalSetMdx & "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                            TotalSetMdx = TotalSetMdx & "'|"
                                            TotalSetMdx = Replace(TotalSetMdx, "DIMENSION_|", DimensionsParser(Index))
                                            TotalSetMdx = Replace(TotalSetMdx, "SET_|", RecomendedSetName)
                                        ' Here ProClarity aggregates Extract(set, hierarchy)
                                        ' instead of the whole set, so the total covers only that
                                        ' hierarchy's members of the set.
                                        Case OlapServerType.ProClarity

                                            TotalSetMdx = TotalSetMdx & "'|"
                                            TotalSetMdx = TotalSetMdx & "Aggregate(Extract(SET_|,DIMENSION_|))"
                                            TotalSetMdx = TotalSetMdx & "'|"
                                            TotalSetMdx = Replace(TotalSetMdx, "DIMENSION_|", DimensionsParser(Index))
                                            TotalSetMdx = Replace(TotalSetMdx, "SET_|", RecomendedSetName)

                                    End Select

                                    SumDefinitionString = mvarMeasureDefinitionString
                                    SumDefinitionString = SumDefinitionString & "MEMBER|"
                                    SumDefinitionString = SumDefinitionString & DimensionUniqueName & "|"
                                    SumDefinitionString = SumDefinitionString & "AS|"
                                    SumDefinitionString = SumDefinitionString & TotalSetMdx
                                    mvarMeasureDefinitionString = SumDefinitionString

                                End If

                            Next

                            If SumSetDefinitionsString <> "" Then
                                NegativeWithClause = NegativeWithClause & SumSetDefinitionsString
                            End If


                            ' The row tuple is built the same way as in the axis 0 case, with the
                            ' sum member placed in TotalSet at its hierarchy's position.
                            If TotalSet.Count > 0 Then
                                NegativeRowsString = ""
                                If NegativeQueryTableResult.IsNonEmptyDefinedOnRow = True Then
                                    NegativeRowsString = NegativeRowsString & "NON EMPTY|"
                                End If
                                NegativeRowsString = NegativeRowsString & "Union(" & RecomendedSetName & ","

                                Select Case TotalSet.Count
                                    Case Is = 1
                                        NegativeRowsString = NegativeRowsString & "{"
                                        NegativeRowsString = NegativeRowsString & TotalSet.Item(0)
                                        NegativeRowsString = NegativeRowsString & "}"

                                    Case Is = 2
                                        NegativeRowsString = NegativeRowsString & "CrossJoin"
                                        NegativeRowsString = NegativeRowsString & "("
                                        NegativeRowsString = NegativeRowsString & "{"
                                        NegativeRowsString = NegativeRowsString & TotalSet.Item(0)
                                        NegativeRowsString = NegativeRowsString & "}"
                                        NegativeRowsString = NegativeRowsString & ","
                                        NegativeRowsString = NegativeRowsString & "{"
                                        NegativeRowsString = NegativeRowsString & TotalSet.Item(1)
                                        NegativeRowsString = NegativeRowsString & "}"
                                        NegativeRowsString = NegativeRowsString & ")"
                                    Case Is > 2
                                        Dim CrossjoinString As String = ""
                                        CrossjoinString = CrossjoinString & "CrossJoin"
                                        CrossjoinString = CrossjoinString & "("
                                        CrossjoinString = CrossjoinString & "{"
                                        CrossjoinString = CrossjoinString & TotalSet.Item(0)
                                        CrossjoinString = CrossjoinString & "}"
                                        CrossjoinString = CrossjoinString & ","
                                        CrossjoinString = CrossjoinString & "{"
                                        CrossjoinString = CrossjoinString & TotalSet.Item(1)
                                        CrossjoinString = CrossjoinString & "}"
                                        CrossjoinString = CrossjoinString & ")"

                                        Dim UbTotalSelt As Integer = TotalSet.Count - 3
                                        If UbTotalSelt >= 0 Then
                                            For Index As Integer = 2 To TotalSet.Count - 1
                                                NegativeRowsString = NegativeRowsString & "CrossJoin"
                                                NegativeRowsString = NegativeRowsString & "("
                                            Next
                                            NegativeRowsString = NegativeRowsString & CrossjoinString
                                            For Index As Integer = 2 To TotalSet.Count - 1
                                                NegativeRowsString = NegativeRowsString & ","
                                                NegativeRowsString = NegativeRowsString & "{"
                                                NegativeRowsString = NegativeRowsString & TotalSet.Item(Index)
                                                NegativeRowsString = NegativeRowsString & "}"
                                                NegativeRowsString = NegativeRowsString & ")"
                                            Next
                                        End If
                                End Select
                                NegativeRowsString = NegativeRowsString & ")|"

                                If TableRowDimensionOptions <> "" Then
                                    NegativeRowsString = NegativeRowsString & "DIMENSION PROPERTIES|"
                                    NegativeRowsString = NegativeRowsString & TableRowDimensionOptions & "|"
                                End If

                            End If


                        End If


' Label target when there are no row hierarchies. The column rebuild matches the axis 0 case.
NoRowMeasureSetUp:

                        If TableColumnDimension <> "" Then
                            NegativeColumnsString = ""
                            If NegativeQueryTableResult.IsNonEmptyDefinedOnColumn = True Then
                                NegativeColumnsString = NegativeColumnsString & "NON EMPTY|"
                            End If

                            NegativeColumnsString = NegativeColumnsString & TableColumnDimension & "|"

                            If TableColumnDimensionOptions <> "" Then
                                NegativeColumnsString = NegativeColumnsString & "DIMENSION PROPERTIES|"
                                NegativeColumnsString = NegativeColumnsString & TableColumnDimensionOptions & "|"
                            End If

                        End If

                End Select

                ' A SELECT cannot be formed without a column axis, so nothing is executed.
                If NegativeColumnsString = "" Then
                    Return
                End If

                NegativeMdx = ""

                ' The WITH block is assembled in this order: the original WITH clause, the new
                ' SET, the MEMBER definitions, then any calculated measure definitions. "WITH|" is
                ' written once, before the first non-empty part only.
                If QueryTableResult.WithClause <> "" Then
                    NegativeMdx = NegativeMdx & "WITH|"
                    NegativeMdx = NegativeMdx & QueryTableResult.WithClause & "|"
                End If

                If NegativeWithClause <> "" Then
                    If NegativeMdx = "" Then
                        NegativeMdx = NegativeMdx & "WITH|"
                    End If
                    NegativeMdx = NegativeMdx & NegativeWithClause & "|"
                End If

                If mvarMeasureDefinitionString <> "" Then
                    If NegativeMdx = "" Then
                        NegativeMdx = NegativeMdx & "WITH|"
                    End If
                    NegativeMdx = NegativeMdx & mvarMeasureDefinitionString & "|"
                End If

                If mvarCurrentCalculatedMeasuresDefinitions <> "" Then
                    If NegativeMdx = "" Then
                        NegativeMdx = NegativeMdx & "WITH|"
                    End If
                    NegativeMdx = NegativeMdx & mvarCurrentCalculatedMeasuresDefinitions & "|"
                End If

                If NegativeMdx <> "" Then
                    ' GetWithMdx is applied only when a WITH block exists. A query with no
                    ' definitions goes straight to SELECT.
                    NegativeMdx = GetWithMdx(NegativeMdx)
                End If


                ' The columns always go on AXIS(0). AXIS(1) is written only when a row string was
                ' built, so a query without row hierarchies returns columns only.
                NegativeMdx = NegativeMdx & "SELECT|"
                NegativeMdx = NegativeMdx & NegativeColumnsString & "|"
                NegativeMdx = NegativeMdx & "ON AXIS(0)|"

                If NegativeRowsString <> "" Then
                    NegativeMdx = NegativeMdx & ",|"
                    NegativeMdx = NegativeMdx & NegativeRowsString & "|"
                    NegativeMdx = NegativeMdx & "ON AXIS(1)|"
                End If

                NegativeMdx = NegativeMdx & "FROM|"
                NegativeMdx = NegativeMdx & QueryTableResult.CubeName & "|"

                ' The original slicer is kept, so the totals are calculated under the same WHERE
                ' filter as the displayed grid.
                If QueryTableResult.WhereClause <> "" Then
                    NegativeMdx = NegativeMdx & "WHERE|" & QueryTableResult.WhereClause
                End If

                ' OptimizeMdxCommand runs before CELL PROPERTIES is appended. That clause is added
                ' afterwards with CRLF separators and does not go through the optimiser.
                NegativeMdx = CommonRoutines.OptimizeMdxCommand(NegativeMdx)

                If QueryTableResult.CellPropertiesClause <> "" Then
                    NegativeMdx = NegativeMdx & vbCrLf & vbCrLf & _
                        "CELL PROPERTIES" & vbCrLf & _
                        QueryTableResult.CellPropertiesClause
                End If

                ' Any earlier internal query entry is dropped. A new history entry of type
                ' SumBottomCalculation is created under the same parent as mvarQueryHistories.
                If mvarQueryInternalBase IsNot Nothing Then
                    mvarQueryInternalBase = Nothing
                End If

                mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.SumBottomCalculation)
                ' The short name strips "[Measures]", dots and brackets. For example,
                ' "[Measures].[Sales]" becomes ".[Sales]", then "[Sales]", then "Sales".
                mvarQueryInternalBase.ShortName = Replace(MeasureUniqueName, "[Measures]", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")

                mvarQueryInternalBase.ItemUniqueName = MeasureUniqueName
                ' The friendly name is the localized bottom-sum label followed by the short name
                ' in parentheses, for example "<label>(Sales)".
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS_BOTTOM & "(" _
                                & mvarQueryInternalBase.ShortName & ")"

                If NegativeMdx <> "" Then
                    ExecuteInternalQuery(NegativeMdx, False)
                End If

            Catch ex As Exception
                ' Any exception on the lookup or query path is reported through Utility.E and not
                ' rethrown, so the menu click never raises to the caller.
                GarroTix.Orion.Utility.E(ex)
            End Try


        End Sub

#End Region

    End Class
End Namespace
