' Rebuilds the parameter list of the parser function held in mvarParserFunction from the current
' state of this dialog, choosing the shape of the parameters by the index selected in
' ComboBoxFunction. Each call first marks the function as not local and empties its parameter
' list, then adds one parameter (two for index 8) filled from form properties such as
' ParameterExpression, ParameterMembersExpression and GetFunctionValue, and from the
' checkAscending, checkHierarchy and cmbCondition controls. Several branches pass the new
' parameter and the caller's string through SetFunctionParamsFrom_External and add whatever object
' that call returns. For the NOT IN condition the selected member unique names are resolved
' through mvarCube and turned into a boolean text plus a list of captions. After the list is built
' the function's WithMemberExpression is copied from the form, and when no function is selected
' nothing is changed at all.
Imports GarroTix.Connectors.MSOlap80

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class FormOlapFunctionSelector
        Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab


#Region "Declarations"

#End Region

#Region "UpdateSetFunction as String"

        ''' <summary>
        ''' The caller's parameter string is not read here directly; it is only handed on unchanged
        ''' to SetFunctionParamsFrom_External in the branches that call it (indexes 0 to 4, 8 and
        ''' 9).
        ''' </summary>
        Private Sub UpdateSetFunction_External(ByVal Fname As String, _
                                               ByVal parameter As String)

            ' Starts empty and is filled only from mvarHierarchy; only the index 11 branch reads
            ' it, so for every other index this value has no effect.
            Dim dimension As String = ""
            ' With no selection (SelectedIndex is -1) the whole body is skipped, so the existing
            ' parameters, the local flag and WithMemberExpression all stay as they were.
            If ComboBoxFunction.SelectedIndex >= 0 Then

                'Set имя иерархии для последней функции в With-секции
                If Not String.IsNullOrEmpty(mvarHierarchy) Then
                    ' For example, mvarHierarchy "[Time]" makes the index 11 branch build
                    ' "[Time].CurrentMember.Name"; when mvarHierarchy is empty the text starts
                    ' with ".CurrentMember.Name".
                    dimension = mvarHierarchy
                End If

                'Новое определение функции пересоздается с нуля, все парметры вновь создаются
                mvarParserFunction.FunctionIsLocal = False

                ' Clear runs only when the list exists and holds items, so each call starts from
                ' an empty list and parameters from a previous call are never kept alongside the
                ' new ones.
                If Not mvarParserFunction.FunctionParameters Is Nothing AndAlso mvarParserFunction.FunctionParameters.Count > 0 Then mvarParserFunction.FunctionParameters.Clear()

                ' Select Case matches by value, so the source order of the branches (10 before 8,
                ' 15 down to 13) does not matter; an index with no branch here, such as 18, adds
                ' no parameter and leaves the list empty.
                Select Case ComboBoxFunction.SelectedIndex

                    ' Indexes 0 to 4 build the same parameter: both expression texts and the
                    ' numeric value come from the form, and then SetFunctionParamsFrom_External
                    ' gets the last word.
                    Case 0 ' OnColumns As Integer
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        ' The numeric value is set before the external call, so
                        ' SetFunctionParamsFrom_External sees a fully filled parameter and may
                        ' overwrite any of these fields.
                        par.ParameterValueNumeric = Me.GetFunctionValue
                        ' The returned object replaces par, so what ends up in the list is
                        ' whatever SetFunctionParamsFrom_External returns, not necessarily the
                        ' instance created above.
                        par = Me.SetFunctionParamsFrom_External(par, parameter)

                        mvarParserFunction.FunctionParameters.Add(par)

                    ' Same steps as index 0; only the selected index differs, so any change to the
                    ' parameter layout has to be made in each of these branches.
                    Case 1 'OnRows As Integer
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        par = Me.SetFunctionParamsFrom_External(par, parameter)

                        mvarParserFunction.FunctionParameters.Add(par)

                    ' Identical to indexes 0 and 1; the parameter gets both expressions, the
                    ' numeric value and then the external settings.
                    Case 2 'OnPages As Integer
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        par = Me.SetFunctionParamsFrom_External(par, parameter)

                        mvarParserFunction.FunctionParameters.Add(par)

                    ' Identical to the branches above, including the reassignment from
                    ' SetFunctionParamsFrom_External before the Add.
                    Case 3 'OnSections As Integer
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        par = Me.SetFunctionParamsFrom_External(par, parameter)

                        mvarParserFunction.FunctionParameters.Add(par)

                    ' Last of the five branches that share this layout.
                    Case 4 'OnChapters As Integer
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        par = Me.SetFunctionParamsFrom_External(par, parameter)

                        mvarParserFunction.FunctionParameters.Add(par)

                    ' Unlike indexes 0 to 4, this branch does not call
                    ' SetFunctionParamsFrom_External, so the parameter holds only the form's two
                    ' expressions and the numeric value.
                    Case 5 'OnAxis As Integer
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        mvarParserFunction.FunctionParameters.Add(par)

                    ' Indexes 6 and 7 set only the numeric value; the expression fields keep
                    ' whatever a new ParserFunctionParameter starts with.
                    Case 6 'OnAxis(index) As Integer
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        mvarParserFunction.FunctionParameters.Add(par)

                    Case 7 ' OnAxis() As Integer
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        mvarParserFunction.FunctionParameters.Add(par)

                    ' Only the numeric value and a sort direction are set; the direction comes
                    ' from checkAscending alone, so this branch yields only "ASC" or "DESC".
                    Case 10
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        mvarParserFunction.FunctionParameters.Add(par)
                        ' The direction is assigned after the Add, on the same par variable that
                        ' was just added to the list.
                        If Me.checkAscending.CheckState = CheckState.Checked Then
                            par.ParameterValueExpression = "ASC"
                        Else
                            par.ParameterValueExpression = "DESC"
                        End If

                    ' Index 8 adds two parameters in order: first the member part with operator 3
                    ' and an empty value, then a second parameter that carries only the sort
                    ' direction.
                    Case 8
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter

                        ' Both parameters use connector 0, so the second is joined to the first in
                        ' the same way.
                        par.ParameterExpressionConnector = 0 '", "
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression
                        par.ParameterOperator = 3 ' Operator: условие ' = Members ('

                        par.ParameterValueExpression = ""
                        ' The member parameter is passed through the external settings before it
                        ' is added, and the returned object is what goes into the list.
                        par = Me.SetFunctionParamsFrom_External(par, parameter)

                        mvarParserFunction.FunctionParameters.Add(par)
                        ' A new object is created for the second parameter so that the settings
                        ' below do not go onto the first parameter, which is already in the list.
                        par = New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpressionConnector = 0 '", "
                        par.ParameterValueExpression = ""
                        par.ParameterOperator = 0

                        ' Two check boxes choose one of four codes: for example, ascending checked
                        ' with hierarchy unchecked gives "BASC", and both unchecked give "BDESC";
                        ' hierarchy checked gives plain "ASC" or "DESC".
                        If Me.checkAscending.CheckState = CheckState.Checked Then
                            If checkHierarchy.CheckState = CheckState.Checked Then
                                par.ParameterValueExpression = "ASC" 'функция ORDER()
                            Else
                                par.ParameterValueExpression = "BASC" 'функция BROTHERORDER()
                            End If
                        Else
                            If checkHierarchy.CheckState = CheckState.Checked Then
                                par.ParameterValueExpression = "DESC" 'функция ORDER()
                            Else
                                par.ParameterValueExpression = "BDESC" 'функция BROTHERORDER()
                            End If
                        End If

                        ' The second parameter also goes through SetFunctionParamsFrom_External
                        ' with the same caller string, and the returned object is added.
                        par = Me.SetFunctionParamsFrom_External(par, parameter)

                        mvarParserFunction.FunctionParameters.Add(par)

                    ' Index 9 takes its operator from Param1 rather than from cmbCondition.
                    Case 9
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        ' The comparison is an exact match on " >= " with its spaces; any other
                        ' text, including ">=" without spaces or an empty value, gives operator 2.
                        If Param1 = " >= " Then
                            par.ParameterOperator = 4 ' "Операция (>=) ">=" в With-секции"
                        Else
                            par.ParameterOperator = 2 ' "Операция (<=) "<=" в With-секции"

                        End If
                        If par.ParameterOperator = 7 Then ' "NOT IN"
                            Try
                                Dim strTemp_Array As String = ""
                                Dim strTemp As String = ""
                                Dim i As Integer = 0
                                Dim ParameterMembers_array_string As String = ""
                                Dim ParameterMembers_string As String = ""
                                ParameterMembers_array_string = Me.ParameterMembersExpression
                                Dim ParameterMembers_Array() As String = ParameterMembers_array_string.Split("|")

                                strTemp_Array = strTemp_Array & vbNewLine & "NOT " & vbNewLine & "( " & vbNewLine

                                For i = 0 To ParameterMembers_Array.Length - 1
                                    If Not (ParameterMembers_Array(i) Is Nothing Or ParameterMembers_Array(i) = "") Then
                                        Dim member As AdomdInterop.Server.Member = mvarCube.MemberFromUniqueName(ParameterMembers_Array(i))

                                        strTemp = member.HierarchyUniqueName

                                        If i = ParameterMembers_Array.Length - 1 Then
                                            strTemp_Array = strTemp_Array & strTemp & ".Currentmember IS " & ParameterMembers_Array(i) & vbNewLine
                                            ParameterMembers_string = ParameterMembers_string & member.Caption
                                        Else
                                            strTemp_Array = strTemp_Array & strTemp & ".Currentmember IS " & ParameterMembers_Array(i) & " OR " & vbNewLine
                                            ParameterMembers_string = ParameterMembers_string & member.Caption & "|"
                                        End If
                                    End If
                                Next
                                strTemp_Array = strTemp_Array & ")" & vbNewLine

                                par.ParameterExpression = Me.ParameterExpression & "CAPTIONS" & ParameterMembers_string
                                par.ParameterMembersExpression = strTemp_Array

                                par.ParameterValueNumeric = Me.GetFunctionValue

                                mvarParserFunction.FunctionParameters.Add(par)
                            Catch ex As Exception
                            End Try
                        ElseIf par.ParameterOperator = 8 Then    ' "IsEmpty"
                            Try
                                Dim strTemp_Array As String = ""
                                Dim strTemp As String = ""
                                Dim i As Integer = 0
                                Dim ParameterMembers_array_string As String = ""
                                Dim ParameterMembers_string As String = ""
                                ParameterMembers_array_string = Me.ParameterMembersExpression
                                Dim ParameterMembers_Array() As String = ParameterMembers_array_string.Split("|")

                                Dim memberHeader As AdomdInterop.Server.Member = mvarCube.MemberFromUniqueName(Me.ParameterExpression)

                                strTemp_Array = strTemp_Array & vbNewLine & "NOT IsEmpty(( " & Me.ParameterExpression
                                ParameterMembers_string = ParameterMembers_string & memberHeader.Caption & "|"

                                For i = 0 To ParameterMembers_Array.Length - 1
                                    If Not (ParameterMembers_Array(i) Is Nothing Or ParameterMembers_Array(i) = "") Then
                                        Dim member As AdomdInterop.Server.Member = mvarCube.MemberFromUniqueName(ParameterMembers_Array(i))

                                        strTemp = member.HierarchyUniqueName


                                        If i = ParameterMembers_Array.Length - 1 Then
                                            strTemp_Array = strTemp_Array & ", " & ParameterMembers_Array(i)
                                            ParameterMembers_string = ParameterMembers_string & member.Caption
                                        Else
                                            strTemp_Array = strTemp_Array & ", " & ParameterMembers_Array(i)
                                            ParameterMembers_string = ParameterMembers_string & member.Caption & "|"
                                        End If
                                    End If
                                Next
                                strTemp_Array = strTemp_Array & "))" & vbNewLine

                                par.ParameterExpression = Me.ParameterExpression & "CAPTIONS" & ParameterMembers_string
                                par.ParameterMembersExpression = strTemp_Array

                                par.ParameterValueNumeric = Me.GetFunctionValue

                                mvarParserFunction.FunctionParameters.Add(par)
                            Catch ex As Exception
                            End Try
                        ElseIf par.ParameterOperator = 9 Then    ' "IsNul operator"
                            Try
                                Dim strTemp_Array As String = ""
                                Dim strTemp As String = ""
                                Dim i As Integer = 0
                                Dim ParameterMembers_array_string As String = ""
                                Dim ParameterMembers_string As String = ""
                                ParameterMembers_array_string = Me.ParameterMembersExpression
                                Dim ParameterMembers_Array() As String = ParameterMembers_array_string.Split("|")

                                Dim memberHeader As AdomdInterop.Server.Member = mvarCube.MemberFromUniqueName(Me.ParameterExpression)

                                strTemp_Array = strTemp_Array & vbNewLine & "NOT ((" & " " & Me.ParameterExpression
                                ParameterMembers_string = ParameterMembers_string & memberHeader.Caption & "|"

                                For i = 0 To ParameterMembers_Array.Length - 1
                                    If Not (ParameterMembers_Array(i) Is Nothing Or ParameterMembers_Array(i) = "") Then
                                        Dim member As AdomdInterop.Server.Member = mvarCube.MemberFromUniqueName(ParameterMembers_Array(i))

                                        strTemp = member.HierarchyUniqueName


                                        If i = ParameterMembers_Array.Length - 1 Then
                                            strTemp_Array = strTemp_Array & ", " & ParameterMembers_Array(i)
                                            ParameterMembers_string = ParameterMembers_string & member.Caption
                                        Else
                                            strTemp_Array = strTemp_Array & ", " & ParameterMembers_Array(i)
                                            ParameterMembers_string = ParameterMembers_string & member.Caption & "|"
                                        End If
                                    End If
                                Next
                                strTemp_Array = strTemp_Array & ") = null)" & vbNewLine

                                par.ParameterExpression = Me.ParameterExpression & "CAPTIONS" & ParameterMembers_string
                                par.ParameterMembersExpression = strTemp_Array

                                par.ParameterValueNumeric = Me.GetFunctionValue

                                mvarParserFunction.FunctionParameters.Add(par)
                            Catch ex As Exception
                            End Try

                        Else
                            ' Here the parameter holds only the operator chosen above, and
                            ' SetFunctionParamsFrom_External fills in the rest before the returned
                            ' object is added.
                            par = Me.SetFunctionParamsFrom_External(par, parameter)

                            mvarParserFunction.FunctionParameters.Add(par)
                        End If
                    ' Index 11 sorts by member name: the expression is built from the hierarchy
                    ' name and the numeric value is fixed at 0, so GetFunctionValue is not used.
                    Case 11 ' [Members.Name(ASC|DESC|BASC|BDESC)]
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        If True Then
                            Try
                                Dim strTemp_Array As String = ""
                                ' A line break is added after ".CurrentMember.Name", so the stored
                                ' expression ends with a new line.
                                strTemp_Array = strTemp_Array & dimension & ".CurrentMember.Name" & vbNewLine
                                par.ParameterExpression = strTemp_Array
                                par.ParameterMembersExpression = ""
                                ' The members text is set to empty and the value to 0, so only the
                                ' expression and the sort code carry meaning for this parameter.
                                par.ParameterValueNumeric = 0

                                ' The same four-way choice as index 8: for example, ascending
                                ' unchecked with hierarchy checked gives "DESC".
                                If Me.checkAscending.CheckState = CheckState.Checked Then
                                    If checkHierarchy.CheckState = CheckState.Checked Then
                                        par.ParameterValueExpression = "ASC" 'функция ORDER()
                                    Else
                                        par.ParameterValueExpression = "BASC" 'функция BROTHERORDER()
                                    End If
                                Else
                                    If checkHierarchy.CheckState = CheckState.Checked Then
                                        par.ParameterValueExpression = "DESC" 'функция ORDER()
                                    Else
                                        par.ParameterValueExpression = "BDESC" 'функция BROTHERORDER()
                                    End If
                                End If

                                mvarParserFunction.FunctionParameters.Add(par)
                            Catch ex As Exception
                                Dim strTemp As String = ""
                            End Try
                        Else
                            par.ParameterExpression = Me.ParameterExpression
                            par.ParameterMembersExpression = Me.ParameterMembersExpression
                            par.ParameterValueNumeric = Me.GetFunctionValue

                            mvarParserFunction.FunctionParameters.Add(par)
                        End If

                    ' Index 12 builds a condition whose operator is the combo index plus one: for
                    ' example, index 6 gives 7 (NOT IN), and no selection (-1) gives 0.
                    Case 12 ' [COND]("BOOLEAN formula")
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterOperator = cmbCondition.SelectedIndex + 1
                        If par.ParameterOperator = 7 Then ' "NOT IN"
                            ' Add is the last step in this Try. Any exception while resolving
                            ' members or building the text is shown in a message and leaves this
                            ' function with no parameters after the earlier Clear.
                            Try
                                Dim strTemp_Array As String = ""
                                Dim strTemp As String = ""
                                Dim i As Integer = 0
                                Dim ParameterMembers_array_string As String = ""
                                Dim ParameterMembers_string As String = ""
                                ParameterMembers_array_string = Me.ParameterMembersExpression
                                ' Member names are separated by "|". For example,
                                ' "[A].[x]|[A].[y]|" becomes "[A].[x]|[A].[y]" and then two
                                ' entries; empty entries elsewhere in the list are skipped by the
                                ' check below.
                                Dim ParameterMembers_Array() As String = ParameterMembers_array_string.TrimEnd("|"c).Split("|")

                                ' The result has the shape NOT ( h.Currentmember IS m1 OR
                                ' h.Currentmember IS m2 ), with one line for each member, so the
                                ' condition is true when the current member is none of the
                                ' selected ones.
                                strTemp_Array = strTemp_Array & vbNewLine & "NOT " & vbNewLine & "( " & vbNewLine

                                For i = 0 To ParameterMembers_Array.Length - 1
                                    If Not (ParameterMembers_Array(i) Is Nothing Or ParameterMembers_Array(i) = "") Then
                                        ' Each unique name is resolved against the cube so that
                                        ' its hierarchy name and caption can be read; the
                                        ' hierarchy comes from each member, so members from
                                        ' different hierarchies each test their own hierarchy.
                                        Dim member As AdomdInterop.Server.Member = mvarCube.MemberFromUniqueName(ParameterMembers_Array(i))

                                        strTemp = member.HierarchyUniqueName

                                        ' A trailing "|" is trimmed before the split, so the
                                        ' last entry is the last member and no OR comes before ")".
                                        If i = ParameterMembers_Array.Length - 1 Then
                                            strTemp_Array = strTemp_Array & strTemp & ".Currentmember IS " & ParameterMembers_Array(i) & vbNewLine
                                            ' Captions are collected in the same order as the
                                            ' names and separated by "|", for example "x|y" for
                                            ' the two members above.
                                            ParameterMembers_string = ParameterMembers_string & member.Caption
                                        Else
                                            strTemp_Array = strTemp_Array & strTemp & ".Currentmember IS " & ParameterMembers_Array(i) & " OR " & vbNewLine
                                            ParameterMembers_string = ParameterMembers_string & member.Caption & "|"
                                        End If
                                    End If
                                Next
                                ' If every entry was empty, the text is only the NOT wrapper
                                ' around empty brackets and the captions list stays empty.
                                strTemp_Array = strTemp_Array & ")" & vbNewLine

                                ' The expression shown to the user is the form's expression, then
                                ' the literal marker "CAPTIONS", then the joined captions; for
                                ' example, "E" with captions x and y gives "ECAPTIONSx|y".
                                par.ParameterExpression = Me.ParameterExpression & "CAPTIONS" & ParameterMembers_string
                                ' The members field now holds the generated boolean text rather
                                ' than the raw "|"-separated unique names.
                                par.ParameterMembersExpression = strTemp_Array

                                par.ParameterValueNumeric = Me.GetFunctionValue

                                mvarParserFunction.FunctionParameters.Add(par)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End Try
                        Else
                            ' For every operator other than 7, the form's expression and members
                            ' text are copied unchanged and only the numeric value is added.
                            par.ParameterExpression = Me.ParameterExpression
                            par.ParameterMembersExpression = Me.ParameterMembersExpression

                            par.ParameterValueNumeric = Me.GetFunctionValue

                            mvarParserFunction.FunctionParameters.Add(par)
                        End If

                    ' Indexes 13 to 16 build the same single parameter from the two form
                    ' expressions and the numeric value, with no operator and no call to
                    ' SetFunctionParamsFrom_External.
                    Case 15 ' [BOTTOMCOUNT]("BOOLEAN formula")
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        mvarParserFunction.FunctionParameters.Add(par)

                    Case 14 ' [BOTTOM]("BOOLEAN formula")
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        mvarParserFunction.FunctionParameters.Add(par)

                    Case 13 ' [TOP]("BOOLEAN formula")
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        mvarParserFunction.FunctionParameters.Add(par)

                    Case 16 ' [TOPCOUNT]("BOOLEAN formula")
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterExpression = Me.ParameterExpression
                        par.ParameterMembersExpression = Me.ParameterMembersExpression

                        par.ParameterValueNumeric = Me.GetFunctionValue

                        mvarParserFunction.FunctionParameters.Add(par)

                    ' Index 17 builds its parameter exactly as index 12 does, with the operator
                    ' again taken from cmbCondition as its index plus one.
                    Case 17 ' [COND_S]("BOOLEAN formula")
                        Dim par As New AdomdInterop.Parser.ParserFunctionParameter
                        par.ParameterOperator = cmbCondition.SelectedIndex + 1
                        If par.ParameterOperator = 7 Then ' "NOT IN"
                            ' Add comes last, so any exception while building the NOT IN text
                            ' is shown in a message and leaves the parameter list empty.
                            Try
                                Dim strTemp_Array As String = ""
                                Dim strTemp As String = ""
                                Dim i As Integer = 0
                                Dim ParameterMembers_array_string As String = ""
                                Dim ParameterMembers_string As String = ""
                                ParameterMembers_array_string = Me.ParameterMembersExpression
                                ' As in index 12, a trailing "|" is removed before the split, so
                                ' the last entry that is not empty gets no trailing OR.
                                Dim ParameterMembers_Array() As String = ParameterMembers_array_string.TrimEnd("|"c).Split("|")

                                strTemp_Array = strTemp_Array & vbNewLine & "NOT " & vbNewLine & "( " & vbNewLine

                                For i = 0 To ParameterMembers_Array.Length - 1
                                    If Not (ParameterMembers_Array(i) Is Nothing Or ParameterMembers_Array(i) = "") Then
                                        ' Member lookup, hierarchy name and caption are taken per
                                        ' entry, as in the index 12 branch.
                                        Dim member As AdomdInterop.Server.Member = mvarCube.MemberFromUniqueName(ParameterMembers_Array(i))

                                        strTemp = member.HierarchyUniqueName

                                        If i = ParameterMembers_Array.Length - 1 Then
                                            strTemp_Array = strTemp_Array & strTemp & ".Currentmember IS " & ParameterMembers_Array(i) & vbNewLine
                                            ParameterMembers_string = ParameterMembers_string & member.Caption
                                        Else
                                            strTemp_Array = strTemp_Array & strTemp & ".Currentmember IS " & ParameterMembers_Array(i) & " OR " & vbNewLine
                                            ParameterMembers_string = ParameterMembers_string & member.Caption & "|"
                                        End If
                                    End If
                                Next
                                strTemp_Array = strTemp_Array & ")" & vbNewLine

                                ' Same "CAPTIONS" marker layout as index 12, so code that later
                                ' splits this expression can treat both indexes alike.
                                par.ParameterExpression = Me.ParameterExpression & "CAPTIONS" & ParameterMembers_string
                                par.ParameterMembersExpression = strTemp_Array

                                par.ParameterValueNumeric = Me.GetFunctionValue

                                mvarParserFunction.FunctionParameters.Add(par)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End Try
                        Else
                            ' Operators other than NOT IN keep the form's texts as they are, with
                            ' the numeric value from GetFunctionValue.
                            par.ParameterExpression = Me.ParameterExpression
                            par.ParameterMembersExpression = Me.ParameterMembersExpression

                            par.ParameterValueNumeric = Me.GetFunctionValue

                            mvarParserFunction.FunctionParameters.Add(par)
                        End If

                End Select

                'Обновление поля Коллекции Аргументы
                mvarParserFunction.WithMemberExpression = Me.WithMemberExpression
            End If

        End Sub


#End Region

    End Class
End Namespace
