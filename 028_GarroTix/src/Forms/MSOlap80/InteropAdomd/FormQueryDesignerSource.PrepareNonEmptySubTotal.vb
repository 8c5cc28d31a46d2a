' Builds the MDX text for the query designer's non-empty subtotal mode from what the user has
' placed on the column, row, filter and measure lists, then publishes it and may run it. It first
' refreshes the member-property lists and tab caption. It then hands the saved lists, functions
' and filter sub-queries to the query designer, or hands off to OnPrepareNonEmptyNoColumns when
' there are no column items. Separate ParserDesigner instances are built for the column axis, the
' row axis and the filter. Their WITH, SELECT and WHERE pieces are joined with "|" separators and
' passed through CommonRoutines.OptimizeMdxCommand before the text goes to the editor, the
' designer and, when auto-execution is on, the results table.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Strings

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region " Preparing Commands "

#Region " OnPrepareNonEmptySubTotal "

    ''' <summary>
    ''' Only columns drive the subtotal build: every select, with and filter piece is produced
    ''' inside the check that the column list, after measures are merged in, has at least one item.
    ''' When it has none, the editor receives an empty command, but the later publish,
    ''' execute-or-adjust-menus, record and caption steps still run.
    ''' </summary>
    Protected Overridable Sub OnPrepareNonEmptySubTotal()
        ' Receives the SELECT text from the column and row designers, later gets the WITH prefix
        ' and FROM/WHERE suffix, and is the value published at the end; it stays empty when the
        ' column list is empty.
        Dim l_sMdxCommand As String = ""

        ' Working axis lists; measures are merged into the column or row list later, so these are
        ' the ones that get changed.
        Dim l_nParserObjectsColumn As ParserObjects
        Dim l_nParserObjectsRow As ParserObjects
        Dim l_nParserObjectsFilter As ParserObjects
        Dim l_nParserObjectsMembers As ParserObjects
        Dim l_nParserFunctionsRow As ParserFunctions
        Dim l_nParserFunctionsColumn As ParserFunctions

        ' These _forSave lists go only to the query designer's Add...Members calls and are never
        ' changed here.
        Dim l_nParserObjectsColumn_forSave As ParserObjects
        Dim l_nParserObjectsRow_forSave As ParserObjects
        Dim l_nParserObjectsFilter_forSave As ParserObjects
        Dim l_nParserObjectsMembers_forSave As ParserObjects

        ' These _With lists feed only WithFromHidenWithMembers, whose text is joined after the
        ' main WITH section.
        Dim l_nParserObjectsColumn_With As ParserObjects
        Dim l_nParserObjectsRow_With As ParserObjects
        Dim l_nParserObjectsFilter_With As ParserObjects
        Dim l_nParserObjectsMembers_With As ParserObjects

        Dim l_iPropertiesCount As Integer = 0

        ' Piece buffers; each non-empty piece ends with "|" so it can be joined to the next one.
        Dim l_sWithClause As String = ""
        Dim l_sWithMemberClause As String = ""
        Dim l_sWithSetClause As String = ""
        Dim l_sEstabFromClause As String = ""
        Dim l_sFromClause As String = ""
        Dim l_sExistingFromClause As String = ""
        Dim l_sSubTotalAccMdxCommand As String = ""

        With mvarMemberPropertyDimensionSource
            ' The returned count is used only for the tab caption; for example, 3 properties gives
            ' the resource TAB_PAGE_MEMBER_PROPERTIES text, then " (3) ", then the ELEMENT_ITEMS
            ' text.
            l_iPropertiesCount = .ArrangeMemberProperties(RowDataSource.DataItems, ColumnDataSource.DataItems)

            ' The member-property and measure sources are refreshed from ParserMemberProperties
            ' after ArrangeMemberProperties has rebuilt it from the current row and column items.
            ' That is why these calls must come after the call above.
            mvarMemberPropertyDataSource.PrepareParserObjects(.ParserMemberProperties)
            mvarMemberPropertyDataSource.ArrangeMemberProperties(.ParserMemberProperties)
            mvarMeasureDataSource.ArrangeMemberProperties(.ParserMemberProperties)

            mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES & " (" & l_iPropertiesCount & ") " & My.Resources.CubePlayerLocalization.ELEMENT_ITEMS
        End With

        l_nParserObjectsColumn = Me.ColumnDataSource.GetParserObjects
        l_nParserObjectsRow = Me.RowDataSource.GetParserObjects
        l_nParserObjectsFilter = Me.FilterDataSource.GetParserObjects
        l_nParserObjectsMembers = Me.MeasureDataSource.GetParserObjects

        l_nParserObjectsColumn_forSave = Me.ColumnDataSource.GetParserObjects_forSave
        l_nParserObjectsRow_forSave = Me.RowDataSource.GetParserObjects_forSave
        l_nParserObjectsFilter_forSave = Me.FilterDataSource.GetParserObjects_forSave
        l_nParserObjectsMembers_forSave = Me.MeasureDataSource.GetParserObjects_forSave

        l_nParserObjectsColumn_With = Me.ColumnDataSource.GetParserObjects_With
        l_nParserObjectsRow_With = Me.RowDataSource.GetParserObjects_With
        l_nParserObjectsFilter_With = Me.FilterDataSource.GetParserObjects_With
        l_nParserObjectsMembers_With = Me.MeasureDataSource.GetParserObjects_With

        l_nParserFunctionsRow = Me.QueryRowFunctionSelector.ParserFunctions
        l_nParserFunctionsColumn = Me.QueryColumnFunctionSelector.ParserFunctions

        ' With no columns, rows or measures, both command texts are cleared here, but the method
        ' does not return; the filter list is not part of this test.
        If (l_nParserObjectsColumn Is Nothing) AndAlso (l_nParserObjectsRow Is Nothing) AndAlso (l_nParserObjectsMembers Is Nothing) Then

            Me.QueryEditorSource.MdxCommand = ""
            Me.QueryDesigner.MdxCommand = ""

        End If

        Dim l_sRowHierarchiesString As String = ""
        Dim l_sColHierarchiesString As String = ""

        ' Everything sent to mvarQueryDesigner, including the fallback to
        ' OnPrepareNonEmptyNoColumns, is skipped when no designer is attached; the command text is
        ' still built below.
        If Not mvarQueryDesigner Is Nothing Then

            mvarQueryDesigner.AddRowMembers(l_nParserObjectsRow_forSave)
            mvarQueryDesigner.AddColumnMembers(l_nParserObjectsColumn_forSave)
            mvarQueryDesigner.AddFilterMembers(l_nParserObjectsFilter_forSave)
            mvarQueryDesigner.AddDataMembers(l_nParserObjectsMembers_forSave)
            mvarQueryDesigner.AddRowFunctions(l_nParserFunctionsRow)
            mvarQueryDesigner.AddColumnFunctions(l_nParserFunctionsColumn)

            l_sRowHierarchiesString = Me.RowHierarchiesString
            l_sColHierarchiesString = Me.ColHierarchiesString

            ' AndAlso binds tighter than Or, so there are three separate cases, each with no
            ' column items. The first is rows with no measures. The second is measures with no
            ' rows, when measures go on rows. The third is both rows and measures, when measures
            ' go on rows. For example, rows plus measures with IsMeasureInRow False does not
            ' match, so it falls through to the column-driven build.
            If (l_nParserObjectsColumn Is Nothing) AndAlso (Not l_nParserObjectsRow Is Nothing) AndAlso (l_nParserObjectsMembers Is Nothing) _
                Or (l_nParserObjectsColumn Is Nothing) AndAlso (l_nParserObjectsRow Is Nothing) AndAlso (Not l_nParserObjectsMembers Is Nothing) AndAlso (Me.IsMeasureInRow) _
                Or (l_nParserObjectsColumn Is Nothing) AndAlso Not (l_nParserObjectsRow Is Nothing) AndAlso (Not l_nParserObjectsMembers Is Nothing) AndAlso (Me.IsMeasureInRow) Then

                ' The no-columns builder takes over completely; returning here skips the caption,
                ' publishing and execution steps below.
                Me.OnPrepareNonEmptyNoColumns()
                Return

            End If


            ' Filter sub-queries are not sent for Mondrian cubes; the second argument is True when
            ' the filter is switched off.
            If mvarQueryDesigner.Cube.ServerType <> OlapServerType.cpOlapMondrian Then
                mvarQueryDesigner.AddDesignerInnerQueries(Me.FilterDataSource.DesignerInnerQueries, Not Me.FilterDataSource.UseFilter)
            End If

            ' The hierarchies are passed only when a dimension function is defined, and Nothing is
            ' passed otherwise. UseGenerateFunction is passed in both cases, and the columns are
            ' handled the same way below.
            If Me.RowDataSource.IsDimensionFunctionDefined Then
                mvarQueryDesigner.AddRowCPHeirarchies(Me.RowDataSource.CPHeirarchies, Me.RowDataSource.UseGenerateFunction)
            Else
                mvarQueryDesigner.AddRowCPHeirarchies(Nothing, Me.RowDataSource.UseGenerateFunction)
            End If

            If Me.ColumnDataSource.IsDimensionFunctionDefined Then
                mvarQueryDesigner.AddColumnCPHeirarchies(Me.ColumnDataSource.CPHeirarchies, Me.ColumnDataSource.UseGenerateFunction)
            Else
                mvarQueryDesigner.AddColumnCPHeirarchies(Nothing, Me.ColumnDataSource.UseGenerateFunction)
            End If

        End If

        ' ExtractWithExpression is run for each row function and then each column function against
        ' the designer's cube. Any exception ends the remaining extractions silently and the build
        ' goes on with whatever was extracted.
        Try
            If Not l_nParserFunctionsRow Is Nothing AndAlso l_nParserFunctionsRow.Count > 0 Then
                Dim l_nParserFunctionForExtractWithExpression As ParserFunction
                For Each l_nParserFunctionForExtractWithExpression In l_nParserFunctionsRow
                    l_nParserFunctionForExtractWithExpression.ExtractWithExpression(Me.QueryDesigner.Cube)
                Next l_nParserFunctionForExtractWithExpression
            End If
            If Not l_nParserFunctionsColumn Is Nothing AndAlso l_nParserFunctionsColumn.Count > 0 Then
                Dim l_nParserFunctionForExtractWithExpression As ParserFunction
                For Each l_nParserFunctionForExtractWithExpression In l_nParserFunctionsColumn
                    l_nParserFunctionForExtractWithExpression.ExtractWithExpression(Me.QueryDesigner.Cube)
                Next l_nParserFunctionForExtractWithExpression
            End If
        Catch ex As Exception

        End Try

        ' Each measure object is appended to the column list when IsMeasureInColumn is true and to
        ' the row list otherwise. A list that is Nothing is created first, so placing measures on
        ' columns alone is enough to enter the column build below.
        If Not l_nParserObjectsMembers Is Nothing AndAlso l_nParserObjectsMembers.Count > 0 Then
            Dim l_nParserObject As ParserObject
            For Each l_nParserObject In l_nParserObjectsMembers
                If Me.IsMeasureInColumn Then
                    If l_nParserObjectsColumn Is Nothing Then
                        l_nParserObjectsColumn = New ParserObjects(True, True)
                    End If
                    l_nParserObjectsColumn.Add(l_nParserObject)
                Else
                    If l_nParserObjectsRow Is Nothing Then
                        l_nParserObjectsRow = New ParserObjects(True, True)
                    End If
                    l_nParserObjectsRow.Add(l_nParserObject)
                End If
            Next l_nParserObject
        End If

        Dim l_nParserFilterMembers As ParserFilterMembers
        If Not l_nParserObjectsColumn Is Nothing Then
            If l_nParserObjectsColumn.Count > 0 Then

                ' This collection gathers the filter's ParserFilterMembers and is used only in the
                ' filter section.
                l_nParserFilterMembers = New ParserFilterMembers

                Dim l_nParserMemberProperties_forSave As ParserMemberProperties = Nothing
                Dim l_nParserMemberProperties_filter As ParserMemberProperties = Nothing
                ' Both member-property lists are returned through ByRef arguments. The column
                ' designer below takes the filter list, while the row designer later takes the
                ' forSave list.
                Me.mvarMemberPropertyDataSource.GetParserMemberProperties(l_nParserMemberProperties_forSave _
                                                                        , l_nParserMemberProperties_filter)

                ' The column designer is built from the working column list, which already holds
                ' merged measures when they are on columns, and its empty-axis setting follows
                ' IsDiscardEmptyColumn.
                Dim l_nParserDesigner As New ParserDesigner(l_nParserObjectsColumn, l_sRowHierarchiesString, l_sColHierarchiesString, Me.IsAllMembers, Me.IsShortNames, False)
                l_nParserDesigner.IsNullableAxis = Me.IsDiscardEmptyColumn
                l_nParserDesigner.EnableDistinctMembers = Me.IsDistinctMembers

                l_nParserDesigner.OrganizeDimensions = Me.ColumnDataSource.OrganizeDimensions
                If Me.ColumnDataSource.IsDimensionFunctionDefined Then
                    l_nParserDesigner.CPHeirarchies = Me.ColumnDataSource.CPHeirarchies
                End If
                l_nParserDesigner.UseGenerateFunction = Me.ColumnDataSource.UseGenerateFunction

                If Not l_nParserMemberProperties_filter Is Nothing Then
                    l_nParserDesigner.ParserMemberProperties = l_nParserMemberProperties_filter
                End If

                If Not l_nParserFunctionsColumn Is Nothing Then
                    l_nParserDesigner.ParserFunctions = l_nParserFunctionsColumn
                End If

                ' When measures are on columns, each property flagged IncludeInMeasure from both
                ' lists is wrapped as a ParserObject and appended to the column list if
                ' IsValidObject. This happens after the designer is constructed and before its
                ' subtotal command is prepared.
                If Me.IsMeasureInColumn Then

                    If l_nParserMemberProperties_filter.Count > 0 Then
                        Dim l_nParserMemberProperty As ParserMemberProperty
                        For Each l_nParserMemberProperty In l_nParserMemberProperties_filter
                            If l_nParserMemberProperty.IncludeInMeasure Then
                                Dim l_nParserObjectForMemberProperty As ParserObject = New ParserObject(l_nParserMemberProperty)
                                If l_nParserObjectForMemberProperty.IsValidObject Then
                                    l_nParserObjectsColumn.Add(l_nParserObjectForMemberProperty)
                                End If
                            End If
                        Next l_nParserMemberProperty
                    End If

                    If l_nParserMemberProperties_forSave.Count > 0 Then
                        Dim l_nParserMemberProperty As ParserMemberProperty
                        For Each l_nParserMemberProperty In l_nParserMemberProperties_forSave
                            If l_nParserMemberProperty.IncludeInMeasure Then
                                Dim l_nParserObjectForMemberProperty As ParserObject = New ParserObject(l_nParserMemberProperty)
                                If l_nParserObjectForMemberProperty.IsValidObject Then
                                    l_nParserObjectsColumn.Add(l_nParserObjectForMemberProperty)
                                End If
                            End If
                        Next l_nParserMemberProperty
                    End If
                End If

                Dim l_cMeasures As CPStrings
                Dim l_cMeasureUnqNames As CPStrings

                ' l_cMeasureUnqNames starts empty for each PrepareSubTotalMdxCommand1 call and is
                ' passed to it next to the measure list.
                l_cMeasures = Me.MeasureDataSource.GetMeasures
                l_cMeasureUnqNames = New CPStrings


                ' With measures on columns, PrepareSubTotalMdxCommand2 is used and its pieces
                ' replace the buffers outright. Otherwise PrepareSubTotalMdxCommand1 returns text
                ' that may carry a second section after a delimiter.
                If Me.IsMeasureInColumn Then
                    If l_nParserDesigner.PrepareSubTotalMdxCommand2(ParserAxisIndex.cpAxisColumns, Nothing, Nothing) Then
                        l_sMdxCommand = l_nParserDesigner.SelectClause
                        l_sWithClause = l_nParserDesigner.WithClause
                        l_sWithMemberClause = l_nParserDesigner.WithMemberClause
                        l_sWithSetClause = l_nParserDesigner.WithSetClause
                    End If
                Else
                    ' PrepareSubTotalMdxCommand1 runs on only one axis per build: columns when
                    ' measures are on rows, rows when they are on columns. So
                    ' l_sSubTotalAccMdxCommand is set at most once, provided IsMeasureInColumn
                    ' reads the same at both checks.
                    Dim l_sMdxCommandWithDelimiter As String = l_nParserDesigner.PrepareSubTotalMdxCommand1(ParserAxisIndex.cpAxisColumns, l_cMeasures, l_cMeasureUnqNames)

                    If Not String.IsNullOrEmpty(l_sMdxCommandWithDelimiter) Then

                        ' The second part is kept only when the split gives exactly two parts. No
                        ' delimiter, or more than one, leaves l_sSubTotalAccMdxCommand unchanged,
                        ' while the SELECT and WITH pieces are still taken from the designer.
                        Dim arrMdxCommand() As String = Split(l_sMdxCommandWithDelimiter, "CPH19620620CPH")

                        If arrMdxCommand.Length = 2 Then
                            l_sSubTotalAccMdxCommand = arrMdxCommand(1)
                        End If

                        l_sMdxCommand &= l_nParserDesigner.SelectClause

                        ' WITH text is joined with a "|" separator. Member and set pieces also end
                        ' in "|"; for example, an existing "M|" plus a new "N" becomes "M||N|".
                        If l_sWithClause.Equals(String.Empty) Then
                            l_sWithClause = l_nParserDesigner.WithClause
                        Else
                            l_sWithClause &= "|" & l_nParserDesigner.WithClause
                        End If

                        If l_nParserDesigner.WithMemberClause <> "" Then
                            If l_sWithMemberClause <> "" Then
                                l_sWithMemberClause &= "|" & l_nParserDesigner.WithMemberClause & "|"
                            Else
                                l_sWithMemberClause = l_nParserDesigner.WithMemberClause & "|"
                            End If

                        End If

                        If l_nParserDesigner.WithSetClause <> "" Then
                            If l_sWithSetClause <> "" Then
                                l_sWithSetClause &= "|" & l_nParserDesigner.WithSetClause & "|"
                            Else
                                l_sWithSetClause = l_nParserDesigner.WithSetClause & "|"
                            End If
                        End If


                    End If
                End If

                ' The row designer is built only inside the column branch. Rows without usable
                ' columns never reach this code; those cases either went to
                ' OnPrepareNonEmptyNoColumns or produced no command.
                If Not l_nParserObjectsRow Is Nothing Then
                    If l_nParserObjectsRow.Count > 0 Then

                        l_nParserDesigner = New ParserDesigner(l_nParserObjectsRow, l_sRowHierarchiesString, l_sColHierarchiesString, Me.IsAllMembers, Me.IsShortNames, False)

                        ' The row designer uses IsDiscardEmptyRows and the row source's settings,
                        ' and it receives the forSave member properties rather than the filter
                        ' ones.
                        l_nParserDesigner.IsNullableAxis = Me.IsDiscardEmptyRows
                        l_nParserDesigner.EnableDistinctMembers = Me.IsDistinctMembers

                        l_nParserDesigner.OrganizeDimensions = Me.RowDataSource.OrganizeDimensions
                        If Me.RowDataSource.IsDimensionFunctionDefined Then
                            l_nParserDesigner.CPHeirarchies = Me.RowDataSource.CPHeirarchies
                        End If
                        l_nParserDesigner.UseGenerateFunction = Me.RowDataSource.UseGenerateFunction

                        If Not l_nParserMemberProperties_forSave Is Nothing Then
                            l_nParserDesigner.ParserMemberProperties = l_nParserMemberProperties_forSave
                        End If

                        If Not l_nParserFunctionsRow Is Nothing Then
                            l_nParserDesigner.ParserFunctions = l_nParserFunctionsRow
                        End If

                        ' When measures are on rows, flagged member properties from both lists are
                        ' appended to the row list in the same way as on the column side.
                        If Me.IsMeasureInRow Then

                            If l_nParserMemberProperties_filter.Count > 0 Then
                                Dim l_nParserMemberProperty As ParserMemberProperty
                                For Each l_nParserMemberProperty In l_nParserMemberProperties_filter
                                    If l_nParserMemberProperty.IncludeInMeasure Then
                                        Dim l_nParserObjectForMemberProperty As ParserObject = New ParserObject(l_nParserMemberProperty)
                                        If l_nParserObjectForMemberProperty.IsValidObject Then
                                            l_nParserObjectsRow.Add(l_nParserObjectForMemberProperty)
                                        End If
                                    End If
                                Next l_nParserMemberProperty
                            End If

                            If l_nParserMemberProperties_forSave.Count > 0 Then
                                Dim l_nParserMemberProperty As ParserMemberProperty
                                For Each l_nParserMemberProperty In l_nParserMemberProperties_forSave
                                    If l_nParserMemberProperty.IncludeInMeasure Then
                                        Dim l_nParserObjectForMemberProperty As ParserObject = New ParserObject(l_nParserMemberProperty)
                                        If l_nParserObjectForMemberProperty.IsValidObject Then
                                            l_nParserObjectsRow.Add(l_nParserObjectForMemberProperty)
                                        End If
                                    End If
                                Next l_nParserMemberProperty
                            End If
                        End If

                        ' The row axis uses PrepareSubTotalMdxCommand1, with the delimiter split,
                        ' when measures are on columns. Otherwise it uses
                        ' PrepareSubTotalMdxCommand3, which reports success as a Boolean and has
                        ' no accumulation section.
                        If Me.IsMeasureInColumn Then

                            l_cMeasures = Me.MeasureDataSource.GetMeasures
                            l_cMeasureUnqNames = New CPStrings

                            Dim l_sMdxCommandWithDelimiter As String = l_nParserDesigner.PrepareSubTotalMdxCommand1(ParserAxisIndex.cpAxisRows, l_cMeasures, l_cMeasureUnqNames)

                            If Not String.IsNullOrEmpty(l_sMdxCommandWithDelimiter) Then

                                Dim arrMdxCommand() As String = Split(l_sMdxCommandWithDelimiter, "CPH19620620CPH")

                                If arrMdxCommand.Length = 2 Then
                                    l_sSubTotalAccMdxCommand = arrMdxCommand(1)
                                End If

                                ' Row SELECT text is appended after the column SELECT text, so the
                                ' column axis always comes first in the command.
                                l_sMdxCommand &= l_nParserDesigner.SelectClause

                                If l_sWithClause.Equals(String.Empty) Then
                                    l_sWithClause = l_nParserDesigner.WithClause
                                Else
                                    l_sWithClause &= "|" & l_nParserDesigner.WithClause
                                End If

                                If l_nParserDesigner.WithMemberClause <> "" Then
                                    If l_sWithMemberClause <> "" Then
                                        l_sWithMemberClause &= "|" & l_nParserDesigner.WithMemberClause & "|"
                                    Else
                                        l_sWithMemberClause = l_nParserDesigner.WithMemberClause & "|"
                                    End If

                                End If

                                If l_nParserDesigner.WithSetClause <> "" Then
                                    If l_sWithSetClause <> "" Then
                                        l_sWithSetClause &= "|" & l_nParserDesigner.WithSetClause & "|"
                                    Else
                                        l_sWithSetClause = l_nParserDesigner.WithSetClause & "|"
                                    End If
                                End If


                            End If

                        Else

                            l_cMeasures = Me.MeasureDataSource.GetMeasures
                            l_cMeasureUnqNames = New CPStrings

                            If l_nParserDesigner.PrepareSubTotalMdxCommand3(ParserAxisIndex.cpAxisRows, l_cMeasures, Nothing) Then
                                l_sMdxCommand &= l_nParserDesigner.SelectClause

                                If l_sWithClause.Equals(String.Empty) Then
                                    l_sWithClause = l_nParserDesigner.WithClause
                                Else
                                    l_sWithClause &= "|" & l_nParserDesigner.WithClause
                                End If

                                If l_nParserDesigner.WithMemberClause <> "" Then
                                    If l_sWithMemberClause <> "" Then
                                        l_sWithMemberClause &= "|" & l_nParserDesigner.WithMemberClause & "|"
                                    Else
                                        l_sWithMemberClause = l_nParserDesigner.WithMemberClause & "|"
                                    End If

                                End If

                                If l_nParserDesigner.WithSetClause <> "" Then
                                    If l_sWithSetClause <> "" Then
                                        l_sWithSetClause &= "|" & l_nParserDesigner.WithSetClause & "|"
                                    Else
                                        l_sWithSetClause = l_nParserDesigner.WithSetClause & "|"
                                    End If
                                End If

                            End If

                        End If

                    End If
                End If

                ' Filter items become a WHERE piece only when UseFilter is on. In that case a new
                ' designer replaces the row or column one, and that new designer is also the one
                ' whose FromClause is used later.
                If Not l_nParserObjectsFilter Is Nothing AndAlso l_nParserObjectsFilter.Count > 0 Then
                    If Me.FilterDataSource.UseFilter Then

                        l_nParserDesigner = New ParserDesigner(Me.IsAllMembers, True)
                        l_nParserDesigner.measuresHUN = measuresHUn

                        ' WhereClause also fills the designer's ParserFilterMembers, and the loop
                        ' below reads that collection, so this call must come first.
                        l_sFromClause = l_nParserDesigner.WhereClause(l_nParserObjectsFilter, True)


                        If Not l_nParserDesigner.ParserFilterMembers Is Nothing AndAlso l_nParserDesigner.ParserFilterMembers.Count > 0 Then

                            Dim l_nParserFilterMember As ParserFilterMember
                            For Each l_nParserFilterMember In l_nParserDesigner.ParserFilterMembers
                                l_nParserFilterMembers.Add(l_nParserFilterMember)
                            Next l_nParserFilterMember

                        End If

                        If Not l_nParserFilterMembers Is Nothing AndAlso l_nParserFilterMembers.Count > 0 Then
                            ' The WITH text for the collected filter members starts the extra
                            ' filter section; the calculated expressions below are appended after
                            ' it.
                            l_sEstabFromClause = l_nParserDesigner.GetFilterWithCommand(l_nParserFilterMembers)
                        End If

                        Dim l_nParserObject As ParserObject
                        For Each l_nParserObject In l_nParserObjectsFilter

                            If Not l_nParserObject.ServerObject Is Nothing Then

                                ' The type test is exact (GetType Is), so subclasses of these
                                ' three types add nothing. Ranges and local calculated members add
                                ' their WithMemberExpression, local calculated sets add their
                                ' WithFilterExpression, and empty expressions are skipped.
                                Select Case True
                                    Case l_nParserObject.ServerObject.GetType Is GetType(RangeMember)
                                        If CType(l_nParserObject.ServerObject, RangeMember).WithMemberExpression <> String.Empty Then
                                            If l_sEstabFromClause <> "" Then
                                                l_sEstabFromClause &= "|" & CType(l_nParserObject.ServerObject, RangeMember).WithMemberExpression & "|"
                                            Else
                                                l_sEstabFromClause = CType(l_nParserObject.ServerObject, RangeMember).WithMemberExpression & "|"
                                            End If
                                        End If
                                    Case l_nParserObject.ServerObject.GetType Is GetType(LocalCalculatedSet)
                                        If CType(l_nParserObject.ServerObject, LocalCalculatedSet).WithFilterExpression <> String.Empty Then

                                            If l_sEstabFromClause <> "" Then
                                                l_sEstabFromClause &= "|" & CType(l_nParserObject.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                            Else
                                                l_sEstabFromClause = CType(l_nParserObject.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                            End If

                                        End If
                                    Case l_nParserObject.ServerObject.GetType Is GetType(LocalCalculatedMember)
                                        If CType(l_nParserObject.ServerObject, LocalCalculatedMember).WithMemberExpression <> String.Empty Then

                                            If l_sEstabFromClause <> "" Then
                                                l_sEstabFromClause &= "|" & CType(l_nParserObject.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                            Else
                                                l_sEstabFromClause = CType(l_nParserObject.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                            End If

                                        End If
                                End Select

                            End If

                        Next l_nParserObject

                    Else
                        ' When the filter is off, the filter source's InnerClause replaces both
                        ' the cube FROM and the WHERE piece below.
                        l_sExistingFromClause = FilterDataSource.InnerClause
                    End If
                Else
                    ' The existing inner clause is used whenever the filter is off, with or
                    ' without filter items.
                    If Not Me.FilterDataSource.UseFilter Then
                        l_sExistingFromClause = FilterDataSource.InnerClause
                    End If
                End If

                ' Sets are joined after members and members after the base WITH clause. For
                ' example, WITH "A", member "M|" and set "S|" give member "M||S||" and then WITH
                ' "A|M||S|||"; the empty segments are left for the OptimizeMdxCommand call below.
                If Not l_sWithSetClause.Equals(String.Empty) Then
                    If Not l_sWithMemberClause.Equals(String.Empty) Then
                        l_sWithMemberClause &= "|"
                    End If

                    l_sWithMemberClause &= l_sWithSetClause & "|"
                End If

                If Not l_sWithMemberClause.Equals(String.Empty) Then
                    If Not l_sWithClause.Equals(String.Empty) Then
                        l_sWithClause &= "|"
                    End If

                    l_sWithClause &= l_sWithMemberClause & "|"
                End If

                ' The accumulation section from the delimiter split goes after all member and set
                ' text, preceded by an extra separator.
                If Not l_sSubTotalAccMdxCommand.Equals(String.Empty) Then
                    l_sWithClause &= "|"
                    l_sWithClause &= l_sSubTotalAccMdxCommand & "|"
                End If

                ' The filter's WITH text always comes last in the WITH block, whether or not there
                ' is axis WITH text before it.
                Dim l_sAllWith = ""
                If Not l_sWithClause.Equals(String.Empty) Then
                    If (l_sEstabFromClause <> "") Then
                        l_sAllWith = l_sWithClause & "|" & l_sEstabFromClause & "|"
                    Else
                        l_sAllWith = l_sWithClause & "|"
                    End If
                Else
                    If (l_sEstabFromClause <> "") Then
                        l_sAllWith &= l_sEstabFromClause & "|"
                    End If

                End If

                If (l_sAllWith <> "") Then

                    ' The block is optimized and then passed through GetWithMdx before the
                    ' hidden-member text is joined, so the hidden-member text goes through neither
                    ' call here.
                    l_sAllWith = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(l_sAllWith)


                    l_sAllWith = Me.GetWithMdx(l_sAllWith)
                End If

                Dim cpHidWith As String = ""

                ' Hidden WITH members come from the column, row, filter and measure _With lists,
                ' in that order, and are concatenated with no separator added between them.
                cpHidWith += WithFromHidenWithMembers(l_nParserObjectsColumn_With)
                cpHidWith += WithFromHidenWithMembers(l_nParserObjectsRow_With)
                cpHidWith += WithFromHidenWithMembers(l_nParserObjectsFilter_With)
                cpHidWith += WithFromHidenWithMembers(l_nParserObjectsMembers_With)

                If (cpHidWith <> "") Then
                    If (Not String.IsNullOrEmpty(l_sAllWith)) Then
                        l_sAllWith &= "|" & cpHidWith
                    Else
                        l_sAllWith = cpHidWith
                    End If
                End If

                If (l_sAllWith <> "") Then
                    ' The WITH block is placed in front of the SELECT text that the column and row
                    ' designers built.
                    l_sMdxCommand = l_sAllWith & "|" & l_sMdxCommand
                End If

                If l_sExistingFromClause <> "" Then
                    ' The inner clause is wrapped in parentheses after FROM; for example, inner
                    ' "X" becomes "FROM |(|X|)". In this case the cube name and the filter WHERE
                    ' piece are not used.
                    l_sExistingFromClause = "FROM |(|" & l_sExistingFromClause & "|)"
                    l_sMdxCommand = l_sMdxCommand & "|" & l_sExistingFromClause
                Else
                    ' FromClause comes from the last designer built, which is the filter one when
                    ' the filter was applied and the row or column one otherwise. The WHERE piece
                    ' follows it only when the filter produced one.
                    l_sMdxCommand = l_sMdxCommand & "|" & l_nParserDesigner.FromClause(SelectedCube.Name)
                    If l_sFromClause <> "" Then
                        l_sMdxCommand = l_sMdxCommand & "|" & l_sFromClause
                    End If
                End If

                ' The assembled, separator-joined text is optimized once more as a whole before it
                ' is published.
                l_sMdxCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(l_sMdxCommand)

            End If
        End If

        ' The editor receives the command before Prepare_CELL_PROPERTIES is applied, while the
        ' designer receives the version returned by that call, so the two texts can differ.
        Me.QueryEditorSource.MdxCommand = l_sMdxCommand

        If Not mvarQueryDesigner Is Nothing Then
            l_sMdxCommand = Me.Prepare_CELL_PROPERTIES(l_sMdxCommand)
            mvarQueryDesigner.MdxCommand = l_sMdxCommand

        End If

        ' The query is executed only when auto-execution is on and the results table is not busy.
        ' Otherwise the menus are refreshed with AdjustMenus, so a busy table means this change is
        ' not executed here.
        If Me.IsAutoExecution AndAlso Not CType(Me.CubePlayerResultsTableSource, CubePlayerTableSource).IsQuery2000Busy Then
            CType(Me.CubePlayerResultsTableSource, CubePlayerTableSource).ExecuteQuery(mvarQueryDesigner)
        Else
            Me.OnGeneralPropertyChanged(GeneralPropertyEnum.AdjustMenus, "", Nothing, Nothing)
        End If

        ' Change recording and PostaviCaptionZaMjere run after publishing on the column-driven
        ' path, but the no-columns early return skips both.
        If Me.RecordChanges Then
            Me.OnRecordChanges()
        End If

        Me.PostaviCaptionZaMjere()

    End Sub

#End Region

#End Region


End Class
End Namespace
