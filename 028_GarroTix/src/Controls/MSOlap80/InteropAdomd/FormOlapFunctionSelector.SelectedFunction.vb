' Configures the function-selector dialog for whichever set function is picked in
' ComboBoxFunction, and reads back the numeric argument the user typed. SelectedFunction maps the
' combo's index to a function name and display caption stored on mvarParserFunction. It then shows
' or hides the measure, condition, sort-option and value inputs, seeds txtValue with a default and
' rebuilds the condition operator list. GetFunctionValue later returns the typed number, checked
' through IsNumericVariant, and falls back to txtValue.Value when the text will not convert. The
' default seeded by SelectedFunction is therefore what that fallback returns if the user never
' types a usable number.
Option Strict On
Option Explicit On

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Case labels are matched by value, so their order in the Select does not matter. Cases 0 to
    ''' 16 set the visibility of every input control explicitly, so nothing shown for one function
    ''' stays visible after switching. Cases 18 to 22 never touch the three check boxes, which keep
    ''' whatever visibility they had before. An index with no matching Case leaves
    ''' mvarParserFunction unchanged but still gets the default operator list at the end.
    ''' </summary>
    Private Sub SelectedFunction()

        ' Any exception from the reset is swallowed so that a failure there cannot stop the dialog
        ' from reconfiguring for the new selection.
        Try
            ResetTextOnDialog()
        Catch ex As Exception
        End Try

        ' ComboBox reports -1 when nothing is selected; returning here skips both the function
        ' assignment and the operator-list rebuild, leaving only the reset applied.
        If ComboBoxFunction.SelectedIndex < 0 Then
            Return
        End If

        Select Case ComboBoxFunction.SelectedIndex
            Case 0 'TopCount
                ' FunctionName holds the bare function keyword, while FunctionItemName is the
                ' visible caption: the keyword, " - ", then a localized description, e.g.
                ' "TopCount - " followed by the resource text.
                mvarParserFunction.FunctionName = "TopCount"
                mvarParserFunction.FunctionItemName = "TopCount - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT

                ' TopCount ranks members by a numeric expression, so the measure box and its
                ' picker are shown alongside the count in txtValue.
                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = True
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                txtValue.Visible = True
                ' Defaults depend on the function: 100 members for TopCount and BottomCount, 10 for
                ' TopPercent, 5 for BottomPercent, 10000 for BottomSum, and 0 for Filter.
                txtValue.Value = 100.0

                ' Captions of inputs that do not apply are blanked to a single space rather than
                ' hiding the label itself.
                LabelCondition.Text = " "
            Case 16 'NonEmpty
                mvarParserFunction.FunctionName = "NonEmpty"
                mvarParserFunction.FunctionItemName = "NonEmpty - " + My.Resources.CubePlayerLocalization.Z0025_NONEMPTY

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = True
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                ' NonEmpty takes no count, so the value box is hidden. Value is still set to 100,
                ' and that is what GetFunctionValue falls back to if called.
                txtValue.Visible = False
                txtValue.Value = 100.0

                LabelCondition.Text = " "
                LabelValue.Text = " "

            Case 1 'TopPercent
                mvarParserFunction.FunctionName = "TopPercent"
                mvarParserFunction.FunctionItemName = "TopPercent - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = True
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                txtValue.Visible = True
                txtValue.Value = 10.0

                LabelCondition.Text = " "
            Case 2 'TopSum
                mvarParserFunction.FunctionName = "TopSum"
                mvarParserFunction.FunctionItemName = "TopSum - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = True
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                txtValue.Visible = True
                ' For TopSum the value is a running-sum threshold rather than a member count, and
                ' it starts at 100.
                txtValue.Value = 100.0

                LabelCondition.Text = " "
            Case 3 'BottomCount
                mvarParserFunction.FunctionName = "BottomCount"
                mvarParserFunction.FunctionItemName = "BottomCount - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = True
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                txtValue.Visible = True
                txtValue.Value = 100.0

                LabelCondition.Text = " "
            Case 4 'BottomPercent
                mvarParserFunction.FunctionName = "BottomPercent"
                mvarParserFunction.FunctionItemName = "BottomPercent - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = True
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                txtValue.Visible = True
                txtValue.Value = 5.0

                LabelCondition.Text = " "
            Case 5 'BottomSum
                mvarParserFunction.FunctionName = "BottomSum"
                mvarParserFunction.FunctionItemName = "BottomSum - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = True
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                txtValue.Visible = True
                txtValue.Value = 10000.0

                LabelCondition.Text = " "
            ' Head and Tail select by position, not by a measure, so the measure box, its picker
            ' and its caption are all cleared out; only the count stays visible.
            Case 6 'Head
                mvarParserFunction.FunctionName = "Head"
                mvarParserFunction.FunctionItemName = "Head - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD

                TextBoxMeasure.Visible = False
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                txtValue.Visible = True
                txtValue.Value = 100.0

                LabelCondition.Text = " "
                LabelMeasure.Text = " "
                LabelValue.Text = " "
            Case 7 'Tail
                mvarParserFunction.FunctionName = "Tail"
                mvarParserFunction.FunctionItemName = "Tail - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL

                TextBoxMeasure.Visible = False
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                txtValue.Visible = True
                txtValue.Value = 100.0

                LabelCondition.Text = " "
                LabelMeasure.Text = " "
                LabelValue.Text = " "
            ' Order needs a measure plus a direction, so the ascending, descending and hierarchy
            ' check boxes are shown and the value box is hidden.
            Case 8 'Order
                mvarParserFunction.FunctionName = "Order"
                mvarParserFunction.FunctionItemName = "Order - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = True
                cmbCondition.Visible = False
                checkAscending.Visible = True
                checkDescending.Visible = True
                checkHierarchy.Visible = True
                txtValue.Visible = False
                txtValue.Value = 100.0

                LabelValue.Text = " "
            ' Filter is the one case that shows cmbCondition with a value and a measure, and it
            ' leaves LabelCondition's caption in place for that reason.
            Case 9 'Filter
                mvarParserFunction.FunctionName = "Filter"
                mvarParserFunction.FunctionItemName = "Filter - " + My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = True
                cmbCondition.Visible = True
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False
                txtValue.Visible = True
                txtValue.Value = 0.0

            ' Hierarchize reuses the ascending and descending check boxes as its two placement
            ' options, replacing their captions with localized parent/child texts; the second also
            ' gets a " - POST" suffix.
            Case 10 'Hierarchize
                mvarParserFunction.FunctionName = "Hierarchize"
                mvarParserFunction.FunctionItemName = "Hierarchize - " + My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize

                TextBoxMeasure.Visible = False
                ' The measure text is cleared as well as hidden, so a measure chosen for an
                ' earlier function is not carried into Hierarchize.
                TextBoxMeasure.Text = ""
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                checkAscending.Visible = True
                checkAscending.Text = My.Resources.CubePlayerLocalization.Z0010_PARENT_CHILDREN
                checkDescending.Visible = True
                checkDescending.Text = My.Resources.CubePlayerLocalization.Z0010_PARENT_CHILDREN_1 + " - POST"
                checkHierarchy.Visible = False
                txtValue.Visible = False
                txtValue.Value = 0.0

                LabelValue.Text = " "
                LabelMeasure.Text = " "

            Case 11 'OrderByABC
                ' OrderByABC shares the keyword "Order" with case 8; only FunctionItemName and the
                ' hidden measure inputs tell the two apart.
                mvarParserFunction.FunctionName = "Order"
                mvarParserFunction.FunctionItemName = "OrderByABC - " + My.Resources.CubePlayerLocalization.Z0007_FUNCTION_ORDER_BY_ABC

                TextBoxMeasure.Visible = False
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                checkAscending.Visible = True
                checkDescending.Visible = True
                checkHierarchy.Visible = True

                txtValue.Visible = False
                txtValue.Value = 0.0

                LabelValue.Text = " "
                LabelMeasure.Text = " "

            Case 12 'RemoveMembers
                ' Remove is built on the Filter keyword. The measure text box stays visible
                ' without its picker button, and the condition list is replaced below by one whose
                ' only real entry is NOT.
                mvarParserFunction.FunctionName = "Filter"
                mvarParserFunction.FunctionItemName = "Remove - " + My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = True
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False

                txtValue.Visible = False
                txtValue.Value = 0.0

                LabelValue.Text = " "
                LabelMeasure.Text = " "

            Case 15 'Generate
                mvarParserFunction.FunctionName = "Generate"
                mvarParserFunction.FunctionItemName = "Generate - " + My.Resources.CubePlayerLocalization.Z0011_FUNCTION_GENERATE

                ' Generate, Contribution and SubTotals take no extra argument, so every input and
                ' caption is hidden or blanked.
                TextBoxMeasure.Visible = False
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False

                txtValue.Visible = False
                txtValue.Value = 100.0

                LabelCondition.Text = " "
                LabelValue.Text = " "
                LabelMeasure.Text = " "

            Case 13 'Contribution
                mvarParserFunction.FunctionName = "Contribution"
                mvarParserFunction.FunctionItemName = "Contribution - " + My.Resources.CubePlayerLocalization.Z0011_FUNCTION_CONTRIBUTION

                TextBoxMeasure.Visible = False
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False

                txtValue.Visible = False
                txtValue.Value = 100.0

                LabelCondition.Text = " "
                LabelValue.Text = " "
                LabelMeasure.Text = " "

            Case 14 'SubTotals
                mvarParserFunction.FunctionName = "SubTotals"
                mvarParserFunction.FunctionItemName = "SubTotals - " + My.Resources.CubePlayerLocalization.Z0011_FUNCTION_SUBTOTALS

                TextBoxMeasure.Visible = False
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                checkAscending.Visible = False
                checkDescending.Visible = False
                checkHierarchy.Visible = False

                txtValue.Visible = False
                txtValue.Value = 100.0

                LabelCondition.Text = " "
                LabelValue.Text = " "
                LabelMeasure.Text = " "

            Case 18 'DDLevel
                mvarParserFunction.FunctionName = "DDLevel"
                mvarParserFunction.FunctionItemName = "DDLevel - " + My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL

                TextBoxMeasure.Visible = True
                ' DDLevel hides the measure and value captions through Visible instead of blanking
                ' their text as the other cases do.
                LabelMeasure.Visible = False
                LabelValue.Visible = False
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                txtValue.Visible = False
                txtValue.Value = 100.0

                ' Relabels GridMembers and LabelMembers with localized level texts, so the member
                ' grid is presented as the target level for the drill-down.
                GridMembers.SetData(0, 1, My.Resources.CubePlayerLocalization.Z0027_LEVEL)
                LabelMembers.Text = My.Resources.CubePlayerLocalization.Z0027_TO_THE_LEVEL
                LabelCondition.Text = " "

            Case 20 'DDMember
                mvarParserFunction.FunctionName = "DDMember"
                mvarParserFunction.FunctionItemName = "DDMember - " + My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_MEMBER

                ' The drill-down and drill-up member and set cases show the measure text box
                ' without its picker button and hide the value box.
                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                txtValue.Visible = False
                txtValue.Value = 100.0

                LabelCondition.Text = " "

            Case 19 'DDSet
                mvarParserFunction.FunctionName = "DDSet"
                mvarParserFunction.FunctionItemName = "DDSet - " + My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_SET

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                txtValue.Visible = False
                txtValue.Value = 100.0

                LabelCondition.Text = " "

            Case 21 'DUMember
                mvarParserFunction.FunctionName = "DUMember"
                mvarParserFunction.FunctionItemName = "DUMember - " + My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_MEMBER

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                txtValue.Visible = False
                txtValue.Value = 100.0

                LabelCondition.Text = " "

            Case 22 'DUSet
                mvarParserFunction.FunctionName = "DUSet"
                mvarParserFunction.FunctionItemName = "DUSet - " + My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_SET

                TextBoxMeasure.Visible = True
                ButtonSelectMeasure.Visible = False
                cmbCondition.Visible = False
                txtValue.Visible = False
                txtValue.Value = 100.0

                LabelCondition.Text = " "

        End Select

        ' The operator list is rebuilt on every selection, so a choice made in cmbCondition for
        ' one function never survives a switch to another.
        If ComboBoxFunction.SelectedIndex = 12 Then
            SetFunctionOperatorsComboBox_ForRemove()
            ' Index 6 is "NOT" in both lists, so Remove opens with NOT preselected and every other
            ' function opens with "Less than" at index 0.
            cmbCondition.SelectedIndex = 6
        Else
            SetFunctionOperatorsComboBox_ForOthers()
            cmbCondition.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Nine entries are added, the same count as the full list, with NOT in the same seventh
    ''' position; the blanks keep index 6 meaning NOT in both lists.
    ''' </summary>
    Private Sub SetFunctionOperatorsComboBox_ForRemove()
        cmbCondition.Items.Clear()

        cmbCondition.Items.Add("")
        cmbCondition.Items.Add("")
        cmbCondition.Items.Add("")
        cmbCondition.Items.Add("")
        cmbCondition.Items.Add("")
        cmbCondition.Items.Add("")
        cmbCondition.Items.Add("NOT")
        cmbCondition.Items.Add("")
        cmbCondition.Items.Add("")
    End Sub

    ''' <summary>
    ''' Entry positions matter, because SelectedFunction selects by index (0 and 6) rather than by
    ''' text; inserting or reordering entries shifts what those indexes select.
    ''' </summary>
    Private Sub SetFunctionOperatorsComboBox_ForOthers()
        cmbCondition.Items.Clear()

        cmbCondition.Items.Add("Less than")
        cmbCondition.Items.Add("Less or Equal to")
        cmbCondition.Items.Add("Equal to")
        cmbCondition.Items.Add("Equal or More than")
        cmbCondition.Items.Add("More than")
        cmbCondition.Items.Add("Different than")
        cmbCondition.Items.Add("NOT")
        cmbCondition.Items.Add("NOT IsEmpty")
        cmbCondition.Items.Add("NOT null")
    End Sub

    ''' <summary>
    ''' Prefers what the user typed and falls back to the control's Value. For example, Text "25"
    ''' converts and returns 25.0, while Text "abc" or "" fails the check and returns Value, such as
    ''' the 100 seeded for TopCount.
    ''' </summary>
    Private Function GetFunctionValue() As Double
        If Not txtValue.Text Is Nothing Then
            ' Text is passed as an Object whose runtime type is String, so IsNumericVariant takes
            ' its String branch.
            If IsNumericVariant(txtValue.Text) Then Return CDbl(txtValue.Text)
        End If
        Return CDbl(txtValue.Value)
    End Function

    ''' <summary>
    ''' Returns True only when the value's variant type is numeric or String and CDbl converts it. A
    ''' Double always passes IsNumeric, so success of the conversion is what decides. Any other
    ''' type, such as Boolean or Date, matches no Case and the function ends with its default result
    ''' of False.
    ''' </summary>
    Private Function IsNumericVariant(ByVal VariantValue As Object) As Boolean
        Try
            Select Case VarType(VariantValue)
                Case VariantType.Short, _
                VariantType.Integer, _
                VariantType.Single, _
                VariantType.Double, _
                VariantType.Currency, _
                VariantType.Decimal, _
                VariantType.Long
                    Dim Temp As Double = CDbl(VariantValue)
                    If IsNumeric(Temp) Then Return True
                Case VariantType.String
                    ' CDbl parses the string with the current culture's number format. A string it
                    ' cannot parse throws, and that lands in the Catch below rather than reaching
                    ' the Return.
                    Dim Temp As Double = CDbl(VariantValue)
                    If IsNumeric(Temp) Then Return True
            End Select
        Catch ex As Exception
            ' Setting the function's name to False returns False after any conversion failure, so
            ' callers see a plain False instead of an exception.
            IsNumericVariant = False
        End Try
    End Function

End Class
End Namespace
