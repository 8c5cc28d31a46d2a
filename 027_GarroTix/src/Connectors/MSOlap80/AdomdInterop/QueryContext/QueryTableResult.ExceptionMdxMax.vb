' Builds MDX queries that keep only the cells of one measure that fall in a value band, using the
' query this QueryTableResult already holds. Both methods read the current query's state:
' QueryAxisObjects, QueryMeasures, CubeName, WhereClause, WithClause and the row and column
' non-empty flags. They call ExtractDimensions to learn which dimensions to keep on rows and
' columns. They then wrap the axis sets in Filter, with Extract or CrossJoin, against the
' measure's MinimumValue or MaximumValue, pass the SELECT through
' CommonRoutines.OptimizeMdxCommand, and afterwards prefix any WITH clause rebuilt through
' ExtractWithMembers and QueryWithMembers. An empty string comes back when no SELECT was built or
' when building threw.
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.UI.Objects.QueryGrid
Imports GarroTix.UI.Objects.AxisObjects
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

#Region "Exceptions"
    ''' <summary>
    ''' Separator placed between the tokens of the exception MDX built below.
    ''' </summary>
    Private Const gsCounterClause As String = " "

    ''' <summary>
    ''' Builds one MDX SELECT that keeps only the cells of MyUniqueName falling in the exceptionType
    ''' band, with the WITH clause prefixed. Returns "" when ExtractDimensions fills neither list,
    ''' or when building fails.
    ''' </summary>
    Private Function GetExceptionMdxOne(ByRef MyUniqueName As String, _
                                        ByVal exceptionType As String, _
                                        Optional ByVal measureColumns As Integer = 1, _
                                        Optional ByVal useAllMeasures As Boolean = False, _
                                        Optional ByVal measurePosition As String = "COL", _
                                        Optional ByVal FastMembers As QueryAdomdCellMembers = Nothing, _
                                        Optional ByVal FullMEmbers As QueryTableParserMembers = Nothing) As String
        ' Works in three stages. First the band conditions are built from the measure's bounds.
        ' Next the SELECT is built inside a Try, and any failure there gives an empty result.
        ' Last, a WITH clause is prefixed in a second Try that falls back to the unpruned
        ' WithClause. measureColumns and measurePosition pick the layout only when
        ' ExtractDimensions fills both lists.
        Dim I As Integer
        Dim MdxExceptionExpression1 As String = ""
        Dim sMembersList As New GarroTix.Strings.CPStrings
        Dim sMembersListExtract As New GarroTix.Strings.CPStrings
        Dim sPropertiesToExtract As String
        Dim sWithClause As String = ""
        Dim sMembers As String = ""
        Dim sExtractMembers As String = ""
        Dim sDimensionProperties As String = ""
        Dim sPropertiesToExtractExcept As String
        Dim sPropertiesToExtractAll As String
        Dim sMember As Member
        Dim sMemberFull As QueryTableParserMember
        Dim sMeasure As QueryMeasure
        Dim ex As Exception
        Dim sWith As QueryWithMember
        Dim sLeftWith As GarroTix.Strings.CPStrings
        Dim sRightWith As String
        Dim ExpressionIsLeft As Boolean
        Dim ex2 As Exception

        ' FastMembers wins when both collections are passed, and FullMEmbers is read only when
        ' FastMembers is Nothing. Each name is followed by ", " so the trailing separator can be
        ' trimmed once below.
        If Not FastMembers Is Nothing Then
            For Each sMember In FastMembers
                sMembers &= sMember.UniqueName & ", "
            Next
        ElseIf Not FullMEmbers Is Nothing Then
            For Each sMemberFull In FullMEmbers
                sMembers &= sMemberFull.UniqueName & ", "
            Next
        End If

        ' A length above 2 means at least one member name was added. Example: members [A].[x] and
        ' [B].[y] give "[A].[x], [B].[y], ", which is trimmed and wrapped as "(MyUniqueName,
        ' [A].[x], [B].[y])", a tuple that pins the measure to those members. With no members, the
        ' condition uses the bare measure name.
        If sMembers.Length > 2 Then
            sMembers = sMembers.Substring(0, sMembers.Length - 2)
            sMembers = "(" & MyUniqueName & ", " & sMembers & ")"
        Else
            sMembers = MyUniqueName
        End If

        sPropertiesToExtract = ""
        sPropertiesToExtractExcept = ""
        sPropertiesToExtractAll = ""
        ' Comma list of every query measure name, used only as the column set of the
        ' column-dimension block further down. For measures M1 and M2 it ends as "M1, M2" once the
        ' trailing separator is cut.
        For Each sMeasure In QueryMeasures
            sPropertiesToExtractAll &= sMeasure.MeasureName & ", "
        Next
        If sPropertiesToExtractAll.Length > 2 Then
            sPropertiesToExtractAll = sPropertiesToExtractAll.Substring(0, sPropertiesToExtractAll.Length - 2)
        End If

        Dim minStr As String
        Dim maxStr As String
        ' These QueryMeasures lookups run before the Try, so an exception raised by them reaches
        ' the caller instead of becoming an empty result. minStr and maxStr apply the measure's
        ' FormatStringToUse, while the conditions placed in the query are the
        ' sPropertiesToExtractExcept forms built from the raw GetStringFromDouble text.
        minStr = Format(GetStringFromDouble(QueryMeasures(MyUniqueName).MinimumValue), QueryMeasures(MyUniqueName).FormatStringToUse)
        maxStr = Format(GetStringFromDouble(QueryMeasures(MyUniqueName).MaximumValue), QueryMeasures(MyUniqueName).FormatStringToUse)
        ' MAX keeps values at or above MaximumValue, LOW keeps values at or below MinimumValue,
        ' and MIDDLE keeps values strictly between the two. A value equal to a bound therefore
        ' falls in MAX or LOW, never in MIDDLE. Any other exceptionType leaves both condition
        ' strings empty. Example, if GetStringFromDouble gives "10" and "90": MIDDLE yields "(M,
        ' a) > 10 AND (M, a) < 90".
        If exceptionType = "MAX" Then
            sPropertiesToExtractExcept &= String.Concat(sMembers, " >= ", GetStringFromDouble(QueryMeasures(MyUniqueName).MaximumValue))
            sPropertiesToExtract &= String.Concat(sMembers, " >= ", maxStr)
        ElseIf exceptionType = "MIDDLE" Then
            sPropertiesToExtractExcept &= String.Concat(sMembers, " > ", GetStringFromDouble(QueryMeasures(MyUniqueName).MinimumValue))
            sPropertiesToExtractExcept &= " AND "
            sPropertiesToExtractExcept &= String.Concat(sMembers, " < ", GetStringFromDouble(QueryMeasures(MyUniqueName).MaximumValue))

            sPropertiesToExtract &= String.Concat(sMembers, " > ", minStr)
            sPropertiesToExtract &= " AND "
            sPropertiesToExtract &= String.Concat(sMembers, " < ", maxStr)
        ElseIf exceptionType = "LOW" Then
            sPropertiesToExtractExcept &= String.Concat(sMembers, " <= ", GetStringFromDouble(QueryMeasures(MyUniqueName).MinimumValue))
            sPropertiesToExtract &= String.Concat(sMembers, " <= ", minStr)
        End If

        Try
            ' The copy tells the WITH stage below whether a WITH clause exists at all. When
            ' WithClause is empty, the stage exits at once and no WITH is ever prefixed.
            If Not WithClause = "" Then
                sWithClause = WithClause
            End If
            ' Fills both lists. The code pairs sMembersList with QueryAxisObjects(1), the rows,
            ' and sMembersListExtract with QueryAxisObjects(0), the columns, so which lists come
            ' back filled decides the query shape below.
            ExtractDimensions(sMembersList, sMembersListExtract, False)
            If sMembersList.Count > 0 AndAlso sMembersListExtract.Count > 0 Then
                MdxExceptionExpression1 &= "SELECT" & gsCounterClause
                ' With both lists filled, the axis set is filtered whole, without Extract, so the
                ' full tuple condition is used as built. COL filters the row set on AXIS(1) and
                ' leaves the column set on AXIS(0) untouched. ROW filters the column set on
                ' AXIS(0) and puts the row set on AXIS(1) untouched.
                If measureColumns = 1 AndAlso measurePosition = "COL" Then
                    ' NON EMPTY always follows the flag of the axis being written: the row flag
                    ' goes with AXIS(1) and the column flag with AXIS(0), in both the COL and the
                    ' ROW layout.
                    If IsNonEmptyDefinedOnRow Then MdxExceptionExpression1 &= "NON EMPTY" & gsCounterClause
                    '
                    MdxExceptionExpression1 &= "Filter" & gsCounterClause
                    MdxExceptionExpression1 &= "(" & gsCounterClause

                    ' The set is taken without its dimension properties, which are re-added after
                    ' Filter closes, because in MDX the DIMENSION PROPERTIES clause follows the
                    ' whole axis expression just before ON.
                    MdxExceptionExpression1 &= QueryAxisObjects(1).NoDimensionPropertiesString & gsCounterClause
                    MdxExceptionExpression1 &= "," & gsCounterClause
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then
                        MdxExceptionExpression1 &= sPropertiesToExtractExcept
                    End If
                    MdxExceptionExpression1 &= ")" & gsCounterClause
                    If Not QueryAxisObjects(1).DimensionPropertiesString(True) = "" Then
                        MdxExceptionExpression1 &= "DIMENSION PROPERTIES" & gsCounterClause
                        MdxExceptionExpression1 &= QueryAxisObjects(1).DimensionPropertiesString(True) & gsCounterClause
                    End If
                    MdxExceptionExpression1 &= "ON AXIS(1)" & gsCounterClause
                    MdxExceptionExpression1 &= "," & gsCounterClause
                    If IsNonEmptyDefinedOnColumn Then MdxExceptionExpression1 &= "NON EMPTY" & gsCounterClause

                    ' The unfiltered axis keeps every tuple of the original query, so only the
                    ' other axis is cut down by the band.
                    MdxExceptionExpression1 &= _
                        gsCounterClause & _
                        QueryAxisObjects(0).NoDimensionPropertiesString & gsCounterClause & _
                        gsCounterClause
                    If Not QueryAxisObjects(0).DimensionPropertiesString(True) = "" Then
                        MdxExceptionExpression1 &= "DIMENSION PROPERTIES" & gsCounterClause
                        MdxExceptionExpression1 &= QueryAxisObjects(0).DimensionPropertiesString(True) & gsCounterClause
                    End If
                    MdxExceptionExpression1 &= "ON AXIS(0)" & gsCounterClause
                ElseIf measureColumns = 1 AndAlso measurePosition = "ROW" Then
                    If IsNonEmptyDefinedOnColumn Then MdxExceptionExpression1 &= "NON EMPTY" & gsCounterClause
                    '
                    MdxExceptionExpression1 &= "Filter" & gsCounterClause
                    MdxExceptionExpression1 &= "(" & gsCounterClause
                    ' In this layout the band test decides which columns survive, while every row
                    ' of the original query stays.
                    MdxExceptionExpression1 &= QueryAxisObjects(0).NoDimensionPropertiesString & gsCounterClause
                    MdxExceptionExpression1 &= "," & gsCounterClause
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then
                        MdxExceptionExpression1 &= sPropertiesToExtractExcept
                    End If
                    MdxExceptionExpression1 &= ")" & gsCounterClause
                    If Not QueryAxisObjects(0).DimensionPropertiesString(True) = "" Then
                        MdxExceptionExpression1 &= "DIMENSION PROPERTIES" & gsCounterClause
                        MdxExceptionExpression1 &= QueryAxisObjects(0).DimensionPropertiesString(True) & gsCounterClause
                    End If
                    MdxExceptionExpression1 &= "ON AXIS(0)" & gsCounterClause
                    MdxExceptionExpression1 &= "," & gsCounterClause
                    If IsNonEmptyDefinedOnRow Then MdxExceptionExpression1 &= "NON EMPTY" & gsCounterClause
                    MdxExceptionExpression1 &= _
                        gsCounterClause & _
                        QueryAxisObjects(1).NoDimensionPropertiesString & gsCounterClause & _
                        gsCounterClause
                    If Not QueryAxisObjects(1).DimensionPropertiesString(True) = "" Then
                        MdxExceptionExpression1 &= "DIMENSION PROPERTIES" & gsCounterClause
                        MdxExceptionExpression1 &= QueryAxisObjects(1).DimensionPropertiesString(True) & gsCounterClause
                    End If
                    MdxExceptionExpression1 &= "ON AXIS(1)" & gsCounterClause
                End If
                '
                If Not MdxExceptionExpression1 = "" Then
                    MdxExceptionExpression1 &= "FROM" & gsCounterClause
                    MdxExceptionExpression1 &= CubeName & gsCounterClause
                    ' WhereClause is appended after the WHERE keyword exactly as stored, and the
                    ' cell properties come after it, following MDX clause order.
                    If Not WhereClause = "" Then MdxExceptionExpression1 &= "WHERE" & gsCounterClause & WhereClause
                    If Not CellPropertiesClause = "" Then MdxExceptionExpression1 &= gsCounterClause & CellPropertiesClause
                    ' Only the SELECT passes through OptimizeMdxCommand. The WITH clause is
                    ' prefixed later, so it never goes through this call.
                    MdxExceptionExpression1 = CommonRoutines.OptimizeMdxCommand(MdxExceptionExpression1)
                End If
            Else
                ' Rows are cut down to the dimensions in sMembersList with Extract. The filter keeps
                ' the exceptionType band of the measure alone: the clicked cell's members could only
                ' be this axis's own, one fixed tuple for every row.
                If sMembersList.Count > 0 Then
                    ' Reaching the Else means at most one of the two lists has entries, so at most
                    ' one of this block and the next runs, and the string never gets two SELECTs.
                    ' When both lists are empty, neither block runs and the method returns an
                    ' empty string.
                    MdxExceptionExpression1 &= "SELECT" & gsCounterClause
                    If IsNonEmptyDefinedOnRow Then MdxExceptionExpression1 &= "NON EMPTY" & gsCounterClause
                    '
                    MdxExceptionExpression1 &= "Filter" & gsCounterClause
                    MdxExceptionExpression1 &= "(" & gsCounterClause
                    If QueryAxisObjects.Count > 1 Then
                        MdxExceptionExpression1 &= "Extract" & gsCounterClause
                        MdxExceptionExpression1 &= "(" & gsCounterClause

                        MdxExceptionExpression1 &= QueryAxisObjects(1).NoDimensionPropertiesString & gsCounterClause
                        ' Only the row axis's properties are gathered in this block, and only when
                        ' the Extract is written.
                        sDimensionProperties &= QueryAxisObjects(1).DimensionPropertiesString(True)
                        MdxExceptionExpression1 &= "," & gsCounterClause
                        sExtractMembers = ""
                        ' Joins the row-dimension entries with bare commas. Entries D1 and D2 give
                        ' "D1,D2", which becomes Extract's dimension arguments so that only those
                        ' dimensions remain in each row tuple.
                        For I = 0 To sMembersList.Count - 1
                            If Not sExtractMembers = "" Then sExtractMembers &= ","
                            sExtractMembers &= sMembersList(I)
                        Next
                        MdxExceptionExpression1 &= String.Concat(sExtractMembers, gsCounterClause)

                        MdxExceptionExpression1 &= ")" & gsCounterClause
                    End If
                    MdxExceptionExpression1 &= "," & gsCounterClause
                    ' Replace swaps the tuple text for the bare measure name. Example: with
                    ' sMembers "(M, [A].[x])", the condition "(M, [A].[x]) >= 90" becomes "M >=
                    ' 90". When sMembers is already MyUniqueName, the text is unchanged.
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then MdxExceptionExpression1 &= sPropertiesToExtractExcept.Replace(sMembers, MyUniqueName)
                    MdxExceptionExpression1 &= ")" & gsCounterClause
                    '

                    If Not sDimensionProperties = "" Then
                        MdxExceptionExpression1 &= "DIMENSION PROPERTIES" & gsCounterClause
                        MdxExceptionExpression1 &= String.Concat(sDimensionProperties, gsCounterClause)
                    End If

                    '
                    MdxExceptionExpression1 &= "ON AXIS(1)" & gsCounterClause
                    MdxExceptionExpression1 &= "," & gsCounterClause

                    If IsNonEmptyDefinedOnColumn Then MdxExceptionExpression1 &= "NON EMPTY" & gsCounterClause
                    ' The columns are reduced to the single measure, so each surviving row shows
                    ' just MyUniqueName.
                    MdxExceptionExpression1 = String.Concat(MdxExceptionExpression1, _
                                                            "{" & gsCounterClause, _
                                                            MyUniqueName, _
                                                            gsCounterClause & "}" & gsCounterClause & "ON AXIS(0)" & gsCounterClause)
                    '
                    If Not MdxExceptionExpression1 = "" Then
                        ' This block adds no CellPropertiesClause, unlike the column-dimension
                        ' block below and the both-lists branch above.
                        MdxExceptionExpression1 &= "FROM" & gsCounterClause
                        MdxExceptionExpression1 = String.Concat(MdxExceptionExpression1, CubeName, gsCounterClause)

                        If Not WhereClause = "" Then MdxExceptionExpression1 = String.Concat(MdxExceptionExpression1, "WHERE" & gsCounterClause, WhereClause)
                        MdxExceptionExpression1 = CommonRoutines.OptimizeMdxCommand(MdxExceptionExpression1)
                    End If
                End If
                ' The column axis set, cut down to sMembersListExtract, is placed on AXIS(1). The
                ' columns then list every query measure. The filter again keeps the band of the
                ' measure alone.
                If sMembersListExtract.Count > 0 Then
                    MdxExceptionExpression1 &= "SELECT" & gsCounterClause
                    If IsNonEmptyDefinedOnRow Then MdxExceptionExpression1 &= "NON EMPTY" & gsCounterClause
                    MdxExceptionExpression1 &= "Filter" & gsCounterClause
                    MdxExceptionExpression1 &= "(" & gsCounterClause
                    If QueryAxisObjects.Count > 0 Then
                        MdxExceptionExpression1 &= "Extract" & gsCounterClause
                        MdxExceptionExpression1 &= "(" & gsCounterClause

                        MdxExceptionExpression1 &= QueryAxisObjects(0).NoDimensionPropertiesString & gsCounterClause
                        ' sDimensionProperties is still empty here, because the row block cannot
                        ' have run on this path, so only the column axis's properties get listed.
                        sDimensionProperties &= QueryAxisObjects(0).DimensionPropertiesString(True)
                        MdxExceptionExpression1 &= "," & gsCounterClause
                        sExtractMembers = ""
                        For I = 0 To sMembersListExtract.Count - 1
                            If Not sExtractMembers = "" Then sExtractMembers &= ","
                            sExtractMembers &= sMembersListExtract(I)
                        Next
                        MdxExceptionExpression1 &= String.Concat(sExtractMembers, gsCounterClause)

                        MdxExceptionExpression1 &= ")" & gsCounterClause
                    End If

                    MdxExceptionExpression1 &= "," & gsCounterClause
                    ' Same Replace as in the row block: the tuple condition collapses to a test on
                    ' MyUniqueName alone.
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then MdxExceptionExpression1 &= sPropertiesToExtractExcept.Replace(sMembers, MyUniqueName)
                    MdxExceptionExpression1 &= ")" & gsCounterClause
                    If Not sDimensionProperties = "" Then
                        MdxExceptionExpression1 &= "DIMENSION PROPERTIES" & gsCounterClause
                        MdxExceptionExpression1 &= String.Concat(sDimensionProperties, gsCounterClause)
                    End If
                    '

                    MdxExceptionExpression1 &= "ON AXIS(1)" & gsCounterClause
                    MdxExceptionExpression1 &= "," & gsCounterClause

                    If IsNonEmptyDefinedOnColumn Then MdxExceptionExpression1 &= "NON EMPTY" & gsCounterClause
                    ' Example: with measures M1 and M2 the columns become "{ M1, M2 }", so every
                    ' measure is shown for the rows that pass the band test.
                    MdxExceptionExpression1 = String.Concat(MdxExceptionExpression1, _
                                                            "{" & gsCounterClause, _
                                                            sPropertiesToExtractAll, _
                                                            gsCounterClause & "}" & gsCounterClause & "ON AXIS(0)" & gsCounterClause)

                    If Not MdxExceptionExpression1 = "" Then
                        MdxExceptionExpression1 &= "FROM" & gsCounterClause
                        MdxExceptionExpression1 = String.Concat(MdxExceptionExpression1, CubeName, gsCounterClause)

                        If Not WhereClause = "" Then MdxExceptionExpression1 = String.Concat(MdxExceptionExpression1, "WHERE" & gsCounterClause, WhereClause)
                        If Not CellPropertiesClause = "" Then MdxExceptionExpression1 = String.Concat(MdxExceptionExpression1, gsCounterClause, CellPropertiesClause)
                        MdxExceptionExpression1 = CommonRoutines.OptimizeMdxCommand(MdxExceptionExpression1)
                    End If
                End If
                '
            End If

        Catch ex
            ' Any exception raised while building discards the partial text, so the caller gets an
            ' empty string rather than part of a statement.
            MdxExceptionExpression1 = ""
        End Try
        '
        If MdxExceptionExpression1 = "" Then
            ' Returning here skips the WITH stage entirely, so ExtractWithMembers is not called
            ' for a query that was never built.
            Return ""
        End If
        '
        'Retrieve the With clause. To do this, we should use the With clause sent, if it is different from ""
        'But, It also should contain only the members that will be used in this query. To do this, we will prune
        'All the members first, and then create the new WithClause.
        Try
            sLeftWith = New GarroTix.Strings.CPStrings
            sRightWith = ""

            If sWithClause = "" Then Exit Try 'If for some reason, we don't send a With Clause, then don't do anything
            'call to ExtractWithMembers to clean up the final s-tring
            ExtractWithMembers()
            ' Exiting here leaves sWithClause holding the full WithClause, so the original text is
            ' prefixed unchanged.
            If QueryWithMembers.Count <= 0 Then Exit Try
            ' If MyUniqueName is itself a calculated member, its expression goes into sRightWith
            ' and sLeftWith stays empty, so the next check exits with the full WithClause kept.
            ' Otherwise MyUniqueName is queued in sLeftWith, and the WITH text is rebuilt from
            ' QueryWithMembers after the loop.
            If Not QueryWithMembers(MyUniqueName) Is Nothing Then
                'I think there should be another validation to include only the sWith that matters.
                'compare agains the expression of the main member, to know if we contain it or not.
                sRightWith = sRightWith & " " & QueryWithMembers(MyUniqueName).Expression
            Else 'So, I'm adding to the list an element that was not in the expressions, so I don´t want to delete it from the With clause
                sLeftWith.Add(MyUniqueName)
            End If

            If sLeftWith.Count = 0 Then Exit Try 'No need to check against the complete Left chain because we don´t research the whole thing
            For I = 0 To sLeftWith.Count - 1
                ExpressionIsLeft = False
                If sRightWith.Contains(sLeftWith(I)) Then 'Identified that the Expression uses this sWith, we can exit as we faced at least one expression name, probably recursive calculations
                    ExpressionIsLeft = True
                    Exit For
                End If
                If Not ExpressionIsLeft Then 'Finally, we did not identify the member inside the Right expression, so it can be eliminated from the sWith clause
                    If Not Me.QueryWithMembers(sLeftWith(I)) Is Nothing Then
                        Me.QueryWithMembers.Remove(Me.QueryWithMembers(sLeftWith(I)))
                    End If
                End If
            Next
            ' The WITH text is rebuilt from the Expression of each member left in
            ' QueryWithMembers. Each expression is preceded by a space and followed by the
            ' separator, so E1 and E2 give " E1  E2 ". If no member remains, no WITH is prefixed.
            sWithClause = ""
            If Me.QueryWithMembers.Count > 0 Then
                For Each sWith In Me.QueryWithMembers
                    sWithClause &= " " & sWith.Expression & gsCounterClause
                Next
            End If
        Catch ex2
            ' Any failure while pruning falls back to the whole WithClause, so the query still
            ' carries the calculated members it was built with.
            sWithClause = WithClause
        End Try
        If sWithClause <> "" Then
            ' The WITH section must come before SELECT in MDX, so the keyword and clause are
            ' placed in front. Example: " E1 " gives "WITH  E1  " followed directly by the SELECT
            ' text.
            sWithClause = "WITH" & gsCounterClause & sWithClause & gsCounterClause
            MdxExceptionExpression1 = sWithClause & MdxExceptionExpression1
        End If

        Return MdxExceptionExpression1
    End Function

    ''' <summary>
    ''' Builds a query keeping only the cells of MyUniqueName at or above MaximumValue.
    ''' exceptionType has no effect on the filter. Returns "" when neither dimension list has
    ''' entries, or when building fails.
    ''' </summary>
    Public Function GetExceptionMax(ByRef MyUniqueName As String, _
                                     ByVal exceptionType As String, _
                                     Optional ByVal measureColumns As Integer = 1, _
                                     Optional ByVal useAllMeasures As Boolean = False) As String
        ' Follows the same three stages as GetExceptionMdxOne, but the condition is always
        ' MyUniqueName >= MaximumValue on the bare measure name. When both lists are filled, the
        ' rows become a CrossJoin of the extracted row and column dimensions and the columns hold
        ' only the measure. No cell properties clause is added in any branch.
        Dim I As Integer
        Dim sMdxExceptionExpression As String = ""
        Dim sMembersList As New GarroTix.Strings.CPStrings
        Dim sWithClauseString As String = ""
        Dim sMembersListExtract As New GarroTix.Strings.CPStrings
        Dim sMembers As String = ""
        Dim sPropertiesToExtract As String = ""

        Dim ex As Exception
        Dim sWith As QueryWithMember
        Dim sLeftWith As GarroTix.Strings.CPStrings
        Dim sRightWith As String
        Dim ExpressionIsLeft As Boolean
        Dim ex2 As Exception

        Try
            If Not WithClause = "" Then
                sWithClauseString = WithClause
            End If
            ExtractDimensions(sMembersList, sMembersListExtract, False)
            If sMembersList.Count > 0 AndAlso sMembersListExtract.Count > 0 Then
                sMdxExceptionExpression &= "SELECT" & gsCounterClause
                ' The empty Then branch skips row NON EMPTY when the measure exists and does not
                ' exclude empty cells. NON EMPTY is written only when the measure is missing or
                ' ExcludeEmptyCells is set, and then only if IsNonEmptyDefinedOnRow is true.
                If (Not QueryMeasures(MyUniqueName) Is Nothing) AndAlso (Not QueryMeasures(MyUniqueName).ExcludeEmptyCells) Then
                Else
                    If IsNonEmptyDefinedOnRow Then sMdxExceptionExpression &= "NON EMPTY" & gsCounterClause
                End If
                sMdxExceptionExpression &= "Filter" & gsCounterClause
                sMdxExceptionExpression &= "(" & gsCounterClause
                ' Both axes are reduced with Extract and cross-joined into one row set, so each
                ' row carries the row and column coordinates of a single cell, and the Filter
                ' tests the measure at that cell. Example: row dimension R and column dimension C
                ' give Filter(CrossJoin(Extract(rows, R), Extract(cols, C)), M >= max).
                sMdxExceptionExpression &= "CrossJoin" & gsCounterClause
                sMdxExceptionExpression &= "(" & gsCounterClause
                If QueryAxisObjects.Count > 1 Then
                    sMdxExceptionExpression &= "Extract" & gsCounterClause
                    sMdxExceptionExpression &= "(" & gsCounterClause
                    sMdxExceptionExpression &= QueryAxisObjects(1).NoDimensionPropertiesString & gsCounterClause
                    ' The row axis's properties are collected first, and the column axis's are
                    ' appended after them below. Both are listed on AXIS(1), because both axes'
                    ' dimensions now live in the row set.
                    sPropertiesToExtract &= QueryAxisObjects(1).DimensionPropertiesString(True)

                    sMdxExceptionExpression &= "," & gsCounterClause
                    sMembers = ""
                    For I = 0 To sMembersList.Count - 1
                        If Not sMembers = "" Then sMembers &= ","
                        sMembers &= sMembersList(I)
                    Next
                    sMdxExceptionExpression &= String.Concat(sMembers, gsCounterClause)
                    sMdxExceptionExpression &= ")" & gsCounterClause
                End If
                If QueryAxisObjects.Count > 0 Then
                    sMdxExceptionExpression &= "," & gsCounterClause
                    sMdxExceptionExpression &= "Extract" & gsCounterClause
                    sMdxExceptionExpression &= "(" & gsCounterClause

                    sMdxExceptionExpression &= QueryAxisObjects(0).NoDimensionPropertiesString & gsCounterClause
                    sPropertiesToExtract &= QueryAxisObjects(0).DimensionPropertiesString(True)

                    sMdxExceptionExpression &= "," & gsCounterClause
                    sMembers = ""
                    For I = 0 To sMembersListExtract.Count - 1
                        If Not sMembers = "" Then sMembers &= ","
                        sMembers &= sMembersListExtract(I)
                    Next
                    sMdxExceptionExpression &= String.Concat(sMembers, gsCounterClause)

                    sMdxExceptionExpression &= ")" & gsCounterClause
                End If
                sMdxExceptionExpression &= ")" & gsCounterClause
                sMdxExceptionExpression &= "," & gsCounterClause
                ' The test uses MyUniqueName directly rather than a tuple with cell members, so it
                ' reads the measure at each cross-joined row. The bound is the raw
                ' GetStringFromDouble text of MaximumValue.
                If Not QueryMeasures(MyUniqueName) Is Nothing Then sMdxExceptionExpression &= String.Concat(MyUniqueName, " >= ", GetStringFromDouble(QueryMeasures(MyUniqueName).MaximumValue))
                sMdxExceptionExpression &= ")" & gsCounterClause
                '
                If Not sPropertiesToExtract = "" Then
                    sMdxExceptionExpression &= "DIMENSION PROPERTIES" & gsCounterClause
                    sMdxExceptionExpression &= String.Concat(sPropertiesToExtract, gsCounterClause)
                End If

                '
                sMdxExceptionExpression &= "ON AXIS(1)" & gsCounterClause
                sMdxExceptionExpression &= "," & gsCounterClause

                If IsNonEmptyDefinedOnColumn Then sMdxExceptionExpression &= "NON EMPTY" & gsCounterClause
                ' The columns hold only MyUniqueName, so the result lists each qualifying cell on
                ' its own row with its value.
                sMdxExceptionExpression = String.Concat(sMdxExceptionExpression, "{" & gsCounterClause, MyUniqueName, gsCounterClause & "}" & gsCounterClause & "ON AXIS(0)" & gsCounterClause)

                '
                If Not sMdxExceptionExpression = "" Then
                    sMdxExceptionExpression &= "FROM" & gsCounterClause
                    sMdxExceptionExpression = String.Concat(sMdxExceptionExpression, CubeName, gsCounterClause)

                    If Not WhereClause = "" Then sMdxExceptionExpression = String.Concat(sMdxExceptionExpression, "WHERE" & gsCounterClause, WhereClause)
                    ' As in GetExceptionMdxOne, only the SELECT is optimized, and the WITH clause
                    ' is added in front afterwards.
                    sMdxExceptionExpression = CommonRoutines.OptimizeMdxCommand(sMdxExceptionExpression)
                End If

            Else
                ' The Else means at most one list has entries, so at most one of the two blocks
                ' below runs, and with both lists empty the method returns an empty string. Unlike
                ' the column-dimension case of GetExceptionMdxOne, both blocks here keep only
                ' MyUniqueName on AXIS(0).
                If sMembersList.Count > 0 Then
                    sMdxExceptionExpression &= "SELECT" & gsCounterClause
                    If IsNonEmptyDefinedOnRow Then sMdxExceptionExpression &= "NON EMPTY" & gsCounterClause
                    sMdxExceptionExpression &= "Filter" & gsCounterClause
                    sMdxExceptionExpression &= "(" & gsCounterClause
                    If QueryAxisObjects.Count > 1 Then
                        sMdxExceptionExpression &= "Extract" & gsCounterClause
                        sMdxExceptionExpression &= "(" & gsCounterClause

                        sMdxExceptionExpression &= QueryAxisObjects(1).NoDimensionPropertiesString & gsCounterClause
                        sPropertiesToExtract &= QueryAxisObjects(1).DimensionPropertiesString(True)

                        sMdxExceptionExpression &= "," & gsCounterClause
                        sMembers = ""
                        ' Entries are joined with bare commas, so D1 and D2 give "D1,D2" as
                        ' Extract's dimension arguments.
                        For I = 0 To sMembersList.Count - 1
                            If Not sMembers = "" Then sMembers &= ","
                            sMembers &= sMembersList(I)
                        Next
                        sMdxExceptionExpression &= String.Concat(sMembers, gsCounterClause)

                        sMdxExceptionExpression &= ")" & gsCounterClause
                    End If
                    sMdxExceptionExpression &= "," & gsCounterClause
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then sMdxExceptionExpression &= String.Concat(MyUniqueName, " >= ", GetStringFromDouble(QueryMeasures(MyUniqueName).MaximumValue))
                    sMdxExceptionExpression &= ")" & gsCounterClause
                    '
                    If Not sPropertiesToExtract = "" Then
                        sMdxExceptionExpression &= "DIMENSION PROPERTIES" & gsCounterClause
                        sMdxExceptionExpression &= String.Concat(sPropertiesToExtract, gsCounterClause)
                    End If

                    '
                    sMdxExceptionExpression &= "ON AXIS(1)" & gsCounterClause
                    sMdxExceptionExpression &= "," & gsCounterClause

                    If IsNonEmptyDefinedOnColumn Then sMdxExceptionExpression &= "NON EMPTY" & gsCounterClause
                    sMdxExceptionExpression = String.Concat(sMdxExceptionExpression, "{" & gsCounterClause, MyUniqueName, gsCounterClause & "}" & gsCounterClause & "ON AXIS(0)" & gsCounterClause)
                    '
                    If Not sMdxExceptionExpression = "" Then
                        sMdxExceptionExpression &= "FROM" & gsCounterClause
                        sMdxExceptionExpression = String.Concat(sMdxExceptionExpression, CubeName, gsCounterClause)

                        If Not WhereClause = "" Then sMdxExceptionExpression = String.Concat(sMdxExceptionExpression, "WHERE" & gsCounterClause, WhereClause)
                        sMdxExceptionExpression = CommonRoutines.OptimizeMdxCommand(sMdxExceptionExpression)
                    End If
                End If

                ' Column-dimension block: the extracted column set becomes the rows on AXIS(1).
                ' sPropertiesToExtract holds only the column axis's properties, since the row
                ' block did not run on this path.
                If sMembersListExtract.Count > 0 Then
                    sMdxExceptionExpression &= "SELECT" & gsCounterClause
                    If IsNonEmptyDefinedOnRow Then sMdxExceptionExpression &= "NON EMPTY" & gsCounterClause
                    '
                    sMdxExceptionExpression &= "Filter" & gsCounterClause
                    sMdxExceptionExpression &= "(" & gsCounterClause
                    If QueryAxisObjects.Count > 0 Then
                        sMdxExceptionExpression &= "Extract" & gsCounterClause
                        sMdxExceptionExpression &= "(" & gsCounterClause
                        sMdxExceptionExpression &= QueryAxisObjects(0).NoDimensionPropertiesString & gsCounterClause
                        sPropertiesToExtract &= QueryAxisObjects(0).DimensionPropertiesString(True)

                        sMdxExceptionExpression &= "," & gsCounterClause
                        sMembers = ""
                        For I = 0 To sMembersListExtract.Count - 1
                            If Not sMembers = "" Then sMembers &= ","
                            sMembers &= sMembersListExtract(I)
                        Next
                        sMdxExceptionExpression &= String.Concat(sMembers, gsCounterClause)
                        sMdxExceptionExpression &= ")" & gsCounterClause
                    End If
                    '
                    sMdxExceptionExpression &= "," & gsCounterClause
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then
                        sMdxExceptionExpression &= String.Concat(MyUniqueName, " >= ", GetStringFromDouble(QueryMeasures(MyUniqueName).MaximumValue))
                    End If
                    sMdxExceptionExpression &= ")" & gsCounterClause
                    '
                    If Not sPropertiesToExtract = "" Then
                        sMdxExceptionExpression &= "DIMENSION PROPERTIES" & gsCounterClause
                        sMdxExceptionExpression &= String.Concat(sPropertiesToExtract, gsCounterClause)
                    End If

                    '
                    sMdxExceptionExpression &= "ON AXIS(1)" & gsCounterClause
                    sMdxExceptionExpression &= "," & gsCounterClause

                    If IsNonEmptyDefinedOnColumn Then sMdxExceptionExpression &= "NON EMPTY" & gsCounterClause
                    sMdxExceptionExpression = String.Concat(sMdxExceptionExpression, "{" & gsCounterClause, MyUniqueName, gsCounterClause & "}" & gsCounterClause & "ON AXIS(0)" & gsCounterClause)

                    If Not sMdxExceptionExpression = "" Then
                        sMdxExceptionExpression &= "FROM" & gsCounterClause
                        sMdxExceptionExpression = String.Concat(sMdxExceptionExpression, CubeName, gsCounterClause)

                        If Not WhereClause = "" Then sMdxExceptionExpression = String.Concat(sMdxExceptionExpression, "WHERE" & gsCounterClause, WhereClause)
                        sMdxExceptionExpression = CommonRoutines.OptimizeMdxCommand(sMdxExceptionExpression)
                    End If
                    '
                End If
            End If
        Catch ex
            ' Any exception raised while building empties the result, which makes the method
            ' return an empty string below.
            sMdxExceptionExpression = ""
        End Try
        '

        If sMdxExceptionExpression = "" Then
            ' Returning here keeps the WITH stage from calling ExtractWithMembers for a query that
            ' was never built.
            Return ""
        End If
        '
        'Retrieve the With clause. To do this, we should use the With clause sent, if it is different from ""
        'But, It also should contain only the members that will be used in this query. To do this, we will prune
        'All the members first, and then create the new WithClause.
        Try
            sLeftWith = New GarroTix.Strings.CPStrings
            sRightWith = ""

            ' An empty WithClause exits here, and no WITH keyword is added to the result.
            If sWithClauseString = "" Then Exit Try 'If for some reason, we don't send a With Clause, then don't do anything
            'call to ExtractWithMembers to clean up the final s-tring
            ExtractWithMembers()
            ' Same pruning as in GetExceptionMdxOne: exiting here, or at the sLeftWith check,
            ' keeps the full WithClause text for the prefix.
            If QueryWithMembers.Count <= 0 Then Exit Try
            If Not QueryWithMembers(MyUniqueName) Is Nothing Then
                'I think there should be another validation to include only the sWith that matters.
                'compare agains the expression of the main member, to know if we contain it or not.
                sRightWith = sRightWith & " " & QueryWithMembers(MyUniqueName).Expression
            Else 'So, I'm adding to the list an element that was not in the expressions, so I don´t want to delete it from the With clause
                sLeftWith.Add(MyUniqueName)
            End If

            If sLeftWith.Count = 0 Then Exit Try 'No need to check against the complete Left chain because we don´t research the whole thing
            For I = 0 To sLeftWith.Count - 1
                ExpressionIsLeft = False
                If sRightWith.Contains(sLeftWith(I)) Then 'Identified that the Expression uses this sWith, we can exit as we faced at least one expression name, probably recursive calculations
                    ExpressionIsLeft = True
                    Exit For
                End If
                If Not ExpressionIsLeft Then 'Finally, we did not identify the member inside the Right expression, so it can be eliminated from the sWith clause
                    If Not Me.QueryWithMembers(sLeftWith(I)) Is Nothing Then
                        Me.QueryWithMembers.Remove(Me.QueryWithMembers(sLeftWith(I)))
                    End If
                End If
            Next
            ' The WITH text is rebuilt from every remaining QueryWithMembers expression, each
            ' wrapped in a leading space and a trailing separator.
            sWithClauseString = ""
            If Me.QueryWithMembers.Count > 0 Then
                For Each sWith In Me.QueryWithMembers
                    sWithClauseString &= " " & sWith.Expression & gsCounterClause
                Next
            End If
        Catch ex2
            ' On any pruning failure the unpruned WithClause is used, so calculated members the
            ' query relies on stay defined.
            sWithClauseString = WithClause
        End Try
        If sWithClauseString <> "" Then
            sWithClauseString = "WITH" & gsCounterClause & sWithClauseString & gsCounterClause
            ' The WITH section is placed before the SELECT because MDX requires it to lead the
            ' statement.
            sMdxExceptionExpression = sWithClauseString & sMdxExceptionExpression
        End If
        '
        Return sMdxExceptionExpression
    End Function
#End Region

End Class
End Namespace
