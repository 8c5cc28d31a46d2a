' Builds the MDX command for a pivot layout whose column axis is left as an empty set, from the
' row, column, filter and measure data sources of the designer form. It then hands the command to
' the query editor, the query designer and, when auto execution is on, the results table. Each
' source supplies three parser object collections: a working set that builds the query text, a
' _forSave set registered with the query designer, and a _With set whose hidden members become
' extra WITH text. ParserDesigner instances produce the SELECT, WITH, WHERE and FROM fragments,
' which are joined with "|" separators and passed through OptimizeMdxCommand. Member properties
' are arranged first because the row and column designers read the collections that step produces.
Imports GarroTix.Forms.MSOlap80.InteropAdomd.Localization
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.ControlBase
Imports GarroTix.WinForms

Namespace Forms.MSOlap80.InteropAdomd

    Partial Public Class FormQueryDesignerSource
        Inherits FormQueryResultsSource




#Region " Query preparation + execution "

        ''' <summary>
        ''' Registers the current layout with the query designer, then builds MDX text only when no
        ''' column objects remain after measures are placed. It stores the command and either
        ''' executes it or adjusts menus. When column objects exist, Mdx stays empty, so the query
        ''' editor receives an empty command.
        ''' </summary>
        Private Sub OnPrepareNonEmptyNoColumns_Pivot()

            Dim i As Integer
            Dim pob As ParserObjects, pof As ParserObjects
            Dim poba As ParserObjects, pofa As ParserObjects ' za _forSave
            Dim pobauA As ParserObjects, pobauR As ParserObjects ' HIDDEN_WITH
            Dim Mdx As String = ""
            Dim pobf As ParserObjects, pobfa As ParserObjects ' pobfa za _forSave
            Dim pobafuR As ParserObjects ' HIDDEN_WITH
            Dim pofu As ParserObjects, pofua As ParserObjects ' pofua za _forSave
            Dim pobaupR As ParserObjects ' HIDDEN_WITH

            Dim opmf As ParserFilterMember
            Dim pofm As ParserFilterMembers
            Dim poop As ParserDesigner

            Dim pop As ParserObject
            ' Accumulators for the WITH, WITH MEMBER and WITH SET texts; they are folded together
            ' near the end.
            Dim withEx As String = "", withM As String = "", withS As String = ""
            ' Subselect text, set only when the filter is not in use.
            Dim InnerQuery As String = ""
            ' Filter WITH text built from filter members and from calculated objects on the filter
            ' axis.
            Dim Mdx_Fp As String = ""
            ' WHERE text from the filter designer, appended after the FROM clause.
            Dim withWith As String = ""

            Dim FuncnParserF As ParserFunctions
            Dim FuncnParserD As ParserFunctions

            i = 0

            ' The count returned here is shown in the member properties tab title below.
            i = mvarMemberPropertyDimensionSource.ArrangeMemberProperties(RowDataSource.DataItems, ColumnDataSource.DataItems)
            ' The data source and the measure source are arranged after the dimension source
            ' because both read the ParserMemberProperties it has just produced.
            mvarMemberPropertyDataSource.PrepareParserObjects(mvarMemberPropertyDimensionSource.ParserMemberProperties)
            mvarMemberPropertyDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)
            mvarMeasureDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)

            ' Example: with 3 arranged properties the title is the localized tab name, then " (3)
            ' ", then the localized items word.
            mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES & " (" & CStr(i) & ") " & My.Resources.CubePlayerLocalization.ELEMENT_ITEMS

            ' Working collections, which are merged with measures and fed to the ParserDesigner
            ' instances; any of them may be Nothing.
            pof = ColumnDataSource.GetParserObjects
            pob = RowDataSource.GetParserObjects
            pobf = FilterDataSource.GetParserObjects
            pofu = MeasureDataSource.GetParserObjects

            ' Copies that are registered with the query designer only when mvarQueryDesigner
            ' exists.
            pofa = ColumnDataSource.GetParserObjects_forSave
            poba = RowDataSource.GetParserObjects_forSave
            pobfa = FilterDataSource.GetParserObjects_forSave
            pofua = MeasureDataSource.GetParserObjects_forSave

            ' Hidden-member collections, read only when the extra WITH text is assembled near the
            ' end.
            pobauA = ColumnDataSource.GetParserObjects_With
            pobauR = RowDataSource.GetParserObjects_With
            pobafuR = FilterDataSource.GetParserObjects_With
            pobaupR = MeasureDataSource.GetParserObjects_With

            ' Row functions come from the row selector and column functions from the column
            ' selector; each list is later attached to the designer for its own axis.
            FuncnParserF = QueryRowFunctionSelector.ParserFunctions
            FuncnParserD = QueryColumnFunctionSelector.ParserFunctions

            ' Both commands are cleared when no row, column or measure objects exist, but the
            ' method goes on, and the text built below is still assigned at the end.
            If (pof Is Nothing) AndAlso (pob Is Nothing) AndAlso (pofu Is Nothing) Then
                QueryEditorSource.MdxCommand = ""
                QueryDesigner.MdxCommand = ""
            End If

            ' %%%%% %%%%% %%%%% %%%%% %%%%% %%%%% %%%%%
            ' Handling of "Generate" function
            Dim rowsCPH = ""
            ' rowsCPH and columnsCPH stay empty unless a query designer exists, and they are
            ' passed to every ParserDesigner built below.
            Dim columnsCPH = ""
            ' Saved objects and functions are registered before any text is built, so the query
            ' designer reflects the layout even when no MDX is produced.
            If (Not mvarQueryDesigner Is Nothing) Then
                mvarQueryDesigner.AddRowMembers(poba)
                mvarQueryDesigner.AddColumnMembers(pofa)
                mvarQueryDesigner.AddFilterMembers(pobfa)
                mvarQueryDesigner.AddDataMembers(pofua)
                mvarQueryDesigner.AddRowFunctions(FuncnParserF)
                mvarQueryDesigner.AddColumnFunctions(FuncnParserD)
                rowsCPH = RowHierarchiesString
                columnsCPH = ColHierarchiesString

                ' Inner queries are registered only for servers that are not of the native type;
                ' the flag passed is the inverse of UseFilter, matching the subselect branch
                ' chosen further down.
                If (mvarQueryDesigner.Cube.ServerType <> OlapServerType.Native) Then
                    ' SQL Server
                    mvarQueryDesigner.AddDesignerInnerQueries(DirectCast(Me.FilterDataSource, QueryDesignerDataSource).DesignerInnerQueries, Not (Me.FilterDataSource.UseFilter))
                End If

                ' Hierarchies for the Generate function are passed only when a dimension function
                ' is defined, otherwise Nothing. UseGenerateFunction is passed in both cases, and
                ' the column axis below follows the same rule.
                If (DirectCast(Me.RowDataSource, QueryDesignerDataSource).IsDimensionFunctionDefined) Then
                    mvarQueryDesigner.AddRowCPHeirarchies(DirectCast(Me.RowDataSource, QueryDesignerDataSource).CPHeirarchies, DirectCast(Me.RowDataSource, QueryDesignerDataSource).UseGenerateFunction)
                Else
                    mvarQueryDesigner.AddRowCPHeirarchies(Nothing, DirectCast(Me.RowDataSource, QueryDesignerDataSource).UseGenerateFunction)
                End If

                If (DirectCast(Me.ColumnDataSource, QueryDesignerDataSource).IsDimensionFunctionDefined) Then
                    mvarQueryDesigner.AddColumnCPHeirarchies(DirectCast(Me.ColumnDataSource, QueryDesignerDataSource).CPHeirarchies, DirectCast(Me.ColumnDataSource, QueryDesignerDataSource).UseGenerateFunction)
                Else
                    mvarQueryDesigner.AddColumnCPHeirarchies(Nothing, DirectCast(Me.ColumnDataSource, QueryDesignerDataSource).UseGenerateFunction)
                End If
            End If


            ' Each row and column function extracts its WITH expression from the cube before any
            ' designer reads it. An exception from any function silently ends extraction of the
            ' remaining ones, and the query is still built.
            Try
                ' With for Hidden members
                If (Not FuncnParserF Is Nothing) AndAlso (FuncnParserF.Count > 0) Then
                    For Each PO As ParserFunction In FuncnParserF
                        PO.ExtractWithExpression(QueryDesigner.Cube)
                    Next
                End If

                If (Not FuncnParserD Is Nothing) AndAlso (FuncnParserD.Count > 0) Then
                    For Each PO As ParserFunction In FuncnParserD
                        PO.ExtractWithExpression(QueryDesigner.Cube)
                    Next
                End If

            Catch ex As Exception

            End Try

            ' Measures join the column objects or the row objects depending on IsMeasureInColumn,
            ' creating ParserObjects(True, True) when that axis had none. Example: measures in
            ' rows with no row objects give a new row collection holding only the measures.
            If (Not pofu Is Nothing) AndAlso (pofu.Count > 0) Then
                For Each pop In pofu
                    If (IsMeasureInColumn) Then
                        If (pof Is Nothing) Then
                            pof = New ParserObjects(True, True)
                        End If
                        pof.Add(pop)
                    Else
                        If (pob Is Nothing) Then
                            pob = New ParserObjects(True, True)
                        End If
                        pob.Add(pop)
                    End If
                Next
            End If
            ' MDX text is built only when the column axis has no objects; when measures went to
            ' columns or column objects exist, Mdx stays empty.
            If (pof Is Nothing) Then

                If (True) Then
                    ' Collects the filter members reported by the WHERE step so the filter WITH
                    ' command can be built from them.
                    pofm = New ParserFilterMembers
                    Dim pomp, poma As ParserMemberProperties

                    pomp = Nothing
                    poma = Nothing

                    ' Both variables start as Nothing and are handed to GetParserMemberProperties;
                    ' afterwards pomp feeds the row designer and poma the column designer.
                    mvarMemberPropertyDataSource.GetParserMemberProperties(pomp, poma)

                    ' The column designer receives the column collection, which is Nothing in this
                    ' branch, and False where the row designer below passes checkPosition. It
                    ' supplies only WITH texts and no SELECT clause.
                    poop = New ParserDesigner(pof, rowsCPH, columnsCPH, _
                                        Me.IsAllMembers, Me.IsShortNames, False)
                    ' Discarding empty columns marks the column axis as nullable.
                    poop.IsNullableAxis = Me.IsDiscardEmptyColumn
                    poop.EnableDistinctMembers = Me.IsDistinctMembers
                    poop.OrganizeDimensions = DirectCast(ColumnDataSource, QueryDesignerDataSource).OrganizeDimensions


                    If (DirectCast(Me.ColumnDataSource, QueryDesignerDataSource).IsDimensionFunctionDefined) Then
                        poop.CPHeirarchies = DirectCast(Me.ColumnDataSource, QueryDesignerDataSource).CPHeirarchies
                    End If
                    poop.UseGenerateFunction = DirectCast(ColumnDataSource, QueryDesignerDataSource).UseGenerateFunction

                    If (Not poma Is Nothing) Then
                        poop.ParserMemberProperties = poma
                    End If

                    If (Not FuncnParserD Is Nothing) Then
                        poop.ParserFunctions = FuncnParserD
                    End If

                    ' With measures in columns, member properties marked IncludeInMeasure become
                    ' parser objects, poma first and then pomp. Only valid objects are added, and
                    ' only into an existing column collection.
                    If (Me.IsMeasureInColumn) Then
                        If (poma.Count > 0) Then
                            For Each pom As ParserMemberProperty In poma
                                If (pom.IncludeInMeasure) Then
                                    Dim po As New ParserObject(pom)
                                    If (po.IsValidObject) Then
                                        If (Not pof Is Nothing) Then
                                            pof.Add(po)
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        If (pomp.Count > 0) Then
                            ' Errors while adding the pomp properties are ignored, and objects
                            ' already added stay in place.
                            Try
                                For Each pom As ParserMemberProperty In pomp
                                    If (pom.IncludeInMeasure) Then
                                        Dim po As New ParserObject(pom)
                                        If (po.IsValidObject) Then
                                            If (Not pof Is Nothing) Then
                                                pof.Add(po)
                                            End If
                                        End If
                                    End If
                                Next

                            Catch ex As Exception
                            End Try
                        End If
                    End If

                    If (True) Then
                        ' The column axis is written as an empty set on AXIS(0), and the row
                        ' SELECT clause is appended to this text.
                        Mdx = "SELECT | {|}|ON AXIS(0)|"

                        ' The column designer's three WITH texts seed the accumulators;
                        ' PrepareMdxCommand is never called on this designer.
                        withEx = poop.WithClause
                        withM = poop.WithMemberClause
                        withS = poop.WithSetClause
                    End If

                    ' Position checking is requested from the row designer only for pivot or mixed
                    ' tables.
                    Dim checkPosition = Me.IsPivotTable(False) Or Me.IsMixedTable(False)

                    If (Not pob Is Nothing) Then
                        If (pob.Count > 0) Then
                            ' The row designer starts from the current PivotHrows and receives the
                            ' row hierarchies, the pomp member properties and the row functions.
                            poop = New ParserDesigner(Me.PivotHrows, pob, rowsCPH, columnsCPH, _
                                            Me.IsAllMembers, Me.IsShortNames, checkPosition)
                            poop.EnableDistinctMembers = Me.IsDistinctMembers
                            poop.OrganizeDimensions = DirectCast(RowDataSource, QueryDesignerDataSource).OrganizeDimensions

                            If (DirectCast(Me.RowDataSource, QueryDesignerDataSource).IsDimensionFunctionDefined) Then
                                poop.CPHeirarchies = DirectCast(Me.RowDataSource, QueryDesignerDataSource).CPHeirarchies
                            End If
                            poop.UseGenerateFunction = DirectCast(RowDataSource, QueryDesignerDataSource).UseGenerateFunction

                            If (Not pomp Is Nothing) Then
                                poop.ParserMemberProperties = pomp
                            End If

                            If (Not FuncnParserF Is Nothing) Then
                                poop.ParserFunctions = FuncnParserF
                            End If

                            ' With measures in rows, member properties marked IncludeInMeasure are
                            ' appended to the row objects, poma first and then pomp, so they take
                            ' part in PrepareMdxCommand.
                            If (Me.IsMeasureInRow) Then
                                If (poma.Count > 0) Then
                                    For Each pom As ParserMemberProperty In poma
                                        If (pom.IncludeInMeasure) Then
                                            Dim po As New ParserObject(pom)
                                            If (po.IsValidObject) Then
                                                pob.Add(po)
                                            End If
                                        End If
                                    Next
                                End If

                                If (pomp.Count > 0) Then
                                    For Each pom As ParserMemberProperty In pomp
                                        If (pom.IncludeInMeasure) Then
                                            Dim po As New ParserObject(pom)
                                            If (po.IsValidObject) Then
                                                pob.Add(po)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                            ' Only a successful preparation for the Rows axis contributes:
                            ' PivotHrows is updated and the SELECT and WITH texts are merged. On
                            ' failure Mdx keeps only the empty-columns template.
                            If (poop.PrepareMdxCommand(ParserAxisIndex.Rows, "")) Then

                                Me.PivotHrows = poop.PivotHrows

                                Mdx &= poop.SelectClause
                                ' An empty accumulator takes the new text; otherwise the new text
                                ' is appended after "|". WITH MEMBER and WITH SET texts also get a
                                ' trailing "|". Example: withM "A|" plus "B" gives "A||B|".
                                If (withEx.Equals(String.Empty)) Then
                                    withEx = poop.WithClause
                                Else
                                    withEx &= "|" & poop.WithClause
                                End If
                                If (poop.WithMemberClause <> "") Then
                                    If (withM <> "") Then
                                        withM &= "|" & poop.WithMemberClause & "|"
                                    Else
                                        withM = poop.WithMemberClause & "|"
                                    End If
                                End If
                                If (poop.WithSetClause <> "") Then
                                    If (withS <> "") Then
                                        withS &= "|" & poop.WithSetClause & "|"
                                    Else
                                        withS = poop.WithSetClause & "|"
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The filter objects become a WHERE text (withWith) only when the filter is in
                    ' use. With the filter off, the inner clause becomes a subselect, with or
                    ' without filter objects.
                    If (Not pobf Is Nothing) AndAlso (pobf.Count > 0) Then
                        If (Me.FilterDataSource.UseFilter) Then

                            ' %%% %%% %%%
                            ' FILTER
                            poop = New ParserDesigner(Me.IsAllMembers, True)
                            ' A fresh filter designer replaces poop, so when the filter is used
                            ' the FROM clause below comes from this designer.
                            poop.measuresHUN = measuresHUn
                            withWith = poop.WhereClause(pobf, True)
                            ' Filter members reported by the designer are copied into pofm, and
                            ' the filter WITH command is built only if at least one exists.
                            If (Not poop.ParserFilterMembers Is Nothing) AndAlso (poop.ParserFilterMembers.Count > 0) Then
                                For Each opmf In poop.ParserFilterMembers
                                    pofm.Add(opmf)
                                Next
                            End If
                            If (Not pofm Is Nothing) AndAlso (pofm.Count > 0) Then
                                Mdx_Fp = poop.GetFilterWithCommand(pofm)
                            End If

                            ' Measures from Filter Axe
                            For Each pop In pobf
                                ' Filter objects whose server object is exactly RangeMember,
                                ' LocalCalculatedSet or LocalCalculatedMember add their nonempty
                                ' expression to Mdx_Fp, followed by "|". The GetType Is test does
                                ' not match subclasses.
                                If (pop.ServerObject IsNot Nothing) Then
                                    Select Case True
                                        Case pop.ServerObject.GetType Is GetType(RangeMember)
                                            If Not DirectCast(pop.ServerObject, RangeMember).WithMemberExpression = String.Empty Then
                                                If (Mdx_Fp <> "") Then
                                                    Mdx_Fp &= "|" & DirectCast(pop.ServerObject, RangeMember).WithMemberExpression & "|"
                                                Else
                                                    Mdx_Fp = DirectCast(pop.ServerObject, RangeMember).WithMemberExpression & "|"
                                                End If
                                            End If
                                        Case pop.ServerObject.GetType Is GetType(LocalCalculatedSet)
                                            If Not DirectCast(pop.ServerObject, LocalCalculatedSet).WithFilterExpression = String.Empty Then
                                                If (Mdx_Fp <> "") Then
                                                    Mdx_Fp &= "|" & DirectCast(pop.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                                Else
                                                    Mdx_Fp = DirectCast(pop.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                                End If
                                            End If
                                        Case pop.ServerObject.GetType Is GetType(LocalCalculatedMember)
                                            If Not DirectCast(pop.ServerObject, LocalCalculatedMember).WithMemberExpression = String.Empty Then
                                                If (Mdx_Fp <> "") Then
                                                    Mdx_Fp &= "|" & DirectCast(pop.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                                Else
                                                    Mdx_Fp = DirectCast(pop.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                                End If
                                            End If

                                    End Select
                                End If
                            Next
                        Else
                            ' With the filter off, the inner clause becomes the subselect, and
                            ' withWith stays empty, so no WHERE text is added.
                            InnerQuery = FilterDataSource.InnerClause
                        End If
                    Else
                        ' With no filter objects, the inner clause is still used whenever the
                        ' filter is off.
                        If (Not FilterDataSource.UseFilter) Then
                            InnerQuery = FilterDataSource.InnerClause
                        End If
                    End If

                    ' default
                    If Not withS.Equals(String.Empty) Then
                        ' WITH SET text is folded into withM, then withM into withEx, so the final
                        ' order is the WITH clause, then members, then sets.
                        If Not withM.Equals(String.Empty) Then
                            withM &= "|"
                        End If
                        withM &= withS & "|"
                    End If
                    If Not withM.Equals(String.Empty) Then
                        If Not withEx.Equals(String.Empty) Then
                            withEx &= "|"
                        End If
                        withEx &= withM & "|"
                    End If
                    ' withMaster joins withEx with the filter WITH text in Mdx_Fp, and either may
                    ' be empty. Example: withS "S|" alone gives withM "S||", withEx "S|||" and
                    ' withMaster "S||||" before OptimizeMdxCommand is applied.
                    Dim withMaster = ""
                    If Not withEx.Equals(String.Empty) Then
                        If (Not Mdx_Fp = "") Then
                            withMaster = withEx & "|" & Mdx_Fp & "|"
                        Else
                            withMaster = withEx & "|"
                        End If
                    Else
                        If (Not Mdx_Fp = "") Then
                            withMaster = Mdx_Fp & "|"
                        End If
                    End If

                    ' Hidden WITH members from all four _With collections are appended in column,
                    ' row, filter, measure order.
                    Dim withWithh As String = ""
                    withWithh &= WithFromHidenWithMembers(pobauA)
                    withWithh &= WithFromHidenWithMembers(pobauR)
                    withWithh &= WithFromHidenWithMembers(pobafuR)
                    withWithh &= WithFromHidenWithMembers(pobaupR)
                    If (withWithh <> "") Then
                        If (Not String.IsNullOrEmpty(withMaster)) Then
                            withMaster &= "|" & withWithh
                        Else
                            withMaster = withWithh
                        End If
                    End If


                    ' OptimizeMdxCommand and GetWithMdx run only on nonempty text, and the result
                    ' is placed before the SELECT template.
                    If (withMaster <> "") Then
                        withMaster = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(withMaster)
                        withMaster = GetWithMdx(withMaster)
                    End If

                    If (withMaster <> "") Then
                        Mdx = withMaster + "|" + Mdx
                    End If
                    ' InnerQuery and withWith are never both set, since one comes from the
                    ' filter-off branch and the other from the filter-on branch. The subselect
                    ' takes the place of the cube FROM clause.
                    If (InnerQuery <> "") Then
                        InnerQuery = "FROM |(|" & InnerQuery & "|)"
                        Mdx &= "|" & InnerQuery
                    Else
                        ' poop is the last designer assigned: the filter designer if one was
                        ' built, otherwise the row designer if one was built, otherwise the column
                        ' designer.
                        Mdx &= "|" & poop.FromClause(SelectedCube.Name)

                        If (withWith <> "") Then
                            Mdx &= "|" + withWith
                        End If

                    End If

                    ' The whole command is optimized once more after the WITH, SELECT and FROM
                    ' parts are joined.
                    Mdx = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(Mdx)
                End If
            End If

            ' The editor gets the plain command, while the query designer gets the version passed
            ' through Prepare_CELL_PROPERTIES.
            QueryEditorSource.MdxCommand = Mdx

            If Not mvarQueryDesigner Is Nothing Then
                Mdx = Prepare_CELL_PROPERTIES(Mdx)
                mvarQueryDesigner.MdxCommand = Mdx

            End If

            ' Runs the query only when auto execution is on and the results table is not busy,
            ' with the table mode set from the pivot hierarchies first. Otherwise, including when
            ' the table is busy, only the menus are adjusted.
            If (IsAutoExecution) AndAlso Not CubePlayerResultsTableSource.IsQuery2000Busy Then
                ' default - PivotHcolumns = nothing
                CubePlayerResultsTableSource.SetTableModFromDesigner(PivotHrows, PivotHcolumns, Me.IsPivotTable(False), Me.IsMixedTable(False))
                CubePlayerResultsTableSource.ExecuteQuery(mvarQueryDesigner)
            Else
                ' Enable control menus - Designer Window
                OnGeneralPropertyChanged(GeneralPropertyEnum.AdjustMenus, "", Nothing, Nothing)
            End If

            ' Change recording and the final caption call run whether or not a query was built or
            ' executed.
            If (RecordChanges) Then
                OnRecordChanges()

            End If

            PostaviCaptionZaMjere()

        End Sub

#End Region


    End Class    ' End of Class FormQueryDesignerSource

End Namespace    ' End of Namespace
