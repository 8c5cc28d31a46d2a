' Builds subtotal MDX for the designer's selected hierarchies as text whose tokens are separated
' by the pipe character. Both methods first refresh hierarchies and members. They then emit an
' optional axis prefix: function wrappers, NON EMPTY, Filter or Distinct for axis 1, or WHERE for
' axis 2. Next they give each hierarchy a numbered named set plus, where the branch allows, an
' aggregated [Sub Total] member, and append those definitions to the shared mvarWithSetClause and
' mvarWithMemberClause fields. The axis body nests Generate over the sets so each group is
' followed by its subtotal, and percentage-of-subtotal measures are added for the measures passed
' in. The optimized axis text lands in mvarSelectClause; PrepareSubTotalMdxCommandNECJ1 also
' returns it with the WITH definitions attached, while PrepareSubTotalMdxCommand only returns a
' flag.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


Partial Public Class ParserDesigner


    ''' <summary>
    ''' Returns pipe-delimited axis text, or an empty string when no hierarchies are extracted.
    ''' AxisIndex 1 yields a rows clause ending in ON AXIS(1), and 2 yields a WHERE prefix. Any
    ''' other value yields just the set expression, seeded with a comma and NON EMPTY when there are
    ''' more than two hierarchies. MyMeasures supplies measures for percentage members on the last
    ''' hierarchy, and their names are appended to MySubTotalMeasures when it is given.
    ''' </summary>
    Public Overridable Function PrepareSubTotalMdxCommandNECJ1(Optional ByVal AxisIndex As ParserAxisIndex = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.AxisIndexUndefined, Optional ByRef MyMeasures As GarroTix.Strings.CPStrings = Nothing, Optional ByRef MySubTotalMeasures As GarroTix.Strings.CPStrings = Nothing) As String

        Dim WithString As String
        Dim IsSubTotalRequest As Boolean = False
        Dim MDX As String = String.Empty

        ' mvarParserHeirarchies is read right after these calls, so hierarchies and members must
        ' be extracted before anything is built; UseCheckBoxes only selects which hierarchy
        ' extraction runs.
        If UseCheckBoxes = False Then
            Me.ExtractHeirarchies()
            Me.ExtractMembers()
        Else
            Me.ExtractHeirarchies_CheckBoxes()
            Me.ExtractMembers()
        End If

        ' With no hierarchies the method returns the empty string before touching any WITH field
        ' or mvarSelectClause.
        If mvarParserHeirarchies Is Nothing Then Return MDX
        If mvarParserHeirarchies.Count <= 0 Then Return MDX

        ' Axis 1 opens wrapper calls here whose closing text is added after the body near the end
        ' of the method, so the opening and closing blocks must stay in step.
        Select Case AxisIndex
            Case 1
                MDX &= ",|"

                If IsNullableAxis = True Then
                    MDX &= "NON EMPTY|"
                End If
                If mvarMemberPropertyFilterClause <> "" Then
                    MDX &= "Filter|(|"
                End If

                If Me.EnableDistinctMembers = True Then
                    MDX &= "Distinct|(|"
                End If

                If Not ParserFunctions Is Nothing Then
                    If ParserFunctions.Count > 0 Then
                        Dim i As Integer
                        ' Functions are opened in reverse list order, so the first entry in
                        ' ParserFunctions ends up innermost. Local functions and the names
                        ' Contribution, SubTotals and Generate are not wrapped around the axis
                        ' here.
                        For i = ParserFunctions.Count - 1 To 0 Step -1
                            If ParserFunctions.Item(i).FunctionIsLocal = False Then
                                If Not ((ParserFunctions.Item(i).FunctionName = "Contribution") Or (ParserFunctions.Item(i).FunctionName = "SubTotals") Or (ParserFunctions.Item(i).FunctionName = "Generate")) Then
                                    MDX &= ParserFunctions.Item(i).FunctionName & "|(|"
                                End If
                            End If
                        Next

                    End If
                End If
            Case 2
                ' For the slicer only the keyword is emitted; no closing text is added for axis 2
                ' at the end.
                MDX &= "WHERE |"
        End Select

        If mvarParserHeirarchies.Count > 0 Then
            ' ColHeirarchies holds one set expression per hierarchy in the same order as
            ' mvarParserHeirarchies, so index cnt below pairs each hierarchy with its own
            ' expression.
            Dim ColHeirarchies As New List(Of String)
            Dim SubTotalString As String = String.Empty

            SubTotalString = String.Empty
            ' When CPHeirarchies has entries, a matching CPHeirarchy lets the hierarchy build its
            ' own command. Otherwise, or when no match is found, the designer's
            ' GetHeirarchyCommand output is wrapped in braces to form a set.
            If Not Me.CPHeirarchies Is Nothing AndAlso Me.CPHeirarchies.Count > 0 Then


                For Each HeirarchyItem As ParserHeirarchy In mvarParserHeirarchies

                    SubTotalString = String.Empty
                    Dim TmpHeirarchy As CPHeirarchy = Me.GetCPHierarchy(HeirarchyItem)
                    If Not TmpHeirarchy Is Nothing Then
                        SubTotalString &= HeirarchyItem.GetHeirarchyCommand(TmpHeirarchy)
                    Else
                        SubTotalString &= "{|"
                        SubTotalString &= Me.GetHeirarchyCommand(HeirarchyItem)
                        SubTotalString &= "}|"
                    End If


                    ' Only an empty result from the CPHeirarchy path can be skipped here; a
                    ' skipped entry makes the two counts differ, and then neither WITH branch
                    ' below generates definitions.
                    If Not SubTotalString.Equals(String.Empty) Then
                        ColHeirarchies.Add(SubTotalString)
                    End If
                Next
            Else
                For Each HeirarchyItem As ParserHeirarchy In mvarParserHeirarchies


                    ' The added braces mean this string is never empty, so every hierarchy gets an
                    ' entry on this path.
                    SubTotalString = String.Empty
                    SubTotalString &= "{|"
                    SubTotalString &= Me.GetHeirarchyCommand(HeirarchyItem)
                    SubTotalString &= "}|"
                    If Not SubTotalString.Equals(String.Empty) Then
                        ColHeirarchies.Add(SubTotalString)
                    End If
                Next

            End If


            ' Single-hierarchy case: the one set becomes [Dim 1] and, unlike the multi-hierarchy
            ' branch, it also gets a [Sub Total] member, because the test below holds for cnt = 0.
            If ColHeirarchies.Count = 1 AndAlso mvarParserHeirarchies.Count = ColHeirarchies.Count Then
                Dim cnt As Integer = 0
                For Each HeirarchyItem As ParserHeirarchy In mvarParserHeirarchies

                    WithString = String.Empty
                    ' SubTotalSetName is stored on the hierarchy because the axis body later
                    ' refers to the sets through it; numbering is 1-based by position, e.g. the
                    ' third hierarchy gets [Dim 3].
                    HeirarchyItem.SubTotalSetName = "[Dim " & (cnt + 1).ToString & "]|"
                    WithString &= "SET|"
                    WithString &= HeirarchyItem.SubTotalSetName
                    WithString &= "AS|"
                    ' The set expression is wrapped in single quotes, giving SET [Dim n] AS '
                    ' expression ' in tokens.
                    WithString &= "'|" & ColHeirarchies.Item(cnt) & "|'|"
                    WithString &= "|"

                    If cnt >= 0 Then

                        Dim tmpWithMember As String = String.Empty
                        tmpWithMember &= "MEMBER|"
                        ' The calculated member is placed in the hierarchy itself under the name
                        ' [Sub Total] and aggregates the whole named set, so it carries the total
                        ' for that group.
                        tmpWithMember &= HeirarchyItem.UniqueName & ".[Sub Total]|"
                        tmpWithMember &= "AS|"
                        tmpWithMember &= "'|"

                        tmpWithMember &= "AGGREGATE|"

                        tmpWithMember &= "(|"

                        ' The set name is rebuilt from cnt rather than read from SubTotalSetName,
                        ' so it matches the [Dim n] defined above but without the trailing pipe.
                        tmpWithMember &= "{[Dim " & (cnt + 1).ToString & "]}|"
                        tmpWithMember &= ")|"

                        tmpWithMember &= "'|"


                        Me.mvarWithMemberClause &= tmpWithMember

                        ' Percentage measures are created once, while handling the last hierarchy,
                        ' whose [Sub Total] is their denominator; in this branch that hierarchy is
                        ' also the first and only one.
                        If cnt = mvarParserHeirarchies.Count - 1 AndAlso Not MyMeasures Is Nothing AndAlso MyMeasures.Count > 0 Then
                            Dim cntMembers As Integer = 1
                            For Each NewMember As String In MyMeasures

                                Dim NewMemberName As String = String.Empty

                                NewMemberName &= "MEMBER|"
                                NewMemberName &= Me.measuresHUN


                                Dim NewMemberShort As String

                                ' The short name drops the measuresHUN prefix and bracket syntax
                                ' but keeps escaped ]] pairs, which are swapped for a placeholder
                                ' before single brackets are removed and restored afterwards. For
                                ' a measure written as measuresHUN followed by .[Sales], the steps
                                ' give .[Sales], then Sales], then Sales, so the new member is
                                ' named [% in G Sales].
                                NewMemberShort = Replace(NewMember, Me.measuresHUN, "", 1, -1)
                                NewMemberShort = Replace(NewMemberShort, "]]", "blablajojjoj", 1, -1)
                                NewMemberShort = Replace(NewMemberShort, ".[", "", 1, -1)
                                NewMemberShort = Replace(NewMemberShort, "]", "", 1, -1)
                                NewMemberShort = Replace(NewMemberShort, "blablajojjoj", "]]", 1, -1)

                                NewMemberName &= ".[% in G " & NewMemberShort & "]|"
                                NewMemberName &= "AS|"
                                NewMemberName &= "'|"

                                ' The value is the measure at the current cell divided by the
                                ' tuple of the hierarchy's [Sub Total] with the same measure, i.e.
                                ' the cell's share of its group total, formatted as a percent.
                                NewMemberName &= NewMember & "|"
                                NewMemberName &= "/|"
                                NewMemberName &= "(|"
                                NewMemberName &= HeirarchyItem.UniqueName & ".[Sub Total]|"
                                NewMemberName &= ",|"
                                NewMemberName &= NewMember & "|"
                                NewMemberName &= ")"
                                NewMemberName &= "'|"
                                NewMemberName &= ","
                                NewMemberName &= "FORMAT_STRING = 'Percent'|"

                                Me.mvarWithMemberClause &= NewMemberName
                                ' The generated name is reported back through MySubTotalMeasures
                                ' in the same order as MyMeasures.
                                If Not MySubTotalMeasures Is Nothing Then MySubTotalMeasures.Add(Me.measuresHUN & ".[% in G " & NewMemberShort & "]|")

                                cntMembers += 1
                            Next
                        End If

                    End If
                    ' Set and member definitions go to separate fields; at the end they are
                    ' concatenated with all sets first, followed by the members that aggregate
                    ' them.
                    Me.mvarWithSetClause &= WithString

                    cnt += 1

                Next
            End If
            ' Multi-hierarchy case: every hierarchy gets a set, but a [Sub Total] member only from
            ' the second hierarchy on (Cnt > 0), since the first set drives the outer Generate and
            ' its subtotal is never used in the body. With three hierarchies, [Dim 1] to [Dim 3]
            ' are defined and [Sub Total] members are added for the second and third.
            If ColHeirarchies.Count > 1 AndAlso mvarParserHeirarchies.Count = ColHeirarchies.Count Then
                Dim Cnt As Integer = 0


                For Each HeirarchyItem As ParserHeirarchy In mvarParserHeirarchies


                    WithString = String.Empty
                    HeirarchyItem.SubTotalSetName = "[Dim " & (Cnt + 1).ToString & "]|"
                    WithString &= "SET|"
                    WithString &= HeirarchyItem.SubTotalSetName
                    WithString &= "AS|"
                    WithString &= "'|" & ColHeirarchies.Item(Cnt) & "|'|"
                    WithString &= "|"

                    If Cnt > 0 Then
                        Dim tmpWithMember As String = String.Empty
                        tmpWithMember &= "MEMBER|"
                        tmpWithMember &= HeirarchyItem.UniqueName & ".[Sub Total]|"
                        tmpWithMember &= "AS|"
                        tmpWithMember &= "'|"

                        tmpWithMember &= "AGGREGATE|"

                        tmpWithMember &= "(|"

                        tmpWithMember &= "{[Dim " & (Cnt + 1).ToString & "]}|"
                        tmpWithMember &= ")|"

                        tmpWithMember &= "'|"


                        Me.mvarWithMemberClause &= tmpWithMember
                        ' Only the last hierarchy's [Sub Total] serves as the denominator, so the
                        ' percentages are shares of the innermost group.
                        If Cnt = mvarParserHeirarchies.Count - 1 AndAlso Not MyMeasures Is Nothing AndAlso MyMeasures.Count > 0 Then
                            Dim cntMembers As Integer = 1
                            For Each NewMember As String In MyMeasures

                                Dim NewMemberName As String = String.Empty

                                NewMemberName &= "MEMBER|"
                                NewMemberName &= Me.measuresHUN

                                Dim NewMemberShort As String

                                NewMemberShort = Replace(NewMember, Me.measuresHUN, "", 1, -1)
                                NewMemberShort = Replace(NewMemberShort, "]]", "blablajojjoj", 1, -1)
                                NewMemberShort = Replace(NewMemberShort, ".[", "", 1, -1)
                                NewMemberShort = Replace(NewMemberShort, "]", "", 1, -1)
                                NewMemberShort = Replace(NewMemberShort, "blablajojjoj", "]]", 1, -1)

                                NewMemberName &= ".[% in G " & NewMemberShort & "]|"
                                NewMemberName &= "AS|"
                                NewMemberName &= "'|"

                                NewMemberName &= NewMember & "|"
                                NewMemberName &= "/|"
                                NewMemberName &= "(|"
                                NewMemberName &= HeirarchyItem.UniqueName & ".[Sub Total]|"
                                NewMemberName &= ",|"
                                NewMemberName &= NewMember & "|"
                                NewMemberName &= ")"
                                NewMemberName &= "'|"
                                NewMemberName &= ","
                                NewMemberName &= "FORMAT_STRING = 'Percent'|"

                                Me.mvarWithMemberClause &= NewMemberName
                                If Not MySubTotalMeasures Is Nothing Then MySubTotalMeasures.Add(Me.measuresHUN & ".[% in G " & NewMemberShort & "]|")

                                cntMembers += 1
                            Next
                        End If
                    End If
                    Me.mvarWithSetClause &= WithString

                    Cnt += 1
                Next
            End If


        End If

        ' The axis body is chosen by hierarchy count and reads SubTotalSetName, which the WITH
        ' branches above assign only when every hierarchy produced a set expression.
        Select Case mvarParserHeirarchies.Count

            ' One hierarchy yields {[Dim 1], H.[Sub Total]}: the members of the set followed by
            ' their aggregate.
            Case 1

                For i As Integer = 0 To mvarParserHeirarchies.Count - 1

                    If i = 0 Then
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(i).SubTotalSetName & "|"
                        MDX &= ",|"
                        MDX &= mvarParserHeirarchies.Item(i).UniqueName & ".[Sub Total]|"
                        MDX &= "}|"
                    End If
                    If i = 1 Then
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(i).SubTotalSetName & "|"
                        MDX &= ",|"
                        MDX &= mvarParserHeirarchies.Item(i).UniqueName & ".[Sub Total]|"
                        MDX &= "}|"
                    End If
                Next
            ' Two hierarchies: Generate iterates over [Dim 1] and, for each member, cross joins it
            ' with [Dim 2] plus the second hierarchy's [Sub Total]. Each outer member is thus
            ' followed by its detail rows and then its subtotal row, and NonEmptyCrossJoin drops
            ' empty combinations.
            Case 2
                MDX &= "Generate|"
                MDX &= "(|"

                For i As Integer = 0 To mvarParserHeirarchies.Count - 1

                    If i = 0 Then
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(i).SubTotalSetName & "|"
                        MDX &= "}|"
                        MDX &= ",|"
                        MDX &= "NonEmptyCrossJoin|"
                        MDX &= "(|"
                        MDX &= mvarParserHeirarchies.Item(i).UniqueName & ".CurrentMember,|"
                    End If
                    If i = 1 Then
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(i).SubTotalSetName & "|"
                        MDX &= ",|"
                        MDX &= mvarParserHeirarchies.Item(i).UniqueName & ".[Sub Total]|"
                        MDX &= "}|"
                    End If
                Next
                ' Closes the NonEmptyCrossJoin and then the Generate.
                MDX &= ")|"
                MDX &= ")|"
            ' Three or more hierarchies nest Count - 1 Generate calls. If no axis prefix was
            ' emitted, a comma and NON EMPTY are supplied here.
            Case Is > 2
                If MDX = String.Empty Then MDX = ",|NON EMPTY |"
                ' All Generate openings are written first. The i = 0 block closes the innermost
                ' one and every pass closes one more, so Count - 1 get closed in total; for four
                ' hierarchies that is three opened and three closed.
                For i As Integer = 0 To mvarParserHeirarchies.Count - 2
                    MDX &= "Generate|"
                    MDX &= "(|"
                Next
                For i As Integer = 0 To mvarParserHeirarchies.Count - 3
                    ' The innermost Generate follows the two-hierarchy pattern: for each member of
                    ' [Dim 1], cross it with [Dim 2] plus the second [Sub Total].
                    If i = 0 Then
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(i).SubTotalSetName & "|"
                        MDX &= "}|"
                        MDX &= ",|"
                        MDX &= "NonEmptyCrossJoin|"
                        MDX &= "(|"
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(i).UniqueName & ".CurrentMember|"
                        MDX &= "}|"
                        MDX &= ",|"
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(i + 1).SubTotalSetName & "|"
                        MDX &= ",|"
                        MDX &= mvarParserHeirarchies.Item(i + 1).UniqueName & ".[Sub Total]|"
                        MDX &= "}|"
                        MDX &= ")|"
                        MDX &= ")|"
                    End If

                    ' Each pass writes the second argument of the next Generate: current members
                    ' of hierarchies 0 to i + 1 crossed with the next set plus its [Sub Total].
                    ' With three hierarchies the body reads Generate(Generate({[Dim 1]},
                    ' NonEmptyCrossJoin({H0.CurrentMember}, {[Dim 2], H1.[Sub Total]})),
                    ' NonEmptyCrossJoin(NonEmptyCrossJoin({H0.CurrentMember}, {H1.CurrentMember}),
                    ' {[Dim 3], H2.[Sub Total]})).
                    MDX &= ",|"
                    ' Two NonEmptyCrossJoin calls are opened: the inner one gathers the current
                    ' members and is closed by the next loop, and the outer one adds the next set.
                    For j As Integer = 0 To 1
                        MDX &= "NonEmptyCrossJoin|"
                        MDX &= "(|"
                    Next
                    For j As Integer = 0 To i + 1
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(j).UniqueName & ".CurrentMember|"
                        MDX &= "}|"
                        If j <> i + 1 Then
                            MDX &= ",|"
                        Else
                            MDX &= ")|"
                        End If

                    Next
                    ' This loop runs once with j = i + 1, so it addresses hierarchy i + 2, the one
                    ' just after the last current member.
                    For j As Integer = i + 1 To i + 1
                        MDX &= ",|"
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(j + 1).SubTotalSetName & "|"
                        MDX &= ",|"
                        MDX &= mvarParserHeirarchies.Item(j + 1).UniqueName & ".[Sub Total]|"
                        MDX &= "}|"
                        MDX &= ")|"
                        MDX &= ")|"
                    Next
                Next
        End Select

        ' For axis 1 the wrappers close in reverse of their opening order: GetSetFunctionsMDX
        ' receives the body while the function wrappers are innermost, then Distinct closes, then
        ' Filter with its condition. Member properties and the axis keyword follow.
        Select Case AxisIndex
            Case 1

                If Not ParserFunctions Is Nothing Then
                    MDX = GetSetFunctionsMDX(MDX)
                End If
                If Me.EnableDistinctMembers = True Then
                    MDX &= "|)|"
                End If

                If mvarMemberPropertyFilterClause <> "" Then
                    MDX &= ", |" & mvarMemberPropertyFilterClause & "|)"
                End If

                If mvarMemberPropertyClause <> "" Then
                    MDX &= mvarMemberPropertyClause
                End If

                MDX &= "ON AXIS(1) |"
            Case 2

        End Select

        ' mvarSelectClause receives the optimized text before anything else is attached, so it
        ' holds only the axis clause.
        Me.mvarSelectClause = OptimizeMdxCommand(MDX)
        IsSubTotalRequest = True

        ' The returned string is the unoptimized axis text, then a fixed marker, then the full
        ' contents of both WITH fields, which this method appends to but does not reset.
        WithString = mvarWithSetClause & mvarWithMemberClause
        MDX &= "CPH19620620CPH" & WithString

        Return MDX
    End Function

    ''' <summary>
    ''' Builds the same kind of subtotal axis but returns only a flag: False when no hierarchies are
    ''' extracted and True otherwise. The axis text is left in mvarSelectClause and the definitions
    ''' in the WITH fields.
    ''' </summary>
    Public Overridable Function PrepareSubTotalMdxCommand(Optional ByVal AxisIndex As ParserAxisIndex = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.AxisIndexUndefined, Optional ByRef MyMeasures As GarroTix.Strings.CPStrings = Nothing, Optional ByRef MySubTotalMeasures As GarroTix.Strings.CPStrings = Nothing) As Boolean

        Dim WithString As String
        Dim IsSubTotalRequest As Boolean = False
        Dim MDX As String

        If UseCheckBoxes = False Then
            Me.ExtractHeirarchies()
            Me.ExtractMembers()
        Else
            Me.ExtractHeirarchies_CheckBoxes()
            Me.ExtractMembers()
        End If

        If mvarParserHeirarchies Is Nothing Then Return IsSubTotalRequest
        If mvarParserHeirarchies.Count <= 0 Then Return IsSubTotalRequest

        MDX = String.Empty
        Select Case AxisIndex
            Case 1
                MDX &= ",|"

                If IsNullableAxis = True Then
                    MDX &= "NON EMPTY|"
                End If
                If mvarMemberPropertyFilterClause <> "" Then
                    MDX &= "Filter|(|"
                End If

                If Me.EnableDistinctMembers = True Then
                    MDX &= "Distinct|(|"
                End If

                If Not ParserFunctions Is Nothing Then
                    If ParserFunctions.Count > 0 Then
                        Dim i As Integer
                        ' Unlike PrepareSubTotalMdxCommandNECJ1, every non-local function is
                        ' wrapped, including Contribution, SubTotals and Generate.
                        For i = ParserFunctions.Count - 1 To 0 Step -1
                            If ParserFunctions.Item(i).FunctionIsLocal = False Then
                                MDX &= ParserFunctions.Item(i).FunctionName & "|(|"
                            End If
                        Next

                    End If
                End If
            Case 2
                MDX &= "WHERE |"
        End Select

        If mvarParserHeirarchies.Count > 0 Then
            Dim ColHeirarchies As New List(Of String)
            Dim SubTotalString As String = String.Empty

            SubTotalString = String.Empty
            ' Set expressions come from a matching CPHeirarchy when one is available, and
            ' otherwise from braces around GetHeirarchyCommand.
            If Not Me.CPHeirarchies Is Nothing AndAlso Me.CPHeirarchies.Count > 0 Then


                For Each HeirarchyItem As ParserHeirarchy In mvarParserHeirarchies

                    SubTotalString = String.Empty
                    Dim TmpHeirarchy As CPHeirarchy = Me.GetCPHierarchy(HeirarchyItem)
                    If Not TmpHeirarchy Is Nothing Then
                        SubTotalString &= HeirarchyItem.GetHeirarchyCommand(TmpHeirarchy)
                    Else
                        SubTotalString &= "{|"
                        SubTotalString &= Me.GetHeirarchyCommand(HeirarchyItem)
                        SubTotalString &= "}|"
                    End If


                    If Not SubTotalString.Equals(String.Empty) Then
                        ColHeirarchies.Add(SubTotalString)
                    End If
                Next
            Else
                For Each HeirarchyItem As ParserHeirarchy In mvarParserHeirarchies

                    SubTotalString = String.Empty
                    SubTotalString &= "{|"
                    SubTotalString &= Me.GetHeirarchyCommand(HeirarchyItem)
                    SubTotalString &= "}|"
                    If Not SubTotalString.Equals(String.Empty) Then
                        ColHeirarchies.Add(SubTotalString)
                    End If
                Next

            End If


            ' One branch covers every hierarchy count. Because a [Sub Total] member is created
            ' only for Cnt > 0, a single hierarchy gets a set but no [Sub Total] and no percentage
            ' measures.
            If ColHeirarchies.Count > 0 AndAlso mvarParserHeirarchies.Count = ColHeirarchies.Count Then
                Dim Cnt As Integer = 0


                For Each HeirarchyItem As ParserHeirarchy In mvarParserHeirarchies

                    WithString = String.Empty
                    HeirarchyItem.SubTotalSetName = "[Dim " & (Cnt + 1).ToString & "]|"
                    WithString &= "SET|"
                    WithString &= HeirarchyItem.SubTotalSetName
                    WithString &= "AS|"
                    WithString &= "'|" & ColHeirarchies.Item(Cnt) & "|'|"
                    WithString &= "|"

                    If Cnt > 0 Then
                        Dim tmpWithMember As String = String.Empty
                        tmpWithMember &= "MEMBER|"
                        tmpWithMember &= HeirarchyItem.UniqueName & ".[Sub Total]|"
                        tmpWithMember &= "AS|"
                        tmpWithMember &= "'|"

                        tmpWithMember &= "AGGREGATE|"

                        tmpWithMember &= "(|"

                        tmpWithMember &= "{[Dim " & (Cnt + 1).ToString & "]}|"
                        tmpWithMember &= ")|"

                        tmpWithMember &= "'|"

                        Me.mvarWithMemberClause &= tmpWithMember
                        If Cnt = mvarParserHeirarchies.Count - 1 AndAlso Not MyMeasures Is Nothing AndAlso MyMeasures.Count > 0 Then
                            Dim cntMembers As Integer = 1
                            For Each NewMember As String In MyMeasures
                                Dim NewMemberName As String = String.Empty

                                NewMemberName &= "MEMBER|"
                                NewMemberName &= Me.measuresHUN
                                ' Percentage measures here are numbered by position rather than
                                ' named after the source measure: the first entry in MyMeasures
                                ' becomes [Contrib in Group1], the second [Contrib in Group2], and
                                ' so on, with the same share-of-[Sub Total] formula.
                                NewMemberName &= ".[Contrib in Group" & cntMembers.ToString & "]|"
                                NewMemberName &= "AS|"
                                NewMemberName &= "'|"

                                NewMemberName &= NewMember & "|"
                                NewMemberName &= "/|"
                                NewMemberName &= "(|"
                                NewMemberName &= HeirarchyItem.UniqueName & ".[Sub Total]|"
                                NewMemberName &= ",|"
                                NewMemberName &= NewMember & "|"
                                NewMemberName &= ")"
                                NewMemberName &= "'|"
                                NewMemberName &= ","
                                NewMemberName &= "FORMAT_STRING = 'Percent'|"

                                Me.mvarWithMemberClause &= NewMemberName
                                ' Names are reported back in the same order as MyMeasures.
                                MySubTotalMeasures.Add(Me.measuresHUN & ".[Contrib in Group" & cntMembers.ToString & "]|")

                                cntMembers += 1
                            Next
                        End If
                    End If

                    Me.mvarWithSetClause &= WithString

                    Cnt += 1

                Next
            End If

        End If

        ' Only the two-hierarchy case builds an axis body, and it uses CrossJoin rather than
        ' NonEmptyCrossJoin, so empty combinations are kept. For one hierarchy or more than two,
        ' only the prefix and closing text remain.
        Select Case mvarParserHeirarchies.Count
            Case 2
                MDX &= "Generate|"
                MDX &= "(|"


                For i As Integer = 0 To mvarParserHeirarchies.Count - 1

                    If i = 0 Then
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(i).SubTotalSetName & "|"
                        MDX &= "}|"
                        MDX &= ",|"
                        MDX &= "CrossJoin|"
                        MDX &= "(|"
                        MDX &= mvarParserHeirarchies.Item(i).UniqueName & ".CurrentMember,|"
                    End If
                    If i = 1 Then
                        MDX &= "{|"
                        MDX &= mvarParserHeirarchies.Item(i).SubTotalSetName & "|"
                        MDX &= ",|"
                        MDX &= mvarParserHeirarchies.Item(i).UniqueName & ".[Sub Total]|"
                        MDX &= "}|"
                    End If
                Next
                MDX &= ")|"
                MDX &= ")|"
            Case Is > 2

        End Select

        Select Case AxisIndex
            Case 1

                If Not ParserFunctions Is Nothing Then
                    MDX = GetSetFunctionsMDX(MDX)
                End If
                If Me.EnableDistinctMembers = True Then
                    MDX &= "|)|"
                End If

                If mvarMemberPropertyFilterClause <> "" Then
                    MDX &= ", |" & mvarMemberPropertyFilterClause & "|)"
                End If

                If mvarMemberPropertyClause <> "" Then
                    MDX &= mvarMemberPropertyClause
                End If

                MDX &= "ON AXIS(1) |"
            Case 2

        End Select

        ' The axis text reaches callers only through mvarSelectClause, since this method returns a
        ' Boolean.
        Me.mvarSelectClause = OptimizeMdxCommand(MDX)
        IsSubTotalRequest = True

        WithString = mvarWithSetClause & mvarWithMemberClause
        MDX &= "WITH" & WithString

        ' Execution reaches this point only when at least one hierarchy was extracted, and the
        ' flag is True here.
        Return IsSubTotalRequest

    End Function


End Class
