' Builds the MDX text for one axis of a subtotal query and, alongside it, appends the named sets
' and calculated members that the subtotals need to the shared mvarWithSetClause and
' mvarWithMemberClause fields. It first fills the parser hierarchies and members, then runs three
' passes over AxisIndex: opening keywords and function wrappers, the hierarchy body (CrossJoin
' chains on columns, Generate with "[Sub Total]" members on rows), and the matching closers with
' the ON AXIS tag. Between the first two passes it builds a SET "[Dim n]" per hierarchy,
' AGGREGATE-based "[Sub Total]" members and percentage measures, recording each set name on the
' hierarchy so the rows pass can refer to it. The optimized axis text goes to mvarSelectClause.
' SubtotalString gets the raw axis text joined by a literal marker to the accumulated WITH text.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class ParserDesigner

    ''' <summary>
    ''' Prepare the subtotal query list
    ''' </summary>
    Public Overridable Function PrepareSubTotalMdxCommand2(Optional ByVal AxisIndex As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined, Optional ByRef MyMeasures As GarroTix.Strings.CPStrings = Nothing, Optional ByRef MySubTotalMeasures As GarroTix.Strings.CPStrings = Nothing) As Boolean
        ' Cleared first, so an early exit on missing hierarchies leaves SubtotalString empty
        ' rather than holding text from an earlier call.
        SubtotalString = ""
        Dim SubTotalMdxCommand As String = String.Empty
        ' Loop counter reused by every function-opener loop and hierarchy loop below; each loop
        ' resets it, so no value carries over between them.
        Dim ChangeIndex As Integer
        Dim mydireceted As Boolean = False
        If mydireceted = True Then
            ExtractHeirarchies()
            ExtractMembers()
        Else

            ' These calls run before the check on mvarParserHeirarchies below, and every later
            ' step reads the hierarchies they leave behind.
            ExtractHeirarchies_CheckBoxes()
            ExtractMembers()

        End If
        ' The function returns False unless it reaches the end, so a caller can tell when no axis
        ' text was built.
        PrepareSubTotalMdxCommand2 = False
        ' Nothing or an empty collection both end the method here, before any text or WITH clause
        ' is touched.
        If mvarParserHeirarchies Is Nothing Then
            Exit Function
        ElseIf mvarParserHeirarchies.Count <= 0 Then
            Exit Function
        End If
        ' First pass: only the opening tokens of the axis. The closing tokens come in the third
        ' Select Case, in reverse order, so each opener here must have a matching closer there.
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined
            Case ParserAxisIndex.AxisIndexColumns
                ' Every token is followed by a "|" separator. The text is tokenised this way
                ' throughout, and OptimizeMdxCommand receives it in this form.
                SubTotalMdxCommand += "SELECT |"
                If IsNullableAxis Then
                    SubTotalMdxCommand += "NON EMPTY|"
                End If
                ' A non-empty member-property filter wraps the whole axis set in Filter( ... );
                ' its condition and closing bracket are appended near the end of the method.
                If mvarMemberPropertyFilterClause <> "" Then
                    SubTotalMdxCommand += "Filter|(|"
                End If
                'Use the DISTINCT keyword
                If EnableDistinctMembers Then
                    SubTotalMdxCommand += "Distinct|(|"
                End If
                If Not Me.ParserFunctions Is Nothing Then
                    If Me.ParserFunctions.Count > 0 Then
                        ' Walking the list backwards makes the last function the outermost
                        ' wrapper, e.g. functions [F0, F1] give "F1(F0(" around the set.
                        For ChangeIndex = Me.ParserFunctions.Count - 1 To 0 Step -1
                            If Me.ParserFunctions(ChangeIndex).FunctionIsLocal = False Then
                                ' Generate is never opened as a wrapper on the columns axis. Local
                                ' functions are skipped as well.
                                If Me.ParserFunctions(ChangeIndex).FunctionName <> "Generate" Then
                                    SubTotalMdxCommand += Me.ParserFunctions(ChangeIndex).FunctionName & "|(|"
                                End If
                            End If
                        Next
                    End If
                End If
            Case ParserAxisIndex.AxisIndexRows
                ' The rows axis text starts with ",|" because it follows the columns axis text in
                ' one SELECT. The three-or-more rows case below relies on this two-character
                ' prefix.
                SubTotalMdxCommand += ",|"
                If IsNullableAxis Then
                    SubTotalMdxCommand += "NON EMPTY|"
                End If
                If mvarMemberPropertyFilterClause <> "" Then
                    SubTotalMdxCommand += "Filter|(|"
                End If
                'Use the DISTINCT keyword
                If EnableDistinctMembers Then
                    SubTotalMdxCommand += "Distinct|(|"
                End If
                If Not Me.ParserFunctions Is Nothing Then
                    If Me.ParserFunctions.Count > 0 Then
                        For ChangeIndex = Me.ParserFunctions.Count - 1 To 0 Step -1
                            If Me.ParserFunctions(ChangeIndex).FunctionIsLocal = False Then
                                ' On rows, Contribution and SubTotals are left out as wrappers as
                                ' well as Generate, because this method builds the subtotal
                                ' structure itself.
                                If Me.ParserFunctions(ChangeIndex).FunctionName <> "Contribution" And _
                                    Me.ParserFunctions(ChangeIndex).FunctionName <> "SubTotals" And _
                                    Me.ParserFunctions(ChangeIndex).FunctionName <> "Generate" Then
                                    SubTotalMdxCommand += Me.ParserFunctions(ChangeIndex).FunctionName & "|(|"
                                End If
                            End If
                        Next
                    End If
                End If
            Case ParserAxisIndex.AxisIndexFilter
                ' The filter axis gets only the WHERE keyword: no hierarchy body and no closers
                ' are added for it in the later passes.
                SubTotalMdxCommand += "WHERE |"
        End Select
        If mvarParserHeirarchies.Count > 0 Then

            ' Holds one set expression per hierarchy, in hierarchy order. Index n here becomes the
            ' body of SET "[Dim n+1]" below.
            Dim myMemberName As New List(Of String)
            Dim cpHierarchyMemberNameRequest As String = String.Empty
            cpHierarchyMemberNameRequest = String.Empty
            Dim selectedCpHierarchy As CPHeirarchy = Nothing
            ' When CPHeirarchies has entries, each hierarchy is first matched against them. A
            ' match lets the hierarchy build its own command; otherwise the builder's generic
            ' commands are used.
            If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                For Each selectedParserHeirarchy As ParserHeirarchy In mvarParserHeirarchies

                    cpHierarchyMemberNameRequest = String.Empty
                    selectedCpHierarchy = GetCPHierarchy(selectedParserHeirarchy)
                    If Not selectedCpHierarchy Is Nothing Then
                        ' With a match the hierarchy's own command is used as returned; no braces
                        ' are added here.
                        cpHierarchyMemberNameRequest += selectedParserHeirarchy.GetHeirarchyCommand(selectedCpHierarchy)

                    Else
                        ' Fallback: the member list is wrapped in braces. Measures use the
                        ' subtotal-specific measures command; other hierarchies use the plain
                        ' command.
                        cpHierarchyMemberNameRequest += "{|"
                        If (selectedParserHeirarchy.IsMeasure) Then
                            cpHierarchyMemberNameRequest += Me.GetHeirarchyCommandMeasures_SubTotal(selectedParserHeirarchy)
                        Else
                            cpHierarchyMemberNameRequest += Me.GetHeirarchyCommand(selectedParserHeirarchy)
                        End If
                        cpHierarchyMemberNameRequest += "}|"
                    End If

                    ' Only an empty matched command is skipped; fallback text always contains
                    ' "{|". A skipped hierarchy makes myMemberName shorter than
                    ' mvarParserHeirarchies, and both SET branches below then do nothing.
                    If Not cpHierarchyMemberNameRequest.Equals(String.Empty) Then myMemberName.Add(cpHierarchyMemberNameRequest)
                Next
            Else
                ' Without CPHeirarchies every hierarchy takes the brace-wrapped generic command,
                ' so this loop adds one entry per hierarchy.
                For Each selectedParserHeirarchy As ParserHeirarchy In mvarParserHeirarchies

                    cpHierarchyMemberNameRequest = String.Empty
                    cpHierarchyMemberNameRequest += "{|"
                    If (selectedParserHeirarchy.IsMeasure) Then
                        cpHierarchyMemberNameRequest += Me.GetHeirarchyCommandMeasures_SubTotal(selectedParserHeirarchy)
                    Else
                        cpHierarchyMemberNameRequest += Me.GetHeirarchyCommand(selectedParserHeirarchy)
                    End If
                    cpHierarchyMemberNameRequest += "}|"

                    If Not cpHierarchyMemberNameRequest.Equals(String.Empty) Then myMemberName.Add(cpHierarchyMemberNameRequest)
                Next
            End If


            ' A single hierarchy: it gets SET "[Dim 1]", a "[Sub Total]" member aggregating that
            ' set and, since it is also the last hierarchy, the percentage measures.
            If myMemberName.Count = 1 AndAlso mvarParserHeirarchies.Count = myMemberName.Count Then ' one item: a generate based query

                Dim index As Integer = 0
                For Each selectedParserHeirarchy As ParserHeirarchy In mvarParserHeirarchies
                    cpHierarchyMemberNameRequest = String.Empty
                    ' The set name is stored on the hierarchy itself because the rows pass below
                    ' refers to it through SubTotalSetName. Index 0 gives "[Dim 1]|".
                    selectedParserHeirarchy.SubTotalSetName = "[Dim " & (index + 1).ToString & "]|"
                    cpHierarchyMemberNameRequest += "SET|"
                    cpHierarchyMemberNameRequest += selectedParserHeirarchy.SubTotalSetName
                    cpHierarchyMemberNameRequest += "AS|"
                    ' The set body is quoted, e.g. SET [Dim 1] AS '{...}', using the expression
                    ' built for the same index in myMemberName.
                    cpHierarchyMemberNameRequest += "'|" & myMemberName.Item(index) & "|'|"
                    cpHierarchyMemberNameRequest += "|"
                    'end MDX SET

                    If index >= 0 Then
                        ' A calculated member on the hierarchy, e.g. H.[Sub Total] AS
                        ' 'AGGREGATE({[Dim 1]})', so the set's members are combined into one
                        ' subtotal row.
                        Dim cpHierarchySubTotalMemberName = ""
                        cpHierarchySubTotalMemberName += "MEMBER|"
                        cpHierarchySubTotalMemberName += selectedParserHeirarchy.UniqueName & ".[Sub Total]|" '  [Dim 1].[Parts].[Part].[Name]"
                        cpHierarchySubTotalMemberName += "AS|"
                        cpHierarchySubTotalMemberName += "'|"
                        cpHierarchySubTotalMemberName += "AGGREGATE|"
                        cpHierarchySubTotalMemberName += "(|"
                        cpHierarchySubTotalMemberName += "{[Dim " & (index + 1).ToString & "]}|"
                        cpHierarchySubTotalMemberName += ")|"
                        cpHierarchySubTotalMemberName += "'|"
                        ' Appended, never reset, in this method: WITH text from earlier calls
                        ' stays in mvarWithMemberClause.
                        mvarWithMemberClause += cpHierarchySubTotalMemberName

                        ' Percentage measures are tied only to the last hierarchy's "[Sub Total]".
                        ' With one hierarchy the last index is 0, so they are always built when
                        ' measures are given.
                        If index = mvarParserHeirarchies.Count - 1 Then
                            If Not MyMeasures Is Nothing AndAlso MyMeasures.Count > 0 Then
                                Dim j = 1
                                ' One percentage member is built for each measure name passed in
                                ' MyMeasures; j is counted but not read.
                                For Each elementName As String In MyMeasures '"[Measures].[Rent Monthly|ALL|Actual]|"
                                    Dim measureRealElementString As String
                                    Dim myelementName As String = ""
                                    measureRealElementString = String.Empty
                                    ' Removes the measuresHUN prefix wherever it occurs in the
                                    ' name, leaving the bracketed member part.
                                    myelementName = Replace(elementName, Me.measuresHUN, "") 'levággyuk a majom gyereket az elejéről!

                                    ' "]]" is swapped for a placeholder so the bracket removals
                                    ' below cannot split it; it is restored once they are done.
                                    myelementName = Replace(myelementName, "]]", "blablajojjoj") 'levágyuk a kettős a végéről

                                    myelementName = Replace(myelementName, ".[", "") 'eltüntetem a kettős pöttty utáni zárójelet
                                    ' Example: a remainder ".[Rent Monthly|ALL|Actual]|" loses
                                    ' ".[" and then "]", becoming "Rent Monthly|ALL|Actual|".
                                    myelementName = Replace(myelementName, "]", "") 'és a hozzátartozó záróelemet
                                    myelementName = Replace(myelementName, "blablajojjoj", "]]") ' és visszapakolom a kettőst

                                    measureRealElementString += "MEMBER|"
                                    ' The new member name is the stripped name inside "[% in G
                                    ' ...]" under measuresHUN, so it sits with the measures.
                                    measureRealElementString += Me.measuresHUN & ".[% in G " & myelementName & "]|"   '[Measures].[% in G Rent Monthly|ALL|Actual]
                                    measureRealElementString += "AS|"
                                    measureRealElementString += "'|"
                                    ' Value is the measure divided by the tuple (last hierarchy's
                                    ' [Sub Total], same measure), i.e. each cell's share of the
                                    ' subtotal.
                                    measureRealElementString += elementName & "|" '[Measures].[New Business Policy Count340|NY|Actual]|
                                    measureRealElementString += "/|"
                                    measureRealElementString += "(|"
                                    measureRealElementString += selectedParserHeirarchy.UniqueName & ".[Sub Total]|"
                                    measureRealElementString += ",|"
                                    measureRealElementString += elementName & "|"
                                    measureRealElementString += ")"
                                    measureRealElementString += "'|"
                                    measureRealElementString += ","
                                    ' The format property makes the server return the ratio as a
                                    ' percentage.
                                    measureRealElementString += "FORMAT_STRING = 'Percent'|"
                                    mvarWithMemberClause += measureRealElementString
                                    ' The new measure name is returned to the caller through the
                                    ' ByRef list, so the caller can place these measures on an
                                    ' axis.
                                    MySubTotalMeasures.Add(Me.measuresHUN & ".[% in G " & myelementName & "]|")
                                    j += 1
                                Next
                            End If
                        End If
                    End If

                    ' The SET is appended after its member has been added to mvarWithMemberClause;
                    ' sets and members are kept in separate fields and joined only at the end.
                    mvarWithSetClause += cpHierarchyMemberNameRequest
                    index += 1
                Next
            End If
            ' Two or more hierarchies: each gets its own SET, but the first hierarchy (index 0)
            ' gets no "[Sub Total]" member. Subtotals start at the second hierarchy.
            If myMemberName.Count > 1 AndAlso mvarParserHeirarchies.Count = myMemberName.Count Then

                Dim index As Integer = 0
                For Each selectedParserHeirarchy As ParserHeirarchy In mvarParserHeirarchies
                    cpHierarchyMemberNameRequest = String.Empty
                    selectedParserHeirarchy.SubTotalSetName = "[Dim " & (index + 1).ToString & "]|"
                    cpHierarchyMemberNameRequest += "SET|"
                    cpHierarchyMemberNameRequest += selectedParserHeirarchy.SubTotalSetName
                    cpHierarchyMemberNameRequest += "AS|"
                    cpHierarchyMemberNameRequest += "'|" & myMemberName.Item(index) & "|'|"
                    cpHierarchyMemberNameRequest += "|"
                    'end MDX SET

                    If index > 0 Then
                        ' Built only for index > 0. For hierarchies A and B this gives just B.[Sub
                        ' Total] AS 'AGGREGATE({[Dim 2]})'.
                        Dim cpHierarchySubTotalMemberName = ""
                        cpHierarchySubTotalMemberName += "MEMBER|"
                        cpHierarchySubTotalMemberName += selectedParserHeirarchy.UniqueName & ".[Sub Total]|" '  [Dim 1].[Parts].[Part].[Name]"
                        cpHierarchySubTotalMemberName += "AS|"
                        cpHierarchySubTotalMemberName += "'|"
                        cpHierarchySubTotalMemberName += "AGGREGATE|"
                        cpHierarchySubTotalMemberName += "(|"
                        cpHierarchySubTotalMemberName += "{[Dim " & (index + 1).ToString & "]}|"
                        cpHierarchySubTotalMemberName += ")|"
                        cpHierarchySubTotalMemberName += "'|"
                        mvarWithMemberClause += cpHierarchySubTotalMemberName

                        ' Percentage measures divide by the last hierarchy's subtotal only. For
                        ' three hierarchies that is the one whose set is "[Dim 3]".
                        If index = mvarParserHeirarchies.Count - 1 Then
                            If Not MyMeasures Is Nothing AndAlso MyMeasures.Count > 0 Then
                                Dim j = 1
                                For Each elementName As String In MyMeasures '"[Measures].[Rent Monthly|ALL|Actual]|"
                                    Dim measureRealElementString As String
                                    Dim myelementName As String = ""
                                    measureRealElementString = String.Empty
                                    ' Same name transform as in the single-hierarchy branch:
                                    ' prefix removed, ".[" and "]" dropped, "]]" kept.
                                    myelementName = Replace(elementName, Me.measuresHUN, "") 'levággyuk a majom gyereket az elejéről!

                                    myelementName = Replace(myelementName, "]]", "blablajojjoj") 'levágyuk a kettős a végéről

                                    myelementName = Replace(myelementName, ".[", "") 'eltüntetem a kettős pöttty utáni zárójelet
                                    myelementName = Replace(myelementName, "]", "") 'és a hozzátartozó záróelemet
                                    myelementName = Replace(myelementName, "blablajojjoj", "]]") ' és visszapakolom a kettőst

                                    measureRealElementString += "MEMBER|"
                                    measureRealElementString += Me.measuresHUN & ".[% in G " & myelementName & "]|"   '[Measures].[% in G Rent Monthly|ALL|Actual]
                                    measureRealElementString += "AS|"
                                    measureRealElementString += "'|"
                                    measureRealElementString += elementName & "|" '[Measures].[New Business Policy Count340|NY|Actual]|
                                    measureRealElementString += "/|"
                                    measureRealElementString += "(|"
                                    measureRealElementString += selectedParserHeirarchy.UniqueName & ".[Sub Total]|"
                                    measureRealElementString += ",|"
                                    measureRealElementString += elementName & "|"
                                    measureRealElementString += ")"
                                    measureRealElementString += "'|"
                                    measureRealElementString += ","
                                    measureRealElementString += "FORMAT_STRING = 'Percent'|"
                                    mvarWithMemberClause += measureRealElementString
                                    ' As above, each generated percentage name is handed back
                                    ' through MySubTotalMeasures.
                                    MySubTotalMeasures.Add(Me.measuresHUN & ".[% in G " & myelementName & "]|")
                                    j += 1
                                Next
                            End If
                        End If
                    End If

                    ' The SET for every index, including 0, is appended here, so every hierarchy
                    ' has a named set even without a subtotal member.
                    mvarWithSetClause += cpHierarchyMemberNameRequest
                    index += 1
                Next
            End If
        End If

        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined
            Case ParserAxisIndex.AxisIndexColumns
                ' The columns body is chosen by AvailableCount, while the SET pass above and the
                ' rows body use Count.
                Select Case mvarParserHeirarchies.AvailableCount
                    Case 1
                        ' Each hierarchy's command is built the same way as in the SET pass:
                        ' matched command if found, otherwise brace-wrapped generic command.
                        If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then

                            Dim selectedCpHierarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                            If Not selectedCpHierarchy Is Nothing Then

                                SubTotalMdxCommand += mvarParserHeirarchies(0).GetHeirarchyCommand(selectedCpHierarchy)
                            Else
                                SubTotalMdxCommand += "{|"
                                If (mvarParserHeirarchies(0).IsMeasure) Then
                                    SubTotalMdxCommand += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(0))
                                Else
                                    SubTotalMdxCommand += Me.GetHeirarchyCommand(mvarParserHeirarchies(0))
                                End If
                                SubTotalMdxCommand += "}|"
                            End If
                        Else

                            SubTotalMdxCommand += "{|"
                            If (mvarParserHeirarchies(0).IsMeasure) Then
                                SubTotalMdxCommand += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(0))
                            Else
                                SubTotalMdxCommand += Me.GetHeirarchyCommand(mvarParserHeirarchies(0))
                            End If
                            SubTotalMdxCommand += "}|"
                        End If
                    Case 2
                        ' Two hierarchies give CrossJoin(h0, h1), with each argument built the
                        ' same way as for a single hierarchy.
                        SubTotalMdxCommand += "CrossJoin|"
                        SubTotalMdxCommand += "(|"
                        If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then

                            Dim selectedCpHierarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                            If Not selectedCpHierarchy Is Nothing Then

                                SubTotalMdxCommand += mvarParserHeirarchies(0).GetHeirarchyCommand(selectedCpHierarchy)
                            Else
                                SubTotalMdxCommand += "{|"
                                If (mvarParserHeirarchies(0).IsMeasure) Then
                                    SubTotalMdxCommand += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(0))
                                Else
                                    SubTotalMdxCommand += Me.GetHeirarchyCommand(mvarParserHeirarchies(0))
                                End If
                                SubTotalMdxCommand += "}|"
                            End If
                        Else

                            SubTotalMdxCommand += "{|"
                            If (mvarParserHeirarchies(0).IsMeasure) Then
                                SubTotalMdxCommand += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(0))
                            Else
                                SubTotalMdxCommand += Me.GetHeirarchyCommand(mvarParserHeirarchies(0))
                            End If
                            SubTotalMdxCommand += "}|"
                        End If
                        ' Separator between the two CrossJoin arguments; the closing ")|" follows
                        ' the second argument.
                        SubTotalMdxCommand += ",|"
                        If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then

                            Dim selectedCpHierarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(1))
                            If Not selectedCpHierarchy Is Nothing Then

                                SubTotalMdxCommand += mvarParserHeirarchies(1).GetHeirarchyCommand(selectedCpHierarchy)
                            Else
                                SubTotalMdxCommand += "{|"
                                If (mvarParserHeirarchies(1).IsMeasure) Then
                                    SubTotalMdxCommand += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(1))
                                Else
                                    SubTotalMdxCommand += Me.GetHeirarchyCommand(mvarParserHeirarchies(1))
                                End If
                                SubTotalMdxCommand += "}|"
                            End If
                        Else

                            SubTotalMdxCommand += "{|"
                            If (mvarParserHeirarchies(1).IsMeasure) Then
                                SubTotalMdxCommand += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(1))
                            Else
                                SubTotalMdxCommand += Me.GetHeirarchyCommand(mvarParserHeirarchies(1))
                            End If
                            SubTotalMdxCommand += "}|"
                        End If
                        SubTotalMdxCommand += ")|"
                    Case Is > 2
                        ' Holds the innermost CrossJoin(h0, h1); the outer CrossJoin openers must
                        ' be written before it, so it is built apart and inserted later.
                        Dim SubTotalMdxCommandMiddle As String
                        SubTotalMdxCommandMiddle = ""
                        SubTotalMdxCommandMiddle += "CrossJoin|"
                        SubTotalMdxCommandMiddle += "(|"
                        If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then

                            Dim selectedCpHierarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                            If Not selectedCpHierarchy Is Nothing Then

                                SubTotalMdxCommandMiddle += mvarParserHeirarchies(0).GetHeirarchyCommand(selectedCpHierarchy)
                            Else
                                SubTotalMdxCommandMiddle += "{|"
                                If (mvarParserHeirarchies(0).IsMeasure) Then
                                    SubTotalMdxCommandMiddle += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(0))
                                Else
                                    SubTotalMdxCommandMiddle += Me.GetHeirarchyCommand(mvarParserHeirarchies(0))
                                End If
                                SubTotalMdxCommandMiddle += "}|"
                            End If
                        Else

                            SubTotalMdxCommandMiddle += "{|"
                            If (mvarParserHeirarchies(0).IsMeasure) Then
                                SubTotalMdxCommandMiddle += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(0))
                            Else
                                SubTotalMdxCommandMiddle += Me.GetHeirarchyCommand(mvarParserHeirarchies(0))
                            End If
                            SubTotalMdxCommandMiddle += "}|"
                        End If

                        SubTotalMdxCommandMiddle += ",|"
                        If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then

                            Dim selectedCpHierarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(1))
                            If Not selectedCpHierarchy Is Nothing Then

                                SubTotalMdxCommandMiddle += mvarParserHeirarchies(1).GetHeirarchyCommand(selectedCpHierarchy)
                            Else
                                SubTotalMdxCommandMiddle += "{|"
                                If (mvarParserHeirarchies(1).IsMeasure) Then
                                    SubTotalMdxCommandMiddle += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(1))
                                Else
                                    SubTotalMdxCommandMiddle += Me.GetHeirarchyCommand(mvarParserHeirarchies(1))
                                End If
                                SubTotalMdxCommandMiddle += "}|"
                            End If
                        Else

                            SubTotalMdxCommandMiddle += "{|"
                            If (mvarParserHeirarchies(1).IsMeasure) Then
                                SubTotalMdxCommandMiddle += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(1))
                            Else
                                SubTotalMdxCommandMiddle += Me.GetHeirarchyCommand(mvarParserHeirarchies(1))
                            End If
                            SubTotalMdxCommandMiddle += "}|"
                        End If
                        SubTotalMdxCommandMiddle += ")|"
                        ' For AvailableCount n > 2 this is n - 3, so the test below is met in
                        ' every case that reaches here.
                        Dim CrossJoinCount As Integer = mvarParserHeirarchies.AvailableCount - 3
                        If CrossJoinCount >= 0 Then
                            ' One extra "CrossJoin(" per hierarchy from index 2 on. For n = 4 this
                            ' gives CrossJoin(CrossJoin(CrossJoin(h0,h1),h2),h3).
                            For ChangeIndex = 2 To mvarParserHeirarchies.AvailableCount - 1
                                SubTotalMdxCommand += "CrossJoin|"
                                SubTotalMdxCommand += "(|"
                            Next
                            SubTotalMdxCommand += SubTotalMdxCommandMiddle
                            ' Each later hierarchy is added as the right argument and closes one
                            ' of the openers written above, so openers and closers balance.
                            For ChangeIndex = 2 To mvarParserHeirarchies.AvailableCount - 1
                                SubTotalMdxCommand += ",|"
                                If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then

                                    Dim selectedCpHierarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(ChangeIndex))
                                    If Not selectedCpHierarchy Is Nothing Then

                                        SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).GetHeirarchyCommand(selectedCpHierarchy)
                                    Else
                                        SubTotalMdxCommand += "{|"
                                        If (mvarParserHeirarchies(ChangeIndex).IsMeasure) Then
                                            SubTotalMdxCommand += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(ChangeIndex))
                                        Else
                                            SubTotalMdxCommand += Me.GetHeirarchyCommand(mvarParserHeirarchies(ChangeIndex))
                                        End If
                                        SubTotalMdxCommand += "}|"
                                    End If
                                Else

                                    SubTotalMdxCommand += "{|"
                                    If (mvarParserHeirarchies(ChangeIndex).IsMeasure) Then
                                        SubTotalMdxCommand += Me.GetHeirarchyCommandMeasures_SubTotal(mvarParserHeirarchies(ChangeIndex))
                                    Else
                                        SubTotalMdxCommand += Me.GetHeirarchyCommand(mvarParserHeirarchies(ChangeIndex))
                                    End If
                                    SubTotalMdxCommand += "}|"
                                End If
                                SubTotalMdxCommand += ")|"
                            Next
                        End If
                End Select
            Case ParserAxisIndex.AxisIndexRows
                ' The rows body uses the "[Dim n]" set names and "[Sub Total]" members made in the
                ' SET pass, so it depends on that pass having run.
                Select Case mvarParserHeirarchies.Count
                    Case 1
                        ' With one hierarchy the body is {[Dim 1], H.[Sub Total]}: the set's
                        ' members followed by their aggregated subtotal row.
                        For ChangeIndex = 0 To mvarParserHeirarchies.Count - 1
                            If ChangeIndex = 0 Then
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).SubTotalSetName & "|"
                                SubTotalMdxCommand += ",|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).UniqueName & ".[Sub Total]|"
                                SubTotalMdxCommand += "}|"
                            End If
                            If ChangeIndex = 1 Then
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).SubTotalSetName & "|"
                                SubTotalMdxCommand += ",|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).UniqueName & ".[Sub Total]|"
                                SubTotalMdxCommand += "}|"
                            End If
                        Next
                    Case 2
                        ' Two hierarchies A and B give Generate({[Dim 1]},
                        ' CrossJoin({A.CurrentMember}, {[Dim 2], B.[Sub Total]})): for each A
                        ' member, all B members plus B's subtotal.
                        SubTotalMdxCommand += "Generate|"
                        SubTotalMdxCommand += "(|"
                        For ChangeIndex = 0 To mvarParserHeirarchies.Count - 1
                            If ChangeIndex = 0 Then
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).SubTotalSetName & "|"
                                SubTotalMdxCommand += "}|"
                                SubTotalMdxCommand += ",|"
                                ' The CrossJoin opened here stays open after index 0; index 1
                                ' supplies its second argument, and the two ")|" below close it
                                ' and Generate.
                                SubTotalMdxCommand += "CrossJoin|"
                                SubTotalMdxCommand += "(|"
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).UniqueName & ".CurrentMember|"
                                SubTotalMdxCommand += "}|"
                                SubTotalMdxCommand += ",|"

                            End If
                            If ChangeIndex = 1 Then
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).SubTotalSetName & "|"
                                SubTotalMdxCommand += ",|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).UniqueName & ".[Sub Total]|"
                                SubTotalMdxCommand += "}|"
                            End If
                        Next
                        SubTotalMdxCommand += ")|"
                        SubTotalMdxCommand += ")|"
                    Case Is > 2
                        Dim CrossJoinIndex As Integer
                        Dim MemberIndex As Integer
                        Dim SubTotalIndex As Integer
                        ' For three or more hierarchies NON EMPTY is inserted after the leading
                        ' comma when IsNullableAxis did not add it, keeping the Filter, Distinct
                        ' and function openers, so this axis always starts with NON EMPTY.
                        If Not IsNullableAxis Then SubTotalMdxCommand = ",|NON EMPTY |" & SubTotalMdxCommand.Substring(2)
                        ' One Generate( per hierarchy except the last, e.g. two for three
                        ' hierarchies.
                        For ChangeIndex = 0 To mvarParserHeirarchies.Count - 2
                            SubTotalMdxCommand += "Generate|"
                            SubTotalMdxCommand += "(|"
                        Next

                        ' Traced for three hierarchies h0..h2: Generate(Generate({[Dim 1]},
                        ' CrossJoin({h0.CurrentMember}, {[Dim 2], h1.[Sub Total]})),
                        ' CrossJoin(CrossJoin({h0.CurrentMember},{h1.CurrentMember}), {[Dim 3],
                        ' h2.[Sub Total]})).
                        For ChangeIndex = 0 To mvarParserHeirarchies.Count - 3
                            If ChangeIndex = 0 Then
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).SubTotalSetName & "|"
                                SubTotalMdxCommand += "}|"
                                SubTotalMdxCommand += ",|"
                                SubTotalMdxCommand += "CrossJoin|"
                                SubTotalMdxCommand += "(|"
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex).UniqueName & ".CurrentMember|"
                                SubTotalMdxCommand += "}|"
                                SubTotalMdxCommand += ",|"
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex + 1).SubTotalSetName & "|"
                                SubTotalMdxCommand += ",|"
                                SubTotalMdxCommand += mvarParserHeirarchies(ChangeIndex + 1).UniqueName & ".[Sub Total]|"
                                SubTotalMdxCommand += "}|"
                                SubTotalMdxCommand += ")|"
                                ' These two brackets close the CrossJoin and the innermost
                                ' Generate opened before the loop.
                                SubTotalMdxCommand += ")|"
                            End If
                            ' Starts the second argument of the next enclosing Generate.
                            SubTotalMdxCommand += ",|"
                            For CrossJoinIndex = 0 To 1
                                SubTotalMdxCommand += "CrossJoin|"
                                SubTotalMdxCommand += "(|"
                            Next
                            ' Fixes the current members of hierarchies 0..ChangeIndex+1; the ")|"
                            ' after the last one closes the inner CrossJoin.
                            For MemberIndex = 0 To ChangeIndex + 1
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(MemberIndex).UniqueName & ".CurrentMember|"
                                SubTotalMdxCommand += "}|"
                                If MemberIndex <> ChangeIndex + 1 Then
                                    SubTotalMdxCommand += ",|"
                                Else
                                    SubTotalMdxCommand += ")|"
                                End If
                            Next

                            ' Runs once, for the next hierarchy: its set plus its "[Sub Total]"
                            ' member. The two ")|" close the outer CrossJoin and one Generate.
                            For SubTotalIndex = ChangeIndex + 1 To ChangeIndex + 1
                                SubTotalMdxCommand += ",|"
                                SubTotalMdxCommand += "{|"
                                SubTotalMdxCommand += mvarParserHeirarchies(SubTotalIndex + 1).SubTotalSetName & "|"
                                SubTotalMdxCommand += ",|"
                                SubTotalMdxCommand += mvarParserHeirarchies(SubTotalIndex + 1).UniqueName & ".[Sub Total]|"
                                SubTotalMdxCommand += "}|"
                                SubTotalMdxCommand += ")|"
                                SubTotalMdxCommand += ")|"
                            Next
                        Next
                End Select
            ' No body is added for the filter axis, so its text is only the WHERE keyword from the
            ' first pass.
            Case ParserAxisIndex.AxisIndexFilter
        End Select
        ' Third pass: closers in reverse order of the openers (functions, then Distinct, then
        ' Filter), then member properties and the axis tag.
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined
            Case ParserAxisIndex.AxisIndexColumns
                If Not Me.ParserFunctions Is Nothing Then
                    ' The whole command so far is passed in and replaced by the result, so the
                    ' text built by GetSetFunctionsMDX becomes the axis text.
                    SubTotalMdxCommand = GetSetFunctionsMDX(SubTotalMdxCommand)
                End If
                'Use the DISTINCT keyword
                If EnableDistinctMembers Then
                    ' Closes the Distinct( opened in the first pass; both depend on the same
                    ' EnableDistinctMembers flag, so the brackets stay paired.
                    SubTotalMdxCommand += "|)|"
                End If
                If mvarMemberPropertyFilterClause <> "" Then
                    ' Completes Filter(set, condition) by adding the condition and the closing
                    ' bracket.
                    SubTotalMdxCommand += ", |"
                    SubTotalMdxCommand += mvarMemberPropertyFilterClause & "|)"
                End If
                If mvarMemberPropertyClause <> "" Then
                    ' Member property text comes after the closed set and before the ON AXIS tag.
                    SubTotalMdxCommand += mvarMemberPropertyClause
                End If
                ' AXIS(0) is the columns axis, AXIS(1) the rows axis.
                SubTotalMdxCommand += "ON AXIS(0) |"
            Case ParserAxisIndex.AxisIndexRows
                If Not Me.ParserFunctions Is Nothing Then
                    SubTotalMdxCommand = GetSetFunctionsMDX(SubTotalMdxCommand)
                End If
                'Use the DISTINCT keyword
                If EnableDistinctMembers Then
                    SubTotalMdxCommand += "|)|"
                End If
                If mvarMemberPropertyFilterClause <> "" Then
                    SubTotalMdxCommand += ", |"
                    SubTotalMdxCommand += mvarMemberPropertyFilterClause & "|)"
                End If
                If mvarMemberPropertyClause <> "" Then
                    SubTotalMdxCommand += mvarMemberPropertyClause
                End If
                SubTotalMdxCommand += "ON AXIS(1) |"
            Case ParserAxisIndex.AxisIndexFilter
        End Select

        ' The select clause gets only the axis text, taken before the WITH text is appended below.
        mvarSelectClause = OptimizeMdxCommand(SubTotalMdxCommand)
        PrepareSubTotalMdxCommand2 = True
        ' Sets come before members in this joined text. Both fields may still hold text from
        ' earlier calls, because this method only appends to them.
        Dim cpHierarchyMDX As String = mvarWithSetClause + mvarWithMemberClause

        ' A fixed literal marker joins the axis text and the WITH text, so SubtotalString carries
        ' both in one string.
        SubTotalMdxCommand += "CPH19620620CPH" + cpHierarchyMDX

        ' SubtotalString is set only on this path; every early exit leaves it as the empty string
        ' set at the start.
        Me.SubtotalString = SubTotalMdxCommand

        ' The result is already True from the assignment above; only a run that reaches this point
        ' returns True.
        PrepareSubTotalMdxCommand2 = True


    End Function


End Class
