' Builds the MDX query for a flat layout (neither pivot nor mixed) in which the column axis ends
' up empty, then passes it to the text editor, the query designer and, optionally, the results
' table. It first arranges member properties across the dimension, member-property and measure
' sources. It then reads parser objects from the column, row, filter and measure sources and
' pushes the save-form copies into the query designer. Measures are merged onto the column or row
' axis, and a command is assembled only if the column collection is still Nothing afterwards: an
' empty set on axis 0, the row designer's select clause, the collected WITH fragments, and either
' a subquery FROM or a FROM on the cube plus a WHERE. Fragments are joined with the pipe character
' and passed through OptimizeMdxCommand before the text is stored.
#If MSOLAP Then
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTixCommonDefinitions
Imports GarroTix.Application.Plugin.Core
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Controls.Ids

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region "** Constants ***"
#End Region
#Region "** Members, Properties ***"
#End Region

    ''' <summary>
    ''' Entry point for this layout; whatever branch runs inside the builder, the editor command is
    ''' overwritten at the end with the value of mdxCommand, which stays an empty string when no
    ''' command is built.
    ''' </summary>
    Private Sub OnPrepareNonEmptyNoColumns()
        ' Or rather than OrElse, so both layout checks are evaluated; pivot and mixed tables take
        ' a separate path and skip everything below.
        If Me.IsPivotTable(False) Or Me.IsMixedTable(False) Then
            OnPrepareNonEmptyNoColumns_Pivot()
        Else
            Dim mdxCommand, mdxWithClause, mdxWithMemberClause, mdxWithSetClause, fromClause,
                mdxWith, mdxWithFilter As String

            Dim colParserObjectsC As ParserObjects
            Dim rowParserObjectsR, filterParserObjectsF, measureParserObjectsM As ParserObjects

            Dim colParserObjectsC_Sq, rowParserObjectsR_Sq, filterParserObjectsF_Sq, measureParserObjectsM_Sq As ParserObjects
            Dim colParserObjectsC_With, rowParserObjectsR_With, filterParserObjectsF_With, measureParserObjectsM_With As ParserObjects

            Dim rowParserFunctions As ParserFunctions
            Dim colParserFunctions As ParserFunctions

            Dim parserSourceMemberPropertiesDim As ParserMemberProperties
            Dim parserSourceMemberPropertiesMes As ParserMemberProperties

            mdxCommand = ""


            Dim measureCount As Integer = 0

            mdxWithClause = ""
            mdxWithMemberClause = ""
            mdxWithSetClause = ""
            fromClause = ""
            mdxWith = ""
            mdxWithFilter = ""
            ' The dimension source arranges properties first because the member-property and
            ' measure sources below consume its ParserMemberProperties; the returned count feeds
            ' the tab title, e.g. 3 gives the tab text, then " (3) ", then the items text.
            measureCount = mvarMemberPropertyDimensionSource.ArrangeMemberProperties(RowDataSource.DataItems, ColumnDataSource.DataItems)
            mvarMemberPropertyDataSource.PrepareParserObjects(mvarMemberPropertyDimensionSource.ParserMemberProperties)
            mvarMemberPropertyDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)
            mvarMeasureDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)
            mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES & " (" & measureCount & ") " & _
                                             My.Resources.CubePlayerLocalization.ELEMENT_ITEMS
            ' Each source is read in three forms: the plain objects drive command building, the
            ' _forSave objects go to the query designer, and the _With objects supply hidden WITH
            ' members near the end.
            colParserObjectsC = ColumnDataSource.GetParserObjects
            rowParserObjectsR = RowDataSource.GetParserObjects
            filterParserObjectsF = FilterDataSource.GetParserObjects
            measureParserObjectsM = MeasureDataSource.GetParserObjects

            colParserObjectsC_Sq = ColumnDataSource.GetParserObjects_forSave
            rowParserObjectsR_Sq = RowDataSource.GetParserObjects_forSave
            filterParserObjectsF_Sq = FilterDataSource.GetParserObjects_forSave
            measureParserObjectsM_Sq = MeasureDataSource.GetParserObjects_forSave

            colParserObjectsC_With = ColumnDataSource.GetParserObjects_With
            rowParserObjectsR_With = RowDataSource.GetParserObjects_With
            filterParserObjectsF_With = FilterDataSource.GetParserObjects_With
            measureParserObjectsM_With = MeasureDataSource.GetParserObjects_With

            rowParserFunctions = QueryRowFunctionSelector.ParserFunctions
            colParserFunctions = QueryColumnFunctionSelector.ParserFunctions

            ' Filter objects are not part of this test; the early clearing does not return, so the
            ' rest of the method still runs and may assign a new command.
            If ((colParserObjectsC Is Nothing) AndAlso (rowParserObjectsR Is Nothing) AndAlso (measureParserObjectsM Is Nothing)) Then
                QueryEditorSource.MdxCommand = ""
                QueryDesigner.MdxCommand = ""
            End If
            Dim mdxRowHierarchiesString As String = ""
            Dim mdxColHierarchiesString As String = ""

            ' Only when a query designer exists does it receive the current rows, columns,
            ' filters, data members, axis functions and hierarchy strings; the hierarchy strings
            ' are also passed to both ParserDesigner instances below, empty when no designer
            ' exists.
            If (Not mvarQueryDesigner Is Nothing) Then
                'thin Olap
                mvarQueryDesigner.AddRowMembers(rowParserObjectsR_Sq)
                mvarQueryDesigner.AddColumnMembers(colParserObjectsC_Sq)
                mvarQueryDesigner.AddFilterMembers(filterParserObjectsF_Sq)
                mvarQueryDesigner.AddDataMembers(measureParserObjectsM_Sq)
                mvarQueryDesigner.AddRowFunctions(rowParserFunctions)
                mvarQueryDesigner.AddColumnFunctions(colParserFunctions)
                mdxRowHierarchiesString = Me.RowHierarchiesString
                mdxColHierarchiesString = Me.ColHierarchiesString

                ' Inner queries go to the designer only for server types other than
                ' fcSsasOlapServer, with the second argument being the negation of the filter
                ' source's UseFilter flag.
                If (Not (mvarQueryDesigner.Cube.ServerType = Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.fcSsasOlapServer)) Then
                    mvarQueryDesigner.AddDesignerInnerQueries(FilterDataSource.DesignerInnerQueries, Not FilterDataSource.UseFilter)
                End If
                ' CP hierarchies are handed over only when a dimension function is defined,
                ' otherwise Nothing, while UseGenerateFunction is passed in both cases; the same
                ' rule is repeated for columns.
                If (RowDataSource.IsDimensionFunctionDefined) Then
                    mvarQueryDesigner.AddRowCPHeirarchies(RowDataSource.CPHeirarchies, RowDataSource.UseGenerateFunction)
                Else
                    mvarQueryDesigner.AddRowCPHeirarchies(Nothing, RowDataSource.UseGenerateFunction)
                End If
                If (ColumnDataSource.IsDimensionFunctionDefined) Then
                    mvarQueryDesigner.AddColumnCPHeirarchies(ColumnDataSource.CPHeirarchies, ColumnDataSource.UseGenerateFunction)
                Else
                    mvarQueryDesigner.AddColumnCPHeirarchies(Nothing, ColumnDataSource.UseGenerateFunction)
                End If
            End If

            ' ExtractWithExpression runs for each row function and then each column function
            ' against the cube; any exception ends the whole block silently, so a failure in a row
            ' function also skips every column function.
            Try
                If (Not rowParserFunctions Is Nothing) AndAlso (rowParserFunctions.Count > 0) Then
                    Dim parserFunction As Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction
                    For Each parserFunction In rowParserFunctions
                        parserFunction.ExtractWithExpression(QueryDesigner.Cube)
                    Next
                End If
                If (Not colParserFunctions Is Nothing) AndAlso (colParserFunctions.Count > 0) Then
                    Dim parserFunction As Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction
                    For Each parserFunction In colParserFunctions
                        parserFunction.ExtractWithExpression(QueryDesigner.Cube)
                    Next
                End If
            Catch Ex As Exception
                ' nista da se radi
            End Try

            ' Every measure is appended to one axis, chosen by IsMeasureInColumn, creating the
            ' axis collection when it is Nothing; with measures on columns the column collection
            ' becomes non-Nothing and the builder below is not entered.
            If (Not measureParserObjectsM Is Nothing) AndAlso (measureParserObjectsM.Count > 0) Then
                Dim parserObject As Connectors.MSOlap80.AdomdInterop.Parser.ParserObject
                For Each parserObject In measureParserObjectsM
                    If (Me.IsMeasureInColumn) Then
                        If (colParserObjectsC Is Nothing) Then colParserObjectsC = _
                            New Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
                        colParserObjectsC.Add(parserObject)
                    Else
                        If (rowParserObjectsR Is Nothing) Then rowParserObjectsR = _
                            New Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
                        rowParserObjectsR.Add(parserObject)
                    End If
                Next
            End If

            ' The command is assembled only when no column objects exist at this point; otherwise
            ' mdxCommand remains an empty string.
            If (colParserObjectsC Is Nothing) Then

                If (True) Then


                    ' Accumulates filter members returned by the filter designer so a single
                    ' filter WITH command can be generated from them.
                    Dim parserFilterMembers As New Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMembers
                    parserSourceMemberPropertiesDim = Nothing
                    parserSourceMemberPropertiesMes = Nothing
                    ' Both property collections are reset to Nothing before the call, so whatever
                    ' they hold afterwards was set by it; the measure collection goes to the
                    ' column designer and the dimension collection to the row designer.
                    mvarMemberPropertyDataSource.GetParserMemberProperties(parserSourceMemberPropertiesDim, parserSourceMemberPropertiesMes)
                    Dim parserDesignerSourceMemberProperties As New Connectors.MSOlap80.AdomdInterop.Parser.ParserDesigner(colParserObjectsC, _
                        mdxRowHierarchiesString, mdxColHierarchiesString, IsAllMembers, IsShortNames, False)
                    ' IsNullableAxis is set from IsDiscardEmptyColumn only on this column
                    ' designer; the row designer created later does not receive it.
                    parserDesignerSourceMemberProperties.IsNullableAxis = IsDiscardEmptyColumn
                    parserDesignerSourceMemberProperties.EnableDistinctMembers = IsDistinctMembers
                    parserDesignerSourceMemberProperties.OrganizeDimensions = ColumnDataSource.OrganizeDimensions
                    If (ColumnDataSource.IsDimensionFunctionDefined) Then parserDesignerSourceMemberProperties.CPHeirarchies = ColumnDataSource.CPHeirarchies
                    parserDesignerSourceMemberProperties.UseGenerateFunction = ColumnDataSource.UseGenerateFunction
                    If (Not parserSourceMemberPropertiesMes Is Nothing) Then
                        parserDesignerSourceMemberProperties.ParserMemberProperties = parserSourceMemberPropertiesMes
                    End If
                    If (Not colParserFunctions Is Nothing) Then
                        parserDesignerSourceMemberProperties.ParserFunctions = colParserFunctions
                    End If
                    If (IsMeasureInColumn) Then
                        If (parserSourceMemberPropertiesMes.Count > 0) Then
                            Dim parserSourceMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty
                            For Each parserSourceMemberProperty In parserSourceMemberPropertiesMes
                                If (parserSourceMemberProperty.IncludeInMeasure) Then
                                    Dim parserObject As New Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(parserSourceMemberProperty)
                                    If (parserObject.IsValidObject) AndAlso (Not colParserObjectsC Is Nothing) Then colParserObjectsC.Add(parserObject)
                                End If
                            Next
                        End If
                        If (parserSourceMemberPropertiesDim.Count > 0) Then
                            Dim parserSourceMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty
                            Try
                                For Each parserSourceMemberProperty In parserSourceMemberPropertiesDim
                                    If (parserSourceMemberProperty.IncludeInMeasure) Then
                                        Dim parserObject As New Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(parserSourceMemberProperty)
                                        If (parserObject.IsValidObject) Then
                                            If (Not colParserObjectsC Is Nothing) Then
                                                colParserObjectsC.Add(parserObject)
                                            End If
                                        End If
                                    End If
                                Next
                            Catch Ex As Exception
                                ' nista
                            End Try
                        End If
                    End If

                    If (True) Then
                        ' Axis 0 gets an empty set; the row designer's select clause is appended
                        ' directly after this text, and the column designer's three WITH pieces
                        ' are captured now because the variable is reassigned to the row designer
                        ' below.
                        mdxCommand = "SELECT | {|}|" & "ON AXIS(0)|"
                        mdxWithClause = parserDesignerSourceMemberProperties.WithClause
                        mdxWithMemberClause = parserDesignerSourceMemberProperties.WithMemberClause
                        mdxWithSetClause = parserDesignerSourceMemberProperties.WithSetClause
                    End If
                    If (Not rowParserObjectsR Is Nothing) Then

                        If (rowParserObjectsR.Count > 0) Then
                            ' A second designer is built for the rows only when at least one row
                            ' object exists; it takes the row source's organisation, hierarchies,
                            ' generate flag, dimension properties and row functions.
                            parserDesignerSourceMemberProperties = New Connectors.MSOlap80.AdomdInterop.Parser.ParserDesigner(rowParserObjectsR, _
                                mdxRowHierarchiesString, mdxColHierarchiesString, IsAllMembers, IsShortNames, False)
                            parserDesignerSourceMemberProperties.EnableDistinctMembers = IsDistinctMembers
                            parserDesignerSourceMemberProperties.OrganizeDimensions = RowDataSource.OrganizeDimensions
                            If (RowDataSource.IsDimensionFunctionDefined) Then parserDesignerSourceMemberProperties.CPHeirarchies = RowDataSource.CPHeirarchies
                            parserDesignerSourceMemberProperties.UseGenerateFunction = RowDataSource.UseGenerateFunction
                            If (Not parserSourceMemberPropertiesDim Is Nothing) Then
                                parserDesignerSourceMemberProperties.ParserMemberProperties = parserSourceMemberPropertiesDim
                            End If
                            If (Not rowParserFunctions Is Nothing) Then
                                parserDesignerSourceMemberProperties.ParserFunctions = rowParserFunctions
                            End If
                            ' With measures on rows, each valid member property flagged
                            ' IncludeInMeasure, measure properties first and dimension properties
                            ' second, is appended to the row objects before the command is
                            ' prepared.
                            If (Me.IsMeasureInRow) Then
                                If (parserSourceMemberPropertiesMes.Count > 0) Then
                                    Dim parserSourceMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty
                                    For Each parserSourceMemberProperty In parserSourceMemberPropertiesMes
                                        If (parserSourceMemberProperty.IncludeInMeasure) Then
                                            Dim parserObject As New Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(parserSourceMemberProperty)
                                            If (parserObject.IsValidObject) Then rowParserObjectsR.Add(parserObject)
                                        End If
                                    Next
                                End If
                                If (parserSourceMemberPropertiesDim.Count > 0) Then
                                    Dim parserSourceMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty
                                    For Each parserSourceMemberProperty In parserSourceMemberPropertiesDim
                                        If (parserSourceMemberProperty.IncludeInMeasure) Then
                                            Dim parserObject As New Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(parserSourceMemberProperty)
                                            If (parserObject.IsValidObject) Then rowParserObjectsR.Add(parserObject)
                                        End If
                                    Next
                                End If
                            End If
                            ' PrepareMdxCommand must succeed for the select clause and WITH pieces
                            ' to be used; on failure mdxCommand keeps only the empty axis-0 text.
                            If (parserDesignerSourceMemberProperties.PrepareMdxCommand(Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.Rows, "")) Then
                                mdxCommand = mdxCommand & parserDesignerSourceMemberProperties.SelectClause
                                ' A non-empty WITH clause is joined with a pipe even if the row
                                ' designer's own WithClause is empty, whereas member and set
                                ' pieces are appended only when non-empty and each carries a
                                ' trailing pipe.
                                If (mdxWithClause.Equals(String.Empty)) Then
                                    mdxWithClause = parserDesignerSourceMemberProperties.WithClause
                                Else
                                    mdxWithClause = mdxWithClause & "|" & parserDesignerSourceMemberProperties.WithClause
                                End If
                                If (Not parserDesignerSourceMemberProperties.WithMemberClause = "") Then
                                    If (Not mdxWithMemberClause = "") Then
                                        mdxWithMemberClause = mdxWithMemberClause & "|" & parserDesignerSourceMemberProperties.WithMemberClause & "|"
                                    Else
                                        mdxWithMemberClause = parserDesignerSourceMemberProperties.WithMemberClause & "|"
                                    End If
                                End If
                                If (Not parserDesignerSourceMemberProperties.WithSetClause = "") Then
                                    If (Not mdxWithSetClause = "") Then
                                        mdxWithSetClause = mdxWithSetClause & "|" & parserDesignerSourceMemberProperties.WithSetClause & "|"
                                    Else
                                        mdxWithSetClause = parserDesignerSourceMemberProperties.WithSetClause & "|"
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' When filter objects exist, a WHERE is built only if UseFilter is on. When
                    ' UseFilter is off, the inner clause becomes a subquery FROM at 372.
                    If (Not filterParserObjectsF Is Nothing) AndAlso (filterParserObjectsF.Count > 0) Then
                        If (FilterDataSource.UseFilter) Then
                            parserDesignerSourceMemberProperties = _
                                New Connectors.MSOlap80.AdomdInterop.Parser.ParserDesigner(IsAllMembers, True)
                            ' The filter designer is built with a different constructor and is the
                            ' one whose FromClause is used later when no subquery applies.
                            parserDesignerSourceMemberProperties.measuresHUN = measuresHUn
                            ' WhereClause returns the WHERE text, appended after the FROM clause;
                            ' the designer's ParserFilterMembers are read after this call and
                            ' copied into the shared collection.
                            mdxWithFilter = parserDesignerSourceMemberProperties.WhereClause(filterParserObjectsF, True)
                            If (Not parserDesignerSourceMemberProperties.ParserFilterMembers Is Nothing) Then
                                If (parserDesignerSourceMemberProperties.ParserFilterMembers.Count > 0) Then
                                    Dim parserFilterMember As Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMember
                                    For Each parserFilterMember In parserDesignerSourceMemberProperties.ParserFilterMembers
                                        parserFilterMembers.Add(parserFilterMember)
                                    Next
                                End If
                            End If
                            If (Not parserFilterMembers Is Nothing) AndAlso parserFilterMembers.Count > 0 Then
                                mdxWith = parserDesignerSourceMemberProperties.GetFilterWithCommand(parserFilterMembers)
                            End If
                            Dim parserObject As Connectors.MSOlap80.AdomdInterop.Parser.ParserObject
                            ' For each filter object with a server object, the WITH text is chosen
                            ' by exact runtime type: RangeMember and LocalCalculatedMember supply
                            ' WithMemberExpression, LocalCalculatedSet supplies
                            ' WithFilterExpression; because the comparison uses GetType Is,
                            ' subclasses of these types match none of the branches.
                            For Each parserObject In filterParserObjectsF
                                If (Not parserObject.ServerObject Is Nothing) Then
                                    ' is2Version is always True here, so each condition reduces to
                                    ' the type test on its right-hand side.
                                    Dim is2Version As Boolean = True
                                    If (is2Version = (parserObject.ServerObject.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.RangeMember))) Then
                                        If (Not CType(parserObject.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.RangeMember).WithMemberExpression = String.Empty) Then
                                            If (Not mdxWith = "") Then
                                                mdxWith = mdxWith & "|" & CType(parserObject.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.RangeMember).WithMemberExpression & "|"
                                            Else
                                                mdxWith = CType(parserObject.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.RangeMember).WithMemberExpression & "|"
                                            End If
                                        End If
                                    ElseIf (is2Version = (parserObject.ServerObject.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet))) Then
                                        If (Not CType(parserObject.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithFilterExpression = String.Empty) Then
                                            If (Not mdxWith = "") Then
                                                mdxWith = mdxWith & "|" & CType(parserObject.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithFilterExpression & "|"
                                            Else
                                                mdxWith = CType(parserObject.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithFilterExpression & "|"
                                            End If
                                        End If
                                    ElseIf (is2Version = (parserObject.ServerObject.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember))) Then
                                        If (Not CType(parserObject.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).WithMemberExpression = String.Empty) Then
                                            If (Not mdxWith = "") Then
                                                mdxWith = mdxWith & "|" & CType(parserObject.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).WithMemberExpression & "|"
                                            Else
                                                mdxWith = CType(parserObject.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).WithMemberExpression & "|"
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Else
                            fromClause = FilterDataSource.InnerClause
                        End If
                    Else
                        ' With no filter objects and UseFilter off, the filter source's inner
                        ' clause still becomes the subquery FROM.
                        If (Not FilterDataSource.UseFilter) Then
                            fromClause = FilterDataSource.InnerClause
                        End If
                    End If
                    ' Set clauses are nested after member clauses, and member clauses after the
                    ' plain WITH clause; e.g. WITH "A", member "M|" and set "S|" give member
                    ' "M||S||" and then WITH "A|M||S|||".
                    If (Not mdxWithSetClause.Equals(String.Empty)) Then
                        If (Not mdxWithMemberClause.Equals(String.Empty)) Then
                            mdxWithMemberClause = mdxWithMemberClause & "|"
                        End If
                        mdxWithMemberClause = mdxWithMemberClause & mdxWithSetClause & "|"
                    End If
                    If (Not mdxWithMemberClause.Equals(String.Empty)) Then
                        If (Not mdxWithClause.Equals(String.Empty)) Then
                            mdxWithClause = mdxWithClause & "|"
                        End If
                        mdxWithClause = _
                            mdxWithClause & mdxWithMemberClause & "|"
                    End If
                    ' ukupanWith places the combined WITH text first and the filter WITH text
                    ' second, each followed by a pipe, and stays empty when both are empty.
                    Dim ukupanWith As String = ""

                    If (Not mdxWithClause.Equals(String.Empty)) Then
                        If (Not (mdxWith = "")) Then
                            ukupanWith = mdxWithClause & "|" & mdxWith & "|"
                        Else
                            ukupanWith = mdxWithClause & "|"
                        End If
                    ElseIf (Not (mdxWith = "")) Then
                        ukupanWith = mdxWith & "|"
                    End If

                    Dim ukupanWith_atr As String = ""

                    ' Hidden WITH members from the column, row, filter and measure _With
                    ' collections are appended in that order after the other WITH text.
                    ukupanWith_atr = ukupanWith_atr & WithFromHidenWithMembers(colParserObjectsC_With)
                    ukupanWith_atr = ukupanWith_atr & WithFromHidenWithMembers(rowParserObjectsR_With)
                    ukupanWith_atr = ukupanWith_atr & WithFromHidenWithMembers(filterParserObjectsF_With)
                    ukupanWith_atr = ukupanWith_atr & WithFromHidenWithMembers(measureParserObjectsM_With)
                    If (Not (ukupanWith_atr = "")) Then
                        If (Not String.IsNullOrEmpty(ukupanWith)) Then
                            ukupanWith = ukupanWith & "|" & ukupanWith_atr
                        Else
                            ukupanWith = ukupanWith_atr
                        End If
                    End If

                    ' OptimizeMdxCommand and then GetWithMdx are applied only to non-empty WITH
                    ' text, and the result is placed before SELECT.
                    If (Not (ukupanWith = "")) Then
                        ukupanWith = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(ukupanWith)

                        ukupanWith = GetWithMdx(ukupanWith)
                    End If

                    If (Not (ukupanWith = "")) Then
                        mdxCommand = ukupanWith & "|" & mdxCommand
                    End If


                    If (Not (fromClause = "")) Then
                        ' The subquery form wraps the inner clause in FROM and parentheses and
                        ' omits any WHERE produced by the filter designer.
                        fromClause = "FROM |(|" & fromClause & "|)"
                        mdxCommand = mdxCommand & "|" & fromClause
                    Else

                        ' FromClause is called on whichever designer was assigned last: the filter
                        ' designer if one was built, else the row designer, else the column
                        ' designer.
                        mdxCommand = mdxCommand & "|" & parserDesignerSourceMemberProperties.FromClause(SelectedCube.Name)
                        If Not (mdxWithFilter = "") Then
                            mdxCommand = mdxCommand & "|" & mdxWithFilter
                        End If
                    End If
                    ' The whole assembled command is optimised once more after the WITH block has
                    ' been optimised on its own.
                    mdxCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(mdxCommand)
                End If
            End If
            ' The editor receives the command before Prepare_CELL_PROPERTIES, so the two commands
            ' differ once a query designer exists.
            QueryEditorSource.MdxCommand = mdxCommand
            If (Not (mvarQueryDesigner Is Nothing)) Then
                mdxCommand = Prepare_CELL_PROPERTIES(mdxCommand)
                mvarQueryDesigner.MdxCommand = mdxCommand
            End If
            ' CType throws if the results table is not a CubePlayerTableSource; execution happens
            ' only with auto execution on and the table not busy, otherwise only menus are
            ' adjusted.
            If IsAutoExecution AndAlso Not CType(CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).IsQuery2000Busy Then
                CType(CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).SetTableModFromDesigner(PivotHrows, PivotHcolumns, Me.IsPivotTable(False), Me.IsMixedTable(False))
                CType(CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).ExecuteQuery(mvarQueryDesigner)
            Else
                Me.OnGeneralPropertyChanged(GeneralPropertyEnum.AdjustMenus, "", Nothing, Nothing)
            End If
            ' Change recording and caption refresh for measures run on every call through this
            ' branch, after any execution.
            If (RecordChanges) Then Me.OnRecordChanges()
            PostaviCaptionZaMjere()
        End If
    End Sub


End Class


End Namespace
#End If
