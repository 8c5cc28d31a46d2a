' Builds MDX query text for this QueryResult from its stored WithClause, WhereClause, CubeName,
' non-empty flags and QueryAxisObjects. GetInsertUnionMDX keeps one existing axis and puts the
' caller's set on the other axis, chosen by MyIndex. GetInsertDimensionMdx builds each axis from a
' list of set expressions and nests them in CrossJoin calls, or copies the existing axis clause
' when its list is empty. Both functions join the query tokens with "|" and pass the finished text
' to CommonRoutines.OptimizeMdxCommand. Each function swallows any exception and returns the text
' built so far.
Imports GarroTix.LogManagement
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ServerAdaptor
Imports GarroTix.GraphAssist.GraphExpression

Partial Public Class QueryResult
    Inherits BaseObject

#Region " GetInsertUnionMdx"

    ''' <summary>
    ''' Redesigned to insert set at lowest level
    ''' while uncollapsing
    ''' </summary>
    Public Function GetInsertUnionMDX(ByRef MyHierarchy As Server.Heirarchy, _
    ByRef MyHeirarchies As CPStrings, _
    ByVal MySet As String, _
    ByVal myWithMemberExpression As String, _
    ByVal MyIndex As TableAxisIndexEnum, _
    Optional ByVal MyCheckNonEmptyOnColumn As Boolean = True, _
    Optional ByVal MyCheckNonEmptyOnRow As Boolean = True) As String

        Dim i As Integer
        Dim QueryString As String = ""

        Dim AxisData As String = ""
        ' Holds the DIMENSION PROPERTIES list read from an axis object's default property with
        ' True. The same variable is reused for the second axis.
        Dim AxisMeasureData As String = ""

        ' Receives the slicer text that is written after WHERE.
        Dim WhereString As String = ""

        ' The Catch is empty, so a failure anywhere returns the partly built string as it stands,
        ' without the OptimizeMdxCommand pass.
        Try

            ' The WITH section puts the stored WithClause first and the caller's member expression
            ' after it. GetWithMdx runs on the combined text only when both are present.
            If WithClause <> "" Then


                QueryString += "WITH|" + WithClause + "|"

                If myWithMemberExpression <> "" Then
                    QueryString += myWithMemberExpression + "|"
                    QueryString = GetWithMdx(QueryString)

                End If

            Else

                ' With no stored WithClause, the caller's member expression forms the WITH section
                ' by itself and is not passed through GetWithMdx.
                If myWithMemberExpression <> "" Then
                    QueryString += "WITH|" + myWithMemberExpression + "|"
                End If

            End If

            ' Everything after SELECT depends on MyIndex. For any value other than the column or
            ' row axis index, the function returns only the WITH and SELECT tokens, unoptimized.
            QueryString += "SELECT|"

            Dim _iRange As Integer = 0


            Select Case MyIndex

                ' Column case: MySet becomes axis 0, and axis 1 is copied from
                ' QueryAxisObjects(1).
                Case TableAxisIndexEnum.ColumnAxisIndex

                    ' NON EMPTY needs both the caller's flag and the query's own column setting.
                    ' It sits ahead of the If, so it covers both the bare set and the braced
                    ' fallback below.
                    If MyCheckNonEmptyOnColumn = True AndAlso IsNonEmptyDefinedOnColumn Then
                        QueryString += "NON EMPTY|"
                    End If

                    ' When an axis 0 object exists, MySet is written exactly as given, with no
                    ' braces. The property list from that object is then appended to it.
                    If QueryAxisObjects.Count > 0 Then


                        Select Case 1

                            Case 1

                                QueryString += MySet + "|"
                            Case 2

                                QueryString += "CrossJoin|"
                                QueryString += "(|"


                                For i = 0 To MyHeirarchies.Count - 1
                                    If (MyHeirarchies.Item(i).Equals(MyHierarchy.UniqueName)) Then
                                        Exit For
                                    End If
                                Next

                                If i = 0 Then

                                    QueryString += "{|"
                                    QueryString += MySet + "|"
                                    QueryString += "}|,"
                                    QueryString += "|"
                                    QueryString += QueryAxisObjects(0).GetExtractString(MyHeirarchies(MyHeirarchies.Count - 1))

                                Else

                                    QueryString += QueryAxisObjects(0).GetExtractString(MyHeirarchies(0))
                                    QueryString += ",|"
                                    QueryString += "{|"
                                    QueryString += MySet + "|"
                                    QueryString += "}|"


                                End If


                                QueryString += ")|"

                            Case Is > 2

                                For i = 0 To MyHeirarchies.Count - 1
                                    If MyHeirarchies.Item(i).Equals(MyHierarchy.UniqueName) Then
                                        Exit For
                                    End If
                                Next
                                AxisData = ""
                                Dim Lfirst As Boolean = True


                                Select Case Lfirst
                                    Case i = 0

                                        QueryString += "CrossJoin|"
                                        QueryString += "(|"
                                        QueryString += "{|"
                                        QueryString += MySet + "|"
                                        QueryString += "}|,"
                                        QueryString += "|"

                                        'Added changes for multi select

                                        For _iRange = 1 To MyHeirarchies.Count - 1

                                            If (AxisData <> "") Then
                                                AxisData += ","
                                            End If
                                            AxisData += MyHeirarchies.Item(_iRange)

                                        Next

                                        QueryString += QueryAxisObjects(0).GetExtractString(AxisData)

                                        QueryString += ")|"

                                    Case i = MyHeirarchies.Count - 1

                                        QueryString += "CrossJoin|"
                                        QueryString += "(|"

                                        For _iRange = 0 To MyHeirarchies.Count - 2

                                            If (AxisData <> "") Then
                                                AxisData += ","
                                            End If
                                            AxisData += MyHeirarchies.Item(_iRange)

                                        Next

                                        QueryString += QueryAxisObjects(0).GetExtractString(AxisData)

                                        QueryString += ",|"
                                        QueryString += "{|"
                                        QueryString += MySet + "|"
                                        QueryString += "}|"


                                        QueryString += ")|"

                                    Case Else
                                        Dim OtherMembers As String = ""


                                        OtherMembers += "CrossJoin|"
                                        OtherMembers += "(|"
                                        OtherMembers += QueryAxisObjects(0).GetExtractString(MyHeirarchies(0))
                                        OtherMembers += ",|"

                                        If i = 1 Then
                                            OtherMembers += "{|"

                                            OtherMembers += MySet + "|"
                                            OtherMembers += "}|"
                                        Else
                                            OtherMembers += QueryAxisObjects(0).GetExtractString(MyHeirarchies(1))
                                        End If

                                        OtherMembers += ")|"

                                        'Added changes for multi select
                                        _iRange = MyHeirarchies.Count - 3

                                        If _iRange >= 0 Then

                                            For _iRange = 2 To MyHeirarchies.Count - 1
                                                QueryString += "CrossJoin|"
                                                QueryString += "(|"
                                            Next
                                            QueryString += OtherMembers

                                            For _iRange = 2 To MyHeirarchies.Count - 1

                                                AxisData = MyHeirarchies.Item(_iRange)
                                                QueryString += ",|"
                                                If AxisData.Equals(MyHierarchy.UniqueName) Then

                                                    QueryString += "{|"
                                                    QueryString += MySet + "|"
                                                    QueryString += "}|"
                                                Else

                                                    QueryString += QueryAxisObjects(0).GetExtractString(AxisData)
                                                End If
                                                QueryString += ")|"

                                            Next

                                        End If


                                End Select

                        End Select

                        ' Keeps the dimension properties that the existing axis 0 object reports,
                        ' so the new column set returns the same member properties. The clause is
                        ' emitted only if the list is non-empty.
                        AxisMeasureData += QueryAxisObjects(0)(True)


                        If (AxisMeasureData <> "") Then
                            QueryString += "DIMENSION PROPERTIES|"
                            QueryString += AxisMeasureData + "|"
                        End If

                        QueryString += "ON AXIS(0)|"

                    Else

                        ' No axis objects exist yet, so MySet is wrapped in braces to form a set.
                        ' No DIMENSION PROPERTIES are written, because there is no axis object to
                        ' read them from.
                        QueryString += "{|"
                        QueryString += MySet + "|"
                        QueryString += "}|"
                        QueryString += "ON AXIS(0)|"

                    End If

                    ' The row axis is copied only when a second axis object exists; otherwise the
                    ' query has axis 0 alone.
                    If QueryAxisObjects.Count > 1 Then

                        QueryString += ",|"

                        ' MyCheckNonEmptyOnRow chooses between the axis's full AxisClause and its
                        ' NoDimensionPropertiesString. With the latter, the property list is
                        ' re-read from the axis object and appended here.
                        If MyCheckNonEmptyOnRow = True Then
                            QueryString += QueryAxisObjects(1).AxisClause + "|"

                        Else
                            QueryString += QueryAxisObjects(1).NoDimensionPropertiesString + "|"

                            ' Cleared first, so the column properties gathered above cannot leak
                            ' into the row axis.
                            AxisMeasureData = ""
                            AxisMeasureData = QueryAxisObjects(1)(True)


                            If (AxisMeasureData <> "") Then
                                QueryString += "DIMENSION PROPERTIES|"
                                QueryString += AxisMeasureData + "|"
                            End If
                        End If


                        QueryString += "ON AXIS(1)|"


                    End If


                    ' CubeName is written as stored, followed by the separator.
                    QueryString += "FROM|"
                    QueryString += CubeName + "|"


                    ' A WHERE section appears only when the query already has a WhereClause. The
                    ' slicer written is that WhereClause, wrapped in parentheses.
                    If (WhereClause <> "") Then

                        WhereString = GetWhereClause(MyHierarchy)

                        WhereString = WhereClause

                        If WhereClause <> "" AndAlso WhereString <> "" Then
                            QueryString += "WHERE|" + "( " + WhereString + " )"
                        End If
                    End If

                    ' Up to this point the tokens are joined with "|". The whole command goes
                    ' through OptimizeMdxCommand only at the end of this branch.
                    QueryString = CommonRoutines.OptimizeMdxCommand(QueryString)

                ' Row case, the mirror of the column case: axis 0 is copied from
                ' QueryAxisObjects(0) and MySet becomes axis 1.
                Case TableAxisIndexEnum.RowAxisIndex

                    If QueryAxisObjects.Count > 0 Then


                        ' Here MyCheckNonEmptyOnColumn does not add NON EMPTY. It chooses between
                        ' the copied axis's AxisClause and its NoDimensionPropertiesString plus
                        ' the re-read property list.
                        If MyCheckNonEmptyOnColumn = True Then
                            QueryString += QueryAxisObjects(0).AxisClause + "|"

                        Else
                            QueryString += QueryAxisObjects(0).NoDimensionPropertiesString + "|"

                            AxisMeasureData = ""
                            AxisMeasureData = QueryAxisObjects(0)(True)

                            If (AxisMeasureData <> "") Then
                                QueryString += "DIMENSION PROPERTIES|"
                                QueryString += AxisMeasureData + "|"
                            End If

                        End If


                        QueryString += "ON AXIS(0)|"


                    End If

                    ' MySet is placed on axis 1 with the row properties only when a second axis
                    ' object exists. NON EMPTY needs both MyCheckNonEmptyOnRow and
                    ' IsNonEmptyDefinedOnRow.
                    If QueryAxisObjects.Count > 1 Then
                        QueryString += ",|"
                        If MyCheckNonEmptyOnRow AndAlso IsNonEmptyDefinedOnRow Then
                            QueryString += "NON EMPTY|"
                        End If

                        Select Case 1


                            Case 1

                                ' MySet is written exactly as given, with no braces, in the same
                                ' way as the column case.
                                QueryString += MySet + "|"



                            Case 2

                                QueryString += "CrossJoin|"
                                QueryString += "(|"


                                For i = 0 To MyHeirarchies.Count - 1
                                    If (MyHeirarchies.Item(i).Equals(MyHierarchy.UniqueName)) Then
                                        Exit For
                                    End If
                                Next

                                If i = 0 Then

                                    QueryString += "{|"
                                    QueryString += MySet + "|"
                                    QueryString += "}|,"
                                    QueryString += "|"
                                    QueryString += QueryAxisObjects(1).GetExtractString(MyHeirarchies(MyHeirarchies.Count - 1))

                                Else

                                    QueryString += QueryAxisObjects(1).GetExtractString(MyHeirarchies(0))
                                    QueryString += ",|"
                                    QueryString += "{|"
                                    QueryString += MySet + "|"
                                    QueryString += "}|"


                                End If


                                QueryString += ")|"


                            Case Is > 2

                                For i = 0 To MyHeirarchies.Count - 1
                                    If MyHeirarchies.Item(i).Equals(MyHierarchy.UniqueName) Then
                                        Exit For
                                    End If
                                Next
                                AxisData = ""
                                Dim Lfirst As Boolean = True


                                Select Case Lfirst
                                    Case i = 0

                                        QueryString += "CrossJoin|"
                                        QueryString += "(|"
                                        QueryString += "{|"
                                        QueryString += MySet + "|"
                                        QueryString += "}|,"
                                        QueryString += "|"
                                        'Development changes for UNCOLLAPSE
                                        For _iRange = 1 To MyHeirarchies.Count - 1

                                            If (AxisData <> "") Then
                                                AxisData += ","
                                            End If
                                            AxisData += MyHeirarchies.Item(_iRange)

                                        Next

                                        QueryString += QueryAxisObjects(1).GetExtractString(AxisData)

                                        QueryString += ")|"

                                    Case i = MyHeirarchies.Count - 1

                                        QueryString += "CrossJoin|"
                                        QueryString += "(|"
                                        'Development changes for UNCOLLAPSE


                                        For _iRange = 0 To MyHeirarchies.Count - 2

                                            If (AxisData <> "") Then
                                                AxisData += ","
                                            End If
                                            AxisData += MyHeirarchies.Item(_iRange)

                                        Next

                                        QueryString += QueryAxisObjects(1).GetExtractString(AxisData)

                                        QueryString += ",|"
                                        QueryString += "{|"
                                        QueryString += MySet + "|"
                                        QueryString += "}|"


                                        QueryString += ")|"

                                    Case Else
                                        Dim OtherMembers As String = ""

                                        OtherMembers += "CrossJoin|"

                                        'change cause the collapse issue on 3rd axis 11-Apr-2013

                                        OtherMembers += "(|"
                                        OtherMembers += QueryAxisObjects(1).GetExtractString(MyHeirarchies(0))
                                        OtherMembers += ",|"

                                        If i = 1 Then
                                            OtherMembers += "{|"

                                            OtherMembers += MySet + "|"
                                            OtherMembers += "}|"
                                        Else
                                            OtherMembers += QueryAxisObjects(1).GetExtractString(MyHeirarchies(1))
                                        End If

                                        OtherMembers += ")|"

                                        'Added changes for multi select
                                        _iRange = MyHeirarchies.Count - 3

                                        If _iRange >= 0 Then

                                            For _iRange = 2 To MyHeirarchies.Count - 1
                                                QueryString += "CrossJoin|"
                                                QueryString += "(|"
                                            Next
                                            QueryString += OtherMembers

                                            For _iRange = 2 To MyHeirarchies.Count - 1

                                                AxisData = MyHeirarchies.Item(_iRange)
                                                QueryString += ",|"

                                                If AxisData.Equals(MyHierarchy.UniqueName) Then

                                                    QueryString += "{|"
                                                    QueryString += MySet + "|"
                                                    QueryString += "}|"
                                                Else
                                                    QueryString += QueryAxisObjects(1).GetExtractString(AxisData)
                                                End If
                                                QueryString += ")|"

                                            Next

                                        End If


                                End Select

                        End Select

                        ' Plain assignment, so any axis 0 list left in AxisMeasureData is replaced
                        ' by axis 1's own properties.
                        AxisMeasureData = QueryAxisObjects(1)(True)


                        If (AxisMeasureData <> "") Then
                            QueryString += "DIMENSION PROPERTIES|"
                            QueryString += AxisMeasureData + "|"
                        End If


                        QueryString += "ON AXIS(1)|"
                    Else
                        ' With no second axis object, MySet is braced and written without NON
                        ' EMPTY or properties. The comma separates it from the axis 0 clause
                        ' written above.
                        QueryString += ",|"


                        QueryString += "{|"
                        QueryString += MySet + "|"
                        QueryString += "}|"


                        QueryString += "ON AXIS(1)|"


                    End If


                    ' The FROM and WHERE sections are built the same way as in the column case,
                    ' with WhereClause in parentheses.
                    QueryString += "FROM|"
                    QueryString += CubeName + "|"


                    If (WhereClause <> "") Then

                        WhereString = GetWhereClause(MyHierarchy)


                        'not to remove slicer[] always
                        WhereString = WhereClause

                        If WhereClause <> "" AndAlso WhereString <> "" Then
                            QueryString += "WHERE|" + "( " + WhereString + " )"
                        ElseIf (WhereClause <> "") Then
                            QueryString += "WHERE|" + " " + WhereClause + " "
                        End If
                    End If

                    ' Optimization again runs only on the completed row-case command.
                    QueryString = CommonRoutines.OptimizeMdxCommand(QueryString)

            End Select


        Catch ex As Exception

        End Try

        ' Returns an empty string only if nothing was appended before a failure.
        Return QueryString
    End Function

    ''' <summary>
    ''' Collapse all hierarchies from all axis
    ''' </summary>
    Public Function GetInsertDimensionMdx(ByRef MyRowSets As CPStrings, ByRef MyColumnSets As CPStrings) As String
        ' Builds a full SELECT from the caller's set lists. A list with items replaces the
        ' matching axis, and an empty list keeps the stored axis clause.
        Dim QueryString As String = ""
        Dim i As Integer
        Dim j As Integer
        Dim AxisMeasureData As String = ""
        ' Holds the innermost CrossJoin of the first two sets. It is built before the outer
        ' wrappers are opened so it can be placed after them.
        Dim OtherMembers As String

        Try

            ' Only the stored WithClause is used here. There is no extra member expression and no
            ' GetWithMdx pass.
            If WithClause <> "" Then
                QueryString += "WITH|" + WithClause + "|"
            End If

            QueryString += "SELECT|"
            ' Here NON EMPTY on columns depends only on the query's own setting; no caller flag
            ' can turn it off.
            If IsNonEmptyDefinedOnColumn Then
                QueryString += "NON EMPTY|"
            End If

            ' A non-empty column list rebuilds axis 0 from its items. An empty list falls through
            ' to copying the stored axis 0 clause.
            If MyColumnSets.Count > 0 Then

                ' One set is braced. Two sets become CrossJoin({s0},{s1}). Three or more are
                ' nested left-deep, so that each CrossJoin takes exactly two arguments.
                Select Case MyColumnSets.Count

                    Case 1
                        QueryString += "{|"
                        QueryString += MyColumnSets.Item(0) + "|"
                        QueryString += "}|"


                    Case 2

                        QueryString += "CrossJoin|"
                        QueryString += "(|"
                        QueryString += "{|"
                        QueryString += MyColumnSets.Item(0) + "|"
                        QueryString += "}|,"
                        QueryString += "|"
                        QueryString += "{|"
                        QueryString += MyColumnSets.Item(1) + "|"
                        QueryString += "}|"

                        QueryString += ")|"


                    ' Worked example with sets A, B, C, D: two "CrossJoin(" openers are written,
                    ' then CrossJoin({A},{B}), then ",{C})" and ",{D})". This gives
                    ' CrossJoin(CrossJoin(CrossJoin({A},{B}),{C}),{D}).
                    Case Is > 2

                        OtherMembers = ""
                        OtherMembers += "CrossJoin|"
                        OtherMembers += "(|"
                        OtherMembers += "{|"
                        OtherMembers += MyColumnSets.Item(0) + "|"
                        OtherMembers += "}|,"
                        OtherMembers += "|"
                        OtherMembers += "{|"
                        OtherMembers += MyColumnSets.Item(1) + "|"
                        OtherMembers += "}|"

                        OtherMembers += ")|"

                        ' With at least three sets, j is the number of extra nesting levels minus
                        ' one. Count 3 gives j = 0 and one wrapper.
                        j = MyColumnSets.Count - 3

                        If j >= 0 Then

                            ' Opens Count - 2 wrappers. Each one is closed by the ")" written per
                            ' remaining set in the loop below, so the parentheses balance.
                            For i = 2 To MyColumnSets.Count - 1
                                QueryString += "CrossJoin|"
                                QueryString += "(|"
                            Next
                            QueryString += OtherMembers


                            ' Appends each set from index 2 onward as the second argument of the
                            ' innermost open CrossJoin, then closes that wrapper.
                            For i = 2 To MyColumnSets.Count - 1
                                QueryString += ",|"
                                QueryString += "{|"
                                QueryString += MyColumnSets.Item(i) + "|"
                                QueryString += "}|"
                                QueryString += ")|"


                            Next

                        End If


                End Select

                ' The existing axis 0 property list is added only when an axis 0 already
                ' exists in QueryAxisObjects.
                If QueryAxisObjects.Count > 0 Then
                    AxisMeasureData += QueryAxisObjects(0)(True)
                End If

                ' The properties clause is omitted when axis 0 reports none or when no axis 0
                ' object exists.
                If AxisMeasureData <> "" Then
                    QueryString += "DIMENSION PROPERTIES|"
                    QueryString += AxisMeasureData + "|"
                End If

                QueryString += "ON AXIS(0)|"

            Else

                ' The stored axis 0 clause is copied verbatim. If there is no axis object, no axis
                ' 0 is written at all.
                If (QueryAxisObjects.Count > 0) Then

                    QueryString += QueryAxisObjects(0).AxisClause + "|"
                    QueryString += "ON AXIS(0)|"

                End If

            End If

            ' A non-empty row list replaces axis 1. An empty list copies the stored axis 1 clause
            ' instead.
            If MyRowSets.Count > 0 Then


                ' Row sets are written only when an axis 1 object already exists, because the row
                ' property list is read from QueryAxisObjects(1). Otherwise the row list adds
                ' nothing.
                If QueryAxisObjects.Count > 1 Then

                    QueryString += ",|"

                    If Me.IsNonEmptyDefinedOnRow Then
                        QueryString += "NON EMPTY|"
                    End If

                    ' The rows combine by the same rule as the columns. For example, A, B, C gives
                    ' CrossJoin(CrossJoin({A},{B}),{C}).
                    Select Case MyRowSets.Count

                        Case 1
                            QueryString += "{|"
                            QueryString += MyRowSets.Item(0) + "|"
                            QueryString += "}|"

                        Case 2

                            QueryString += "CrossJoin|"
                            QueryString += "(|"
                            QueryString += "{|"
                            QueryString += MyRowSets.Item(0) + "|"
                            QueryString += "}|,"
                            QueryString += "|"
                            QueryString += "{|"
                            QueryString += MyRowSets.Item(1) + "|"
                            QueryString += "}|"

                            QueryString += ")|"

                        Case Is > 2

                            OtherMembers = ""
                            OtherMembers += "CrossJoin|"
                            OtherMembers += "(|"
                            OtherMembers += "{|"
                            OtherMembers += MyRowSets.Item(0) + "|"
                            OtherMembers += "}|,"
                            OtherMembers += "|"
                            OtherMembers += "{|"
                            OtherMembers += MyRowSets.Item(1) + "|"
                            OtherMembers += "}|"


                            OtherMembers += ")|"

                            ' For three or more row sets, Count - 2 wrappers are opened before the
                            ' inner pair. Each later set closes one of them.
                            j = MyRowSets.Count - 3

                            If j >= 0 Then

                                For i = 2 To MyRowSets.Count - 1
                                    QueryString += "CrossJoin|"
                                    QueryString += "(|"
                                Next

                                QueryString += OtherMembers


                                For i = 2 To MyRowSets.Count - 1
                                    QueryString += ",|"
                                    QueryString += "{|"
                                    QueryString += MyRowSets.Item(i) + "|"
                                    QueryString += "}|"
                                    QueryString += ")|"

                                Next

                            End If

                    End Select

                    ' Plain assignment replaces the axis 0 property list, so only axis 1's
                    ' properties follow the row set.
                    AxisMeasureData = QueryAxisObjects(1)(True)


                    If AxisMeasureData <> "" Then
                        QueryString += "DIMENSION PROPERTIES|"
                        QueryString += AxisMeasureData + "|"
                    End If
                    QueryString += "ON AXIS(1)|"
                End If

            Else


                ' No row sets were given, so the stored axis 1 clause is copied unchanged when it
                ' exists.
                If QueryAxisObjects.Count > 1 Then
                    QueryString += ",|"
                    QueryString += QueryAxisObjects(1).AxisClause + "|"
                    QueryString += "ON AXIS(1)|"
                End If

            End If


            ' The FROM target is the stored CubeName.
            QueryString += "FROM|"
            QueryString += CubeName + "|"


            ' Unlike GetInsertUnionMDX, the stored WhereClause is appended as-is, without added
            ' parentheses.
            If WhereClause <> "" Then

                QueryString += "WHERE|"
                QueryString += WhereClause

            End If

            ' The whole "|"-joined command is optimized once, after the WHERE section.
            QueryString = CommonRoutines.OptimizeMdxCommand(QueryString)

        Catch ex As Exception
        End Try

        ' After a caught exception this is the unoptimized text built before the failure.
        Return QueryString

    End Function

#End Region


End Class
