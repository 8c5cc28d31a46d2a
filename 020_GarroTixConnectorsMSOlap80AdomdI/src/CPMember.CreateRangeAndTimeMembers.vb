' Builds CPMember objects that stand for client-side selections on a cube hierarchy: closed ranges
' between two members, ranges open at the start or the end, wrappers for local calculated members,
' aggregates of an existing CPMember, and time members that carry parallel-period and
' period-to-date settings. Each factory checks the runtime type of its IHierarchy argument and
' finds or creates a Member to anchor the new CPMember. It attaches a base element, usually a
' second CPMember with option CPOption_ServerMember, and then fills TupleCaption, TupleMembersUN
' and TupleWithMemberExpression as text. Several factories also record a DefinitionString made of
' key|\=|value|\| pairs. If the anchor Member cannot be constructed, or the aggregate source has
' no Parent, the factory returns Nothing; an argument of an unhandled type, or one with no level,
' makes it throw.
Imports System.Drawing.Color
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports SelectionPersistenceInfo = GarroTix.Connectors.MSOlap80.AdomdInterop.Common.SelectionPersistenceInfo
Imports GarroTix.Utility
Partial Public Class CPMember
	Inherits CPFunctionMember
	Implements ILocalization

#Region "Construction Functionality"
    ''' <summary>
    ''' Builds a closed range from destinationH to inputH, using MDX range syntax "{from : to}". The
    ''' anchor is always a fresh Member created on the destination's level (or DescendantLevel), not
    ''' the destination itself, and this method sets no DefinitionString.
    ''' </summary>
    Public Shared Function CreateCPRangeMember(ByVal destinationH As IHierarchy, ByVal inputH As IHierarchy) As CPMember
        Dim nCPRangeMember As CPMember = Nothing, nTupleMembersUniqueName As String = ""
        Dim oCaption As String = "", strLCM As String = ""
        ' Select Case True runs the first case whose test is True, so an object that passes both
        ' type tests goes down the Member branch.
        Select Case True
            Case TypeOf destinationH Is Member
                Dim mInputMember As Member = Nothing, cpInputMember As CPMember = Nothing
                Dim iputCaption, iputUniqueName, iputWME As String
                Dim destinationMember As Member = CType(destinationH, Member)
                ' A Member with no Level matches no inner case, so nCPRangeMember stays Nothing
                ' and the check at the end throws.
                If destinationMember.Level IsNot Nothing Then
                    Dim lvl As Level = destinationMember.Level
                    Dim destT As Member = Nothing
                    ' A failing constructor is swallowed here; destT then stays Nothing and the
                    ' method returns Nothing instead of throwing.
                    Try
                        destT = New Member(lvl)
                    Catch ex As Exception
                    End Try
                    If destT Is Nothing Then Return Nothing
                    Select Case True
                        Case TypeOf destinationH Is Member
                            ' The range member and its server-option base element are two separate
                            ' CPMember objects built over the same placeholder Member.
                            nCPRangeMember = New CPMember(destT, True)
                            nCPRangeMember.CPMemberOption = CPMember.CPOption.CPOption_CPRangeMember
                            Dim mcp As New CPMember(destT, True)
                            mcp.CPMemberOption = CPMember.CPOption.CPOption_ServerMember
                            nCPRangeMember.MCPBaseElement = mcp
                            ' The input endpoint may be a plain Member or a CPMember; only a
                            ' CPMember brings a WITH MEMBER expression along. For any other type
                            ' the three input strings stay Nothing, and VB's & treats them as
                            ' empty.
                            Select Case True
                                Case TypeOf inputH Is Member
                                    mInputMember = CType(inputH, Member)
                                    iputCaption = mInputMember.Caption
                                    iputUniqueName = mInputMember.UniqueName
                                    iputWME = ""
                                Case TypeOf inputH Is CPMember
                                    cpInputMember = CType(inputH, CPMember)
                                    iputCaption = cpInputMember.Caption
                                    iputUniqueName = cpInputMember.UniqueName
                                    iputWME = cpInputMember.TupleWithMemberExpression
                            End Select
                            ' The caption falls back to Name when Caption is empty, e.g. Caption
                            ' "" and Name "Q1" with input caption "Q3" gives "Q1 : Q3".
                            If destinationH.Caption <> "" Then
                                nCPRangeMember.TupleCaption = destinationH.Caption & " : " & iputCaption
                            Else
                                nCPRangeMember.TupleCaption = destinationH.Name & " : " & iputCaption
                            End If
                            ' For example, UniqueName "[Time].[Q1]" and input UniqueName
                            ' "[Time].[Q3]" give "{[Time].[Q1] : [Time].[Q3]}".
                            nCPRangeMember.TupleMembersUN = "{" & destinationH.UniqueName & " : " & iputUniqueName & "}"
                            ' Only the input's WITH expression is kept; the destination
                            ' contributes no expression in this branch.
                            nCPRangeMember.TupleWithMemberExpression = iputWME
                    End Select
                End If
            ' This is the CPMember destination branch; the anchor is created on DescendantLevel
            ' rather than on a Level.
            Case TypeOf destinationH Is CPMember
                Dim destCPDescendantMember As CPMember = CType(destinationH, CPMember)
                If destCPDescendantMember.DescendantLevel IsNot Nothing Then
                    Dim lvl As Level = destCPDescendantMember.DescendantLevel
                    Dim destT As Member = Nothing
                    Try
                        destT = New Member(lvl)
                    Catch ex As Exception
                    End Try
                    If destT Is Nothing Then Return Nothing
                    Select Case True
                        Case TypeOf destinationH Is CPMember
                            ' This overload also receives the destination CPMember, and the next
                            ' lines use it directly as MCPBaseElement instead of wrapping a server
                            ' member.
                            nCPRangeMember = New CPMember(destT, destCPDescendantMember, True)
                            nCPRangeMember.CPMemberOption = CPMember.CPOption.CPOption_CPRangeMember
                            Dim mcp As New CPMember(destT, True)
                            mcp.CPMemberOption = CPMember.CPOption.CPOption_ServerMember
                            nCPRangeMember.MCPBaseElement = destCPDescendantMember
                            ' This endpoint handling mirrors the Member branch above but writes
                            ' into the method-level variables oCaption, nTupleMembersUniqueName
                            ' and strLCM.
                            Select Case True
                                Case TypeOf inputH Is Member
                                    Dim mMember As Member = CType(inputH, Member)
                                    oCaption = mMember.Caption
                                    nTupleMembersUniqueName = mMember.UniqueName
                                    strLCM = ""
                                Case TypeOf inputH Is CPMember
                                    Dim cpInput As CPMember = CType(inputH, CPMember)
                                    oCaption = cpInput.Caption
                                    nTupleMembersUniqueName = cpInput.UniqueName
                                    strLCM = cpInput.TupleWithMemberExpression
                            End Select
                            If destinationH.Caption <> "" Then
                                nCPRangeMember.TupleCaption = destinationH.Caption & " : " & oCaption
                            Else
                                nCPRangeMember.TupleCaption = destinationH.Name & " : " & oCaption
                            End If
                            nCPRangeMember.TupleMembersUN = "{" & destinationH.UniqueName & " : " & nTupleMembersUniqueName & "}"
                            nCPRangeMember.TupleWithMemberExpression = strLCM
                    End Select
                End If
        End Select
        ' This point is reached with Nothing when destinationH is of an unhandled type or lacks
        ' its level.
        If nCPRangeMember Is Nothing Then
            Throw New Exception("CPMember.CreateRangeMemberFromStart failed!")
        End If
        Return nCPRangeMember
	End Function
	''' <summary>
	''' Builds a range that is open at the start, "{null : X}", whose caption begins with the
	''' "&gt;&gt;&gt;" marker. It also records a DefinitionString whose start member is null and
	''' whose end member is the anchor.
	''' </summary>
	Public Shared Function CreateCPRangeMemberFromStart(ByVal destinationH As IHierarchy) As CPMember
        Dim nCPRangeMember As CPMember = Nothing, nTupleMembersUniqueName As String = ""
        Dim nCPRangeMemberDefinitionString As String = ""
        Select Case True
            Case TypeOf destinationH Is Member
                Dim mMember As Member = CType(destinationH, Member)
                ' If the Level is present, the anchor is the destination Member itself, so the
                ' fallback that creates a new Member on lvl is not taken in this branch.
                If mMember.Level IsNot Nothing Then
                    Dim lvl As Level = mMember.Level, destT As Member = Nothing
                    If mMember IsNot Nothing Then
                        destT = mMember
                    Else
                        Try : destT = New Member(lvl) : Catch ex As Exception : End Try
                    End If
                    If destT Is Nothing Then Return Nothing
                    Select Case True
                        Case TypeOf destinationH Is Member
                            ' Two CPMembers are built over the same anchor: the returned range
                            ' member, and a server-option copy that serves as its base element.
                            nCPRangeMember = New CPMember(destT, True) : nCPRangeMember.CPMemberOption = CPMember.CPOption.CPOption_CPRangeMember
                            Dim MCP As New CPMember(destT, True) : MCP.CPMemberOption = CPMember.CPOption.CPOption_ServerMember : nCPRangeMember.MCPBaseElement = MCP
                            ' For example, destination caption "Q1" gives the caption ">>> : Q1".
                            If destinationH.Caption <> "" Then
                                nCPRangeMember.TupleCaption = ">>> : " & destinationH.Caption
                            Else
                                nCPRangeMember.TupleCaption = ">>> : " & destinationH.Name
                            End If
                            ' A null start in an MDX range leaves the lower end open, so with
                            ' UniqueName "[Time].[Q1]" the string is "{null : [Time].[Q1]}".
                            nCPRangeMember.TupleMembersUN = "{null : " & destinationH.UniqueName & "}"
                            ' Unlike CreateCPRangeMember, this method carries the destination's
                            ' own WITH MEMBER expression.
                            nCPRangeMember.TupleWithMemberExpression = destinationH.WithMemberExpression
                            ' Each entry has the form key|\=|value|\|, so for the example above it
                            ' begins "UName|\=|{null : [Time].[Q1]}|\|Caption|\=|>>> : Q1|\|".
                            nCPRangeMemberDefinitionString = "UName|\=|" & nCPRangeMember.TupleMembersUN & "|\|"
                            nCPRangeMemberDefinitionString &= "Caption|\=|" & nCPRangeMember.TupleCaption & "|\|"
                            nCPRangeMemberDefinitionString &= "HUname|\=|" & destT.HierarchyUniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "LUname|\=|" & destT.Level.UniqueName & "|\|"
                            ' The hierarchy, level and IsIncluded entries are read from the anchor
                            ' member, not from destinationH.
                            nCPRangeMemberDefinitionString &= "IsIncluded|\=|" & destT.IsIncluded.ToString & "|\|"
                            ' The start side of the persisted range is fixed to the literal null
                            ' with the caption ">>>", and the end side is the anchor member.
                            nCPRangeMemberDefinitionString &= "SMemberServer|\=|YES|\|"
                            nCPRangeMemberDefinitionString &= "SMemberUName|\=|null|\|"
                            nCPRangeMemberDefinitionString &= "SMemberCaption|\=|>>>|\|"
                            nCPRangeMemberDefinitionString &= "EMemberServer|\=|YES|\|"
                            nCPRangeMemberDefinitionString &= "EMemberUName|\=|" & destT.UniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "EMemberCaption|\=|" & destT.Caption & "|\|"
                    End Select
                End If
            Case TypeOf destinationH Is CPMember
                Dim destCPDescendantMember As CPMember = CType(destinationH, CPMember)
                If destCPDescendantMember.DescendantLevel IsNot Nothing Then
                    Dim lvl As Level = destCPDescendantMember.DescendantLevel, destT As Member = Nothing
                    ' The Parent is used as the anchor only when its runtime type is exactly
                    ' Member; a subclass of Member fails the GetType Is test and leads to a new
                    ' Member on DescendantLevel.
                    If destCPDescendantMember.Parent IsNot Nothing AndAlso destCPDescendantMember.Parent.GetType Is GetType(Member) Then
                        destT = destCPDescendantMember.Parent
                    Else
                        Try : destT = New Member(lvl) : Catch ex As Exception : End Try
                    End If
                    ' This is reached only when the Member constructor threw inside the Try above.
                    If destT Is Nothing Then Return Nothing
                    Select Case True
                        Case TypeOf destinationH Is CPMember
                            ' The destination CPMember is passed to the constructor and also
                            ' becomes MCPBaseElement on the next line, in place of a separate
                            ' server wrapper.
                            nCPRangeMember = New CPMember(destT, destCPDescendantMember, True) : nCPRangeMember.CPMemberOption = CPMember.CPOption.CPOption_CPRangeMember
                            Dim MCP As New CPMember(destT, True) : MCP.CPMemberOption = CPMember.CPOption.CPOption_ServerMember : nCPRangeMember.MCPBaseElement = destCPDescendantMember
                            ' This branch falls back through Caption, then Name, then UniqueName,
                            ' so the caption is never just ">>> : " unless all three are empty.
                            If destinationH.Caption <> "" Then
                                nCPRangeMember.TupleCaption = ">>> : " & destinationH.Caption
                            Else
                                If destinationH.Name <> "" Then
                                    nCPRangeMember.TupleCaption = ">>> : " & destinationH.Name
                                Else
                                    nCPRangeMember.TupleCaption = ">>> : " & destinationH.UniqueName
                                End If
                            End If
                            nCPRangeMember.TupleMembersUN = "{null : " & destinationH.UniqueName & "}"
                            nCPRangeMember.TupleWithMemberExpression = destinationH.WithMemberExpression
                            ' The DefinitionString layout matches the Member branch, but its
                            ' HUname, LUname, end UName and end caption come from the Parent or
                            ' the new placeholder chosen above.
                            nCPRangeMemberDefinitionString = "UName|\=|" & nCPRangeMember.TupleMembersUN & "|\|"
                            nCPRangeMemberDefinitionString &= "Caption|\=|" & nCPRangeMember.TupleCaption & "|\|"
                            nCPRangeMemberDefinitionString &= "HUname|\=|" & destT.HierarchyUniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "LUname|\=|" & destT.Level.UniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "IsIncluded|\=|" & destT.IsIncluded.ToString & "|\|"
                            nCPRangeMemberDefinitionString &= "SMemberServer|\=|YES|\|"
                            nCPRangeMemberDefinitionString &= "SMemberUName|\=|null|\|"
                            nCPRangeMemberDefinitionString &= "SMemberCaption|\=|>>>|\|"
                            nCPRangeMemberDefinitionString &= "EMemberServer|\=|YES|\|"
                            nCPRangeMemberDefinitionString &= "EMemberUName|\=|" & destT.UniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "EMemberCaption|\=|" & destT.Caption & "|\|"
                    End Select
                End If
        End Select
        ' This is reached with Nothing when the argument is neither a Member nor a CPMember, or
        ' when its Level or DescendantLevel is missing.
        If nCPRangeMember Is Nothing Then
            Throw New Exception("CPMember.CreateRangeMemberFromStart failed!")
        End If
        ' DefinitionString is assigned only after the null check, so a failed build never gets a
        ' partial string.
        nCPRangeMember.DefinitionString = nCPRangeMemberDefinitionString
        Return nCPRangeMember
	End Function
	''' <summary>
	''' Builds a range that is open at the end, "{X : null}", whose caption ends with the
	''' "&lt;&lt;&lt;" marker. It mirrors CreateCPRangeMemberFromStart with the start and end roles
	''' swapped.
	''' </summary>
	Public Shared Function CreateCPRangeMemberUpToEnd(ByVal destinationH As IHierarchy) As CPMember
        Dim nCPRangeMember As CPMember = Nothing
        Dim nCPRangeMemberDefinitionString As String = ""
        Select Case True
            Case TypeOf destinationH Is Member
                Dim nTupleMembersUniqueName As String = "", mMember As Member = CType(destinationH, Member), mcp As CPMember
                If mMember.Level IsNot Nothing Then
                    Dim lvl As Level = mMember.Level, destT As Member = Nothing
                    ' As in the from-start method, a Member that has a Level is always its own
                    ' anchor here.
                    If mMember IsNot Nothing Then
                        destT = mMember
                    Else
                        Try : destT = New Member(lvl) : Catch ex As Exception : End Try
                    End If
                    If destT Is Nothing Then Return Nothing
                    Select Case True
                        Case TypeOf destinationH Is Member
                            nCPRangeMember = New CPMember(destT, True) : nCPRangeMember.CPMemberOption = CPMember.CPOption.CPOption_CPRangeMember
                            mcp = New CPMember(destT, True) : mcp.CPMemberOption = CPMember.CPOption.CPOption_ServerMember : nCPRangeMember.MCPBaseElement = mcp
                            ' For example, caption "Q3" gives "Q3 : <<<", and UniqueName
                            ' "[Time].[Q3]" gives "{[Time].[Q3] : null}" on the line after.
                            If destinationH.Caption <> "" Then
                                nCPRangeMember.TupleCaption = destinationH.Caption & " : <<<"
                            Else
                                nCPRangeMember.TupleCaption = destinationH.Name & " : <<<"
                            End If
                            ' A null end in an MDX range leaves the upper end open.
                            nCPRangeMember.TupleMembersUN = "{" & destinationH.UniqueName & " : null}"
                            nCPRangeMember.TupleWithMemberExpression = destinationH.WithMemberExpression
                            nCPRangeMemberDefinitionString = "UName|\=|" & nCPRangeMember.TupleMembersUN & "|\|"
                            nCPRangeMemberDefinitionString &= "Caption|\=|" & nCPRangeMember.TupleCaption & "|\|"
                            nCPRangeMemberDefinitionString &= "HUname|\=|" & destT.HierarchyUniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "LUname|\=|" & destT.Level.UniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "IsIncluded|\=|" & destT.IsIncluded.ToString & "|\|"
                            ' The start side now holds the anchor's UniqueName and Caption, and
                            ' the end side is fixed to null and "<<<".
                            nCPRangeMemberDefinitionString &= "SMemberServer|\=|YES|\|"
                            nCPRangeMemberDefinitionString &= "SMemberUName|\=|" & destT.UniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "SMemberCaption|\=|" & destT.Caption & "|\|"
                            nCPRangeMemberDefinitionString &= "EMemberServer|\=|YES|\|"
                            nCPRangeMemberDefinitionString &= "EMemberUName|\=|null|\|"
                            nCPRangeMemberDefinitionString &= "EMemberCaption|\=|<<<|\|"
                    End Select
                End If
            Case TypeOf destinationH Is CPMember
                Dim destCPDescendantMember As CPMember = CType(destinationH, CPMember), mcp As CPMember
                If destCPDescendantMember.DescendantLevel IsNot Nothing Then
                    Dim lvl As Level = destCPDescendantMember.DescendantLevel, destT As Member = Nothing
                    ' The anchor is chosen by the same exact-type Parent test used in
                    ' CreateCPRangeMemberFromStart.
                    If destCPDescendantMember.Parent IsNot Nothing AndAlso destCPDescendantMember.Parent.GetType Is GetType(Member) Then
                        destT = destCPDescendantMember.Parent
                    Else
                        Try : destT = New Member(lvl) : Catch ex As Exception : End Try
                    End If
                    If destT Is Nothing Then Return Nothing
                    Select Case True
                        Case TypeOf destinationH Is CPMember
                            ' The destination CPMember becomes both a constructor argument and the
                            ' base element, as in the from-start method.
                            nCPRangeMember = New CPMember(destT, destCPDescendantMember, True)
                            nCPRangeMember.CPMemberOption = CPMember.CPOption.CPOption_CPRangeMember
                            mcp = New CPMember(destT, True)
                            mcp.CPMemberOption = CPMember.CPOption.CPOption_ServerMember
                            nCPRangeMember.MCPBaseElement = destCPDescendantMember
                            ' Caption falls back to Name and then to UniqueName, so an unnamed
                            ' CPMember still yields a readable "X : <<<" caption.
                            If destinationH.Caption <> "" Then
                                nCPRangeMember.TupleCaption = destinationH.Caption & " : <<<"
                            Else
                                If destinationH.Name <> "" Then
                                    nCPRangeMember.TupleCaption = destinationH.Name & " : <<<"
                                Else
                                    nCPRangeMember.TupleCaption = destinationH.UniqueName & " : <<<"
                                End If
                            End If
                            nCPRangeMember.TupleMembersUN = "{" & destinationH.UniqueName & " : null}"
                            nCPRangeMember.TupleWithMemberExpression = destinationH.WithMemberExpression
                            ' Apart from the swapped null and "<<<" entries, these keys follow the
                            ' same order as in the from-start methods.
                            nCPRangeMemberDefinitionString = "UName|\=|" & nCPRangeMember.TupleMembersUN & "|\|"
                            nCPRangeMemberDefinitionString &= "Caption|\=|" & nCPRangeMember.TupleCaption & "|\|"
                            nCPRangeMemberDefinitionString &= "HUname|\=|" & destT.HierarchyUniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "LUname|\=|" & destT.Level.UniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "IsIncluded|\=|" & destT.IsIncluded.ToString & "|\|"
                            nCPRangeMemberDefinitionString &= "SMemberServer|\=|YES|\|"
                            nCPRangeMemberDefinitionString &= "SMemberUName|\=|" & destT.UniqueName & "|\|"
                            nCPRangeMemberDefinitionString &= "SMemberCaption|\=|" & destT.Caption & "|\|"
                            nCPRangeMemberDefinitionString &= "EMemberServer|\=|YES|\|"
                            nCPRangeMemberDefinitionString &= "EMemberUName|\=|null|\|"
                            nCPRangeMemberDefinitionString &= "EMemberCaption|\=|<<<|\|"
                    End Select
                End If
        End Select
        ' This is reached with Nothing for an unhandled argument type or a missing DescendantLevel
        ' or Level.
        If nCPRangeMember Is Nothing Then
            Throw New Exception("CPMember.CreateRangeMemberUpToEnd failed!")
        End If
        nCPRangeMember.DefinitionString = nCPRangeMemberDefinitionString
        Return nCPRangeMember
	End Function

	''' <summary>
	''' Wraps a LocalCalculatedMember in a CPMember with option CPOption_Aggregate_New. The anchor
	''' is always a fresh Member on the calculated member's level, and no DefinitionString is
	''' recorded.
	''' </summary>
	Public Shared Function CreateCPMemberLCM(ByVal destinationH As IHierarchy) As CPMember
        Dim nCPMember As CPMember = Nothing
        Select Case True
            Case TypeOf destinationH Is LocalCalculatedMember
                Dim strLCM As String = "", mLCM As LocalCalculatedMember = CType(destinationH, LocalCalculatedMember)
                ' A calculated member without a Level leaves nCPMember as Nothing, which the check
                ' below turns into an exception.
                If mLCM.Level IsNot Nothing Then
                    Dim lvl As Level = mLCM.Level, destT As Member = Nothing
                    ' If the Member constructor fails, the method returns Nothing rather than
                    ' throwing.
                    Try : destT = New Member(lvl) : Catch ex As Exception : End Try
                    If destT Is Nothing Then Return Nothing
                    Select Case True
                        Case TypeOf destinationH Is LocalCalculatedMember
                            nCPMember = New CPMember(destT, True)
                            nCPMember.CPMemberOption = CPMember.CPOption.CPOption_Aggregate_New
                            Dim mcp As New CPMember(destT, True)
                            mcp.CPMemberOption = CPMember.CPOption.CPOption_ServerMember
                            nCPMember.MCPBaseElement = mcp
                            ' Unlike the range methods, Name is preferred and Caption is used only
                            ' when Name is empty.
                            If mLCM.Name = "" Then nCPMember.TupleCaption = mLCM.Caption Else nCPMember.TupleCaption = mLCM.Name
                            ' The single calculated member is wrapped as a one-element set, e.g.
                            ' "{[Measures].[Margin]}".
                            nCPMember.TupleMembersUN = "{" & mLCM.UniqueName & "}"
                            ' The calculated member's WITH MEMBER expression travels with the
                            ' tuple.
                            nCPMember.TupleWithMemberExpression = destinationH.WithMemberExpression
                    End Select
                End If
        End Select
        If nCPMember Is Nothing Then
            Throw New Exception("CPMember.CreateSet failed!")
        End If
        Return nCPMember
	End Function
	''' <summary>
	''' Wraps an existing CPMember in an MDX Aggregate over the set that holds it, anchored on that
	''' CPMember's Parent.
	''' </summary>
	Public Shared Function CreateCPMemberAggregate(ByVal destinationH As IHierarchy) As CPMember
        Dim nCPMember As CPMember = Nothing
        Select Case True
            Case TypeOf destinationH Is CPMember
                Dim strLCM As String = "", mCPMember As CPMember = CType(destinationH, CPMember)
                ' With no Parent there is nothing to anchor on, so the method returns Nothing
                ' before the exception check can run.
                If mCPMember.Parent Is Nothing Then Return Nothing
                Select Case True
                    Case TypeOf destinationH Is CPMember
                        ' When a ParentCPMember is present, it is passed through the
                        ' three-argument constructor so that the link is kept.
                        If mCPMember.ParentCPMember Is Nothing Then
                            nCPMember = New CPMember(mCPMember.Parent, True)
                        Else
                            nCPMember = New CPMember(mCPMember.Parent, mCPMember.ParentCPMember, True)
                        End If
                        nCPMember.CPMemberOption = CPMember.CPOption.CPOption_Aggregate_New
                        Dim mcp As New CPMember(mCPMember.Parent, True)
                        mcp.CPMemberOption = CPMember.CPOption.CPOption_ServerMember
                        nCPMember.MCPBaseElement = mcp
                        ' Name is preferred over Caption, e.g. Name "Bikes" gives the caption
                        ' "Aggregate(Bikes)".
                        If mCPMember.Name = "" Then nCPMember.TupleCaption = "Aggregate(" & mCPMember.Caption & ")" Else nCPMember.TupleCaption = "Aggregate(" & mCPMember.Name & ")"
                        ' For example, UniqueName "[Product].[Bikes]" gives
                        ' "Aggregate({[Product].[Bikes]})".
                        nCPMember.TupleMembersUN = "Aggregate({" & mCPMember.UniqueName & "})"
                        nCPMember.TupleWithMemberExpression = destinationH.WithMemberExpression
                End Select
        End Select
        ' Only an argument that is not a CPMember reaches this with Nothing; a missing Parent has
        ' already returned.
        If nCPMember Is Nothing Then
            Throw New Exception("CPMember.CreateSet failed!")
        End If
        Return nCPMember
	End Function
	''' <summary>
	''' Converts a TimeMember into a CPMember with option CPOption_CPTimeMember. It builds the set
	''' text and caption from the member's parallel-period and period-to-date lists, and records a
	''' DefinitionString that includes the time-specific settings.
	''' </summary>
	Public Shared Function CreateCPTimeMember(ByVal destinationH As IHierarchy) As CPMember
        Dim nCPMember As CPMember = Nothing
        Dim nCPMemberDefinitionString As String = ""
        Select Case True
            Case TypeOf destinationH Is TimeMember
                Dim anUN As String = "", td As TimeMember = CType(destinationH, TimeMember)
                If td.Level IsNot Nothing Then
                    Dim lvl As Level = td.Level, destT As Member = Nothing
                    ' The TimeMember's own Member is preferred as the anchor; a new Member on
                    ' td.Level is created only when it is Nothing.
                    If td.Member IsNot Nothing Then
                        destT = td.Member
                    Else
                        Try : destT = New Member(lvl) : Catch ex As Exception : End Try
                    End If
                    If destT Is Nothing Then Return Nothing
                    ' These flags decide how the caption is wrapped below: Agg innermost, then
                    ' PTD, then PP outermost.
                    Dim timeMemberHasPP As Boolean = False
                    Dim timeMemberHasPTD As Boolean = False
                    Dim timeMemberHasAGG As Boolean = False
                    Select Case True
                        Case TypeOf destinationH Is TimeMember
                            nCPMember = New CPMember(destT, True) : nCPMember.CPMemberOption = CPMember.CPOption.CPOption_CPTimeMember
                            Dim MCP As New CPMember(destT, True) : MCP.CPMemberOption = CPMember.CPOption.CPOption_ServerMember : nCPMember.MCPBaseElement = MCP
                            Dim ppaggname As String = "", ptdAggName As String = "", aggname As String = ""
                            ' In the Aggregate action, at most one of the three count tests below
                            ' holds, so ptdAggName receives at most one piece.
                            If td.DefaultAction = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                                timeMemberHasAGG = True
                                ptdAggName = ""
                                ' Parallel periods only: the MDX from GetParallelPeriodsMdx is
                                ' used, and the PP flag is set.
                                If td.CPParallelPeriods.Count > 0 AndAlso td.CPPeriodsToDates.Count = 0 Then
                                    ptdAggName &= td.GetParallelPeriodsMdx(True, True)
                                    nCPMember.TupleWithMemberExpression = td.PPWithMemberExpression1
                                    timeMemberHasPP = True
                                End If
                                ' Periods-to-date only: the precomputed PTD aggregate name is
                                ' used, and the PTD flag is set.
                                If td.CPPeriodsToDates.Count > 0 AndAlso td.CPParallelPeriods.Count = 0 Then
                                    ptdAggName &= td.PTDAggregateName
                                    nCPMember.TupleWithMemberExpression = td.PTDWithMemberExpression
                                    timeMemberHasPTD = True
                                End If
                                ' When both lists are non-empty, neither the PP nor the PTD flag
                                ' is set, so the caption shows only the Agg wrapper.
                                If td.CPPeriodsToDates.Count > 0 AndAlso td.CPParallelPeriods.Count > 0 Then
                                    ptdAggName &= td.PPAggregateUniqueName1(True)
                                    nCPMember.TupleWithMemberExpression = td.PPWithMemberExpression1
                                End If
                                ptdAggName &= ""
                                ' If both lists are empty, ptdAggName stays empty, TupleMembersUN
                                ' becomes "{}", and TupleWithMemberExpression keeps whatever value
                                ' it had.
                                nCPMember.TupleMembersUN = "{" & ptdAggName & "}"
                                nCPMember.TupleCaption = td.Caption
                                ' For example, caption "Q1" with periods-to-date only gives "(Q1,
                                ' Agg)" and then "PTD((Q1, Agg))".
                                If timeMemberHasAGG Then nCPMember.TupleCaption = "(" & nCPMember.TupleCaption & ", Agg)"
                                If timeMemberHasPTD Then nCPMember.TupleCaption = "PTD(" & nCPMember.TupleCaption & ")"
                                If timeMemberHasPP Then nCPMember.TupleCaption = "PP(" & nCPMember.TupleCaption & ")"

                                ' The final DefinitionString is the one built after End If, which
                                ' runs for both branches and assigns the property again.
                                nCPMemberDefinitionString = "UName|\=|" & nCPMember.TupleMembersUN & "|\|"
                                nCPMemberDefinitionString &= "Caption|\=|" & nCPMember.TupleCaption & "|\|"
                                nCPMemberDefinitionString &= "HUname|\=|" & td.Heirarchy.UniqueName & "|\|"
                                nCPMemberDefinitionString &= "LUname|\=|" & td.Level.UniqueName & "|\|"
                                nCPMemberDefinitionString &= "IsIncluded|\=|" & td.IsIncluded.ToString & "|\|"
                                nCPMemberDefinitionString &= "IsVisible|\=|" & td.IsVisible.ToString & "|\|"
                                nCPMemberDefinitionString &= "SMemberServer|\=|YES|\|"
                                nCPMemberDefinitionString &= "SMemberUName|\=|" & destT.UniqueName & "|\|"
                                nCPMemberDefinitionString &= "SMemberCaption|\=|" & destT.Caption & "|\|"
                                nCPMemberDefinitionString &= "CPPeriodsToDates|\=|" & td.CPPeriodsToDates.ToString & "|\|"
                                nCPMemberDefinitionString &= "CPParallelPeriodOption|\=|" & td.CPParallelPeriodOption.ToString & "|\|"
                                nCPMemberDefinitionString &= "DefaultAggregateCaption|\=|" & td.DefaultAggregateCaption & "|\|"
                                nCPMemberDefinitionString &= "DefaultAggregateName|\=|" & td.DefaultAggregateName & "|\|"
                                nCPMemberDefinitionString &= "DefaultAction|\=|" & td.DefaultAction.ToString & "|\|"
                                nCPMember.DefinitionString = nCPMemberDefinitionString
                            Else
                                ' Outside the Aggregate action, the flags are set independently,
                                ' so both lists non-empty gives "PP(PTD(Q1))", and the Agg flag
                                ' stays False.
                                If td.CPParallelPeriods.Count > 0 Then timeMemberHasPP = True
                                If td.CPPeriodsToDates.Count > 0 Then timeMemberHasPTD = True
                                ' ptdAggName carries its own braces, so the tuple text ends up
                                ' double-braced, e.g. "{{}}" when both lists are empty.
                                ptdAggName = "{"
                                If td.CPParallelPeriods.Count > 0 AndAlso td.CPPeriodsToDates.Count = 0 Then
                                    ptdAggName &= td.GetParallelPeriodsMdx(True, True)
                                End If
                                If td.CPPeriodsToDates.Count > 0 AndAlso td.CPParallelPeriods.Count = 0 Then
                                    ' Here the periods-to-date case uses GetPeriodsToDateMdx
                                    ' rather than the PTDAggregateName used in the Aggregate
                                    ' branch.
                                    ptdAggName &= td.GetPeriodsToDateMdx(True)
                                End If
                                If td.CPPeriodsToDates.Count > 0 AndAlso td.CPParallelPeriods.Count > 0 Then
                                    ptdAggName &= td.PPAggregateUniqueName1(True)
                                End If
                                ptdAggName &= "}"
                                nCPMember.TupleMembersUN = "{" & ptdAggName & "}"
                                ' In this branch the WITH MEMBER expression is always the
                                ' parallel-period one, whichever lists are populated.
                                nCPMember.TupleWithMemberExpression = td.PPWithMemberExpression1
                                nCPMember.TupleCaption = td.Caption
                                If timeMemberHasAGG Then nCPMember.TupleCaption = "(" & nCPMember.TupleCaption & ", Agg)"
                                If timeMemberHasPTD Then nCPMember.TupleCaption = "PTD(" & nCPMember.TupleCaption & ")"
                                If timeMemberHasPP Then nCPMember.TupleCaption = "PP(" & nCPMember.TupleCaption & ")"
                            End If

                            ' This block runs after both branches, so its DefinitionString is what
                            ' the returned member carries; it adds IsVisible and the time settings
                            ' to the range layout.
                            nCPMemberDefinitionString = "UName|\=|" & nCPMember.TupleMembersUN & "|\|"
                            nCPMemberDefinitionString &= "Caption|\=|" & nCPMember.TupleCaption & "|\|"
                            nCPMemberDefinitionString &= "HUname|\=|" & td.Heirarchy.UniqueName & "|\|"
                            nCPMemberDefinitionString &= "LUname|\=|" & td.Level.UniqueName & "|\|"
                            nCPMemberDefinitionString &= "IsIncluded|\=|" & td.IsIncluded.ToString & "|\|"
                            nCPMemberDefinitionString &= "IsVisible|\=|" & td.IsVisible.ToString & "|\|"
                            nCPMemberDefinitionString &= "SMemberServer|\=|YES|\|"
                            ' The start-member fields come from the placeholder chosen above,
                            ' which is td.Member whenever it is set.
                            nCPMemberDefinitionString &= "SMemberUName|\=|" & destT.UniqueName & "|\|"
                            nCPMemberDefinitionString &= "SMemberCaption|\=|" & destT.Caption & "|\|"
                            ' These values are written through ToString, so the stored text is
                            ' whatever those types and enums produce.
                            nCPMemberDefinitionString &= "CPPeriodsToDates|\=|" & td.CPPeriodsToDates.ToString & "|\|"
                            nCPMemberDefinitionString &= "CPParallelPeriodOption|\=|" & td.CPParallelPeriodOption.ToString & "|\|"
                            nCPMemberDefinitionString &= "DefaultAggregateCaption|\=|" & td.DefaultAggregateCaption & "|\|"
                            nCPMemberDefinitionString &= "DefaultAggregateName|\=|" & td.DefaultAggregateName & "|\|"
                            nCPMemberDefinitionString &= "DefaultAction|\=|" & td.DefaultAction.ToString & "|\|"
                            nCPMember.DefinitionString = nCPMemberDefinitionString
                    End Select
                End If
        End Select
        ' This is reached with Nothing when the argument is not a TimeMember or has no Level.
        If nCPMember Is Nothing Then
            Throw New Exception("CPMember.CreateSet failed!")
        End If
        Return nCPMember
	End Function
#End Region

End Class
