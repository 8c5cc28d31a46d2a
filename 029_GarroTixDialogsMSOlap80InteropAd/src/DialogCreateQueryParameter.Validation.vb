' Checks the parameter settings chosen in the dialog's combo boxes and text boxes, and exposes the
' resulting query parameter objects. CheckValues first branches on the item type index, then on
' the parameter datatype index, and tests the default value held in selectedMdxFragmend (and, for
' member property items, the two name text boxes) against the rule for that combination. The first
' failing rule builds a localized message and sets a flag; at the end one message box shows that
' message and the method returns False, otherwise True. The two read-only properties create a
' QueryParameter bound to mvarParent and pass it through CreateParameter, one reusing a cached
' field and the other building a fresh object on every read.
Partial Public Class DialogCreateQueryParameter
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region " Validation of values "
    ''' <summary>
    ''' Returns True when the current selections pass every rule for the chosen item type, or shows
    ''' the error in a message box and returns False. Besides reading controls, it can write
    ''' placeholder text back into the member property name boxes, so calling it may change what the
    ''' user sees.
    ''' </summary>
    Private Function CheckValues() As Boolean
        ' Set by every failing branch; the check at the end of the method reads it to decide
        ' between the message box with False and a plain True.
        Dim bPreventWinClose As Boolean
        ' Each failing branch starts its message by assigning the generic invalid header rather
        ' than appending, so the text shown is the one built by the branch that set the flag.
        Dim strError As String = String.Empty
        Dim blnValid As Boolean
        Dim dtmTest As Date

        ' Top-level dispatch on the item type list index; each case label names the kind of item,
        ' and the datatype list index decides the further checks.
        Select Case Me.cmbItemType.SelectedIndex

            Case 0  '  Dimension
                ' For item type 0 the datatype index selects how the default value text is parsed:
                ' string, number, date, time, boolean, logical operator or GUID.
                Select Case Me.cmbParameterDatatype.SelectedIndex
                    Case 0  ' String
                        ' Check to see if it's a member concatenation key
                        If Me.cmbSubstitutionMode.SelectedIndex = 3 Then

                            ' Each substitution key index is paired with the item type index it
                            ' requires: 0 needs 4, 2 needs 5, 4 needs 6, 6 needs 7 or 8, 8 needs 9
                            ' and 10 needs 10. Index 12 and any index not listed add no error.
                            Select Case Me.cmbMdxSubstitutionKey.SelectedIndex
                                Case 0  ' Dim
                                    If Me.cmbItemType.SelectedIndex <> 4 Then
                                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_DIM_TYPE & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                                        bPreventWinClose = True
                                    Else
                                    End If
                                Case 2  ' hie
                                    If Me.cmbItemType.SelectedIndex <> 5 Then
                                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_HIE_TYPE & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                                        bPreventWinClose = True
                                    Else
                                    End If
                                Case 4  ' lvl
                                    If Me.cmbItemType.SelectedIndex <> 6 Then
                                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_LEVEL_TYPE & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                                        bPreventWinClose = True
                                    Else
                                    End If
                                Case 6  ' mem
                                    ' The member key is the only one that accepts two item type
                                    ' indexes, 7 or 8; the error is raised only when the index
                                    ' equals neither.
                                    If Me.cmbItemType.SelectedIndex <> 7 And Me.cmbItemType.SelectedIndex <> 8 Then
                                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_MEM_TYPE & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                                        bPreventWinClose = True
                                    Else
                                    End If
                                Case 8  ' mea
                                    If Me.cmbItemType.SelectedIndex <> 9 Then
                                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_MEASURE_TYPE & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                                        bPreventWinClose = True
                                    Else
                                    End If
                                Case 10  ' Mprop
                                    If Me.cmbItemType.SelectedIndex <> 10 Then
                                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_MP_TYPE & ControlChars.CrLf
                                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                                        bPreventWinClose = True
                                    Else
                                    End If
                                Case 12
                                    ' No value checking needed.
                            End Select

                            ' On a key mismatch this leaves the datatype Select, skipping the
                            ' remaining datatype cases and keeping the message just built.
                            If bPreventWinClose Then
                                Exit Select
                            End If


                            End If

                    ' Datatype indexes 1 and 2 share the same numeric test on the trimmed value,
                    ' so " 12.5 " passes while "12a" fails; IsNumeric follows the current culture
                    ' for separators.
                    Case 1, 2  ' Number
                        If Not IsNumeric(Trim(Me.selectedMdxFragmend)) Then
                            strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                            strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_NUM_TYPE & ControlChars.CrLf
                            strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                            bPreventWinClose = True
                        End If
                    Case 3  ' Date
                        ' IsDate decides validity on the trimmed value; the middle line of this
                        ' message is a fixed English string rather than a localized resource.
                        If Not IsDate(Trim(Me.selectedMdxFragmend)) Then
                            strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                            strError = strError & "The selected default value is not a date expression." & ControlChars.CrLf
                            strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                            bPreventWinClose = True
                        End If
                    Case 4  ' Time
                        Try
                            ' TimeValue throws when the trimmed text cannot be read as a time, and
                            ' the Catch turns that into the error; dtmTest only holds the parsed
                            ' result as a probe.
                            dtmTest = TimeValue(Trim(Me.selectedMdxFragmend))
                        Catch ex As Exception
                            strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                            strError = strError & "The selected default value is not a time expression." & ControlChars.CrLf
                            strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                            bPreventWinClose = True
                        End Try

                    Case 5  ' Bool
                        ' Accepts the four words TRUE, FALSE, YES and NO, case-insensitively after
                        ' trimming; " yes " becomes "YES" and passes, while "1" or "Y" fail.
                        blnValid = (UCase(Trim(Me.selectedMdxFragmend)) = "TRUE" Or UCase(Trim(Me.selectedMdxFragmend)) = "FALSE" _
                                    Or UCase(Trim(Me.selectedMdxFragmend)) = "YES" Or UCase(Trim(Me.selectedMdxFragmend)) = "NO")
                        If Not blnValid Then
                            strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                            strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_BOOL_TYPE & ControlChars.CrLf
                            strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                            bPreventWinClose = True
                        End If

                    Case 6  ' Logical
                        ' Symbolic operators are matched exactly after trimming, and the word
                        ' operators are uppercased first, so "and not" passes; "AND  NOT" with two
                        ' inner spaces fails because Trim removes only outer spaces.
                        blnValid = (Trim(Me.selectedMdxFragmend) = "<") Or (Trim(Me.selectedMdxFragmend) = "<=") Or (Trim(Me.selectedMdxFragmend) = "=") _
                                    Or (Trim(Me.selectedMdxFragmend) = ">=") Or (Trim(Me.selectedMdxFragmend) = ">") Or (Trim(Me.selectedMdxFragmend) = "<>") _
                                    Or (UCase(Trim(Me.selectedMdxFragmend)) = "AND") Or (UCase(Trim(Me.selectedMdxFragmend)) = "OR") Or (UCase(Trim(Me.selectedMdxFragmend)) = "NOT") _
                                    Or (UCase(Trim(Me.selectedMdxFragmend)) = "AND NOT") Or (UCase(Trim(Me.selectedMdxFragmend)) = "OR NOT")
                        If Not blnValid Then
                            strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                            strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_LOG_TYPE & ControlChars.CrLf
                            strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                            bPreventWinClose = True
                        End If

                    Case 7  ' GUID
                        Try
                            ' Replace turns each # into the class [0-9A-F], giving a Like pattern
                            ' of 8-4-4-4-12 hex characters with literal braces. Uppercasing first
                            ' lets lowercase hex pass, so "{0123abcd-0000-0000-0000-000000000000}"
                            ' is valid, while the same text without braces fails.
                            blnValid = UCase(Trim(Me.selectedMdxFragmend)) Like Replace("{########-####-####-####-############}", "#", "[0-9A-F]")
                        Catch ex As Exception
                            blnValid = False
                        End Try
                        If Not blnValid Then
                            strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                            strError = strError & "The selected default value is not a GUID expression." & ControlChars.CrLf
                            strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                            bPreventWinClose = True
                        Else
                        End If
                End Select
                ' After a datatype failure this leaves the item type Select and goes straight to
                ' the final flag check.
                If bPreventWinClose Then Exit Select

            ' Item types 1 through 9 are checked only for the string datatype (index 0); the
            ' default value text itself is not inspected for them.
            Case 1, 2, 3  ' Level, Member, Measure
                If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                End If

            Case 4  ' Property
                If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                End If

            Case 5  ' Set
                If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                End If

            Case 6  ' NamedSetExpr
                If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                End If

            Case 7  ' Function
                If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                End If

            Case 8  ' Solve Order
                If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                End If
            Case 9  ' Member Name Function
                If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                End If

            Case 10   ' Member Property
                    ' A blank level name, or one still holding the missing-level placeholder,
                    ' fails. Writing the placeholder back into the box marks the field the user
                    ' must fill, and the next check sees it as still missing until it is replaced.
                    If Trim(Me.txtMemberPropertyLevelName.Text) = "" Or Trim(Me.txtMemberPropertyLevelName.Text) = MEMBER_PROPERTY_MISSING_LEVEL_NAME Then
                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP1 & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP11 & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                        bPreventWinClose = True
                        txtMemberPropertyLevelName.Text = MEMBER_PROPERTY_MISSING_LEVEL_NAME

                    ElseIf CountTokens(Trim(Me.txtMemberPropertyLevelName.Text), TOKEN_MEMBER_SEPARATOR) = 0 Then
                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP1 & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP11 & ControlChars.CrLf
                        strError = strError & " " & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP2 & ControlChars.CrLf
                        strError = strError & " " & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP21 & ControlChars.CrLf
                        strError = strError & " " & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP211
                        strError = strError & " " & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_FORMAT
                        bPreventWinClose = True
                        txtMemberPropertyLevelName.Text = MEMBER_PROPERTY_MISSING_LEVEL_NAME
                    Else
                    End If

            Case 11   ' Member property value
                    ' Member property values run three checks in order, and each failing one
                    ' leaves the Select, so only the first broken rule is reported: string
                    ' datatype, quoted value, then the two names.
                    If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                        bPreventWinClose = True
                        Exit Select
                    End If
                    ' The quote test uses the untrimmed value, so "\"Red\"" passes but " \"Red\""
                    ' fails because of the leading space; an empty value fails because Left and
                    ' Right then return an empty string.
                    If Not (Microsoft.VisualBasic.Strings.Left(selectedMdxFragmend, 1) = """" AndAlso Microsoft.VisualBasic.Strings.Right(selectedMdxFragmend, 1) = """") Then
                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                        strError = strError & "The selected default value for the member property value '" & selectedMdxFragmend & "' must be enclosed in double quotes." & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                        bPreventWinClose = True
                        Exit Select
                    End If
                    ' The level name is checked before the property name, and each failure resets
                    ' only its own text box to its placeholder, so at most one box changes per
                    ' call.
                    If Trim(Me.txtMemberPropertyLevelName.Text) = "" Or Trim(txtMemberPropertyLevelName.Text) = MEMBER_PROPERTY_MISSING_LEVEL_NAME Then
                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP1 & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP11 & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_FORMAT & ControlChars.CrLf
                        bPreventWinClose = True
                        txtMemberPropertyLevelName.Text = MEMBER_PROPERTY_MISSING_LEVEL_NAME
                    ElseIf Trim(Me.txtMemberPropertyName.Text) = "" Or Trim(txtMemberPropertyName.Text) = MEMBER_PROPERTY_MISSING_UNIQUE_NAME Then
                        strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP1 & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_MP11 & ControlChars.CrLf
                        strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_FORMAT & ControlChars.CrLf
                        bPreventWinClose = True
                        txtMemberPropertyName.Text = MEMBER_PROPERTY_MISSING_UNIQUE_NAME
                    End If

            Case 12  ' Server
                ' Server items need only the string datatype; the Exit Select leaves the case at
                ' once on failure.
                If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                    Exit Select
                End If

            Case 13
                ' Item type 13 must first have the string datatype before its value is matched
                ' against the function name list below.
                If Me.cmbParameterDatatype.SelectedIndex <> 0 Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID_STR_TYPE & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                    Exit Select
                End If

                ' 52 function names at indexes 0 to 51. The whole trimmed value must equal one
                ' name, ignoring case, so "topcount" matches TopCount while "TopCount(x, 5)"
                ' matches nothing.
                Dim functionsArray(51) As String
                functionsArray(0) = "Tail"
                functionsArray(1) = "IsAncestor"
                functionsArray(2) = "IsSibling"
                functionsArray(3) = "Cousin"
                functionsArray(4) = "Siblings"
                functionsArray(5) = "FirstChild"
                functionsArray(6) = "FirstSibling"
                functionsArray(7) = "LastChild"
                functionsArray(8) = "LastSibling"
                functionsArray(9) = "NextMember"
                functionsArray(10) = "PrevMember"
                functionsArray(11) = "Parent"
                functionsArray(12) = "ClosingPeriod"
                functionsArray(13) = "OpeningPeriod"
                functionsArray(14) = "Lead"
                functionsArray(15) = "Lag"
                functionsArray(16) = "Aggregate"
                functionsArray(17) = "Avg"
                functionsArray(18) = "Max"
                functionsArray(19) = "Median"
                functionsArray(20) = "Min"
                functionsArray(21) = "StdDev"
                functionsArray(22) = "StdDevP"
                functionsArray(23) = "StDev"
                functionsArray(24) = "StDevP"
                functionsArray(25) = "Sum"
                functionsArray(26) = "Var"
                functionsArray(27) = "Variance"
                functionsArray(28) = "VarianceP"
                functionsArray(29) = "VarP"
                functionsArray(30) = "Correlation"
                functionsArray(31) = "Covariance"
                functionsArray(32) = "CovarianceN"
                functionsArray(33) = "LinRegIntercept"
                functionsArray(34) = "LinRegR2"
                functionsArray(35) = "LinRegSlope"
                functionsArray(36) = "LinRegVariance"
                functionsArray(37) = "BottomCount"
                functionsArray(38) = "BottomPercent"
                functionsArray(39) = "BottomSum"
                functionsArray(40) = "TopCount"
                functionsArray(41) = "TopPercent"
                functionsArray(42) = "TopSum"
                functionsArray(43) = "AddCalculatedMembers"
                functionsArray(44) = "Distinct"
                functionsArray(45) = "Hierarchize"
                functionsArray(46) = "StripCalculatedMembers"
                functionsArray(47) = "Ytd"
                functionsArray(48) = "Mtd"
                functionsArray(49) = "Qtd"
                functionsArray(50) = "Wtd"
                functionsArray(51) = "Head"
                Dim FunctionFound As Boolean = False

                Dim i As Integer
                ' Scans the list from its lower to its upper bound and stops at the first name
                ' that matches.
                For i = functionsArray.GetLowerBound(0) To functionsArray.GetUpperBound(0)
                    If UCase(Trim(selectedMdxFragmend)) = UCase(functionsArray(i)) Then
                        FunctionFound = True
                        Exit For
                    End If
                Next

                If Not FunctionFound Then
                    strError = My.Resources.CubePlayerLocalization.Z00001_ERROR_INVALID & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_FUNCTION & ControlChars.CrLf
                    strError = strError & My.Resources.CubePlayerLocalization.Z00001_ERROR_PLEASE_REVIEW & ControlChars.CrLf
                    bPreventWinClose = True
                Else
                End If

        End Select

        ' A single message box with the general error title shows the built text, and False is
        ' returned; when no rule failed the method returns True with no message.
        If bPreventWinClose Then
            MsgBox(strError, MsgBoxStyle.OkOnly, My.Resources.CubePlayerLocalization.Z00001_ERROR_GENERAL)
            Return False
        End If

        Return True

    End Function


#End Region

#Region " Public Property Get support "
    ''' <summary>
    ''' Creates the cached parameter on the first read, bound to mvarParent, and keeps it in
    ''' mvarQueryParameter for later reads.
    ''' </summary>
    Public ReadOnly Property QueryParameter() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter
        Get
            If mvarQueryParameter Is Nothing Then
                mvarQueryParameter = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter(mvarParent)
            End If
            ' Every read passes the cached object through CreateParameter and stores the returned
            ' object back in the field, so each read fills it again from the dialog's current
            ' state.
            Me.mvarQueryParameter = Me.CreateParameter(mvarQueryParameter)
            Return mvarQueryParameter
        End Get
    End Property

    ''' <summary>
    ''' Unlike QueryParameter, each read starts from a new QueryParameter bound to mvarParent and
    ''' never touches mvarQueryParameter, so every read goes through CreateParameter on a new
    ''' object.
    ''' </summary>
    Public ReadOnly Property QueryEditParameter() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter
        Get
            Dim QueryParm As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter = Nothing
            If QueryParm Is Nothing Then
                QueryParm = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter(mvarParent)
            End If
            ' Assigning to the property name sets the value returned by this Get.
            QueryEditParameter = Me.CreateParameter(QueryParm)
        End Get
    End Property

#End Region

End Class
