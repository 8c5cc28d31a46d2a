' Builds an MDX query that returns only the tuples whose value for one measure lies above, between
' or below that measure's stored maximum and minimum. A request for one measure column goes
' straight to GetExceptionMdxOne. Otherwise the query body comes from the result's axis objects,
' the member lists that ExtractDimensions fills for each side, the cube name, the WHERE clause and
' the cell properties. The pieces are joined with "|" and passed to
' CommonRoutines.OptimizeMdxCommand, and a WITH clause taken from the result or rebuilt from
' QueryWithMembers is then placed in front. If neither side has members, or assembling the body
' throws, the result is an empty string.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Strings
Imports Microsoft.AnalysisServices
Imports GarroTix.Common
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Xml

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult

    ''' <summary>
    ''' exceptionType must be "MAX", "MIDDLE" or "LOW" to produce a filter condition. Any other
    ''' value leaves the condition empty.
    ''' </summary>
    Public Function GetExceptionMdx(ByRef MyUniqueName As String, ByVal exceptionType As String, Optional ByVal measureColumns As Integer = 1, Optional ByVal useAllMeasures As Boolean = False, Optional ByVal measurePosition As String = "COL", Optional ByVal FastMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers = Nothing, Optional ByVal FullMEmbers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers = Nothing) As String
        ' The one-column case goes to GetExceptionMdxOne with useAllMeasures always True, whatever
        ' value the caller passed here.
        If measureColumns = 1 Then
            Return GetExceptionMdxOne(MyUniqueName, exceptionType, 1, True, measurePosition, FastMembers, FullMEmbers)
        End If
        Dim mdx As String = ""
        Dim WithClause As String = ""
        Dim ColMembers As CPStrings = New CPStrings()
        Dim RowMembers As CPStrings = New CPStrings()
        Dim memberList As String = ""
        Dim ColDimPropertiesString As String = ""
        Dim measureCondition As String = ""
        Dim allColumnMeasures As String = ""
        ' Joins every measure name with ", " and then drops the trailing separator. For example,
        ' measures A and B give "A, B, " and then "A, B". With no measures the string stays empty
        ' because the length check skips the trim. The result is used only as the axis 0 set when
        ' just row members exist.
        For Each oMeasure As QueryMeasure In Me.QueryMeasures
            allColumnMeasures &= oMeasure.MeasureName & ", "
        Next
        If allColumnMeasures.Length > 2 Then
            allColumnMeasures = allColumnMeasures.Substring(0, allColumnMeasures.Length - 2)
        End If

        ' The bounds are read from the measure's MaximumValue and MinimumValue before the Try, so
        ' an exception here reaches the caller. MAX and LOW compare inclusively and MIDDLE
        ' compares strictly. With a minimum of 10 and a maximum of 100, a value of 100 matches
        ' MAX, 10 matches LOW, and only values strictly between them match MIDDLE.
        If exceptionType = "MAX" Then
            measureCondition &= MyUniqueName & " >= " & GetStringFromDouble(Me.QueryMeasures(MyUniqueName).MaximumValue)
        ElseIf exceptionType = "MIDDLE" Then
            measureCondition &= MyUniqueName & " > " & GetStringFromDouble(Me.QueryMeasures(MyUniqueName).MinimumValue)
            measureCondition &= " AND " & MyUniqueName & " < " & GetStringFromDouble(Me.QueryMeasures(MyUniqueName).MaximumValue)
        ElseIf exceptionType = "LOW" Then
            measureCondition &= MyUniqueName & " <= " & GetStringFromDouble(Me.QueryMeasures(MyUniqueName).MinimumValue)
        End If
        Try
            ' The local copy holds the result's full WITH clause. The second Try may replace it
            ' with a clause rebuilt from QueryWithMembers.
            If Me.WithClause <> "" Then
                WithClause = Me.WithClause
            End If

            ' ExtractDimensions fills the column-side and row-side member lists. Which of the
            ' branches below runs depends only on which of these lists are non-empty.
            Me.ExtractDimensions(ColMembers, RowMembers, False)


            If ColMembers.Count > 0 AndAlso RowMembers.Count > 0 Then
                mdx = "SELECT|"
                If Me.IsNonEmptyDefinedOnRow Then
                    mdx &= "NON EMPTY|"
                End If
                If measureColumns = 1 Then
                    mdx &= "Filter|"
                    mdx &= "(|"
                    mdx &= Me.QueryAxisObjects(1).NoDimensionPropertiesString & "|"
                    mdx &= ",|"

                    If Not Me.QueryMeasures(MyUniqueName) Is Nothing Then
                        mdx &= measureCondition
                    End If

                    mdx &= ")|"

                    If ColDimPropertiesString <> "" Then
                        mdx &= "DIMENSION PROPERTIES|"
                        mdx &= ColDimPropertiesString & "|"
                    End If
                    mdx &= "ON AXIS(1)|"
                    mdx &= ",|"
                    If Me.IsNonEmptyDefinedOnColumn Then
                        mdx &= "NON EMPTY|"
                    End If
                    mdx &= "|" & Me.QueryAxisObjects(0).NoDimensionPropertiesString
                    mdx &= "||ON AXIS(0)|"
                Else
                    ' Builds Filter(CrossJoin(Extract(axis 1 set, column members), Extract(axis 0
                    ' set, row members)), condition) on axis 1 and puts only the tested measure on
                    ' axis 0.
                    mdx &= "Filter|"
                    mdx &= "(|"
                    mdx &= "CrossJoin|"
                    mdx &= "(|"
                    ' Each Extract is written only when that axis object exists.
                    ' ColDimPropertiesString collects DimensionPropertiesString(True) from every
                    ' axis used, and the combined list is attached to axis 1.
                    If Me.QueryAxisObjects.Count > 1 Then
                        mdx &= "Extract|"
                        mdx &= "(|"
                        mdx &= Me.QueryAxisObjects(1).NoDimensionPropertiesString & "|"
                        ColDimPropertiesString &= Me.QueryAxisObjects(1).DimensionPropertiesString(True)
                        mdx &= ",|"
                        memberList = ""
                        Dim iColMembers As Integer
                        ' Member names are joined with commas and no spaces, so "[A]" and "[B]"
                        ' become "[A],[B]".
                        For iColMembers = 0 To ColMembers.Count - 1 Step 1
                            If memberList <> "" Then
                                memberList &= ","
                            End If
                            memberList &= ColMembers(iColMembers)
                        Next
                        mdx &= memberList & "|"
                        mdx &= ")|"
                    End If
                    If Me.QueryAxisObjects.Count > 0 Then
                        mdx &= ",|"
                        mdx &= "Extract|"
                        mdx &= "(|"
                        mdx &= Me.QueryAxisObjects(0).NoDimensionPropertiesString & "|"
                        ColDimPropertiesString &= Me.QueryAxisObjects(0).DimensionPropertiesString(True)
                        mdx &= ",|"
                        memberList = ""
                        Dim iRowMembers As Integer
                        For iRowMembers = 0 To RowMembers.Count - 1 Step 1
                            If memberList <> "" Then
                                memberList &= ","
                            End If
                            memberList &= RowMembers(iRowMembers)
                        Next
                        mdx &= memberList & "|"
                        mdx &= ")|"
                    End If
                    mdx &= ")|"
                    mdx &= ",|"

                    If Not Me.QueryMeasures(MyUniqueName) Is Nothing Then
                        mdx &= measureCondition
                    End If

                    mdx &= ")|"

                    If ColDimPropertiesString <> "" Then
                        mdx &= "DIMENSION PROPERTIES|"
                        mdx &= ColDimPropertiesString & "|"
                    End If
                    mdx &= "ON AXIS(1)|"
                    mdx &= ",|"
                    If Me.IsNonEmptyDefinedOnColumn Then
                        mdx &= "NON EMPTY|"
                    End If
                    ' Only the tested measure is placed on axis 0, so each returned tuple carries
                    ' a single value column.
                    mdx &= "{|" & MyUniqueName & "|}|ON AXIS(0)|"

                End If
                If mdx <> "" Then
                    ' FROM, WHERE and the cell properties follow the axes in that order.
                    ' WhereClause and CellPropertiesClause are appended exactly as the result
                    ' holds them.
                    mdx &= "FROM|"
                    mdx &= Me.CubeName & "|"
                    If WhereClause <> "" Then
                        mdx &= "WHERE|" & Me.WhereClause
                    End If

                    If CellPropertiesClause <> "" Then
                        mdx &= "|" & Me.CellPropertiesClause
                    End If
                    mdx = CommonRoutines.OptimizeMdxCommand(mdx)
                End If
            Else
                ' In this branch at most one list has members, so at most one of the two blocks
                ' below runs, and mdx is still empty when it starts. With column members only,
                ' this block filters the Extract over axis 1 and puts only the tested measure on
                ' axis 0.
                If ColMembers.Count > 0 Then
                    mdx &= "SELECT|"
                    If Me.IsNonEmptyDefinedOnRow Then
                        mdx &= "NON EMPTY|"
                    End If
                    mdx &= "Filter|"
                    mdx &= "(|"
                    If Me.QueryAxisObjects.Count > 1 Then
                        mdx &= "Extract|"
                        mdx &= "(|"
                        mdx &= Me.QueryAxisObjects(1).NoDimensionPropertiesString & "|"
                        ColDimPropertiesString &= Me.QueryAxisObjects(1).DimensionPropertiesString(True)
                        mdx &= ",|"
                        memberList = ""
                        Dim iColMembers As Integer
                        For iColMembers = 0 To ColMembers.Count - 1 Step 1
                            If memberList <> "" Then
                                memberList &= ","
                            End If
                            memberList &= ColMembers(iColMembers)
                        Next
                        mdx &= memberList & "|"
                        mdx &= ")|"
                    End If

                    mdx &= ",|"
                    If Not Me.QueryMeasures(MyUniqueName) Is Nothing Then
                        mdx &= measureCondition
                    End If
                    mdx &= ")|"

                    If ColDimPropertiesString <> "" Then
                        mdx &= "DIMENSION PROPERTIES|"
                        mdx &= ColDimPropertiesString & "|"
                    End If
                    mdx &= "ON AXIS(1)|"
                    mdx &= ",|"
                    If Me.IsNonEmptyDefinedOnColumn Then
                        mdx &= "NON EMPTY|"
                    End If
                    mdx &= "{|" & MyUniqueName & "|}|ON AXIS(0)|"
                    If mdx <> "" Then
                        mdx &= "FROM|"
                        mdx &= Me.CubeName & "|"
                        If WhereClause <> "" Then
                            mdx &= "WHERE|" & Me.WhereClause
                        End If

                        If CellPropertiesClause <> "" Then
                            mdx &= "|" & Me.CellPropertiesClause
                        End If
                        mdx = CommonRoutines.OptimizeMdxCommand(mdx)
                    End If
                End If
                ' With row members only, this block extracts the axis 0 set by the row members and
                ' filters it, but places it on axis 1. Axis 0 then lists every measure from
                ' allColumnMeasures instead of only the tested one. The NON EMPTY keyword for axis
                ' 0 here follows IsNonEmptyDefinedOnRow.
                If RowMembers.Count > 0 Then
                    mdx &= "SELECT|"
                    If Me.IsNonEmptyDefinedOnRow Then
                        mdx &= "NON EMPTY|"
                    End If
                    mdx &= "Filter|"
                    mdx &= "(|"
                    If Me.QueryAxisObjects.Count > 0 Then
                        mdx &= "Extract|"
                        mdx &= "(|"
                        mdx &= Me.QueryAxisObjects(0).NoDimensionPropertiesString & "|"
                        ColDimPropertiesString &= Me.QueryAxisObjects(0).DimensionPropertiesString(True)
                        mdx &= ",|"
                        memberList = ""
                        Dim iRowMembers As Integer
                        For iRowMembers = 0 To RowMembers.Count - 1 Step 1
                            If memberList <> "" Then
                                memberList &= ","
                            End If
                            memberList &= RowMembers(iRowMembers)
                        Next
                        mdx &= memberList & "|"
                        mdx &= ")|"
                    End If

                    mdx &= ",|"
                    If Not Me.QueryMeasures(MyUniqueName) Is Nothing Then
                        mdx &= measureCondition
                    End If
                    mdx &= ")|"

                    If ColDimPropertiesString <> "" Then
                        mdx &= "DIMENSION PROPERTIES|"
                        mdx &= ColDimPropertiesString & "|"
                    End If
                    mdx &= "ON AXIS(1)|"
                    mdx &= ",|"
                    If Me.IsNonEmptyDefinedOnRow Then
                        mdx &= "NON EMPTY|"
                    End If
                    mdx &= "{|" & allColumnMeasures & "|}|ON AXIS(0)|"
                    If mdx <> "" Then
                        mdx &= "FROM|"
                        mdx &= Me.CubeName & "|"
                        If WhereClause <> "" Then
                            mdx &= "WHERE|" & Me.WhereClause
                        End If

                        If CellPropertiesClause <> "" Then
                            mdx &= "|" & Me.CellPropertiesClause
                        End If

                        mdx = CommonRoutines.OptimizeMdxCommand(mdx)
                    End If
                End If

            End If
        Catch ex As Exception
            ' Any exception during assembly discards the partial text, including one raised from
            ' ExtractDimensions or from the axis objects, so the caller receives "".
            mdx = ""
        End Try
        ' When neither axis has members, or building failed, there is no query to return, and no
        ' WITH clause is added.
        If mdx = "" Then
            Return ""
        End If
        ' This step runs after OptimizeMdxCommand has processed the body, so the WITH text is
        ' never passed through that routine.
        Try
            Dim expressions As CPStrings = New CPStrings()
            Dim expression As String = ""

            ' If the result has no WITH clause there is nothing to prefix, and the query is
            ' returned as built.
            If WithClause = "" Then
                Exit Try
            End If
            ExtractWithMembers()

            If Me.QueryWithMembers.Count <= 0 Then
                Exit Try
            End If
            ' When the tested measure is itself one of the QueryWithMembers entries, expressions
            ' stays empty. The exit below then keeps the original WITH clause unchanged.
            If Not Me.QueryWithMembers(MyUniqueName) Is Nothing Then
                expression &= " " & Me.QueryWithMembers(MyUniqueName).Expression
            Else
                expressions.Add(MyUniqueName)
            End If

            If expressions.Count = 0 Then
                Exit Try
            End If

            Dim i3 As Integer
            ' Loops over the collected names and stops at the first one found in the gathered
            ' expression text. For any other name, it removes that name's calculated member from
            ' QueryWithMembers if one is present, which changes the collection held on the
            ' instance.
            For i3 = 0 To expressions.Count - 1 Step 1
                Dim expressionExists As Boolean = False
                If expression.Contains(expressions(i3)) Then
                    expressionExists = True
                    Exit For
                End If
                If Not expressionExists Then
                    If Not Me.QueryWithMembers(expressions(i3)) Is Nothing Then
                        Me.QueryWithMembers.Remove(Me.QueryWithMembers(expressions(i3)))
                    End If
                End If
            Next i3
            ' Rebuilds the clause from the calculated members left in QueryWithMembers. Each
            ' expression is preceded by a space and followed by "|".
            WithClause = ""
            If Me.QueryWithMembers.Count > 0 Then
                Dim QueryWithMember As QueryWithMember
                For Each QueryWithMember In Me.QueryWithMembers
                    WithClause &= " " & QueryWithMember.Expression & "|"
                Next
            End If


        Catch ex As Exception
            ' On any failure while rebuilding, the result's own WITH clause is used unchanged.
            WithClause = Me.WithClause
        End Try
        If WithClause <> "" Then
            ' "WITH|" is placed before the clause and "|" after it, so the clause is separated
            ' from the SELECT that follows.
            WithClause = "WITH|" & WithClause & "|"
            mdx = WithClause & mdx
        End If

        Return mdx
    End Function

End Class
End Namespace
