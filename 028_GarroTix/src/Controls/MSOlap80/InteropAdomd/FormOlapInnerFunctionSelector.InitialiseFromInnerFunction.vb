' Loads an existing inner-function definition into the selector dialog so the user can edit it.
' InitialiseControls fills the condition list and the member grid header, derives the plain
' function name from the item name, and selects the matching entry in ComboBoxFunction. It then
' reads the first parameter into the value, ordering, filter and drill controls for that function.
' Last, it looks up the parameter's measure among mvarQueryMeasures and turns the member
' expression into a list of members for PrepareGridMembers. The function name is settled before
' any branch runs, so each step after it depends on the name step.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class FormOlapInnerFunctionSelector
        Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Private Methods"

        ''' <summary>
        ''' MyParserFunction is kept in mvarParserFunction and its FunctionName is rewritten in
        ''' place, so the caller's object ends up holding the normalised name. The method can return
        ''' early at three points: no measures, no first-parameter expression, or an empty member
        ''' list after parsing.
        ''' </summary>
        Private Sub InitialiseControls(ByRef MyParserFunction As CPInnerFunction)
            Dim lv_count As Integer
            Dim value As String = String.Empty
            Dim fixfunname() As String
            Dim tmpPar As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunctionParameter = Nothing
            Dim tmpOrder As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunctionParameter
            Dim sb As GarroTix.Strings.StringCollection
            Dim memberkey As String
            Dim memberorderkey As String
            Dim arrcloses() As String

            ' The order of these items matters: the Filter and Isolate branch below selects them
            ' by index, 0 to 8, so inserting or reordering entries here shifts every operator
            ' mapping.
            Me.cmbCondition.Items.Clear()
            Me.cmbCondition.Items.Add("Less than")
            Me.cmbCondition.Items.Add("Less or Equal to")
            Me.cmbCondition.Items.Add("Equal to")
            Me.cmbCondition.Items.Add("Equal or More than")
            Me.cmbCondition.Items.Add("More than")
            Me.cmbCondition.Items.Add("Different than")
            Me.cmbCondition.Items.Add("NOT")
            Me.cmbCondition.Items.Add("NOT IsEmpty")
            Me.cmbCondition.Items.Add("NOT null")
            Me.cmbCondition.SelectedIndex = 0

            ' Runs before the function combo is indexed below, because the selection there only
            ' happens when ComboBoxFunction already has items.
            Call PrepareFunctions()

            Me.mvarParserFunction = MyParserFunction

            Me.txtName.Text = Me.mvarParserFunction.FunctionItemName

            Dim mytmpmsg As String = Me.txtName.Text
            Try
                ' The plain name is the text before the first " -", with spaces removed. For
                ' example "Top Count - first 10" splits to "Top Count", which becomes "TopCount".
                ' If the split or assignment throws, the exception is swallowed and FunctionName
                ' keeps its previous value.
                fixfunname = Split(Me.mvarParserFunction.FunctionItemName, " -")

                Me.mvarParserFunction.FunctionName = fixfunname(0)
                Me.mvarParserFunction.FunctionName = Replace(Me.mvarParserFunction.FunctionName, " ", "")
            Catch ex As Exception

            End Try



            ' Selection is by position, so this table and the order of ComboBoxFunction's items
            ' have to agree. Note that Isolate sits at 13, ahead of NonEmpty at 14, and DDSet is
            ' at 18, before DDMember at 19. Any name not listed falls back to the first entry.
            If ComboBoxFunction.Items.Count > 0 Then
                Select Case Me.mvarParserFunction.FunctionName
                    Case "TopCount"
                        Me.ComboBoxFunction.SelectedIndex = 0
                    Case "TopPercent"
                        Me.ComboBoxFunction.SelectedIndex = 1
                    Case "TopSum"
                        Me.ComboBoxFunction.SelectedIndex = 2
                    Case "BottomCount"
                        Me.ComboBoxFunction.SelectedIndex = 3
                    Case "BottomPercent"
                        Me.ComboBoxFunction.SelectedIndex = 4
                    Case "BottomSum"
                        Me.ComboBoxFunction.SelectedIndex = 5
                    Case "Head"
                        Me.ComboBoxFunction.SelectedIndex = 6
                    Case "Tail"
                        Me.ComboBoxFunction.SelectedIndex = 7
                    Case "Order"
                        Me.ComboBoxFunction.SelectedIndex = 8
                    Case "Filter"
                        Me.ComboBoxFunction.SelectedIndex = 9
                    Case "Hierarchize"
                        Me.ComboBoxFunction.SelectedIndex = 10
                    Case "OrderByABC"
                        Me.ComboBoxFunction.SelectedIndex = 11
                    Case "Remove"
                        Me.ComboBoxFunction.SelectedIndex = 12
                    Case "NonEmpty"
                        Me.ComboBoxFunction.SelectedIndex = 14
                    Case "VisualTotals"
                        Me.ComboBoxFunction.SelectedIndex = 15
                    Case "ParallelPeriods"
                        Me.ComboBoxFunction.SelectedIndex = 16
                    Case "DDLevel"
                        Me.ComboBoxFunction.SelectedIndex = 17

                    Case "DDMember"
                        Me.ComboBoxFunction.SelectedIndex = 19

                    Case "DDSet"
                        Me.ComboBoxFunction.SelectedIndex = 18

                    Case "DUMember"
                        Me.ComboBoxFunction.SelectedIndex = 20

                    Case "DUSet"
                        Me.ComboBoxFunction.SelectedIndex = 21

                    Case "Isolate"
                        Me.ComboBoxFunction.SelectedIndex = 13
                    Case Else
                        Me.ComboBoxFunction.SelectedIndex = 0
                End Select
            End If


            ' Init member first grid;
            Try
                ' Rebuilds GridMembers as an empty two-column list. Column 0 is a fixed numbering
                ' column and column 1 holds member names, under one fixed header row. Any
                ' exception from styling or sizing is swallowed so the rest of the dialog still
                ' loads.
                With Me.GridMembers
                    Dim fixedstyle As CellStyle
                    Dim fixedcolstyle As CellStyle
                    Dim middlestyle As CellStyle

                    ' Clearing the style collection first lets the three named styles be added
                    ' again on each call without clashing with ones left from a previous load.
                    .Styles.Clear()
                    fixedstyle = .Styles.Add("FixedRow")
                    fixedstyle.Font = New Font(.Font, FontStyle.Regular)
                    fixedstyle.BackColor = Color.DarkBlue
                    fixedstyle.ForeColor = Color.White
                    fixedstyle.TextAlign = TextAlignEnum.CenterCenter

                    fixedcolstyle = .Styles.Add("FixedCol")
                    fixedcolstyle.Font = New Font(.Font, FontStyle.Regular)
                    fixedcolstyle.BackColor = Color.DarkBlue
                    fixedcolstyle.ForeColor = Color.White
                    fixedcolstyle.TextAlign = TextAlignEnum.LeftCenter

                    middlestyle = .Styles.Add("XAxisCol")
                    middlestyle.Font = New Font(.Font, FontStyle.Regular)
                    middlestyle.BackColor = Color.White
                    middlestyle.ForeColor = Color.Black
                    middlestyle.TextAlign = TextAlignEnum.LeftCenter

                    ' BeginUpdate suspends redrawing until EndUpdate, so the grid is not repainted
                    ' at each count change. Dropping counts and fixed counts to zero before Clear
                    ' discards any rows and columns left from earlier use.
                    .BeginUpdate()
                    .Rows.Count = 0
                    .Rows.Fixed = 0
                    .Cols.Count = 0
                    .Cols.Fixed = 0

                    .Clear()

                    .Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)
                    .Rows.Count = 1
                    .Cols.Count = 2
                    .Rows.Fixed = 1
                    .Cols.Fixed = 1

                    ' Width 30 fits the row numbers and width 280 fits member names. The styles
                    ' are applied after the counts are set, because rows and columns must exist
                    ' before they can be styled.
                    .Cols(0).Width = 30
                    .Cols(1).Width = 280

                    .Rows(0).Style = fixedstyle
                    .Cols(0).Style = fixedcolstyle
                    .Cols(1).Style = middlestyle

                    .Item(0, 0) = "No"
                    .Item(0, 1) = "Members"


                    .EndUpdate()
                End With
            Catch ex As Exception

            End Try

            ' Runs after the function index is chosen and before the first parameter's values are
            ' written into the controls.
            Call SelectedFunction()




            ' Only the first parameter feeds the value, operator and member parsing below. Here
            ' tmpPar stays Nothing when the function has no parameters, and value stays empty when
            ' its expression is Nothing or empty.
            If Me.mvarParserFunction.FunctionParameters.Count > 0 Then
                tmpPar = Me.mvarParserFunction.FunctionParameters(0)
            End If

            If Not tmpPar Is Nothing Then
                If Not tmpPar.ParameterExpression Is Nothing Then
                    If Not tmpPar.ParameterExpression.Equals(String.Empty) Then
                        value = tmpPar.ParameterExpression

                    End If
                End If
            End If

            ' Set only for the NOT, NOT IsEmpty and NOT null operators. It makes the member
            ' parsing further down strip the wrapping condition text before reading member names.
            Dim isCloseMember As Boolean = False




            If Me.ComboBoxFunction.Items.Count > 0 Then

                ' Each branch copies the first parameter into the controls that this function
                ' uses. The count, percent, sum, Head, Tail and NonEmpty cases all put the numeric
                ' value into txtValue and do nothing when there is no parameter.
                Select Case Me.mvarParserFunction.FunctionName
                    Case "TopCount"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                        End If

                    Case "TopPercent"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                        End If
                    Case "TopSum"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                        End If
                    Case "BottomCount"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                        End If
                    Case "BottomPercent"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                        End If
                    Case "BottomSum"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                        End If
                    Case "Head"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                        End If
                    Case "Tail"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                        End If
                    Case "NonEmpty"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                        End If

                    Case "Order"
                        Try
                            ' A numeric value of -99 turns on ordering by key. The sort direction
                            ' is read from the second parameter when there are exactly two, and
                            ' from the first otherwise.
                            If tmpPar.ParameterValueNumeric = -99 Then
                                Me.checkOrderByKey.Checked = True
                            End If
                            If Me.mvarParserFunction.FunctionParameters.Count = 2 Then
                                tmpOrder = Me.mvarParserFunction.FunctionParameters(1)
                            Else
                                tmpOrder = Me.mvarParserFunction.FunctionParameters(0)
                            End If
                            If Not tmpOrder Is Nothing Then

                                ' The direction code sets two checkboxes: ASC means ascending with
                                ' hierarchy, BASC ascending without it, DESC descending with it,
                                ' and BDESC descending without it. Any other code leaves both
                                ' unchanged. Any exception in this branch, including one from a
                                ' missing first parameter, is swallowed and leaves the checkboxes
                                ' as they were.
                                Select Case tmpOrder.ParameterValueExpression
                                    Case "ASC"
                                        checkAscending.Checked = True
                                        checkHierarchy.Checked = True

                                    Case "BASC"
                                        checkAscending.Checked = True
                                        checkHierarchy.Checked = False

                                    Case "DESC"
                                        checkAscending.Checked = False
                                        checkHierarchy.Checked = True
                                    Case "BDESC"
                                        checkAscending.Checked = False
                                        checkHierarchy.Checked = False

                                End Select
                            End If
                        Catch ex As Exception

                        End Try


                    Case "Filter", "Isolate"
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric
                            ' Maps the stored operator onto the cmbCondition positions set up at
                            ' the start, for example MoreOrEqual to 3 ("Equal or More than").
                            ' NoOperator leaves the default index 0 selected.
                            If tmpPar.ParameterOperator <> CPInnerFunction.CPInnerFunctionOperator.NoOperator Then
                                Select Case tmpPar.ParameterOperator
                                    Case CPInnerFunction.CPInnerFunctionOperator.Different
                                        Me.cmbCondition.SelectedIndex = 5
                                    Case CPInnerFunction.CPInnerFunctionOperator.Equal
                                        Me.cmbCondition.SelectedIndex = 2
                                    Case CPInnerFunction.CPInnerFunctionOperator.Less
                                        Me.cmbCondition.SelectedIndex = 0
                                    Case CPInnerFunction.CPInnerFunctionOperator.LessOrEqual
                                        Me.cmbCondition.SelectedIndex = 1

                                    Case CPInnerFunction.CPInnerFunctionOperator.More
                                        Me.cmbCondition.SelectedIndex = 4
                                    Case CPInnerFunction.CPInnerFunctionOperator.MoreOrEqual
                                        Me.cmbCondition.SelectedIndex = 3
                                    Case CPInnerFunction.CPInnerFunctionOperator.NOT_
                                        Me.cmbCondition.SelectedIndex = 6

                                        isCloseMember = True

                                    Case CPInnerFunction.CPInnerFunctionOperator.NotIsEmpty
                                        Me.cmbCondition.SelectedIndex = 7

                                        isCloseMember = True

                                    Case CPInnerFunction.CPInnerFunctionOperator.NotNull
                                        Me.cmbCondition.SelectedIndex = 8

                                        isCloseMember = True

                                    Case CPInnerFunction.CPInnerFunctionOperator.NoOperator

                                End Select
                            End If


                            ' Numeric values above 77777770 switch the filter to text-condition
                            ' mode, with the parameter expression as the condition text. Values
                            ' 77777771 to 77777778 each select one comparison radio button with
                            ' case sensitivity off.
                            If tmpPar.ParameterValueNumeric > 77777770 Then
                                Me.CheckBoxTextCondition.Checked = True
                                Me.CheckBoxCaseSensitive.Checked = False


                                Me.TextBoxTextCondition.Text = tmpPar.ParameterExpression

                                Me.txtValue.Value = tmpPar.ParameterValueNumeric
                                If tmpPar.ParameterValueNumeric = 77777771 Then
                                    rbStartsWith.Checked = True

                                ElseIf tmpPar.ParameterValueNumeric = 77777772 Then
                                    rbContains.Checked = True

                                ElseIf tmpPar.ParameterValueNumeric = 77777773 Then
                                    rbEndWith.Checked = True

                                ElseIf tmpPar.ParameterValueNumeric = 77777774 Then
                                    rbEqual.Checked = True

                                ElseIf tmpPar.ParameterValueNumeric = 77777775 Then
                                    rbGreatherThen.Checked = True

                                ElseIf tmpPar.ParameterValueNumeric = 77777776 Then
                                    rbGreaterOrEqual.Checked = True


                                ElseIf tmpPar.ParameterValueNumeric = 77777777 Then
                                    rbSmallerThen.Checked = True

                                ElseIf tmpPar.ParameterValueNumeric = 77777778 Then
                                    rbSmallerOrEqual.Checked = True


                                Else
                                    ' Values outside the 77777771 to 77777778 set are tried
                                    ' against 87777771 to 87777778. These pick the same buttons in
                                    ' the same order, with case sensitivity on; 87777772, for
                                    ' example, selects rbContains. Any other value clears case
                                    ' sensitivity again and selects no button.
                                    Me.CheckBoxCaseSensitive.Checked = True


                                    If tmpPar.ParameterValueNumeric = 87777771 Then
                                        rbStartsWith.Checked = True

                                    ElseIf tmpPar.ParameterValueNumeric = 87777772 Then
                                        rbContains.Checked = True

                                    ElseIf tmpPar.ParameterValueNumeric = 87777773 Then
                                        rbEndWith.Checked = True

                                    ElseIf tmpPar.ParameterValueNumeric = 87777774 Then
                                        rbEqual.Checked = True

                                    ElseIf tmpPar.ParameterValueNumeric = 87777775 Then
                                        rbGreatherThen.Checked = True

                                    ElseIf tmpPar.ParameterValueNumeric = 87777776 Then
                                        rbGreaterOrEqual.Checked = True


                                    ElseIf tmpPar.ParameterValueNumeric = 87777777 Then
                                        rbSmallerThen.Checked = True

                                    ElseIf tmpPar.ParameterValueNumeric = 87777778 Then
                                        rbSmallerOrEqual.Checked = True


                                    Else
                                        Me.CheckBoxCaseSensitive.Checked = False

                                    End If


                                End If
                            End If

                        End If
                    Case "DDLevel"
                        Dim mdis As String
                        mdis = ""
                        If Not tmpPar Is Nothing Then
                            Me.txtValue.Value = tmpPar.ParameterValueNumeric

                            ' The numeric value picks the preserve option. -8888 selects preserve
                            ' all, -888 selects preserve parent, and any other value, including a
                            ' real level count, selects preserve none.
                            If tmpPar.ParameterValueNumeric = -8888 Then
                                rb_preserve_all.Checked = True
                            ElseIf tmpPar.ParameterValueNumeric = -888 Then
                                rb_preserve_parent.Checked = True
                            Else
                                rb_preserve_none.Checked = True
                            End If

                        End If

                    ' Reads the same four direction codes as Order, but always from the first
                    ' parameter.
                    Case "ParallelPeriods"
                        If Not tmpPar Is Nothing Then
                            Select Case tmpPar.ParameterValueExpression
                                Case "ASC"
                                    checkAscending.Checked = True
                                    checkHierarchy.Checked = True

                                Case "BASC"
                                    checkAscending.Checked = True
                                    checkHierarchy.Checked = False

                                Case "DESC"
                                    checkAscending.Checked = False
                                    checkHierarchy.Checked = True
                                Case "BDESC"
                                    checkAscending.Checked = False
                                    checkHierarchy.Checked = False
                            End Select
                        End If


                    ' These functions need nothing loaded from the parameter, so only the earlier
                    ' index selection applies.
                    Case "Hierarchize", "OrderByABC", "Remove", "VisualTotals", "DDMember", "DDSet", "DUMember", "DUSet"

                    ' Reached for names outside both tables. The first function is reselected,
                    ' which matches the fallback of the earlier Select.
                    Case Else
                        Me.ComboBoxFunction.SelectedIndex = 0

                End Select

            End If


            ' Without measures, or without a first-parameter expression, the method stops here.
            ' Neither the measure box nor the member grid is filled.
            If MeasuresByCaption Is Nothing Then
                Exit Sub
            End If
            If MeasuresByCaption.Count <= 0 Then
                Exit Sub
            End If
            If value.Equals(String.Empty) Then
                Exit Sub
            End If


            Dim arrmes() As String
            ' Only the text before "CAPTIONS" names the measure. For example
            ' "[Measures].[Sales]CAPTIONS..." becomes "[Measures].[Sales]", and text without the
            ' marker is used whole.
            Try
                If value.Contains("CAPTIONS") Then
                    arrmes = Split(value, "CAPTIONS")
                    If Not arrmes(0) Is Nothing Then
                        value = arrmes(0)
                    End If
                End If
            Catch ex As Exception

            End Try


            ' Matches the measure by unique name, ignoring case, and stops at the first match. The
            ' textbox shows the caption, Tag keeps the measure object itself, and the value
            ' formats follow that measure. If nothing matches, the box is left as it was.
            For lv_count = 0 To Me.mvarQueryMeasures.Count - 1
                If value.ToUpper.Equals(Me.mvarQueryMeasures(lv_count).UniqueName.ToUpper) Then
                    Me.TextBoxMeasure.Text = Me.mvarQueryMeasures(lv_count).MemberCaption

                    Me.TextBoxMeasure.Tag = Me.mvarQueryMeasures(lv_count)
                    Me.SetTxtValueFormats(Me.mvarQueryMeasures(lv_count))

                    Exit For
                End If
            Next

            ' value is reused from here on to hold the member list, so it is reset before the
            ' member expression is read.
            value = ""
            memberkey = ""
            memberorderkey = ""

            If Not tmpPar Is Nothing Then
                If Not tmpPar.ParameterExpression Is Nothing Then
                    If Not tmpPar.ParameterMembersExpression.Equals(String.Empty) Then
                        ' For these two functions, the member expression holds two parts split by
                        ' "||". For example "K||O" gives the member key "K" and the order key "O",
                        ' and only the key goes on to become the member list.
                        If Me.mvarParserFunction.FunctionName = "ParallelPeriods" Or Me.mvarParserFunction.FunctionName = "DDLevel" Then

                            arrcloses = Split(tmpPar.ParameterMembersExpression, "||")
                            memberkey = arrcloses(0)
                            memberorderkey = arrcloses(1)
                            value = memberkey
                        Else
                            value = tmpPar.ParameterMembersExpression
                        End If
                        If isCloseMember = True Then
                            Dim mytmps As String = ""
                            ' Removing line breaks first, along with a ")" that stands alone on
                            ' its own line, lets the fixed patterns below match text that was
                            ' stored over several lines.
                            mytmps = Replace(value, vbNewLine + ")" + vbNewLine, "")
                            mytmps = Replace(mytmps, vbNewLine, "")

                            ' For NOT IsEmpty, the wrapper and closing brackets are removed and
                            ' the rest is split on ", ". The first part is skipped, and for each
                            ' later part only the text before " OR " is kept. For example "NOT
                            ' IsEmpty((m, A, B))" becomes "m, A, B" and then "A|B".
                            If Not tmpPar Is Nothing AndAlso tmpPar.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.NotIsEmpty Then
                                mytmps = mytmps.Trim
                                mytmps = Replace(mytmps, "NOT IsEmpty((", "")
                                mytmps = Replace(mytmps, "))", "")

                                Dim mytmpparseds() As String = Split(mytmps, ", ")

                                If mytmpparseds.Length > 0 Then
                                    mytmps = ""
                                    For lv_count = 1 To mytmpparseds.Length - 1

                                        Dim mytmpsmall() As String = Split(mytmpparseds(lv_count), " OR ")
                                        mytmps = mytmps + mytmpsmall(0)
                                        If lv_count <> mytmpparseds.Length - 1 Then
                                            mytmps = mytmps + "|"
                                        End If

                                    Next
                                    value = mytmps
                                End If
                            Else

                                ' For NOT and NOT null, the leading "NOT ( " is removed and the
                                ' rest is split on " IS ". For each part after the first, only the
                                ' text before " OR " is kept. For example "NOT ( [M] IS [A] OR [M]
                                ' IS [B]" gives "[M]", "[A] OR [M]" and "[B]", which join to
                                ' "[A]|[B]".
                                mytmps = Replace(mytmps, "NOT ( ", "")

                                Dim mytmpparseds() As String = Split(mytmps, " IS ")

                                If mytmpparseds.Length > 0 Then
                                    mytmps = ""
                                    For lv_count = 1 To mytmpparseds.Length - 1

                                        Dim mytmpsmall() As String = Split(mytmpparseds(lv_count), " OR ")
                                        mytmps = mytmps + mytmpsmall(0)
                                        If lv_count <> mytmpparseds.Length - 1 Then
                                            mytmps = mytmps + "|"
                                        End If

                                    Next
                                    value = mytmps
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' An empty member list ends the load, so the grid keeps only its header row.
            If value.Equals(String.Empty) Then
                Exit Sub
            End If

            sb = New StringCollection

            ' A "|"-separated list is split into separate members and empty pieces are dropped, so
            ' "A|B||C" yields A, B and C. Text without a "|" becomes a single member.
            If value.Contains("|") Then
                Try
                    Dim words As String() = value.Split(New Char() {"|"c})
                    If words Is Nothing Then
                        Exit Try
                    ElseIf words.Length <= 0 Then
                        Exit Try
                    End If

                    For lv_count = words.GetLowerBound(0) To words.GetUpperBound(0)
                        If words(lv_count) <> "" Then
                            words(lv_count) = words(lv_count).Replace("|", "")
                            If words(lv_count) <> "" Then
                                sb.Add(words(lv_count))
                            End If
                        End If

                    Next
                Catch exc As System.Exception

                End Try

            Else
                sb.Add(value)
            End If


            ' PrepareGridMembers is called only when at least one member name was found.
            If sb.Count > 0 Then
                Call PrepareGridMembers(sb)
            End If

        End Sub

#End Region

    End Class
End Namespace
