' Builds and copies CPMember objects, which hold tuple strings, captions and MDX fragments
' together with math-operation settings. CreateCPParallelMember turns a time member, a plain
' member or an existing CPMember into a parallel-period CPMember. ReorderHierarchies, Clone and
' CloneSetNewParent each walk a member's ParentCPMember chain up to its root and rebuild it from
' the root down, so each returns the copy of the member passed in, with copied ancestors behind
' it. ReorderHierarchies also rearranges each node's four parallel tuple lists through
' ReorderAllStrings. ReorderHierarchies and Clone stop with a message box when mCP.Parent is not a
' Member.
Imports System.Windows.Forms
Imports GarroTix.Strings

Partial Public Class CPMember
    Inherits CPFunctionMember
    Implements ILocalization

    ''' <summary>
    ''' Builds a parallel-period CPMember for destinationH, choosing the branch by runtime type.
    ''' TimeMember is tested first, so an object that matches several TypeOf tests takes the first
    ''' branch that matches. LevelUN and LevelCaption become the math base member in every branch,
    ''' and for plain and CP members they are also the level argument of the ParallelPeriod text. A
    ''' missing level or a failed member construction returns Nothing, whereas a type that matches
    ''' no branch throws.
    ''' </summary>
    Public Shared Function CreateCPParallelMember(ByVal destinationH As IHierarchy, ByVal LevelUN As String, ByVal LevelCaption As String) As CPMember
        Dim cpm As CPMember = Nothing

        If TypeOf destinationH Is TimeMember Then
            Dim destinationCPTimeMember As String = ""
            Dim tM As TimeMember = DirectCast(destinationH, TimeMember)
            Dim l As Level
            ' A time member without a level cannot supply a template member, so the caller gets
            ' Nothing rather than an exception.
            If tM.Level IsNot Nothing Then
                l = tM.Level
            Else
                Return Nothing
            End If
            Dim m2 As Member = Nothing
            ' Any construction failure is swallowed and shows up as Nothing in the check below,
            ' which returns Nothing instead of throwing.
            Try
                m2 = New Member(l)
            Catch ex As Exception
            End Try
            If m2 Is Nothing Then
                Return Nothing
            End If
            If TypeOf destinationH Is TimeMember Then
                ' The returned member and its base element are two separate CPMembers over the
                ' same template member m2. The first carries the time option and the second the
                ' server-member option, and they are linked through MCPBaseElement.
                cpm = New CPMember(m2, True, True)
                cpm.CPMemberOption = CPOption.CPOption_CPTimeMember

                Dim cpmB As New CPMember(m2, True, True)
                cpmB.CPMemberOption = CPOption.CPOption_ServerMember

                cpm.MCPBaseElement = cpmB

                Dim setForFilter As String = ""
                Dim time_cp_parallel_window As String = ""
                Dim time_cp_pPeriod_window As String = ""
                ' In aggregate mode the tuple is a single name or expression taken from tM. The
                ' three count tests are mutually exclusive: only parallel periods, only
                ' periods-to-date, or both. When both counts are zero, TupleMembersUN ends up
                ' empty and TupleWithMemberExpression is never assigned.
                If tM.DefaultAction = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                    time_cp_parallel_window = ""
                    If tM.CPParallelPeriods.Count > 0 AndAlso tM.CPPeriodsToDates.Count = 0 Then
                        time_cp_parallel_window &= tM.GetParallelPeriodsMdx(False, True)
                        cpm.TupleWithMemberExpression = tM.PPWithMemberExpression1
                    End If

                    ' With only periods-to-date, the aggregate name is paired with the PTD
                    ' with-member expression rather than the parallel-period one.
                    If tM.CPPeriodsToDates.Count > 0 And tM.CPParallelPeriods.Count = 0 Then
                        time_cp_parallel_window &= tM.PTDAggregateName
                        cpm.TupleWithMemberExpression = tM.PTDWithMemberExpression
                    End If

                    ' With both kinds present, the combined aggregate unique name is used together
                    ' with the parallel-period with-member expression.
                    If tM.CPPeriodsToDates.Count > 0 And tM.CPParallelPeriods.Count > 0 Then
                        time_cp_parallel_window &= tM.PPAggregateUniqueName1(True)
                        cpm.TupleWithMemberExpression = tM.PPWithMemberExpression1
                    End If
                    time_cp_parallel_window &= ""
                    cpm.TupleMembersUN = time_cp_parallel_window
                    ' The caption is the time member's own caption, whichever fragment was chosen
                    ' above.
                    cpm.TupleCaption = tM.Caption
                Else
                    ' Outside aggregate mode the MDX set text is wrapped in braces here and again
                    ' at the assignment, so a fragment X becomes {{X}}, or {{}} when both counts
                    ' are zero. In this mode the with-member expression is the parallel-period one
                    ' regardless of which fragment was used.
                    time_cp_parallel_window = "{"
                    If tM.CPParallelPeriods.Count > 0 AndAlso tM.CPPeriodsToDates.Count = 0 Then
                        time_cp_parallel_window &= tM.GetParallelPeriodsMdx(False, True)
                    End If

                    If tM.CPPeriodsToDates.Count > 0 And tM.CPParallelPeriods.Count = 0 Then
                        time_cp_parallel_window &= tM.GetPeriodsToDateMdx(False)
                    End If

                    If tM.CPPeriodsToDates.Count > 0 And tM.CPParallelPeriods.Count > 0 Then
                        time_cp_parallel_window &= tM.GetMdx(False, True)
                    End If
                    time_cp_parallel_window &= "}"
                    cpm.TupleMembersUN = "{" & time_cp_parallel_window & "}"
                    cpm.TupleWithMemberExpression = tM.PPWithMemberExpression1
                    cpm.TupleCaption = tM.Caption
                End If
            End If

            ' Set for the time branch after either mode; the other two branches set these same
            ' properties themselves.
            cpm.MathBaseMemberUniqueName = LevelUN
            cpm.MathBaseMemberCaption = LevelCaption
        ElseIf TypeOf destinationH Is Member Then
            Dim setForFilter As String = ""
            Dim m1 As Member = DirectCast(destinationH, Member)
            Dim l As Level
            ' The level is only checked and not used afterwards, but a member without a level
            ' still makes the method return Nothing.
            If m1.Level IsNot Nothing Then
                l = m1.Level
            Else
                Return Nothing
            End If
            Dim m2 As Member = Nothing
            Try
                ' The source member itself becomes the template, so unlike the time and CP
                ' branches no new Member is built from a level.
                m2 = m1
            Catch ex As Exception
            End Try
            If m2 Is Nothing Then
                Return Nothing
            End If
            ' As in the time branch, the result and its base element wrap the same member, with
            ' the base marked as a server member.
            cpm = New CPMember(m2, True, True)
            cpm.CPMemberOption = CPOption.CPOption_Parallel_Member

            Dim cpmB As New CPMember(m2, True, True)
            cpmB.CPMemberOption = CPOption.CPOption_ServerMember

            cpm.MCPBaseElement = cpmB

            Dim exping_mem_cp_pPeriod_window As String = ""
            Dim cp_parallel_window As String = ""
            Dim cp_pPeriod_window As String = ""

            ' Uses MDX ParallelPeriod with a lag of 1 at level LevelUN. For LevelUN [Date].[Year]
            ' and member [Date].[Q1 2010], TupleMembersUN becomes ParallelPeriod([Date].[Year], 1,
            ' [Date].[Q1 2010]), and the caption PP(Year, 1, Q1 2010) mirrors it using captions.
            cp_parallel_window = "ParallelPeriod(" & LevelUN & ", 1, " & m2.UniqueName & ")"
            cpm.TupleMembersUN = cp_parallel_window
            cpm.MathBaseMemberUniqueName = LevelUN
            cpm.MathBaseMemberCaption = LevelCaption
            cpm.TupleCaption = "PP(" & LevelCaption & ", 1, " & m2.Caption & ")"
        ElseIf TypeOf destinationH Is CPMember Then
            Dim setForFilter As String = ""
            Dim m1 As CPMember = DirectCast(destinationH, CPMember)
            Dim l As Level
            ' For a CPMember source the template comes from its DescendantLevel, which
            ' ReorderHierarchies sets on the copy it returns and which both clone methods copy
            ' from the source.
            If m1.DescendantLevel IsNot Nothing Then
                l = m1.DescendantLevel
            Else
                Return Nothing
            End If
            Dim m2 As Member = Nothing
            Try
                m2 = New Member(l)
            Catch ex As Exception
            End Try
            If m2 Is Nothing Then
                Return Nothing
            End If
            ' This constructor overload also receives m1. MCPBaseElement then points at m1 itself
            ' instead of at a new server-member wrapper, and m1's with-member expression is
            ' carried over unchanged.
            cpm = New CPMember(m2, m1, True, True)
            cpm.CPMemberOption = CPOption.CPOption_Parallel_Member

            Dim exping_mem_cp_pPeriod_window As String = ""
            Dim cp_parallel_window As String = ""
            Dim cp_pPeriod_window As String = ""

            cpm.MCPBaseElement = m1
            cpm.MathBaseMemberUniqueName = LevelUN
            cpm.MathBaseMemberCaption = LevelCaption

            ' The ParallelPeriod text wraps m1's unique name, so the result is one period back at
            ' LevelUN from whatever m1 resolves to.
            cp_parallel_window = "ParallelPeriod(" & LevelUN & ", 1, " & m1.UniqueName & ")"
            cpm.TupleMembersUN = cp_parallel_window

            cpm.TupleWithMemberExpression = m1.TupleWithMemberExpression

            cpm.TupleCaption = "PP(" & LevelCaption & ", 1, " & m1.Caption & ")"
        End If
        ' Reached with cpm empty only when destinationH matched none of the three types, because
        ' every branch that could leave cpm empty has already returned.
        If cpm Is Nothing Then
            Throw New Exception("CPMember.CreateSet failed!")
        End If
        Return cpm
    End Function


    ''' <summary>
    ''' These are plain pass-through properties over the mvar fields. ReorderHierarchies, Clone and
    ''' CloneSetNewParent copy each of them from source to copy, so any new property of this kind
    ''' also needs a line in each of those methods.
    ''' </summary>
    Public Property CPYMDuniqueName() As String
        Get
            Return mvarYMDuniqueName
        End Get
        Set(ByVal Value As String)
            mvarYMDuniqueName = Value
        End Set
    End Property

    Public Property CPYMDcaption() As String
        Get
            Return mvarYMDcaption
        End Get
        Set(ByVal Value As String)
            mvarYMDcaption = Value
        End Set
    End Property

    Public Property MathCaptionByUser() As String
        Get
            Return mvarCaptionByUser
        End Get
        Set(ByVal Value As String)
            mvarCaptionByUser = Value
        End Set
    End Property

    Public Property MathFormatStringByUser() As String
        Get
            Return mvarFormatStringByUser
        End Get
        Set(ByVal Value As String)
            mvarFormatStringByUser = Value
        End Set
    End Property

    Public Property MathAddedMemberUniqueName() As String
        Get
            Return mvarAddedMemberUniqueName
        End Get
        Set(ByVal Value As String)
            mvarAddedMemberUniqueName = Value
        End Set
    End Property

    Public Property MathAddedMemberCaption() As String
        Get
            Return mvarAddedMemberCaption
        End Get
        Set(ByVal Value As String)
            mvarAddedMemberCaption = Value
        End Set
    End Property

    Public Property MathAddedMemberWithExpression() As String
        Get
            Return mvarMathAddedMemberWithExpression
        End Get
        Set(ByVal Value As String)
            mvarMathAddedMemberWithExpression = Value
        End Set
    End Property

    Public Property MathBaseMemberUniqueName() As String
        Get
            Return mvarBaseMemberUniqueName
        End Get
        Set(ByVal Value As String)
            mvarBaseMemberUniqueName = Value
        End Set
    End Property

    Public Property MathBaseMemberCaption() As String
        Get
            Return mvarBaseMemberCaption
        End Get
        Set(ByVal Value As String)
            mvarBaseMemberCaption = Value
        End Set
    End Property

    Public Property MathBaseMemberWithExpression() As String
        Get
            Return mvarMathBaseMemberWithExpression
        End Get
        Set(ByVal Value As String)
            mvarMathBaseMemberWithExpression = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the operation code as a string, not a number; MathOperation recognizes only "0"
    ''' through "5".
    ''' </summary>
    Public Property MathOperationType() As String
        Get
            Return mvarMathOperationType
        End Get
        Set(ByVal Value As String)
            mvarMathOperationType = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a string and copied verbatim, node by node, by the clone and reorder methods.
    ''' </summary>
    Public Property MathSolveOrder() As String
        Get
            Return mvarMathSolveOrder
        End Get
        Set(ByVal Value As String)
            mvarMathSolveOrder = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the code to a formula template over operands M1 and M2; any other value, including
    ''' Nothing, gives an empty string. Codes 2 and 4 differ only in the divisor: with M1 = 80 and
    ''' M2 = 100, code 2 gives (100 - 80)/100 = 0.2 and code 4 gives (100 - 80)/80 = 0.25.
    ''' </summary>
    Public ReadOnly Property MathOperation() As String
        Get
            If MathOperationType = "0" Then
                Return "M1 + M2"
            ElseIf MathOperationType = "1" Then
                Return "M1 - M2"
            ElseIf MathOperationType = "2" Then
                Return "(M2 - M1)/(M2)"
            ElseIf MathOperationType = "3" Then
                Return "M1 / M2"
            ElseIf MathOperationType = "4" Then
                Return "(M2 - M1)/(M1)"
            ElseIf MathOperationType = "5" Then
                Return "M1 * M2"
            Else
                Return ""
            End If
        End Get
    End Property

    Private Function ReorderStrings(ByVal NewHierarchyOrder As CPStrings, ByRef inputStrings As CPStrings) As CPStrings
    End Function

    ''' <summary>
    ''' Builds new aligned tuple lists in the order given by NewHierarchyOrder. For each requested
    ''' hierarchy it scans cpm's hierarchy list and takes the member, dimension and caption at the
    ''' same index, so the four source lists must be parallel and at least as long as the hierarchy
    ''' list. Hierarchies not requested are dropped, requested ones not present add nothing, and a
    ''' hierarchy listed twice in cpm is taken twice. Example: source [A, B, C] with order [C, A]
    ''' gives [C, A], and B's entries are discarded.
    ''' </summary>
    Private Function ReorderAllStrings(ByVal NewHierarchyOrder As CPStrings, ByRef cpm As CPMember, ByRef targetcpm As CPMember) As CPStrings
        Dim c As New CPStrings
        Dim cap As New CPStrings
        Dim [dim] As New CPStrings
        Dim hr As CPStrings
        Dim memb As New CPStrings
        hr = New CPStrings
        Dim hIndex As Integer, cIndex As Integer

        For hIndex = 0 To NewHierarchyOrder.Count - 1
            For cIndex = 0 To cpm.TupleHierarchiesStrings.Count - 1
                If cpm.TupleHierarchiesStrings(cIndex) = NewHierarchyOrder(hIndex) Then
                    hr.Add(cpm.TupleHierarchiesStrings(cIndex))
                    memb.Add(cpm.TupleMembersStrings(cIndex))
                    [dim].Add(cpm.TupleDimensionsStrings(cIndex))
                    cap.Add(cpm.TupleCaptionStrings(cIndex))
                End If
            Next
        Next

        ' Writes the four new lists onto targetcpm and returns the hierarchy list, which the
        ' caller then assigns to the same property again.
        targetcpm.TupleMembersStrings = memb
        targetcpm.TupleCaptionStrings = cap
        targetcpm.TupleHierarchiesStrings = hr
        targetcpm.TupleDimensionsStrings = [dim]

        Return hr
    End Function

    ''' <summary>
    ''' Joins hierarchy names with "||" and trims the trailing separator: [A, B] gives "A||B||" and
    ''' then "A||B", while an empty list gives "". The length test skips trimming when the text is
    ''' exactly two characters, so a single empty name stays "||".
    ''' </summary>
    Private Function ReorderHierarchyString(ByRef cp As CPMember) As String
        Dim hrcs As String = ""
        For hrcInd As Integer = 0 To cp.TupleHierarchiesStrings.Count - 1
            hrcs &= cp.TupleHierarchiesStrings(hrcInd) & "||"
        Next

        If hrcs.Length > 2 Then
            hrcs = hrcs.Substring(0, hrcs.Length - 2)
        End If
        Return hrcs
    End Function

    ''' <summary>
    ''' Uses the same "||" join and trim as ReorderHierarchyString, applied to the dimension list.
    ''' </summary>
    Private Function ReorderDimensionString(ByRef cp As CPMember) As String
        Dim dcs As String = ""
        For dimind As Integer = 0 To cp.TupleDimensionsStrings.Count - 1
            dcs &= cp.TupleDimensionsStrings(dimind) & "||"
        Next

        If dcs.Length > 2 Then
            dcs = dcs.Substring(0, dcs.Length - 2)
        End If

        Return dcs
    End Function

    ''' <summary>
    ''' Builds a parenthesized caption: [Q1, Bikes] gives "(Q1||Bikes||", which is trimmed to
    ''' "(Q1||Bikes" and closed as "(Q1||Bikes)". Because of the opening parenthesis an empty list
    ''' is never trimmed, so it yields "()".
    ''' </summary>
    Private Function ReorderTupleCaptionString(ByRef cp As CPMember) As String
        Dim tupCap As String = "("

        For tupupCapInd As Integer = 0 To cp.TupleCaptionStrings.Count - 1
            tupCap &= cp.TupleCaptionStrings(tupupCapInd) & "||"
        Next

        If tupCap.Length > 2 Then
            tupCap = tupCap.Substring(0, tupCap.Length - 2)
        End If
        tupCap &= ")"
        Return tupCap
    End Function

    ''' <summary>
    ''' Rebuilds mCP's chain with each node's tuple lists reordered to NewHierarchyOrder and returns
    ''' the copy of mCP. NewHierarchyOrder must not be empty, since its first entry picks the
    ''' hierarchy whose base member anchors the root copy. The returned node's DescendantLevel
    ''' becomes that hierarchy's first level, or a new level named Unknown when the hierarchy has no
    ''' levels.
    ''' </summary>
    Public Function ReorderHierarchies(ByVal NewHierarchyOrder As CPStrings, ByVal mCP As CPMember, ByRef cube As Cube) As CPMember
        Dim cpm As CPMember
        'Find base member:
        Dim cr = cube.GetHeirarchyFromString(NewHierarchyOrder(0))
        Dim existing_level As Level
        If (cr IsNot Nothing AndAlso cr.Levels IsNot Nothing AndAlso cr.Levels.Count > 0) Then
            existing_level = cr.Levels(0)
        Else
            If cr IsNot Nothing Then
                existing_level = New Level(cr)
                existing_level.Name = "Unknown"
            Else
                ' Nothing is returned when the cube has no hierarchy for the first name.
                Return Nothing
            End If
        End If
        Dim newParentMember As Member
        If existing_level.MemberCount > 0 Then
            newParentMember = New Member(existing_level)
            newParentMember.Name = "baseMember"
        Else
            newParentMember = New Member(existing_level)
            newParentMember.Name = "baseMember"
        End If

        'Create list of members from base to LOW
        Dim startCP As CPMember
        Dim parentMember As Member = Nothing
        Dim cpl As CPMembers
        Dim chainCount As Integer = 0
        Dim tCP As CPMember
        ' Only an exact Member runtime type qualifies here. With a derived type or no parent at
        ' all, the method shows an error message box and returns Nothing.
        If mCP.Parent IsNot Nothing AndAlso mCP.Parent.GetType() Is GetType(Member) Then
            parentMember = mCP.Parent
        End If
        If parentMember Is Nothing Then
            MessageBox.Show("No parent member for selected CPmember. Clone operation aborted.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End If
        ' Collects the chain from mCP up through its ParentCPMember links. cpl(0) is mCP and the
        ' last entry is the root, so for root R, middle X and mCP the list is [mCP, X, R].
        tCP = mCP.ParentCPMember
        cpl = New CPMembers
        cpl.Add(mCP, True)
        While (tCP IsNot Nothing)
            chainCount += 1
            cpl.Add(tCP, True)
            tCP = tCP.ParentCPMember
        End While
        'Build chain
        startCP = New CPMember(newParentMember, True, True)
        ' Walks from the root down to mCP. The first pass fills the root copy, which is built over
        ' the new base member. Each later pass wraps the previous copy as its parent CPMember over
        ' mCP's original parent member, so [mCP, X, R] yields R' <- X' <- mCP', and mCP' is the
        ' node returned.
        For c As Integer = cpl.Count - 1 To 0 Step -1
            If c <> cpl.Count - 1 Then
                'parent: last tmember
                startCP = New CPMember(parentMember, startCP, True, True)
            End If
            startCP.TupleWithMemberExpressionStrings = cpl(c).TupleWithMemberExpressionStrings
            startCP.TupleWithMemberExpression = cpl(c).TupleWithMemberExpression


            'Reorder

            startCP.TupleHierarchiesStrings = ReorderAllStrings(NewHierarchyOrder, cpl(c), startCP)


            startCP.TupleHierarchiesCount = startCP.TupleHierarchiesStrings.Count

            ' TupleCreateElements runs after the reordered lists and the count are in place and
            ' before TupleMembersUN is read, so the new unique name assigned next is taken from
            ' the reordered state.
            startCP.TupleCreateElements()

            startCP.CPmemberUniqueName_New = startCP.TupleMembersUN

            ' Copies the remaining settings from the matching source node; only CPInnerFunction is
            ' taken from mCP at every level. DescendantLevel is not copied per node and is set
            ' only on the returned node after the loop.
            startCP.Name = cpl(c).Name
            startCP.MojPomak = cpl(c).MojPomak
            startCP.MojFormat = cpl(c).MojFormat
            startCP.MojF = cpl(c).MojF
            startCP.MCPBaseElement = cpl(c).MCPBaseElement
            startCP.MCPBase = cpl(c).MCPBase
            startCP.Lag = cpl(c).Lag
            startCP.DisplayType = cpl(c).DisplayType
            startCP.CPMemberOption = cpl(c).CPMemberOption
            startCP.CPmemberCaption_New = cpl(c).CPmemberCaption_New
            startCP.CPMemberCaption = cpl(c).CPMemberCaption
            startCP.CPMCaption = cpl(c).CPMCaption
            startCP.CPInnerFunction = mCP.CPInnerFunction

            startCP.CPYMDcaption = cpl(c).CPYMDcaption
            startCP.CPYMDuniqueName = cpl(c).CPYMDuniqueName

            startCP.MathAddedMemberCaption = cpl(c).MathAddedMemberCaption
            startCP.MathAddedMemberUniqueName = cpl(c).MathAddedMemberUniqueName
            startCP.MathAddedMemberWithExpression = cpl(c).MathAddedMemberWithExpression
            startCP.MathBaseMemberCaption = cpl(c).MathBaseMemberCaption
            startCP.MathBaseMemberUniqueName = cpl(c).MathBaseMemberUniqueName
            startCP.MathBaseMemberWithExpression = cpl(c).MathBaseMemberWithExpression
            startCP.MathCaptionByUser = cpl(c).MathCaptionByUser
            startCP.MathOperationType = cpl(c).MathOperationType
            startCP.MathFormatStringByUser = cpl(c).MathFormatStringByUser
            startCP.MathSolveOrder = cpl(c).MathSolveOrder
        Next

        startCP.DescendantLevel = existing_level
        Return startCP
    End Function

    ''' <summary>
    ''' Copies mCP's chain without reordering. Every level is built over mCP's own parent Member,
    ''' and each source node's tuple strings, captions and settings, DescendantLevel included, are
    ''' assigned as they are. The same exact-type parent check as in ReorderHierarchies applies, and
    ''' the copy of mCP is returned.
    ''' </summary>
    Public Function Clone(ByVal mCP As CPMember) As CPMember
        Dim cpm As CPMember
        Dim newParentMember As Member = Nothing
        Dim cpl As CPMembers
        Dim chainCount As Integer = 0
        Dim tCP As CPMember
        If mCP.Parent IsNot Nothing AndAlso mCP.Parent.GetType() Is GetType(Member) Then
            newParentMember = mCP.Parent
        End If

        If newParentMember Is Nothing Then
            MessageBox.Show("No parent member for selected CPmember. Clone operation aborted.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End If
        ' Uses the same root-last chain collection as ReorderHierarchies; the loop below reads it
        ' from the end.
        tCP = mCP.ParentCPMember
        cpl = New CPMembers
        cpl.Add(mCP, True)
        While (tCP IsNot Nothing)
            chainCount += 1
            cpl.Add(tCP, True)
            tCP = tCP.ParentCPMember
        End While
        ' The root copy is created before the loop, and each later pass wraps the previous copy,
        ' so the parent links in the copy mirror the source chain level for level.
        cpm = New CPMember(newParentMember, True, True)
        For c As Integer = cpl.Count - 1 To 0 Step -1
            If c <> cpl.Count - 1 Then
                'parent: last tmember
                cpm = New CPMember(newParentMember, cpm, True, True)
            End If
            cpm.TupleWithMemberExpressionStrings = cpl(c).TupleWithMemberExpressionStrings
            cpm.TupleWithMemberExpression = cpl(c).TupleWithMemberExpression
            cpm.TupleMembersStrings = cpl(c).TupleMembersStrings
            cpm.TupleMembersUN = cpl(c).TupleMembersUN
            cpm.TupleHierarchiesStrings = cpl(c).TupleHierarchiesStrings
            cpm.TupleHierarchiesUN = cpl(c).TupleHierarchiesUN
            cpm.TupleHierarchiesCount = cpl(c).TupleHierarchiesCount
            cpm.TupleDimensionsUN = cpl(c).TupleDimensionsUN
            cpm.TupleDimensionsStrings = cpl(c).TupleDimensionsStrings
            cpm.TupleCaption = cpl(c).TupleCaption
            cpm.TupleCaptionStrings = cpl(c).TupleCaptionStrings
            cpm.Name = cpl(c).Name
            cpm.MojPomak = cpl(c).MojPomak
            cpm.MojFormat = cpl(c).MojFormat
            cpm.MojF = cpl(c).MojF
            cpm.MCPBaseElement = cpl(c).MCPBaseElement
            cpm.MCPBase = cpl(c).MCPBase
            cpm.Lag = cpl(c).Lag
            cpm.DisplayType = cpl(c).DisplayType
            cpm.DescendantLevel = cpl(c).DescendantLevel
            cpm.CPmemberUniqueName_New = cpl(c).CPmemberUniqueName_New
            cpm.CPMemberOption = cpl(c).CPMemberOption
            cpm.CPmemberCaption_New = cpl(c).CPmemberCaption_New
            cpm.CPMemberCaption = cpl(c).CPMemberCaption
            cpm.CPMCaption = cpl(c).CPMCaption
            ' Every level gets mCP's inner function, not the one stored on the matching source
            ' node.
            cpm.CPInnerFunction = mCP.CPInnerFunction

            cpm.CPYMDcaption = cpl(c).CPYMDcaption
            cpm.CPYMDuniqueName = cpl(c).CPYMDuniqueName

            cpm.MathAddedMemberCaption = cpl(c).MathAddedMemberCaption
            cpm.MathAddedMemberUniqueName = cpl(c).MathAddedMemberUniqueName
            cpm.MathAddedMemberWithExpression = cpl(c).MathAddedMemberWithExpression
            cpm.MathBaseMemberCaption = cpl(c).MathBaseMemberCaption
            cpm.MathBaseMemberUniqueName = cpl(c).MathBaseMemberUniqueName
            cpm.MathBaseMemberWithExpression = cpl(c).MathBaseMemberWithExpression
            cpm.MathCaptionByUser = cpl(c).MathCaptionByUser
            cpm.MathOperationType = cpl(c).MathOperationType
            cpm.MathFormatStringByUser = cpl(c).MathFormatStringByUser
            cpm.MathSolveOrder = cpl(c).MathSolveOrder
        Next

        Return cpm
    End Function

    ''' <summary>
    ''' Works like Clone, except that every level of the copied chain is built over NewParent
    ''' instead of mCP's parent. There is no parent check and no message box, so a chain is copied
    ''' even when the source parent is not a Member.
    ''' </summary>
    Public Function CloneSetNewParent(ByVal mCP As CPMember, ByVal NewParent As Member) As CPMember
        Dim cpm As CPMember
        Dim newParentMember As Member
        Dim cpl As CPMembers
        Dim chainCount As Integer = 0
        Dim tCP As CPMember
        If mCP.Parent IsNot Nothing AndAlso mCP.Parent.GetType() Is GetType(Member) Then
            newParentMember = mCP.Parent
        End If

        tCP = mCP.ParentCPMember
        cpl = New CPMembers
        cpl.Add(mCP, True)
        While (tCP IsNot Nothing)
            chainCount += 1
            cpl.Add(tCP, True)
            tCP = tCP.ParentCPMember
        End While
        ' NewParent goes straight to the constructors, and the chain being copied is the same
        ' root-last list that Clone uses.
        cpm = New CPMember(NewParent, True, True)
        For c As Integer = cpl.Count - 1 To 0 Step -1
            If c <> cpl.Count - 1 Then
                'parent: last tmember
                cpm = New CPMember(NewParent, cpm, True, True)
            End If
            cpm.TupleWithMemberExpressionStrings = cpl(c).TupleWithMemberExpressionStrings
            cpm.TupleWithMemberExpression = cpl(c).TupleWithMemberExpression
            cpm.TupleMembersStrings = cpl(c).TupleMembersStrings
            cpm.TupleMembersUN = cpl(c).TupleMembersUN
            cpm.TupleHierarchiesStrings = cpl(c).TupleHierarchiesStrings
            cpm.TupleHierarchiesUN = cpl(c).TupleHierarchiesUN
            cpm.TupleHierarchiesCount = cpl(c).TupleHierarchiesCount
            cpm.TupleDimensionsUN = cpl(c).TupleDimensionsUN
            cpm.TupleDimensionsStrings = cpl(c).TupleDimensionsStrings
            cpm.TupleCaption = cpl(c).TupleCaption
            cpm.TupleCaptionStrings = cpl(c).TupleCaptionStrings
            cpm.Name = cpl(c).Name
            cpm.MojPomak = cpl(c).MojPomak
            cpm.MojFormat = cpl(c).MojFormat
            cpm.MojF = cpl(c).MojF
            cpm.MCPBaseElement = cpl(c).MCPBaseElement
            cpm.MCPBase = cpl(c).MCPBase
            cpm.Lag = cpl(c).Lag
            cpm.DisplayType = cpl(c).DisplayType
            cpm.DescendantLevel = cpl(c).DescendantLevel
            cpm.CPmemberUniqueName_New = cpl(c).CPmemberUniqueName_New
            cpm.CPMemberOption = cpl(c).CPMemberOption
            cpm.CPmemberCaption_New = cpl(c).CPmemberCaption_New
            cpm.CPMemberCaption = cpl(c).CPMemberCaption
            cpm.CPMCaption = cpl(c).CPMCaption
            ' As in Clone, the inner function comes from mCP at each level.
            cpm.CPInnerFunction = mCP.CPInnerFunction

            cpm.CPYMDcaption = cpl(c).CPYMDcaption
            cpm.CPYMDuniqueName = cpl(c).CPYMDuniqueName

            cpm.MathAddedMemberCaption = cpl(c).MathAddedMemberCaption
            cpm.MathAddedMemberUniqueName = cpl(c).MathAddedMemberUniqueName
            cpm.MathAddedMemberWithExpression = cpl(c).MathAddedMemberWithExpression
            cpm.MathBaseMemberCaption = cpl(c).MathBaseMemberCaption
            cpm.MathBaseMemberUniqueName = cpl(c).MathBaseMemberUniqueName
            cpm.MathBaseMemberWithExpression = cpl(c).MathBaseMemberWithExpression
            cpm.MathCaptionByUser = cpl(c).MathCaptionByUser
            cpm.MathOperationType = cpl(c).MathOperationType
            cpm.MathFormatStringByUser = cpl(c).MathFormatStringByUser
            cpm.MathSolveOrder = cpl(c).MathSolveOrder
            cpm.MathAddedMemberCaption = cpl(c).MathAddedMemberCaption
            cpm.MathAddedMemberUniqueName = cpl(c).MathAddedMemberUniqueName
            cpm.MathAddedMemberWithExpression = cpl(c).MathAddedMemberWithExpression
            cpm.MathBaseMemberCaption = cpl(c).MathBaseMemberCaption
            cpm.MathBaseMemberUniqueName = cpl(c).MathBaseMemberUniqueName
            cpm.MathBaseMemberWithExpression = cpl(c).MathBaseMemberWithExpression
            cpm.MathCaptionByUser = cpl(c).MathCaptionByUser
            cpm.MathOperationType = cpl(c).MathOperationType
            cpm.MathFormatStringByUser = cpl(c).MathFormatStringByUser
            cpm.MathSolveOrder = cpl(c).MathSolveOrder
        Next

        Return cpm
    End Function
End Class
