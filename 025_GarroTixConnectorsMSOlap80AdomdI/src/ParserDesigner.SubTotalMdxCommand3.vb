' Builds the MDX text for one axis of a sub-total query, and adds a percent-of-sub-total
' calculated member for each measure to the designer's shared WITH state. The method first
' refreshes the parsed hierarchies and members. It then writes an axis prefix (SELECT, a comma, or
' WHERE), optionally opening NON EMPTY, Filter, Distinct and set-function wrappers. Next it nests
' the available hierarchies' sets in CrossJoin calls, closes the wrappers and appends the axis
' designation. The text is a run of pipe-separated tokens, and the WITH fields are appended to
' rather than reset, so the number and order of calls decide what ends up in SubtotalString.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctions

Public Partial Class ParserDesigner

#Region " Sub-Total "

    ''' <summary>
    ''' Returns False only through the two early exits after the hierarchy refresh; every path that
    ''' reaches the end returns True. MyMeasures is enumerated whenever a hierarchy is a measure, so
    ''' it needs a value in that case. MySubTotalMeasures is not read here.
    ''' </summary>
    Public Overridable Function PrepareSubTotalMdxCommand3(Optional ByVal AxisIndex As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined, Optional ByRef MyMeasures As GarroTix.Strings.CPStrings = Nothing, Optional ByRef MySubTotalMeasures As GarroTix.Strings.CPStrings = Nothing) As Boolean
        ' Cleared first so an early exit leaves SubtotalString empty instead of holding the
        ' previous call's result.
        SubtotalString = ""
        Dim x As Integer

        Dim mss As String

        ' Stays False on the early exits, because a Function that leaves through Exit Function
        ' returns the default Boolean value.
        Dim mret As Boolean = False
        ' Accumulates the axis text. For AxisIndexUndefined it stays empty through all three
        ' Select Case blocks.
        Dim ret = String.Empty
        Dim SetArray As List(Of String)
        Dim HeirarchyMDX As String

        Dim CPHeirarchy As CPHeirarchy

        ' Both extractions run before the count check so that mvarParserHeirarchies reflects the
        ' designer's current state.
        ExtractHeirarchies_CheckBoxes()
        ExtractMembers()
        ' With no hierarchies there is nothing to build, so neither the axis text nor the WITH
        ' members are produced.
        If mvarParserHeirarchies Is Nothing Then Exit Function
        If mvarParserHeirarchies.Count <= 0 Then
            Exit Function
        End If

        ' The first of three passes over AxisIndex, which open, fill and then close the axis
        ' expression in that order. Any wrapper opened in this pass must have its closing part
        ' added in the third pass.
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined

            Case ParserAxisIndex.AxisIndexColumns
                ' For example, with NON EMPTY, a filter clause and Distinct all enabled and no set
                ' functions, this pass yields "SELECT |NON EMPTY|Filter|(|Distinct|(|".
                ret += "SELECT |"
                ' NON EMPTY is a bare keyword with no parenthesis, so the third pass needs nothing
                ' to match it.
                If IsNullableAxis Then
                    ret += "NON EMPTY" & "|"
                End If
                If mvarMemberPropertyFilterClause <> "" Then
                    ret += "Filter|(|"
                End If
                If EnableDistinctMembers Then
                    ret += "Distinct|(|"
                End If
                ' Set functions are walked from last to first, so the last non-local function in
                ' the list becomes the outermost wrapper. Only names and opening parentheses are
                ' written here, and the text is later handed to GetSetFunctionsMDX.
                If ParserFunctions IsNot Nothing AndAlso ParserFunctions.Count > 0 Then
                    ' Local functions are skipped here, and so is Generate, so they add no opening
                    ' wrapper to the columns axis.
                    For x = ParserFunctions.Count - 1 To 0 Step -1
                        If Not ParserFunctions(x).FunctionIsLocal Then
                            If ParserFunctions(x).FunctionName <> "Generate" Then
                                ret += ParserFunctions(x).FunctionName & "|(|"
                            End If
                        End If
                    Next
                End If

            Case ParserAxisIndex.AxisIndexRows
                ' The rows text starts with a comma instead of SELECT, so it forms a valid
                ' statement only when appended after a columns text.
                ret += "," & "|"
                If IsNullableAxis Then
                    ret += "NON EMPTY" & "|"
                End If
                If mvarMemberPropertyFilterClause <> "" Then
                    ret += "Filter|(|"
                End If
                If EnableDistinctMembers Then
                    ret += "Distinct|(|"
                End If
                If ParserFunctions IsNot Nothing AndAlso ParserFunctions.Count > 0 Then
                    For x = ParserFunctions.Count - 1 To 0 Step -1
                        If Not ParserFunctions(x).FunctionIsLocal Then
                            ' Rows skip three function names (Contribution, SubTotals and
                            ' Generate), while columns skip only Generate. Those functions
                            ' therefore wrap only the columns set.
                            If Not (ParserFunctions(x).FunctionName = "Contribution" Or ParserFunctions(x).FunctionName = "SubTotals" Or ParserFunctions(x).FunctionName = "Generate") Then
                                ret += ParserFunctions(x).FunctionName & "|(|"
                            End If
                        End If
                    Next
                End If

            Case ParserAxisIndex.AxisIndexFilter
                ' The filter axis gets only this keyword: the second and third passes have no case
                ' for it, so no set or closing text follows.
                ret += "WHERE |"

        End Select

        ' Always true at this point, because the method has already exited when the count was zero
        ' or less.
        If mvarParserHeirarchies.Count > 0 Then
            SetArray = New List(Of String)
            HeirarchyMDX = String.Empty
            HeirarchyMDX = String.Empty
            ' When CPHeirarchies has entries, a hierarchy with a matching CPHierarchy builds its
            ' own command. Otherwise its set is built here inside braces. This is the same choice
            ' the second pass makes for each hierarchy.
            If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                For Each p As ParserHeirarchy In mvarParserHeirarchies
                    HeirarchyMDX = String.Empty
                    ' GetCPHierarchy may return Nothing for a hierarchy that has no match, which
                    ' sends it to the brace-wrapped branch below.
                    CPHeirarchy = GetCPHierarchy(p)

                    If Not CPHeirarchy Is Nothing Then
                        HeirarchyMDX += p.GetHeirarchyCommand(CPHeirarchy)
                    Else
                        ' Measures use the sub-total variant of the set builder, and other
                        ' hierarchies use the plain one. The braces turn the member list into an
                        ' MDX set.
                        HeirarchyMDX += "{|"
                        If p.IsMeasure Then
                            HeirarchyMDX += GetHeirarchyCommandMeasures_SubTotal(p)
                        Else
                            HeirarchyMDX += GetHeirarchyCommand(p)
                        End If

                        HeirarchyMDX += "}|"
                    End If
                    ' Text from the brace branch always contains at least "{|" and is never empty.
                    ' Only a CPHierarchy command that returns empty text is left out of SetArray.
                    If Not HeirarchyMDX.Equals(String.Empty) Then
                        SetArray.Add(HeirarchyMDX)

                    End If
                Next
            Else
                ' Every hierarchy takes the brace-wrapped path here, because there are no
                ' CPHeirarchies to look up.
                For Each p As ParserHeirarchy In mvarParserHeirarchies
                    HeirarchyMDX = String.Empty
                    HeirarchyMDX += "{|"
                    If p.IsMeasure Then
                        HeirarchyMDX += GetHeirarchyCommandMeasures_SubTotal(p)
                    Else
                        HeirarchyMDX += GetHeirarchyCommand(p)
                    End If

                    HeirarchyMDX += "}|"

                    If Not HeirarchyMDX.Equals(String.Empty) Then
                        SetArray.Add(HeirarchyMDX)

                    End If
                Next

            End If

            If True Then
                Dim i1 As Integer = 0

                ' This step runs for every AxisIndex, including AxisIndexUndefined and
                ' AxisIndexFilter, which otherwise produce no set text.
                For Each Parserhiera As ParserHeirarchy In mvarParserHeirarchies
                    Dim WithMemberClause = String.Empty
                    Dim WithSetClause = String.Empty
                    Dim y As Integer = 1
                    ' Only measure hierarchies produce percent members, one for each entry in
                    ' MyMeasures. A second measure hierarchy would add the whole list again.
                    If Parserhiera.IsMeasure Then
                        ' Each measure yields a calculated member equal to that measure divided by
                        ' the tuple of this hierarchy's [Sub Total] member and the same measure.
                        ' This is the measure's share of the sub-total, formatted as a percent.
                        For Each myMeasur As String In MyMeasures
                            Dim mySubTotal1 As String = String.Empty
                            Dim mySubTotal2 As String
                            ' Strips the measures prefix and brackets to get a bare caption. For
                            ' example, if measuresHUN holds "[Measures]", then
                            ' "[Measures].[Sales]" becomes ".[Sales]", then "Sales]", then
                            ' "Sales", and the member is named "[Measures].[% in G Sales]".
                            mySubTotal2 = Replace(myMeasur, measuresHUN, "", 1, -1, CompareMethod.Binary)
                            mySubTotal2 = Replace(mySubTotal2, "]]", "blablajojjoj", 1, -1, CompareMethod.Binary)
                            mySubTotal2 = Replace(mySubTotal2, ".[", "", 1, -1, CompareMethod.Binary)
                            mySubTotal2 = Replace(mySubTotal2, "]", "", 1, -1, CompareMethod.Binary)
                            mySubTotal2 = Replace(mySubTotal2, "blablajojjoj", "]]", 1, -1, CompareMethod.Binary)
                            ' The member definition is written token by token with pipes, like the
                            ' axis text. The expression is quoted, as MDX requires for the older
                            ' WITH MEMBER ... AS '...' form.
                            mySubTotal1 += "MEMBER" & "|"
                            mySubTotal1 += measuresHUN & ".[% in G " & mySubTotal2 & "]" & "|"
                            mySubTotal1 += "AS" & "|"
                            mySubTotal1 += "'" & "|"
                            mySubTotal1 += myMeasur & "|"
                            mySubTotal1 += "/" & "|"
                            mySubTotal1 += "(" & "|"
                            ' The tuple names this hierarchy's [Sub Total] member together with
                            ' the measure. It reads the measure at the sub-total position, which
                            ' becomes the denominator of the share.
                            mySubTotal1 += Parserhiera.UniqueName & ".[Sub Total]" & "|"
                            mySubTotal1 += "," & "|"
                            mySubTotal1 += myMeasur & "|"
                            mySubTotal1 += ")"
                            mySubTotal1 += "'" & "|"
                            mySubTotal1 += ","
                            ' FORMAT_STRING 'Percent' makes the server display the ratio as a
                            ' percentage, so 0.25 shows as 25%.
                            mySubTotal1 += "FORMAT_STRING = 'Percent'" & "|"
                            ' Appended to the shared field, which is not cleared in this method,
                            ' so each call adds these members again after whatever the field
                            ' already holds.
                            mvarWithMemberClause += mySubTotal1
                            y += 1
                        Next
                        mvarWithSetClause += WithMemberClause
                    End If
                Next
            End If

        End If

        ' The second pass writes the set expression itself. One available hierarchy gives a single
        ' set, two give a single CrossJoin, and more give left-nested CrossJoins.
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined

            Case ParserAxisIndex.AxisIndexColumns
                ' Branches on AvailableCount, not Count. Only positions 0 to AvailableCount-1 are
                ' read, so any hierarchy beyond that position is not placed on the axis.
                Dim i As Integer = mvarParserHeirarchies.AvailableCount

                ' With one hierarchy the result is just its set, for example "{|...}|", with no
                ' CrossJoin.
                If i = 1 Then
                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        If Not CPHeirarchy Is Nothing Then
                            ret += mvarParserHeirarchies.Item(0).GetHeirarchyCommand(CPHeirarchy)
                        Else
                            ret += "{|"
                            If mvarParserHeirarchies.Item(0).IsMeasure Then
                                ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                            Else
                                ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                            End If

                            ret += "}|"
                        End If
                    Else
                        ret += "{|"
                        If mvarParserHeirarchies.Item(0).IsMeasure Then
                            ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                        Else
                            ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                        End If

                        ret += "}|"
                    End If

                ElseIf i = 2 Then
                    ' With two hierarchies the result is "CrossJoin|(|" + first set + ",|" +
                    ' second set + ")|".
                    ret += "CrossJoin" & "|"
                    ret += "(" & "|"
                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        If Not CPHeirarchy Is Nothing Then
                            ret += mvarParserHeirarchies.Item(0).GetHeirarchyCommand(CPHeirarchy)
                        Else
                            ret += "{|"
                            If mvarParserHeirarchies.Item(0).IsMeasure Then
                                ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                            Else
                                ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                            End If

                            ret += "}|"
                        End If
                    Else
                        ret += "{|"
                        If mvarParserHeirarchies.Item(0).IsMeasure Then
                            ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                        Else
                            ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                        End If

                        ret += "}|"
                    End If

                    ' Separates the two CrossJoin arguments. Each argument uses the same
                    ' CPHierarchy-or-braces choice as the first pass.
                    ret += "," & "|"
                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(1))
                        If Not CPHeirarchy Is Nothing Then
                            ret += mvarParserHeirarchies.Item(1).GetHeirarchyCommand(CPHeirarchy)
                        Else
                            ret += "{|"
                            If mvarParserHeirarchies.Item(1).IsMeasure Then
                                ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(1))
                            Else
                                ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(1))
                            End If

                            ret += "}|"
                        End If
                    Else
                        ret += "{|"
                        If mvarParserHeirarchies.Item(1).IsMeasure Then
                            ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(1))
                        Else
                            ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(1))
                        End If

                        ret += "}|"
                    End If

                    ret += ")" & "|"

                ElseIf i > 2 Then
                    ' s1 holds the innermost CrossJoin of positions 0 and 1. Every further
                    ' hierarchy then wraps the expression built so far in another CrossJoin.
                    Dim s1 As String = ""
                    s1 += "CrossJoin" & "|"
                    s1 += "(" & "|"

                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        If Not CPHeirarchy Is Nothing Then
                            s1 += mvarParserHeirarchies.Item(0).GetHeirarchyCommand(CPHeirarchy)
                        Else
                            s1 += "{|"
                            If mvarParserHeirarchies.Item(0).IsMeasure Then
                                s1 += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                            Else
                                s1 += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                            End If

                            s1 += "}|"
                        End If
                    Else
                        s1 += "{|"
                        If mvarParserHeirarchies.Item(0).IsMeasure Then
                            s1 += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                        Else
                            s1 += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                        End If

                        s1 += "}|"
                    End If

                    s1 += "," & "|"

                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(1))
                        If Not CPHeirarchy Is Nothing Then
                            s1 += mvarParserHeirarchies.Item(1).GetHeirarchyCommand(CPHeirarchy)

                        Else
                            s1 += "{|"
                            If mvarParserHeirarchies.Item(1).IsMeasure Then
                                s1 += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(1))
                            Else
                                s1 += GetHeirarchyCommand(mvarParserHeirarchies.Item(1))
                            End If

                            s1 += "}|"
                        End If
                    Else
                        s1 += "{|"
                        If mvarParserHeirarchies.Item(1).IsMeasure Then
                            s1 += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(1))
                        Else
                            s1 += GetHeirarchyCommand(mvarParserHeirarchies.Item(1))
                        End If

                        s1 += "}|"
                    End If

                    s1 += ")" & "|"

                    ' Always true inside this branch, since AvailableCount is greater than 2 here.
                    If (mvarParserHeirarchies.AvailableCount - 3) >= 0 Then
                        ' Writes one "CrossJoin|(|" for each hierarchy from position 2 onward,
                        ' before the inner pair. For AvailableCount = 4 that is two openings, and
                        ' the final text reads CrossJoin(CrossJoin(CrossJoin(A,B),C),D).
                        For x = 2 To (mvarParserHeirarchies.AvailableCount - 1)
                            ret += "CrossJoin" & "|"
                            ret += "(" & "|"
                        Next

                        ' The inner pair goes after all the extra openings, so it becomes the
                        ' first argument of the innermost added CrossJoin.
                        ret += s1
                        For x = 2 To (mvarParserHeirarchies.AvailableCount - 1)
                            ret += "," & "|"

                            If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                                CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(x))
                                If Not CPHeirarchy Is Nothing Then
                                    ret += mvarParserHeirarchies.Item(x).GetHeirarchyCommand(CPHeirarchy)
                                Else
                                    ret += "{|"
                                    If mvarParserHeirarchies.Item(x).IsMeasure Then
                                        ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(x))
                                    Else
                                        ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(x))
                                    End If


                                    ret += "}|"
                                End If
                            Else
                                ret += "{|"
                                If mvarParserHeirarchies.Item(x).IsMeasure Then
                                    ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(x))
                                Else
                                    ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(x))
                                End If

                                ret += "}|"
                            End If

                            ' Closes the CrossJoin that was opened for position x. With four
                            ' hierarchies, x = 2 closes the inner wrapper around (A,B) and C, and
                            ' x = 3 closes the outer one.
                            ret += ")" & "|"
                        Next
                    End If
                End If

            Case ParserAxisIndex.AxisIndexRows
                ' The rows case repeats the columns logic exactly. Both copies have to change
                ' together to keep the two axes built the same way.
                Dim i As Integer = mvarParserHeirarchies.AvailableCount


                ' One available row hierarchy gives its set alone. The leading comma written in
                ' the first pass keeps it separate from the columns text.
                If i = 1 Then
                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        If Not CPHeirarchy Is Nothing Then
                            ret += mvarParserHeirarchies.Item(0).GetHeirarchyCommand(CPHeirarchy)
                        Else
                            ret += "{|"
                            If mvarParserHeirarchies.Item(0).IsMeasure Then
                                ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                            Else
                                ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                            End If

                            ret += "}|"
                        End If
                    Else
                        ret += "{|"
                        If mvarParserHeirarchies.Item(0).IsMeasure Then
                            ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                        Else
                            ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                        End If

                        ret += "}|"
                    End If

                ElseIf i = 2 Then
                    ret += "CrossJoin" & "|"
                    ret += "(" & "|"
                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        If Not CPHeirarchy Is Nothing Then
                            ret += mvarParserHeirarchies.Item(0).GetHeirarchyCommand(CPHeirarchy)
                        Else
                            ret += "{|"
                            If mvarParserHeirarchies.Item(0).IsMeasure Then
                                ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                            Else
                                ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                            End If

                            ret += "}|"
                        End If
                    Else
                        ret += "{|"
                        If mvarParserHeirarchies.Item(0).IsMeasure Then
                            ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                        Else
                            ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                        End If

                        ret += "}|"
                    End If

                    ret += "," & "|"
                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(1))
                        If Not CPHeirarchy Is Nothing Then
                            ret += mvarParserHeirarchies.Item(1).GetHeirarchyCommand(CPHeirarchy)
                        Else
                            ret += "{|"
                            If mvarParserHeirarchies.Item(1).IsMeasure Then
                                ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(1))
                            Else
                                ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(1))
                            End If

                            ret += "}|"
                        End If
                    Else
                        ret += "{|"
                        If mvarParserHeirarchies.Item(1).IsMeasure Then
                            ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(1))
                        Else
                            ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(1))
                        End If

                        ret += "}|"
                    End If

                    ret += ")" & "|"

                ElseIf i > 2 Then
                    ' As for columns, s1 holds CrossJoin(first, second), and the loops below wrap
                    ' it once for each further row hierarchy.
                    Dim s1 As String = ""
                    s1 += "CrossJoin" & "|"
                    s1 += "(" & "|"

                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(0))
                        If Not CPHeirarchy Is Nothing Then
                            s1 += mvarParserHeirarchies.Item(0).GetHeirarchyCommand(CPHeirarchy)
                        Else
                            s1 += "{|"
                            If mvarParserHeirarchies.Item(0).IsMeasure Then
                                s1 += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                            Else
                                s1 += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                            End If

                            s1 += "}|"
                        End If
                    Else
                        s1 += "{|"
                        If mvarParserHeirarchies.Item(0).IsMeasure Then
                            s1 += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(0))
                        Else
                            s1 += GetHeirarchyCommand(mvarParserHeirarchies.Item(0))
                        End If

                        s1 += "}|"
                    End If

                    s1 += "," & "|"

                    If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                        CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(1))
                        If Not CPHeirarchy Is Nothing Then
                            s1 += mvarParserHeirarchies.Item(1).GetHeirarchyCommand(CPHeirarchy)
                        Else
                            s1 += "{|"
                            If mvarParserHeirarchies.Item(1).IsMeasure Then
                                s1 += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(1))
                            Else
                                s1 += GetHeirarchyCommand(mvarParserHeirarchies.Item(1))
                            End If

                            s1 += "}|"
                        End If
                    Else
                        s1 += "{|"
                        If mvarParserHeirarchies.Item(1).IsMeasure Then
                            s1 += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(1))
                        Else
                            s1 += GetHeirarchyCommand(mvarParserHeirarchies.Item(1))
                        End If

                        s1 += "}|"
                    End If

                    s1 += ")" & "|"

                    If (mvarParserHeirarchies.AvailableCount - 3) >= 0 Then
                        For x = 2 To (mvarParserHeirarchies.AvailableCount - 1)
                            ret += "CrossJoin" & "|"
                            ret += "(" & "|"
                        Next
                        ret += s1
                        For x = 2 To (mvarParserHeirarchies.AvailableCount - 1)
                            ret += "," & "|"

                            If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
                                CPHeirarchy = GetCPHierarchy(mvarParserHeirarchies.Item(x))
                                If Not CPHeirarchy Is Nothing Then
                                    ret += mvarParserHeirarchies.Item(x).GetHeirarchyCommand(CPHeirarchy)
                                Else
                                    ret += "{|"
                                    If mvarParserHeirarchies.Item(x).IsMeasure Then
                                        ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(x))
                                    Else
                                        ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(x))
                                    End If

                                    ret += "}|"
                                End If
                            Else
                                ret += "{|"
                                If mvarParserHeirarchies.Item(x).IsMeasure Then
                                    ret += GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies.Item(x))
                                Else
                                    ret += GetHeirarchyCommand(mvarParserHeirarchies.Item(x))
                                End If

                                ret += "}|"
                            End If
                            ret += ")" & "|"
                        Next
                    End If
                End If

        End Select

        ' The third pass closes, in reverse nesting order, the wrappers opened by the first pass.
        ' It then adds member properties and the axis number. Nothing is closed for the undefined
        ' or filter axes.
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined

            Case ParserAxisIndex.AxisIndexColumns
                ' GetSetFunctionsMDX receives the whole axis text and its result replaces ret, so
                ' any set-function closing comes before Distinct's ")" and the filter condition.
                If Not ParserFunctions Is Nothing Then
                    ret = GetSetFunctionsMDX(ret)
                End If
                ' Closes the Distinct( opened in the first pass. This works only while
                ' EnableDistinctMembers has the same value in both passes.
                If EnableDistinctMembers Then
                    ret += "|)|"
                End If
                ' If we set a filter expression, append it
                If mvarMemberPropertyFilterClause <> "" Then
                    ' Adds the filter condition as Filter's second argument and closes the Filter(
                    ' opened in the first pass, for example "Filter|(|<set>, |<condition>|)".
                    ret += ", |" & mvarMemberPropertyFilterClause & "|)"
                End If
                ' The member property text is appended as it stands, with no pipe added before or
                ' after it.
                If mvarMemberPropertyClause <> "" Then
                    ret += mvarMemberPropertyClause
                End If

                ' Uses the numbered form AXIS(0) for columns, and the rows case uses AXIS(1).
                ret += "ON AXIS(0) |"

            Case ParserAxisIndex.AxisIndexRows
                If Not ParserFunctions Is Nothing Then
                    ' The rows closing follows the same order as columns: set functions, Distinct,
                    ' filter, properties, then the axis designation.
                    ret = GetSetFunctionsMDX(ret)
                End If
                If EnableDistinctMembers Then
                    ret += "|)|"
                End If
                ' If we set a filter expression, append it
                If mvarMemberPropertyFilterClause <> "" Then
                    ret += ", |" & mvarMemberPropertyFilterClause & "|)"
                End If
                If mvarMemberPropertyClause <> "" Then
                    ret += mvarMemberPropertyClause
                End If

                ' The rows text ends with "ON AXIS(1) |", continuing a statement whose columns
                ' part ended with "ON AXIS(0) |".
                ret += "ON AXIS(1) |"

            ' The filter axis has nothing to close, so its text stays "WHERE |".
            Case ParserAxisIndex.AxisIndexFilter

        End Select

        ' Done before the marker and WITH text are appended, so mvarSelectClause holds only the
        ' optimized axis expression. For AxisIndexUndefined it is the result of optimizing an
        ' empty string.
        mvarSelectClause = OptimizeMdxCommand(ret)

        mret = True
        ' WITH SET text comes before WITH MEMBER text. Both hold everything appended to them so
        ' far, including earlier calls.
        mss = mvarWithSetClause + mvarWithMemberClause
        ' A fixed marker string separates the raw axis text from the WITH clauses, so both parts
        ' can be read back out of SubtotalString.
        ret += "CPH19620620CPH" & mss
        ' SubtotalString gets the unoptimized axis text, unlike mvarSelectClause, followed by the
        ' marker and the WITH text.
        SubtotalString = ret
        mret = True
        ' Always True at this point; only the early exits before the first Select Case return
        ' False.
        Return mret

    End Function
#End Region


End Class
