' Turns the choices made in an OLAP function dialog into the parameter list of mvarParserFunction,
' with one branch for each entry of ComboBoxFunction. Each call reads the combo boxes, check
' boxes, radio buttons and text box, along with form values such as ParameterExpression,
' ParameterMembersExpression, GetFunctionValue, mvarHierarchy and mvarCube. From these it writes
' one or two CPInnerFunctionParameter objects whose text fields hold MDX fragments. Several
' branches ask mvarCube to resolve unique names into members or levels so they can read captions
' and hierarchy names. Exceptions are swallowed: in cases 9, 11, 12 and 13 that means no parameter
' is added, while cases 16, 17, 20 and 21 still add theirs.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Project numbered regions - RegionsInitAndClose:100 - 199"
#Region "Project numbered regions - RegionsInitAndClose:100 - 199"

#End Region
#End Region

#Region "Project numbered regions - RegionsOnGetSet:200 - 299"
#Region "Project numbered regions - RegionsOnGetSet:200 - 299"

#End Region
#End Region

#Region "Project numbered regions - RegionsSelectFunctionEvents:300 - 399"
#Region "Project numbered regions - RegionsSelectFunctionEvents:300 - 399"

#End Region
#End Region

#Region "Project numbered regions - RegionsFunctionConfiguration:400 - 499"
#Region "Project numbered regions - RegionsFunctionConfiguration:400 - 499"

    ''' <summary>
    ''' Rebuilds the parameter list of mvarParserFunction from the current dialog controls, then
    ''' sets its WITH and helper expressions. The combo index selects the branch, so the order of
    ''' items in ComboBoxFunction must match the Case numbers below.
    ''' </summary>
    Private Sub UpdateSetFunction()
        ' Hierarchy is a copy of mvarHierarchy that is never Nothing, and only case 11 reads it.
        ' Cases 12 and 13 concatenate mvarHierarchy directly. VB's & operator treats a Nothing
        ' string as empty, so both routes give the same text when no hierarchy is set.
        Dim Hierarchy As String = ""
        If (mvarHierarchy Is Nothing) = False Then
            Hierarchy = mvarHierarchy
        End If
        ' With nothing selected, the method returns before the clear below, so the parameters from
        ' the previous call stay in place.
        If ComboBoxFunction.SelectedIndex < 0 Then
            Exit Sub
        End If
        ' This is set after the index check and before the clear. Every call that reaches this
        ' point therefore leaves FunctionIsLocal at False, whichever case runs below.
        mvarParserFunction.FunctionIsLocal = False
        ' Clearing first lets the method run on every control change without stacking parameters
        ' from earlier calls.
        If (mvarParserFunction.FunctionParameters Is Nothing) = False Then
            If mvarParserFunction.FunctionParameters.Count > 0 Then
                mvarParserFunction.FunctionParameters.Clear()
            End If
        End If

        ' Every index from 0 to 22 has its own Case. The cases are listed out of numeric order: 22
        ' and 15 sit between 7 and 8, and 13 comes after 18, so find a branch by its number and
        ' not by its position. An index above 22 matches no case, which leaves the list empty
        ' after the clear while the WITH and helper expressions at the end are still written.
        Select Case ComboBoxFunction.SelectedIndex
            Case 0
                ' Cases 0 to 5, and later 14, 18 and 19, are identical. Each adds one parameter
                ' that carries the dialog's expression, members expression and GetFunctionValue
                ' unchanged. Only the index tells these functions apart in this method, so moving
                ' an entry in ComboBoxFunction changes which branch runs.
                Dim ParamA As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamA.ParameterExpression = ParameterExpression 'Actual Member
                ParamA.ParameterMembersExpression = ParameterMembersExpression 'Actual Member
                ParamA.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamA)
            Case 1
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpression = ParameterExpression 'All
                ParamC.ParameterMembersExpression = ParameterMembersExpression 'All
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 2
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpression = ParameterExpression 'First Child
                ParamC.ParameterMembersExpression = ParameterMembersExpression 'First Child
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 3
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpression = ParameterExpression
                ParamC.ParameterMembersExpression = ParameterMembersExpression
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 4
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpression = ParameterExpression
                ParamC.ParameterMembersExpression = ParameterMembersExpression
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 5
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpression = ParameterExpression
                ParamC.ParameterMembersExpression = ParameterMembersExpression
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            ' Cases 6, 7, 22 and 15 pass only the numeric value, with no expression attached.
            Case 6
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 7
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 22
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 15
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 8
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ' Two parameters are added. The first holds the expressions and the IS operator,
                ' the second only the sort flag in ParameterValueExpression.
                ParamC.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.ConnectorNone
                ParamC.ParameterExpression = ParameterExpression 'Hierarchy.CurrentMember.Name
                ParamC.ParameterMembersExpression = ParameterMembersExpression 'Hierarchy.AllMembers
                ParamC.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.OperatorIs
                ParamC.ParameterValueExpression = ""
                mvarParserFunction.FunctionParameters.Add(ParamC)
                ' ParamC now points to a fresh parameter. Setting its fields leaves the first
                ' parameter, already in the list, with its IS operator and empty value expression.
                ParamC = New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.ConnectorNone
                ParamC.ParameterValueExpression = ""
                ParamC.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.OperatorNone
                ' With the hierarchy box checked, ASC or DESC keeps the hierarchy order.
                ' Unchecked, the MDX BASC or BDESC flags sort across the hierarchy.
                If checkAscending.CheckState = Windows.Forms.CheckState.Checked Then
                    If checkHierarchy.CheckState = Windows.Forms.CheckState.Checked Then
                        ParamC.ParameterValueExpression = "ASC"
                    Else
                        ParamC.ParameterValueExpression = "BASC"
                    End If
                Else
                    If checkHierarchy.CheckState = Windows.Forms.CheckState.Checked Then
                        ParamC.ParameterValueExpression = "DESC"
                    Else
                        ParamC.ParameterValueExpression = "BDESC"
                    End If
                End If
                mvarParserFunction.FunctionParameters.Add(ParamC)

            Case 9
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ' The operator is the combo position plus one. Index 6 gives operator 7, index 7
                ' gives 8 and index 8 gives 9.
                ParamC.ParameterOperator = cmbCondition.SelectedIndex + 1
                Dim exIn As Boolean = False
                ' Only operators 7, 8 and 9 rewrite the member list into an MDX condition. For
                ' example, combo index 2 gives operator 3, which falls through to the pass-through
                ' branch at the end of this case.
                If ParamC.ParameterOperator = 7 Then
                    Try
                        Dim strSingleMember As String = ""
                        Dim strSingleHierarchy As String = ""
                        Dim intSingleMember As Integer = 0
                        Dim strMembers As String = ""
                        Dim arrayMembers() As String
                        Dim strCaptions As String = ""
                        ' If ParameterMembersExpression is Nothing, the TrimEnd call on the
                        ' resulting Nothing string throws a NullReferenceException. The catch
                        ' takes it and no parameter is added.
                        strMembers = ParameterMembersExpression
                        ' Members arrive as one "|"-separated string of unique names, and empty
                        ' pieces are skipped.
                        arrayMembers = strMembers.TrimEnd("|"c).Split("|")
                        strSingleMember &= vbNewLine & "NOT " & vbNewLine & "( " & vbNewLine
                        Dim objMem2 As Server.Member
                        ' Builds one IS test per member, joined by OR inside NOT ( ). For
                        ' "[D].[a]|[D].[b]" in hierarchy [D] it gives NOT ( [D].Currentmember IS
                        ' [D].[a] OR [D].Currentmember IS [D].[b] ).
                        For intSingleMember = 0 To arrayMembers.Length - 1
                            If (arrayMembers(intSingleMember) Is Nothing) = False And arrayMembers(intSingleMember) <> "" Then
                                ' MemberFromUniqueName runs once for each non-empty piece. Its
                                ' result decides both the hierarchy named to the left of IS and
                                ' the caption recorded for that member.
                                objMem2 = mvarCube.MemberFromUniqueName(arrayMembers(intSingleMember))
                                ' A name the cube cannot resolve still gets a test, against the
                                ' name plus ".Hierarchy", and the raw name is used as its caption.
                                If (objMem2 Is Nothing) = True Then
                                    strSingleHierarchy = arrayMembers(intSingleMember) & ".Hierarchy"
                                    strCaptions &= arrayMembers(intSingleMember)
                                Else
                                    strSingleHierarchy = objMem2.HierarchyUniqueName
                                    strCaptions &= objMem2.Caption
                                End If
                                ' The last-index test chooses between a closing line and an OR
                                ' line. Only members that are not last get a "|" after their
                                ' caption. For [D].[a] resolving to hierarchy H with caption
                                ' North, and an unresolved [D].[zz] last, the captions are
                                ' North|[D].[zz] and the second test reads
                                ' [D].[zz].Hierarchy.Currentmember IS [D].[zz].
                                If intSingleMember = (arrayMembers.Length - 1) Then
                                    strSingleMember &= strSingleHierarchy & ".Currentmember IS " & arrayMembers(intSingleMember) & vbNewLine
                                Else
                                    strSingleMember &= strSingleHierarchy & ".Currentmember IS " & arrayMembers(intSingleMember) & " OR " & vbNewLine
                                    strCaptions &= "|"
                                End If
                            End If
                        Next
                        strSingleMember &= ")" & vbNewLine
                        ' Captions follow the literal marker CAPTIONS, "|"-separated in member
                        ' order. For example ParameterExpression & "CAPTIONSNorth|South".
                        ParamC.ParameterExpression = ParameterExpression & "CAPTIONS" & strCaptions
                        ' The raw "|" list is replaced here by the built NOT ( ... ) block. From
                        ' now on the unique names appear only inside the IS tests, and the
                        ' captions only after the CAPTIONS marker in ParameterExpression.
                        ParamC.ParameterMembersExpression = strSingleMember
                        ParamC.ParameterValueNumeric = GetFunctionValue
                        mvarParserFunction.FunctionParameters.Add(ParamC)
                    Catch objError As Exception
                        ' The exception is dropped. A failure anywhere in the try, including the
                        ' Add itself, leaves this case without a new parameter.
                        Dim res As String = ""
                    End Try
                ElseIf ParamC.ParameterOperator = 8 Then
                    Try
                        Dim strSingleMember As String = ""
                        Dim strSingleHierarchy As String = ""
                        Dim intSingleMember As Integer = 0
                        Dim strMembers As String = ""
                        Dim arrayMembers() As String
                        Dim strCaptions As String = ""
                        Dim objMem2 As Server.Member
                        strMembers = ParameterMembersExpression
                        ' Unlike operator 7, no TrimEnd runs here. A trailing "|" therefore yields
                        ' an empty last piece, which the loop skips through its non-empty test.
                        arrayMembers = strMembers.Split("|")
                        ' The base member has to resolve. If it does not, reading Caption throws,
                        ' the empty catch below handles it, and no parameter is added.
                        objMem2 = mvarCube.MemberFromUniqueName(ParameterExpression)
                        ' Builds the tuple (base, m1, m2, ...) and keeps only non-empty cells. For
                        ' example NOT IsEmpty(( [Measures].[x], [D].[a], [D].[b] )).
                        strSingleMember &= vbNewLine & "NOT IsEmpty(( " & ParameterExpression
                        ' The base member's caption comes first, followed by one caption for each
                        ' list member. For base [Measures].[x] captioned Sales and members
                        ' captioned North and South, ParameterExpression becomes
                        ' [Measures].[x]CAPTIONSSales|North|South, one entry more than operator 7
                        ' would record.
                        strCaptions &= objMem2.Caption & "|"
                        For intSingleMember = 0 To arrayMembers.Length - 1
                            If (arrayMembers(intSingleMember) Is Nothing) = False And arrayMembers(intSingleMember) <> "" Then
                                objMem2 = mvarCube.MemberFromUniqueName(arrayMembers(intSingleMember))
                                If (objMem2 Is Nothing) = True Then
                                    strSingleHierarchy = arrayMembers(intSingleMember) & ".Hierarchy"
                                    strCaptions &= arrayMembers(intSingleMember)
                                Else
                                    strSingleHierarchy = objMem2.HierarchyUniqueName
                                    strCaptions &= objMem2.Caption
                                End If
                                ' Both arms append the same ", member" text. The last-index test
                                ' here only decides whether a "|" follows the caption.
                                If intSingleMember = (arrayMembers.Length - 1) Then
                                    strSingleMember &= ", " & arrayMembers(intSingleMember)
                                Else
                                    strSingleMember &= ", " & arrayMembers(intSingleMember)
                                    strCaptions &= "|"
                                End If
                            End If
                        Next
                        ' The double bracket closes the tuple first and then the IsEmpty call. Any
                        ' edit to the opening text must keep the two sides in balance.
                        strSingleMember &= "))" & vbNewLine
                        ParamC.ParameterExpression = ParameterExpression & "CAPTIONS" & strCaptions
                        ParamC.ParameterMembersExpression = strSingleMember
                        ParamC.ParameterValueNumeric = GetFunctionValue
                        mvarParserFunction.FunctionParameters.Add(ParamC)
                    Catch objError As Exception
                    End Try
                ElseIf ParamC.ParameterOperator = 9 Then
                    Try
                        Dim strSingleMember As String = ""
                        Dim strSingleHierarchy As String = ""
                        Dim intSingleMember As Integer = 0
                        Dim strMembers As String = ""
                        Dim arrayMembers() As String
                        Dim strCaptions As String = ""
                        Dim objMem2 As Server.Member
                        strMembers = ParameterMembersExpression
                        arrayMembers = strMembers.Split("|")
                        objMem2 = mvarCube.MemberFromUniqueName(ParameterExpression)
                        ' Same tuple as operator 8, but the test is = null instead of IsEmpty.
                        strSingleMember &= vbNewLine & "NOT ((" & " " & ParameterExpression
                        strCaptions &= objMem2.Caption & "|"
                        For intSingleMember = 0 To arrayMembers.Length - 1
                            If (arrayMembers(intSingleMember) Is Nothing) = False And arrayMembers(intSingleMember) <> "" Then
                                objMem2 = mvarCube.MemberFromUniqueName(arrayMembers(intSingleMember))
                                If (objMem2 Is Nothing) = True Then
                                    strSingleHierarchy = arrayMembers(intSingleMember) & ".Hierarchy"
                                    strCaptions &= arrayMembers(intSingleMember)
                                Else
                                    strSingleHierarchy = objMem2.HierarchyUniqueName
                                    strCaptions &= objMem2.Caption
                                End If
                                If intSingleMember = (arrayMembers.Length - 1) Then
                                    strSingleMember &= ", " & arrayMembers(intSingleMember)
                                Else
                                    strSingleMember &= ", " & arrayMembers(intSingleMember)
                                    strCaptions &= "|"
                                End If
                            End If
                        Next
                        ' For the tuple used with operator 8, this gives NOT (( [Measures].[x],
                        ' [D].[a], [D].[b]) = null), with line breaks. The captions are built
                        ' exactly as for operator 8.
                        strSingleMember &= ") = null)" & vbNewLine
                        ParamC.ParameterExpression = ParameterExpression & "CAPTIONS" & strCaptions
                        ParamC.ParameterMembersExpression = strSingleMember
                        ParamC.ParameterValueNumeric = GetFunctionValue
                        mvarParserFunction.FunctionParameters.Add(ParamC)
                    Catch objError As Exception
                    End Try
                Else
                    ' Any other operator passes the dialog expressions through unchanged, together
                    ' with the numeric value.
                    ParamC.ParameterExpression = ParameterExpression 'Hierarchy.CurrentMember.Name
                    ParamC.ParameterMembersExpression = ParameterMembersExpression 'Hierarchy.AllMembers
                    ParamC.ParameterValueNumeric = GetFunctionValue
                    mvarParserFunction.FunctionParameters.Add(ParamC)
                End If
            Case 10
                ' A single parameter carries GetFunctionValue and a sort direction. No expression
                ' or members text is attached.
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
                ' This function offers only ASC or DESC; the hierarchy checkbox is not read here.
                If checkAscending.CheckState = Windows.Forms.CheckState.Checked Then
                    ParamC.ParameterValueExpression = "ASC"
                Else
                    ParamC.ParameterValueExpression = "DESC"
                End If
            Case 11 ' dim level value
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ' The operator comes from cmbCondition as in case 9, but nothing in this case
                ' branches on it. It is only stored.
                ParamC.ParameterOperator = cmbCondition.SelectedIndex + 1
                Try
                    Dim strMember2 As String = ""
                    ' GetFunctionValue is read again below, and only -99 switches to the Key
                    ' property. Zero and every other value compare the member Name.
                    ParamC.ParameterValueNumeric = GetFunctionValue
                    If GetFunctionValue() = -99 Then
                        '-99 es el alias de keyvalue
                        strMember2 &= Hierarchy & ".CurrentMember.Properties(" & Chr(34) & "Key" & Chr(34) & ")" & vbNewLine
                        ParamC.ParameterValueNumeric = -99
                    ElseIf GetFunctionValue() = 0 Then
                        '0 es el alias de captions
                        strMember2 &= Hierarchy & ".CurrentMember.Name" & vbNewLine
                    Else
                        strMember2 &= Hierarchy & ".CurrentMember.Name" & vbNewLine
                    End If
                    ParamC.ParameterExpression = strMember2
                    ' No member list is passed; the test is built from Hierarchy alone. When
                    ' mvarHierarchy is Nothing, Hierarchy is "", so the text starts with
                    ' ".CurrentMember".
                    ParamC.ParameterMembersExpression = ""
                    ' This is the same ASC, BASC, DESC and BDESC choice as in case 8. Here it sits
                    ' on the single parameter that also carries the expression, instead of on a
                    ' second one.
                    If checkAscending.CheckState = Windows.Forms.CheckState.Checked Then
                        If checkHierarchy.CheckState = Windows.Forms.CheckState.Checked Then
                            ParamC.ParameterValueExpression = "ASC"
                        Else
                            ParamC.ParameterValueExpression = "BASC"
                        End If
                    Else
                        If checkHierarchy.CheckState = Windows.Forms.CheckState.Checked Then
                            ParamC.ParameterValueExpression = "DESC"
                        Else
                            ParamC.ParameterValueExpression = "BDESC"
                        End If
                    End If
                    mvarParserFunction.FunctionParameters.Add(ParamC)
                Catch objError As Exception
                    ' On any exception no parameter is added for this case.
                    Dim res As String = ""
                End Try
            Case 12
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterOperator = cmbCondition.SelectedIndex + 1
                ' Operator 7 (combo index 6) switches to a text or member-list filter. Any other
                ' operator passes the expressions straight through.
                If ParamC.ParameterOperator = 7 Then
                    ' In text mode the filter compares the current member name of mvarHierarchy
                    ' with the typed text. Each radio button sets both the comparison and its own
                    ' code in ParameterValueNumeric.
                    If CheckBoxTextCondition.Checked Then
                        ' In text mode ParameterExpression holds the raw typed text. The built MDX
                        ' condition goes into ParameterMembersExpression further down.
                        ParamC.ParameterExpression = TextBoxTextCondition.Text
                        Dim strMdx As String = ""
                        If rbStartsWith.Checked = True Then
                            ' The radio buttons are tested in a fixed order, and the first checked
                            ' one decides both the text and the code. The codes run from 77777771
                            ' to 77777778 in the order the buttons are tested.
                            ParamC.ParameterValueNumeric = 77777771
                            ' "Lca|€|se" is a placeholder that the Replace below turns into Lcase
                            ' or removes. For text "Ab" and mvarHierarchy "[P]" this gives
                            ' (Lca|€|se ( Left ( [P].CurrentMember.Name, 2) ) = Lca|€|se ("Ab") ).
                            strMdx = "(Lca|€|se ( Left ( " & mvarHierarchy & ".CurrentMember.Name, " & TextBoxTextCondition.Text.Length.ToString & ") ) = Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbContains.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777772
                            ' As a worked case, text "ab" with mvarHierarchy [P] and
                            ' case-insensitive matching ends as NOT (InStr ( Lcase(
                            ' [P].CurrentMember.Name), Lcase ("ab")) > 0 ) with code 77777772.
                            ' Case-sensitive gives NOT (InStr ( ( [P].CurrentMember.Name), ("ab"))
                            ' > 0 ) with code 87777772.
                            strMdx = "(InStr ( Lca|€|se( " & mvarHierarchy & ".CurrentMember.Name), Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ")) > 0 )"
                        ElseIf rbEndWith.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777773
                            ' The text length sets how many characters Right takes. For text "ton"
                            ' this gives Right ( [P].CurrentMember.Name, 3) compared with "ton",
                            ' before the placeholder is replaced.
                            strMdx = "(Lca|€|se ( Right ( " & mvarHierarchy & ".CurrentMember.Name, " & TextBoxTextCondition.Text.Length.ToString & ")) = Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbEqual.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777774
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) = Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbGreatherThen.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777775
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) < Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbGreaterOrEqual.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777776
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) <= Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbSmallerThen.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777777
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) > Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbSmallerOrEqual.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777778
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) >= Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        End If
                        ' Case-sensitive removes the placeholder, leaving bare parentheses, and
                        ' adds 10000000 to the code, so 77777771 becomes 87777771. Otherwise both
                        ' sides are wrapped in Lcase.
                        If CheckBoxCaseSensitive.Checked = True Then
                            strMdx = Replace(strMdx, "Lca|€|se", "")
                            ParamC.ParameterValueNumeric += 10000000
                        Else
                            strMdx = Replace(strMdx, "Lca|€|se", "Lcase")
                        End If
                        ' The whole text condition is negated here. Case 13 builds the same text
                        ' without NOT.
                        strMdx = "NOT " & strMdx & ""
                        ' Case 13 repeats these codes and texts almost line for line, so the two
                        ' branches stay aligned only when they are edited together.
                        ParamC.ParameterMembersExpression = strMdx
                        mvarParserFunction.FunctionParameters.Add(ParamC)
                    Else
                        ' Without the text check box, the "|" member list becomes the NOT ( ... IS
                        ' ... OR ... ) block already built for case 9 with operator 7.
                        ' GetFunctionValue is stored as the numeric.
                        Try
                            Dim strSingleMember As String = ""
                            Dim strSingleHierarchy As String = ""
                            Dim intSingleMember As Integer = 0
                            Dim strMembers As String = ""
                            Dim arrayMembers() As String
                            Dim strCaptions As String = ""
                            strMembers = ParameterMembersExpression
                            arrayMembers = strMembers.TrimEnd("|"c).Split("|")
                            ' Same member-list block as case 9, written with CurrentMember.
                            strSingleMember &= vbNewLine & "NOT " & vbNewLine & "( " & vbNewLine
                            Dim objMem2 As Server.Member
                            For intSingleMember = 0 To arrayMembers.Length - 1
                                If (arrayMembers(intSingleMember) Is Nothing) = False And arrayMembers(intSingleMember) <> "" Then
                                    objMem2 = mvarCube.MemberFromUniqueName(arrayMembers(intSingleMember))
                                    If (objMem2 Is Nothing) = True Then
                                        strSingleHierarchy = arrayMembers(intSingleMember) & ".Hierarchy"
                                        strCaptions &= arrayMembers(intSingleMember)
                                    Else
                                        strSingleHierarchy = objMem2.HierarchyUniqueName
                                        strCaptions &= objMem2.Caption
                                    End If
                                    If intSingleMember = (arrayMembers.Length - 1) Then
                                        strSingleMember &= strSingleHierarchy & ".CurrentMember IS " & arrayMembers(intSingleMember) & vbNewLine
                                    Else
                                        strSingleMember &= strSingleHierarchy & ".CurrentMember IS " & arrayMembers(intSingleMember) & " OR " & vbNewLine
                                        strCaptions &= "|"
                                    End If
                                End If
                            Next
                            strSingleMember &= ")" & vbNewLine
                            ParamC.ParameterExpression = ParameterExpression & "CAPTIONS" & strCaptions
                            ParamC.ParameterMembersExpression = strSingleMember
                            ParamC.ParameterValueNumeric = GetFunctionValue
                            mvarParserFunction.FunctionParameters.Add(ParamC)
                        Catch objError As Exception
                            Dim res As String = ""
                        End Try
                    End If
                Else
                    ' Any operator other than 7 passes the dialog expressions and GetFunctionValue
                    ' through unchanged, as the other plain cases do.
                    ParamC.ParameterExpression = ParameterExpression 'Hierarchy.CurrentMember.Name
                    ParamC.ParameterMembersExpression = ParameterMembersExpression 'Hierarchy.AllMembers
                    ParamC.ParameterValueNumeric = GetFunctionValue
                    mvarParserFunction.FunctionParameters.Add(ParamC)
                End If
            Case 14
                ' Plain pass-through, the same as cases 0 to 5.
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpression = ParameterExpression
                ParamC.ParameterMembersExpression = ParameterMembersExpression
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 17
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ' Both fields are set before the try. If anything inside it throws, the parameter
                ' keeps the dialog's expression and members, and it is still added after the
                ' catch.
                ParamC.ParameterExpression = ParameterExpression 'Base Line
                ParamC.ParameterMembersExpression = ParameterMembersExpression 'Level
                Try
                    Dim strDescen As String = ""
                    Dim strHierarchy As String = ""
                    Dim intHierarchy As Integer = 0
                    Dim strLevel As String = ""
                    Dim strLevelAux As String = ""
                    ' SELF is the default, so the branch where neither radio button is checked
                    ' still has a flag for Descendants. Only preserve-all switches it to
                    ' SELF_AND_BEFORE.
                    Dim strDescendantsParameter As String = "SELF"
                    '-888 si ya esta el miembro en nivel igual esta preservando los padres, -8888 si esta preservando todos
                    If rb_preserve_parent.Checked = True Then
                        ParamC.ParameterValueNumeric = -888
                        strDescendantsParameter = "SELF"
                    ElseIf rb_preserve_all.Checked = True Then
                        ParamC.ParameterValueNumeric = -8888
                        strDescendantsParameter = "SELF_AND_BEFORE"
                    Else
                        ' -88 serves only as the marker for the last branch below. After the
                        ' catch, the check on the two radio buttons replaces it with
                        ' GetFunctionValue whenever neither is checked.
                        ParamC.ParameterValueNumeric = -88
                    End If
                    ' The level name is the members expression with ".AllMembers" or ".Members"
                    ' removed. For example "[Time].[Year].AllMembers" becomes "[Time].[Year]".
                    strLevel = ParameterMembersExpression
                    strLevel = Replace(strLevel, ".AllMembers", "")
                    strLevel = Replace(strLevel, ".Members", "")
                    ' If no level matches this name, reading HierarchyUniqueName throws. The catch
                    ' then keeps the members expression as the dialog gave it, with no "||" part,
                    ' and leaves ParameterExpression unchanged. The parameter is still added
                    ' afterwards.
                    Dim objLevel As Server.Level = mvarCube.LevelFromUniqueName(strLevel)
                    strHierarchy = objLevel.HierarchyUniqueName
                    If (strHierarchy Is Nothing) = False Then
                        ' All three branches append identical text and differ only through
                        ' strDescendantsParameter. With preserve-all checked, a level
                        ' [Time].[Year] and hierarchy [Time], this gives Descendants ( [Time]
                        ' ,[Time].[Year], SELF_AND_BEFORE ), with line breaks.
                        If ParamC.ParameterValueNumeric = -888 Then
                            strDescen &= "Descendants"
                            strDescen &= vbNewLine & "(" & vbNewLine
                            strDescen &= strHierarchy
                            strDescen &= vbNewLine & "," & strLevel & ", " & strDescendantsParameter & vbNewLine & ")"

                        ElseIf ParamC.ParameterValueNumeric = -8888 Then
                            strDescen &= "Descendants"
                            strDescen &= vbNewLine & "(" & vbNewLine
                            strDescen &= strHierarchy
                            strDescen &= vbNewLine & "," & strLevel & ", " & strDescendantsParameter & vbNewLine & ")"
                        Else

                            strDescen &= "Descendants"
                            strDescen &= vbNewLine & "(" & vbNewLine
                            strDescen &= strHierarchy
                            strDescen &= vbNewLine & "," & strLevel & ", " & strDescendantsParameter & vbNewLine & ")"

                        End If
                    End If
                    ' The dialog's base expression is replaced by the hierarchy unique name. If
                    ' HierarchyUniqueName is Nothing, strDescen stays empty and the members
                    ' expression ends in a bare "||".
                    ParamC.ParameterExpression = strHierarchy
                    ' The Descendants set goes after "||" on the original members expression. For
                    ' example "[Time].[Year].Members||Descendants ( [Time], [Time].[Year], SELF
                    ' )", with line breaks inside the brackets.
                    ParamC.ParameterMembersExpression &= "||" & strDescen
                Catch objError As Exception
                End Try
                ' The -888 and -8888 codes are set before the level lookup. A preserve option
                ' therefore keeps its code even when the lookup throws, while the default case
                ' always ends with GetFunctionValue.
                If Not (rb_preserve_parent.Checked Or rb_preserve_all.Checked) Then ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
                Dim distributing As String = ""

            Case 16
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpression = ParameterExpression 'Base Line
                ParamC.ParameterMembersExpression = ParameterMembersExpression 'Level
                Try
                    Dim strDescen As String = ""
                    Dim strHierarchy As String = ""
                    Dim intHierarchy As Integer = 0
                    Dim strLevel As String = ""
                    Dim strLevelAux As String = ""
                    strLevel = ParameterMembersExpression
                    strLevel = Replace(strLevel, ".AllMembers", "")
                    strLevel = Replace(strLevel, ".Members", "")
                    ' The lookup runs before the ascending check. If it throws,
                    ' ParameterValueExpression is left without ASC or DESC, and the "||" part is
                    ' missing too.
                    Dim objLevel As Server.Level = mvarCube.LevelFromUniqueName(strLevel)
                    strHierarchy = objLevel.HierarchyUniqueName
                    ' Builds a two-member set: the current member, and the member one period back
                    ' at the level via ParallelPeriod. Ascending puts the current member first;
                    ' descending puts the parallel period first. For example {
                    ' [Time].CurrentMember, ParallelPeriod([Time].[Year], 1, [Time].CurrentMember)
                    ' }.
                    If checkAscending.CheckState = Windows.Forms.CheckState.Checked Then
                        ParamC.ParameterValueExpression = "ASC"
                        If (strHierarchy Is Nothing) = False Then
                            strDescen &= "{"
                            strDescen &= vbNewLine & strHierarchy & ".CurrentMember"
                            strDescen &= vbNewLine & ", "
                            strDescen &= vbNewLine & "ParallelPeriod"
                            strDescen &= vbNewLine & "(" & vbNewLine
                            ' Inside ParallelPeriod the level is named by objLevel.UniqueName, not
                            ' by the stripped strLevel text. The offset is fixed at 1.
                            strDescen &= objLevel.UniqueName
                            strDescen &= vbNewLine & ", 1" & vbNewLine & ", " & strHierarchy & ".CurrentMember"
                            strDescen &= vbNewLine & ")"
                            strDescen &= vbNewLine & "}"
                        End If
                    Else
                        ParamC.ParameterValueExpression = "DESC"
                        If (strHierarchy Is Nothing) = False Then
                            strDescen &= "{"
                            strDescen &= vbNewLine & "ParallelPeriod"
                            strDescen &= vbNewLine & "(" & vbNewLine
                            strDescen &= objLevel.UniqueName
                            strDescen &= vbNewLine & ", 1" & vbNewLine & ", " & strHierarchy & ".CurrentMember"
                            strDescen &= vbNewLine & ")"
                            strDescen &= vbNewLine & ", "
                            strDescen &= vbNewLine & strHierarchy & ".CurrentMember"
                            strDescen &= vbNewLine & "}"
                        End If
                    End If
                    ' Appended after "||" as in case 17. A failed level lookup leaves the members
                    ' expression as the dialog gave it.
                    ParamC.ParameterMembersExpression &= "||" & strDescen
                Catch objError As Exception
                End Try
                ' GetFunctionValue is stored after the catch, so the numeric is set whether or not
                ' the level lookup worked.
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
                Dim distributing As String = ""

            Case 19
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ' Cases 19 and 18 are plain pass-through, like cases 0 to 5.
                ParamC.ParameterExpression = ParameterExpression
                ParamC.ParameterMembersExpression = ParameterMembersExpression
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 18
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpression = ParameterExpression
                ParamC.ParameterMembersExpression = ParameterMembersExpression
                ParamC.ParameterValueNumeric = GetFunctionValue
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 13
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterOperator = cmbCondition.SelectedIndex + 1
                ' Mirrors case 12, except that neither the text condition nor the member list is
                ' wrapped in NOT.
                If ParamC.ParameterOperator = 7 Then
                    If CheckBoxTextCondition.Checked Then
                        ParamC.ParameterExpression = TextBoxTextCondition.Text
                        Dim strMdx As String = ""
                        If rbStartsWith.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777771
                            strMdx = "(Lca|€|se ( Left ( " & mvarHierarchy & ".CurrentMember.Name, " & TextBoxTextCondition.Text.Length.ToString & ") ) = Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbContains.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777772
                            strMdx = "(InStr ( Lca|€|se( " & mvarHierarchy & ".CurrentMember.Name), Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ")) > 0 )"
                        ElseIf rbEndWith.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777773
                            strMdx = "(Lca|€|se ( Right ( " & mvarHierarchy & ".CurrentMember.Name, " & TextBoxTextCondition.Text.Length.ToString & ")) = Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbEqual.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777774
                            ' As a worked case, text "Ab" with rbEqual, case-insensitive matching
                            ' and mvarHierarchy [P] stores ( Lcase ( [P].CurrentMember.Name) =
                            ' Lcase ("Ab") ) with code 77777774. Case 12 would put NOT in front of
                            ' the same text.
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) = Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbGreatherThen.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777775
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) < Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbGreaterOrEqual.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777776
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) <= Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbSmallerThen.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777777
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) > Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        ElseIf rbSmallerOrEqual.Checked = True Then
                            ParamC.ParameterValueNumeric = 77777778
                            strMdx = "( Lca|€|se ( " & mvarHierarchy & ".CurrentMember.Name) >= Lca|€|se (" & Chr(34) & TextBoxTextCondition.Text & Chr(34) & ") )"
                        End If
                        If CheckBoxCaseSensitive.Checked = True Then
                            strMdx = Replace(strMdx, "Lca|€|se", "")
                            ParamC.ParameterValueNumeric += 10000000
                        Else
                            strMdx = Replace(strMdx, "Lca|€|se", "Lcase")
                        End If
                        ParamC.ParameterMembersExpression = strMdx
                        mvarParserFunction.FunctionParameters.Add(ParamC)
                    Else
                        Try
                            Dim strSingleMember As String = ""
                            Dim strSingleHierarchy As String = ""
                            Dim intSingleMember As Integer = 0
                            Dim strMembers As String = ""
                            Dim arrayMembers() As String
                            Dim strCaptions As String = ""
                            strMembers = ParameterMembersExpression
                            arrayMembers = strMembers.TrimEnd("|"c).Split("|")
                            ' For [D].[a]|[D].[b] resolving to hierarchy [D], this gives (
                            ' [D].CurrentMember IS [D].[a] OR [D].CurrentMember IS [D].[b] ). That
                            ' is the same block as in case 12, without the leading NOT.
                            strSingleMember &= vbNewLine & "( " & vbNewLine
                            Dim objMem2 As Server.Member
                            For intSingleMember = 0 To arrayMembers.Length - 1
                                If (arrayMembers(intSingleMember) Is Nothing) = False And arrayMembers(intSingleMember) <> "" Then
                                    objMem2 = mvarCube.MemberFromUniqueName(arrayMembers(intSingleMember))
                                    If (objMem2 Is Nothing) = True Then
                                        strSingleHierarchy = arrayMembers(intSingleMember) & ".Hierarchy"
                                        strCaptions &= arrayMembers(intSingleMember)
                                    Else
                                        strSingleHierarchy = objMem2.HierarchyUniqueName
                                        strCaptions &= objMem2.Caption
                                    End If
                                    If intSingleMember = (arrayMembers.Length - 1) Then
                                        strSingleMember &= strSingleHierarchy & ".CurrentMember IS " & arrayMembers(intSingleMember) & vbNewLine
                                    Else
                                        strSingleMember &= strSingleHierarchy & ".CurrentMember IS " & arrayMembers(intSingleMember) & " OR " & vbNewLine
                                        strCaptions &= "|"
                                    End If
                                End If
                            Next
                            strSingleMember &= ")" & vbNewLine
                            ParamC.ParameterExpression = ParameterExpression & "CAPTIONS" & strCaptions
                            ParamC.ParameterMembersExpression = strSingleMember
                            ' Member-list mode stores the fixed value 5555 rather than
                            ' GetFunctionValue.
                            ParamC.ParameterValueNumeric = 5555
                            mvarParserFunction.FunctionParameters.Add(ParamC)
                        Catch objError As Exception
                            Dim res As String = ""
                        End Try
                    End If
                Else
                    ' Operators other than 7 pass the dialog expressions and GetFunctionValue
                    ' through unchanged.
                    ParamC.ParameterExpression = ParameterExpression 'Hierarchy.CurrentMember.Name
                    ParamC.ParameterMembersExpression = ParameterMembersExpression 'Hierarchy.AllMembers
                    ParamC.ParameterValueNumeric = GetFunctionValue
                    mvarParserFunction.FunctionParameters.Add(ParamC)
                End If
            Case 20
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ' These dialog values are overwritten inside the try once the level is read. If
                ' FunctionDDLevel is Nothing, reading HierarchyUniqueName throws and both fields
                ' keep what the dialog gave.
                ParamC.ParameterExpression = ParameterExpression 'Base Line
                ParamC.ParameterMembersExpression = ParameterMembersExpression 'Level
                Try
                    Dim strDescen As String = ""
                    Dim strHierarchy As String = ""
                    Dim intHierarchy As Integer = 0
                    Dim strLevel As String = ""
                    Dim strLevelAux As String = ""
                    strLevel = ParameterMembersExpression
                    strLevel = Replace(strLevel, ".AllMembers", "")
                    strLevel = Replace(strLevel, ".Members", "")
                    ' The level comes from FunctionDDLevel, not from a lookup by name.
                    Dim objLevel As Server.Level = FunctionDDLevel
                    strHierarchy = objLevel.HierarchyUniqueName
                    If (strHierarchy Is Nothing) = False Then
                        ' The fragments built here open and close brackets that balance only
                        ' together with the FunctionExpression prefix chosen below (Filter,
                        ' DrilldownMember or Hierarchize). Change the text and the prefix
                        ' together.
                        If FunctionType = "10" Then
                            ' For FunctionType "10", the test keeps only members whose parent is
                            ' not the parent of FunctionMembersString. That parent is then added
                            ' to the set.
                            strDescen &= vbNewLine & "NOT " & strHierarchy & ".CurrentMember.Parent IS " & FunctionMembersString & ".Parent" & vbNewLine & "),"
                            ' With hierarchy H and FunctionMembersString M, this adds NOT
                            ' H.CurrentMember.Parent IS M.Parent followed by ")," and then
                            ' M.Parent}. These close the Filter ( and { opened by the Hierarchize
                            ' prefix chosen below.
                            strDescen &= vbNewLine & FunctionMembersString & ".Parent}"
                        Else
                            ' The extended definition adds only { M }, which pairs with the
                            ' DrilldownMember ( prefix. Otherwise "{ M } )" closes
                            ' DrilldownMember, and the trailing ", NOT H.CurrentMember IS M"
                            ' becomes the condition inside the Filter ( DrilldownMember ( prefix.
                            strDescen &= vbNewLine & "{"
                            If IsItExtendedDefinition = True Then
                                strDescen &= vbNewLine & FunctionMembersString & "}"
                            Else
                                strDescen &= vbNewLine & FunctionMembersString & "}" & vbNewLine & ")"
                                strDescen &= vbNewLine & ","
                                strDescen &= vbNewLine & "NOT " & strHierarchy & ".CurrentMember IS " & FunctionMembersString
                            End If
                        End If
                    End If
                    ' ParameterExpression becomes FunctionMembersString itself, not the dialog's
                    ' base expression. These two assignments also run when strHierarchy is
                    ' Nothing, and then leave the members text empty.
                    ParamC.ParameterExpression = FunctionMembersString
                    ParamC.ParameterMembersExpression = strDescen
                Catch objError As Exception
                End Try
                Dim distributing As String = ""
                ' ParameterValueNumeric is 100 for FunctionType "10" and for the extended
                ' definition, otherwise GetFunctionValue. The matching FunctionExpression prefix
                ' replaces whatever the parser function held before.
                If FunctionType = "10" Then
                    ' FunctionType is compared with the string "10". Any other value, including
                    ' Nothing, goes on to the IsItExtendedDefinition test.
                    ParamC.ParameterValueNumeric = 100
                    distributing = "Hierarchize" & vbNewLine & "(" & vbNewLine & "{" & vbNewLine & "Filter" & vbNewLine & "(" & vbNewLine
                Else
                    If IsItExtendedDefinition = True Then
                        ParamC.ParameterValueNumeric = 100 'probando
                        distributing = "DrilldownMember" & vbNewLine & "(" & vbNewLine
                    Else
                        ParamC.ParameterValueNumeric = GetFunctionValue
                        distributing = "Filter" & vbNewLine & "(" & vbNewLine & "DrilldownMember" & vbNewLine & "(" & vbNewLine
                    End If
                End If
                ' This runs after the catch, so even a failed level read replaces
                ' FunctionExpression with the chosen prefix before the parameter is added.
                mvarParserFunction.FunctionExpression = distributing
                mvarParserFunction.FunctionParameters.Add(ParamC)
            Case 21
                Dim ParamC As New AdomdInterop.Server.CPInnerFunctionParameter
                ParamC.ParameterExpression = ParameterExpression 'Base Line
                ParamC.ParameterMembersExpression = ParameterMembersExpression 'Level
                Try
                    Dim strDescen As String = ""
                    Dim strHierarchy As String = ""
                    Dim intHierarchy As Integer = 0
                    Dim strLevel As String = ""
                    Dim strLevelAux As String = ""
                    strLevel = ParameterMembersExpression
                    strLevel = Replace(strLevel, ".AllMembers", "")
                    strLevel = Replace(strLevel, ".Members", "")
                    Dim objLevel As Server.Level = FunctionDDLevel
                    strHierarchy = objLevel.HierarchyUniqueName
                    If (strHierarchy Is Nothing) = False Then
                        If FunctionType = "10" Then
                            ' Unlike case 20, the Filter keeps only the chosen member's parent, so
                            ' the whole set goes up to that parent, as the table's DU Set does.
                            strDescen &= vbNewLine & strHierarchy & ".CurrentMember IS " & FunctionMembersString & ".Parent" & vbNewLine & "),"
                            strDescen &= vbNewLine & FunctionMembersString & ".Parent}"
                        Else
                            strDescen &= vbNewLine & "{"
                            If IsItExtendedDefinition = True Then
                                strDescen &= vbNewLine & FunctionMembersString & "}"
                            Else
                                strDescen &= vbNewLine & FunctionMembersString & "}" & vbNewLine & ")"
                                strDescen &= vbNewLine & ","
                                ' The text matches case 20 without the NOT. For example, the
                                ' non-extended form ends with "," and H.CurrentMember IS M after {
                                ' M } ).
                                strDescen &= vbNewLine & strHierarchy & ".CurrentMember IS " & FunctionMembersString
                            End If
                        End If
                    End If
                    ParamC.ParameterExpression = FunctionMembersString
                    ParamC.ParameterMembersExpression = strDescen
                Catch objError As Exception
                End Try
                Dim distributing As String = ""
                ' The prefix and numeric choice are identical to case 20. FunctionType "10" and
                ' the extended definition both store 100.
                If FunctionType = "10" Then
                    ParamC.ParameterValueNumeric = 100
                    distributing = "Hierarchize" & vbNewLine & "(" & vbNewLine & "{" & vbNewLine & "Filter" & vbNewLine & "(" & vbNewLine
                Else
                    If IsItExtendedDefinition = True Then
                        ParamC.ParameterValueNumeric = 100 'probando
                        distributing = "DrilldownMember" & vbNewLine & "(" & vbNewLine
                    Else
                        ParamC.ParameterValueNumeric = GetFunctionValue
                        distributing = "Filter" & vbNewLine & "(" & vbNewLine & "DrilldownMember" & vbNewLine & "(" & vbNewLine
                    End If
                End If

                mvarParserFunction.FunctionExpression = distributing
                mvarParserFunction.FunctionParameters.Add(ParamC)
        End Select
        ' Runs for every selected index, including cases where an exception kept a parameter from
        ' being added.
        mvarParserFunction.WithExpression = WithMemberExpression
        mvarParserFunction.FunctionHelperExpression = FunctionHelperString
    End Sub

#End Region
#End Region
End Class
End Namespace
