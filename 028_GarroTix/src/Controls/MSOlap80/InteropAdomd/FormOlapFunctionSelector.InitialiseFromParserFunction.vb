' Loads an existing parsed OLAP function into the selector dialog, and sets the dialog's localized
' captions. InitialiseControls stores the ParserFunction in mvarParserFunction and rewrites its
' FunctionName from the display name. It then uses the function and its first parameter to fill,
' in order, the function choice, the member grid layout, the value, the sort or condition options,
' the measure and the member list. If MeasuresByCaption is Nothing or empty, or the first
' parameter has no expression, it stops after the function options and never reaches the measure
' or member grid. ResetTextOnDialog works on its own and only assigns resource strings to the form
' and its controls.
Imports GarroTix.Controls.MSOlap80.Commons
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common

Namespace Controls.MSOlap80.InteropAdomd
Partial Class FormOlapFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Windows Form Designer generated code "

#End Region

#Region " Definitions "
#End Region

#Region " Routines "

    ''' <summary>
    ''' Fills the dialog in a fixed order: condition list, function list, name, function index, grid
    ''' layout, value and options, measure, then members. Each early Exit Sub keeps the steps
    ''' already done, so the dialog can show a function with no measure or members.
    ''' </summary>
    Private Sub InitialiseControls(ByRef MyParserFunction As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction)
        Dim arrParams() As String
        Dim intCount As Integer

        Dim strMember As String = String.Empty
        Dim arrNames() As String
        Dim FuncParam As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter = Nothing

        'initialise controls
        Me.cmbCondition.Items.Clear()
        ' The position of each entry matters because the Filter operator mapping below selects
        ' conditions by index: 0 is Less than, 6 NOT, 7 NOT IsEmpty and 8 NOT null. Reordering
        ' these lines changes what a stored operator shows.
        Me.cmbCondition.Items.Add("Less than")
        Me.cmbCondition.Items.Add("Less or Equal to")
        Me.cmbCondition.Items.Add("Equal to")
        Me.cmbCondition.Items.Add("Equal or More than")
        Me.cmbCondition.Items.Add("More than")
        Me.cmbCondition.Items.Add("Different than")
        Me.cmbCondition.Items.Add("NOT")
        Me.cmbCondition.Items.Add("NOT IsEmpty")
        Me.cmbCondition.Items.Add("NOT null")

        ' Index 0 is the condition kept when the function is not a Filter or its operator is 0.
        Me.cmbCondition.SelectedIndex = 0

        ' PrepareFunctions runs with an empty string before any function index is chosen. The
        ' matching below only runs when ComboBoxFunction then holds items.
        Call PrepareFunctions(String.Empty)

        'beginning of actions
        Me.mvarParserFunction = MyParserFunction

        ' The name box shows the full display name, before the function name is cut out of it
        ' below.
        Me.txtName.Text = Me.mvarParserFunction.FunctionItemName

        Dim Param1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter

        Dim OriginalTitle As String = Me.txtName.Text

        Try

            ' The function name is the text before the first " -" with all spaces removed. For
            ' example, "Top Count - Sales" gives "Top Count " and then "TopCount". That value is
            ' written back to the parser function and drives both Select Case blocks. Any
            ' exception is swallowed, and FunctionName then keeps its previous value.
            Dim arrNom() As String = Split(Me.mvarParserFunction.FunctionItemName, " -")
            Me.mvarParserFunction.FunctionName = arrNom(0)
            Me.mvarParserFunction.FunctionName = Replace(Me.mvarParserFunction.FunctionName, " ", String.Empty)

        Catch ex As Exception

        End Try

        If Me.ComboBoxFunction.Items.Count > 0 Then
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
                Case "Contribution"
                    Me.ComboBoxFunction.SelectedIndex = 13
                Case "SubTotals"
                    Me.ComboBoxFunction.SelectedIndex = 14
                Case "Generate"
                    Me.ComboBoxFunction.SelectedIndex = 15
                Case "NonEmpty"
                    Me.ComboBoxFunction.SelectedIndex = 16
                ' The drill cases compare against upper-cased text, so they match names such as
                ' "DDLEVEL" or the upper-cased localized drill caption. No case selects index 17,
                ' and any unlisted name falls back to 0.
                Case "DDLevel".ToUpper(), My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL.ToUpper()
                    Me.ComboBoxFunction.SelectedIndex = 18
                Case "DDMember".ToUpper(), My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_MEMBER.ToUpper()
                    Me.ComboBoxFunction.SelectedIndex = 20
                Case "DDSet".ToUpper(), My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_SET.ToUpper()
                    Me.ComboBoxFunction.SelectedIndex = 19
                Case "DUMember".ToUpper(), My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_MEMBER.ToUpper()
                    Me.ComboBoxFunction.SelectedIndex = 21
                Case "DUSet".ToUpper(), My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_SET.ToUpper()
                    Me.ComboBoxFunction.SelectedIndex = 22
                Case Else
                    Me.ComboBoxFunction.SelectedIndex = 0
            End Select
        End If

        Dim stlFixedColumn As C1.Win.C1FlexGrid.CellStyle
        Dim stlFixedRow As C1.Win.C1FlexGrid.CellStyle
        Dim stlXAxisCol As C1.Win.C1FlexGrid.CellStyle

        Try

            ' Rebuilds the member grid from scratch. It gets one fixed header row, a fixed
            ' numbering column 30 wide and a white Members column 280 wide. Any exception during
            ' the layout is swallowed.
            With Me.GridMembers

                .Clear()
                ' Styles are cleared first so the three named styles are created afresh each time
                ' this runs.
                .Styles.Clear()

                stlFixedRow = .Styles.Add("FixedRow")
                stlFixedRow.Font = New Font(.Font, FontStyle.Regular)
                stlFixedRow.BackColor = Color.DarkBlue
                stlFixedRow.ForeColor = Color.White
                stlFixedRow.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                'Set the fixed column style
                stlFixedColumn = .Styles.Add("FixedCol")
                stlFixedColumn.Font = New Font(.Font, FontStyle.Regular)
                stlFixedColumn.BackColor = Color.DarkBlue
                stlFixedColumn.ForeColor = Color.White
                stlFixedColumn.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                'Set the x axis column style
                stlXAxisCol = .Styles.Add("XAxisCol")
                stlXAxisCol.Font = New Font(.Font, FontStyle.Regular)
                stlXAxisCol.BackColor = Color.White
                stlXAxisCol.ForeColor = Color.Black
                stlXAxisCol.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                .Redraw = False
                ' Counts go to zero first so every existing row and column is dropped before the
                ' single header row and two columns are created.
                .Rows.Count = 0
                .Rows.Fixed = 0
                .Cols.Count = 0
                .Cols.Fixed = 0


                .Styles.EmptyArea.BackColor = Color.LightSteelBlue

                .Rows.Count = 1
                .Cols.Count = 2

                .Rows.Fixed = 1
                .Cols.Fixed = 1

                .Cols(0).Width = 30
                .Cols(1).Width = 280

                .Rows(0).Style = stlFixedRow
                .Cols(0).Style = stlFixedColumn
                .Cols(1).Style = stlXAxisCol

                .Item(0, 0) = "No"
                .Item(0, 1) = "Members"

                .Redraw = True

            End With

        Catch ex As Exception


        End Try


        ' SelectedFunction runs after the function index is chosen and the grid is laid out, but
        ' before the value and options are set from the parameter.
        Call SelectedFunction()

        ' Only the first parameter drives the value, operator, measure and members; the Order case
        ' reads the second one separately. A missing parameter, or one whose expression is empty
        ' or Nothing, leaves strMember empty, which later ends the method before the measure
        ' lookup.
        If Me.mvarParserFunction.FunctionParameters.Count > 0 Then
            FuncParam = Me.mvarParserFunction.FunctionParameters(0)
        End If

        If Not FuncParam Is Nothing AndAlso Not FuncParam.ParameterExpression Is Nothing Then
            If Not FuncParam.ParameterExpression.Equals(String.Empty) Then
                strMember = FuncParam.ParameterExpression
            End If
        End If

        ' blnNOT records whether the Filter operator is one of the three NOT forms. It stays False
        ' for every other function.
        Dim blnNOT As Boolean = False

        If Me.ComboBoxFunction.Items.Count > 0 Then
            ' This second match sets the value and options. Every name not listed here, including
            ' the drill entries, Hierarchize, OrderByABC and Remove, falls to Case Else and keeps
            ' the function chosen above, using index 0 only when none is selected.
            Select Case Me.mvarParserFunction.FunctionName
                ' These functions take a numeric argument, so the value box is set from the first
                ' parameter. With no parameter, the box keeps its current value.
                Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum", "Head", "Tail", "Generate", "SubTotals", "Contribution", "NonEmpty"
                    If Not FuncParam Is Nothing Then
                        Me.txtValue.Value = FuncParam.ParameterValueNumeric
                    End If
                Case "Order"
                    Try
                        ' The sort direction is only read when there are exactly two parameters.
                        ' The keywords set Ascending and Hierarchy as pairs: ASC sets both, BASC
                        ' is ascending only, DESC is hierarchical only, and BDESC clears both. Any
                        ' other text leaves both check boxes as they were.
                        If Me.mvarParserFunction.FunctionParameters.Count = 2 Then
                            Param1 = Me.mvarParserFunction.FunctionParameters(1)
                        Else
                            Param1 = Nothing
                        End If

                        If Not Param1 Is Nothing Then
                            Select Case Param1.ParameterValueExpression
                                Case "ASC"
                                    Me.checkAscending.Checked = True
                                    Me.checkHierarchy.Checked = True
                                Case "BASC"
                                    Me.checkAscending.Checked = True
                                    Me.checkHierarchy.Checked = False
                                Case "DESC"
                                    Me.checkAscending.Checked = False
                                    Me.checkHierarchy.Checked = True
                                Case "BDESC"
                                    Me.checkAscending.Checked = False
                                    Me.checkHierarchy.Checked = False
                            End Select
                        End If
                    Catch ex As Exception
                    End Try
                Case "Filter"
                    If Not FuncParam Is Nothing Then
                        Me.txtValue.Value = FuncParam.ParameterValueNumeric
                        ' An operator of 0 keeps the condition at index 0 set earlier. The three
                        ' NOT operators also set blnNOT, which later switches the member text to
                        ' the NOT parsing below.
                        If FuncParam.ParameterOperator <> 0 Then
                            Select Case CInt(FuncParam.ParameterOperator)
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorLE)
                                    Me.cmbCondition.SelectedIndex = 5
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorEqual)
                                    Me.cmbCondition.SelectedIndex = 2
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorLess)
                                    Me.cmbCondition.SelectedIndex = 0
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorLessOrEqual)
                                    Me.cmbCondition.SelectedIndex = 1
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorMore)
                                    Me.cmbCondition.SelectedIndex = 4
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorMoreOrEqual)
                                    Me.cmbCondition.SelectedIndex = 3
                                    'NOT function
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorNot)
                                    Me.cmbCondition.SelectedIndex = 6
                                    blnNOT = True
                                    'NOT IsEmpty Function
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorNotIsEmpty)
                                    Me.cmbCondition.SelectedIndex = 7
                                    blnNOT = True
                                    'NOT null Function
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorNotNull)
                                    Me.cmbCondition.SelectedIndex = 8
                                    blnNOT = True
                                Case CInt(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorNULL)
                            End Select
                        End If
                    End If
                Case Else
                    If Me.ComboBoxFunction.SelectedIndex < 0 Then
                        Me.ComboBoxFunction.SelectedIndex = 0
                    End If
            End Select

        End If

        ' The measure lookup and member grid need a measure list and a member expression. If
        ' either is missing, the method ends here with the function options already set.
        If Me.MeasuresByCaption Is Nothing Then
            Exit Sub
        End If

        If Me.MeasuresByCaption.Count <= 0 Then
            Exit Sub
        End If

        If strMember.Equals(String.Empty) Then
            Exit Sub
        End If

        Try

            ' Everything from "CAPTIONS" onward is dropped before the comparison. For example,
            ' "[Measures].[Sales]CAPTIONS..." becomes "[Measures].[Sales]".
            If strMember.Contains("CAPTIONS") Then
                arrNames = Split(strMember, "CAPTIONS")
                If Not arrNames(0) Is Nothing Then
                    strMember = arrNames(0)
                End If
            End If

        Catch ex As Exception

        End Try

        ' The first query measure whose unique name equals strMember, ignoring case, fills the
        ' measure box, stores the measure object in its Tag and applies its value formats. With no
        ' match, the measure box is left untouched.
        For intCount = 0 To Me.mvarQueryMeasures.Count - 1

            If strMember.ToUpper.Equals(Me.mvarQueryMeasures(intCount).UniqueName.ToUpper) Then
                Me.TextBoxMeasure.Text = Me.mvarQueryMeasures(intCount).MemberCaption
                Me.TextBoxMeasure.Tag = Me.mvarQueryMeasures(intCount)
                SetTxtValueFormats(Me.mvarQueryMeasures(intCount))
                Exit For
            End If

        Next

        ' strMember is reused here: from this point it holds the member list taken from
        ' ParameterMembersExpression rather than the measure.
        strMember = ""

        If Not FuncParam Is Nothing AndAlso Not FuncParam.ParameterExpression Is Nothing Then
            If Not FuncParam.ParameterMembersExpression.Equals(String.Empty) Then
                strMember = FuncParam.ParameterMembersExpression
                ' For NOT conditions the members are embedded in the condition text, so they are
                ' pulled out and joined with "|". Line breaks are removed first, including a
                ' closing bracket that sits on a line of its own.
                If blnNOT Then
                    Dim strNOT As String = ""
                    strNOT = Replace(strMember, vbNewLine & ")" & vbNewLine, "")
                    strNOT = Replace(strNOT, vbNewLine, "")

                    ' NOT IsEmpty wraps the members as "NOT IsEmpty((...))", and those wrappers
                    ' are stripped before splitting. The other two NOT operators use the " IS "
                    ' form handled in the Else branch.
                    If Not FuncParam Is Nothing AndAlso FuncParam.ParameterOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserParameterOperator.optionOperatorNotIsEmpty Then
                        strNOT = strNOT.Trim()
                        strNOT = Replace(strNOT, "NOT IsEmpty((", "")
                        strNOT = Replace(strNOT, "))", "")

                        ' The text is split on ", ", the first piece is skipped, and each later
                        ' piece is cut at " OR ". For example, "M, A OR X, B" splits to "M", "A OR
                        ' X", "B" and yields "A|B". With a single piece nothing is kept, so
                        ' strMember becomes empty and the method ends below.
                        arrParams = Split(strNOT, ", ")
                        If arrParams.Length > 0 Then
                            strNOT = ""

                            For intCount = 1 To arrParams.Length - 1
                                arrNames = Split(arrParams(intCount), " OR ")
                                strNOT = strNOT & arrNames(0)
                                If intCount <> arrParams.Length - 1 Then
                                    strNOT = strNOT & "|"
                                End If
                            Next

                            strMember = strNOT
                        End If

                    Else
                        strNOT = Replace(strNOT, "NOT ( ", "")
                        ' Each member follows an " IS ", so the text before the first " IS " is
                        ' dropped and each later piece is cut at " OR ". For example, "m IS [A] OR
                        ' m IS [B]" splits to "m", "[A] OR m", "[B]" and yields "[A]|[B]".
                        arrParams = Split(strNOT, " IS ")
                        If arrParams.Length > 0 Then
                            strNOT = ""

                            For intCount = 1 To arrParams.Length - 1
                                arrNames = Split(arrParams(intCount), " OR ")
                                strNOT = strNOT & arrNames(0)
                                If intCount <> arrParams.Length - 1 Then
                                    strNOT = strNOT & "|"
                                End If
                            Next

                            strMember = strNOT
                        End If
                    End If
                End If
            End If
        End If

        If strMember.Equals(String.Empty) Then
            Exit Sub
        End If

        Dim strArray() As String

        Dim MembersByCaption As New GarroTix.Strings.StringCollection

        ' A "|" separated list becomes one entry per non-empty piece, so "A||B|" adds A and B.
        ' Text without "|" is added whole.
        If strMember.Contains("|") Then

            Try
                strArray = strMember.Split("|"c) 'string class
                If strArray Is Nothing Then
                    Exit Try
                End If
                If strArray.Length <= 0 Then
                    Exit Try
                End If
                For intCount = strArray.GetLowerBound(0) To strArray.GetUpperBound(0)
                    If strArray(intCount) <> String.Empty Then
                        strArray(intCount) = strArray(intCount).Replace("|", String.Empty)
                        If strArray(intCount) <> String.Empty Then
                            MembersByCaption.Add(strArray(intCount))
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try


        Else

            MembersByCaption.Add(strMember)

        End If

        ' PrepareGridMembers is only called when at least one member name was collected.
        If MembersByCaption.Count > 0 Then
            Call PrepareGridMembers(MembersByCaption)
        End If

    End Sub

    ''' <summary>
    ''' Assigns localized resource text to the caption, title panel, labels, buttons and check
    ''' boxes, so calling it again reapplies the resource strings. An exception stops the remaining
    ''' assignments and is swallowed, leaving the earlier ones in place.
    ''' </summary>
    Public Sub ResetTextOnDialog()

        Try

            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_OLAP_FUNCTION_SELECTOR_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_OLAP_FUNCTION_SELECTOR_TITLE
            Me.LabelApply.Text = My.Resources.CubePlayerLocalization.ELEMENT_APPLY_THIS_FUNCTION
            Me.LabelCondition.Text = My.Resources.CubePlayerLocalization.ELEMENT_CONDITION
            Me.LabelMembers.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_MEMBERS
            Me.LabelMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_ON_MEASURE
            Me.LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            Me.LabelValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_WITH_VALUE
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.ButtonAddMembers.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_ADD
            Me.ButtonRemoveMembers.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_REMOVE
            Me.ButtonSelectMeasure.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_SELECT
            Me.checkAscending.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_ASC
            Me.checkDescending.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_DESC
            Me.checkHierarchy.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_HIERARCHICAL

        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
End Namespace
