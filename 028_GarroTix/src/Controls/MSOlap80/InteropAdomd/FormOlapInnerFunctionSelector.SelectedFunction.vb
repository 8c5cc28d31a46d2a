' Reconfigures the OLAP function selector dialog each time a function is picked in
' ComboBoxFunction, and reads the numeric argument the user entered. SelectedFunction first
' rejects choices that are not allowed in the current context and reloads the localized captions.
' It then puts every optional control into a baseline hidden or disabled state, and a Select Case
' on the combo index names the parser function, shows only the controls that function uses and
' seeds txtValue with a default. Last, it fills cmbCondition with one of two operator lists.
' GetFunctionValue and IsNumericVariant read the argument, preferring convertible text over the
' control's Value.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.WinForms.FlexGridHelper
Imports GarroTix.WinForms
Imports GarroTix.Forms.FormBase
Imports C1.Win.Flexgrid.Classic

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapInnerFunctionSelector
    Inherits DialogPopupBaseNoTab

    ''' <summary>
    ''' Order matters here: guards, then captions, then the baseline reset, then per-function
    ''' overrides, then the operator list. Each case changes only what differs from the baseline, so
    ''' moving the reset below the Select Case would undo every case's layout.
    ''' </summary>
    Private Sub SelectedFunction()
        ' A negative index means nothing is selected, for example -1 after the combo is cleared,
        ' so no control is touched.
        If ComboBoxFunction.SelectedIndex < 0 Then Exit Sub

        ' Index 16 is ParallelPeriods, which needs a time hierarchy. Otherwise the selection falls
        ' back to 0 (TopCount) and the rest of the method lays out TopCount instead.
        If (ComboBoxFunction.SelectedIndex = 16) AndAlso Not IsTimeHierarchy Then
            ComboBoxFunction.SelectedIndex = 0
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS_RESTRICTION, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        ' From the designer, 18 (DDSet) and 19 (DDMember) are refused and also fall back to
        ' TopCount. This runs after the ParallelPeriods check, so an index already reset to 0
        ' above cannot match here.
        If Me.bIsCallFromDesigner Then
            If (ComboBoxFunction.SelectedIndex = 18) Or (ComboBoxFunction.SelectedIndex = 19) Then
                ComboBoxFunction.SelectedIndex = 0
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0032_PLEASE_SELECT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If


        ' Any exception while assigning captions is swallowed so the layout below still runs.
        ' Captions after the line that failed keep their previous text.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_OLAP_FUNCTION_SELECTOR_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_OLAP_FUNCTION_SELECTOR_TITLE

            LabelApply.Text = My.Resources.CubePlayerLocalization.ELEMENT_APPLY_THIS_FUNCTION
            LabelCondition.Text = My.Resources.CubePlayerLocalization.ELEMENT_CONDITION
            LabelMembers.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_MEMBERS
            LabelMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_ON_MEASURE
            LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            LabelValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_WITH_VALUE
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonAddMembers.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_ADD
            ButtonRemoveMembers.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_REMOVE
            ButtonSelectMeasure.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_SELECT

            ' These two captions are reset on every call because Hierarchize (10) and
            ' ParallelPeriods (16) relabel the same checkboxes. Without the reset, later functions
            ' would keep those labels.
            checkAscending.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_ASC
            checkDescending.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_DESC
            checkHierarchy.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_HIERARCHICAL
            rb_preserve_parent.Text = My.Resources.CubePlayerLocalization.Z0068_PRESERVE_PARENT
            rb_preserve_none.Text = My.Resources.CubePlayerLocalization.Z0068_PRESERVE_NONE
            rb_preserve_all.Text = My.Resources.CubePlayerLocalization.Z0068_PRESERVE_ALL
        Catch ex As Exception

        End Try

        ' Overrides the members caption set just above with the default for most functions, and
        ' sets the grid header cell at row 0, column 1. DDLevel and ParallelPeriods replace both
        ' with level wording.
        LabelMembers.Text = My.Resources.CubePlayerLocalization.Z0027_TO_THE_MEMBER
        GridMembers.SetData(0, 1, My.Resources.CubePlayerLocalization.Z0003_ELEMENT_MEMBER)
        LabelMeasure.Visible = True
        LabelValue.Visible = True
        ' Tag holds the measure chosen earlier; CType requires it to be a Measure and raises
        ' InvalidCastException otherwise. Restoring the caption here undoes Hierarchize clearing
        ' the text, because that case leaves Tag untouched.
        If (Not (TextBoxMeasure.Tag Is Nothing)) Then
            TextBoxMeasure.Text = CType(CType(TextBoxMeasure.Tag, Measure), BaseOlapElement).Caption
        End If

        ' Baseline argument value; nearly every case below overwrites it with its own default.
        Me.txtValue.Value = 0

        ' Ordering checkboxes start hidden. Order, OrderByABC, Hierarchize and ParallelPeriods
        ' show them again, and only OrderByABC shows checkOrderByKey.
        checkAscending.Visible = False
        checkDescending.Visible = False
        checkHierarchy.Visible = False
        checkOrderByKey.Visible = False


        LabelCondition.Text = " "

        ' The preserve options default to "none" and start disabled and hidden. Only DDLevel (17)
        ' enables and shows them, so any other function sees rb_preserve_none checked.
        rb_preserve_none.Checked = True

        rb_preserve_all.Enabled = False
        rb_preserve_none.Enabled = False
        rb_preserve_parent.Enabled = False

        rb_preserve_all.Visible = False
        rb_preserve_none.Visible = False
        rb_preserve_parent.Visible = False
        ' Text-comparison operators start hidden; only Remove (12) and Isolate (13) show them.
        rbStartsWith.Visible = False
        rbContains.Visible = False
        rbEndWith.Visible = False
        rbEqual.Visible = False
        rbGreatherThen.Visible = False
        rbSmallerThen.Visible = False

        rbGreaterOrEqual.Visible = False
        rbSmallerOrEqual.Visible = False

        TextBoxTextCondition.Visible = False
        CheckBoxTextCondition.Visible = False


        ' Baseline visible controls: measure box, member grid and condition combo. Cases hide what
        ' they do not use, and only Filter leaves cmbCondition visible.
        TextBoxMeasure.Visible = True
        Me.SetGridmembersVisible(True)
        cmbCondition.Visible = True
        CheckBoxCaseSensitive.Visible = False
        cmbCondition.Visible = True
        ' Cases are matched by combo position, not by item text, so the order of the combo's items
        ' must match these numbers. An index with no case keeps the baseline layout, and
        ' mvarParserFunction keeps the names from the previous selection.
        Select Case Me.ComboBoxFunction.SelectedIndex
            ' TopCount: a measure plus a count, defaulting to 100.
            Case 0 ' TopCount
                Me.mvarParserFunction.FunctionName = "TopCount"
                Me.mvarParserFunction.FunctionItemName = "TopCount - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT
                Me.TextBoxMeasure.Visible = True
                Me.ButtonSelectMeasure.Visible = True
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = True
                Me.txtValue.Value = 100.0
                LabelCondition.Text = " "

            ' NonEmpty uses only a measure: the grid and value box are hidden, and the hidden
            ' value is still set to 100.
            Case 14 ' NonEmpty
                Me.mvarParserFunction.FunctionName = "NonEmpty"
                Me.mvarParserFunction.FunctionItemName = "NonEmpty - " & My.Resources.CubePlayerLocalization.Z0025_NONEMPTY
                Me.TextBoxMeasure.Visible = True
                Me.ButtonSelectMeasure.Visible = True
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = False
                Me.txtValue.Value = 100.0
                SetGridmembersVisible(False)
                LabelCondition.Text = " "
                LabelValue.Text = " "

            ' TopPercent defaults to 10, read as a percentage.
            Case 1 ' top%
                Me.mvarParserFunction.FunctionName = "TopPercent"
                Me.mvarParserFunction.FunctionItemName = "TopPercent - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT
                Me.TextBoxMeasure.Visible = True
                Me.ButtonSelectMeasure.Visible = True
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = True
                Me.txtValue.Value = 10.0
                LabelCondition.Text = " "


            ' TopSum defaults to a target sum of 100 on the chosen measure.
            Case 2 'TopSum
                Me.mvarParserFunction.FunctionName = "TopSum"
                Me.mvarParserFunction.FunctionItemName = "TopSum - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM
                Me.TextBoxMeasure.Visible = True
                Me.ButtonSelectMeasure.Visible = True
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = True
                Me.txtValue.Value = 100.0
                LabelCondition.Text = " "

            Case 3 ' BottomCount
                Me.mvarParserFunction.FunctionName = "BottomCount"
                Me.mvarParserFunction.FunctionItemName = "BottomCount - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT
                Me.TextBoxMeasure.Visible = True
                Me.ButtonSelectMeasure.Visible = True
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = True
                Me.txtValue.Value = 100.0
                LabelCondition.Text = " "

            ' BottomPercent defaults to 5.
            Case 4  ' Bottom %
                Me.mvarParserFunction.FunctionName = "BottomPercent"
                Me.mvarParserFunction.FunctionItemName = "BottomPercent - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT
                Me.TextBoxMeasure.Visible = True
                Me.ButtonSelectMeasure.Visible = True
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = True
                Me.txtValue.Value = 5.0
                LabelCondition.Text = " "

            ' BottomSum defaults to 10000.
            Case 5 ' BottomSum
                Me.mvarParserFunction.FunctionName = "BottomSum"
                Me.mvarParserFunction.FunctionItemName = "BottomSum - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM
                Me.TextBoxMeasure.Visible = True
                Me.ButtonSelectMeasure.Visible = True
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = True
                Me.txtValue.Value = 10000.0
                LabelCondition.Text = " "

            ' Head and Tail take only a count (default 100); measure controls are hidden and their
            ' labels blanked.
            Case 6 ' Head
                Me.mvarParserFunction.FunctionName = "Head"
                Me.mvarParserFunction.FunctionItemName = "Head - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD
                Me.TextBoxMeasure.Visible = False
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = True
                Me.txtValue.Value = 100.0
                LabelCondition.Text = " "
                LabelMeasure.Text = " "
                LabelValue.Text = " "


            Case 7 ' Tail
                Me.mvarParserFunction.FunctionName = "Tail"
                Me.mvarParserFunction.FunctionItemName = "Tail - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL
                Me.TextBoxMeasure.Visible = False
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = True
                Me.txtValue.Value = 100.0
                LabelCondition.Text = " "
                LabelMeasure.Text = " "
                LabelValue.Text = " "
            ' Item takes a position with default 0. The member grid is hidden as well as the
            ' measure controls.
            Case 22 ' Item n °
                Me.mvarParserFunction.FunctionName = "Item"
                Me.mvarParserFunction.FunctionItemName = "Item - " & My.Resources.CubePlayerLocalization.Z0075_Item_n
                Me.TextBoxMeasure.Visible = False
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = True
                Me.txtValue.Value = 0
                Me.SetGridmembersVisible(False)
                LabelCondition.Text = " "
                LabelMeasure.Text = " "
                LabelValue.Text = " "

            ' Order uses a measure and the direction and hierarchy checkboxes; there is no numeric
            ' argument, so the value box is hidden.
            Case 8 ' Order
                Me.mvarParserFunction.FunctionName = "Order"
                Me.mvarParserFunction.FunctionItemName = "Order - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER
                Me.TextBoxMeasure.Visible = True
                Me.ButtonSelectMeasure.Visible = True
                Me.cmbCondition.Visible = False
                Me.checkAscending.Visible = True
                Me.checkDescending.Visible = True
                Me.checkHierarchy.Visible = True
                Me.txtValue.Visible = False
                Me.txtValue.Value = 100.0
                LabelValue.Text = " "

            ' Filter is the only function that shows the condition combo and the value box
            ' together. It compares the measure with the value, which starts at 0.
            Case 9 ' Filter
                Me.mvarParserFunction.FunctionName = "Filter"
                Me.mvarParserFunction.FunctionItemName = "Filter - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER
                Me.TextBoxMeasure.Visible = True
                Me.ButtonSelectMeasure.Visible = True
                Me.cmbCondition.Visible = True
                Me.txtValue.Visible = True
                Me.txtValue.Value = 0.0

            ' Hierarchize reuses the ascending and descending checkboxes as the two parent-child
            ' options, the second with a " - POST" suffix. Only the measure text is cleared here,
            ' not its Tag.
            Case 10 ' Hierarchize
                Me.mvarParserFunction.FunctionName = "Hierarchize"
                Me.mvarParserFunction.FunctionItemName = "Hierarchize - " & My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize
                Me.TextBoxMeasure.Visible = False
                Me.TextBoxMeasure.Text = ""
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.checkAscending.Visible = True
                Me.checkAscending.Text = My.Resources.CubePlayerLocalization.Z0010_PARENT_CHILDREN
                Me.checkDescending.Visible = True
                Me.checkDescending.Text = My.Resources.CubePlayerLocalization.Z0010_PARENT_CHILDREN_1 & " - POST"
                Me.checkHierarchy.Visible = False
                Me.txtValue.Visible = False
                Me.txtValue.Value = 0.0
                Me.SetGridmembersVisible(False)
                LabelValue.Text = " "
                LabelMeasure.Text = " "

            ' OrderByABC produces the same parser name "Order" as case 8. It differs only in its
            ' display name, the visible checkOrderByKey and the absence of a measure.
            Case 11 ' OrderByABC
                Me.mvarParserFunction.FunctionName = "Order"
                Me.mvarParserFunction.FunctionItemName = "OrderByABC - " & My.Resources.CubePlayerLocalization.Z0007_FUNCTION_ORDER_BY_ABC
                Me.TextBoxMeasure.Visible = False
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.checkAscending.Visible = True
                Me.checkDescending.Visible = True
                Me.checkHierarchy.Visible = True
                Me.txtValue.Visible = False
                Me.txtValue.Value = 0.0
                Me.checkOrderByKey.Visible = True
                SetGridmembersVisible(False)
                LabelValue.Text = " "
                LabelMeasure.Text = " "


            ' Remove is emitted as a "Filter" parser function. The comparison radios,
            ' case-sensitivity check and text box are shown but disabled; CheckBoxTextCondition is
            ' the only one enabled, and nothing in this method enables the others.
            Case 12 '  Remove
                Me.mvarParserFunction.FunctionName = "Filter"
                Me.mvarParserFunction.FunctionItemName = "Remove - " & My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE
                Me.TextBoxMeasure.Visible = False
                Me.LabelMeasure.Visible = True
                Me.LabelValue.Visible = True
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = False
                Me.txtValue.Value = 10.0
                Me.rbStartsWith.Visible = True
                Me.rbContains.Visible = True
                Me.rbEndWith.Visible = True
                Me.rbEqual.Visible = True
                Me.rbGreatherThen.Visible = True
                Me.rbSmallerThen.Visible = True
                Me.rbGreaterOrEqual.Visible = True
                Me.rbSmallerOrEqual.Visible = True
                Me.CheckBoxCaseSensitive.Visible = True
                Me.TextBoxTextCondition.Visible = True

                Me.rbStartsWith.Enabled = False
                Me.rbContains.Enabled = False
                Me.rbEndWith.Enabled = False
                Me.rbEqual.Enabled = False
                Me.rbGreatherThen.Enabled = False
                Me.rbSmallerThen.Enabled = False
                Me.rbGreaterOrEqual.Enabled = False
                Me.rbSmallerOrEqual.Enabled = False
                Me.CheckBoxCaseSensitive.Enabled = False
                Me.TextBoxTextCondition.Enabled = False
                Me.CheckBoxTextCondition.Enabled = True
                Me.CheckBoxTextCondition.Visible = True
                ' StartsWith is preselected as the default text comparison.
                Me.rbStartsWith.Checked = True


                Me.SetGridmembersVisible(True)
                LabelValue.Text = " "
                LabelMeasure.Text = " "


            ' DDLevel relabels the grid header and members caption for a level, and it is the only
            ' case that enables the preserve options. Its hidden value is set to a fixed -88.
            Case 17 ' DDLevel
                Me.mvarParserFunction.FunctionName = "DDLevel"
                Me.mvarParserFunction.FunctionItemName = "DDLevel - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL

                Me.TextBoxMeasure.Visible = False
                Me.LabelMeasure.Visible = False
                Me.LabelValue.Visible = False
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = False
                Me.txtValue.Value = -88.0
                Me.GridMembers.SetData(0, 1, My.Resources.CubePlayerLocalization.Z0027_LEVEL)
                Me.LabelMembers.Text = My.Resources.CubePlayerLocalization.Z0027_TO_THE_LEVEL

                ' Enabling here matters because the baseline disabled all three options on every
                ' call.
                Me.rb_preserve_all.Enabled = True
                Me.rb_preserve_none.Enabled = True
                Me.rb_preserve_parent.Enabled = True

                Me.rb_preserve_all.Visible = True
                Me.rb_preserve_none.Visible = True
                Me.rb_preserve_parent.Visible = True

                Me.SetGridmembersVisible(True)


                LabelCondition.Text = My.Resources.CubePlayerLocalization.Z0068_PRESERVE

            ' ParallelPeriods is reachable only with a time hierarchy, because of the guard at the
            ' top. Its ascending and descending checkboxes are relabeled as last and first.
            Case 16 ' ParallelPeriods
                Me.mvarParserFunction.FunctionName = "ParallelPeriods"
                Me.mvarParserFunction.FunctionItemName = "ParallelPeriods - " & My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS

                Me.TextBoxMeasure.Visible = False
                Me.LabelMeasure.Visible = False
                Me.LabelValue.Visible = False
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False

                Me.checkAscending.Visible = True
                Me.checkDescending.Visible = True
                Me.checkAscending.Text = My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS_LAST
                Me.checkDescending.Text = My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS_FIRST

                Me.txtValue.Visible = False
                Me.txtValue.Value = 100.0

                Me.GridMembers.SetData(0, 1, My.Resources.CubePlayerLocalization.Z0027_LEVEL)
                Me.LabelMembers.Text = My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS_DIALOG
                Me.SetGridmembersVisible(True)

                LabelCondition.Text = " "

            ' DDMember works on the member grid alone. From the designer it is refused by the
            ' guard, so this case runs only outside the designer.
            Case 19 ' DDMember
                Me.mvarParserFunction.FunctionName = "DDMember"
                Me.mvarParserFunction.FunctionItemName = "DDMember - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_MEMBER

                Me.TextBoxMeasure.Visible = False
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = False
                Me.txtValue.Value = 100.0

                Me.SetGridmembersVisible(True)

                LabelCondition.Text = " "
            ' DDSet has the same layout as DDMember and the same designer restriction.
            Case 18 ' DDSet

                Me.mvarParserFunction.FunctionName = "DDSet"
                Me.mvarParserFunction.FunctionItemName = "DDSet - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_SET

                Me.TextBoxMeasure.Visible = False
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False

                Me.txtValue.Visible = False
                Me.txtValue.Value = 100.0

                Me.SetGridmembersVisible(True)
                LabelCondition.Text = " "
            ' DUMember and DUSet (21) use the drill-down layout: grid only, with no measure, value
            ' or condition.
            Case 20
                mvarParserFunction.FunctionName = "DUMember"
                mvarParserFunction.FunctionItemName = "DUMember - " & My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_MEMBER
                TextBoxMeasure.Visible = False
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                txtValue.Visible = False
                txtValue.Value = 100.0
                SetGridmembersVisible(True)
                LabelCondition.Text = " "

            Case 21
                mvarParserFunction.FunctionName = "DUSet"
                mvarParserFunction.FunctionItemName = "DUSet - " & My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_SET
                TextBoxMeasure.Visible = False
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                txtValue.Visible = False
                txtValue.Value = 100.0
                SetGridmembersVisible(True)
                LabelCondition.Text = " "
            ' Isolate has the same layout as Remove but keeps its own parser name, and it sets
            ' LabelCondition to an empty string rather than a space.
            Case 13 ' Isolate
                Me.mvarParserFunction.FunctionName = "Isolate"
                Me.mvarParserFunction.FunctionItemName = "Isolate - " & My.Resources.CubePlayerLocalization.Z0032_ISOLATE

                Me.TextBoxMeasure.Visible = False
                Me.LabelMeasure.Visible = True
                Me.LabelValue.Visible = True
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = False
                Me.txtValue.Value = 10.0
                Me.rbStartsWith.Visible = True
                Me.rbContains.Visible = True
                Me.rbEndWith.Visible = True
                Me.rbEqual.Visible = True
                Me.rbGreatherThen.Visible = True
                Me.rbSmallerThen.Visible = True
                Me.rbGreaterOrEqual.Visible = True
                Me.rbSmallerOrEqual.Visible = True
                Me.CheckBoxCaseSensitive.Visible = True
                Me.TextBoxTextCondition.Visible = True

                Me.rbStartsWith.Enabled = False
                Me.rbContains.Enabled = False
                Me.rbEndWith.Enabled = False
                Me.rbEqual.Enabled = False
                Me.rbGreatherThen.Enabled = False
                Me.rbSmallerThen.Enabled = False
                Me.rbGreaterOrEqual.Enabled = False
                Me.rbSmallerOrEqual.Enabled = False
                Me.CheckBoxCaseSensitive.Enabled = False
                Me.TextBoxTextCondition.Enabled = False
                Me.CheckBoxTextCondition.Enabled = True
                Me.CheckBoxTextCondition.Visible = True
                Me.rbStartsWith.Checked = True

                Me.SetGridmembersVisible(True)

                LabelCondition.Text = ""
                LabelValue.Text = " "
                LabelMeasure.Text = " "

            ' VisualTotals takes no arguments, so the grid, measure and value controls are all
            ' hidden.
            Case 15 'VisualTotals
                Me.mvarParserFunction.FunctionName = "VisualTotals"
                Me.mvarParserFunction.FunctionItemName = "VisualTotals - " & My.Resources.CubePlayerLocalization.Z0032_VISUALTOTALS

                Me.TextBoxMeasure.Visible = False
                Me.LabelMeasure.Visible = False
                Me.LabelValue.Visible = False
                Me.ButtonSelectMeasure.Visible = False
                Me.cmbCondition.Visible = False
                Me.txtValue.Visible = False
                Me.txtValue.Value = 10.0

                Me.SetGridmembersVisible(False)

                LabelCondition.Text = ""
                LabelValue.Text = " "
                LabelMeasure.Text = " "
        End Select


        ' Remove and Isolate get the text-operator list with entry 6 preselected; all others get
        ' the general list with entry 0. Setting SelectedIndex raises ArgumentOutOfRangeException
        ' if the list just loaded has fewer items.
        If Me.ComboBoxFunction.SelectedIndex = 12 Or Me.ComboBoxFunction.SelectedIndex = 13 Then
            SetFunctionOperatorsComboBox_ForRemove()


            Me.cmbCondition.SelectedIndex = 6
        Else
            SetFunctionOperatorsComboBox_ForOthers()
            Me.cmbCondition.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Text wins whenever it converts to a number; Value is used only otherwise. The String return
    ''' relies on implicit conversion to Double in the current culture: "12.5" gives 12.5 where '.'
    ''' is the decimal separator, while "abc" falls through to Value.
    ''' </summary>
    Private Function GetFunctionValue() As Double
        If Me.txtValue.Text IsNot Nothing AndAlso IsNumericVariant(Me.txtValue.Text) Then
            Return Me.txtValue.Text
        End If
        Return Me.txtValue.Value
    End Function

    ''' <summary>
    ''' Returns True only when the value's VarType is numeric or String and CDbl succeeds on it.
    ''' Nothing has VarType Empty, matches no case and returns False. GetFunctionValue always passes
    ''' a String, so only the String branch applies there.
    ''' </summary>
    Private Function IsNumericVariant(ByVal VariantValue As Object) As Boolean
        Try
            Select Case VarType(VariantValue)
                Case VariantType.Integer, VariantType.Long, VariantType.Short, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal

                    ' IsNumeric on a Double is always True, so this branch in effect returns True
                    ' whenever CDbl does not throw.
                    If IsNumeric(CDbl(VariantValue)) Then
                        Return True
                    End If
                Case VariantType.String

                    If IsNumeric(CDbl(VariantValue)) Then
                        Return True
                    End If
            End Select


        Catch
            ' A failed conversion, such as CDbl("abc") raising InvalidCastException, lands here
            ' and reports the value as not numeric.
            Return False
        End Try
        ' Types outside the listed cases, such as Boolean, Date or Empty, are reported as not
        ' numeric.
        Return False
    End Function
End Class
End Namespace
