' Builds one axis fragment of an MDX query in which each selected hierarchy's members appear next
' to a calculated "[Sub Total]" member, and adds percent-of-subtotal measures. Tokens are joined
' with "|" separators. The method refreshes the parsed hierarchies and members, then writes an
' axis-specific opener. It turns each hierarchy into a named set "[Dim n]" appended to the shared
' WITH SET text, and appends aggregate and percent members to the shared WITH MEMBER text. It then
' nests Generate and CrossJoin over those sets according to the hierarchy count and closes the
' axis. The result is the select fragment, a fixed marker, then the accumulated WITH definitions.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class ParserDesigner

#Region " GetSubTotals MDX "

    ''' <summary>
    ''' Returns "" when no hierarchies are parsed. mvarWithSetClause and mvarWithMemberClause are
    ''' only appended to here, never cleared, so calling this again without resetting them repeats
    ''' their definitions. MySubTotalMeasures receives the percent member names and must be
    ''' non-Nothing whenever MyMeasures has items.
    ''' </summary>
    Public Overridable Function PrepareSubTotalMdxCommand1(Optional ByVal AxisIndex As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined, Optional ByRef MyMeasures As GarroTix.Strings.CPStrings = Nothing, Optional ByRef MySubTotalMeasures As GarroTix.Strings.CPStrings = Nothing) As String
        Dim bOptimize As Boolean = False
        Dim i As Integer = 0

        Dim vSelectClause As String = String.Empty

        ' The condition is the constant False, so the check-box extraction is the one that runs.
        ' Both extractions happen before the emptiness test so that mvarParserHeirarchies reflects
        ' the current selection.
        If (False) Then
            Call ExtractHeirarchies()
            Call ExtractMembers()
        Else
            Call ExtractHeirarchies_CheckBoxes()
            Call ExtractMembers()
        End If
        '********************************************************************
        If mvarParserHeirarchies Is Nothing Then Return vSelectClause
        If mvarParserHeirarchies.Count <= 0 Then Return vSelectClause

        ' Writes the opener. The columns axis starts the SELECT, and the rows axis starts with a
        ' comma to follow it. The order Filter, Distinct, then functions matters because the
        ' closing block near the end shuts them in reverse.
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined
            Case ParserAxisIndex.AxisIndexColumns
                vSelectClause = vSelectClause & "SELECT |"
                If IsNullableAxis = True Then vSelectClause = vSelectClause & "NON EMPTY|"
                If mvarMemberPropertyFilterClause <> "" Then vSelectClause = vSelectClause & "Filter|(|"
                If EnableDistinctMembers = True Then vSelectClause = vSelectClause & "Distinct|(|"
                If Not ParserFunctions Is Nothing Then
                    If ParserFunctions.Count > 0 Then
                        ' Walking backwards makes the last function in the list the outermost
                        ' wrapper and item 0 the innermost. Generate is skipped because this
                        ' method writes its own Generate nesting below.
                        For i = Me.ParserFunctions.Count - 1 To 0 Step -1
                            If Me.ParserFunctions.Item(i).FunctionIsLocal = False Then
                                If Me.ParserFunctions.Item(i).FunctionName <> "Generate" Then
                                    vSelectClause = vSelectClause & Me.ParserFunctions.Item(i).FunctionName & "|(|"
                                End If
                            End If
                        Next
                    End If
                End If
            Case ParserAxisIndex.AxisIndexRows
                vSelectClause = vSelectClause & ",|"
                If IsNullableAxis = True Then vSelectClause = vSelectClause & "NON EMPTY|"
                If mvarMemberPropertyFilterClause <> "" Then vSelectClause = vSelectClause & "Filter|(|"
                If EnableDistinctMembers = True Then vSelectClause = vSelectClause & "Distinct|(|"
                If Not ParserFunctions Is Nothing Then
                    If ParserFunctions.Count > 0 Then
                        For i = Me.ParserFunctions.Count - 1 To 0 Step -1
                            If Me.ParserFunctions.Item(i).FunctionIsLocal = False Then
                                ' The rows axis also leaves out Contribution and SubTotals, so
                                ' these wrap only a columns axis.
                                If Me.ParserFunctions.Item(i).FunctionName <> "Contribution" And Me.ParserFunctions.Item(i).FunctionName <> "SubTotals" And Me.ParserFunctions.Item(i).FunctionName <> "Generate" Then
                                    vSelectClause = vSelectClause & Me.ParserFunctions.Item(i).FunctionName & "|(|"
                                End If
                            End If
                        Next
                    End If
                End If
            ' The filter axis gets only "WHERE" and no closers later. An undefined axis gets no
            ' opener at all, which the three-plus-hierarchy branch later compensates for.
            Case ParserAxisIndex.AxisIndexFilter
                vSelectClause = vSelectClause & "WHERE |"
        End Select
        '********************************************************************
        If mvarParserHeirarchies.Count > 0 Then

            Dim uniSubTotalSetNames As New List(Of String)
            Dim uniSubTotalSetName As String = String.Empty


            Dim tmpCPHeirarchy As CPHeirarchy
            uniSubTotalSetName = String.Empty
            ' When CPHeirarchies has items, a matching CPHeirarchy supplies the set text through
            ' the hierarchy's own GetHeirarchyCommand. A hierarchy without a match falls back to
            ' the designer's GetHeirarchyCommand wrapped in braces.
            If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                For Each SetParserHeirarchy As ParserHeirarchy In mvarParserHeirarchies

                    uniSubTotalSetName = String.Empty
                    tmpCPHeirarchy = Me.GetCPHierarchy(SetParserHeirarchy)
                    If Not tmpCPHeirarchy Is Nothing Then
                        uniSubTotalSetName &= SetParserHeirarchy.GetHeirarchyCommand(tmpCPHeirarchy)
                    Else
                        uniSubTotalSetName &= "{|"
                        uniSubTotalSetName &= Me.GetHeirarchyCommand(SetParserHeirarchy)
                        uniSubTotalSetName &= "}|"
                    End If
                    ' Only non-empty texts are kept. The brace fallback is never empty, but a
                    ' matched CPHeirarchy can yield "", which makes the list shorter than the
                    ' hierarchy count and skips both set-generation blocks below.
                    If Not uniSubTotalSetName.Equals(String.Empty) Then uniSubTotalSetNames.Add(uniSubTotalSetName)
                Next

            Else
                For Each SetParserHeirarchy As ParserHeirarchy In mvarParserHeirarchies

                    uniSubTotalSetName = String.Empty

                    uniSubTotalSetName &= "{|"
                    uniSubTotalSetName &= Me.GetHeirarchyCommand(SetParserHeirarchy)
                    uniSubTotalSetName &= "}|"
                    If Not uniSubTotalSetName.Equals(String.Empty) Then uniSubTotalSetNames.Add(uniSubTotalSetName)
                Next
            End If



            ' Case of exactly one hierarchy whose set text was produced.
            If uniSubTotalSetNames.Count = 1 AndAlso mvarParserHeirarchies.Count = uniSubTotalSetNames.Count Then
                'Only one CPHeirarchy, we generate one set
                Dim uniSubTotalSetCommand As String

                Dim h As Integer = 0

                For Each SetParserHeirarchy As ParserHeirarchy In mvarParserHeirarchies
                    uniSubTotalSetCommand = String.Empty
                    ' Set names are positional: the hierarchy at index h gets "[Dim h+1]|", so the
                    ' third one is "[Dim 3]|". The AGGREGATE reference and the select assembly
                    ' below depend on this numbering.
                    SetParserHeirarchy.SubTotalSetName = "[Dim " & (h + 1).ToString & "]|"
                    uniSubTotalSetCommand &= "SET|"
                    uniSubTotalSetCommand &= SetParserHeirarchy.SubTotalSetName
                    uniSubTotalSetCommand &= "AS|"
                    ' The set body is quoted, giving tokens like SET|[Dim 1]||AS|'|{|...|}||'||.
                    uniSubTotalSetCommand &= "'|" & uniSubTotalSetNames(h) & "|'|"
                    uniSubTotalSetCommand &= "|"

                    ' h starts at 0 and only grows, so this always holds and the lone hierarchy
                    ' always gets its Sub Total member.
                    If h >= 0 Then
                        Dim uniWithSum As String = String.Empty
                        ' Defines Unique.[Sub Total] as 'AGGREGATE({[Dim n]})', so the subtotal
                        ' aggregates exactly the members of that hierarchy's own set.
                        uniWithSum &= "MEMBER|"
                        uniWithSum &= SetParserHeirarchy.UniqueName & ".[Sub Total]|"
                        uniWithSum &= "AS|"
                        uniWithSum &= "'|"
                        uniWithSum &= "AGGREGATE|"
                        uniWithSum &= "(|"
                        uniWithSum &= "{[Dim " & (h + 1).ToString & "]}|"
                        uniWithSum &= ")|"
                        uniWithSum &= "'|"
                        Me.mvarWithMemberClause &= uniWithSum
                        '----------------------------------------------------------
                        If h = Me.mvarParserHeirarchies.Count - 1 AndAlso Not MyMeasures Is Nothing AndAlso MyMeasures.Count > 0 Then
                            'megnezzuk hogy az utolso koviten vagyunk e
                            Dim cnt As Integer = 1
                            Dim uniWithPercent As String = String.Empty
                            Dim uniMeasure As String = String.Empty
                            Dim uniMeasureX As String = String.Empty
                            ' With one hierarchy, h is 0 and equals Count-1, so every measure gets
                            ' a percent member against this hierarchy's Sub Total.
                            For Each uniMeasure In MyMeasures
                                uniWithPercent = String.Empty
                                ' Derives the display part of the member name. The measures prefix
                                ' is removed, "]]" is parked behind a placeholder, and ".[" and
                                ' "]" are dropped before "]]" is restored. For example, prefix &
                                ' ".[Net]]x]" becomes ".[Net]]x]", then "Net]]x".
                                uniMeasureX = Replace(uniMeasure, Me.measuresHUN, "", 1, -1, CompareMethod.Binary)
                                uniMeasureX = Replace(uniMeasureX, "]]", "blablajojjoj", 1, -1, CompareMethod.Binary)
                                uniMeasureX = Replace(uniMeasureX, ".[", "", 1, -1, CompareMethod.Binary)
                                uniMeasureX = Replace(uniMeasureX, "]", "", 1, -1, CompareMethod.Binary)
                                uniMeasureX = Replace(uniMeasureX, "blablajojjoj", "]]", 1, -1, CompareMethod.Binary)
                                uniWithPercent &= "MEMBER|"
                                uniWithPercent &= Me.measuresHUN & ".[% in G " & uniMeasureX & "]|"
                                uniWithPercent &= "AS|"
                                uniWithPercent &= "'|"
                                ' The formula divides the measure by the tuple (Sub Total,
                                ' measure), so each cell shows its share of the hierarchy's
                                ' subtotal and is formatted as Percent.
                                uniWithPercent &= uniMeasure & "|"
                                uniWithPercent &= "/|"
                                uniWithPercent &= "(|"
                                uniWithPercent &= SetParserHeirarchy.UniqueName & ".[Sub Total]|"
                                uniWithPercent &= ",|"
                                uniWithPercent &= uniMeasure & "|"
                                uniWithPercent &= ")"
                                uniWithPercent &= "'|"
                                uniWithPercent &= ","
                                uniWithPercent &= "FORMAT_STRING = 'Percent'|"
                                Me.mvarWithMemberClause &= uniWithPercent
                                ' Records the new member name, trailing separator included, in
                                ' exactly the spelling used in the WITH MEMBER definition.
                                MySubTotalMeasures.Add(Me.measuresHUN & ".[% in G " & uniMeasureX & "]|")
                                cnt += 1
                            Next
                        End If
                        '----------------------------------------------------------
                    End If
                    ' The SET text goes into a separate accumulator from the MEMBER text, so the
                    ' order of the two appends does not matter here.
                    Me.mvarWithSetClause &= uniSubTotalSetCommand
                    h += 1
                Next
            End If

            ' Case of several hierarchies, all of which produced set text.
            If uniSubTotalSetNames.Count > 1 AndAlso mvarParserHeirarchies.Count = uniSubTotalSetNames.Count Then
                'More than one CPHeirarchies, we have to generate several CPHeirarchies
                Dim uniSubTotalSetCommand As String

                Dim h As Integer = 0

                For Each SetParserHeirarchy As ParserHeirarchy In mvarParserHeirarchies
                    uniSubTotalSetCommand = String.Empty
                    ' Same positional naming as the single case; the index here also serves as the
                    ' position in uniSubTotalSetNames.
                    SetParserHeirarchy.SubTotalSetName = "[Dim " & (h + 1).ToString & "]|"
                    uniSubTotalSetCommand &= "SET|"
                    uniSubTotalSetCommand &= SetParserHeirarchy.SubTotalSetName
                    uniSubTotalSetCommand &= "AS|"
                    uniSubTotalSetCommand &= "'|" & uniSubTotalSetNames(h) & "|'|"
                    uniSubTotalSetCommand &= "|"

                    ' The first hierarchy gets a set but no Sub Total member. The select assembly
                    ' below never references index 0's Sub Total once there are two or more
                    ' hierarchies.
                    If h > 0 Then
                        Dim uniWithSum As String = String.Empty
                        uniWithSum &= "MEMBER|"
                        uniWithSum &= SetParserHeirarchy.UniqueName & ".[Sub Total]|"
                        uniWithSum &= "AS|"
                        uniWithSum &= "'|"
                        uniWithSum &= "AGGREGATE|"
                        uniWithSum &= "(|"
                        uniWithSum &= "{[Dim " & (h + 1).ToString & "]}|"
                        uniWithSum &= ")|"
                        uniWithSum &= "'|"
                        Me.mvarWithMemberClause &= uniWithSum

                        ' Percent members are made only against the last hierarchy's Sub Total.
                        ' For example, three hierarchies and two measures give Sub Total members
                        ' for indexes 1 and 2, plus two percent members dividing by index 2's Sub
                        ' Total.
                        If h = Me.mvarParserHeirarchies.Count - 1 AndAlso Not MyMeasures Is Nothing AndAlso MyMeasures.Count > 0 Then
                            'megnezzuk hogy az utolso koviten vagyunk e
                            Dim cnt As Integer = 1
                            Dim uniWithPercent As String = String.Empty
                            Dim uniMeasure As String = String.Empty
                            Dim uniMeasureX As String = String.Empty
                            For Each uniMeasure In MyMeasures
                                uniWithPercent = String.Empty
                                uniMeasureX = Replace(uniMeasure, Me.measuresHUN, "", 1, -1, CompareMethod.Binary)
                                uniMeasureX = Replace(uniMeasureX, "]]", "blablajojjoj", 1, -1, CompareMethod.Binary)
                                uniMeasureX = Replace(uniMeasureX, ".[", "", 1, -1, CompareMethod.Binary)
                                uniMeasureX = Replace(uniMeasureX, "]", "", 1, -1, CompareMethod.Binary)
                                uniMeasureX = Replace(uniMeasureX, "blablajojjoj", "]]", 1, -1, CompareMethod.Binary)
                                uniWithPercent &= "MEMBER|"
                                uniWithPercent &= Me.measuresHUN & ".[% in G " & uniMeasureX & "]|"
                                uniWithPercent &= "AS|"
                                uniWithPercent &= "'|"
                                uniWithPercent &= uniMeasure & "|"
                                uniWithPercent &= "/|"
                                uniWithPercent &= "(|"
                                uniWithPercent &= SetParserHeirarchy.UniqueName & ".[Sub Total]|"
                                uniWithPercent &= ",|"
                                uniWithPercent &= uniMeasure & "|"
                                uniWithPercent &= ")"
                                uniWithPercent &= "'|"
                                uniWithPercent &= ","
                                uniWithPercent &= "FORMAT_STRING = 'Percent'|"
                                Me.mvarWithMemberClause &= uniWithPercent
                                MySubTotalMeasures.Add(Me.measuresHUN & ".[% in G " & uniMeasureX & "]|")
                                cnt += 1
                            Next
                        End If
                    End If

                    ' Each hierarchy's SET is appended in index order, so [Dim 1] precedes [Dim 2]
                    ' in the WITH text.
                    Me.mvarWithSetClause &= uniSubTotalSetCommand

                    h += 1
                Next
            End If

        End If

        ' Assembly reads SubTotalSetName, which the blocks above set. If the set lists were
        ' skipped, it holds whatever value the hierarchy already had.
        Dim MaxCount As Integer = mvarParserHeirarchies.Count
        If MaxCount = 1 Then
            For i = 0 To mvarParserHeirarchies.Count - 1
                If i = 0 Then
                    ' One hierarchy yields {[Dim 1], U.[Sub Total]}: the set's members followed by
                    ' the subtotal. The i = 1 branch cannot run when the count is 1.
                    vSelectClause &= "{|" & mvarParserHeirarchies(i).SubTotalSetName & "|"
                    vSelectClause &= ",|"
                    vSelectClause &= mvarParserHeirarchies(i).UniqueName & ".[Sub Total]|"
                    vSelectClause &= "}|"
                End If
                If i = 1 Then
                    vSelectClause &= "{|" & mvarParserHeirarchies(i).SubTotalSetName & "|"
                    vSelectClause &= ",|"
                    vSelectClause &= mvarParserHeirarchies(i).UniqueName & ".[Sub Total]|"
                    vSelectClause &= "}|"
                End If
            Next
        ElseIf MaxCount = 2 Then
            ' Two hierarchies yield Generate({[Dim 1]}, CrossJoin({U0.CurrentMember}, {[Dim 2],
            ' U1.[Sub Total]})). Each first-level member is paired with the second set plus its
            ' subtotal.
            vSelectClause &= "Generate|"
            vSelectClause &= "(|"
            For i = 0 To mvarParserHeirarchies.Count - 1
                If i = 0 Then
                    vSelectClause &= "{|" & mvarParserHeirarchies(i).SubTotalSetName & "|"
                    vSelectClause &= "}|"
                    vSelectClause &= ",|"
                    vSelectClause &= "CrossJoin|"
                    vSelectClause &= "(|"
                    vSelectClause &= "{|" & mvarParserHeirarchies(i).UniqueName & ".CurrentMember|"
                    vSelectClause &= "}|"
                    vSelectClause &= ",|"
                End If
                If i = 1 Then
                    vSelectClause &= "{|" & mvarParserHeirarchies(i).SubTotalSetName & "|"
                    vSelectClause &= ",|"
                    vSelectClause &= mvarParserHeirarchies(i).UniqueName & ".[Sub Total]|"
                    vSelectClause &= "}|"
                End If
            Next
            vSelectClause &= ")|"
            vSelectClause &= ")|"
        ElseIf MaxCount > 2 Then
            ' When the axis wrote no opener, a comma and NON EMPTY are supplied so the fragment
            ' still starts like a rows axis.
            If vSelectClause = String.Empty Then vSelectClause = ",|NON EMPTY |"
            ' Opens Count-1 Generate calls. For example, 4 hierarchies open 3, and the loop below
            ' closes them all.
            For i = 0 To mvarParserHeirarchies.Count - 2
                vSelectClause &= "Generate|"
                vSelectClause &= "(|"
            Next

            Dim j As Integer = 0
            ' Trace for 3 hierarchies: Generate(Generate({[Dim 1]}, CrossJoin({U0.CM},{[Dim
            ' 2],U1.[Sub Total]})), CrossJoin(CrossJoin({U0.CM},{U1.CM}), {[Dim 3],U2.[Sub
            ' Total]}))). Here CM stands for CurrentMember.
            For i = 0 To mvarParserHeirarchies.Count - 3
                ' Only the first pass writes the innermost Generate, and its two closing
                ' parentheses shut CrossJoin and that Generate.
                If i = 0 Then
                    vSelectClause &= "{|" & mvarParserHeirarchies(i).SubTotalSetName & "|"
                    vSelectClause &= "}|"
                    vSelectClause &= ",|"
                    vSelectClause &= "CrossJoin|"
                    vSelectClause &= "(|"
                    vSelectClause &= "{|" & mvarParserHeirarchies(i).UniqueName & ".CurrentMember|"
                    vSelectClause &= "}|"
                    vSelectClause &= ",|"
                    vSelectClause &= "{|" + mvarParserHeirarchies(i + 1).SubTotalSetName & "|"
                    vSelectClause &= ",|"
                    vSelectClause &= mvarParserHeirarchies(i + 1).UniqueName & ".[Sub Total]|"
                    vSelectClause &= "}|"
                    vSelectClause &= ")|"
                    vSelectClause &= ")|"
                End If

                vSelectClause &= ",|"
                ' Opens two CrossJoin calls. The inner one closes after the current members, and
                ' the outer one closes after the next set.
                For j = 0 To 1
                    vSelectClause &= "CrossJoin|"
                    vSelectClause &= "(|"
                Next
                ' Lists the current members of hierarchies 0 through i+1, so each level carries
                ' every outer member that Generate is iterating.
                For j = 0 To i + 1
                    vSelectClause &= "{|" & mvarParserHeirarchies(j).UniqueName & ".CurrentMember|"
                    vSelectClause &= "}|"
                    If j = i + 1 Then
                        vSelectClause &= ")|"
                    Else
                        vSelectClause &= ",|"
                    End If
                Next
                ' Runs exactly once with j = i+1. It adds hierarchy i+2's set and Sub Total,
                ' closes the outer CrossJoin, then closes one Generate, which keeps opened and
                ' closed Generate calls equal.
                For j = i + 1 To i + 1
                    vSelectClause &= ",|"
                    vSelectClause &= "{|" & mvarParserHeirarchies(j + 1).SubTotalSetName & "|"
                    vSelectClause &= ",|"
                    vSelectClause &= mvarParserHeirarchies(j + 1).UniqueName & ".[Sub Total]|"
                    vSelectClause &= "}|"
                    vSelectClause &= ")|"
                    vSelectClause &= ")|"
                Next
            Next


        End If
        '********************************************************************
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined
            ' Closes the columns axis in reverse of its opener. GetSetFunctionsMDX reworks the
            ' fragment whenever ParserFunctions exists. Then come the Distinct closer, the Filter
            ' condition and parenthesis, any member property clause, and the axis 0 label.
            Case ParserAxisIndex.AxisIndexColumns
                If Not Me.ParserFunctions Is Nothing Then
                    vSelectClause = Me.GetSetFunctionsMDX(vSelectClause)
                End If
                If EnableDistinctMembers = True Then vSelectClause &= "|)|"
                If mvarMemberPropertyFilterClause <> "" Then
                    vSelectClause &= ", |"
                    vSelectClause &= mvarMemberPropertyFilterClause & "|)"
                End If
                If mvarMemberPropertyClause <> "" Then
                    vSelectClause &= mvarMemberPropertyClause
                End If
                vSelectClause &= "ON AXIS(0) |"
            ' The rows axis closes the same way but is placed on axis 1.
            Case ParserAxisIndex.AxisIndexRows
                If Not Me.ParserFunctions Is Nothing Then
                    vSelectClause = Me.GetSetFunctionsMDX(vSelectClause)
                End If
                If EnableDistinctMembers = True Then vSelectClause &= "|)|"
                If mvarMemberPropertyFilterClause <> "" Then
                    vSelectClause &= ", |"
                    vSelectClause &= mvarMemberPropertyFilterClause & "|)"
                End If
                If mvarMemberPropertyClause <> "" Then
                    vSelectClause &= mvarMemberPropertyClause
                End If
                vSelectClause &= "ON AXIS(1) |"

            ' Filter and undefined axes get no closing text.
            Case ParserAxisIndex.AxisIndexFilter
        End Select
        '********************************************************************
        mvarSelectClause = Me.OptimizeMdxCommand(vSelectClause)
        bOptimize = True
        '********************************************************************
        Dim MDX As String = mvarWithSetClause & mvarWithMemberClause
        ' The returned text uses the fragment before optimization, while the optimized copy stays
        ' only in mvarSelectClause. The marker separates the fragment from the WITH SET text,
        ' which is followed by the WITH MEMBER text.
        vSelectClause &= "CPH19620620CPH" & MDX
        '********************************************************************
        Return vSelectClause
    End Function

#End Region

End Class
