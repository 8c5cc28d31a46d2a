' Turns the row or column axis of the parsed result table into MDX filter sets, collects the
' members shown on an axis grouped by hierarchy, and sizes the simple grid from the ADOMD cellset.
' Both filter builders share the same tail: they gather one member collection per hierarchy into
' an ArrayList, nest these as CrossJoin calls over "|"-separated fragments, and pass the text
' through CommonRoutines.OptimizeMdxCommand. The filter and member methods read mvarTableRowParser
' and mvarTableColumnParser, and GetDimensionMembers also reads mvarRowAxis and mvarColumnAxis.
' PrepareSimpleGridInfo assigns those two axis fields from mvarCellSet, so in the cellset display
' modes it must run before GetDimensionMembers.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class QueryResult
    Inherits BaseObject


#Region " Members "


#End Region


#Region " Get Filter Mdx Command "

    ''' <summary>
    ''' Builds a set holding every axis member except the given one. In the given member's own
    ''' hierarchy only its level is searched and matches are dropped by Caption; in other
    ''' hierarchies members are dropped by UniqueName. Returns an empty string when the parser for
    ''' the axis, its hierarchies or every collected list is missing or empty.
    ''' </summary>
    Public Overridable Function GetFilterParentMdxCommand(ByRef MyParserMember As QueryTableParserMember) As String
        Dim allMembers As New System.Collections.ArrayList

        ' Any axis index other than Row or Col leaves allMembers empty, so the method falls
        ' through to String.Empty.
        Select Case MyParserMember.TableAxisIndex

            Case TableAxisIndexEnum.Row

                ' These guards return before any list is built, so a missing row parser gives the
                ' same empty result as a parser with no hierarchies.
                If mvarTableRowParser Is Nothing Then Return ""
                If mvarTableRowParser.Hierarchies Is Nothing Then Return ""
                If mvarTableRowParser.Hierarchies.Count <= 0 Then Return ""
                ' Hierarchies are visited in parser order, and that order fixes the nesting order
                ' of the CrossJoin written below.
                For Each Heirarchy As QueryTableParserHeirarchy In mvarTableRowParser.Hierarchies
                    Dim membersList As New QueryTableParserMembers
                    ' Only the member's own hierarchy is narrowed to a single level. This lets the
                    ' result list the member's siblings at that level instead of every member in
                    ' the hierarchy.
                    If Heirarchy.HiearchyUniqueName.Equals(MyParserMember.HierarchyUniqueName) Then
                        If Not Heirarchy.TableLevels Is Nothing AndAlso Heirarchy.TableLevels.Count > 0 Then
                            Dim tableLevel As QueryTableParserLevel = Nothing

                            ' TableLevels is looked up by the pair of hierarchy unique name and
                            ' level unique name, and it may return Nothing, which is checked next.
                            tableLevel = Heirarchy.TableLevels(Heirarchy.HiearchyUniqueName, MyParserMember.Level.UniqueName)

                            If Not tableLevel Is Nothing AndAlso Not tableLevel.ParserMembers Is Nothing AndAlso tableLevel.ParserMembers.Count > 0 Then
                                For Each member As QueryTableParserMember In tableLevel.ParserMembers
                                    ' Here siblings are compared by Caption, not UniqueName, so
                                    ' any member on this level that has the same caption as the
                                    ' given member is also left out.
                                    If Not member.Caption.Equals(MyParserMember.Caption) Then
                                        membersList.Add(member, True)
                                    End If
                                Next
                            End If
                        End If
                    Else
                        ' Every hierarchy other than the member's own contributes all of its
                        ' members except the one with the same UniqueName.
                        If Not Heirarchy.ParserMembers Is Nothing AndAlso Heirarchy.ParserMembers.Count > 0 Then
                            For Each member As QueryTableParserMember In Heirarchy.ParserMembers
                                If Not member.UniqueName.Equals(MyParserMember.UniqueName) Then
                                    membersList.Add(member, True)
                                End If
                            Next
                        End If
                    End If

                    ' Empty lists are never added, so each entry in allMembers holds at least one
                    ' member and the count below equals the number of contributing hierarchies.
                    If membersList.Count > 0 Then allMembers.Add(membersList)
                Next

            ' The column branch mirrors the row branch, reading mvarTableColumnParser in place of
            ' mvarTableRowParser.
            Case TableAxisIndexEnum.Col
                If mvarTableColumnParser Is Nothing Then Return ""
                If mvarTableColumnParser.Hierarchies Is Nothing Then Return ""
                If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return ""
                For Each Heirarchy As QueryTableParserHeirarchy In mvarTableColumnParser.Hierarchies
                    Dim membersList As New QueryTableParserMembers
                    If Heirarchy.HiearchyUniqueName.Equals(MyParserMember.HierarchyUniqueName) Then
                        If Not Heirarchy.TableLevels Is Nothing AndAlso Heirarchy.TableLevels.Count > 0 Then
                            Dim tableLevel As QueryTableParserLevel = Nothing

                            tableLevel = Heirarchy.TableLevels(Heirarchy.HiearchyUniqueName, MyParserMember.Level.UniqueName)

                            If Not tableLevel Is Nothing AndAlso Not tableLevel.ParserMembers Is Nothing AndAlso tableLevel.ParserMembers.Count > 0 Then
                                For Each member As QueryTableParserMember In tableLevel.ParserMembers
                                    If Not member.Caption.Equals(MyParserMember.Caption) Then
                                        membersList.Add(member, True)
                                    End If
                                Next
                            End If
                        End If
                    Else
                        If Not Heirarchy.ParserMembers Is Nothing AndAlso Heirarchy.ParserMembers.Count > 0 Then
                            For Each member As QueryTableParserMember In Heirarchy.ParserMembers
                                If Not member.UniqueName.Equals(MyParserMember.UniqueName) Then
                                    membersList.Add(member, True)
                                End If
                            Next
                        End If
                    End If

                    If membersList.Count > 0 Then allMembers.Add(membersList)
                Next


        End Select

        ' The shape of the expression depends only on how many hierarchies contributed. One list
        ' gives a plain braced set, two give one CrossJoin, and more give CrossJoins nested to the
        ' left.
        If allMembers.Count > 0 Then
            Dim mdxCommand As String = ""
            Select Case allMembers.Count
                Case 1

                    ' With one list, for example members A1 and A2, the text is "{|" + the list's
                    ' GetHeirarchyCommand(False) output + "|}|".
                    mdxCommand &= "{|"

                    If CType(allMembers(0), QueryTableParserMembers).Count > 0 Then
                        mdxCommand &= CType(allMembers(0), QueryTableParserMembers).GetHeirarchyCommand(False)
                        mdxCommand &= "|"
                    End If

                    mdxCommand &= "}|"

                Case 2

                    ' With two lists A and B the text reads "CrossJoin|(|{|A|}|,|{|B|}|)|", which
                    ' is CrossJoin({A},{B}) once the markers are set aside.
                    mdxCommand &= "CrossJoin|"
                    mdxCommand &= "(|"
                    mdxCommand &= "{|"
                    If CType(allMembers(0), QueryTableParserMembers).Count > 0 Then
                        mdxCommand &= CType(allMembers(0), QueryTableParserMembers).GetHeirarchyCommand(False)
                        mdxCommand &= "|"
                    End If
                    mdxCommand &= "}|"
                    mdxCommand &= ",|"
                    mdxCommand &= "{|"
                    If CType(allMembers(1), QueryTableParserMembers).Count > 0 Then
                        mdxCommand &= CType(allMembers(1), QueryTableParserMembers).GetHeirarchyCommand(False)
                        mdxCommand &= "|"
                    End If
                    mdxCommand &= "}|"
                    mdxCommand &= ")|"

                ' tempString holds the innermost CrossJoin of the first two lists, and every
                ' further list wraps it in one more CrossJoin.
                Case Is > 2

                    Dim tempString As String = ""

                    tempString &= "CrossJoin|"
                    tempString &= "(|"
                    tempString &= "{|"
                    If CType(allMembers(0), QueryTableParserMembers).Count > 0 Then
                        tempString &= CType(allMembers(0), QueryTableParserMembers).GetHeirarchyCommand(False)
                        tempString &= "|"
                    End If
                    tempString &= "}|"
                    tempString &= ",|"
                    tempString &= "{|"
                    If CType(allMembers(1), QueryTableParserMembers).Count > 0 Then
                        tempString &= CType(allMembers(1), QueryTableParserMembers).GetHeirarchyCommand(False)
                        tempString &= "|"
                    End If
                    tempString &= "}|"
                    tempString &= ")|"

                    Dim extraSetCount As Integer = allMembers.Count - 3
                    If extraSetCount >= 0 Then
                        ' One opening "CrossJoin|(|" is written for each list from index 2 onward,
                        ' so the prefix already holds the openers that the closing loop needs.
                        For i As Integer = 2 To allMembers.Count - 1
                            mdxCommand &= "CrossJoin|"
                            mdxCommand &= "(|"
                        Next
                        ' For 3 lists A, B and C the text so far is "CrossJoin|(|" followed by the
                        ' inner "CrossJoin|(|{|A|}|,|{|B|}|)|".
                        mdxCommand &= tempString

                        ' Each pass closes one opener written above. With A, B and C the final
                        ' text is CrossJoin(CrossJoin({A},{B}),{C}) in marker form, and with a
                        ' fourth list D a further level wraps the whole expression around {D}.
                        For i As Integer = 2 To allMembers.Count - 1
                            mdxCommand &= ",|"
                            mdxCommand &= "{|"
                            If CType(allMembers(i), QueryTableParserMembers).Count > 0 Then
                                mdxCommand &= CType(allMembers(i), QueryTableParserMembers).GetHeirarchyCommand(False)
                                mdxCommand &= "|"
                            End If
                            mdxCommand &= "}|"
                            mdxCommand &= ")|"
                        Next
                    End If

            End Select

            ' The raw "|"-separated text goes through CommonRoutines.OptimizeMdxCommand, and the
            ' method returns that output instead of the raw text.
            mdxCommand = CommonRoutines.OptimizeMdxCommand(mdxCommand)

            Return mdxCommand
        Else
            ' This branch is reached when no hierarchy contributed a member, for example when the
            ' axis holds only the given member.
            Return String.Empty
        End If
    End Function


    ''' <summary>
    ''' Same construction as GetFilterParentMdxCommand, except that no level is singled out: every
    ''' hierarchy on the axis, including the member's own, contributes all of its members except the
    ''' one with the given UniqueName.
    ''' </summary>
    Public Overridable Function GetFilterMdxCommand(ByRef MyParserMember As QueryTableParserMember) As String

        Dim allMembers As New System.Collections.ArrayList

        Select Case MyParserMember.TableAxisIndex

            Case TableAxisIndexEnum.Row

                If mvarTableRowParser Is Nothing Then Return ""
                If mvarTableRowParser.Hierarchies Is Nothing Then Return ""
                If mvarTableRowParser.Hierarchies.Count <= 0 Then Return ""
                ' Because the member's own hierarchy is not narrowed to a level here, the
                ' resulting set can include members from every level of that hierarchy.
                For Each Heirarchy As QueryTableParserHeirarchy In mvarTableRowParser.Hierarchies
                    Dim membersList As New QueryTableParserMembers
                    If Not Heirarchy.ParserMembers Is Nothing AndAlso Heirarchy.ParserMembers.Count > 0 Then
                        For Each member As QueryTableParserMember In Heirarchy.ParserMembers
                            ' Only an exact UniqueName match is excluded, so members that share
                            ' the given member's caption are kept.
                            If Not member.UniqueName.Equals(MyParserMember.UniqueName) Then
                                membersList.Add(member, True)
                            End If
                        Next
                    End If
                    If membersList.Count > 0 Then allMembers.Add(membersList)
                Next

            Case TableAxisIndexEnum.Col

                If mvarTableColumnParser Is Nothing Then Return ""
                If mvarTableColumnParser.Hierarchies Is Nothing Then Return ""
                If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return ""
                For Each Heirarchy As QueryTableParserHeirarchy In mvarTableColumnParser.Hierarchies
                    Dim membersList As New QueryTableParserMembers
                    If Not Heirarchy.ParserMembers Is Nothing AndAlso Heirarchy.ParserMembers.Count > 0 Then
                        For Each member As QueryTableParserMember In Heirarchy.ParserMembers
                            If Not member.UniqueName.Equals(MyParserMember.UniqueName) Then
                                membersList.Add(member, True)
                            End If
                        Next
                    End If
                    If membersList.Count > 0 Then allMembers.Add(membersList)
                Next

        End Select

        ' The set is assembled by the same one, two or more-than-two rule as the parent variant,
        ' so a change to the nesting should be made in both methods.
        If allMembers.Count > 0 Then
            Dim mdxCommand As String = ""
            Select Case allMembers.Count
                Case 1

                    mdxCommand &= "{|"

                    If CType(allMembers(0), QueryTableParserMembers).Count > 0 Then
                        mdxCommand &= CType(allMembers(0), QueryTableParserMembers).GetHeirarchyCommand(False)
                        mdxCommand &= "|"
                    End If

                    mdxCommand &= "}|"

                Case 2

                    mdxCommand &= "CrossJoin|"
                    mdxCommand &= "(|"
                    mdxCommand &= "{|"
                    If CType(allMembers(0), QueryTableParserMembers).Count > 0 Then
                        mdxCommand &= CType(allMembers(0), QueryTableParserMembers).GetHeirarchyCommand(False)
                        mdxCommand &= "|"
                    End If
                    mdxCommand &= "}|"
                    mdxCommand &= ",|"
                    mdxCommand &= "{|"
                    If CType(allMembers(1), QueryTableParserMembers).Count > 0 Then
                        mdxCommand &= CType(allMembers(1), QueryTableParserMembers).GetHeirarchyCommand(False)
                        mdxCommand &= "|"
                    End If
                    mdxCommand &= "}|"
                    mdxCommand &= ")|"

                ' For N lists the result opens with N-2 CrossJoin prefixes and then closes them
                ' one by one as lists 2 to N-1 are appended.
                Case Is > 2

                    Dim tempString As String = ""

                    tempString &= "CrossJoin|"
                    tempString &= "(|"
                    tempString &= "{|"
                    If CType(allMembers(0), QueryTableParserMembers).Count > 0 Then
                        tempString &= CType(allMembers(0), QueryTableParserMembers).GetHeirarchyCommand(False)
                        tempString &= "|"
                    End If
                    tempString &= "}|"
                    tempString &= ",|"
                    tempString &= "{|"
                    If CType(allMembers(1), QueryTableParserMembers).Count > 0 Then
                        tempString &= CType(allMembers(1), QueryTableParserMembers).GetHeirarchyCommand(False)
                        tempString &= "|"
                    End If
                    tempString &= "}|"
                    tempString &= ")|"

                    Dim extraSetCount As Integer = allMembers.Count - 3
                    If extraSetCount >= 0 Then
                        For i As Integer = 2 To allMembers.Count - 1
                            mdxCommand &= "CrossJoin|"
                            mdxCommand &= "(|"
                        Next
                        mdxCommand &= tempString

                        For i As Integer = 2 To allMembers.Count - 1
                            mdxCommand &= ",|"
                            mdxCommand &= "{|"
                            If CType(allMembers(i), QueryTableParserMembers).Count > 0 Then
                                mdxCommand &= CType(allMembers(i), QueryTableParserMembers).GetHeirarchyCommand(False)
                                mdxCommand &= "|"
                            End If
                            mdxCommand &= "}|"
                            mdxCommand &= ")|"
                        Next
                    End If

            End Select

            ' The optimised text is returned; when allMembers is empty the caller gets
            ' String.Empty instead.
            mdxCommand = CommonRoutines.OptimizeMdxCommand(mdxCommand)

            Return mdxCommand
        Else
            Return String.Empty
        End If
    End Function

#End Region


#Region " Dimension Members "

    ''' <summary>
    ''' Returns an ArrayList with one member collection per hierarchy on the chosen axis.
    ''' Hierarchies that end up with no members are left out, so the list indexes do not line up
    ''' with the hierarchy positions.
    ''' </summary>
    Public Overridable Function GetDimensionMembers(ByVal MyTableAxisIndex As TableAxisIndexEnum, ByVal MyIncludeMeasure As Boolean) As System.Collections.ArrayList

        Dim dimensionMembers As New System.Collections.ArrayList

        ' The display mode picks the source. FullCellSet and MiniGraph read the live ADOMD axes,
        ' TableFlat reads the parsed table, and any other mode returns an empty list.
        Select Case mvarDisplayMode
            Case DisplayModeEnum.FullCellSet, DisplayModeEnum.MiniGraph
                ' Get Simple Axis
                Select Case MyTableAxisIndex
                    Case TableAxisIndexEnum.Row
                        ' This needs mvarRowAxis and CPRowQueryHierarchies to be set. If either is
                        ' missing the row case adds nothing and the list comes back empty.
                        If Not mvarRowAxis Is Nothing AndAlso Not Me.CPRowQueryHierarchies Is Nothing AndAlso Me.CPRowQueryHierarchies.Count > 0 Then
                            For Each Heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPRowQueryHierarchies
                                Dim pathMembers As New QueryAdomdCellMembers
                                For Each position As Position In mvarRowAxis.Positions
                                    For Each member As Microsoft.AnalysisServices.AdomdClient.Member In position.Members
                                        ' A member is assigned to a hierarchy by asking
                                        ' mvarSelectedCube for its parent hierarchy's unique name,
                                        ' not by its position in the tuple.
                                        If mvarSelectedCube.GetParentHeirarchyUniqueName(member).Equals(Heirarchy.UniqueName) Then
                                            If MyIncludeMeasure Then
                                                pathMembers.Add(member)
                                            Else
                                                ' Measures are recognised by a case-insensitive
                                                ' comparison of LevelName with
                                                ' "[Measures].[MeasuresLevel]". A measure with any
                                                ' other level name is kept even when
                                                ' MyIncludeMeasure is False.
                                                If Not member.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                                    pathMembers.Add(member)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                                ' Add is called once for every position whose tuple holds the
                                ' member, so a member that appears on many rows is offered to the
                                ' collection that many times.
                                If pathMembers.Count > 0 Then dimensionMembers.Add(pathMembers)
                            Next
                        End If

                    Case TableAxisIndexEnum.Col
                        If Not mvarColumnAxis Is Nothing AndAlso Not Me.CPColumnQueryHierarchies Is Nothing AndAlso Me.CPColumnQueryHierarchies.Count > 0 Then
                            For Each Heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPColumnQueryHierarchies
                                Dim pathMembers As New QueryAdomdCellMembers
                                For Each position As Position In mvarColumnAxis.Positions
                                    For Each member As Microsoft.AnalysisServices.AdomdClient.Member In position.Members
                                        If mvarSelectedCube.GetParentHeirarchyUniqueName(member).Equals(Heirarchy.UniqueName) Then
                                            If MyIncludeMeasure Then
                                                pathMembers.Add(member)
                                            Else
                                                If Not member.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                                    pathMembers.Add(member)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                                If pathMembers.Count > 0 Then dimensionMembers.Add(pathMembers)
                            Next
                        End If
                End Select

            ' In TableFlat mode the members come from the parsed table hierarchies instead of the
            ' cellset axes. The same measure-level test applies.
            Case DisplayModeEnum.TableFlat

                ' Get Actual Parser Axis
                Select Case MyTableAxisIndex
                    Case TableAxisIndexEnum.Row
                        ' A missing or empty parser returns the empty list right away, which is
                        ' the same result as an axis with no members.
                        If mvarTableRowParser Is Nothing Then Return dimensionMembers
                        If mvarTableRowParser.Hierarchies Is Nothing Then Return dimensionMembers
                        If mvarTableRowParser.Hierarchies.Count <= 0 Then Return dimensionMembers
                        For Each Heirarchy As QueryTableParserHeirarchy In mvarTableRowParser.Hierarchies
                            Dim membersList As New QueryTableParserMembers
                            If Not Heirarchy.ParserMembers Is Nothing AndAlso Heirarchy.ParserMembers.Count > 0 Then
                                For Each member As QueryTableParserMember In Heirarchy.ParserMembers
                                    If MyIncludeMeasure Then
                                        membersList.Add(member, True)
                                    Else
                                        If Not member.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                            membersList.Add(member, True)
                                        End If
                                    End If
                                Next
                            End If
                            ' As in the cellset branch, only hierarchies that kept at least one
                            ' member get an entry.
                            If membersList.Count > 0 Then dimensionMembers.Add(membersList)
                        Next

                    Case TableAxisIndexEnum.Col
                        If mvarTableColumnParser Is Nothing Then Return dimensionMembers
                        If mvarTableColumnParser.Hierarchies Is Nothing Then Return dimensionMembers
                        If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return dimensionMembers
                        For Each Heirarchy As QueryTableParserHeirarchy In mvarTableColumnParser.Hierarchies
                            Dim membersList As New QueryTableParserMembers
                            If Not Heirarchy.ParserMembers Is Nothing AndAlso Heirarchy.ParserMembers.Count > 0 Then
                                For Each member As QueryTableParserMember In Heirarchy.ParserMembers
                                    If MyIncludeMeasure Then
                                        membersList.Add(member, True)
                                    Else
                                        If Not member.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                            membersList.Add(member)
                                        End If
                                    End If
                                Next
                            End If
                            If membersList.Count > 0 Then dimensionMembers.Add(membersList)
                        Next

                End Select

        End Select

        ' An unmatched display mode or axis index reaches this point with the list still empty.
        Return dimensionMembers
    End Function

#End Region


#Region " Prepare Info "

    ''' <summary>
    ''' Checks the cellset and derives the grid's axis fields, data column and row counts, and fixed
    ''' header sizes. Failures are not thrown: each one is stored in mvarLastError and reported
    ''' through OnPropertyChanged(LastError), and the routine stops.
    ''' </summary>
    Protected Overridable Sub PrepareSimpleGridInfo()
        Try
            ' When IsItExcelTestQR is set, all preparation is handed to
            ' PrepareSimpleGridInfo_Excel and none of the checks below run.
            If IsItExcelTestQR Then
                Call PrepareSimpleGridInfo_Excel()
                Exit Sub
            End If
            ' Errors are reset before any check, so after a successful run mvarLastError does not
            ' keep a failure from an earlier call.
            Call ResetErrors()
            If mvarCellSet Is Nothing Then
                mvarLastError = New ApplicationError(ErrorInfo.ErrorTypeEnum.Runtime_Error, ErrorInfo.ErrorSeverityEnum.MajorIssue, 1, "Cellset Object is not defined", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine _
                   & "Function: PrepareCompleteGridInfo()")
                Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
                Exit Sub
            End If
            ' Only cellsets with up to two axes map onto the grid: axis 0 gives the columns and
            ' axis 1 gives the rows.
            If mvarCellSet.Axes.Count > 2 Then
                mvarLastError = New ApplicationError(ErrorInfo.ErrorTypeEnum.Runtime_Error, ErrorInfo.ErrorSeverityEnum.MajorIssue, 65535, "Cellsets with more than two axes are not supported.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine _
                   & "Function: PrepareCompleteGridInfo()")
                Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
                Exit Sub
            End If
            ' A present but Nothing first axis is rejected before any axis field is assigned.
            If mvarCellSet.Axes.Count > 0 AndAlso mvarCellSet.Axes(0) Is Nothing Then
                mvarLastError = New ApplicationError(ErrorInfo.ErrorTypeEnum.Runtime_Error, ErrorInfo.ErrorSeverityEnum.MajorIssue, 1, "Cellset Axes(0) is not defined.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine _
                   & "Function: PrepareCompleteGridInfo()")
                Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
                Exit Sub
            End If

            ' Each axis field is assigned only when the cellset has that axis, so on a cellset
            ' without it the field keeps whatever value it held before.
            If mvarCellSet.Axes.Count > 0 Then mvarColumnAxis = mvarCellSet.Axes(0)
            If mvarCellSet.Axes.Count > 1 Then mvarRowAxis = mvarCellSet.Axes(1)
            If Not mvarCellSet.FilterAxis Is Nothing Then mvarFilterAxis = mvarCellSet.FilterAxis

            ' Get No of Columns ------------------------------------------------
            If mvarColumnAxis Is Nothing Then
                ' With no column axis the grid has one data column and no header rows.
                Me.FixedRowCount = 0
                mvarColumnCount = 1
            Else
                ' The column count is the number of tuples on axis 0, for example 8 for eight
                ' year-and-measure combinations.
                mvarColumnCount = mvarColumnAxis.Positions.Count
                ' Header rows equal the number of hierarchies on the column set, for example 2 for
                ' Year and Measures. FixedRowCount is only assigned when there is at least one
                ' column position.
                If mvarColumnCount > 0 Then Me.FixedRowCount = mvarColumnAxis.Set.Hierarchies.Count
            End If

            ' Get No of Rows ---------------------------------------------------
            If mvarRowAxis Is Nothing Then
                ' With no row axis the grid has one data row and no fixed label columns.
                mvarFixedColumnCount = 0
                mvarRowCount = 1
            Else
                ' The row count is the number of tuples on axis 1.
                mvarRowCount = mvarRowAxis.Positions.Count
                ' specialColumnIndex is 0, so at present the fixed column count equals the number
                ' of hierarchies on the row set, for example 3 for three nested row hierarchies.
                Dim specialColumnIndex As Integer = 0
                If mvarRowCount > 0 Then
                    mvarFixedColumnCount = mvarRowAxis.Set.Hierarchies.Count + specialColumnIndex
                End If
            End If
        Catch expError As Exception
            ' Any unexpected exception is wrapped as an Internal_Error and reported through the
            ' same LastError change notification as the checks above.
            mvarLastError = New ApplicationError(ErrorInfo.ErrorTypeEnum.Internal_Error, ErrorInfo.ErrorSeverityEnum.MajorIssue, expError, DECLARED_MODULE_NAME)
            Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        End Try
    End Sub

#End Region

End Class
