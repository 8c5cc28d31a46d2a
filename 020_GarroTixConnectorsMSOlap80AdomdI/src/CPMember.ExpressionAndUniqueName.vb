' Builds the MDX text for a CPMember: the calculated-member definitions it adds to a WITH clause,
' and the member or set expression that stands for it on an axis. WithMemberExpression and
' UniqueName both branch on the member's CPOption. For a member chained under another CPMember
' they recurse through ParentCPMember, so the text for a chain is built from its root down to the
' leaf. IsGenerate walks the same chain to decide whether a navigation step is wrapped in Generate
' over the parent's set. IsTimeFunction makes a similar walk. UniqueName stores each result in
' CPmemberUniqueName_New, and stores the year/quarter/month result in CPYMDuniqueName, while
' AggregateName and AggregateMemberExpression wrap UniqueName in an AGGREGATE calculated member.
Option Strict Off
Option Explicit On 

Imports System
Imports System.Windows.Forms
Imports GarroTix.Utility
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.Constants


Partial Public Class CPMember
    Inherits CPFunctionMember
    Implements ILocalization

#Region "Membri"

#End Region

#Region "CPmember Properties concatenated"

    ''' <summary>
    ''' Returns the WITH-clause text this member needs, as tokens separated by "|" markers and
    ''' beginning with one. Tuple, set, range, time, Aggregate_New and inner-function members hand
    ''' back TupleWithMemberExpression unchanged. Math members build their own MEMBER definition.
    ''' Every other option contributes nothing of its own and passes on what its parent chain and
    ''' inner function produce.
    ''' </summary>
    Public Overrides ReadOnly Property WithMemberExpression As String
        Get
            ' These six options share one result, so each returns the precomputed
            ' TupleWithMemberExpression and ignores the parent chain.
            If CPMemberOption = CPMember.CPOption.CPOption_Tuple Then
                Return TupleWithMemberExpression
            ElseIf CPMemberOption = CPMember.CPOption.CPOption_Set Then
                Return TupleWithMemberExpression
            ElseIf CPMemberOption = CPMember.CPOption.CPOption_CPRangeMember Then
                Return TupleWithMemberExpression
            ElseIf CPMemberOption = CPMember.CPOption.CPOption_CPTimeMember Then
                Return TupleWithMemberExpression
            ElseIf CPMemberOption = CPMember.CPOption.CPOption_Aggregate_New Then
                Return TupleWithMemberExpression
            ElseIf CPMemberOption = CPMember.CPOption.CPOption_InnerFunction Then

                Return TupleWithMemberExpression
            ElseIf CPMemberOption = CPMember.CPOption.CPOption_Math Then

                Dim MemberWithExpression As String = ""
                ' The operator defaults to plus, which is what code "0" and any unlisted code
                ' keep. Codes "1", "2" and "4" subtract, "3" divides and "5" multiplies. For
                ' example, code "3" with base [M].[A] and added [M].[B] gives "[M].[A] / [M].[B]".
                Dim ArithmethicOperator As String = " + "

                If MathOperationType = "1" Or MathOperationType = "2" Or MathOperationType = "4" Then
                    ArithmethicOperator = " - "
                ElseIf MathOperationType = "3" Then
                    ArithmethicOperator = " / "
                ElseIf MathOperationType = "5" Then
                    ArithmethicOperator = " * "
                End If

                ' Codes 0, 1, 3 and 5 are plain binary operations of the form base, operator,
                ' added. Codes 2 and 4 are ratios handled below.
                If MathOperationType = "0" Or MathOperationType = "1" Or MathOperationType = "3" Or MathOperationType = "5" Then

                    ' With UniqueName U, base [M].[A], added [M].[B] and code "1", this yields
                    ' "|MEMBER|U|AS|'|[M].[A] - [M].[B]|'". The single quotes around the formula
                    ' are their own "|" tokens.
                    MemberWithExpression = "|MEMBER|" & UniqueName & "|AS|'" & "|" & MathBaseMemberUniqueName & ArithmethicOperator & MathAddedMemberUniqueName & "|'"
                    ' FORMAT_STRING is added only when the user supplied one, and it is wrapped in
                    ' single quotes. SOLVE_ORDER below is inserted as is, without quotes, so it
                    ' must already be valid MDX number text.
                    If MathFormatStringByUser <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,FORMAT_STRING = '" & MathFormatStringByUser & "'"
                    End If

                    If MathSolveOrder <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,SOLVE_ORDER = " & MathSolveOrder
                    End If

                    ' The operands' own WITH definitions follow this member's definition, so
                    ' calculated operands are declared in the same clause. An operand with no
                    ' definition leaves an empty slot between "|" markers.
                    MemberWithExpression = MemberWithExpression & "|" & MathBaseMemberWithExpression & "|" & MathAddedMemberWithExpression

                    Return MemberWithExpression

                ElseIf MathOperationType = "2" Then

                    MemberWithExpression = "|MEMBER|" & UniqueName & "|AS|'"
                    ' Code "2" puts the added member first, giving (added - base) / added. For
                    ' example, base 80 and added 100 give (100 - 80) / 100 = 0.2.
                    MemberWithExpression = MemberWithExpression & "|(" & MathAddedMemberUniqueName & ArithmethicOperator & MathBaseMemberUniqueName & ")"
                    MemberWithExpression = MemberWithExpression & "|/|" & MathAddedMemberUniqueName
                    MemberWithExpression = MemberWithExpression & "|'"
                    If MathFormatStringByUser <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,FORMAT_STRING = '" & MathFormatStringByUser & "'"
                    End If

                    If MathSolveOrder <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,SOLVE_ORDER = " & MathSolveOrder
                    End If

                    MemberWithExpression = MemberWithExpression & "|" & MathBaseMemberWithExpression & "|" & MathAddedMemberWithExpression


                    Return MemberWithExpression

                ElseIf MathOperationType = "4" Then

                    MemberWithExpression = "|MEMBER|" & UniqueName & "|AS|'"
                    ' Code "4" keeps base first, giving (base - added) / added. For example, base
                    ' 120 and added 100 give (120 - 100) / 100 = 0.2.
                    MemberWithExpression = MemberWithExpression & "|(" & MathBaseMemberUniqueName & ArithmethicOperator & MathAddedMemberUniqueName & ")"
                    MemberWithExpression = MemberWithExpression & "|/|" & MathAddedMemberUniqueName
                    MemberWithExpression = MemberWithExpression & "|'"
                    If MathFormatStringByUser <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,FORMAT_STRING = '" & MathFormatStringByUser & "'"
                    End If

                    If MathSolveOrder <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,SOLVE_ORDER = " & MathSolveOrder
                    End If


                    MemberWithExpression = MemberWithExpression & "|" & MathBaseMemberWithExpression & "|" & MathAddedMemberWithExpression

                    Return MemberWithExpression

                ElseIf MathOperationType.StartsWith("6|||") Then
                    Dim sExpression = ""
                    Dim aExpression() As String
                    ' Split breaks the text at every "6|||". For "6|||M1*M2" the parts are "" and
                    ' "M1*M2", so element 1 is the formula template. If the marker appears again,
                    ' only the text up to that second marker is kept.
                    aExpression = Split(MathOperationType, "6|||")
                    If aExpression.Length > 1 Then
                        sExpression = aExpression(1)
                    End If

                    ' math with 2 members
                    sExpression = Replace(sExpression, "M1", MathBaseMemberUniqueName, 1, -1, CompareMethod.Text)
                    ' Replace runs case-insensitively over the whole template and swaps every M1
                    ' and M2 for the base and added unique names. For example, "(M1-M2)/M2"
                    ' becomes "([M].[A]-[M].[B])/[M].[B]". A token such as "m1" inside longer text
                    ' is replaced as well.
                    sExpression = Replace(sExpression, "M2", MathAddedMemberUniqueName, 1, -1, CompareMethod.Text)

                    MemberWithExpression = "|MEMBER|" & UniqueName & "|AS|'"
                    MemberWithExpression = MemberWithExpression & "|" & sExpression
                    MemberWithExpression = MemberWithExpression & "|'"
                    If MathFormatStringByUser <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,FORMAT_STRING = '" & MathFormatStringByUser & "'"
                    End If

                    If MathSolveOrder <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,SOLVE_ORDER = " & MathSolveOrder
                    End If


                    MemberWithExpression = MemberWithExpression & "|" & MathBaseMemberWithExpression & "|" & MathAddedMemberWithExpression

                    Return MemberWithExpression

                ElseIf MathOperationType.StartsWith("7|||") Then
                    Dim sExpression = ""
                    Dim aExpression() As String
                    ' Code "7|||" carries a finished formula. It is used verbatim with no M1/M2
                    ' substitution, but the operand definitions are still appended after it.
                    aExpression = Split(MathOperationType, "7|||")
                    If aExpression.Length > 1 Then
                        sExpression = aExpression(1)
                    End If

                    MemberWithExpression = "|MEMBER|" & UniqueName & "|AS|'"
                    MemberWithExpression = MemberWithExpression & "|" & sExpression
                    MemberWithExpression = MemberWithExpression & "|'"
                    If MathFormatStringByUser <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,FORMAT_STRING = '" & MathFormatStringByUser & "'"
                    End If

                    If MathSolveOrder <> "" Then
                        MemberWithExpression = MemberWithExpression & "|,SOLVE_ORDER = " & MathSolveOrder
                    End If


                    MemberWithExpression = MemberWithExpression & "|" & MathBaseMemberWithExpression & "|" & MathAddedMemberWithExpression

                    Return MemberWithExpression

                End If

            Else
                ' The remaining options add no MEMBER definition of their own. They only forward
                ' WITH text from the parent chain and from the inner function.
                Dim ParentMemberExpression As String = ""
                Dim TempParentMemberExpression As String = ""
                ' A member with no Parent produces no WITH text.
                If mvarParent Is Nothing Then
                    Return ParentMemberExpression

                ElseIf ParentCPMember Is Nothing Then
                    ' A root member forwards only its inner function's WITH text, if it has an
                    ' inner function.
                    If Not CPInnerFunction Is Nothing Then
                        ParentMemberExpression = CPInnerFunction.WithExpression
                    End If

                Else
                    ' This reads the parent's WithMemberExpression recursively, so definitions
                    ' from every ancestor are collected. This member's inner-function text goes
                    ' after them.
                    TempParentMemberExpression = ParentCPMember.WithMemberExpression
                    If Not CPInnerFunction Is Nothing Then

                        TempParentMemberExpression = TempParentMemberExpression & CPInnerFunction.WithExpression

                    End If

                    If TempParentMemberExpression <> "" Then
                        ParentMemberExpression = TempParentMemberExpression
                    End If

                End If
                Return ParentMemberExpression
            End If


        End Get
    End Property

    ''' <summary>
    ''' Computes the MDX member or set expression for this member from its Parent or ParentCPMember
    ''' and its CPOption. The root case decorates Parent's unique name. The chained case builds on
    ''' the parent CPMember's recursively computed UniqueName, and it uses Generate when IsGenerate
    ''' reports a set-producing ancestor.
    ''' </summary>
    Public Overrides Property UniqueName() As String
        Get


            Dim CPmemberUniqueName As String = ""
            ' All the work runs inside Try. On an exception a message box is shown, and the getter
            ' still returns whatever text was built before the failure.
            Try

                ' A member with no Parent has an empty unique name. Callers further down the chain
                ' treat that empty name as the signal to stop.
                If mvarParent Is Nothing Then
                    Return CPmemberUniqueName

                ElseIf ParentCPMember Is Nothing Then
                    ' A root member starts from Parent's unique name. Options with no branch
                    ' below, such as CurrentMember, return that name unchanged.
                    CPmemberUniqueName = mvarParent.UniqueName
                    If mvarCPOption = CPMember.CPOption.CPOption_CurrentMember Then

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_MathMemberInFirstColumn Then

                        ' Names a member of the hierarchy after the user's caption. For example,
                        ' hierarchy [Product].[Product] with caption Margin gives
                        ' "[Product].[Product].[Margin]".
                        CPmemberUniqueName = Heirarchy.UniqueName & ".[" & MathCaptionByUser & "]"

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Children Then
                        CPmemberUniqueName = CPmemberUniqueName & ".CHILDREN"
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Tuple OrElse mvarCPOption = CPMember.CPOption.CPOption_Parallel_Member Then
                        ' TupleMembersUN stores its items joined by "|,|", and these options turn
                        ' that into plain commas. For example, "A|,|B" becomes "A,B". A parallel
                        ' member's is its ParallelPeriod(...) expression (CreateCPParallelMember).
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Set Then
                        ' Set, Firts_N, Order, Item, Limit and Intersect all reuse the stored
                        ' member list the same way as the tuple branch above.
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Firts_N Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Order Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Item Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Limit Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Intersect Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Descendants Then
                        ' Descendants is emitted only when the chosen level is at or below the
                        ' parent's level. For example, a parent at depth 1 with a level at depth 3
                        ' gives "Descendants ( P,L,SELF )". Otherwise the result stays as Parent's
                        ' unique name.
                        If Not mvarDescendantLevel Is Nothing AndAlso mvarDescendantLevel.Depth >= Me.Parent.Level.Depth Then
                            CPmemberUniqueName = "Descendants ( " & mvarParent.UniqueName & "," & mvarDescendantLevel.UniqueName & ",SELF )"
                        End If
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_NextMember Then
                        ' Navigation options append the MDX member function to the parent's name.
                        ' For example, "[Time].[2020]" becomes "[Time].[2020].NextMember".
                        CPmemberUniqueName = CPmemberUniqueName & ".NextMember"
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_PrevMember Then
                        CPmemberUniqueName = CPmemberUniqueName & ".PrevMember"

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_FirstChild Then
                        CPmemberUniqueName = CPmemberUniqueName & ".FirstChild"

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_FirstSibling Then
                        CPmemberUniqueName = CPmemberUniqueName & ".FirstSibling"

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_LastChild Then
                        CPmemberUniqueName = CPmemberUniqueName & ".LastChild"

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_LastSibling Then
                        CPmemberUniqueName = CPmemberUniqueName & ".LastSibling"
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_CPSet Then
                        ' CPSet returns TupleMembersUN exactly as stored, keeping its "|,|"
                        ' separators.
                        CPmemberUniqueName = TupleMembersUN
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_LastPeriods Then
                        ' Lag is the number of periods. For example, Lag 3 and parent [Time].[M6]
                        ' give "LastPeriods(3,[Time].[M6])".
                        CPmemberUniqueName = "LastPeriods(" & Lag.ToString & "," & Parent.UniqueName & ")"

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Order_Ascendants_Asc Then
                        CPmemberUniqueName = "Order(Ascendants(" & Parent.UniqueName & "), ASC)"

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_MemberYYQQMM Then
                        ' The year/quarter/month name is computed once from MojF with DajYMD_1 and
                        ' cached in CPYMDuniqueName. Later reads return the cached value until
                        ' that field is cleared.
                        If CPYMDuniqueName = "" Then
                            If MojF.StartsWith("#") Then
                                CPmemberUniqueName = DajYMD_1(MojF)
                            Else
                                CPmemberUniqueName = DajYMD_1(MojF)
                            End If

                            CPYMDuniqueName = CPmemberUniqueName
                        Else
                            CPmemberUniqueName = CPYMDuniqueName
                        End If

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_InnerFunction Then
                        Dim MemberExpression As String = ""
                        ' GetFunctionMdx wraps the parent's name in the inner function. If it
                        ' returns empty text, the parent's unique name is kept.
                        If Not CPInnerFunction Is Nothing AndAlso CPmemberUniqueName <> "" Then
                            MemberExpression = GetFunctionMdx(CPInnerFunction, CPmemberUniqueName)

                        End If
                        If MemberExpression <> "" Then
                            CPmemberUniqueName = MemberExpression
                        End If

                    End If
                Else

                    Dim ParentMemberUniqueName As String = ""

                    ' This call recursively evaluates the whole parent chain. The result is then
                    ' cleared so each option below builds its text from scratch.
                    ParentMemberUniqueName = ParentCPMember.UniqueName
                    CPmemberUniqueName = ""


                    ' These options build their text from their own data rather than from the
                    ' parent's name, so an empty parent name does not stop them.
                    If mvarCPOption = CPMember.CPOption.CPOption_Tuple OrElse mvarCPOption = CPMember.CPOption.CPOption_CPTimeMember _
                       OrElse mvarCPOption = CPMember.CPOption.CPOption_Set OrElse mvarCPOption = CPMember.CPOption.CPOption_CPSet _
                       OrElse mvarCPOption = CPMember.CPOption.CPOption_CPRangeMember OrElse mvarCPOption = CPMember.CPOption.CPOption_Parallel_Member _
                       OrElse mvarCPOption = CPMember.CPOption.CPOption_LastPeriods OrElse mvarCPOption = CPMember.CPOption.CPOption_Level Then

                        ' if in set (aggregate or not) then parent is not on members axis

                    Else

                        ' For every other option an empty parent name means the chain could not be
                        ' resolved, so an empty name is returned at once.
                        If ParentMemberUniqueName = "" Then


                            Return CPmemberUniqueName
                        End If
                    End If


                    If mvarCPOption = CPMember.CPOption.CPOption_CurrentMember Then
                        ' CurrentMember and CPTimeMember take the parent's name as it is. This
                        ' evaluates the parent's getter a second time.
                        CPmemberUniqueName = CPmemberUniqueName & ParentCPMember.UniqueName

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_MemberYYQQMM Then
                        If CPYMDuniqueName = "" Then
                            If MojF.StartsWith("#") Then
                                CPmemberUniqueName = DajYMD_1(MojF)
                            Else
                                CPmemberUniqueName = DajYMD_1(MojF)
                            End If

                            CPYMDuniqueName = CPmemberUniqueName
                        Else
                            CPmemberUniqueName = CPYMDuniqueName
                        End If

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_MathMemberInFirstColumn Then

                        ' Same naming as the root case, with the caption placed under this
                        ' member's hierarchy.
                        CPmemberUniqueName = Heirarchy.UniqueName & ".[" & MathCaptionByUser & "]"

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Tuple OrElse mvarCPOption = CPMember.CPOption.CPOption_Parallel_Member Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Set Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Item Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Limit Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Firts_N Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Order Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Intersect Then
                        CPmemberUniqueName = Replace(TupleMembersUN, "|,|", ",")
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_CPTimeMember Then
                        CPmemberUniqueName = CPmemberUniqueName & ParentCPMember.UniqueName
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_CPSet Then
                        CPmemberUniqueName = TupleMembersUN
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Children Then
                        ' When some ancestor yields a set, the step is applied to each of its
                        ' members. With parent set S and hierarchy H, this gives "Generate
                        ' (|{S},|{H.CurrentMember,|H.CurrentMember.CHILDREN|}|)". Each current
                        ' member is kept together with its children.
                        If IsGenerate = True Then

                            CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & Parent.Heirarchy.UniqueName & ".CurrentMember,|"
                            CPmemberUniqueName = CPmemberUniqueName & Parent.Heirarchy.UniqueName & ".CurrentMember.CHILDREN|"
                            CPmemberUniqueName = CPmemberUniqueName & "}|"
                            CPmemberUniqueName = CPmemberUniqueName & ")"
                        Else
                            ' With no set-producing ancestor, the function is applied directly to
                            ' the parent's name.
                            CPmemberUniqueName = CPmemberUniqueName & ParentCPMember.UniqueName & ".CHILDREN"
                        End If

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Descendants Then

                        ' Descendants in a chain always uses Generate, whatever IsGenerate says,
                        ' and only when the level depth check passes. Otherwise the name stays
                        ' empty. Unlike the other navigation steps, its inner set holds only the
                        ' Descendants call, without CurrentMember.
                        If Not mvarDescendantLevel Is Nothing AndAlso mvarDescendantLevel.Depth >= Me.Parent.Level.Depth Then

                            CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                            CPmemberUniqueName = CPmemberUniqueName & "{|"
                            CPmemberUniqueName = CPmemberUniqueName & "Descendants ( " & Parent.Heirarchy.UniqueName & ".CurrentMember," & mvarDescendantLevel.UniqueName & ",SELF )"
                            CPmemberUniqueName = CPmemberUniqueName & "}|"
                            CPmemberUniqueName = CPmemberUniqueName & ")"
                        End If

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_NextMember Then

                        If IsGenerate = True Then

                            ' The same Generate pattern as CHILDREN, but with NextMember applied
                            ' to each member of the parent's set.
                            CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & Parent.Heirarchy.UniqueName & ".CurrentMember,|"
                            CPmemberUniqueName = CPmemberUniqueName & Parent.Heirarchy.UniqueName & ".CurrentMember.NextMember|"
                            CPmemberUniqueName = CPmemberUniqueName & "}|"
                            CPmemberUniqueName = CPmemberUniqueName & ")"
                        Else
                            CPmemberUniqueName = CPmemberUniqueName & ParentCPMember.UniqueName & ".NextMember"
                        End If
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_PrevMember Then

                        If IsGenerate = True Then

                            ' The same Generate pattern with PrevMember.
                            CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & Parent.Heirarchy.UniqueName & ".CurrentMember,|"
                            CPmemberUniqueName = CPmemberUniqueName & Parent.Heirarchy.UniqueName & ".CurrentMember.PrevMember|"
                            CPmemberUniqueName = CPmemberUniqueName & "}|"
                            CPmemberUniqueName = CPmemberUniqueName & ")"
                        Else
                            CPmemberUniqueName = CPmemberUniqueName & ParentCPMember.UniqueName & ".PrevMember"
                        End If

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_FirstChild Then

                        If IsGenerate = True Then

                            ' The same Generate pattern with FirstChild.
                            CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & Parent.Heirarchy.UniqueName & ".CurrentMember,|"
                            CPmemberUniqueName = CPmemberUniqueName & Parent.Heirarchy.UniqueName & ".CurrentMember.FirstChild|"
                            CPmemberUniqueName = CPmemberUniqueName & "}|"
                            CPmemberUniqueName = CPmemberUniqueName & ")"
                        Else
                            CPmemberUniqueName = CPmemberUniqueName & ParentCPMember.UniqueName & ".FirstChild"
                        End If

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_FirstSibling Then

                        If IsGenerate = True Then

                            ' The same Generate pattern with FirstSibling.
                            CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & Parent.Heirarchy.UniqueName & ".CurrentMember,|"
                            CPmemberUniqueName = CPmemberUniqueName & Parent.Heirarchy.UniqueName & ".CurrentMember.FirstSibling|"
                            CPmemberUniqueName = CPmemberUniqueName & "}|"
                            CPmemberUniqueName = CPmemberUniqueName & ")"
                        Else
                            CPmemberUniqueName = CPmemberUniqueName & ParentCPMember.UniqueName & ".FirstSibling"
                        End If
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_LastChild Then
                        If IsGenerate = True Then

                            ' The same Generate pattern with LastChild.
                            CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & Parent.Heirarchy.UniqueName & ".CurrentMember,|"
                            CPmemberUniqueName = CPmemberUniqueName & Parent.Heirarchy.UniqueName & ".CurrentMember.LastChild|"
                            CPmemberUniqueName = CPmemberUniqueName & "}|"
                            CPmemberUniqueName = CPmemberUniqueName & ")"
                        Else
                            CPmemberUniqueName = CPmemberUniqueName & ParentCPMember.UniqueName & ".LastChild"
                        End If

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_LastSibling Then

                        If IsGenerate = True Then

                            ' The same Generate pattern with LastSibling.
                            CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & Parent.Heirarchy.UniqueName & ".CurrentMember,|"
                            CPmemberUniqueName = CPmemberUniqueName & Parent.Heirarchy.UniqueName & ".CurrentMember.LastSibling|"
                            CPmemberUniqueName = CPmemberUniqueName & "}|"
                            CPmemberUniqueName = CPmemberUniqueName & ")"
                        Else
                            CPmemberUniqueName = CPmemberUniqueName & ParentCPMember.UniqueName & ".LastSibling"
                        End If
                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_LastPeriods Then

                        ' LastPeriods chooses Generate from the immediate parent's option,
                        ' Children or Descendants, rather than from IsGenerate. For example, Lag 2
                        ' under a Children parent gives "...LastPeriods(2,H.CurrentMember)" for
                        ' each member.
                        If ParentCPMember.CPMemberOption = CPMember.CPOption.CPOption_Children Then

                            CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                            CPmemberUniqueName = CPmemberUniqueName & "{" & Parent.Heirarchy.UniqueName & ".CurrentMember,|"
                            CPmemberUniqueName = CPmemberUniqueName & "LastPeriods(" & Lag.ToString & "," & Parent.Heirarchy.UniqueName & ".CurrentMember)"

                            CPmemberUniqueName = CPmemberUniqueName & "}|"
                            CPmemberUniqueName = CPmemberUniqueName & ")"

                        Else

                            If ParentCPMember.CPMemberOption = CPMember.CPOption.CPOption_Descendants Then

                                CPmemberUniqueName = CPmemberUniqueName & "Generate (|"
                                CPmemberUniqueName = CPmemberUniqueName & "{" & ParentMemberUniqueName & "},|"
                                CPmemberUniqueName = CPmemberUniqueName & "{" & Parent.Heirarchy.UniqueName & ".CurrentMember,|"
                                CPmemberUniqueName = CPmemberUniqueName & "LastPeriods(" & Lag.ToString & "," & Parent.Heirarchy.UniqueName & ".CurrentMember)"

                                CPmemberUniqueName = CPmemberUniqueName & "}|"
                                CPmemberUniqueName = CPmemberUniqueName & ")"

                            Else

                                If Not ParentCPMember Is Nothing Then
                                    ' A parent that is not a set gets LastPeriods applied
                                    ' directly. For example, Lag 2 with parent [Time].[Q1] gives
                                    ' "LastPeriods(2,[Time].[Q1])".
                                    CPmemberUniqueName = CPmemberUniqueName & "LastPeriods(" & Lag.ToString & "," & ParentCPMember.UniqueName & ")"
                                Else

                                    If Not Parent Is Nothing Then
                                        CPmemberUniqueName = CPmemberUniqueName & "LastPeriods(" & Lag.ToString & "," & Parent.UniqueName & ")"
                                    Else
                                        CPmemberUniqueName = CPmemberUniqueName & "LastPeriods(" & Lag.ToString & "," & ParentMemberUniqueName & ")"
                                    End If
                                End If
                            End If
                        End If

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_Order_Ascendants_Asc Then
                        If Not ParentCPMember Is Nothing Then
                            ' Orders the ascendants of the parent's member in hierarchy order.
                            CPmemberUniqueName = CPmemberUniqueName & "Order(Ascendants(" & ParentCPMember.UniqueName & "), ASC)"
                        Else
                            If Not Parent Is Nothing Then
                                CPmemberUniqueName = CPmemberUniqueName & "Order(Ascendants(" & Parent.UniqueName & "), ASC)"
                            Else
                                CPmemberUniqueName = CPmemberUniqueName & "Order(Ascendants(" & ParentMemberUniqueName & "), ASC)"

                            End If
                        End If

                    ElseIf mvarCPOption = CPMember.CPOption.CPOption_InnerFunction Then
                        Dim MemberExpression As String = ""
                        If Not CPInnerFunction Is Nothing AndAlso ParentMemberUniqueName <> "" Then
                            ' The inner function wraps the parent's name. If GetFunctionMdx
                            ' returns empty text, the name stays empty, because it was cleared
                            ' above.
                            MemberExpression = GetFunctionMdx(CPInnerFunction, ParentMemberUniqueName)
                        End If
                        If MemberExpression <> "" Then
                            CPmemberUniqueName = MemberExpression
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Errors are reported in a modal dialog and then swallowed, so the getter itself
                ' never throws to its caller.
                MessageBox.Show("SetUniqueName CPmember" & vbCrLf & vbCrLf & ex.Message.ToString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' Every read records its result, so CPmemberUniqueName_New always holds the most
            ' recently computed name.
            CPmemberUniqueName_New = CPmemberUniqueName

            Return CPmemberUniqueName

        End Get
        Set(ByVal Value As String)
            ' The unique name is derived only, so assigning it always throws.
            Throw New Exception("Set on CPLevel.UniqueName is not supported.")

        End Set
    End Property


    ''' <summary>
    ''' Private backing store for the last computed unique name. The UniqueName getter writes it on
    ''' every read.
    ''' </summary>
    Private Property CPmemberUniqueName_New() As String
        Get

            Return mvarCPmemberUniqueName


        End Get
        Set(ByVal value As String)
            mvarCPmemberUniqueName = value
        End Set
    End Property
    'Caption
    Private Property CPmemberCaption_New() As String
        Get

            Return mvarCPmemberCaption


        End Get
        Set(ByVal value As String)
            mvarCPmemberCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Reports whether this member is a single-member time navigation, which is PrevMember,
    ''' NextMember, FirstChild or LastChild. FirstSibling and LastSibling count as False.
    ''' </summary>
    Public ReadOnly Property IsTimeFunction As Boolean
        Get
            If mvarParent Is Nothing Then
                Return False
            End If

            ' A root member is judged by its own option alone. Options not listed in the cases
            ' fall through to False.
            If ParentCPMember Is Nothing Then

                Select Case mvarCPOption
                    Case CPMember.CPOption.CPOption_Children, CPMember.CPOption.CPOption_Descendants, CPMember.CPOption.CPOption_LastPeriods, CPMember.CPOption.CPOption_InnerFunction
                        Return False

                    Case CPMember.CPOption.CPOption_PrevMember, CPMember.CPOption.CPOption_NextMember, CPMember.CPOption.CPOption_FirstChild, CPMember.CPOption.CPOption_LastChild

                        Return True

                End Select
            Else
                Dim tempParent As CPMember
                tempParent = ParentCPMember

                ' Any set-producing ancestor (Children, Descendants, LastPeriods or an inner
                ' function) makes the result False, however far up the chain it sits.
                While Not tempParent Is Nothing
                    Select Case tempParent.CPMemberOption

                        Case CPMember.CPOption.CPOption_Children, CPMember.CPOption.CPOption_Descendants, CPMember.CPOption.CPOption_LastPeriods, CPMember.CPOption.CPOption_InnerFunction
                            Return False

                        Case Else

                    End Select

                    tempParent = tempParent.ParentCPMember
                End While

                Select Case mvarCPOption
                    Case CPMember.CPOption.CPOption_Children, CPMember.CPOption.CPOption_Descendants, CPMember.CPOption.CPOption_LastPeriods
                        Return False

                    Case CPMember.CPOption.CPOption_PrevMember, CPMember.CPOption.CPOption_NextMember, CPMember.CPOption.CPOption_FirstChild, CPMember.CPOption.CPOption_LastChild
                        Return True

                    Case CPMember.CPOption.CPOption_InnerFunction
                        ' This expects CPInnerFunction to be set whenever the option is
                        ' InnerFunction. FunctionName is compared case-insensitively through
                        ' ToUpper, so only an ITEM function counts as a time function.
                        If Me.CPInnerFunction.FunctionName.ToUpper() = "ITEM" Then
                            Return True
                        Else
                            Return False
                        End If


                End Select

            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Reports whether navigation on this member must be wrapped in Generate, because the member it
    ''' navigates from stands for a set instead of a single member.
    ''' </summary>
    Public ReadOnly Property IsGenerate As Boolean
        Get
            If mvarParent Is Nothing Then
                Return False
            End If

            If ParentCPMember Is Nothing Then

                ' A root member decides from its own option. Children, Descendants and LastPeriods
                ' produce sets, and so does any inner function except ITEM.
                Select Case mvarCPOption
                    Case CPMember.CPOption.CPOption_Children, CPMember.CPOption.CPOption_Descendants, CPMember.CPOption.CPOption_LastPeriods

                        Return True

                    Case CPMember.CPOption.CPOption_InnerFunction

                        ' An ITEM inner function is treated as giving a single member, so it does
                        ' not trigger Generate.
                        If Me.CPInnerFunction.FunctionName.ToUpper() = "ITEM" Then
                            Return False
                        Else
                            Return True
                        End If

                    Case Else
                        Return False
                End Select
            Else
                Dim tempParent As CPMember
                tempParent = ParentCPMember

                ' A chained member ignores its own option and walks its ancestors from the nearest
                ' one up. The first set-producing ancestor returns True, and the first
                ' inner-function ancestor decides by its name. For example, in the chain Children,
                ' NextMember, FirstChild, the FirstChild member skips NextMember, reaches Children
                ' and gets True.
                While Not tempParent Is Nothing
                    Select Case tempParent.CPMemberOption

                        Case CPMember.CPOption.CPOption_Children, CPMember.CPOption.CPOption_Descendants, CPMember.CPOption.CPOption_LastPeriods
                            Return True

                        Case CPMember.CPOption.CPOption_InnerFunction

                            If tempParent.CPInnerFunction.FunctionName.ToUpper() = "ITEM" Then
                                Return False
                            Else
                                Return True
                            End If

                        Case Else

                    End Select

                    tempParent = tempParent.ParentCPMember
                End While

                ' No ancestor produces a set, so the parent's name can be used directly.
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Builds the name of the aggregate calculated member, but only for an Aggregate option with a
    ''' Parent. Otherwise it returns "".
    ''' </summary>
    Public ReadOnly Property AggregateName As String
        Get
            If Parent Is Nothing Then
                Return ""
            End If

            If CPMemberOption <> CPMember.CPOption.CPOption_Aggregate Then
                Return ""
            End If

            If Not ParentCPMember Is Nothing Then
                ' The caption is placed inside brackets with every "]" doubled. For example,
                ' caption "Q1 [est]" under hierarchy [Time].[Time] gives "[Time].[Time].[Agg(Q1
                ' [est]])]".
                Return Parent.Heirarchy.UniqueName & ".[Agg(" & Replace(ParentCPMember.Caption, "]", "]]") & ")]"
            Else
                ' Without a parent CPMember, the name is based on Parent's member caption.
                Return Parent.Heirarchy.UniqueName & ".[Agg(" & Replace(Parent.MemberCaption, "]", "]]") & ")]"

            End If

        End Get
    End Property

    ''' <summary>
    ''' Returns a calculated member that aggregates this member's UniqueName, under the name given
    ''' by AggregateName. For any option other than Aggregate, or with no Parent, it returns "".
    ''' </summary>
    Public ReadOnly Property AggregateMemberExpression As String
        Get
            Dim MemberExpression As String = ""

            If Parent Is Nothing Then
                Return MemberExpression
            End If

            If CPMemberOption <> CPMember.CPOption.CPOption_Aggregate Then
                Return MemberExpression
            End If

            ' The tokens are joined with "|" markers, and each token is followed by one, so the
            ' text ends with "|" and, unlike WithMemberExpression, does not start with one. The
            ' result looks like "MEMBER|name|AS|'|AGGREGATE|(|uniquename|)|'|".
            MemberExpression = MemberExpression & "MEMBER" & "|"
            MemberExpression = MemberExpression & AggregateName & "|"
            MemberExpression = MemberExpression & "AS" & "|"
            MemberExpression = MemberExpression & "'" & "|"
            MemberExpression = MemberExpression & "AGGREGATE" & "|"
            MemberExpression = MemberExpression & "(" & "|"
            ' Reading UniqueName here runs its getter again, including recursion through the
            ' parent chain.
            MemberExpression = MemberExpression & UniqueName & "|"
            MemberExpression = MemberExpression & ")" & "|"
            MemberExpression = MemberExpression & "'" & "|"

            Return MemberExpression
        End Get
    End Property
#End Region

#Region "Localization stuff"
    ''' <summary>
    ''' Required by ILocalization. The body is empty, so calling it changes no state on this member.
    ''' </summary>
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
        ' no need to implement
    End Sub

#End Region
End Class
