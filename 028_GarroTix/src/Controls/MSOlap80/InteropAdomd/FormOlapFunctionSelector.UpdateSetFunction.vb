' Rebuilds the parser function's parameter list from the function drop-down and the dialog's
' option controls. UpdateSetFunction first clears any existing parameters. It then adds one or two
' ParserFunctionParameter objects, chosen by the selected index and filled from
' ParameterExpression, ParameterMembersExpression, GetFunctionValue and the ascending, hierarchy
' and condition controls. For the NOT, NOT IsEmpty and NOT null conditions it looks members up in
' mvarCube to write MDX-style condition text and a pipe-joined caption list. Finally it copies
' WithMemberExpression and FunctionHelperString onto the function, so these must be set before the
' call for the built function to include them.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Drop Down Function Change event"
    ''' <summary>
    ''' Each call starts from a cleared list, so calling it again after the user changes any control
    ''' replaces the previous parameters rather than adding to them. With nothing selected (index
    ''' -1) it returns before touching mvarParserFunction, which leaves the last build in place.
    ''' </summary>
    Private Sub UpdateSetFunction()
        If ComboBoxFunction.SelectedIndex < 0 Then
            Return
        End If


        ' Defaults to an empty string so case 11 can still concatenate when no hierarchy has been
        ' set. For example, mvarHierarchy "[Product]" later yields "[Product].CurrentMember.Name",
        ' while an empty one yields just ".CurrentMember.Name".
        Dim instructionsHierarcy As String = ""
        If Not String.IsNullOrEmpty(mvarHierarchy) Then instructionsHierarcy = mvarHierarchy

        ' Every rebuild marks the function as not local, whatever index is chosen.
        mvarParserFunction.FunctionIsLocal = False
        ' Clear is skipped when there is no list or it is already empty.
        If mvarParserFunction.FunctionParameters IsNot Nothing AndAlso _
           mvarParserFunction.FunctionParameters.Count > 0 Then
            mvarParserFunction.FunctionParameters.Clear()
        End If

        ' Indexes 0–5 and 13–16 all build the same single parameter from the expression, the
        ' members and the numeric value. Indexes 6, 7 and 10 pass only the number, and 8 and 11
        ' add a sort direction. What 9 and 12 build depends on the condition box. Any index
        ' outside 0–16 adds nothing, so the function keeps an empty parameter list.
        Select Case ComboBoxFunction.SelectedIndex
            ' The expression and members come from the dialog's properties, and GetFunctionValue
            ' supplies the number.
            Case 0
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)
            Case 1
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)

            Case 2
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)

            Case 3
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)
            Case 4
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)
            Case 5
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)
            ' Only the numeric value from GetFunctionValue is passed; expression and members stay
            ' at the parameter's defaults.
            Case 6
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)
            Case 7
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)
            ' Like 6 and 7, plus a sort word on the same parameter: "ASC" when checkAscending is
            ' checked, "DESC" otherwise.
            Case 10
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)
                If Me.checkAscending.CheckState = CheckState.Checked Then
                    theParam.ParameterValueExpression = "ASC"
                Else
                    theParam.ParameterValueExpression = "DESC"
                End If
            Case 8
                ' Builds two parameters, both with no connector. The first holds the selected
                ' expression and members. The second holds only the sort word.
                Dim theParam As New Parser.ParserFunctionParameter
                theParam.ParameterExpressionConnector = Parser.ParserParameterExpressionConnector.[NONE]
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression

                theParam.ParameterOperator = 3
                theParam.ParameterValueExpression = ""

                mvarParserFunction.FunctionParameters.Add(theParam)


                theParam = New Parser.ParserFunctionParameter
                theParam.ParameterExpressionConnector = Parser.ParserParameterExpressionConnector.[NONE]
                theParam.ParameterValueExpression = ""
                theParam.ParameterOperator = Parser.ParserParameterOperator.NONE

                ' Direction and hierarchy combine into four words: ascending with hierarchy gives
                ' "ASC", ascending alone "BASC", hierarchy alone "DESC", and neither "BDESC".
                If Me.checkAscending.CheckState = CheckState.Checked Then
                    If Me.checkHierarchy.CheckState = CheckState.Checked Then
                        theParam.ParameterValueExpression = "ASC"
                    Else
                        theParam.ParameterValueExpression = "BASC"
                    End If
                Else
                    If Me.checkHierarchy.CheckState = CheckState.Checked Then
                        theParam.ParameterValueExpression = "DESC"
                    Else
                        theParam.ParameterValueExpression = "BDESC"
                    End If
                End If

                mvarParserFunction.FunctionParameters.Add(theParam)
            Case 9
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                ' The condition list maps index i to operator value i+1, so index 0 becomes value
                ' 1 and an unselected box (-1) becomes 0.
                theParam.ParameterOperator = CType(Me.cmbCondition.SelectedIndex + 1, Parser.ParserParameterOperator)


                If theParam.ParameterOperator = Parser.ParserParameterOperator.OperatorNot Then
                    ' If any lookup or string step throws, the error is shown and no parameter is
                    ' added, so the function ends up with an empty parameter list.
                    Try
                        Dim membersStr As String = ""
                        Dim hierarchyUniquename As String = ""
                        Dim k As Integer = 0
                        Dim uniqueNameStr As String = ""
                        Dim valuesStr As String = ""
                        Dim theMember As Server.Member
                        uniqueNameStr = Me.ParameterMembersExpression
                        ' Trailing pipes are trimmed before splitting, so "[a]|[b]|" gives two
                        ' entries. That makes the last real member the last array entry, which is
                        ' what lets the final line end without " OR ". Empty entries in the middle
                        ' are skipped by the loop.
                        Dim memebers() As String = uniqueNameStr.TrimEnd("|"c).Split("|"c)
                        membersStr = membersStr & vbNewLine & "NOT " & vbNewLine & "( " & vbNewLine
                        For k = 0 To memebers.Length - 1
                            If memebers(k) Is Nothing Or memebers(k) = "" Then
                            Else
                                ' Each member is looked up in mvarCube for its hierarchy unique
                                ' name and caption; a name the cube cannot resolve raises and
                                ' lands in the Catch.
                                theMember = mvarCube.MemberFromUniqueName(memebers(k))
                                hierarchyUniquename = theMember.HierarchyUniqueName
                                ' Example: members [a] and [b] in hierarchy H give "NOT (
                                ' H.Currentmember IS [a] OR H.Currentmember IS [b] )" spread over
                                ' several lines, with captions "capA|capB".
                                If k = memebers.Length - 1 Then
                                    membersStr = membersStr & hierarchyUniquename & ".Currentmember IS " & memebers(k) & vbNewLine
                                    valuesStr = valuesStr & theMember.Caption
                                Else
                                    membersStr = membersStr & hierarchyUniquename & ".Currentmember IS " & memebers(k) & " OR " & vbNewLine
                                    valuesStr = valuesStr & theMember.Caption & "|"
                                End If
                            End If
                        Next
                        membersStr = membersStr & ")" & vbNewLine
                        ' The captions follow the literal marker "CAPTIONS", so one string carries
                        ' both the original expression and the pipe-joined caption list. For
                        ' example, expression [E] with captions A and B becomes "[E]CAPTIONSA|B".
                        theParam.ParameterExpression = Me.ParameterExpression & "CAPTIONS" & valuesStr
                        theParam.ParameterMembersExpression = membersStr
                        theParam.ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(theParam)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                    End Try
                ElseIf theParam.ParameterOperator = Parser.ParserParameterOperator.OperatorNotIsEmpty Then
                    ' Unlike the NOT branch, a failure here is swallowed without any message and
                    ' no parameter is added.
                    Try
                        Dim membersStr As String = ""
                        Dim hierarchyUniquename As String = ""
                        Dim k As Integer = 0
                        Dim uniqueNameStr As String = ""
                        Dim valuesStr As String = ""
                        Dim theMember As Server.Member
                        uniqueNameStr = Me.ParameterMembersExpression
                        ' No trailing-pipe trim is done here; empty entries are simply skipped by
                        ' the loop.
                        Dim memebers() As String = uniqueNameStr.Split("|"c)
                        ' The expression itself is resolved as a member and placed first in both
                        ' the tuple and the captions. Example: expression [E] with members
                        ' "[x]|[y]" gives "NOT IsEmpty(( [E], [x], [y]))" and captions
                        ' "capE|capX|capY".
                        theMember = mvarCube.MemberFromUniqueName(Me.ParameterExpression)
                        membersStr = membersStr & vbNewLine & "NOT IsEmpty(( " & Me.ParameterExpression
                        valuesStr = valuesStr & theMember.Caption & "|"
                        For k = 0 To memebers.Length - 1
                            If memebers(k) Is Nothing Or memebers(k) = "" Then
                            Else
                                theMember = mvarCube.MemberFromUniqueName(memebers(k))
                                hierarchyUniquename = theMember.HierarchyUniqueName
                                ' Both branches write the same tuple separator; only the caption
                                ' separator differs, with no pipe after the final entry.
                                If k = memebers.Length - 1 Then
                                    membersStr = membersStr & ", " & memebers(k)
                                    valuesStr = valuesStr & theMember.Caption
                                Else
                                    membersStr = membersStr & ", " & memebers(k)
                                    valuesStr = valuesStr & theMember.Caption & "|"
                                End If
                            End If
                        Next
                        membersStr = membersStr & "))" & vbNewLine

                        theParam.ParameterExpression = Me.ParameterExpression & "CAPTIONS" & valuesStr
                        theParam.ParameterMembersExpression = membersStr
                        theParam.ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(theParam)

                    Catch ex As Exception

                    End Try
                ElseIf theParam.ParameterOperator = Parser.ParserParameterOperator.OperatorNotNull Then
                    ' As in the NOT IsEmpty branch, errors are dropped silently and this case then
                    ' leaves the parameter list empty.
                    Try
                        Dim membersStr As String = ""
                        Dim hierarchyUniquename As String = ""
                        Dim k As Integer = 0
                        Dim uniqueNameStr As String = ""
                        Dim valuesStr As String = ""
                        Dim theMember As Server.Member
                        uniqueNameStr = Me.ParameterMembersExpression
                        Dim memebers() As String = uniqueNameStr.Split("|"c)
                        theMember = mvarCube.MemberFromUniqueName(Me.ParameterExpression)
                        ' Same tuple as the NOT IsEmpty branch, compared with null. For example,
                        ' with expression [E] and member [x] the text is "NOT (( [E], [x]) =
                        ' null)".
                        membersStr = membersStr & vbNewLine & "NOT (( " & Me.ParameterExpression
                        valuesStr = valuesStr & theMember.Caption & "|"
                        For k = 0 To memebers.Length - 1
                            If memebers(k) Is Nothing Or memebers(k) = "" Then
                            Else
                                theMember = mvarCube.MemberFromUniqueName(memebers(k))
                                hierarchyUniquename = theMember.HierarchyUniqueName
                                If k = memebers.Length - 1 Then
                                    membersStr = membersStr & ", " & memebers(k)
                                    valuesStr = valuesStr & theMember.Caption
                                Else
                                    membersStr = membersStr & ", " & memebers(k)
                                    valuesStr = valuesStr & theMember.Caption & "|"
                                End If
                            End If
                        Next
                        membersStr = membersStr & ") = null)" & vbNewLine

                        theParam.ParameterExpression = Me.ParameterExpression & "CAPTIONS" & valuesStr
                        theParam.ParameterMembersExpression = membersStr
                        theParam.ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(theParam)

                    Catch ex As Exception

                    End Try
                Else
                    ' Any other operator passes the dialog's expression and members through
                    ' unchanged, with only the operator value attached.
                    theParam.ParameterExpression = Me.ParameterExpression
                    theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                    theParam.ParameterValueNumeric = GetFunctionValue()
                    mvarParserFunction.FunctionParameters.Add(theParam)
                End If
            Case 11
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                Dim WithMemberStr As String
                If True Then
                    Try
                        Dim mdx As String = ""
                        ' The sort key is the current member's name on the hierarchy from
                        ' mvarHierarchy. The numeric value is fixed at 0 rather than read from
                        ' GetFunctionValue, and no members expression is passed.
                        mdx = mdx & instructionsHierarcy & ".CurrentMember.Name" & vbNewLine
                        theParam.ParameterExpression = mdx
                        theParam.ParameterMembersExpression = ""
                        theParam.ParameterValueNumeric = 0
                        ' Same four-way direction mapping as case 8, chosen from checkAscending
                        ' and checkHierarchy.
                        If Me.checkAscending.CheckState = CheckState.Checked Then
                            If Me.checkHierarchy.CheckState = CheckState.Checked Then
                                theParam.ParameterValueExpression = "ASC"
                            Else
                                theParam.ParameterValueExpression = "BASC"
                            End If
                        Else
                            If Me.checkHierarchy.CheckState = CheckState.Checked Then
                                theParam.ParameterValueExpression = "DESC"
                            Else
                                theParam.ParameterValueExpression = "BDESC"
                            End If
                        End If
                        mvarParserFunction.FunctionParameters.Add(theParam)
                    Catch ex As Exception
                        WithMemberStr = ""
                    End Try
                Else
                    theParam.ParameterExpression = Me.ParameterExpression
                    theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                    theParam.ParameterValueNumeric = GetFunctionValue()
                    mvarParserFunction.FunctionParameters.Add(theParam)
                End If

            Case 12
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                ' Remove's only condition is NOT (index 6, OperatorNot): it builds "NOT ( ... IS ... )"
                ' here. Any other operator takes the pass-through branch.
                theParam.ParameterOperator = CType(Me.cmbCondition.SelectedIndex + 1, Parser.ParserParameterOperator)

                If theParam.ParameterOperator = Parser.ParserParameterOperator.OperatorNot Then
                    Try
                        Dim membersStr As String = ""
                        Dim hierarchyUniquename As String = ""
                        Dim k As Integer = 0
                        Dim uniqueNameStr As String = ""
                        Dim valuesStr As String = ""
                        Dim theMember As Server.Member
                        uniqueNameStr = Me.ParameterMembersExpression
                        ' Builds the same member parsing, condition text and CAPTIONS suffix as
                        ' the NOT branch of case 9.
                        Dim memebers() As String = uniqueNameStr.TrimEnd("|"c).Split("|"c)
                        membersStr = membersStr & vbNewLine & "NOT " & vbNewLine & "( " & vbNewLine
                        For k = 0 To memebers.Length - 1
                            If memebers(k) Is Nothing Or memebers(k) = "" Then
                            Else
                                theMember = mvarCube.MemberFromUniqueName(memebers(k))
                                hierarchyUniquename = theMember.HierarchyUniqueName
                                If k = memebers.Length - 1 Then
                                    membersStr = membersStr & hierarchyUniquename & ".Currentmember IS " & memebers(k) & vbNewLine
                                    valuesStr = valuesStr & theMember.Caption
                                Else
                                    membersStr = membersStr & hierarchyUniquename & ".Currentmember IS " & memebers(k) & " OR " & vbNewLine
                                    valuesStr = valuesStr & theMember.Caption & "|"
                                End If
                            End If
                        Next
                        membersStr = membersStr & ")" & vbNewLine

                        theParam.ParameterExpression = Me.ParameterExpression & "CAPTIONS" & valuesStr
                        theParam.ParameterMembersExpression = membersStr
                        theParam.ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(theParam)
                    Catch ex As Exception
                        ' After the message no parameter exists for this case, so the function is
                        ' left with an empty list.
                        MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Dim membersStr As String = ""
                    End Try
                Else
                    ' Any operator other than NOT passes the dialog's values through unchanged.
                    theParam.ParameterExpression = Me.ParameterExpression
                    theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                    theParam.ParameterValueNumeric = GetFunctionValue()
                    mvarParserFunction.FunctionParameters.Add(theParam)
                End If

            ' Cases 13–16 use the common single-parameter form, like 0–5.
            Case 15
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)

            Case 14
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)
            Case 13
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)
            Case 16
                Dim theParam As Parser.ParserFunctionParameter = New Parser.ParserFunctionParameter
                theParam.ParameterExpression = Me.ParameterExpression
                theParam.ParameterMembersExpression = Me.ParameterMembersExpression
                theParam.ParameterValueNumeric = GetFunctionValue()
                mvarParserFunction.FunctionParameters.Add(theParam)

        End Select

        ' These are copied after the Select for every index, even when a branch added no parameter
        ' or the index matched no case.
        mvarParserFunction.WithMemberExpression = Me.WithMemberExpression
        mvarParserFunction.FunctionHelperExpression = Me.FunctionHelperString

    End Sub

#End Region


#Region "New properties used for defining some function mostly SetFunctions"
    'To support extra parameters needed and String building in the Function Page


    Public Property FunctionHelperString() As String
        Get
            ' UpdateSetFunction reads this backing field into the parser function's
            ' FunctionHelperExpression.
            Return mvarFunctionHelperString
        End Get
        Set(ByVal Value As String)
            ' Setting this after UpdateSetFunction has run does not change the current function
            ' until the next call rebuilds it.
            mvarFunctionHelperString = Value
        End Set
    End Property


#End Region


End Class
End Namespace
