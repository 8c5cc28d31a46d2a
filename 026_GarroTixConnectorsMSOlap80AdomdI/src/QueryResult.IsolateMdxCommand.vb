' Builds MDX text for a cube query held by QueryResult. GetInsertDimensionMdx writes a complete
' SELECT in which a caller-given list of sets becomes one axis and the other axis reuses an
' existing clause, then passes the text through CommonRoutines.OptimizeMdxCommand. The
' GetIsolateMdxCommand overloads and GetIsolateParentMdxCommand collect members into a list of
' member groups and turn that list into MDX with MdxBuilderRoutines.BuildMdx. Parser members come
' from mvarTableRowParser or mvarTableColumnParser. ADOMD members come from the positions of
' mvarRowAxis or mvarColumnAxis, and mvarSelectedCube resolves their hierarchies. Each function
' returns an empty string when it collects no group.
Option Strict Off
Option Explicit On

Partial Public Class QueryResult
	Inherits BaseObject
	Implements IDisposable
	Implements IQueryMeasures



    ''' <summary>
    ''' Builds the statement as tokens that each end with "|", and optimizes only the finished text,
    ''' so any new token must follow the same pattern. MyIndex chooses the axis that receives
    ''' MySets: the column case puts the sets on AXIS(0) and copies AxisClause of the second axis
    ''' object to AXIS(1). The row case copies the first object's AxisClause to AXIS(0) and puts the
    ''' sets on AXIS(1). For any other MyIndex no case matches, and the text returned ends after
    ''' "SELECT|" without optimization.
    ''' </summary>
    Public Function GetInsertDimensionMdx(ByRef MySets As GarroTix.Strings.CPStrings, ByVal MyIndex As TableAxisIndexEnum) As String
        Dim myCounter As Integer
        Dim myRemainingCount As Integer
        Dim myDimensionProperties As String
        Dim myMdx As String = ""
        myDimensionProperties = ""
        Dim myCrossJoinMdx As String

        Try
            ' The WITH clause comes before SELECT and is written only when WithClause is not
            ' empty.
            If WithClause <> "" Then myMdx = myMdx & "WITH|" & WithClause & "|"
            myMdx &= "SELECT|"

            Select Case MyIndex
                Case TableAxisIndexEnum.axColumnIndex
                    ' IsNonEmptyDefinedOnColumn places NON EMPTY directly before the set
                    ' expression of axis 0.
                    If IsNonEmptyDefinedOnColumn Then myMdx &= "NON EMPTY|"

                    ' With zero sets no set expression is written, and the axis text goes straight
                    ' on to DIMENSION PROPERTIES or ON AXIS(0).
                    Select Case MySets.Count
                        Case 1
                            myMdx &= "{|"
                            myMdx = myMdx & MySets(0) & "|"
                            myMdx &= "}|"

                        Case 2
                            myMdx &= "CrossJoin|"
                            myMdx &= "(|"
                            myMdx &= "{|"
                            myMdx = myMdx & MySets(0) & "|"
                            myMdx &= "}|"
                            myMdx &= ",|"
                            myMdx &= "{|"
                            myMdx = myMdx & MySets(1) & "|"
                            myMdx &= "}|"
                            myMdx &= ")|"

                        ' For more than two sets the innermost CrossJoin of the first two sets is
                        ' built apart in myCrossJoinMdx, so it can be placed after the opening
                        ' tokens of the outer CrossJoins. With sets A, B, C the result is
                        ' CrossJoin(CrossJoin({A},{B}),{C}).
                        Case Is > 2
                            myCrossJoinMdx = ""
                            myCrossJoinMdx &= "CrossJoin|"
                            myCrossJoinMdx &= "(|"
                            myCrossJoinMdx &= "{|"
                            myCrossJoinMdx = myCrossJoinMdx & MySets(0) & "|"
                            myCrossJoinMdx &= "}|"
                            myCrossJoinMdx &= ",|"
                            myCrossJoinMdx &= "{|"
                            myCrossJoinMdx = myCrossJoinMdx & MySets(1) & "|"
                            myCrossJoinMdx &= "}|"
                            myCrossJoinMdx &= ")|"

                            myRemainingCount = MySets.Count - 3
                            If myRemainingCount >= 0 Then
                                ' Opens one CrossJoin for each set after the second. The loop
                                ' below closes each of them with one further set, so opening and
                                ' closing parentheses stay equal. With four sets this writes two
                                ' openings, and the result is
                                ' CrossJoin(CrossJoin(CrossJoin({A},{B}),{C}),{D}).
                                For myCounter = 2 To MySets.Count - 1
                                    myMdx &= "CrossJoin|"
                                    myMdx &= "(|"
                                Next

                                myMdx &= myCrossJoinMdx

                                ' Sets are appended in list order, so the last set in MySets ends
                                ' up as the right operand of the outermost CrossJoin.
                                For myCounter = 2 To MySets.Count - 1
                                    myMdx &= ",|"
                                    myMdx &= "{|"
                                    myMdx = myMdx & MySets(myCounter) & "|"
                                    myMdx &= "}|"
                                    myMdx &= ")|"
                                Next
                            End If
                    End Select

                    ' The column case reads the first axis object without checking Count. When
                    ' there are no axis objects the exception goes to the Catch, and an empty
                    ' string is returned.
                    myDimensionProperties &= Me.QueryAxisObjects(0)(True)
                    ' The DIMENSION PROPERTIES clause is written only when the first axis object
                    ' returns non-empty text for the argument True.
                    If myDimensionProperties <> "" Then
                        myMdx &= "DIMENSION PROPERTIES|"
                        myMdx = myMdx & myDimensionProperties & "|"
                    End If
                    myMdx &= "ON AXIS(0)|"

                    ' The second axis is written only when a second axis object exists, and then
                    ' its AxisClause is copied unchanged.
                    If Me.QueryAxisObjects.Count > 1 Then
                        myMdx &= ",|"
                        myMdx = myMdx & Me.QueryAxisObjects(1).AxisClause & "|"
                        myMdx &= "ON AXIS(1)|"
                    End If

                    myMdx &= "FROM|"
                    myMdx = myMdx & CubeName & "|"
                    ' WHERE is the last clause and gets no trailing "|".
                    If WhereClause <> "" Then myMdx = myMdx & "WHERE|" & WhereClause

                    ' Optimization runs only once the whole statement has been assembled.
                    myMdx = CommonRoutines.OptimizeMdxCommand(myMdx)

                ' The row case needs at least two axis objects before it writes any set. With one
                ' axis object or none, MySets is ignored and the statement has no AXIS(1).
                Case TableAxisIndexEnum.axRowIndex
                    If Me.QueryAxisObjects.Count > 0 Then
                        myMdx = myMdx & Me.QueryAxisObjects(0).AxisClause & "|"
                        myMdx &= "ON AXIS(0)|"
                    End If

                    If Me.QueryAxisObjects.Count > 1 Then
                        myMdx &= ",|"
                        ' IsNonEmptyDefinedOnRow applies here, after the comma that separates the
                        ' two axes.
                        If IsNonEmptyDefinedOnRow Then myMdx &= "NON EMPTY|"

                        ' Uses the same CrossJoin nesting as the column case: sets [A, B, C]
                        ' become CrossJoin(CrossJoin({A},{B}),{C}).
                        Select Case MySets.Count
                            Case 1
                                myMdx &= "{|"
                                myMdx = myMdx & MySets(0) & "|"
                                myMdx &= "}|"

                            Case 2
                                myMdx &= "CrossJoin|"
                                myMdx &= "(|"
                                myMdx &= "{|"
                                myMdx = myMdx & MySets(0) & "|"
                                myMdx &= "}|"
                                myMdx &= ",|"
                                myMdx &= "{|"
                                myMdx = myMdx & MySets(1) & "|"
                                myMdx &= "}|"
                                myMdx &= ")|"

                            Case Is > 2
                                myCrossJoinMdx = ""
                                myCrossJoinMdx &= "CrossJoin|"
                                myCrossJoinMdx &= "(|"
                                myCrossJoinMdx &= "{|"
                                myCrossJoinMdx = myCrossJoinMdx & MySets(0) & "|"
                                myCrossJoinMdx &= "}|"
                                myCrossJoinMdx &= ",|"
                                myCrossJoinMdx &= "{|"
                                myCrossJoinMdx = myCrossJoinMdx & MySets(1) & "|"
                                myCrossJoinMdx &= "}|"
                                myCrossJoinMdx &= ")|"

                                myRemainingCount = MySets.Count - 3
                                If myRemainingCount >= 0 Then
                                    For myCounter = 2 To MySets.Count - 1
                                        myMdx &= "CrossJoin|"
                                        myMdx &= "(|"
                                    Next

                                    myMdx &= myCrossJoinMdx

                                    For myCounter = 2 To MySets.Count - 1
                                        myMdx &= ",|"
                                        myMdx &= "{|"
                                        myMdx = myMdx & MySets(myCounter) & "|"
                                        myMdx &= "}|"
                                        myMdx &= ")|"
                                    Next
                                End If
                        End Select

                        ' Dimension properties for the row axis come from the second axis object,
                        ' the one whose clause the sets replace.
                        myDimensionProperties &= Me.QueryAxisObjects(1)(True)
                        If myDimensionProperties <> "" Then
                            myMdx &= "DIMENSION PROPERTIES|"
                            myMdx = myMdx & myDimensionProperties & "|"
                        End If
                        myMdx &= "ON AXIS(1)|"
                    End If

                    myMdx &= "FROM|"
                    myMdx = myMdx & CubeName & "|"
                    If WhereClause <> "" Then myMdx = myMdx & "WHERE|" & WhereClause

                    ' The optimized text replaces myMdx, which the Return below hands back.
                    myMdx = CommonRoutines.OptimizeMdxCommand(myMdx)
            End Select

        Catch ex As Exception
            myMdx = ""
        End Try

        ' After an exception this returns an empty string, never partial text.
        Return myMdx
    End Function

    ''' <summary>
    ''' Splits MyMembers by their TableAxisIndex and places each member in its own single-member
    ''' group. Members whose index is neither row nor column are dropped. Each output is written
    ''' only when its axis got at least one member, so otherwise the caller's value stays as it was.
    ''' With row members r1 and r2 and column member c1, BuildMdx receives [[r1],[r2]] for rows and
    ''' [[c1]] for columns. A Nothing or empty MyMembers returns at once and leaves both outputs
    ''' untouched.
    ''' </summary>
    Public Overridable Sub GetIsolateMdxCommand(ByRef MyMembers As QueryTableParserMembers, Optional ByRef MyColumnAxisMdx As String = "", Optional ByRef MyRowAxisMdx As String = "") Implements IQueryMeasures.GetIsolateMdxCommand
        Dim myRowsQueryTableParserMembersList As New System.Collections.Generic.List(Of QueryTableParserMembers)
        Dim myColumnsQueryTableParserMembersList As New System.Collections.Generic.List(Of QueryTableParserMembers)

        If MyMembers Is Nothing Then Exit Sub
        If MyMembers.Count <= 0 Then Exit Sub

        Dim myQueryTableParsetMembers As QueryTableParserMembers
        Dim myQueryTableParsetMember As QueryTableParserMember

        ' A new group per member keeps every member as a separate list entry for BuildMdx, instead
        ' of pooling all of them in one group.
        For Each myQueryTableParsetMember In MyMembers
            myQueryTableParsetMembers = New QueryTableParserMembers
            myQueryTableParsetMembers.Add(myQueryTableParsetMember)
            Select Case myQueryTableParsetMember.TableAxisIndex
                Case TableAxisIndexEnum.axRowIndex
                    myRowsQueryTableParserMembersList.Add(myQueryTableParsetMembers)

                Case TableAxisIndexEnum.axColumnIndex
                    myColumnsQueryTableParserMembersList.Add(myQueryTableParsetMembers)

            End Select
        Next

        ' Columns are built before rows, but neither result depends on the other.
        If myColumnsQueryTableParserMembersList.Count > 0 Then
            MyColumnAxisMdx = MdxBuilderRoutines.BuildMdx(myColumnsQueryTableParserMembersList)
        End If

        If myRowsQueryTableParserMembersList.Count > 0 Then
            MyRowAxisMdx = MdxBuilderRoutines.BuildMdx(myRowsQueryTableParserMembersList)
        End If

    End Sub

    ''' <summary>
    ''' Does the same as the parser-member overload for ADOMD members. Here GetTableAxisIndex
    ''' decides the axis of each member, since these members carry no axis index of their own.
    ''' Members mapped to neither axis are dropped, and an output is assigned only when its axis has
    ''' members.
    ''' </summary>
    Public Overridable Sub GetIsolateMdxCommand(ByRef MyMembers As QueryAdomdCellMembers, Optional ByRef MyColumnAxisMdx As String = "", Optional ByRef MyRowAxisMdx As String = "") Implements IQueryMeasures.GetIsolateMdxCommand
        Dim myColumnsQueryAdomdCellMembersList As New System.Collections.Generic.List(Of QueryAdomdCellMembers)
        Dim myRowsQueryAdomdCellMembersList As New System.Collections.Generic.List(Of QueryAdomdCellMembers)

        If MyMembers Is Nothing Then Exit Sub
        If MyMembers.Count <= 0 Then Exit Sub

        Dim myAdomdCellMembers As QueryAdomdCellMembers
        Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member

        For Each myMember In MyMembers
            myAdomdCellMembers = New QueryAdomdCellMembers
            myAdomdCellMembers.Add(myMember)
            Select Case Me.GetTableAxisIndex(myMember)
                Case TableAxisIndexEnum.axRowIndex
                    myRowsQueryAdomdCellMembersList.Add(myAdomdCellMembers)

                Case TableAxisIndexEnum.axColumnIndex
                    myColumnsQueryAdomdCellMembersList.Add(myAdomdCellMembers)

            End Select
        Next

        If myColumnsQueryAdomdCellMembersList.Count > 0 Then
            MyColumnAxisMdx = MdxBuilderRoutines.BuildMdx(myColumnsQueryAdomdCellMembersList)
        End If

        If myRowsQueryAdomdCellMembersList.Count > 0 Then
            MyRowAxisMdx = MdxBuilderRoutines.BuildMdx(myRowsQueryAdomdCellMembersList)
        End If

    End Sub

    ''' <summary>
    ''' Goes through every hierarchy of the parser for the cell's axis and builds one group per
    ''' hierarchy. A hierarchy other than the cell's keeps all its members. The cell's own hierarchy
    ''' keeps only the member whose UniqueName equals the cell's. With hierarchies H1 {a1, a2} and
    ''' H2 {b1, b2} and the cell b2, the groups are [a1, a2] and [b2]. A missing or empty parser
    ''' returns "". An axis index that is neither row nor column leaves the list empty and returns
    ''' String.Empty.
    ''' </summary>
    Public Overridable Function GetIsolateMdxCommand(ByRef MyTableCellMember As QueryTableParserMember) As String Implements IQueryMeasures.GetIsolateMdxCommand
        Dim myQueryTableMembersList As New System.Collections.Generic.List(Of QueryTableParserMembers)
        Dim myQueryTableHierarchy As QueryTableParserHeirarchy
        Dim myQueryTableParserMembers As QueryTableParserMembers
        Dim myQueryTableParserMember As QueryTableParserMember

        Select Case MyTableCellMember.TableAxisIndex
            Case TableAxisIndexEnum.axRowIndex
                If mvarTableRowParser Is Nothing Then Return ""
                If mvarTableRowParser.Hierarchies Is Nothing Then Return ""
                If mvarTableRowParser.Hierarchies.Count <= 0 Then Return ""

                For Each myQueryTableHierarchy In mvarTableRowParser.Hierarchies
                    myQueryTableParserMembers = New QueryTableParserMembers

                    If myQueryTableHierarchy.ParserMembers IsNot Nothing AndAlso myQueryTableHierarchy.ParserMembers.Count > 0 Then
                        For Each myQueryTableParserMember In myQueryTableHierarchy.ParserMembers
                            ' The test is on HierarchyUniqueName, so a member of another hierarchy
                            ' is kept even if its own UniqueName matches the cell's.
                            If myQueryTableParserMember.HierarchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) <> True Then
                                myQueryTableParserMembers.Add(myQueryTableParserMember, True)
                            ElseIf myQueryTableParserMember.UniqueName.Equals(MyTableCellMember.UniqueName) AndAlso myQueryTableParserMember.HierarchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) Then
                                myQueryTableParserMembers.Add(myQueryTableParserMember, True)
                            End If
                        Next
                    End If

                    ' A hierarchy that ends with no member adds no group, so BuildMdx never
                    ' receives an empty group.
                    If myQueryTableParserMembers.Count > 0 Then myQueryTableMembersList.Add(myQueryTableParserMembers)
                Next

            Case TableAxisIndexEnum.axColumnIndex
                If mvarTableColumnParser Is Nothing Then Return ""
                If mvarTableColumnParser.Hierarchies Is Nothing Then Return ""
                If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return ""

                ' Applies to columns the same rule as the row branch, using the column parser.
                For Each myQueryTableHierarchy In mvarTableColumnParser.Hierarchies
                    myQueryTableParserMembers = New QueryTableParserMembers

                    If myQueryTableHierarchy.ParserMembers IsNot Nothing AndAlso myQueryTableHierarchy.ParserMembers.Count > 0 Then
                        For Each myQueryTableParserMember In myQueryTableHierarchy.ParserMembers
                            If myQueryTableParserMember.HierarchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) <> True Then
                                myQueryTableParserMembers.Add(myQueryTableParserMember, True)
                            ElseIf myQueryTableParserMember.UniqueName.Equals(MyTableCellMember.UniqueName) AndAlso myQueryTableParserMember.HierarchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) Then
                                myQueryTableParserMembers.Add(myQueryTableParserMember, True)
                            End If
                        Next
                    End If

                    If myQueryTableParserMembers.Count > 0 Then myQueryTableMembersList.Add(myQueryTableParserMembers)
                Next

        End Select


        ' BuildMdx runs only when at least one hierarchy contributed a group.
        If myQueryTableMembersList.Count > 0 Then
            Dim myMdx As String
            myMdx = ""

            myMdx = MdxBuilderRoutines.BuildMdx(myQueryTableMembersList)

            Return myMdx
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Does the same as the parser-member overload, but reads members from the result axes rather
    ''' than from a parser. The axis comes from MyTableAxisIndexEnum, not from the member. For each
    ''' query hierarchy it walks every position and every member of that axis, and it finds a
    ''' member's hierarchy through mvarSelectedCube.GetParentHeirarchyUniqueName. A missing axis or
    ''' hierarchy list leaves the Select early, so the result is String.Empty and no exception is
    ''' thrown.
    ''' </summary>
    Public Overridable Function GetIsolateMdxCommand(ByRef MyTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyTableAxisIndexEnum As TableAxisIndexEnum) As String Implements IQueryMeasures.GetIsolateMdxCommand
        Dim myQueryTableParserMember As QueryAdomdCellMembers
        Dim myListQueryTableParserMember As New System.Collections.Generic.List(Of QueryAdomdCellMembers)

        Dim myQueryTableHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member

        Dim myPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Dim myPositionCollectionEnumerator As Microsoft.AnalysisServices.AdomdClient.PositionCollection.Enumerator

        Dim myMemberCollectionEnumerator As Microsoft.AnalysisServices.AdomdClient.MemberCollection.Enumerator

        Select Case MyTableAxisIndexEnum
            Case TableAxisIndexEnum.axRowIndex
                If mvarRowAxis Is Nothing OrElse CPRowQueryHierarchies Is Nothing OrElse CPRowQueryHierarchies.Count <= 0 Then
                    Exit Select
                End If

                For Each myQueryTableHierarchy In CPRowQueryHierarchies
                    myQueryTableParserMember = New QueryAdomdCellMembers

                    ' The positions are enumerated again for each hierarchy, so the work grows
                    ' with hierarchies times positions times members per position. A member that
                    ' appears at several positions is passed to Add at each of them.
                    myPositionCollectionEnumerator = mvarRowAxis.Positions.GetEnumerator

                    Do While myPositionCollectionEnumerator.MoveNext = True
                        myPosition = myPositionCollectionEnumerator.Current

                        myMemberCollectionEnumerator = myPosition.Members.GetEnumerator

                        Do While myMemberCollectionEnumerator.MoveNext = True
                            myMember = myMemberCollectionEnumerator.Current
                            ' Each pass takes only the members of its own hierarchy.
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(myMember).Equals(myQueryTableHierarchy.UniqueName) <> True Then Continue Do

                            ' The keep rule matches the parser overload: all members from
                            ' hierarchies other than the cell's are kept, and from the cell's
                            ' hierarchy only the member with the cell's UniqueName.
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(myMember).Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyTableCellMember)) <> True Then
                                myQueryTableParserMember.Add(myMember)
                            ElseIf myMember.UniqueName.Equals(MyTableCellMember.UniqueName) AndAlso mvarSelectedCube.GetParentHeirarchyUniqueName(myMember).Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyTableCellMember)) Then
                                myQueryTableParserMember.Add(myMember)
                            End If
                        Loop
                    Loop

                    ' Hierarchies with no matching member add no group.
                    If myQueryTableParserMember.Count > 0 Then myListQueryTableParserMember.Add(myQueryTableParserMember)
                Next

            Case TableAxisIndexEnum.axColumnIndex
                If mvarColumnAxis Is Nothing OrElse CPColumnQueryHierarchies Is Nothing OrElse CPColumnQueryHierarchies.Count <= 0 Then
                    Exit Select
                End If

                For Each myQueryTableHierarchy In CPColumnQueryHierarchies
                    myQueryTableParserMember = New QueryAdomdCellMembers

                    ' The column branch walks mvarColumnAxis positions with the same per-hierarchy
                    ' filter and keep rule.
                    myPositionCollectionEnumerator = mvarColumnAxis.Positions.GetEnumerator

                    Do While myPositionCollectionEnumerator.MoveNext = True
                        myPosition = myPositionCollectionEnumerator.Current

                        myMemberCollectionEnumerator = myPosition.Members.GetEnumerator

                        Do While myMemberCollectionEnumerator.MoveNext = True
                            myMember = myMemberCollectionEnumerator.Current
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(myMember).Equals(myQueryTableHierarchy.UniqueName) <> True Then Continue Do

                            If mvarSelectedCube.GetParentHeirarchyUniqueName(myMember).Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyTableCellMember)) <> True Then
                                myQueryTableParserMember.Add(myMember)
                            ElseIf myMember.UniqueName.Equals(MyTableCellMember.UniqueName) AndAlso mvarSelectedCube.GetParentHeirarchyUniqueName(myMember).Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyTableCellMember)) Then
                                myQueryTableParserMember.Add(myMember)
                            End If
                        Loop
                    Loop

                    If myQueryTableParserMember.Count > 0 Then myListQueryTableParserMember.Add(myQueryTableParserMember)
                Next

        End Select


        ' An empty list, whether from a missing axis or from no matches, gives String.Empty
        ' without calling BuildMdx.
        If myListQueryTableParserMember.Count > 0 Then
            Dim myMdx As String
            myMdx = ""

            myMdx = MdxBuilderRoutines.BuildMdx(myListQueryTableParserMember)

            Return myMdx
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Keeps, in the cell's own hierarchy, the members of the cell's level whose Caption equals the
    ''' cell's, so every same-named member on that level is kept, not only the cell. Every other
    ''' hierarchy keeps all its members except one whose UniqueName equals the cell's. With
    ''' hierarchy H1 {a1, a2} and level L of H2 holding x, y and another x, the cell x gives the
    ''' groups [a1, a2] and [x, x]. A missing parser returns "".
    ''' </summary>
    Public Overridable Function GetIsolateParentMdxCommand(ByRef MyTableCellMember As QueryTableParserMember) As String Implements IQueryMeasures.GetIsolateParentMdxCommand
        Dim myQueryTableMembersList As New System.Collections.Generic.List(Of QueryTableParserMembers)
        Dim myQueryTableHierarchy As QueryTableParserHeirarchy
        Dim myQueryTableParserMembers As QueryTableParserMembers
        Dim myQueryTableParserMember As QueryTableParserMember

        Dim myTableLevel As QueryTableParserLevel

        Select Case MyTableCellMember.TableAxisIndex
            Case TableAxisIndexEnum.axRowIndex
                If mvarTableRowParser Is Nothing Then Return ""
                If mvarTableRowParser.Hierarchies Is Nothing Then Return ""
                If mvarTableRowParser.Hierarchies.Count <= 0 Then Return ""

                For Each myQueryTableHierarchy In mvarTableRowParser.Hierarchies
                    myQueryTableParserMembers = New QueryTableParserMembers

                    If myQueryTableHierarchy.HiearchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) = True Then
                        If myQueryTableHierarchy.TableLevels IsNot Nothing AndAlso myQueryTableHierarchy.TableLevels.Count > 0 Then
                            myTableLevel = Nothing
                            ' The level is looked up by the hierarchy's unique name and the cell's
                            ' level unique name. When the lookup yields Nothing or a level without
                            ' members, the cell's hierarchy adds no group.
                            myTableLevel = myQueryTableHierarchy.TableLevels(myQueryTableHierarchy.HiearchyUniqueName, MyTableCellMember.Level.UniqueName)
                            If myTableLevel IsNot Nothing AndAlso myTableLevel.ParserMembers IsNot Nothing AndAlso myTableLevel.ParserMembers.Count > 0 Then
                                For Each myQueryTableParserMember In myTableLevel.ParserMembers
                                    ' String.Equals compares ordinally and is case-sensitive, so
                                    ' captions that differ only in case do not match.
                                    If myQueryTableParserMember.Caption.Equals(MyTableCellMember.Caption) Then
                                        myQueryTableParserMembers.Add(myQueryTableParserMember, True)
                                    End If
                                Next
                            End If
                        End If
                    Else
                        If myQueryTableHierarchy.ParserMembers IsNot Nothing AndAlso myQueryTableHierarchy.ParserMembers.Count > 0 Then
                            For Each myQueryTableParserMember In myQueryTableHierarchy.ParserMembers
                                ' Members of other hierarchies are removed only by exact
                                ' UniqueName, so normally none of them is dropped.
                                If myQueryTableParserMember.UniqueName.Equals(MyTableCellMember.UniqueName) <> True Then
                                    myQueryTableParserMembers.Add(myQueryTableParserMember, True)
                                End If
                            Next
                        End If
                    End If

                    If myQueryTableParserMembers.Count > 0 Then myQueryTableMembersList.Add(myQueryTableParserMembers)
                Next

            Case TableAxisIndexEnum.axColumnIndex
                If mvarTableColumnParser Is Nothing Then Return ""
                If mvarTableColumnParser.Hierarchies Is Nothing Then Return ""
                If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return ""

                For Each myQueryTableHierarchy In mvarTableColumnParser.Hierarchies
                    myQueryTableParserMembers = New QueryTableParserMembers

                    ' The column branch applies the same level-and-caption rule to the column
                    ' parser.
                    If myQueryTableHierarchy.HiearchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) = True Then
                        If myQueryTableHierarchy.TableLevels IsNot Nothing AndAlso myQueryTableHierarchy.TableLevels.Count > 0 Then
                            Dim myQueryTableLevel As QueryTableParserLevel
                            myQueryTableLevel = Nothing
                            myQueryTableLevel = myQueryTableHierarchy.TableLevels(myQueryTableHierarchy.HiearchyUniqueName, MyTableCellMember.Level.UniqueName)
                            If myQueryTableLevel IsNot Nothing AndAlso myQueryTableLevel.ParserMembers IsNot Nothing AndAlso myQueryTableLevel.ParserMembers.Count > 0 Then
                                For Each myQueryTableParserMember In myQueryTableLevel.ParserMembers
                                    If myQueryTableParserMember.Caption.Equals(MyTableCellMember.Caption) Then
                                        myQueryTableParserMembers.Add(myQueryTableParserMember, True)
                                    End If
                                Next
                            End If
                        End If
                    Else
                        If myQueryTableHierarchy.ParserMembers IsNot Nothing AndAlso myQueryTableHierarchy.ParserMembers.Count > 0 Then
                            For Each myQueryTableParserMember In myQueryTableHierarchy.ParserMembers
                                If myQueryTableParserMember.UniqueName.Equals(MyTableCellMember.UniqueName) <> True Then
                                    myQueryTableParserMembers.Add(myQueryTableParserMember, True)
                                End If
                            Next
                        End If
                    End If

                    If myQueryTableParserMembers.Count > 0 Then myQueryTableMembersList.Add(myQueryTableParserMembers)
                Next

        End Select


        ' The groups are built in parser hierarchy order, and hierarchies that contributed nothing
        ' are skipped.
        If myQueryTableMembersList.Count > 0 Then
            Dim myMdx As String
            myMdx = ""

            myMdx = MdxBuilderRoutines.BuildMdx(myQueryTableMembersList)

            Return myMdx
        Else
            Return String.Empty
        End If

    End Function

End Class
