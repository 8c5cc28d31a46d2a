' Builds the MDX text for one axis of a query from the hierarchies chosen in the designer and
' stores it in mvarSelectClause. The text has three parts. A prefix chosen by the axis opens
' SELECT, a comma, or WHERE, and can add NON EMPTY, Filter, Distinct and function wrappers. A body
' then combines the hierarchies, either with nested Generate calls or with one NonEmptyCrossjoin.
' A suffix chosen by the same axis closes the wrappers and adds the ON AXIS target. Hierarchy and
' member extraction run first, and each hierarchy's set text comes from GetHeirarchyCommand or
' from the matching CP hierarchy when CPHeirarchies is loaded.
Imports GarroTix.Strings

Partial Public Class ParserDesigner


    ''' <summary>
    ''' Returns True once mvarSelectClause has been rewritten. AxisIndexUndefined produces only the
    ''' body, with no prefix or suffix. AxisIndexFilter adds only the WHERE keyword in front of the
    ''' body.
    ''' </summary>
    Public Overridable Function PrepareNonEmptyCrossJoinMdxCommand(Optional AxisIndex As ParserAxisIndex = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.AxisIndexUndefined) As Boolean
        ' False is the default, so each early exit below reports failure and leaves
        ' mvarSelectClause unchanged.
        PrepareNonEmptyCrossJoinMdxCommand = False

        Dim Req1, Req2 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy
        Dim ParserHeirarchy As ParserHeirarchy

        Dim Req3, Req4 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy
        Dim CurrentAxisIndex As ParserAxisIndex
        Dim I As Integer
        Dim MdxCommand As String


        ' Both extraction steps run before mvarParserHeirarchies is read below.
        Call ExtractHeirarchies_CheckBoxes()
        Call ExtractMembers()

        ' A missing or empty hierarchy list means there is nothing to put on the axis, so the
        ' function returns False.
        If mvarParserHeirarchies Is Nothing Then Exit Function

        If mvarParserHeirarchies.Count <= 0 Then Exit Function

        MdxCommand = ""

        ' The prefix opens the wrappers in this order: Filter, then Distinct, then the functions.
        ' The suffix after the body closes them in the reverse order, so the two Select blocks
        ' must stay in step.
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined

            Case ParserAxisIndex.AxisIndexColumns
                MdxCommand = MdxCommand & "SELECT " & vbCrLf

                If Me.IsNullableAxis = True Then
                    MdxCommand = MdxCommand & "NON EMPTY" & vbCrLf
                End If

                If mvarMemberPropertyFilterClause <> "" Then
                    MdxCommand = MdxCommand & "Filter" & vbCrLf & "(" & vbCrLf
                End If

                If Me.EnableDistinctMembers Then MdxCommand = MdxCommand & "Distinct" & vbCrLf & "(" & vbCrLf

                If Not Me.ParserFunctions Is Nothing AndAlso Me.ParserFunctions.Count > 0 Then
                    ' The list is walked backwards, so the function at the highest index is opened
                    ' first and ends up outermost. Local functions are skipped because they are
                    ' not written as wrappers here.
                    For I = Me.ParserFunctions.Count - 1 To 0 Step -1
                        If Not Me.ParserFunctions(I).FunctionIsLocal Then
                            MdxCommand = MdxCommand & Me.ParserFunctions(I).FunctionName & vbCrLf & "(" & vbCrLf
                        End If
                    Next
                End If

            ' The rows axis follows the columns axis inside the same SELECT, so it starts with a
            ' comma instead of the keyword.
            Case ParserAxisIndex.AxisIndexRows
                MdxCommand = MdxCommand & "," & vbCrLf
                If Me.IsNullableAxis = True Then
                    MdxCommand = MdxCommand & "NON EMPTY" & vbCrLf
                End If

                If mvarMemberPropertyFilterClause <> "" Then
                    MdxCommand = MdxCommand & "Filter" & vbCrLf & "(" & vbCrLf
                End If

                If Me.EnableDistinctMembers Then
                    MdxCommand = MdxCommand & "Distinct" & vbCrLf & "(" & vbCrLf
                End If

                If Not Me.ParserFunctions Is Nothing AndAlso Me.ParserFunctions.Count > 0 Then
                    For I = Me.ParserFunctions.Count - 1 To 0 Step -1
                        If Not Me.ParserFunctions(I).FunctionIsLocal Then
                            ' Functions named Generate are not opened as wrappers on the rows
                            ' axis.
                            If Me.ParserFunctions(I).FunctionName <> "Generate" Then
                                MdxCommand = MdxCommand & Me.ParserFunctions(I).FunctionName & vbCrLf & "(" & vbCrLf
                            End If
                        End If
                    Next
                End If
            ' The slicer gets only the keyword: no NON EMPTY, Filter, Distinct or function
            ' wrappers, and no suffix.
            Case ParserAxisIndex.AxisIndexFilter
                MdxCommand = MdxCommand & "WHERE " & vbCrLf
        End Select

        If UseGenerateFunction = True Then
            ' The Generate path clears mvarGenerateWithClause before it builds anything.
            mvarGenerateWithClause = ""

            Select Case mvarParserHeirarchies.Count
                ' A single hierarchy needs no Generate and is written as its braced set.
                Case 1
                    MdxCommand = MdxCommand & "{" & vbCrLf
                    MdxCommand = MdxCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(0)))
                    MdxCommand = MdxCommand & "}" & vbCrLf


                ' Two hierarchies give Generate( set of h0 , set of h1 built with h0's UniqueName
                ' ).
                Case 2
                    MdxCommand = MdxCommand & "Generate" & vbCrLf
                    MdxCommand = MdxCommand & "(" & vbCrLf

                    Req1 = Nothing
                    Req2 = Nothing

                    ' When CP hierarchies are loaded, the first set comes from the parser
                    ' hierarchy together with its matching CP hierarchy. Otherwise it falls back
                    ' to the braced GetHeirarchyCommand text.
                    If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                        Req1 = Me.GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        MdxCommand = MdxCommand & mvarParserHeirarchies(0).GetNonEmptyCrossJoinGenerateCommandWithoutSet(Req1)
                    Else
                        MdxCommand = MdxCommand & "{" & vbCrLf
                        MdxCommand = MdxCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(0)))
                        MdxCommand = MdxCommand & "}" & vbCrLf
                    End If

                    MdxCommand = MdxCommand & "," & vbCrLf
                    If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                        Req2 = Me.GetCPHierarchy(mvarParserHeirarchies.Item(1))
                        ' The second hierarchy gets the first one's UniqueName in both branches.
                        ' It receives a CP hierarchy only when CPHeirarchies has items, and
                        ' Nothing otherwise.
                        MdxCommand = MdxCommand & mvarParserHeirarchies(1).GetNonEmptyCrossJoinGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, Req2)
                    Else
                        MdxCommand = MdxCommand & mvarParserHeirarchies(1).GetNonEmptyCrossJoinGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, Req2)
                    End If
                    MdxCommand = MdxCommand & ")" & vbCrLf

                ' With N hierarchies, the inner Generate over h0 and h1 is built first in
                ' MVarCommand. Each later hierarchy then wraps the result in one more Generate.
                Case Is > 2
                    Dim MVarCommand As String = ""
                    Dim TempI As Integer


                    MVarCommand = MVarCommand & "Generate" & vbCrLf
                    MVarCommand = MVarCommand & "(" & vbCrLf

                    Req1 = Nothing
                    Req2 = Nothing
                    If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                        Req1 = Me.GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        MVarCommand = MVarCommand & mvarParserHeirarchies(0).GetNonEmptyCrossJoinGenerateCommandWithoutSet(Req1)
                    Else
                        MVarCommand = MVarCommand & "{" & vbCrLf
                        MVarCommand = MVarCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(0)))
                        MVarCommand = MVarCommand & "}" & vbCrLf
                    End If

                    MVarCommand = MVarCommand & "," & vbCrLf
                    If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                        Req2 = Me.GetCPHierarchy(mvarParserHeirarchies.Item(1))
                        MVarCommand = MVarCommand & mvarParserHeirarchies(1).GetNonEmptyCrossJoinGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, Req2)
                    Else
                        MVarCommand = MVarCommand & mvarParserHeirarchies(1).GetNonEmptyCrossJoinGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, Req2)
                    End If
                    MVarCommand = MVarCommand & ")" & vbCrLf

                    ' Count is above 2 in this branch, so TempI is at least 0 and this block
                    ' always runs.
                    TempI = mvarParserHeirarchies.Count - 3
                    If TempI >= 0 Then
                        Dim TempStrings As New GarroTix.Strings.CPStrings
                        TempStrings.Add(mvarParserHeirarchies(0).UniqueName)
                        TempStrings.Add(mvarParserHeirarchies(1).UniqueName)

                        ' Opens N-2 outer Generate calls ahead of the inner one. Each is closed by
                        ' one pass of the loop below.
                        For I = 2 To mvarParserHeirarchies.Count - 1
                            MdxCommand = MdxCommand & "Generate" & vbCrLf
                            MdxCommand = MdxCommand & "(" & vbCrLf
                        Next

                        ' Appends the inner Generate over h0 and h1 after the opened outer calls.
                        MdxCommand = MdxCommand & MVarCommand

                        Dim req11 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy
                        ' Example with 4 hierarchies: the text is Generate( Generate( inner , h2
                        ' set ) , h3 set ). h2's set gets the names {h0,h1,h2}, and h3's set gets
                        ' {h0,h1,h2,h3}. Each name is added before its own set is built.
                        For I = 2 To mvarParserHeirarchies.Count - 1
                            TempStrings.Add(mvarParserHeirarchies(I).UniqueName)
                            MdxCommand = MdxCommand & "," & vbCrLf
                            ' Here the CP hierarchy is looked up without first checking
                            ' CPHeirarchies.
                            req11 = Me.GetCPHierarchy(mvarParserHeirarchies(I))
                            MdxCommand = MdxCommand & mvarParserHeirarchies(I).GetNonEmptyCrossJoinGenerateCommandWithoutSet(TempStrings, req11)
                            MdxCommand = MdxCommand & ")" & vbCrLf
                        Next
                    End If
            End Select
        Else
            ' Without Generate, the hierarchies are joined by one NonEmptyCrossjoin call, or used
            ' bare when there is only one.
            Select Case mvarParserHeirarchies.Count
                Case 1
                    ' A hierarchy's own GetHeirarchyCommand with its CP hierarchy is used only
                    ' when a match is found. A missing match or an empty CPHeirarchies falls back
                    ' to the braced designer text.
                    If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                        Req3 = Me.GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        If Not Req3 Is Nothing Then
                            MdxCommand = MdxCommand & mvarParserHeirarchies(0).GetHeirarchyCommand(Req3)
                        Else
                            MdxCommand = MdxCommand & "{" & vbCrLf
                            MdxCommand = MdxCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(0)))
                            MdxCommand = MdxCommand & "}" & vbCrLf
                        End If
                    Else
                        MdxCommand = MdxCommand & "{" & vbCrLf
                        MdxCommand = MdxCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(0)))
                        MdxCommand = MdxCommand & "}" & vbCrLf
                    End If

                Case 2
                    ' Two hierarchies give NonEmptyCrossjoin( set0 , set1 , 2 ).
                    MdxCommand = MdxCommand & "NonEmptyCrossjoin" & vbCrLf
                    MdxCommand = MdxCommand & "(" & vbCrLf
                    If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                        Req3 = Me.GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        If Not Req3 Is Nothing Then
                            MdxCommand = MdxCommand & mvarParserHeirarchies(0).GetHeirarchyCommand(Req3)
                        Else
                            MdxCommand = MdxCommand & "{" & vbCrLf
                            MdxCommand = MdxCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(0)))
                            MdxCommand = MdxCommand & "}" & vbCrLf
                        End If
                    Else
                        MdxCommand = MdxCommand & "{" & vbCrLf
                        MdxCommand = MdxCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(0)))
                        MdxCommand = MdxCommand & "}" & vbCrLf
                    End If

                    MdxCommand = MdxCommand & "," & vbCrLf
                    If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                        Req4 = Me.GetCPHierarchy(mvarParserHeirarchies.Item(1))
                        If Not Req4 Is Nothing Then
                            MdxCommand = MdxCommand & mvarParserHeirarchies(1).GetHeirarchyCommand(Req4)
                        Else
                            MdxCommand = MdxCommand & "{" & vbCrLf
                            MdxCommand = MdxCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(1)))
                            MdxCommand = MdxCommand & "}" & vbCrLf
                        End If
                    Else
                        MdxCommand = MdxCommand & "{" & vbCrLf
                        MdxCommand = MdxCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(1)))
                        MdxCommand = MdxCommand & "}" & vbCrLf
                    End If

                    ' The final NonEmptyCrossjoin argument is the number of leading sets to
                    ' crossjoin, here both sets.
                    MdxCommand = MdxCommand & ",2" & vbCrLf
                    MdxCommand = MdxCommand & ")" & vbCrLf

                ' N hierarchies give one call listing every set, each followed by a comma. For
                ' example, 3 gives NonEmptyCrossjoin( s0 , s1 , s2 , 3 ).
                Case Is > 2
                    Dim Tempreq As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy
                    Dim MVarCommand As String = ""
                    MdxCommand = MdxCommand & "NonEmptyCrossjoin" & vbCrLf
                    MdxCommand = MdxCommand & "(" & vbCrLf
                    For I = 0 To mvarParserHeirarchies.Count - 1
                        If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                            Tempreq = Me.GetCPHierarchy(mvarParserHeirarchies.Item(I))
                            If Not Tempreq Is Nothing Then
                                MVarCommand = MVarCommand & mvarParserHeirarchies(I).GetHeirarchyCommand(Tempreq)
                            Else
                                MVarCommand = MVarCommand & "{" & vbCrLf
                                MVarCommand = MVarCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(I)))
                                MVarCommand = MVarCommand & "}" & vbCrLf
                            End If
                        Else
                            MVarCommand = MVarCommand & "{" & vbCrLf
                            MVarCommand = MVarCommand & Me.GetHeirarchyCommand((mvarParserHeirarchies.Item(I)))
                            MVarCommand = MVarCommand & "}" & vbCrLf
                        End If
                        MVarCommand = MVarCommand & "," & vbCrLf

                    Next
                    MdxCommand = MdxCommand & MVarCommand
                    ' The trailing comma from the loop is followed by the count, so all N listed
                    ' sets are crossjoined.
                    MdxCommand = MdxCommand & mvarParserHeirarchies.Count.ToString & vbCrLf
                    MdxCommand = MdxCommand & ")" & vbCrLf

            End Select
        End If

        ' The suffix closes what the prefix opened and names the target axis. The slicer and
        ' undefined axes add nothing here.
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined

            Case ParserAxisIndex.AxisIndexColumns
                If Not Me.ParserFunctions Is Nothing Then
                    ' GetSetFunctionsMDX receives the whole text built so far and replaces it. It
                    ' runs before Distinct and Filter are closed, matching the prefix, where
                    ' functions were opened innermost.
                    MdxCommand = Me.GetSetFunctionsMDX(MdxCommand)
                End If

                If Me.EnableDistinctMembers Then
                    MdxCommand = MdxCommand & vbCrLf & ")" & vbCrLf
                End If

                ' Filter's second argument, the property condition, follows the wrapped set and
                ' closes the Filter opened in the prefix.
                If mvarMemberPropertyFilterClause <> "" Then
                    MdxCommand = MdxCommand & ", " & vbCrLf
                    MdxCommand = MdxCommand & mvarMemberPropertyFilterClause & vbCrLf & ")"
                End If

                If mvarMemberPropertyClause <> "" Then
                    ' The member property clause goes after every wrapper is closed and before the
                    ' ON clause.
                    MdxCommand = MdxCommand & mvarMemberPropertyClause
                End If

                ' AXIS(0) is the columns axis. Rows below use AXIS(1).
                MdxCommand = MdxCommand & "ON AXIS(0) " & vbCrLf

            Case ParserAxisIndex.AxisIndexRows
                If Not Me.ParserFunctions Is Nothing Then
                    MdxCommand = Me.GetSetFunctionsMDX(MdxCommand)
                End If

                If Me.EnableDistinctMembers Then
                    MdxCommand = MdxCommand & vbCrLf & ")" & vbCrLf
                End If

                If mvarMemberPropertyFilterClause <> "" Then
                    MdxCommand = MdxCommand & ", " & vbCrLf
                    MdxCommand = MdxCommand & mvarMemberPropertyFilterClause & vbCrLf & ")"
                End If

                If mvarMemberPropertyClause <> "" Then
                    MdxCommand = MdxCommand & mvarMemberPropertyClause
                End If

                MdxCommand = MdxCommand & "ON AXIS(1) " & vbCrLf
            ' The slicer's WHERE text needs no closing part.
            Case ParserAxisIndex.AxisIndexFilter

        End Select

        ' The text is passed through OptimizeMdxCommand before it is stored. On success it
        ' replaces the previous mvarSelectClause whatever the axis.
        mvarSelectClause = OptimizeMdxCommand(MdxCommand)

        PrepareNonEmptyCrossJoinMdxCommand = True
    End Function

End Class
