' Builds the MDX text for exception queries on one measure. GetExceptionMin keeps the tuples whose
' measure value is at or below the measure's MinimumValue. GetExceptionMiddle keeps the tuples
' whose value lies strictly between MinimumValue and MaximumValue. Both methods read the same
' shared state of the partial class: the lists filled by ExtractDimensions, the axis sets in
' QueryAxisObjects, the thresholds in QueryMeasures, and CubeName, WhereClause and WithClause.
' Each builds the SELECT, FROM and WHERE text as pipe-separated fragments and passes it through
' CommonRoutines.OptimizeMdxCommand. Only after that is a WITH section put in front, taken from
' WithClause or rebuilt from the QueryWithMembers collection that ExtractWithMembers fills.
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult



    ''' <summary>
    ''' Builds the query that returns the members whose measure value is at or below its minimum
    ''' threshold, with the measure alone on AXIS(0). Returns "" when neither axis has dimensions,
    ''' and also when an error occurs while the query is built.
    ''' </summary>
    Public Overloads Function GetExceptionMin(ByRef MyUniqueName As String, Optional ByVal measureColumns As Integer = 1, Optional ByVal useAllMeasures As Boolean = False) As String
        'returns a string with the command for extracting the data for the specified measure,
        'when the standard deviation rule is Min
        Dim suffix As String = ""
        ' Holds the body of the WITH section. It is seeded from WithClause inside the Try. The
        ' second phase then keeps it, rebuilds it from QueryWithMembers, or leaves it empty, and
        ' an empty value means no WITH is emitted.
        Dim wstrWithClauseTmp As String = ""

        ' Every Extract below pairs rowDimens with QueryAxisObjects(1) and colDimens with
        ' QueryAxisObjects(0).
        Dim rowDimens As New GarroTix.Strings.CPStrings
        Dim colDimens As New GarroTix.Strings.CPStrings
        Dim infoString As String = ""
        ' Collects DIMENSION PROPERTIES text from each axis that is extracted, axis 1 first and
        ' then axis 0. The clause is written only when this is non-empty.
        Dim dimensPropertiesString As String = ""


        Try
            If WithClause <> "" Then
                wstrWithClauseTmp = WithClause
            End If

            ' The False argument is passed as given. The resulting counts of rowDimens and
            ' colDimens decide which query shape is built. When both counts are zero, no SELECT is
            ' produced and the method returns an empty string.
            ExtractDimensions(rowDimens, colDimens, False)

            ' Both lists have entries, so rows and columns are cross-joined into one set on
            ' AXIS(1): Filter(CrossJoin(Extract(axis 1 set, row dims), Extract(axis 0 set, column
            ' dims)), condition).
            If rowDimens.Count > 0 AndAlso colDimens.Count > 0 Then

                suffix &= "SELECT|"

                ' NON EMPTY on rows is left out whenever the measure is in QueryMeasures with
                ' ExcludeEmptyCells False. In every other case it is added only if
                ' IsNonEmptyDefinedOnRow is also set.
                If Not QueryMeasures(MyUniqueName) Is Nothing AndAlso Not QueryMeasures(MyUniqueName).ExcludeEmptyCells Then

                Else
                    If IsNonEmptyDefinedOnRow Then
                        suffix &= "NON EMPTY|"
                    End If
                End If
                suffix &= "Filter|"
                suffix &= "(|"
                suffix &= "CrossJoin|"
                suffix &= "(|"
                If QueryAxisObjects.Count > 1 Then
                    ' Extract reduces the axis-1 set to the listed row dimensions, so the filter
                    ' and CrossJoin work on those hierarchies only.
                    suffix &= "Extract|"
                    suffix &= "(|"
                    suffix &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"

                    dimensPropertiesString &= QueryAxisObjects(1).DimensionPropertiesString(True)
                    suffix &= ",|"

                    infoString = ""
                    ' Joins the names with commas and no trailing comma. For row dimensions A, B
                    ' and C the loop yields A,B,C.
                    For i As Integer = 0 To rowDimens.Count - 1
                        If infoString <> "" Then
                            infoString &= ","
                        End If
                        infoString &= rowDimens(i)
                    Next
                    suffix &= infoString & "|"
                    suffix &= ")|"
                End If
                ' The leading comma makes the column Extract the second argument of the CrossJoin.
                If QueryAxisObjects.Count > 0 Then
                    suffix &= ",|"
                    suffix &= "Extract|"
                    suffix &= "(|"
                    suffix &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"

                    dimensPropertiesString &= QueryAxisObjects(0).DimensionPropertiesString(True)
                    suffix &= ",|"

                    infoString = ""
                    For i As Integer = 0 To colDimens.Count - 1
                        If infoString <> "" Then
                            infoString &= ","
                        End If
                        infoString &= colDimens(i)
                    Next
                    suffix &= infoString & "|"
                    suffix &= ")|"

                End If
                suffix &= ")|"
                suffix &= ",|"
                ' Keeps tuples whose measure is less than or equal to MinimumValue, formatted
                ' through GetStringFromDouble. With a minimum of 10, values 10 and 7 pass and 10.5
                ' does not.
                If Not QueryMeasures(MyUniqueName) Is Nothing Then
                    suffix &= MyUniqueName & " <= " & GetStringFromDouble(QueryMeasures(MyUniqueName).MinimumValue)
                End If
                suffix &= ")|"


                ' Properties requested by either axis are listed once, after the filtered set and
                ' before it is bound to AXIS(1).
                If dimensPropertiesString <> "" Then
                    suffix &= "DIMENSION PROPERTIES|"
                    suffix &= dimensPropertiesString & "|"
                End If


                suffix &= "ON AXIS(1)|"
                suffix &= ",|"



                ' The measure alone, in braces, forms a one-member set on AXIS(0), so each
                ' filtered row carries just this measure's value.
                If IsNonEmptyDefinedOnColumn Then
                    suffix &= "NON EMPTY|"
                End If
                suffix &= "{|" & MyUniqueName & "|}|ON AXIS(0)|"

                ' suffix already holds the SELECT text here, so FROM, the cube name and any WHERE
                ' are appended. The WHERE text is added without a trailing separator.
                If suffix <> "" Then
                    suffix &= "FROM|"
                    suffix &= CubeName & "|"
                    If WhereClause <> "" Then
                        suffix &= "WHERE|" & WhereClause
                    End If
                    ' Only the SELECT-to-WHERE text goes through OptimizeMdxCommand. The WITH
                    ' section is put in front later and does not pass through it.
                    suffix = CommonRoutines.OptimizeMdxCommand(suffix)
                End If

            Else

                ' Only rows have dimensions, so there is no CrossJoin, just Filter(Extract(axis 1
                ' set, row dims), condition) on AXIS(1). This branch runs only when at least one
                ' list is empty, so at most one of this block and the column block below adds
                ' text.
                If rowDimens.Count > 0 Then

                    suffix &= "SELECT|"

                    If IsNonEmptyDefinedOnRow Then
                        suffix &= "NON EMPTY|"
                    End If
                    suffix &= "Filter|"
                    suffix &= "(|"
                    If QueryAxisObjects.Count > 1 Then
                        suffix &= "Extract|"
                        suffix &= "(|"
                        suffix &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"

                        dimensPropertiesString &= QueryAxisObjects(1).DimensionPropertiesString(True)
                        suffix &= ",|"

                        infoString = ""
                        For i As Integer = 0 To rowDimens.Count - 1
                            If infoString <> "" Then
                                infoString &= ","
                            End If
                            infoString &= rowDimens(i)
                        Next
                        suffix &= infoString & "|"
                        suffix &= ")|"
                    End If
                    suffix &= ",|"
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then
                        suffix &= MyUniqueName & " <= " & GetStringFromDouble(QueryMeasures(MyUniqueName).MinimumValue)
                    End If
                    suffix &= ")|"


                    If dimensPropertiesString <> "" Then
                        suffix &= "DIMENSION PROPERTIES|"
                        suffix &= dimensPropertiesString & "|"
                    End If


                    suffix &= "ON AXIS(1)|"
                    suffix &= ",|"

                    If IsNonEmptyDefinedOnColumn Then
                        suffix &= "NON EMPTY|"
                    End If
                    suffix &= "{|" & MyUniqueName & "|}|ON AXIS(0)|"

                    If suffix <> "" Then
                        suffix &= "FROM|"
                        suffix &= CubeName & "|"
                        If WhereClause <> "" Then
                            suffix &= "WHERE|" & WhereClause
                        End If
                        suffix = CommonRoutines.OptimizeMdxCommand(suffix)
                    End If
                End If

                ' Only columns have dimensions. The axis-0 set filtered on the column dimensions
                ' is placed on AXIS(1) with the measure on AXIS(0), giving the same result shape
                ' as the row-only case. The row NON EMPTY flag governs that axis.
                If colDimens.Count > 0 Then

                    suffix &= "SELECT|"

                    If IsNonEmptyDefinedOnRow Then
                        suffix &= "NON EMPTY|"
                    End If
                    suffix &= "Filter|"
                    suffix &= "(|"
                    If QueryAxisObjects.Count > 0 Then
                        suffix &= "Extract|"
                        suffix &= "(|"
                        suffix &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"

                        dimensPropertiesString &= QueryAxisObjects(0).DimensionPropertiesString(True)
                        suffix &= ",|"

                        infoString = ""
                        For i As Integer = 0 To colDimens.Count - 1
                            If infoString <> "" Then
                                infoString &= ","
                            End If
                            infoString &= colDimens(i)
                        Next
                        suffix &= infoString & "|"
                        suffix &= ")|"

                    End If
                    suffix &= ",|"
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then
                        suffix &= MyUniqueName & " <= " & GetStringFromDouble(QueryMeasures(MyUniqueName).MinimumValue)
                    End If
                    suffix &= ")|"


                    If dimensPropertiesString <> "" Then
                        suffix &= "DIMENSION PROPERTIES|"
                        suffix &= dimensPropertiesString & "|"
                    End If


                    suffix &= "ON AXIS(1)|"
                    suffix &= ",|"



                    If IsNonEmptyDefinedOnColumn Then
                        suffix &= "NON EMPTY|"
                    End If
                    suffix &= "{|" & MyUniqueName & "|}|ON AXIS(0)|"

                    If suffix <> "" Then
                        suffix &= "FROM|"
                        suffix &= CubeName & "|"
                        If WhereClause <> "" Then
                            suffix &= "WHERE|" & WhereClause
                        End If
                        suffix = CommonRoutines.OptimizeMdxCommand(suffix)
                    End If
                End If

            End If



        Catch ex As Exception
            ' Any exception while assembling discards the partial text, and the check below then
            ' turns it into an empty return.
            suffix = ""
        End Try

        ' No complete SELECT was built, so no WITH clause is returned either.
        If suffix = "" Then
            Return ""
        End If

        'now build the with clause
        Try
            ' memberNames holds names to check against myString, which gathers calculated-member
            ' expressions. A name not found in myString loses its QueryWithMember.
            Dim memberNames As New GarroTix.Strings.CPStrings
            Dim myString As String = ""
            ' There is no WITH text at all, so the code jumps to the label and wstrWithClauseTmp
            ' stays empty.
            If wstrWithClauseTmp = "" Then
                GoTo BuildWithClause
            End If
            ' Must run before QueryWithMembers is read. If it yields no members, the raw
            ' WithClause text is kept as is.
            ExtractWithMembers()
            If QueryWithMembers.Count <= 0 Then
                GoTo BuildWithClause
            End If
            ' If the measure is itself a calculated member, its expression goes into myString and
            ' memberNames stays empty. The jump below then keeps the original WithClause text
            ' unchanged.
            If Not QueryWithMembers(MyUniqueName) Is Nothing Then
                myString &= " " & QueryWithMembers(MyUniqueName).Expression
            Else
                memberNames.Add(MyUniqueName)
            End If

            If memberNames.Count = 0 Then
                GoTo BuildWithClause
            End If

            Dim OK As Boolean
            ' For each name, the loop stops as soon as myString contains it; otherwise the
            ' matching QueryWithMember, if present, is removed. With myString empty, a non-empty
            ' name is never contained, so it goes to the removal check.
            For i As Integer = 0 To memberNames.Count - 1
                OK = False
                If myString.Contains(memberNames(i)) Then
                    OK = True
                    Exit For
                End If
                If Not OK Then

                    If Not QueryWithMembers(memberNames(i)) Is Nothing Then
                        ' Removal changes the shared QueryWithMembers collection, so the rebuild
                        ' below and later calls see the smaller set.
                        QueryWithMembers.Remove(QueryWithMembers(memberNames(i)))
                    End If
                End If

            Next

            ' Rebuilds the WITH body from the remaining members, each as a space, its Expression
            ' and a separator. Two members with expressions E1 and E2 give " E1| E2|".
            wstrWithClauseTmp = ""
            If QueryWithMembers.Count > 0 Then
                For Each wMember As QueryWithMember In QueryWithMembers
                    wstrWithClauseTmp &= " " & wMember.Expression & "|"
                Next

            End If


' Every GoTo lands here, skipping the rebuild and leaving wstrWithClauseTmp as it was at the jump.
BuildWithClause:

        Catch ex As Exception
            ' If the WITH phase throws, the raw WithClause text is used rather than a partly
            ' rebuilt one.
            wstrWithClauseTmp = WithClause
        End Try

        ' The WITH section goes in front of the already optimized SELECT text, with separators on
        ' both sides.
        If wstrWithClauseTmp <> "" Then
            wstrWithClauseTmp = "WITH|" & wstrWithClauseTmp & "|"
            suffix = wstrWithClauseTmp & suffix
        End If

        Return suffix
    End Function

    ''' <summary>
    ''' Builds the same three query shapes as GetExceptionMin, but the Filter keeps tuples strictly
    ''' above MinimumValue and strictly below MaximumValue. With bounds 10 and 20, the value 15
    ''' passes while 10 and 20 do not; 10 is returned by GetExceptionMin instead. Returns an empty
    ''' string when neither dimension list has entries or building the SELECT throws.
    ''' </summary>
    Public Overloads Function GetExceptionMiddle(ByRef MyUniqueName As String, Optional ByVal measureColumns As Integer = 1, Optional ByVal useAllMeasures As Boolean = False) As String
        'returns a string with the command for extracting the data for the specified measure,
        'when the standard deviation rule is between
        Dim suffix As String = ""
        ' Same role as in GetExceptionMin: seeded from WithClause, then kept, rebuilt from
        ' QueryWithMembers or left empty in the second phase.
        Dim wstrWithClauseTmp As String = ""

        Dim rowDimens As New GarroTix.Strings.CPStrings
        Dim colDimens As New GarroTix.Strings.CPStrings
        Dim infoString As String = ""
        Dim dimensPropertiesString As String = ""


        Try
            If WithClause <> "" Then
                wstrWithClauseTmp = WithClause
            End If

            ' The counts of rowDimens and colDimens pick the cross-joined, row-only or column-only
            ' shape, or no query when both are zero.
            ExtractDimensions(rowDimens, colDimens, False)

            If rowDimens.Count > 0 AndAlso colDimens.Count > 0 Then

                suffix &= "SELECT|"

                ' Unlike GetExceptionMin, NON EMPTY on rows depends only on
                ' IsNonEmptyDefinedOnRow, not on the measure's ExcludeEmptyCells.
                If IsNonEmptyDefinedOnRow Then
                    suffix &= "NON EMPTY|"
                End If
                suffix &= "Filter|"
                suffix &= "(|"
                suffix &= "CrossJoin|"
                suffix &= "(|"
                ' Row dimensions come from the axis-1 set and column dimensions from the axis-0
                ' set, joined as comma lists inside the two CrossJoin arguments.
                If QueryAxisObjects.Count > 1 Then
                    suffix &= "Extract|"
                    suffix &= "(|"
                    suffix &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"

                    dimensPropertiesString &= QueryAxisObjects(1).DimensionPropertiesString(True)
                    suffix &= ",|"

                    infoString = ""
                    For i As Integer = 0 To rowDimens.Count - 1
                        If infoString <> "" Then
                            infoString &= ","
                        End If
                        infoString &= rowDimens(i)
                    Next
                    suffix &= infoString & "|"
                    suffix &= ")|"
                End If
                If QueryAxisObjects.Count > 0 Then
                    suffix &= ",|"
                    suffix &= "Extract|"
                    suffix &= "(|"
                    suffix &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"

                    dimensPropertiesString &= QueryAxisObjects(0).DimensionPropertiesString(True)
                    suffix &= ",|"

                    infoString = ""
                    For i As Integer = 0 To colDimens.Count - 1
                        If infoString <> "" Then
                            infoString &= ","
                        End If
                        infoString &= colDimens(i)
                    Next
                    suffix &= infoString & "|"
                    suffix &= ")|"

                End If
                suffix &= ")|"
                suffix &= ",|"

                ' Both bounds come from the same QueryMeasures entry and are joined with AND
                ' inside parentheses. If the measure is not in QueryMeasures, no condition text is
                ' written.
                If Not QueryMeasures(MyUniqueName) Is Nothing Then
                    suffix &= "("
                    suffix &= MyUniqueName & " > " & GetStringFromDouble(QueryMeasures(MyUniqueName).MinimumValue)
                    suffix &= " AND "
                    suffix &= MyUniqueName & " < " & GetStringFromDouble(QueryMeasures(MyUniqueName).MaximumValue)
                    suffix &= ")|"
                End If
                suffix &= ")|"


                If dimensPropertiesString <> "" Then
                    suffix &= "DIMENSION PROPERTIES|"
                    suffix &= dimensPropertiesString & "|"
                End If


                suffix &= "ON AXIS(1)|"
                suffix &= ",|"



                If IsNonEmptyDefinedOnColumn Then
                    suffix &= "NON EMPTY|"
                End If
                ' As in GetExceptionMin, the measure alone is the AXIS(0) set while the filtered
                ' tuples sit on AXIS(1).
                suffix &= "{|" & MyUniqueName & "|}|ON AXIS(0)|"

                If suffix <> "" Then
                    suffix &= "FROM|"
                    suffix &= CubeName & "|"
                    If WhereClause <> "" Then
                        suffix &= "WHERE|" & WhereClause
                    End If
                    ' The WITH section is added only after this call, so it is never passed to
                    ' OptimizeMdxCommand.
                    suffix = CommonRoutines.OptimizeMdxCommand(suffix)
                End If

            Else

                ' Row-only shape: Filter(Extract(axis 1 set, row dims), range condition) on
                ' AXIS(1). At most one of this block and the column block runs.
                If rowDimens.Count > 0 Then

                    suffix &= "SELECT|"

                    If IsNonEmptyDefinedOnRow Then
                        suffix &= "NON EMPTY|"
                    End If
                    suffix &= "Filter|"
                    suffix &= "(|"
                    If QueryAxisObjects.Count > 1 Then
                        suffix &= "Extract|"
                        suffix &= "(|"
                        suffix &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"

                        dimensPropertiesString &= QueryAxisObjects(1).DimensionPropertiesString(True)
                        suffix &= ",|"

                        infoString = ""
                        For i As Integer = 0 To rowDimens.Count - 1
                            If infoString <> "" Then
                                infoString &= ","
                            End If
                            infoString &= rowDimens(i)
                        Next
                        suffix &= infoString & "|"
                        suffix &= ")|"
                    End If
                    suffix &= ",|"
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then
                        suffix &= "("
                        suffix &= MyUniqueName & " > " & GetStringFromDouble(QueryMeasures(MyUniqueName).MinimumValue)
                        suffix &= " AND "
                        suffix &= MyUniqueName & " < " & GetStringFromDouble(QueryMeasures(MyUniqueName).MaximumValue)
                        suffix &= ")|"
                    End If
                    suffix &= ")|"


                    If dimensPropertiesString <> "" Then
                        suffix &= "DIMENSION PROPERTIES|"
                        suffix &= dimensPropertiesString & "|"
                    End If


                    suffix &= "ON AXIS(1)|"
                    suffix &= ",|"

                    If IsNonEmptyDefinedOnColumn Then
                        suffix &= "NON EMPTY|"
                    End If
                    suffix &= "{|" & MyUniqueName & "|}|ON AXIS(0)|"

                    If suffix <> "" Then
                        suffix &= "FROM|"
                        suffix &= CubeName & "|"
                        If WhereClause <> "" Then
                            suffix &= "WHERE|" & WhereClause
                        End If
                        suffix = CommonRoutines.OptimizeMdxCommand(suffix)
                    End If
                End If

                ' Column-only shape: the axis-0 set, reduced to the column dimensions and
                ' range-filtered, goes on AXIS(1) under the row NON EMPTY flag.
                If colDimens.Count > 0 Then

                    suffix &= "SELECT|"

                    If IsNonEmptyDefinedOnRow Then
                        suffix &= "NON EMPTY|"
                    End If
                    suffix &= "Filter|"
                    suffix &= "(|"
                    If QueryAxisObjects.Count > 0 Then
                        suffix &= "Extract|"
                        suffix &= "(|"
                        suffix &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"

                        dimensPropertiesString &= QueryAxisObjects(0).DimensionPropertiesString(True)
                        suffix &= ",|"

                        infoString = ""
                        For i As Integer = 0 To colDimens.Count - 1
                            If infoString <> "" Then
                                infoString &= ","
                            End If
                            infoString &= colDimens(i)
                        Next
                        suffix &= infoString & "|"
                        suffix &= ")|"

                    End If
                    suffix &= ",|"
                    If Not QueryMeasures(MyUniqueName) Is Nothing Then
                        suffix &= "("
                        suffix &= MyUniqueName & " > " & GetStringFromDouble(QueryMeasures(MyUniqueName).MinimumValue)
                        suffix &= " AND "
                        suffix &= MyUniqueName & " < " & GetStringFromDouble(QueryMeasures(MyUniqueName).MaximumValue)
                        suffix &= ")|"
                    End If
                    suffix &= ")|"


                    If dimensPropertiesString <> "" Then
                        suffix &= "DIMENSION PROPERTIES|"
                        suffix &= dimensPropertiesString & "|"
                    End If


                    suffix &= "ON AXIS(1)|"
                    suffix &= ",|"



                    If IsNonEmptyDefinedOnColumn Then
                        suffix &= "NON EMPTY|"
                    End If
                    suffix &= "{|" & MyUniqueName & "|}|ON AXIS(0)|"

                    If suffix <> "" Then
                        suffix &= "FROM|"
                        suffix &= CubeName & "|"
                        If WhereClause <> "" Then
                            suffix &= "WHERE|" & WhereClause
                        End If
                        suffix = CommonRoutines.OptimizeMdxCommand(suffix)
                    End If
                End If

            End If



        Catch ex As Exception
            ' Any exception during assembly discards the partial SELECT text.
            suffix = ""
        End Try
        ' Returning here also skips ExtractWithMembers, so QueryWithMembers is left untouched when
        ' no query was built.
        If suffix = "" Then
            Return ""
        End If

        'now build the with clause
        Try
            ' The WITH handling matches GetExceptionMin. An empty WithClause gives no WITH
            ' section. No extracted members, or a measure that is itself a calculated member,
            ' keeps the raw WithClause. Otherwise the body is rebuilt from the remaining
            ' QueryWithMembers.
            Dim memberNames As New GarroTix.Strings.CPStrings
            Dim myString As String = ""
            If wstrWithClauseTmp = "" Then
                GoTo BuildWithClause
            End If
            ExtractWithMembers()
            If QueryWithMembers.Count <= 0 Then
                GoTo BuildWithClause
            End If
            If Not QueryWithMembers(MyUniqueName) Is Nothing Then
                myString &= " " & QueryWithMembers(MyUniqueName).Expression
            Else
                memberNames.Add(MyUniqueName)
            End If

            If memberNames.Count = 0 Then
                GoTo BuildWithClause
            End If

            Dim OK As Boolean
            For i As Integer = 0 To memberNames.Count - 1
                OK = False
                If myString.Contains(memberNames(i)) Then
                    OK = True
                    Exit For
                End If
                If Not OK Then

                    ' Removes the member from the shared collection, so the effect persists beyond
                    ' this call.
                    If Not QueryWithMembers(memberNames(i)) Is Nothing Then
                        QueryWithMembers.Remove(QueryWithMembers(memberNames(i)))
                    End If
                End If

            Next

            wstrWithClauseTmp = ""
            If QueryWithMembers.Count > 0 Then
                For Each wMember As QueryWithMember In QueryWithMembers
                    wstrWithClauseTmp &= " " & wMember.Expression & "|"
                Next

            End If


' Target of every GoTo above, leaving wstrWithClauseTmp as set before the jump.
BuildWithClause:

        Catch ex As Exception
            ' On any failure in the WITH phase, the raw WithClause text is used instead.
            wstrWithClauseTmp = WithClause
        End Try

        ' Puts the WITH section, wrapped in separators, in front of the optimized query text.
        If wstrWithClauseTmp <> "" Then
            wstrWithClauseTmp = "WITH|" & wstrWithClauseTmp & "|"
            suffix = wstrWithClauseTmp & suffix
        End If

        Return suffix
    End Function


End Class
End Namespace
