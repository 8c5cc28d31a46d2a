' Rebuilds the parameter list of the shared mvarParserFunction from the dialog's current choices.
' The position selected in ComboBoxFunction picks a case, and each case creates
' ParserFunctionParameter objects. Their contents come from the form's ParameterExpression and
' ParameterMembersExpression properties, from GetFunctionValue, and from the ascending, hierarchy
' and condition controls. For list-type operators, the Filter, Top 10 Set and Exist cases resolve
' each member unique name through mvarCube to write an MDX condition and a separate caption list.
' The two sorted drill-down cases also overwrite FunctionExpression, and every completed call ends
' by copying WithMemberExpression onto the same parser function.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region " Private Functions "
    ''' <summary>
    ''' Takes no arguments and returns nothing; its output is the state of mvarParserFunction. Each
    ''' call that gets past the selection check resets FunctionIsLocal, replaces the parameter list
    ''' and sets WithMemberExpression, while FunctionExpression is assigned only in the cases at
    ''' positions 21 and 22.
    ''' </summary>
    Private Sub UpdateSetFunctionInMDXeditor()

        ' With no selection (index -1) the method leaves mvarParserFunction untouched, including
        ' its old parameters and WithMemberExpression, because the exit comes before the clear.
        If ComboBoxFunction.SelectedIndex < 0 Then Exit Sub

        ' mvarHierName stays empty unless mvarHierarchy holds text. Only the Top 10 Members case
        ' reads it; with an empty name, that expression starts directly with
        ' ".CurrentMember.Name".
        Dim mvarHierName As String = ""

        ' The Nothing test comes first and AndAlso short-circuits, so a null mvarHierarchy is
        ' never asked for its Length.
        If Not mvarHierarchy Is Nothing AndAlso mvarHierarchy.Length > 0 Then
            mvarHierName = mvarHierarchy
        End If

        ' This is reset on each call, so the result is marked non-local whatever a previous call
        ' or caller had set.
        mvarParserFunction.FunctionIsLocal = False

        ' Clearing first makes each call replace the parameter list rather than append to it, so
        ' switching functions repeatedly does not accumulate parameters from earlier selections.
        If Not mvarParserFunction.FunctionParameters Is Nothing AndAlso mvarParserFunction.FunctionParameters.Count > 0 Then
            mvarParserFunction.FunctionParameters.Clear()
        End If

        ' Cases are keyed by the combo box position, not by item text, so the order of items in
        ' ComboBoxFunction must match these numbers. The cases are not written in numeric order
        ' (10 comes before 8 and 9, and 15 before 14 and 13). A position above 22 matches no case
        ' and leaves the list empty after the clear.
        Select Case ComboBoxFunction.SelectedIndex

            ' Sum, Avg, Count, Distinct Count, Min and Max are built identically. Each passes the
            ' set expression, the member expression and the numeric value through unchanged as a
            ' single parameter; only the combo position differs.
            Case 0 'Sum
                Dim mvarSum As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarSum.ParameterExpression = ParameterExpression
                mvarSum.ParameterMembersExpression = ParameterMembersExpression
                ' GetFunctionValue is called separately for each parameter built, so every case
                ' reads the dialog's value at the moment it runs.
                mvarSum.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarSum)

            Case 1 'Avg
                Dim mvarAvg As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarAvg.ParameterExpression = ParameterExpression
                mvarAvg.ParameterMembersExpression = ParameterMembersExpression
                mvarAvg.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarAvg)

            Case 2 'Count
                Dim mvarCount As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarCount.ParameterExpression = ParameterExpression
                mvarCount.ParameterMembersExpression = ParameterMembersExpression
                mvarCount.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarCount)

            Case 3 'Distinct Count
                Dim mvarDistCount As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarDistCount.ParameterExpression = ParameterExpression
                mvarDistCount.ParameterMembersExpression = ParameterMembersExpression
                mvarDistCount.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarDistCount)

            Case 4 'Min
                Dim mvarMin As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarMin.ParameterExpression = ParameterExpression
                mvarMin.ParameterMembersExpression = ParameterMembersExpression
                mvarMin.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarMin)

            Case 5 'Max
                Dim mvarMax As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarMax.ParameterExpression = ParameterExpression
                mvarMax.ParameterMembersExpression = ParameterMembersExpression
                mvarMax.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarMax)

            ' Var and VarP carry only the numeric value. ParameterExpression and
            ' ParameterMembersExpression are not copied here, so they keep whatever
            ' ParserFunctionParameter holds for a new instance.
            Case 6 'Var
                Dim mvarVar As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarVar.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarVar)

            Case 7 'VarP
                Dim mvarVarP As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarVarP.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarVarP)

            ' TopSum carries the numeric value plus a sort keyword. The keyword is "ASC" when the
            ' Ascending box is checked and "DESC" otherwise; unlike Order, the Hierarchy box is
            ' not consulted here.
            Case 10 'TopSum
                Dim mvarTopSum As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarTopSum.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarTopSum)
                If checkAscending.CheckState = CheckState.Checked Then
                    mvarTopSum.ParameterValueExpression = "ASC"
                Else
                    mvarTopSum.ParameterValueExpression = "DESC"
                End If

            ' Order adds two parameters in sequence. The first holds the set and member
            ' expressions, with no connector, the Value operator and an empty value expression.
            ' The second holds only the sort keyword, with the Empty operator.
            Case 8 'Order
                Dim mvarOrder As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarOrder.ParameterExpressionConnector = Parser.ParserParameterExpressionConnector.None
                mvarOrder.ParameterExpression = ParameterExpression
                mvarOrder.ParameterMembersExpression = ParameterMembersExpression
                mvarOrder.ParameterOperator = Parser.ParserParameterOperator.Value
                mvarOrder.ParameterValueExpression = ""
                mvarParserFunction.FunctionParameters.Add(mvarOrder)

                ' Assigning a fresh instance to the same variable starts the second parameter
                ' without touching the first one, which is already in the list.
                mvarOrder = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarOrder.ParameterExpressionConnector = Parser.ParserParameterExpressionConnector.None
                mvarOrder.ParameterValueExpression = ""
                mvarOrder.ParameterOperator = Parser.ParserParameterOperator.Empty

                ' The Ascending and Hierarchy boxes combine into the four MDX Order flags. Both
                ' checked gives ASC, Ascending only gives BASC, Hierarchy only gives DESC, and
                ' neither gives BDESC; the B forms are the ones that break the hierarchy when
                ' sorting.
                If checkAscending.CheckState = CheckState.Checked Then
                    If checkHierarchy.CheckState = CheckState.Checked Then
                        mvarOrder.ParameterValueExpression = "ASC"
                    Else
                        mvarOrder.ParameterValueExpression = "BASC"
                    End If
                Else
                    If checkHierarchy.CheckState = CheckState.Checked Then
                        mvarOrder.ParameterValueExpression = "DESC"
                    Else
                        mvarOrder.ParameterValueExpression = "BDESC"
                    End If
                End If

                mvarParserFunction.FunctionParameters.Add(mvarOrder)

            Case 9 'Filter

                Dim mvarFilter As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter 'Declaration
                ' The condition combo is offset by one, so condition position 0 maps to enum value
                ' 1. With no condition selected (-1), the cast yields 0.
                mvarFilter.ParameterOperator = CType(cmbCondition.SelectedIndex + 1, Parser.ParserParameterOperator) 'Assignment of ParameterOperator

                ' NotIn replaces the raw member list with an MDX NOT ( ... ) block of
                ' "Hierarchy.Currentmember IS Member" tests joined by OR, one per member name, and
                ' collects the members' captions separately.
                If mvarFilter.ParameterOperator = Parser.ParserParameterOperator.NotIn Then

                    Try

                        Dim mvarMember As Member 'VARIABLE DECLARATION
                        Dim mvarHier As String 'VARIABLE DECLARATION
                        Dim ss As Integer 'VARIABLE DECLARATION
                        Dim arr As String 'VARIABLE DECLARATION
                        Dim arrMembers() As String 'VARIABLE DECLARATION
                        Dim ss1 As String 'VARIABLE DECLARATION
                        Dim supp As String 'VARIABLE DECLARATION

                        'INITIALIZATION OF VARIABLES
                        ss1 = ""
                        mvarHier = ""
                        ss = 0
                        arr = ""
                        supp = ""

                        arr = ParameterMembersExpression 'Get ParameterMembersExpression

                        ' Example: "[A].[x]|[A].[y]|" trims to "[A].[x]|[A].[y]" and splits into
                        ' two names. Without the trim, the split would also produce a final empty
                        ' entry.
                        arrMembers = arr.TrimEnd("|"c).Split("|"c) 'Split ParameterMembersExpression to its members 

                        ss1 = ss1 & vbCrLf & "NOT " & vbCrLf & "( " & vbCrLf 'Addition of NOT IN in the expression

                        For ss = 0 To arrMembers.Length - 1 'Loop through each member 
                            ' Empty entries, such as one produced by "||" inside the list, add no
                            ' text to either string.
                            If arrMembers(ss) Is Nothing Or arrMembers(ss) = "" Then
                                'Skip
                            Else
                                ' Every member is looked up in the cube. If any lookup throws, the
                                ' Catch shows the error and discards the whole parameter, so none
                                ' is added for this function.
                                mvarMember = mvarCube.MemberFromUniqueName(arrMembers(ss)) 'Get member object from uniquename
                                ' Each member's hierarchy comes from its own cube lookup, so
                                ' members from different hierarchies each get a Currentmember test
                                ' on their own hierarchy.
                                mvarHier = mvarMember.HierarchyUniqueName 'Hierarchy of the member

                                ' A trailing "|" is trimmed before the split, so no OR is added
                                ' before the closing bracket.
                                If ss = arrMembers.Length - 1 Then 'If member is the last one

                                    ' Worked example with members [A].[x] and [A].[y] in hierarchy
                                    ' [A]: ss1 grows to CRLF NOT CRLF ( CRLF [A].Currentmember IS
                                    ' [A].[x] OR CRLF [A].Currentmember IS [A].[y] CRLF, and the
                                    ' closing bracket is added after the loop.
                                    ss1 = ss1 & mvarHier & ".Currentmember IS " & arrMembers(ss) & vbCrLf
                                    supp = supp & mvarMember.Caption

                                Else

                                    ss1 = ss1 & mvarHier & ".Currentmember IS " & arrMembers(ss) & " OR " & vbCrLf
                                    ' A "|" follows every caption except the last one, so two
                                    ' members with captions x and y give "x|y" rather than "x|y|".
                                    supp = supp & mvarMember.Caption & "|"

                                End If

                            End If
                        Next

                        ss1 = ss1 & ")" & vbCrLf 'Condition is completed
                        ' The captions are appended after the literal marker "CAPTIONS". For
                        ' example, ParameterExpression "[M]" with captions x and y becomes
                        ' "[M]CAPTIONSx|y".
                        mvarFilter.ParameterExpression = ParameterExpression & "CAPTIONS" & supp 'Add Member Captions to MDX string
                        ' The generated NOT condition replaces the raw pipe-separated list as this
                        ' parameter's member expression.
                        mvarFilter.ParameterMembersExpression = ss1

                        mvarFilter.ParameterValueNumeric = GetFunctionValue() 'Assignment of filter value ParameterValueNumeric
                        mvarParserFunction.FunctionParameters.Add(mvarFilter) 'Add filter to ParameterFunction

                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                    End Try

                ElseIf mvarFilter.ParameterOperator = Parser.ParserParameterOperator.IN Then

                    Try
                        Dim mvarMember As Member
                        Dim mvarHier As String
                        Dim ss As Integer
                        Dim arr As String
                        Dim arrMembers() As String
                        Dim ss1 As String, supp As String
                        ss1 = ""
                        mvarHier = ""
                        ss = 0
                        arr = ""
                        supp = ""

                        ' IN first looks up the single member named by ParameterExpression, so its
                        ' caption leads the caption list. It then appends each name from
                        ' ParameterMembersExpression to a comma-separated tuple inside NOT
                        ' IsEmpty(( ... )).
                        arr = ParameterMembersExpression
                        arrMembers = arr.Split("|"c)
                        ' If this lookup of ParameterExpression fails, the Catch ends the branch
                        ' before any parameter is added.
                        mvarMember = mvarCube.MemberFromUniqueName(ParameterExpression)
                        ' Example: ParameterExpression [M].[a] with members [B].[x]|[B].[y] gives
                        ' CRLF NOT IsEmpty(( [M].[a], [B].[x], [B].[y])) CRLF once the closing
                        ' brackets are appended after the loop.
                        ss1 = ss1 & vbCrLf & "NOT IsEmpty(( " & ParameterExpression
                        supp = supp & mvarMember.Caption & "|"
                        For ss = 0 To arrMembers.Length - 1
                            If arrMembers(ss) Is Nothing Or arrMembers(ss) = "" Then

                            Else
                                mvarMember = mvarCube.MemberFromUniqueName(arrMembers(ss))
                                mvarHier = mvarMember.HierarchyUniqueName
                                ' Both branches add the same ", name" text to the tuple. They
                                ' differ only in whether a "|" follows the caption.
                                If ss = arrMembers.Length - 1 Then
                                    ss1 = ss1 & ", " & arrMembers(ss)
                                    supp = supp & mvarMember.Caption
                                Else
                                    ss1 = ss1 & ", " & arrMembers(ss)
                                    supp = supp & mvarMember.Caption & "|"
                                End If
                            End If
                        Next

                        ss1 = ss1 & "))" & vbCrLf
                        mvarFilter.ParameterExpression = ParameterExpression & "CAPTIONS" & supp
                        mvarFilter.ParameterMembersExpression = ss1

                        mvarFilter.ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(mvarFilter)
                    Catch ex As Exception

                    End Try

                ElseIf mvarFilter.ParameterOperator = Parser.ParserParameterOperator.LIKE Then

                    Try
                        Dim mvarMember As Member
                        Dim mvarHier As String
                        Dim ss As Integer
                        Dim arr As String
                        Dim arrMembers() As String
                        Dim ss1 As String, supp As String
                        ss1 = ""
                        mvarHier = ""
                        ss = 0
                        arr = ""
                        supp = ""
                        arr = ParameterMembersExpression
                        arrMembers = arr.Split("|"c)
                        ' LIKE follows the same steps as IN but wraps the tuple differently. For
                        ' example, [M].[a] with member [B].[x] gives CRLF NOT (( [M].[a], [B].[x])
                        ' = null) CRLF.
                        mvarMember = mvarCube.MemberFromUniqueName(ParameterExpression)
                        ss1 = ss1 & vbCrLf & "NOT (( " & ParameterExpression
                        ' The caption of the ParameterExpression member comes first and is
                        ' followed by "|", as in the IN branch.
                        supp = supp & mvarMember.Caption & "|"
                        For ss = 0 To arrMembers.Length - 1
                            If arrMembers(ss) Is Nothing Or arrMembers(ss) = "" Then

                            Else
                                mvarMember = mvarCube.MemberFromUniqueName(arrMembers(ss))
                                mvarHier = mvarMember.HierarchyUniqueName
                                If ss = arrMembers.Length - 1 Then
                                    ss1 = ss1 & ", " & arrMembers(ss)
                                    supp = supp & mvarMember.Caption
                                Else
                                    ss1 = ss1 & ", " & arrMembers(ss)
                                    supp = supp & mvarMember.Caption & "|"
                                End If
                            End If
                        Next

                        ss1 = ss1 & ") = null)" & vbCrLf
                        mvarFilter.ParameterExpression = ParameterExpression & "CAPTIONS" & supp
                        mvarFilter.ParameterMembersExpression = ss1

                        mvarFilter.ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(mvarFilter)
                    Catch ex As Exception

                    End Try

                Else
                    ' Any other operator passes the set and member expressions through unchanged,
                    ' together with the operator taken from the condition combo above.
                    mvarFilter.ParameterExpression = ParameterExpression
                    mvarFilter.ParameterMembersExpression = ParameterMembersExpression
                    mvarFilter.ParameterValueNumeric = GetFunctionValue()
                    mvarParserFunction.FunctionParameters.Add(mvarFilter)

                End If


            Case 11 'Top 10 Members


                ' Top 10 Members does not use the dialog's set or member expressions. Instead it
                ' sorts by the current member's name in the hierarchy held in mvarHierName, and it
                ' uses the same four-way sort keyword as Order.
                Dim mvarTopMembers As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter

                If True Then
                    Try
                        Dim mvarExpr As String
                        mvarExpr = ""

                        ' Example: hierarchy [Product] gives "[Product].CurrentMember.Name"
                        ' followed by CRLF. This becomes the parameter's expression, and the
                        ' member expression is set to empty.
                        mvarExpr = mvarExpr & mvarHierName & ".CurrentMember.Name" & vbCrLf

                        mvarTopMembers.ParameterExpression = mvarExpr
                        mvarTopMembers.ParameterMembersExpression = ""
                        ' A fixed 0 is used instead of GetFunctionValue, so the dialog's value box
                        ' has no effect on this case.
                        mvarTopMembers.ParameterValueNumeric = 0

                        ' Like Order, this chooses ASC, BASC, DESC or BDESC from the Ascending and
                        ' Hierarchy boxes.
                        If checkAscending.CheckState = CheckState.Checked Then
                            If checkHierarchy.CheckState = CheckState.Checked Then
                                mvarTopMembers.ParameterValueExpression = "ASC"
                            Else
                                mvarTopMembers.ParameterValueExpression = "BASC"
                            End If
                        Else
                            If checkHierarchy.CheckState = CheckState.Checked Then
                                mvarTopMembers.ParameterValueExpression = "DESC"
                            Else
                                mvarTopMembers.ParameterValueExpression = "BDESC"
                            End If
                        End If
                        mvarParserFunction.FunctionParameters.Add(mvarTopMembers)
                    Catch ex As Exception

                        Dim mvarTemp As String
                        mvarTemp = ""
                    End Try

                Else
                    mvarTopMembers.ParameterExpression = ParameterExpression
                    mvarTopMembers.ParameterMembersExpression = ParameterMembersExpression
                    mvarTopMembers.ParameterValueNumeric = GetFunctionValue()
                    mvarParserFunction.FunctionParameters.Add(mvarTopMembers)
                End If

            Case 12 'Top 10 Set

                Dim mvarTopSet As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                ' Top 10 Set takes its operator from the condition combo, offset by one as in
                ' Filter. Only NotIn gets a generated condition; every other operator, including
                ' IN and LIKE, passes the raw expressions through.
                mvarTopSet.ParameterOperator = CType(cmbCondition.SelectedIndex + 1, Parser.ParserParameterOperator)

                If mvarTopSet.ParameterOperator = Parser.ParserParameterOperator.NotIn Then

                    Try

                        Dim mvarMember As Member
                        Dim mvarHier As String
                        Dim ss As Integer
                        Dim arr As String
                        Dim arrMembers() As String
                        Dim ss1 As String, supp As String
                        ss1 = ""
                        mvarHier = ""
                        ss = 0
                        arr = ""
                        supp = ""
                        arr = ParameterMembersExpression
                        ' Trimming the trailing "|" keeps the split from ending in an empty entry,
                        ' so the last real member is the one written without a trailing OR.
                        arrMembers = arr.TrimEnd("|"c).Split("|"c)
                        ss1 = ss1 & vbCrLf & "NOT " & vbCrLf & "( " & vbCrLf

                        For ss = 0 To arrMembers.Length - 1
                            If arrMembers(ss) Is Nothing Or arrMembers(ss) = "" Then

                            Else
                                mvarMember = mvarCube.MemberFromUniqueName(arrMembers(ss))
                                mvarHier = mvarMember.HierarchyUniqueName

                                If ss = arrMembers.Length - 1 Then
                                    ss1 = ss1 & mvarHier & ".Currentmember IS " & arrMembers(ss) & vbCrLf
                                    supp = supp & mvarMember.Caption
                                Else
                                    ss1 = ss1 & mvarHier & ".Currentmember IS " & arrMembers(ss) & " OR " & vbCrLf
                                    supp = supp & mvarMember.Caption & "|"
                                End If

                            End If

                        Next

                        ' After the loop, the block for members [A].[x] and [A].[y] reads NOT (
                        ' [A].Currentmember IS [A].[x] OR [A].Currentmember IS [A].[y] ) across
                        ' several lines.
                        ss1 = ss1 & ")" & vbCrLf 'Condition is completed

                        mvarTopSet.ParameterExpression = ParameterExpression & "CAPTIONS" & supp
                        mvarTopSet.ParameterMembersExpression = ss1

                        mvarTopSet.ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(mvarTopSet)

                    Catch ex As Exception
                        ' On a failed member lookup the message is shown and the Add is skipped,
                        ' so the list stays empty for this call.
                        MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        Dim mvarTemp As String
                        mvarTemp = ""
                    End Try

                Else
                    mvarTopSet.ParameterExpression = ParameterExpression
                    mvarTopSet.ParameterMembersExpression = ParameterMembersExpression
                    mvarTopSet.ParameterValueNumeric = GetFunctionValue()
                    mvarParserFunction.FunctionParameters.Add(mvarTopSet)
                End If

            ' Bottom Count, Top Count and TopPercent differ only in combo position. Each passes
            ' the expressions and the numeric value through as one parameter.
            Case 15 'Bottom Count
                Dim mvarBottomCount As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarBottomCount.ParameterExpression = ParameterExpression
                mvarBottomCount.ParameterMembersExpression = ParameterMembersExpression
                mvarBottomCount.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarBottomCount)

            Case 14 'Top Count
                Dim mvarTopCount As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarTopCount.ParameterExpression = ParameterExpression
                mvarTopCount.ParameterMembersExpression = ParameterMembersExpression
                mvarTopCount.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarTopCount)

            Case 13 'TopPercent
                Dim mvarTopPercent As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarTopPercent.ParameterExpression = ParameterExpression
                mvarTopPercent.ParameterMembersExpression = ParameterMembersExpression
                mvarTopPercent.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarTopPercent)

            Case 16 'Cross join
                Dim mvarCrossJoin As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarCrossJoin.ParameterExpression = ParameterExpression

                ' In Visual Basic, comparing Nothing with "" gives True, so both a null and an
                ' empty member expression are replaced by the placeholder text «Expression». This
                ' way the cross join always receives a non-empty second argument.
                If Not ParameterMembersExpression = "" Then
                    mvarCrossJoin.ParameterMembersExpression = ParameterMembersExpression
                Else
                    mvarCrossJoin.ParameterMembersExpression = "«Expression»"
                End If
                mvarCrossJoin.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarCrossJoin)

            Case 17 'Exist
                Dim mvarExist As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                ' Exist uses the same offset-by-one operator mapping as Filter and Top 10 Set.
                mvarExist.ParameterOperator = CType(cmbCondition.SelectedIndex + 1, Parser.ParserParameterOperator) 'Assignment of ParameterOperator

                ' NotIn builds the same NOT ( ... OR ... ) block and CAPTIONS suffix as in Filter.
                ' Any other operator passes the raw expressions through, together with the chosen
                ' operator.
                If mvarExist.ParameterOperator = Parser.ParserParameterOperator.NotIn Then

                    Try

                        Dim mvarMember As Member
                        Dim mvarHier As String
                        Dim ss As Integer
                        Dim arr As String
                        Dim arrMembers() As String
                        Dim ss1 As String, supp As String
                        ss1 = ""
                        mvarHier = ""
                        ss = 0
                        arr = ""
                        supp = ""
                        arr = ParameterMembersExpression
                        arrMembers = arr.TrimEnd("|"c).Split("|"c)
                        ss1 = ss1 & vbCrLf & "NOT " & vbCrLf & "( " & vbCrLf

                        For ss = 0 To arrMembers.Length - 1
                            If arrMembers(ss) Is Nothing Or arrMembers(ss) = "" Then

                            Else
                                mvarMember = mvarCube.MemberFromUniqueName(arrMembers(ss))
                                mvarHier = mvarMember.HierarchyUniqueName

                                If ss = arrMembers.Length - 1 Then
                                    ss1 = ss1 & mvarHier & ".Currentmember IS " & arrMembers(ss) & vbCrLf
                                    supp = supp & mvarMember.Caption
                                Else
                                    ss1 = ss1 & mvarHier & ".Currentmember IS " & arrMembers(ss) & " OR " & vbCrLf
                                    supp = supp & mvarMember.Caption & "|"
                                End If

                            End If

                        Next

                        ss1 = ss1 & ")" & vbCrLf 'Condition is completed
                        mvarExist.ParameterExpression = ParameterExpression & "CAPTIONS" & supp
                        mvarExist.ParameterMembersExpression = ss1

                        mvarExist.ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(mvarExist)

                    Catch ex As Exception
                        ' A failed lookup shows the message and skips the Add, so Exist with NotIn
                        ' then contributes no parameter.
                        MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        Dim mvarTemp As String
                        mvarTemp = ""
                    End Try

                Else
                    mvarExist.ParameterExpression = ParameterExpression
                    mvarExist.ParameterMembersExpression = ParameterMembersExpression
                    mvarExist.ParameterValueNumeric = GetFunctionValue()
                    mvarParserFunction.FunctionParameters.Add(mvarExist)

                End If


            Case 18 'extendedDrillDownMember


                ' The raw expressions are copied first, so if the text build below throws, the
                ' parameter still carries them when it is added after the Try.
                Dim mvarDrillDownMember As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter

                mvarDrillDownMember.ParameterExpression = ParameterExpression
                mvarDrillDownMember.ParameterMembersExpression = ParameterMembersExpression

                Try
                    Dim mvarExpr As String
                    Dim mvarFirstString As String
                    Dim mvarCounter As Integer
                    Dim mvarMembers As String
                    Dim mvarSecString As String

                    mvarFirstString = ""
                    mvarExpr = ""
                    mvarCounter = 0
                    mvarMembers = ""
                    mvarSecString = ""

                    mvarMembers = ParameterMembersExpression
                    ' The order of these two replacements matters. If ".Members" were removed
                    ' first, "[L].AllMembers" would lose ".Members" and be left as "[L].All".
                    ' Example: "[Prod].[Cat].Members" becomes "[Prod].[Cat]".
                    mvarMembers = Replace(mvarMembers, ".AllMembers", "")
                    mvarMembers = Replace(mvarMembers, ".Members", "")

                    ' If nothing is left after stripping, the placeholder «LevelToDrill» stands
                    ' in. Either way the result has the shape "|, |" & text & "|"; for example,
                    ' "[Prod].[Cat]" gives "|, |[Prod].[Cat]|".
                    If String.IsNullOrEmpty(mvarMembers) Then
                        mvarFirstString = mvarFirstString & "|, |" & "«LevelToDrill»" & "|"
                    Else
                        mvarFirstString = mvarFirstString & "|, |" & mvarMembers & "|"
                    End If

                    ' mvarExpr is still empty here, so on success this replaces the raw set
                    ' expression copied above with an empty string.
                    mvarDrillDownMember.ParameterExpression = mvarExpr
                    mvarDrillDownMember.ParameterMembersExpression = mvarFirstString

                Catch ex As Exception

                End Try

                ' This runs after the Try, so the parameter is added whether or not the text build
                ' succeeded, with GetFunctionValue as its number.
                mvarDrillDownMember.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarDrillDownMember)
                Dim mvarTemp As String
                mvarTemp = ""


            Case 19 'extendedDrillDownMemberTop

                ' The Top variant builds the same shape but inserts the «MemberCreateSet»
                ' placeholder and a closing parenthesis before the level. For example,
                ' "[Prod].[Cat]" gives "|, |«MemberCreateSet»)|, |[Prod].[Cat]|".
                Dim mvarDrillDownMemberTop As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarDrillDownMemberTop.ParameterExpression = ParameterExpression
                mvarDrillDownMemberTop.ParameterMembersExpression = ParameterMembersExpression

                Try
                    Dim mvarExpr As String
                    Dim mvarFirstString As String
                    Dim mvarCounter As Integer
                    Dim mvarMembers As String
                    Dim mvarSecString As String

                    mvarFirstString = ""
                    mvarExpr = ""
                    mvarCounter = 0
                    mvarMembers = ""
                    mvarSecString = ""

                    mvarMembers = ParameterMembersExpression
                    mvarMembers = Replace(mvarMembers, ".AllMembers", "")
                    mvarMembers = Replace(mvarMembers, ".Members", "")

                    If String.IsNullOrEmpty(mvarMembers) Then
                        mvarFirstString = mvarFirstString & "|, |" & "«MemberCreateSet»)|, |" & "«LevelToDrill»" & "|"
                    Else
                        mvarFirstString = mvarFirstString & "|, |" & "«MemberCreateSet»)|, |" & mvarMembers & "|"
                    End If

                    mvarDrillDownMemberTop.ParameterExpression = mvarExpr
                    mvarDrillDownMemberTop.ParameterMembersExpression = mvarFirstString

                Catch ex As Exception

                End Try

                mvarDrillDownMemberTop.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarDrillDownMemberTop)
                Dim mvarTemp As String
                mvarTemp = ""

            Case 20 'extendedDrilldownMembers

                ' DrilldownMembers follows the DrillDownMember steps exactly, with the same
                ' stripping and "|, |" shape.
                Dim mvarDrilldownMembers As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarDrilldownMembers.ParameterExpression = ParameterExpression
                mvarDrilldownMembers.ParameterMembersExpression = ParameterMembersExpression

                Try
                    Dim mvarExpr As String
                    Dim mvarFirstString As String
                    Dim mvarCounter As Integer
                    Dim mvarMembers As String
                    Dim mvarSecString As String

                    mvarFirstString = ""
                    mvarExpr = ""
                    mvarCounter = 0
                    mvarMembers = ""
                    mvarSecString = ""

                    mvarMembers = ParameterMembersExpression
                    mvarMembers = Replace(mvarMembers, ".AllMembers", "")
                    mvarMembers = Replace(mvarMembers, ".Members", "")

                    If String.IsNullOrEmpty(mvarMembers) Then
                        ' The only difference from the DrillDownMember case is the placeholder,
                        ' «MemberToDrill», used when the stripped member expression is empty.
                        mvarFirstString = mvarFirstString & "|, |" & "«MemberToDrill»" & "|"
                    Else
                        mvarFirstString = mvarFirstString & "|, |" & mvarMembers & "|"
                    End If

                    mvarDrilldownMembers.ParameterExpression = mvarExpr
                    mvarDrilldownMembers.ParameterMembersExpression = mvarFirstString

                Catch ex As Exception

                End Try

                mvarDrilldownMembers.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(mvarDrilldownMembers)
                Dim mvarTemp As String
                mvarTemp = ""


            Case 21 'extendedDrilldownMembersSortedByValue

                ' The sorted-by-value drill-down takes its hierarchy from FunctionDDLevel and its
                ' member text from FunctionMembersString. It writes the closing part of the MDX
                ' call into the member expression, and the opening part goes into
                ' FunctionExpression further down.
                Dim mvarDrilldownMembersSortedByValue As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarDrilldownMembersSortedByValue.ParameterExpression = ParameterExpression
                mvarDrilldownMembersSortedByValue.ParameterMembersExpression = ParameterMembersExpression

                Try
                    Dim mvarFirstString As String
                    Dim mvarCounter As Integer
                    Dim mvarMembers As String
                    Dim mvarSecString As String


                    Dim mvarLevelDimension As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                    Dim mvarUniqueLevel As String

                    mvarFirstString = ""
                    mvarUniqueLevel = ""
                    mvarCounter = 0
                    mvarMembers = ""
                    mvarSecString = ""


                    mvarMembers = ParameterMembersExpression
                    mvarMembers = Replace(mvarMembers, ".AllMembers", "")
                    mvarMembers = Replace(mvarMembers, ".Members", "")

                    mvarLevelDimension = FunctionDDLevel
                    ' If FunctionDDLevel is Nothing, reading HierarchyUniqueName throws. The empty
                    ' Catch then ignores it, and the parameter keeps the raw expressions copied
                    ' above.
                    mvarUniqueLevel = mvarLevelDimension.HierarchyUniqueName

                    ' Without a hierarchy name the closing text is not built, so mvarFirstString
                    ' stays empty and becomes the member expression.
                    If Not mvarUniqueLevel Is Nothing Then
                        If FunctionType = "10" Then
                            ' For FunctionType "10", this closes a Filter that keeps members whose
                            ' parent is not the selected member's parent, then adds that parent to
                            ' the set. With hierarchy [H] and member [H].[m], the text is CRLF NOT
                            ' [H].CurrentMember.Parent IS [H].[m].Parent CRLF ), CRLF
                            ' [H].[m].Parent}.
                            mvarFirstString = mvarFirstString & vbCrLf & "NOT " & mvarUniqueLevel & ".CurrentMember.Parent IS " & Me.FunctionMembersString & ".Parent" & vbCrLf & "),"
                            mvarFirstString = mvarFirstString & vbCrLf & Me.FunctionMembersString & ".Parent}"
                        Else
                            ' For other types the member goes in braces. The extended form stops
                            ' after the closing brace. The plain form also closes the
                            ' DrilldownMember call and adds a Filter condition, giving CRLF { CRLF
                            ' [H].[m]} CRLF ) CRLF , CRLF NOT [H].CurrentMember IS [H].[m].
                            mvarFirstString = mvarFirstString & vbCrLf & "{"
                            If IsItExtendedDefinition Then
                                mvarFirstString = mvarFirstString & vbCrLf & Me.FunctionMembersString & "}"
                            Else
                                mvarFirstString = mvarFirstString & vbCrLf & Me.FunctionMembersString & "}" & vbCrLf & ")"
                                mvarFirstString = mvarFirstString & vbCrLf & ","
                                mvarFirstString = mvarFirstString & vbCrLf & "NOT " & mvarUniqueLevel & ".CurrentMember IS " & Me.FunctionMembersString
                            End If
                        End If
                    End If

                    ' FunctionMembersString becomes the set expression even when no hierarchy name
                    ' was found.
                    mvarDrilldownMembersSortedByValue.ParameterExpression = Me.FunctionMembersString
                    mvarDrilldownMembersSortedByValue.ParameterMembersExpression = mvarFirstString

                Catch ex As Exception

                End Try

                Dim mvarTextToPass As String

                mvarTextToPass = ""

                ' The opening text matches the closing text built above. Type "10" gets
                ' Hierarchize ( { Filter (, the extended form gets DrilldownMember (, and the
                ' plain form gets Filter ( DrilldownMember (, each token on its own line. The
                ' first two use a fixed numeric value of 100, and only the plain form reads
                ' GetFunctionValue.
                If FunctionType = "10" Then
                    mvarDrilldownMembersSortedByValue.ParameterValueNumeric = 100
                    mvarTextToPass = "Hierarchize" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & "Filter" & vbCrLf & "(" & vbCrLf
                Else
                    If IsItExtendedDefinition Then
                        mvarDrilldownMembersSortedByValue.ParameterValueNumeric = 100
                        mvarTextToPass = "DrilldownMember" & vbCrLf & "(" & vbCrLf
                    Else
                        mvarDrilldownMembersSortedByValue.ParameterValueNumeric = GetFunctionValue()
                        mvarTextToPass = "Filter" & vbCrLf & "(" & vbCrLf & "DrilldownMember" & vbCrLf & "(" & vbCrLf
                    End If
                End If

                mvarParserFunction.FunctionExpression = mvarTextToPass

                mvarParserFunction.FunctionParameters.Add(mvarDrilldownMembersSortedByValue)


            Case 22 'extendedDrillDownMembersTopSortedByValue

                ' This variant follows the previous case step for step, except that its conditions
                ' test IS where the previous case tests NOT ... IS.
                Dim mvarDrilldownMembersTopSortedByValue As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter
                mvarDrilldownMembersTopSortedByValue.ParameterExpression = ParameterExpression
                mvarDrilldownMembersTopSortedByValue.ParameterMembersExpression = ParameterMembersExpression

                Try
                    Dim mvarFirstString As String
                    Dim mvarCounter As Integer
                    Dim mvarMembers As String
                    Dim mvarSecString As String


                    Dim mvarLevelDimension As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                    Dim mvarUniqueLevel As String

                    mvarFirstString = ""
                    mvarUniqueLevel = ""
                    mvarCounter = 0
                    mvarMembers = ""
                    mvarSecString = ""

                    mvarMembers = ParameterMembersExpression
                    mvarMembers = Replace(mvarMembers, ".AllMembers", "")
                    mvarMembers = Replace(mvarMembers, ".Members", "")

                    ' As in the previous case, a Nothing FunctionDDLevel makes this line throw,
                    ' and the parameter then keeps the raw expressions.
                    mvarLevelDimension = FunctionDDLevel
                    mvarUniqueLevel = mvarLevelDimension.HierarchyUniqueName

                    If Not mvarUniqueLevel Is Nothing Then

                        If Me.FunctionType = "10" Then
                            ' Type "10" example with [H] and [H].[m]: CRLF
                            ' [H].CurrentMember.Parent IS [H].[m].Parent CRLF ), CRLF
                            ' [H].[m].Parent}, which keeps members sharing the selected member's
                            ' parent.
                            mvarFirstString = mvarFirstString & vbCrLf & mvarUniqueLevel & ".CurrentMember IS " & Me.FunctionMembersString & ".Parent" & vbCrLf & "),"
                            mvarFirstString = mvarFirstString & vbCrLf & Me.FunctionMembersString & ".Parent}"
                        Else
                            mvarFirstString = mvarFirstString & vbCrLf & "{"
                            If IsItExtendedDefinition Then
                                mvarFirstString = mvarFirstString & vbCrLf & Me.FunctionMembersString & "}"
                            Else
                                mvarFirstString = mvarFirstString & vbCrLf & Me.FunctionMembersString & "}" & vbCrLf & ")"
                                mvarFirstString = mvarFirstString & vbCrLf & ","
                                ' The plain form ends with [H].CurrentMember IS [H].[m], which
                                ' keeps only the selected member rather than excluding it.
                                mvarFirstString = mvarFirstString & vbCrLf & mvarUniqueLevel & ".CurrentMember IS " & Me.FunctionMembersString
                            End If
                        End If

                    End If

                    mvarDrilldownMembersTopSortedByValue.ParameterExpression = Me.FunctionMembersString
                    mvarDrilldownMembersTopSortedByValue.ParameterMembersExpression = mvarFirstString

                Catch ex As Exception


                End Try


                Dim mvarTextToPass As String

                mvarTextToPass = ""

                ' The opening text and the numeric value follow the same three-way choice as the
                ' previous case: a fixed 100 for type "10" and for the extended form, and
                ' GetFunctionValue otherwise.
                If Me.FunctionType = "10" Then
                    mvarDrilldownMembersTopSortedByValue.ParameterValueNumeric = 100
                    mvarTextToPass = "Hierarchize" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & "Filter" & vbCrLf & "(" & vbCrLf
                Else
                    If IsItExtendedDefinition Then
                        mvarDrilldownMembersTopSortedByValue.ParameterValueNumeric = 100
                        mvarTextToPass = "DrilldownMember" & vbCrLf & "(" & vbCrLf
                    Else
                        mvarDrilldownMembersTopSortedByValue.ParameterValueNumeric = GetFunctionValue()
                        mvarTextToPass = "Filter" & vbCrLf & "(" & vbCrLf & "DrilldownMember" & vbCrLf & "(" & vbCrLf
                    End If
                End If

                mvarParserFunction.FunctionExpression = mvarTextToPass


                mvarParserFunction.FunctionParameters.Add(mvarDrilldownMembersTopSortedByValue)

        End Select

        ' This assignment runs for every case, including ones whose Try failed, so the parser
        ' function carries the form's current WithMemberExpression whichever case was chosen.
        mvarParserFunction.WithMemberExpression = WithMemberExpression

    End Sub

#End Region

End Class
End Namespace
