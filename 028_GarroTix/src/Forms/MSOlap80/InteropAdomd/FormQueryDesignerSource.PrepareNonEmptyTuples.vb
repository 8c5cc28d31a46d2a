' Builds the MDX command for the query designer from the row, column, filter and measure data
' sources, and publishes it to the designer and the query editor. The procedure gathers parser
' object lists from each source and hands the save lists and functions to mvarQueryDesigner. It
' then drives ParserDesigner instances for the column axis, the row axis and the filter slicer,
' collecting SELECT, WITH, WHERE and sub-select fragments joined by "|" separators. These
' fragments are stitched into one string and passed through CommonRoutines.OptimizeMdxCommand;
' when a designer exists, the result also goes through Prepare_CELL_PROPERTIES before it is stored
' and optionally executed. Three separate Try blocks handle building, publishing and the final
' PostaviCaptionZaMjere call, so a failure in one still lets the later ones run.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Forms.MSOlap80.InteropAdomd

    Partial Public Class FormQueryDesignerSource
        Inherits FormQueryResultsSource

#Region "Page (New Asembly for the Query DesignerSource)"

#Region "Prepare Query Designer MDX Command"

#Region " OnPrepareNonEmpty_Tuples"

        ''' <summary>
        ''' Rebuilds the command from scratch on every call, and every fragment string starts empty.
        ''' When the designer exists and the layout has no column axis (rows only, or measures
        ''' placed in rows with no columns), the work goes to OnPrepareNonEmptyNoColumns and the
        ''' method returns at once. If no column items remain after measures are placed, mdxSelect
        ''' stays empty, and that empty text is still published by the second Try block.
        ''' </summary>
        Private Sub OnPrepareNonEmpty_Tuples()
            '------------------------------------
            'Start with prepare
            '------------------------------------

            Dim rowItems As ParserObjects
            Dim colItems As ParserObjects
            Dim filterItems As ParserObjects
            Dim dataMembers As ParserObjects

            ' Separate lists kept for saving. Only these reach mvarQueryDesigner through the
            ' Add*Members calls, while the live lists above receive the measures and member
            ' properties and are turned into text.
            Dim rowItems_for_save As ParserObjects
            Dim colItems_for_save As ParserObjects
            Dim filterItems_for_save As ParserObjects
            Dim dataMembers_for_save As ParserObjects

            ' These lists feed WithFromHidenWithMembers near the end, and its output is added to
            ' the WITH section after the axis and filter fragments.
            Dim rowItemsWith As ParserObjects
            Dim colItemsWith As ParserObjects
            Dim filterItemsWith As ParserObjects
            Dim dataMembersWith As ParserObjects

            ' Accumulates the whole command as fragments joined by "|". If building fails part
            ' way, whatever was collected is still published afterwards.
            Dim mdxSelect As String = ""

            Dim mdxRowMemberProperties As ParserMemberProperties
            Dim mdxColMemberProperties As ParserMemberProperties

            Dim intNumberMemberProperties As Integer = 0

            Dim rowFunkcije As ParserFunctions = Nothing
            Dim colFunkcije As ParserFunctions = Nothing

            Dim mdxParserColumnFilter As ParserDesigner

            Dim filterMember As ParserFilterMember
            Dim filterMembers As ParserFilterMembers

            Dim currentObject As ParserObject

            ' WITH fragments are kept apart so they can be merged in a fixed order: plain WITH,
            ' then members with sets folded in, then filter WITH, then hidden WITH members.
            Dim strWithSetClause As String = ""

            Dim strResWith As String
            Dim strWithExpression As String = ""
            Dim strWithMemberExpression As String = ""

            Dim strRowHierarchies As String
            Dim strColHierarchies As String

            Dim strWithFilter As String = ""
            Dim strWhereClause As String = ""

            ' Set only when filtering is off. When it is non-empty, it replaces both the FROM and
            ' the WHERE clause with a sub-select over the filter data source's inner clause.
            Dim strFRomFilterWithCommand As String = ""


            Try

                ' Member properties are arranged against the row and column items first, because
                ' the property and measure sources are then arranged against that result. The
                ' returned count appears in the tab title; for example, 3 gives " (3) " between
                ' the two resource strings.
                intNumberMemberProperties = mvarMemberPropertyDimensionSource.ArrangeMemberProperties(RowDataSource.DataItems, ColumnDataSource.DataItems)
                mvarMemberPropertyDataSource.PrepareParserObjects(mvarMemberPropertyDimensionSource.ParserMemberProperties)
                mvarMemberPropertyDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)
                mvarMeasureDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)

                mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES + " (" & CStr(intNumberMemberProperties) & ") " + My.Resources.CubePlayerLocalization.ELEMENT_ITEMS

                ' Live parser lists for each area. Any of them may be Nothing, and the checks
                ' below treat Nothing as an empty area.
                colItems = ColumnDataSource.GetParserObjects
                rowItems = RowDataSource.GetParserObjects
                filterItems = FilterDataSource.GetParserObjects
                dataMembers = MeasureDataSource.GetParserObjects

                colItems_for_save = ColumnDataSource.GetParserObjects_forSave
                rowItems_for_save = RowDataSource.GetParserObjects_forSave
                filterItems_for_save = FilterDataSource.GetParserObjects_forSave
                dataMembers_for_save = MeasureDataSource.GetParserObjects_forSave

                colItemsWith = ColumnDataSource.GetParserObjects_With
                rowItemsWith = RowDataSource.GetParserObjects_With
                filterItemsWith = FilterDataSource.GetParserObjects_With
                dataMembersWith = MeasureDataSource.GetParserObjects_With

                rowFunkcije = QueryRowFunctionSelector.ParserFunctions
                colFunkcije = QueryColumnFunctionSelector.ParserFunctions

                ' With no columns, rows or measures, both command holders are cleared, but the
                ' method continues. Filter items alone never yield a command, because every axis
                ' step below needs column items.
                If colItems Is Nothing AndAlso rowItems Is Nothing AndAlso dataMembers Is Nothing Then
                    QueryEditorSource.MdxCommand = ""
                    QueryDesigner.MdxCommand = ""

                End If

                strRowHierarchies = ""
                strColHierarchies = ""

                ' The designer hand-off and the no-column shortcut depend on mvarQueryDesigner.
                ' Without it, the hierarchy strings stay empty and the shortcut check is skipped.
                If Not mvarQueryDesigner Is Nothing Then


                    mvarQueryDesigner.AddRowMembers(rowItems_for_save)
                    mvarQueryDesigner.AddColumnMembers(colItems_for_save)
                    mvarQueryDesigner.AddFilterMembers(filterItems_for_save)
                    mvarQueryDesigner.AddDataMembers(dataMembers_for_save)

                    mvarQueryDesigner.AddRowFunctions(rowFunkcije)
                    mvarQueryDesigner.AddColumnFunctions(colFunkcije)

                    strRowHierarchies = RowHierarchiesString
                    strColHierarchies = ColHierarchiesString

                    ' AndAlso binds tighter than Or, so this reads as three alternatives: rows
                    ' only; measures only with measures in rows; or rows plus measures with
                    ' measures in rows. Filter items play no part in the choice.
                    If colItems Is Nothing AndAlso rowItems IsNot Nothing AndAlso dataMembers Is Nothing Or _
                       colItems Is Nothing AndAlso rowItems Is Nothing AndAlso dataMembers IsNot Nothing AndAlso IsMeasureInRow Or _
                       colItems Is Nothing AndAlso rowItems IsNot Nothing AndAlso dataMembers IsNot Nothing AndAlso IsMeasureInRow Then
                        OnPrepareNonEmptyNoColumns()
                        ' Returning inside the Try means none of the publishing or caption steps
                        ' in this method run on this path.
                        Return
                    Else


                        '------------- Add special for inner dimension 01.20.2010 -------------
                        If mvarQueryDesigner.Cube.ServerType <> OlapServerType.olapServerTypeAnalysisServices Then
                            ' Inner queries are registered only when the cube's server type
                            ' differs from olapServerTypeAnalysisServices. The second argument is
                            ' True when filtering is off, the same condition under which
                            ' InnerClause is used further down.
                            mvarQueryDesigner.AddDesignerInnerQueries(FilterDataSource.DesignerInnerQueries, Not FilterDataSource.UseFilter)
                        End If

                        If RowDataSource.IsDimensionFunctionDefined Then
                            ' CP hierarchies are passed only when a dimension function is defined,
                            ' and Nothing is passed otherwise. UseGenerateFunction is passed in
                            ' both cases, and columns follow the same rule below.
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


                End If

                ' An exception while extracting function WITH expressions is passed to the outer
                ' handler, which reports it and stops building the query for this pass.
                If Not rowFunkcije Is Nothing AndAlso rowFunkcije.Count > 0 Then
                    ' Each function works out its WITH expression against the cube here, before
                    ' PrepareMdxCommand runs on the axis parser that receives the function list.
                    For Each pf As ParserFunction In rowFunkcije
                        pf.ExtractWithExpression(QueryDesigner.Cube)
                    Next
                End If

                If Not colFunkcije Is Nothing AndAlso colFunkcije.Count > 0 Then
                    For Each pf As ParserFunction In colFunkcije
                        pf.ExtractWithExpression(QueryDesigner.Cube)
                    Next
                End If


                ' Measures join the column axis when IsMeasureInColumn is set and the row axis
                ' otherwise, and the axis list is created if it was Nothing. For example, 2 column
                ' items and 3 measures with the flag on give 5 column items; with the flag off,
                ' columns keep 2 items and the 3 measures go to rows.
                If Not dataMembers Is Nothing AndAlso dataMembers.Count > 0 Then

                    For Each currentObject In dataMembers
                        If IsMeasureInColumn Then
                            If colItems Is Nothing Then
                                colItems = New ParserObjects(True, True)
                            End If
                            colItems.Add(currentObject)
                        Else
                            If rowItems Is Nothing Then
                                rowItems = New ParserObjects(True, True)
                            End If
                            rowItems.Add(currentObject)
                        End If
                    Next
                End If


                ' All query text is produced inside this block. The row axis, the filters and the
                ' FROM part are processed only when the column axis has at least one item.
                If Not colItems Is Nothing Then
                    If colItems.Count > 0 Then

                        ' A fresh collection for the filter members gathered below, so it is never
                        ' Nothing when checked later.
                        filterMembers = New ParserFilterMembers
                        mdxRowMemberProperties = Nothing
                        mdxColMemberProperties = Nothing

                        ' Both variables are reset to Nothing before this call supplies the row
                        ' and column member properties, so no values from an earlier pass are
                        ' reused.
                        mvarMemberPropertyDataSource.GetParserMemberProperties(mdxRowMemberProperties, mdxColMemberProperties)

                        ' The same variable is later reused for the row and filter parsers. The
                        ' FROM clause near the end is taken from whichever instance was created
                        ' last.
                        mdxParserColumnFilter = New ParserDesigner(colItems, strRowHierarchies, strColHierarchies, IsAllMembers, IsShortNames, False)
                        ' Empty-column discarding follows IsDiscardEmptyColumn here, while the row
                        ' parser uses IsDiscardEmptyRows.
                        mdxParserColumnFilter.IsNullableAxis = IsDiscardEmptyColumn
                        mdxParserColumnFilter.EnableDistinctMembers = IsDistinctMembers

                        mdxParserColumnFilter.OrganizeDimensions = ColumnDataSource.OrganizeDimensions

                        If ColumnDataSource.IsDimensionFunctionDefined Then
                            mdxParserColumnFilter.CPHeirarchies = ColumnDataSource.CPHeirarchies
                        End If
                        mdxParserColumnFilter.UseGenerateFunction = ColumnDataSource.UseGenerateFunction

                        If Not mdxColMemberProperties Is Nothing Then
                            mdxParserColumnFilter.ParserMemberProperties = mdxColMemberProperties
                        End If

                        If Not colFunkcije Is Nothing Then
                            mdxParserColumnFilter.ParserFunctions = colFunkcije

                        End If


                        ' When measures sit in columns, member properties marked IncludeInMeasure
                        ' from both the column and row lists are appended to the column items
                        ' after the parser is configured and before PrepareMdxCommand runs.
                        ' Objects failing IsValidObject are dropped, and the row axis does the
                        ' same when measures sit in rows.
                        If IsMeasureInColumn Then
                            If mdxColMemberProperties.Count > 0 Then
                                For Each cmp As ParserMemberProperty In mdxColMemberProperties
                                    If cmp.IncludeInMeasure Then
                                        Dim po As New ParserObject(cmp)
                                        If po.IsValidObject Then colItems.Add(po)
                                    End If
                                Next
                            End If

                            If mdxRowMemberProperties.Count > 0 Then
                                For Each rmp As ParserMemberProperty In mdxRowMemberProperties
                                    If rmp.IncludeInMeasure Then
                                        Dim po As New ParserObject(rmp)
                                        If po.IsValidObject Then colItems.Add(po)
                                    End If
                                Next
                            End If
                        End If

                        ' On success, the column parser supplies the first SELECT part and the
                        ' initial WITH, WITH MEMBER and WITH SET fragments. On failure, these stay
                        ' empty and the row step still runs.
                        If mdxParserColumnFilter.PrepareMdxCommand(ParserAxisIndex.olapColumnAxis, "") Then
                            mdxSelect = mdxParserColumnFilter.SelectClause

                            strWithExpression = mdxParserColumnFilter.WithClause

                            strWithMemberExpression = mdxParserColumnFilter.WithMemberClause
                            strWithSetClause = mdxParserColumnFilter.WithSetClause

                        End If

                        ' Rows are processed only inside the column block, so this method never
                        ' emits a row axis without a column axis.
                        If Not rowItems Is Nothing Then
                            If rowItems.Count > 0 Then

                                mdxParserColumnFilter = New ParserDesigner(rowItems, strRowHierarchies, strColHierarchies, IsAllMembers, IsShortNames, False)
                                mdxParserColumnFilter.IsNullableAxis = IsDiscardEmptyRows
                                mdxParserColumnFilter.EnableDistinctMembers = IsDistinctMembers

                                mdxParserColumnFilter.OrganizeDimensions = RowDataSource.OrganizeDimensions

                                If RowDataSource.IsDimensionFunctionDefined Then
                                    mdxParserColumnFilter.CPHeirarchies = RowDataSource.CPHeirarchies
                                End If
                                mdxParserColumnFilter.UseGenerateFunction = RowDataSource.UseGenerateFunction

                                If Not mdxRowMemberProperties Is Nothing Then
                                    mdxParserColumnFilter.ParserMemberProperties = mdxRowMemberProperties
                                End If

                                If Not rowFunkcije Is Nothing Then
                                    mdxParserColumnFilter.ParserFunctions = rowFunkcije

                                End If


                                If IsMeasureInRow Then
                                    If mdxColMemberProperties.Count > 0 Then
                                        For Each cmp As ParserMemberProperty In mdxColMemberProperties
                                            If cmp.IncludeInMeasure Then
                                                Dim po As New ParserObject(cmp)
                                                If po.IsValidObject Then rowItems.Add(po)
                                            End If
                                        Next
                                    End If

                                    If mdxRowMemberProperties.Count > 0 Then
                                        For Each rmp As ParserMemberProperty In mdxRowMemberProperties
                                            If rmp.IncludeInMeasure Then
                                                Dim po As New ParserObject(rmp)
                                                If po.IsValidObject Then rowItems.Add(po)
                                            End If
                                        Next
                                    End If
                                End If


                                If mdxParserColumnFilter.PrepareMdxCommand(ParserAxisIndex.olapRowAxis, "") Then
                                    ' The row SELECT text is appended directly after the column
                                    ' SELECT text, with no separator added here.
                                    mdxSelect &= mdxParserColumnFilter.SelectClause

                                    ' Once a column WITH exists, the row WITH is appended after a
                                    ' "|" even when the row WITH is empty.
                                    If strWithExpression.Equals(String.Empty) Then
                                        strWithExpression = mdxParserColumnFilter.WithClause
                                    Else
                                        strWithExpression &= "|" & mdxParserColumnFilter.WithClause
                                    End If

                                    ' Row member and set clauses get a trailing "|". For example,
                                    ' column member "A" and row member "B" give "A|B|", and with
                                    ' no column member the result is "B|".
                                    If mdxParserColumnFilter.WithMemberClause <> "" Then
                                        If strWithMemberExpression <> "" Then

                                            strWithMemberExpression &= "|" & mdxParserColumnFilter.WithMemberClause & "|"
                                        Else
                                            strWithMemberExpression = mdxParserColumnFilter.WithMemberClause & "|"
                                        End If
                                    End If

                                    If mdxParserColumnFilter.WithSetClause <> "" Then
                                        If strWithSetClause <> "" Then
                                            strWithSetClause &= "|" & mdxParserColumnFilter.WithSetClause & "|"
                                        Else
                                            strWithSetClause = mdxParserColumnFilter.WithSetClause & "|"
                                        End If
                                    End If

                                End If

                            End If
                        End If


                        ' With filter items but UseFilter off, the filters contribute neither a
                        ' WHERE clause nor WITH fragments; the inner clause is used instead.
                        If Not filterItems Is Nothing AndAlso filterItems.Count > 0 Then


                            ' WhereClause is called first. The filter members then read from the
                            ' parser are copied into filterMembers and turned into a filter WITH
                            ' command.
                            If FilterDataSource.UseFilter Then
                                mdxParserColumnFilter = New ParserDesigner(IsAllMembers, True)
                                mdxParserColumnFilter.measuresHUN = measuresHUn
                                strWhereClause = mdxParserColumnFilter.WhereClause(filterItems, True)


                                If Not mdxParserColumnFilter.ParserFilterMembers Is Nothing AndAlso mdxParserColumnFilter.ParserFilterMembers.Count > 0 Then
                                    For Each filterMember In mdxParserColumnFilter.ParserFilterMembers
                                        filterMembers.Add(filterMember)
                                    Next
                                End If

                                If Not filterMembers Is Nothing AndAlso filterMembers.Count > 0 Then
                                    strWithFilter = mdxParserColumnFilter.GetFilterWithCommand(filterMembers)
                                End If

                                ' A filter item contributes its with-expression only when its
                                ' server object is exactly a RangeMember, LocalCalculatedSet or
                                ' LocalCalculatedMember. GetType Is compares exact types, so
                                ' derived classes match no branch, and comparing the always-True
                                ' serverObjectType with the test is the same as using the test
                                ' directly.
                                For Each currentObject In filterItems
                                    If Not currentObject.ServerObject Is Nothing Then
                                        Dim serverObjectType As Boolean = True
                                        If serverObjectType = (currentObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)) Then
                                            If Not CType(currentObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).WithMemberExpression = String.Empty Then
                                                ' Each appended expression is followed by "|", and a
                                                ' leading "|" is added only when earlier filter text
                                                ' exists.
                                                If strWithFilter <> "" Then
                                                    strWithFilter &= "|" & CType(currentObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).WithMemberExpression & "|"
                                                Else
                                                    strWithFilter = CType(currentObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).WithMemberExpression & "|"
                                                End If

                                            End If
                                        ElseIf serverObjectType = (currentObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)) Then
                                            ' For calculated sets, the WithFilterExpression is
                                            ' taken rather than a member expression.
                                            If Not CType(currentObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithFilterExpression = String.Empty Then
                                                If strWithFilter <> "" Then
                                                    strWithFilter &= "|" & CType(currentObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithFilterExpression & "|"
                                                Else
                                                    strWithFilter = CType(currentObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithFilterExpression & "|"
                                                End If

                                            End If
                                        ElseIf serverObjectType = (currentObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)) Then
                                            If Not CType(currentObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).WithMemberExpression = String.Empty Then
                                                If strWithFilter <> "" Then
                                                    strWithFilter &= "|" & CType(currentObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).WithMemberExpression & "|"
                                                Else
                                                    strWithFilter = CType(currentObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).WithMemberExpression & "|"
                                                End If
                                            End If

                                        End If
                                    End If

                                Next
                            Else
                                ' With filtering off, the filter items build no WHERE; the inner
                                ' clause becomes the sub-select source instead.
                                strFRomFilterWithCommand = FilterDataSource.InnerClause
                            End If

                        Else
                            ' Without filter items the inner clause is used only when filtering
                            ' is off. It then becomes a sub-select FROM in place of the
                            ' normal FROM and WHERE.
                            If FilterDataSource.UseFilter = False Then
                                strFRomFilterWithCommand = FilterDataSource.InnerClause
                            End If

                        End If

                        ' Sets are folded into the member text, and then members into the WITH
                        ' text, each followed by "|". For example, column-only member "M" and set
                        ' "S" give "M|S|", and with WITH "W" this becomes "W|M|S||".
                        If Not strWithSetClause.Equals(String.Empty) Then
                            If Not strWithMemberExpression.Equals(String.Empty) Then
                                strWithMemberExpression &= "|"
                            End If
                            strWithMemberExpression &= strWithSetClause & "|"
                        End If

                        '-----------------------------------------------------------------------------------------

                        If Not strWithMemberExpression.Equals(String.Empty) Then
                            If Not strWithExpression.Equals(String.Empty) Then
                                strWithExpression &= "|"
                            End If
                            strWithExpression &= strWithMemberExpression & "|"
                        End If

                        '-----------------------------------------------------------------------------------------


                        strResWith = ""


                        ' Joins the axis WITH text with the filter WITH text. When both are empty,
                        ' strResWith stays empty and no WITH prefix is added.
                        If Not strWithExpression.Equals(String.Empty) Then
                            If strWithFilter <> "" Then
                                strResWith = strWithExpression & "|" & strWithFilter & "|"
                            Else
                                strResWith = strWithExpression & "|"
                            End If
                        Else
                            If strWithFilter <> "" Then
                                strResWith = strWithFilter & "|"
                            End If
                        End If


                        ' Hidden WITH members from all four areas are concatenated with no
                        ' separator between them, then joined to the rest with "|".
                        Dim strWithFromHidenWith As String = ""

                        strWithFromHidenWith = strWithFromHidenWith + WithFromHidenWithMembers(colItemsWith)
                        strWithFromHidenWith = strWithFromHidenWith + WithFromHidenWithMembers(rowItemsWith)
                        strWithFromHidenWith = strWithFromHidenWith + WithFromHidenWithMembers(filterItemsWith)
                        strWithFromHidenWith = strWithFromHidenWith + WithFromHidenWithMembers(dataMembersWith)

                        If strWithFromHidenWith <> "" Then
                            If Not String.IsNullOrEmpty(strResWith) Then
                                strResWith = strResWith & "|" & strWithFromHidenWith
                            Else
                                strResWith = strWithFromHidenWith
                            End If

                        End If


                        If strResWith <> "" Then

                            ' Only non-empty WITH text is optimized and turned into the WITH
                            ' section by GetWithMdx. If that returns empty, nothing is prefixed to
                            ' the SELECT.
                            strResWith = CommonRoutines.OptimizeMdxCommand(strResWith)
                            strResWith = GetWithMdx(strResWith)

                        End If

                        If strResWith <> "" Then
                            mdxSelect = strResWith & "|" & mdxSelect
                        End If


                        ' A non-empty inner clause turns FROM into a sub-select "(...)", and no
                        ' WHERE is added. strWhereClause is set only when filtering is on, and the
                        ' inner clause is taken only when it is off; with no filter items and
                        ' filtering on, neither applies and a plain FROM is emitted.
                        If strFRomFilterWithCommand <> "" Then
                            strFRomFilterWithCommand = "FROM |(|" & strFRomFilterWithCommand & "|)"
                            mdxSelect = mdxSelect & "|" & strFRomFilterWithCommand
                        Else
                            ' FromClause is called on the last ParserDesigner created. That is the
                            ' filter parser when a WHERE was built, and otherwise the row or
                            ' column parser.
                            mdxSelect = mdxSelect & "|" & mdxParserColumnFilter.FromClause(SelectedCube.Name)

                            If strWhereClause <> "" Then
                                mdxSelect = mdxSelect & "|" & strWhereClause
                            End If

                        End If

                        ' The whole "|"-separated command goes through the same optimizer as the
                        ' WITH text before it is published.
                        mdxSelect = CommonRoutines.OptimizeMdxCommand(mdxSelect)

                    End If
                End If

            Catch ex As Exception
                ' After this message, execution continues into the next block, so the partial
                ' mdxSelect gathered so far is still stored and may be executed.
                MessageBox.Show("NECJ - 1" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try

            Try
                If Not mvarQueryDesigner Is Nothing Then

                    ' Cell properties are applied only when the designer exists. Otherwise the
                    ' query editor receives the text without this step.
                    mdxSelect = Prepare_CELL_PROPERTIES(mdxSelect)

                    mvarQueryDesigner.MdxCommand = mdxSelect
                End If

                QueryEditorSource.MdxCommand = mdxSelect

                ' Executes only when auto execution is on and the results table is not already
                ' running a query. Otherwise, only the menus are adjusted.
                If IsAutoExecution AndAlso Not CubePlayerResultsTableSource.IsQuery2000Busy Then
                    CubePlayerResultsTableSource.ExecuteQuery(mvarQueryDesigner)
                Else
                    OnGeneralPropertyChanged(GeneralPropertyEnum.AdjustMenus, "", Nothing, Nothing)
                End If

                ' Changes are recorded after the command is stored, whether or not it was
                ' executed.
                If RecordChanges Then
                    OnRecordChanges()
                End If

            Catch ex As Exception
                MessageBox.Show("NECJ - 2 " & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try

            Try
                ' Kept in its own Try, so a failure here cannot block the command that was already
                ' stored above.
                PostaviCaptionZaMjere()
            Catch ex As Exception
                MessageBox.Show("NECJ - 3 - Caption Mjere" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try

        End Sub


#End Region

#End Region

#End Region

        ''' <summary>
        ''' A plain pass-through to mvarFONT_SIZE. Setting it neither rebuilds nor re-publishes the
        ''' command.
        ''' </summary>
        Public Property cell_FONT_SIZE() As Boolean
            Get
                Return mvarFONT_SIZE
            End Get
            Set(ByVal value As Boolean)
                mvarFONT_SIZE = value
            End Set
        End Property

        ''' <summary>
        ''' A plain pass-through to mvarFONT_FLAGS, with no rebuild of the command when set.
        ''' </summary>
        Public Property cell_FONT_FLAGS() As Boolean
            Get
                Return mvarFONT_FLAGS
            End Get
            Set(ByVal value As Boolean)
                mvarFONT_FLAGS = value
            End Set
        End Property

        ''' <summary>
        ''' A plain pass-through to mvarVALUE, with no rebuild of the command when set.
        ''' </summary>
        Public Property cell_VALUE() As Boolean
            Get
                Return mvarVALUE
            End Get
            Set(ByVal value As Boolean)
                mvarVALUE = value
            End Set
        End Property

    End Class

End Namespace
