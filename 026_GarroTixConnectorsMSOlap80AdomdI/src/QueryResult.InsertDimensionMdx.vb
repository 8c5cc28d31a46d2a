' Builds MDX query text that re-issues the current query with one axis changed.
' GetInsertDimensionMdx puts a caller-supplied set among the hierarchies on the column or row
' axis. GetInsertAddMemberProperties keeps that axis's sets but gives it a DIMENSION PROPERTIES
' list built from the caller's text. Both read state held by the class: WithClause,
' QueryAxisObjects, CubeName, WhereClause and the non-empty flags. Each copies the untouched axis
' from its QueryAxisObjects entry and ends the text with FROM and WHERE. Every token is followed
' by '|', and the finished text is passed through CommonRoutines.OptimizeMdxCommand.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Strings

Partial Public Class QueryResult

    Inherits BaseObject
    Implements IDisposable, IQueryMeasures

#Region " Supporting Routines "

    ''' <summary>
    ''' Works in one of two modes. When CellSet has no filter axis, it returns WhereClause trimmed,
    ''' stripped of enclosing parentheses and wrapped in '|'. When a filter axis exists, it lists
    ''' the unique names of slicer members that are not on MyHierarchy and whose names occur in the
    ''' WhereClause text. With no selected cube, no CellSet or nothing to list, the result is an
    ''' empty string.
    ''' </summary>
    Public Function GetWhereClause(ByRef MyHierarchy As Heirarchy) As String
        Dim my_where_str As String = ""
        Dim my_where_filter As String

        ' Both branches below need the cube and the cell set, so if either is missing the call
        ' ends with an empty string.
        If mvarSelectedCube Is Nothing Then Return my_where_str
        If CellSet Is Nothing Then Return my_where_str

        If CellSet.FilterAxis Is Nothing Then
            my_where_filter = ""
            If WhereClause <> "" Then
                my_where_filter = Trim(WhereClause)
                ' Removes one pair of parentheses per pass, trimming each time, while the text
                ' both starts with '(' and ends with ')'. For example, '((A, B))' becomes '(A,
                ' B)', then 'A, B', and is returned as '|A, B|'. The text '()' reduces to empty,
                ' which ends the loop.
                Do While my_where_filter.StartsWith("(") AndAlso my_where_filter.EndsWith(")")
                    If my_where_filter.Length > 1 Then my_where_filter = my_where_filter.Substring(1, my_where_filter.Length - 2)
                    my_where_filter = my_where_filter.Trim
                Loop
                my_where_filter = "|" & my_where_filter.Trim & "|"
                Return my_where_filter
            Else
                ' With no filter axis and no WHERE text, the result is empty.
                Return my_where_str
            End If
        Else
            ' Each member of each filter position is tested on its own, so a member that appears
            ' on several positions can be listed more than once.
            For Each my_filter_position As Position In CellSet.FilterAxis.Positions
                For Each my_filter_member As Microsoft.AnalysisServices.AdomdClient.Member In my_filter_position.Members
                    ' The level is found from the member's LevelName. If the cube returns Nothing,
                    ' the member counts as being on a different hierarchy and can still be listed.
                    Dim my_level As Server.Level = mvarSelectedCube.LevelFromUniqueName(my_filter_member.LevelName)
                    Dim my_is_same_heirarchy As Boolean = False
                    If Not my_level Is Nothing Then
                        my_is_same_heirarchy = my_level.Heirarchy.UniqueName.Equals(MyHierarchy.UniqueName)
                    End If
                    If Not my_is_same_heirarchy Then
                        ' This is a plain substring search on WhereClause, so a name is kept only
                        ' if it is written out there. It also matches when the name is part of a
                        ' longer unique name that starts with it.
                        If WhereClause.Contains(my_filter_member.UniqueName) Then
                            ' The separator ' ,|' goes before every name except the first, so two
                            ' names give 'N1 ,|N2'.
                            If my_where_str <> "" Then my_where_str &= " ,|"
                            my_where_str &= my_filter_member.UniqueName
                        End If
                    End If
                Next
            Next
        End If
        ' Either way the accumulated list is returned, and it is empty when no member passed both
        ' tests.
        If my_where_str <> "" Then Return my_where_str Else Return ""
    End Function

    ''' <summary>
    ''' Builds a full SELECT that places MySet on the axis chosen by MyIndex, cross-joined with
    ''' the hierarchies already there in the order of MyHeirarchies. It keeps the other axis,
    ''' the WITH definitions, the cube name and the WHERE text. MyHierarchy's unique name marks
    ''' where in that order the set goes.
    ''' Callers that define no WITH members leave myWithMemberExpression out; every caller names MyIndex.
    ''' </summary>
    Public Function GetInsertDimensionMdx(ByRef MyHierarchy As Heirarchy, ByRef MyHeirarchies As CPStrings, ByVal MySet As String, Optional ByVal myWithMemberExpression As String = "", Optional ByVal MyIndex As TableAxisIndexEnum = TableAxisIndexEnum.AxisIndexColumn, Optional ByVal MyCheckNonEmptyOnColumn As Boolean = True, Optional ByVal MyCheckNonEmptyOnRow As Boolean = True) As String
        ' The query is built by string concatenation, and each token is closed with '|' before the
        ' whole text goes to CommonRoutines.OptimizeMdxCommand.
        Dim mdx_sb As String = ""
        Dim mdx_prop_string As String = ""
        Dim where_condition As String = ""
        ' Any exception is passed on to the caller, so no partly built text is returned.
        Try
            ' The WITH part takes one of three forms: the stored WithClause plus the caller's
            ' expression, the stored WithClause alone, or a WITH made only from the caller's
            ' expression. When both are empty, no WITH is written.
            If WithClause <> "" Then
                mdx_sb &= "WITH|" & WithClause & "|"
                If myWithMemberExpression <> "" Then
                    mdx_sb &= myWithMemberExpression & "|"
                    ' GetWithMdx receives the whole WITH text built so far, but only when both the
                    ' stored clause and the caller's expression are present.
                    mdx_sb = GetWithMdx(mdx_sb)
                End If
            Else
                If myWithMemberExpression <> "" Then mdx_sb &= "WITH|" & myWithMemberExpression & "|"
            End If
            mdx_sb &= "SELECT|"
            ' A MyIndex value that is neither Column nor Row matches no case, so the returned text
            ' stops after 'SELECT|'.
            Select Case MyIndex
                Case TableAxisIndexEnum.Column
                    ' NON EMPTY is written only when the caller allows it and the current query
                    ' already has it on the column axis.
                    If MyCheckNonEmptyOnColumn AndAlso IsNonEmptyDefinedOnColumn Then
                        mdx_sb &= "NON EMPTY|"
                    End If
                    ' The column axis is rebuilt only when a column axis object exists. Otherwise
                    ' MySet alone is placed on axis 0.
                    If QueryAxisObjects.Count > 0 Then
                        ' MyHeirarchies holds the hierarchies now on the axis, in order, and its
                        ' count picks the shape of the set expression. With one hierarchy, MySet
                        ' replaces the axis contents.
                        Select Case MyHeirarchies.Count
                            Case 1
                                mdx_sb &= "{|"
                                mdx_sb &= MySet & "|"
                                mdx_sb &= "}|"
                            Case 2
                                mdx_sb &= "CrossJoin|"
                                mdx_sb &= "(|"
                                Dim j As Integer
                                ' j ends at the index of MyHierarchy's unique name. If the name is
                                ' not in the list, the loop runs to the end and j equals
                                ' MyHeirarchies.Count.
                                For j = 0 To MyHeirarchies.Count - 1
                                    If MyHeirarchies.Item(j).Equals(MyHierarchy.UniqueName) Then
                                        Exit For
                                    End If
                                Next
                                ' Index 0 puts MySet first and the other hierarchy second. Any
                                ' other j, including a name that was not found, puts MySet second.
                                ' For [Time, Store] with Time inserted, the result is
                                ' CrossJoin({MySet}, extract of Store).
                                If j = 0 Then
                                    mdx_sb &= "{|"
                                    mdx_sb &= MySet & "|"
                                    mdx_sb &= "}|"
                                    mdx_sb &= ",|"
                                    ' GetExtractString on the column axis object supplies the text
                                    ' for the hierarchy that keeps its place. With two entries,
                                    ' Count - 1 is index 1.
                                    mdx_sb &= QueryAxisObjects.Item(0).GetExtractString(MyHeirarchies.Item(MyHeirarchies.Count - 1))
                                Else
                                    mdx_sb &= QueryAxisObjects.Item(0).GetExtractString(MyHeirarchies.Item(0))
                                    mdx_sb &= ",|"
                                    mdx_sb &= "{|"
                                    mdx_sb &= MySet & "|"
                                    mdx_sb &= "}|"
                                End If
                                mdx_sb &= ")|"
                            Case Is > 2
                                Dim j As Integer
                                For j = 0 To MyHeirarchies.Count - 1
                                    If MyHeirarchies.Item(j).Equals(MyHierarchy.UniqueName) Then
                                        Exit For
                                    End If
                                Next
                                Dim str_heirarchies As String = ""
                                Dim i As Integer
                                Dim l As Integer
                                Select Case True
                                    ' When MySet is inserted first, it is cross-joined once with a
                                    ' single extract covering every remaining hierarchy. Those
                                    ' hierarchies are passed as one comma-joined list, so [A,B,C]
                                    ' with A inserted gives 'B,C'.
                                    Case j = 0
                                        mdx_sb &= "CrossJoin|"
                                        mdx_sb &= "(|"
                                        mdx_sb &= "{|"
                                        mdx_sb &= MySet & "|"
                                        mdx_sb &= "}|"
                                        mdx_sb &= ",|"
                                        For i = 1 To MyHeirarchies.Count - 1
                                            If str_heirarchies <> "" Then str_heirarchies &= ","
                                            str_heirarchies &= MyHeirarchies.Item(i)
                                        Next
                                        mdx_sb &= QueryAxisObjects.Item(0).GetExtractString(str_heirarchies)
                                        mdx_sb &= ")|"
                                    ' When MySet is inserted last, the layout mirrors the first
                                    ' case: one extract of hierarchies 0 to Count-2 comes first,
                                    ' then MySet.
                                    Case j = MyHeirarchies.Count - 1
                                        mdx_sb &= "CrossJoin|"
                                        mdx_sb &= "(|"
                                        For i = 0 To MyHeirarchies.Count - 2
                                            If str_heirarchies <> "" Then str_heirarchies &= ","
                                            str_heirarchies &= MyHeirarchies.Item(i)
                                        Next
                                        mdx_sb &= QueryAxisObjects.Item(0).GetExtractString(str_heirarchies)
                                        mdx_sb &= ",|"
                                        mdx_sb &= "{|"
                                        mdx_sb &= MySet & "|"
                                        mdx_sb &= "}|"
                                        mdx_sb &= ")|"
                                    ' Otherwise a left-nested chain of two-way CrossJoins is
                                    ' built. The innermost pair is hierarchies 0 and 1, with MySet
                                    ' in the second slot when j is 1, and each later hierarchy
                                    ' adds one outer CrossJoin. For [A,B,C,D] with C inserted,
                                    ' this gives CrossJoin(CrossJoin(CrossJoin(A,B),{MySet}),D),
                                    ' where A, B and D are extracts.
                                    Case Else
                                        Dim my_first_two_dims As String = ""
                                        my_first_two_dims &= "CrossJoin|"
                                        my_first_two_dims &= "(|"
                                        my_first_two_dims &= QueryAxisObjects.Item(0).GetExtractString(MyHeirarchies.Item(0))
                                        my_first_two_dims &= ",|"
                                        If j = 1 Then
                                            my_first_two_dims &= "{|"
                                            my_first_two_dims &= MySet & "|"
                                            my_first_two_dims &= "}|"
                                        Else
                                            my_first_two_dims &= QueryAxisObjects.Item(0).GetExtractString(MyHeirarchies.Item(1))
                                        End If
                                        my_first_two_dims &= ")|"
                                        i = MyHeirarchies.Count - 3
                                        If i >= 0 Then
                                            ' Count-2 openers are written up front, one for each
                                            ' hierarchy from index 2 on. The loop below closes one
                                            ' opener per hierarchy, so the parentheses balance.
                                            For l = 2 To MyHeirarchies.Count - 1
                                                mdx_sb &= "CrossJoin|"
                                                mdx_sb &= "(|"
                                            Next
                                            mdx_sb &= my_first_two_dims
                                            For i = 2 To MyHeirarchies.Count - 1
                                                str_heirarchies = MyHeirarchies.Item(i)
                                                mdx_sb &= ",|"
                                                ' From index 2 on, MySet's slot is found by
                                                ' comparing names again rather than by using j.
                                                If str_heirarchies.Equals(MyHierarchy.UniqueName) Then
                                                    mdx_sb &= "{|"
                                                    mdx_sb &= MySet & "|"
                                                    mdx_sb &= "}|"
                                                Else
                                                    mdx_sb &= QueryAxisObjects.Item(0).GetExtractString(str_heirarchies)
                                                End If
                                                mdx_sb &= ")|"
                                            Next
                                        End If
                                End Select
                        End Select
                        ' The axis object's default member, called with True, gives the property
                        ' list. If that list is empty, no DIMENSION PROPERTIES clause is written.
                        mdx_prop_string &= QueryAxisObjects.Item(0)(True)
                        If mdx_prop_string <> "" Then
                            mdx_sb &= "DIMENSION PROPERTIES|"
                            mdx_sb &= mdx_prop_string & "|"
                        End If
                        mdx_sb &= "ON AXIS(0)|"
                    Else
                        ' With no axis objects, the new query has only MySet, in braces, on
                        ' columns.
                        mdx_sb &= "{|"
                        mdx_sb &= MySet & "|"
                        mdx_sb &= "}|"
                        mdx_sb &= "ON AXIS(0)|"
                    End If
                    ' The row axis is kept. The row NON EMPTY flag chooses between copying its
                    ' full AxisClause and copying NoDimensionPropertiesString followed by the row
                    ' axis's own property list.
                    If Me.QueryAxisObjects.Count > 1 Then
                        mdx_sb &= ",|"
                        If MyCheckNonEmptyOnRow Then
                            mdx_sb &= Me.QueryAxisObjects.Item(1).AxisClause & "|"
                        Else
                            mdx_sb &= Me.QueryAxisObjects.Item(1).NoDimensionPropertiesString & "|"
                            ' The variable is cleared because it still holds the column axis's
                            ' properties from the step above.
                            mdx_prop_string = ""
                            mdx_prop_string = Me.QueryAxisObjects.Item(1)(True)
                            If mdx_prop_string <> "" Then
                                mdx_sb &= "DIMENSION PROPERTIES|"
                                mdx_sb &= mdx_prop_string & "|"
                            End If
                        End If
                        mdx_sb &= "ON AXIS(1)|"
                    End If
                    ' The cube name is written as stored, after FROM.
                    mdx_sb &= "FROM|"
                    mdx_sb &= Me.CubeName & "|"
                    If WhereClause <> "" Then
                        where_condition = GetWhereClause(MyHierarchy)
                        where_condition = WhereClause
                        ' Because where_condition now holds WhereClause, the first branch is taken
                        ' whenever WhereClause has text. The filter is then written as 'WHERE|( '
                        ' + WhereClause + ' )'.
                        If WhereClause <> "" AndAlso where_condition <> "" Then
                            mdx_sb &= "WHERE|( " & where_condition & " )"
                        ElseIf WhereClause <> "" Then
                            mdx_sb &= "WHERE| " & WhereClause & " "
                        End If
                    End If
                    ' Only the text built inside an axis case is passed through
                    ' CommonRoutines.OptimizeMdxCommand.
                    mdx_sb = CommonRoutines.OptimizeMdxCommand(mdx_sb)
                ' The row case mirrors the column case: the column axis is copied unchanged and
                ' the row axis is rebuilt around MySet.
                Case TableAxisIndexEnum.Row
                    If Me.QueryAxisObjects.Count > 0 Then
                        ' Here MyCheckNonEmptyOnColumn decides how the untouched column axis is
                        ' copied: either its full AxisClause, or NoDimensionPropertiesString plus
                        ' its own property list.
                        If MyCheckNonEmptyOnColumn Then
                            mdx_sb &= Me.QueryAxisObjects.Item(0).AxisClause & "|"
                        Else
                            mdx_sb &= Me.QueryAxisObjects.Item(0).NoDimensionPropertiesString & "|"
                            mdx_prop_string = ""
                            mdx_prop_string = Me.QueryAxisObjects.Item(0)(True)
                            If mdx_prop_string <> "" Then
                                mdx_sb &= "DIMENSION PROPERTIES|"
                                mdx_sb &= mdx_prop_string & "|"
                            End If
                        End If
                        mdx_sb &= "ON AXIS(0)|"
                    End If
                    ' Rows are rebuilt from the second axis object, using the same count-based
                    ' shapes as the column case. The extracts come from QueryAxisObjects.Item(1).
                    If QueryAxisObjects.Count > 1 Then
                        mdx_sb &= ",|"
                        If MyCheckNonEmptyOnRow AndAlso IsNonEmptyDefinedOnRow Then
                            mdx_sb &= "NON EMPTY|"
                        End If
                        Select Case MyHeirarchies.Count
                            Case 1
                                mdx_sb &= "{|"
                                mdx_sb &= MySet & "|"
                                mdx_sb &= "}|"
                            Case 2
                                mdx_sb &= "CrossJoin|"
                                mdx_sb &= "(|"
                                Dim j As Integer
                                For j = 0 To MyHeirarchies.Count - 1
                                    If MyHeirarchies.Item(j).Equals(MyHierarchy.UniqueName) Then
                                        Exit For
                                    End If
                                Next
                                ' As on columns, index 0 puts MySet first, and any other index,
                                ' including a name that was not found, puts it second.
                                If j = 0 Then
                                    mdx_sb &= "{|"
                                    mdx_sb &= MySet & "|"
                                    mdx_sb &= "}|"
                                    mdx_sb &= ",|"
                                    mdx_sb &= QueryAxisObjects.Item(1).GetExtractString(MyHeirarchies.Item(MyHeirarchies.Count - 1))
                                Else
                                    mdx_sb &= QueryAxisObjects.Item(1).GetExtractString(MyHeirarchies.Item(0))
                                    mdx_sb &= ",|"
                                    mdx_sb &= "{|"
                                    mdx_sb &= MySet & "|"
                                    mdx_sb &= "}|"
                                End If
                                mdx_sb &= ")|"
                            Case Is > 2
                                Dim j As Integer
                                For j = 0 To MyHeirarchies.Count - 1
                                    If MyHeirarchies.Item(j).Equals(MyHierarchy.UniqueName) Then
                                        Exit For
                                    End If
                                Next
                                Dim str_heirarchies As String = ""
                                Dim i As Integer
                                Dim l As Integer
                                Select Case True
                                    ' These are the same first, last and middle layouts as on
                                    ' columns, with every extract taken from the row axis object.
                                    Case j = 0
                                        mdx_sb &= "CrossJoin|"
                                        mdx_sb &= "(|"
                                        mdx_sb &= "{|"
                                        mdx_sb &= MySet & "|"
                                        mdx_sb &= "}|"
                                        mdx_sb &= ",|"
                                        For i = 1 To MyHeirarchies.Count - 1
                                            If str_heirarchies <> "" Then str_heirarchies &= ","
                                            str_heirarchies &= MyHeirarchies.Item(i)
                                        Next
                                        mdx_sb &= QueryAxisObjects.Item(1).GetExtractString(str_heirarchies)
                                        mdx_sb &= ")|"
                                    Case j = MyHeirarchies.Count - 1
                                        mdx_sb &= "CrossJoin|"
                                        mdx_sb &= "(|"
                                        For i = 0 To MyHeirarchies.Count - 2
                                            If str_heirarchies <> "" Then str_heirarchies &= ","
                                            str_heirarchies &= MyHeirarchies.Item(i)
                                        Next
                                        mdx_sb &= QueryAxisObjects.Item(1).GetExtractString(str_heirarchies)
                                        mdx_sb &= ",|"
                                        mdx_sb &= "{|"
                                        mdx_sb &= MySet & "|"
                                        mdx_sb &= "}|"
                                        mdx_sb &= ")|"
                                    Case Else
                                        Dim my_first_two_dims As String = ""
                                        my_first_two_dims &= "CrossJoin|"
                                        my_first_two_dims &= "(|"
                                        my_first_two_dims &= QueryAxisObjects.Item(1).GetExtractString(MyHeirarchies.Item(0))
                                        my_first_two_dims &= ",|"
                                        If j = 1 Then
                                            my_first_two_dims &= "{|"
                                            my_first_two_dims &= MySet & "|"
                                            my_first_two_dims &= "}|"
                                        Else
                                            my_first_two_dims &= QueryAxisObjects.Item(1).GetExtractString(MyHeirarchies.Item(1))
                                        End If
                                        my_first_two_dims &= ")|"
                                        i = MyHeirarchies.Count - 3
                                        If i >= 0 Then
                                            ' One CrossJoin opener is written per hierarchy from
                                            ' index 2 up, matching the closers written in the loop
                                            ' that follows.
                                            For l = 2 To MyHeirarchies.Count - 1
                                                mdx_sb &= "CrossJoin|"
                                                mdx_sb &= "(|"
                                            Next
                                            mdx_sb &= my_first_two_dims
                                            For i = 2 To MyHeirarchies.Count - 1
                                                str_heirarchies = MyHeirarchies.Item(i)
                                                mdx_sb &= ",|"
                                                If str_heirarchies.Equals(MyHierarchy.UniqueName) Then
                                                    mdx_sb &= "{|"
                                                    mdx_sb &= MySet & "|"
                                                    mdx_sb &= "}|"
                                                Else
                                                    mdx_sb &= QueryAxisObjects.Item(1).GetExtractString(str_heirarchies)
                                                End If
                                                mdx_sb &= ")|"
                                            Next
                                        End If
                                End Select
                        End Select
                        mdx_prop_string &= QueryAxisObjects.Item(1)(True)
                        If mdx_prop_string <> "" Then
                            mdx_sb &= "DIMENSION PROPERTIES|"
                            mdx_sb &= mdx_prop_string & "|"
                        End If
                        ' The rebuilt set and its property list go on axis 1, after the comma that
                        ' follows the copied column axis.
                        mdx_sb &= "ON AXIS(1)|"
                    Else
                        ' With at most one axis object, MySet alone goes on rows, after a comma.
                        mdx_sb &= ",|"
                        mdx_sb &= "{|"
                        mdx_sb &= MySet & "|"
                        mdx_sb &= "}|"
                        mdx_sb &= "ON AXIS(1)|"
                    End If
                    mdx_sb &= "FROM|"
                    mdx_sb &= Me.CubeName & "|"
                    ' The WHERE part is written in the same way as in the column case, as the
                    ' parenthesised WhereClause text.
                    If WhereClause <> "" Then
                        where_condition = GetWhereClause(MyHierarchy)
                        where_condition = WhereClause
                        If WhereClause <> "" AndAlso where_condition <> "" Then
                            mdx_sb &= "WHERE|( " & where_condition & " )"
                        ElseIf WhereClause <> "" Then
                            mdx_sb &= "WHERE| " & WhereClause & " "
                        End If
                    End If
                    mdx_sb = CommonRoutines.OptimizeMdxCommand(mdx_sb)
            End Select
        Catch ex As Exception
            Throw
        End Try
        ' The text is returned only after the selected axis case has finished and been optimised.
        ' A MyIndex value outside both cases returns the text unoptimised.
        Return mdx_sb
    End Function

    ''' <summary>
    ''' Rewrites the query so that the chosen axis keeps its sets, taken from
    ''' NoDimensionPropertiesString, but carries a DIMENSION PROPERTIES list made from MySet. The
    ''' other axis and the WITH, FROM and WHERE parts are built as in GetInsertDimensionMdx. Unlike
    ''' that method, callers must pass myWithMemberExpression and MyIndex.
    ''' </summary>
    Public Function GetInsertAddMemberProperties(ByRef MyHierarchy As Heirarchy, ByRef MyHeirarchies As CPStrings, ByVal MySet As String, ByVal myWithMemberExpression As String, ByVal MyIndex As TableAxisIndexEnum, Optional ByVal MyCheckNonEmptyOnColumn As Boolean = True, Optional ByVal MyCheckNonEmptyOnRow As Boolean = True) As String
        Dim mdx_sb As String = ""
        Dim mdx_prop_string As String = ""
        Dim where_condition As String = ""
        Try
            ' The WITH part uses the same three forms as in GetInsertDimensionMdx, with GetWithMdx
            ' applied only when both parts are present.
            If WithClause <> "" Then
                mdx_sb &= "WITH|" & WithClause & "|"
                If myWithMemberExpression <> "" Then
                    mdx_sb &= myWithMemberExpression & "|"
                    mdx_sb = GetWithMdx(mdx_sb)
                End If
            Else
                If myWithMemberExpression <> "" Then mdx_sb &= "WITH|" & myWithMemberExpression & "|"
            End If
            mdx_sb &= "SELECT|"
            Select Case MyIndex
                Case TableAxisIndexEnum.Column
                    ' NON EMPTY comes before the column axis only when both the caller and the
                    ' current query ask for it.
                    If MyCheckNonEmptyOnColumn AndAlso IsNonEmptyDefinedOnColumn Then
                        mdx_sb &= "NON EMPTY|"
                    End If
                    If QueryAxisObjects.Count > 0 Then
                        mdx_sb &= Me.QueryAxisObjects.Item(0).NoDimensionPropertiesString & "|"
                        ' MySet holds property names separated by '||', and each '||' becomes
                        ' '|,|' so the list is comma separated. For example, '[P1]||[P2]' becomes
                        ' '[P1]|,|[P2]'. A start of 1 with a count of -1 replaces every
                        ' occurrence.
                        mdx_prop_string &= Replace(MySet, "||", "|,|", 1, -1)
                        If mdx_prop_string <> "" Then
                            mdx_sb &= "DIMENSION PROPERTIES|"
                            mdx_sb &= mdx_prop_string & "|"
                        End If
                        mdx_sb &= "ON AXIS(0)|"
                    Else
                        ' With no axis objects, MySet is used here as a set in braces, not as a
                        ' property list.
                        mdx_sb &= "{|"
                        mdx_sb &= MySet & "|"
                        mdx_sb &= "}|"
                        mdx_sb &= "ON AXIS(0)|"
                    End If
                    If Me.QueryAxisObjects.Count > 1 Then
                        mdx_sb &= ",|"
                        ' The row axis is copied either whole or as NoDimensionPropertiesString
                        ' followed by its own property list, depending on the row NON EMPTY flag.
                        If MyCheckNonEmptyOnRow Then
                            mdx_sb &= Me.QueryAxisObjects.Item(1).AxisClause & "|"
                        Else
                            mdx_sb &= Me.QueryAxisObjects.Item(1).NoDimensionPropertiesString & "|"
                            mdx_prop_string = ""
                            mdx_prop_string = Me.QueryAxisObjects.Item(1)(True)
                            If mdx_prop_string <> "" Then
                                mdx_sb &= "DIMENSION PROPERTIES|"
                                mdx_sb &= mdx_prop_string & "|"
                            End If
                        End If
                        mdx_sb &= "ON AXIS(1)|"
                    End If
                    mdx_sb &= "FROM|"
                    mdx_sb &= Me.CubeName & "|"
                    ' This branch has only the parenthesised WHERE form. Because where_condition
                    ' takes WhereClause, any non-empty WhereClause produces it.
                    If WhereClause <> "" Then
                        where_condition = GetWhereClause(MyHierarchy)
                        where_condition = WhereClause
                        If WhereClause <> "" AndAlso where_condition <> "" Then
                            mdx_sb &= "WHERE|( " & where_condition & " )"
                        End If
                    End If
                    mdx_sb = CommonRoutines.OptimizeMdxCommand(mdx_sb)
                Case TableAxisIndexEnum.Row
                    If Me.QueryAxisObjects.Count > 0 Then
                        ' The untouched column axis is copied in full, or without its properties
                        ' and then followed by its own list, depending on MyCheckNonEmptyOnColumn.
                        If MyCheckNonEmptyOnColumn Then
                            mdx_sb &= Me.QueryAxisObjects.Item(0).AxisClause & "|"
                        Else
                            mdx_sb &= Me.QueryAxisObjects.Item(0).NoDimensionPropertiesString & "|"
                            mdx_prop_string = ""
                            mdx_prop_string = Me.QueryAxisObjects.Item(0)(True)
                            If mdx_prop_string <> "" Then
                                mdx_sb &= "DIMENSION PROPERTIES|"
                                mdx_sb &= mdx_prop_string & "|"
                            End If
                        End If
                        mdx_sb &= "ON AXIS(0)|"
                    End If
                    If QueryAxisObjects.Count > 1 Then
                        mdx_sb &= ",|"
                        If MyCheckNonEmptyOnRow AndAlso IsNonEmptyDefinedOnRow Then
                            mdx_sb &= "NON EMPTY|"
                        End If
                        ' Rows keep their sets from NoDimensionPropertiesString, and their
                        ' property list comes from MySet with '||' turned into '|,|'.
                        mdx_sb &= Me.QueryAxisObjects.Item(1).NoDimensionPropertiesString & "|"
                        mdx_prop_string &= Replace(MySet, "||", "|,|", 1, -1)
                        If mdx_prop_string <> "" Then
                            mdx_sb &= "DIMENSION PROPERTIES|"
                            mdx_sb &= mdx_prop_string & "|"
                        End If
                        mdx_sb &= "ON AXIS(1)|"
                    Else
                        ' Without a second axis object, MySet goes on rows as a set in braces,
                        ' after a comma.
                        mdx_sb &= ",|"
                        mdx_sb &= "{|"
                        mdx_sb &= MySet & "|"
                        mdx_sb &= "}|"
                        mdx_sb &= "ON AXIS(1)|"
                    End If
                    mdx_sb &= "FROM|"
                    mdx_sb &= Me.CubeName & "|"
                    ' With WhereClause present, the first branch always applies, writing the
                    ' parenthesised filter.
                    If WhereClause <> "" Then
                        where_condition = GetWhereClause(MyHierarchy)
                        where_condition = WhereClause
                        If WhereClause <> "" AndAlso where_condition <> "" Then
                            mdx_sb &= "WHERE|( " & where_condition & " )"
                        ElseIf WhereClause <> "" Then
                            mdx_sb &= "WHERE| " & WhereClause & " "
                        End If
                    End If
                    mdx_sb = CommonRoutines.OptimizeMdxCommand(mdx_sb)
            End Select
        Catch ex As Exception
            Throw
        End Try
        Return mdx_sb
    End Function

#End Region

End Class
