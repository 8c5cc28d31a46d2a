' Builds and edits multi-hierarchy tuples held on a CPMember as parallel string lists (members,
' captions, hierarchies, dimensions, with-member expressions), one slot per hierarchy. CreateTuple
' starts a two-slot tuple. CloneTuple_AddToTuple copies another tuple's lists with
' TupleCopyStrings and inserts a slot with TupleInsertIntoStrings, or merges into an existing slot
' of the same hierarchy. After the lists change, TupleCreateElements or TupleCreateElements_New
' must run to rebuild the joined TupleMembersUN, TupleCaption, TupleHierarchiesUN and
' TupleDimensionsUN strings. TupleWithExpressionPack and TupleWithExpressionUnPack turn the
' expression list into one string and back.
Option Strict Off
Option Explicit On

Imports GarroTix.Utility
Imports GarroTixCommonDefinitions

Partial Public Class CPMember
    Inherits CPFunctionMember

    ''' <summary>
    ''' Lists the tuple's dimensions one per line, each indented by ten spaces. Example:
    ''' {"[A]","[B]"} becomes "          [A]||          [B]||"; the last two characters are cut off
    ''' and each remaining "||" becomes a newline.
    ''' </summary>
    Public ReadOnly Property DimensionErrorString() As String
        Get
            Dim retVal As String = ""
            Dim sH As String

            For Each sH In Me.TupleDimensionsStrings
                retVal &= "          " & sH & "||"
            Next
            retVal = retVal.Substring(0, retVal.Length - 2)
            retVal = Replace(retVal, "||", vbNewLine, 1, -1, CompareMethod.Binary)
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' A plain Member gives an empty string, a CPMember or LocalCalculatedMember gives its own
    ''' WithMemberExpression, and any other object also gives an empty string.
    ''' </summary>
    Private Function TupleSingleMemebrWithExpression(ByVal NekiMember As Object) As String
        Dim retVal As String = ""
        If TypeOf NekiMember Is Member Then
            retVal = ""
        ElseIf TypeOf NekiMember Is CPMember Then
            retVal = CType(NekiMember, CPMember).WithMemberExpression
        ElseIf TypeOf NekiMember Is LocalCalculatedMember Then
            retVal = CType(NekiMember, LocalCalculatedMember).WithMemberExpression
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Makes a new tuple CPMember with two slots, destination first and input second, and fills
    ''' every per-slot list and every joined string directly rather than through
    ''' TupleCreateElements.
    ''' </summary>
    Public Shared Function CreateTuple(ByVal destinationH As IHierarchy, ByVal inputH As IHierarchy, ByVal AllMembers As Boolean) As CPMember
        Dim retVal As CPMember = Nothing
        Dim unmSingle_Destination As String
        Dim unmSingle_Source As String
        Dim cptSingle_Destination As String
        Dim cptSingle_Source As String = ""

        Dim cpm As CPMember
        Dim cpm0 As CPMember = Nothing

        ' A Level or RangeMember input is wrapped in a CPMember first, and inputH is rebound so
        ' every later read (names, caption, hierarchy, expression) comes from the wrapper.
        If TypeOf inputH Is Level Then
            cpm0 = CreateLevel(inputH, AllMembers)
            inputH = cpm0
        ElseIf TypeOf inputH Is RangeMember Then
            cpm0 = CreateCPRangeMember(inputH)
            inputH = cpm0
        End If

        ' Each member and caption entry gets a seven-character prefix; TupleCreateElements and
        ' CloneTuple_AddToTuple later remove exactly seven leading characters, so the prefixes
        ' must stay that width.
        Dim lvlDestination As String = "6000001"
        Dim lvlSource As String = "6000002"

        ' Example: with destination "[Time].[Q1]" and input "[Product].[Bikes]", the member list
        ' becomes {"6000001[Time].[Q1]", "6000002[Product].[Bikes]"}.
        unmSingle_Source = lvlSource & inputH.UniqueName
        unmSingle_Destination = lvlDestination & destinationH.UniqueName


        Dim tupleMembers As New GarroTix.Strings.CPStrings
        tupleMembers.Add(unmSingle_Destination & "")
        tupleMembers.Add(unmSingle_Source & "")

        Dim tupleCaptions As New GarroTix.Strings.CPStrings
        tupleCaptions.Add(lvlDestination & destinationH.Caption)
        ' A LocalCalculatedMember with an empty caption uses its Name instead. cptSingle_Source
        ' feeds the caption list and TupleCaption below.
        If TypeOf inputH Is LocalCalculatedMember Then
            If inputH.Caption = "" Then
                cptSingle_Source = inputH.Name
            Else
                cptSingle_Source = inputH.Caption
            End If
        Else
            cptSingle_Source = inputH.Caption
        End If
        tupleCaptions.Add(lvlSource & cptSingle_Source)

        ' The hierarchy and dimension lists carry no prefix and keep the same slot order as the
        ' member list.
        Dim tupleHierarchies As New GarroTix.Strings.CPStrings
        tupleHierarchies.Add(destinationH.Heirarchy.UniqueName)
        tupleHierarchies.Add(inputH.Heirarchy.UniqueName)

        Dim tupleDimensions As New GarroTix.Strings.CPStrings
        tupleDimensions.Add(destinationH.Heirarchy.Dimension.UniqueName)
        tupleDimensions.Add(inputH.Heirarchy.Dimension.UniqueName)

        Dim tupleWithExpressions As New GarroTix.Strings.CPStrings
        tupleWithExpressions.Add(destinationH.WithMemberExpression)
        tupleWithExpressions.Add(inputH.WithMemberExpression)

        ' Only these two destination kinds are handled. For a Member, MCPBaseElement is a second
        ' CPMember built from the same Member and marked as a server member; for a CPMember, the
        ' tuple is built from its Parent and the destination itself becomes the base element.
        Select Case True
            Case TypeOf destinationH Is Member
                Dim mm As Member = CType(destinationH, Member)
                retVal = New CPMember(mm, True, True)
                retVal.CPMemberOption = CPOption.CPOption_Tuple

                mm = CType(destinationH, Member)
                cpm = New CPMember(mm, True, True)
                cpm.CPMemberOption = CPOption.CPOption_ServerMember
                retVal.MCPBaseElement = cpm

            Case TypeOf destinationH Is CPMember
                Dim mcp2 = CType(destinationH, CPMember)
                Dim mm As Member = mcp2.Parent
                retVal = New CPMember(mm, mcp2, True, True)
                retVal.CPMemberOption = CPOption.CPOption_Tuple
                retVal.MCPBaseElement = mcp2
        End Select

        retVal.TupleMembersStrings = tupleMembers
        retVal.TupleCaptionStrings = tupleCaptions
        retVal.TupleHierarchiesStrings = tupleHierarchies
        retVal.TupleDimensionsStrings = tupleDimensions
        retVal.TupleWithMemberExpressionStrings = tupleWithExpressions

        ' Joined forms mirror what TupleCreateElements would produce: members separated by "|,|"
        ' inside parentheses, hierarchies and dimensions by "||". Continuing the example,
        ' TupleMembersUN is "([Time].[Q1]|,|[Product].[Bikes])".
        retVal.TupleMembersUN = "(" & destinationH.UniqueName & "|,|" & inputH.UniqueName & ")"
        retVal.TupleHierarchiesUN = destinationH.Heirarchy.UniqueName & "||" & inputH.Heirarchy.UniqueName
        retVal.TupleDimensionsUN = destinationH.Heirarchy.Dimension.UniqueName & "||" & inputH.Heirarchy.Dimension.UniqueName

        ' Uses cptSingle_Source so that a LocalCalculatedMember with no caption shows its Name
        ' here too.
        retVal.TupleCaption = "(" & destinationH.Caption & "||" & cptSingle_Source & ")"
        ' The combined expression uses " | ", while the per-slot list keeps the two expressions
        ' apart.
        retVal.TupleWithMemberExpression = destinationH.WithMemberExpression & " | " & inputH.WithMemberExpression

        ' Always 2 here, one per slot.
        retVal.TupleHierarchiesCount = retVal.TupleHierarchiesStrings.Count


        If retVal Is Nothing Then
            Throw New Exception("CPMember.CreateTuple failed!")
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Checks the given cpm's hierarchy list, not this instance's. The comparison lowercases both
    ''' sides, so "[Product]" and "[PRODUCT]" match.
    ''' </summary>
    Public Function DoesTupleContainsHierarchy(ByVal cpm As CPMember, ByVal inputH As IHierarchy) As Boolean
        Dim unh As String

        For Each unh In cpm.TupleHierarchiesStrings
            If unh.ToLower.Equals(inputH.Heirarchy.UniqueName.ToLower) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Appends the other tuple's lists to this instance's lists rather than replacing them, so this
    ''' instance's lists normally start empty. It copies the count and combined expression, but not
    ''' the joined UN and caption strings, which the caller rebuilds. Any exception is swallowed,
    ''' which can leave the lists partly copied.
    ''' </summary>
    Private Sub TupleCopyStrings(ByVal CPm As CPMember)
        Dim unm As String
        Dim cpt As String
        Dim hn As String
        Dim dn As String
        Dim we As String
        Try
            For Each unm In CPm.TupleMembersStrings
                TupleMembersStrings.Add(unm)
            Next
            For Each cpt In CPm.TupleCaptionStrings
                TupleCaptionStrings.Add(cpt)
            Next
            For Each hn In CPm.TupleHierarchiesStrings
                TupleHierarchiesStrings.Add(hn)
            Next
            For Each dn In CPm.TupleDimensionsStrings
                TupleDimensionsStrings.Add(dn)
            Next
            For Each we In CPm.TupleWithMemberExpressionStrings
                TupleWithMemberExpressionStrings.Add(we)
            Next

            TupleHierarchiesCount = CPm.TupleHierarchiesStrings.Count

            TupleWithMemberExpression = CPm.TupleWithMemberExpression

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the four joined strings from the lists. Member and caption entries lose their
    ''' seven-character prefix. Example: {"6000001[A].[x]","6000002[B].[y]"} gives
    ''' "([A].[x]|,|[B].[y])". With an empty list the length checks fail and the strings stay "(" or
    ''' "".
    ''' </summary>
    Private Sub TupleCreateElements()
        Dim unm As String
        Dim cpt As String
        Dim hn As String
        Dim dn As String

        TupleMembersUN = "("
        For Each unm In TupleMembersStrings
            TupleMembersUN &= unm.Substring(7, unm.Length - 7) & "|,|"
        Next
        If TupleMembersUN.Length > 3 Then TupleMembersUN = TupleMembersUN.Substring(0, TupleMembersUN.Length - 3) & ")"

        TupleCaption = "("
        For Each cpt In TupleCaptionStrings
            TupleCaption &= cpt.Substring(7, cpt.Length - 7) & "||"
        Next
        If TupleCaption.Length > 2 Then TupleCaption = TupleCaption.Substring(0, TupleCaption.Length - 2) & ")"

        TupleHierarchiesUN = ""
        For Each hn In TupleHierarchiesStrings
            TupleHierarchiesUN &= hn & "||"
        Next
        If TupleHierarchiesUN.Length > 2 Then TupleHierarchiesUN = TupleHierarchiesUN.Substring(0, TupleHierarchiesUN.Length - 2)

        TupleDimensionsUN = ""
        For Each dn In TupleDimensionsStrings
            TupleDimensionsUN &= dn & "||"
        Next
        If TupleDimensionsUN.Length > 2 Then TupleDimensionsUN = TupleDimensionsUN.Substring(0, TupleDimensionsUN.Length - 2)
    End Sub

    ''' <summary>
    ''' Same rebuild as TupleCreateElements, and it also rejoins TupleWithMemberExpression from the
    ''' per-slot list.
    ''' </summary>
    Private Sub TupleCreateElements_New()
        Dim unm As String
        Dim cpt As String
        Dim hn As String
        Dim dn As String

        TupleMembersUN = "("
        For Each unm In TupleMembersStrings
            TupleMembersUN &= unm.Substring(7, unm.Length - 7) & "|,|"
        Next
        If TupleMembersUN.Length > 3 Then TupleMembersUN = TupleMembersUN.Substring(0, TupleMembersUN.Length - 3) & ")"

        TupleCaption = "("
        For Each cpt In TupleCaptionStrings
            TupleCaption &= cpt.Substring(7, cpt.Length - 7) & "||"
        Next
        If TupleCaption.Length > 2 Then TupleCaption = TupleCaption.Substring(0, TupleCaption.Length - 2) & ")"

        TupleHierarchiesUN = ""
        For Each hn In TupleHierarchiesStrings
            TupleHierarchiesUN &= hn & "||"
        Next
        If TupleHierarchiesUN.Length > 2 Then TupleHierarchiesUN = TupleHierarchiesUN.Substring(0, TupleHierarchiesUN.Length - 2)

        TupleDimensionsUN = ""
        For Each dn In TupleDimensionsStrings
            TupleDimensionsUN &= dn & "||"
        Next
        If TupleDimensionsUN.Length > 2 Then TupleDimensionsUN = TupleDimensionsUN.Substring(0, TupleDimensionsUN.Length - 2)

        ' The expression is rebuilt only when it is already non-empty and the list has entries.
        ' Empty entries are skipped, so {"A","","B"} gives "A||B", joined with "||" instead of the
        ' " | " used elsewhere.
        If (String.IsNullOrEmpty(TupleWithMemberExpression) = False AndAlso TupleWithMemberExpressionStrings.Count > 0) = True Then
            Dim SingleTupleWMS As String
            Dim txt As String = ""
            For Each SingleTupleWMS In TupleWithMemberExpressionStrings
                If String.IsNullOrEmpty(SingleTupleWMS) = False Then txt &= SingleTupleWMS & "||"
            Next
            If txt.Length > 2 Then txt = txt.Substring(0, txt.Length - 2)
            TupleWithMemberExpression = txt
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds only TupleMembersUN, with the same prefix stripping as TupleCreateElements.
    ''' </summary>
    Private Sub TupleCreateUniqueName()
        Dim sTU As String = ""
        Dim unm As String

        sTU = "("
        For Each unm In TupleMembersStrings
            sTU = sTU & unm.Substring(7, unm.Length - 7) & "|,|"
        Next
        If sTU.Length > 2 Then
            TupleMembersUN = sTU.Substring(0, sTU.Length - 3) & ")"
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds only TupleCaption; exceptions, such as an entry shorter than seven characters, are
    ''' swallowed and leave TupleCaption unchanged.
    ''' </summary>
    Private Sub TupleCreateCaption()
        Try
            Dim stC As String = ""
            Dim cpt As String
            stC = "("
            For Each cpt In TupleCaptionStrings
                stC = stC & cpt.Substring(7, cpt.Length - 7) & "||"
            Next
            If stC.Length > 2 Then
                TupleCaption = stC.Substring(0, stC.Length - 2) & ")"
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Inserts one new slot at position. Its member and caption entries are prefixed with the
    ''' string form of the incremented SetCounter instead of a fixed value. The with-member
    ''' expression list is not touched here; CloneTuple_AddToTuple appends the element's expression
    ''' to the combined string instead.
    ''' </summary>
    Private Sub TupleInsertIntoStrings(ByVal CPm As CPMember, ByVal position As Integer, ByVal element As IHierarchy)
        Dim unm As String
        Dim cpt As String
        SetCounter += 1
        Dim nstr As String = SetCounter.ToString
        unm = nstr & element.UniqueName
        cpt = nstr

        TupleMembersStrings.Insert(position, unm)
        TupleHierarchiesStrings.Insert(position, element.Heirarchy.UniqueName)
        ' A position past the end of the dimension list is clamped to append. The member,
        ' hierarchy and caption inserts are not clamped.
        If position > TupleDimensionsStrings.Count Then
            TupleDimensionsStrings.Insert(TupleDimensionsStrings.Count, element.Heirarchy.Dimension.UniqueName)
        Else
            TupleDimensionsStrings.Insert(position, element.Heirarchy.Dimension.UniqueName)
        End If

        ' Same caption rule as CreateTuple: a LocalCalculatedMember with an empty caption uses its
        ' Name.
        If TypeOf element Is LocalCalculatedMember AndAlso element.Caption = "" Then
            cpt &= element.Name
        Else
            cpt &= element.Caption
        End If

        TupleCaptionStrings.Insert(position, cpt)
    End Sub

    ''' <summary>
    ''' Makes this instance a tuple built from CPm plus element, and returns True on success. If CPm
    ''' already has a slot for the element's hierarchy, that slot is turned into a set holding the
    ''' old and the new value. Otherwise CPm's lists are copied and a new slot is inserted at
    ''' position. Exceptions are passed to Ostalo.E and give False.
    ''' </summary>
    Public Function CloneTuple_AddToTuple(ByVal CPm As CPMember, ByVal position As Integer, ByVal element As IHierarchy) As Boolean
        Dim retVal As Boolean
        CPMemberOption = CPOption.CPOption_Tuple
        Try
            If CPm.DoesTupleContainsHierarchy(CPm, element) Then
                Dim UpdatedHierarchy As Boolean
                UpdatedHierarchy = False

                Dim TupleNewWMS As New GarroTix.Strings.CPStrings

                ' Here the match is exact, unlike the lowercased check above. If no slot matches
                ' exactly, the loop ends and the insertion path below runs.
                For i As Integer = 0 To CPm.TupleHierarchiesStrings.Count - 1
                    If CPm.TupleHierarchiesStrings(i) = element.Heirarchy.UniqueName Then
                        UpdatedHierarchy = True
                        ' Substring vs NoSubstring
                        Dim oldTupleMemberS_UN As String
                        Dim newTupleMemberS_UN As String
                        Dim oldTupleCaptionS_UN As String
                        Dim newTupleCaptionS_UN As String
                        oldTupleMemberS_UN = CPm.TupleMembersStrings(i)
                        newTupleMemberS_UN = CPm.TupleMembersStrings(i)
                        oldTupleCaptionS_UN = CPm.TupleCaptionStrings(i)
                        newTupleCaptionS_UN = CPm.TupleCaptionStrings(i)

                        ' TupleWithMemberExpression
                        Dim OldTupleWithMemberExpression As String
                        OldTupleWithMemberExpression = ""
                        If CPm.TupleWithMemberExpressionStrings.Count > i AndAlso String.IsNullOrEmpty(CPm.TupleWithMemberExpressionStrings(i)) = False Then
                            OldTupleWithMemberExpression = CPm.TupleWithMemberExpressionStrings(i)
                        End If
                        Dim NewTupleWithMemberExpression As String
                        NewTupleWithMemberExpression = ""

                        ' stariot treba da se vrati vo format  "no"
                        newTupleMemberS_UN = oldTupleMemberS_UN.Substring(0, 7)
                        ' Separates the seven-character prefix, which is kept, from the value. One
                        ' pair of outer braces is stripped, so a slot that is already a set gets
                        ' flattened instead of nested.
                        oldTupleMemberS_UN = oldTupleMemberS_UN.Substring(7, (oldTupleMemberS_UN.Length - 7))
                        If oldTupleMemberS_UN.Trim.StartsWith("{") AndAlso oldTupleMemberS_UN.Trim.EndsWith("}") Then
                            oldTupleMemberS_UN = oldTupleMemberS_UN.Substring(1, oldTupleMemberS_UN.Length - 2)
                        End If

                        newTupleCaptionS_UN = oldTupleCaptionS_UN.Substring(0, 7)
                        oldTupleCaptionS_UN = oldTupleCaptionS_UN.Substring(7, (oldTupleCaptionS_UN.Length - 7))
                        If oldTupleCaptionS_UN.Trim.StartsWith("{") AndAlso oldTupleCaptionS_UN.Trim.EndsWith("}") Then
                            oldTupleCaptionS_UN = oldTupleCaptionS_UN.Substring(1, oldTupleCaptionS_UN.Length - 2)
                        End If

                        ' novata treba da ja dobie formata na "new"
                        Dim newTupleMemberS_Cpt As String
                        newTupleMemberS_Cpt = ""
                        Dim newElementS_UN As String
                        newElementS_UN = ""
                        Dim newTupleMemberS_WME As String
                        newTupleMemberS_WME = ""
                        ' Each known element type supplies its caption, unique name and
                        ' expression. Any other type leaves all three empty, so an empty value
                        ' still goes into the set. The caption here is always Caption, with no
                        ' Name fallback.
                        If TypeOf element Is Level Then
                            Dim LVL As Level = CType(element, Level)
                            newTupleMemberS_Cpt = LVL.Caption
                            newElementS_UN = LVL.UniqueName
                            newTupleMemberS_WME = LVL.WithMemberExpression
                        ElseIf TypeOf element Is CPLevel Then
                            Dim LVL As CPLevel = CType(element, CPLevel)
                            newTupleMemberS_Cpt = LVL.Caption
                            newElementS_UN = LVL.UniqueName
                            newTupleMemberS_WME = LVL.WithMemberExpression
                        ElseIf TypeOf element Is Member Then
                            Dim M As Member = CType(element, Member)
                            newTupleMemberS_Cpt = M.Caption
                            newElementS_UN = M.UniqueName
                            newTupleMemberS_WME = M.WithMemberExpression
                        ElseIf TypeOf element Is Measure Then
                            Dim M As Measure = CType(element, Measure)
                            newTupleMemberS_Cpt = M.Caption
                            newElementS_UN = M.UniqueName
                            newTupleMemberS_WME = M.WithMemberExpression
                        ElseIf TypeOf element Is CPMember Then
                            Dim M As CPMember = CType(element, CPMember)
                            newTupleMemberS_Cpt = M.Caption
                            newElementS_UN = M.UniqueName
                            newTupleMemberS_WME = M.WithMemberExpression
                        ElseIf TypeOf element Is Heirarchy Then
                            Dim M As Heirarchy = CType(element, Heirarchy)
                            newTupleMemberS_Cpt = M.Caption
                            newElementS_UN = M.UniqueName
                            newTupleMemberS_WME = M.WithMemberExpression
                        ElseIf TypeOf element Is RangeMember Then
                            Dim M As RangeMember = CType(element, RangeMember)
                            newTupleMemberS_Cpt = M.Caption
                            newElementS_UN = M.UniqueName
                            newTupleMemberS_WME = M.WithMemberExpression
                        ElseIf TypeOf element Is TimeMember Then
                            Dim M As TimeMember = CType(element, TimeMember)
                            newTupleMemberS_Cpt = M.Caption
                            newElementS_UN = M.UniqueName
                            newTupleMemberS_WME = M.WithMemberExpression
                        End If

                        ' celosna UN priprema koja vo sebe sodrzi komplement od NO|[heirarchy].[oldval] i NEW|[hierarchy].[oldval]
                        oldTupleMemberS_UN = "{" & oldTupleMemberS_UN & ", " & newElementS_UN & "}"
                        oldTupleMemberS_UN = newTupleMemberS_UN & oldTupleMemberS_UN
                        TupleMembersStrings = ReplaceString(TupleMembersStrings, i, oldTupleMemberS_UN)

                        ' celosna Caption priprema koja vo sebe sodrzi komplement od CP|[heirarchy].[oldval] i CP|[hierarchy].[newval]
                        oldTupleCaptionS_UN = "{" & oldTupleCaptionS_UN & ", " & newTupleMemberS_Cpt & "}"
                        oldTupleCaptionS_UN = newTupleCaptionS_UN & oldTupleCaptionS_UN
                        TupleCaptionStrings = ReplaceString(TupleCaptionStrings, i, oldTupleCaptionS_UN)

                        ' The slot's expression changes only when the new element has one; it
                        ' becomes old & " | " & new.
                        If String.IsNullOrEmpty(newTupleMemberS_WME) = False Then
                            NewTupleWithMemberExpression = OldTupleWithMemberExpression & " | " & newTupleMemberS_WME
                            TupleWithMemberExpressionStrings = ReplaceString(CPm.TupleWithMemberExpressionStrings, i, NewTupleWithMemberExpression)
                        End If
                        ' Rebuilds the joined strings from the edited lists. Returning here skips
                        ' the copy-and-insert path below.
                        TupleCreateElements_New()

                        retVal = True
                        Return retVal
                    End If
                Next
            End If

            CPMemberOption = CPOption.CPOption_Tuple

            ' Shares CPm's base element, so the clone refers to the same object as the source
            ' tuple.
            MCPBaseElement = CPm.MCPBaseElement

            ' Order matters: copy first, then insert into the copied lists, then rebuild the
            ' joined strings from the final lists.
            Call TupleCopyStrings(CPm)
            Call TupleInsertIntoStrings(CPm, position, element)
            Call TupleCreateElements()

            ' Appends the new element's expression even when it is empty, leaving a trailing " |
            ' ".
            TupleWithMemberExpression = TupleWithMemberExpression & " | " & element.WithMemberExpression
            TupleHierarchiesCount = TupleHierarchiesStrings.Count
        Catch ex As Exception
            Ostalo.E(ex)
            Return False
        End Try
        retVal = True
        Return retVal
    End Function

    ''' <summary>
    ''' Returns a new list of the same length with only the entry at index swapped. An index outside
    ''' the range gives an unchanged copy. Callers must assign the result back.
    ''' </summary>
    Private Function ReplaceString(ByVal cpstring As GarroTix.Strings.CPStrings, ByVal index As Integer, ByVal stringToReplace As String) As GarroTix.Strings.CPStrings
        Dim retVal As New GarroTix.Strings.CPStrings
        For i As Integer = 0 To cpstring.Count - 1
            If index = i Then
                retVal.Add(stringToReplace)
            Else
                retVal.Add(cpstring(i))
            End If
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Joins the expression list with "||||". Null or empty entries are written as the marker
    ''' "N_E_M_A_N_I_S_T_A" so that their position survives. Example: {"X","","Y"} gives
    ''' "X||||N_E_M_A_N_I_S_T_A||||Y". A missing or empty list gives "".
    ''' </summary>
    Public Function TupleWithExpressionPack() As String
        Dim retVal As String = ""
        Dim sTmp As String
        If TupleWithMemberExpressionStrings Is Nothing = False Then
            If TupleWithMemberExpressionStrings.Count > 0 Then
                For Each sTmp In TupleWithMemberExpressionStrings
                    If String.IsNullOrEmpty(sTmp) Then
                        sTmp = "N_E_M_A_N_I_S_T_A"
                    End If
                    retVal &= sTmp & "||||"
                Next
                retVal = retVal.Substring(0, retVal.Length - 4)
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Reverses TupleWithExpressionPack: it splits on "||||" and turns the marker back into an
    ''' empty string, so the example above gives {"X","","Y"} again. Errors are swallowed, and
    ''' whatever was added before the error is returned.
    ''' </summary>
    Public Function TupleWithExpressionUnPack(ByVal WithExpression As String) As GarroTix.Strings.CPStrings
        Dim retVal As New GarroTix.Strings.CPStrings
        Try
            Dim s = Split(WithExpression, "||||")
            If s.Length > 0 Then
                For i As Integer = 0 To s.Length - 1
                    If s(i).Equals("N_E_M_A_N_I_S_T_A") Then
                        retVal.Add("")
                    Else
                        retVal.Add(s(i))
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return retVal
    End Function

End Class
