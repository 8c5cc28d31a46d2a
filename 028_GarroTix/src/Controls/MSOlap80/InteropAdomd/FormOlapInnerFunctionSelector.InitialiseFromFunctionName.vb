' Prepares the dialog for picking an inner set function and its arguments. InitialiseControls is
' the entry point: it localizes captions, resets mvarParserFunction, calls PrepareFunctions,
' preselects a ComboBoxFunction entry from a function name, fills cmbCondition, rebuilds the empty
' members grid, picks a measure and sets txtValue formats from it, and calls SelectedFunction
' last. The selected measure object travels in TextBoxMeasure.Tag. The two SetTxtValueFormats
' overloads hold the same mapping, one for Measure and one for QueryMeasure. The two cmbCondition
' fillers keep nine positions so that an index means the same operator in both lists.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Maps the measure's FormatString onto txtValue: "CURRENCY" and "STANDARD", compared
    ''' case-insensitively, become "c" and "#,##0.00", and any other string is used verbatim as the
    ''' display format. The edit format gets a trailing % when the string contains "%" or equals "p"
    ''' or "percent" in any case. For example "Percent" is kept as the display format and gets the
    ''' percent edit format. NullText is "0" on both branches.
    ''' </summary>
    Private Sub SetTxtValueFormats(ByVal mm As Measure)
        If mm.FormatString.ToUpper = "CURRENCY" Then
            txtValue.DisplayFormat.CustomFormat = "c"
        ElseIf mm.FormatString.ToUpper = "STANDARD" Then
            txtValue.DisplayFormat.CustomFormat = "#,##0.00"
        Else
            txtValue.DisplayFormat.CustomFormat = mm.FormatString
        End If
        If (mm.FormatString.Contains("%") Or mm.FormatString.ToLower = "p" Or mm.FormatString.ToLower = "percent") Then
            txtValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########%"
            txtValue.DisplayFormat.NullText = "0"
        Else
            txtValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########"
            txtValue.DisplayFormat.NullText = "0"
        End If
    End Sub
    ''' <summary>
    ''' Same mapping as the Measure overload, applied to a QueryMeasure; any change to one overload
    ''' should be made to the other.
    ''' </summary>
    Private Sub SetTxtValueFormats(ByVal mm As QueryMeasure)
        If mm.FormatString.ToUpper = "CURRENCY" Then
            txtValue.DisplayFormat.CustomFormat = "c"
        ElseIf mm.FormatString.ToUpper = "STANDARD" Then
            txtValue.DisplayFormat.CustomFormat = "#,##0.00"
        Else
            txtValue.DisplayFormat.CustomFormat = mm.FormatString
        End If
        If (mm.FormatString.Contains("%") Or mm.FormatString.ToLower = "p" Or mm.FormatString.ToLower = "percent") Then
            txtValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########%"
            txtValue.DisplayFormat.NullText = "0"
        Else
            txtValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########"
            txtValue.DisplayFormat.NullText = "0"
        End If
    End Sub

    ''' <summary>
    ''' MyFunction is matched upper-cased against both the English function name and its localized
    ''' caption, so "topsum" selects index 2. An empty MyFunction leaves the name "TopCount". A
    ''' non-empty MyFunctionName then replaces the name and locks it.
    ''' </summary>
    Private Sub InitialiseControls(Optional ByVal MyFunction As String = "", Optional ByVal MyFunctionName As String = "")
        ' A failing resource lookup abandons the remaining caption assignments in this block
        ' silently, but initialisation carries on.
        Try

            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_OLAP_FUNCTION_SELECTOR_CAPTION

            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_OLAP_FUNCTION_SELECTOR_TITLE
            LabelApply.Text = My.Resources.CubePlayerLocalization.ELEMENT_APPLY_THIS_FUNCTION
            LabelCondition.Text = My.Resources.CubePlayerLocalization.ELEMENT_CONDITION
            LabelMembers.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_MEMBERS
            LabelMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_ON_MEASURE
            LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            LabelValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_WITH_VALUE

            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonAddFromClipboard.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_PASTE
            ButtonAddMembers.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_ADD
            ButtonRemoveMembers.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_REMOVE
            ButtonSelectMeasure.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_SELECT
            checkAscending.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_ASC
            checkDescending.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_DESC
            checkHierarchy.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_HIERARCHICAL

        Catch ex As Exception
        End Try

        ' A new CPInnerFunction is created before PrepareFunctions runs, and the index selection
        ' below acts on the combo as it stands after that call.
        mvarParserFunction = New CPInnerFunction
        PrepareFunctions()

        ' Defaults to the first entry only when the combo has items, so an empty list is left
        ' unselected.
        If ComboBoxFunction.Items.Count > 0 Then ComboBoxFunction.SelectedIndex = 0

        If MyFunction <> "" Then

            ' The indices are not in name order: Isolate is 13, DDSet is 18 before DDMember at 19,
            ' and Item(n) is 22. They assume this fixed item order in ComboBoxFunction.
            Select Case MyFunction.ToUpper
                Case "TopCount".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT.ToUpper
                    ComboBoxFunction.SelectedIndex = 0
                Case "TopPercent".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT.ToUpper
                    ComboBoxFunction.SelectedIndex = 1
                Case "TopSum".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM.ToUpper
                    ComboBoxFunction.SelectedIndex = 2
                Case "BottomCount".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT.ToUpper
                    ComboBoxFunction.SelectedIndex = 3
                Case "BottomPercent".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT.ToUpper
                    ComboBoxFunction.SelectedIndex = 4
                Case "BottomSum".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM.ToUpper
                    ComboBoxFunction.SelectedIndex = 5
                Case "Head".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD.ToUpper
                    ComboBoxFunction.SelectedIndex = 6
                Case "Tail".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL.ToUpper
                    ComboBoxFunction.SelectedIndex = 7
                ' The localized form of Item(n) is its caption followed by " - ITEM(N)", because
                ' both sides are upper-cased.
                Case "Item(n)".ToUpper, My.Resources.CubePlayerLocalization.Z0075_Item_n.ToUpper & " - Item(n)".ToUpper
                    ComboBoxFunction.SelectedIndex = 22
                Case "Order".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER.ToUpper
                    ComboBoxFunction.SelectedIndex = 8
                Case "Filter".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER.ToUpper
                    ComboBoxFunction.SelectedIndex = 9
                Case "Hierarchize".ToUpper, My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize.ToUpper
                    ComboBoxFunction.SelectedIndex = 10
                Case "OrderByABC".ToUpper, My.Resources.CubePlayerLocalization.Z0007_FUNCTION_ORDER_BY_ABC.ToUpper
                    ComboBoxFunction.SelectedIndex = 11
                Case "Remove".ToUpper, My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE.ToUpper
                    ComboBoxFunction.SelectedIndex = 12
                Case "NonEmpty".ToUpper, My.Resources.CubePlayerLocalization.Z0025_NONEMPTY.ToUpper
                    ComboBoxFunction.SelectedIndex = 14
                Case "VisualTotals".ToUpper, My.Resources.CubePlayerLocalization.Z0032_VISUALTOTALS.ToUpper
                    ComboBoxFunction.SelectedIndex = 15
                Case "ParallelPeriods".ToUpper, My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS.ToUpper
                    ComboBoxFunction.SelectedIndex = 16
                Case "DDLevel".ToUpper, My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL.ToUpper
                    ComboBoxFunction.SelectedIndex = 17
                Case "DDMember".ToUpper, My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_MEMBER.ToUpper
                    ComboBoxFunction.SelectedIndex = 19
                Case "DDSet".ToUpper, My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_SET.ToUpper
                    ComboBoxFunction.SelectedIndex = 18
                Case "Isolate".ToUpper, My.Resources.CubePlayerLocalization.Z0032_ISOLATE.ToUpper
                    ComboBoxFunction.SelectedIndex = 13

                Case "DUMember".ToUpper, My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_MEMBER.ToUpper
                    ComboBoxFunction.SelectedIndex = 20
                Case "DUSet".ToUpper, My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_SET.ToUpper
                    ComboBoxFunction.SelectedIndex = 21
                ' An unrecognised name falls back to the first function. txtName still receives
                ' the unrecognised text.
                Case Else
                    ComboBoxFunction.SelectedIndex = 0
            End Select
            ' The name box gets MyFunction with its original casing, not the upper-cased form used
            ' for matching.
            txtName.Text = MyFunction
        Else
            txtName.Text = "TopCount"
        End If

        Dim FilterFunctionCaption As String = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER.ToUpper
        ' An explicit function name takes precedence over the name derived from MyFunction and
        ' cannot be edited.
        If MyFunctionName <> "" Then
            txtName.Text = MyFunctionName
            txtName.ReadOnly = True
        End If

        Try
            ' Remove (12) and Isolate (13) support only the NOT condition, so they get the list
            ' with blanks and select position 6. The other functions get the full operator list
            ' and no selection.
            If ComboBoxFunction.SelectedIndex = 12 Or ComboBoxFunction.SelectedIndex = 13 Then
                SetFunctionOperatorsComboBox_ForRemove()
                cmbCondition.SelectedIndex = 6
            Else
                SetFunctionOperatorsComboBox_ForOthers()
            End If
        Catch ex As Exception
            Dim s As String = ""
        End Try

        'init members grid
        Try
            ' Styles are cleared and recreated on each call, and Redraw is off during the rebuild
            ' so the grid is not repainted half-built.
            With GridMembers

                'create grid styles - Fixed rows & cols
                .Styles.Clear()
                Dim myFixedRowStyle As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("FixedRow")
                myFixedRowStyle.Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Regular)
                myFixedRowStyle.BackColor = System.Drawing.Color.DarkBlue
                myFixedRowStyle.ForeColor = System.Drawing.Color.White
                myFixedRowStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                Dim myFixedColStyle As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("FixedCol")
                myFixedColStyle.Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Regular)
                myFixedColStyle.BackColor = System.Drawing.Color.DarkBlue
                myFixedColStyle.ForeColor = System.Drawing.Color.White
                myFixedColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                'col styles - x-axis (default data style)
                Dim myCellStyle As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("XAxisCol")
                myCellStyle.Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Regular)
                myCellStyle.BackColor = System.Drawing.Color.White
                myCellStyle.ForeColor = System.Drawing.Color.Black
                myCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                'init grid size = reset the grid

                .Redraw = False

                ' Setting the row and column counts and fixed counts to zero before Clear discards
                ' all earlier content and layout.
                .Rows.Count = 0
                .Rows.Fixed = 0
                .Cols.Count = 0
                .Cols.Fixed = 0

                .Clear()
                .Styles.EmptyArea.BackColor = System.Drawing.Color.FromArgb(255, 193, 219, 255)

                'set-up grid size
                .Rows.Count = 1
                ' The result is a header row only: a fixed number column 30 pixels wide and one
                ' member column 280 pixels wide, with no data rows.
                .Cols.Count = 2
                .Rows.Fixed = 1
                .Cols.Fixed = 1
                .Cols(0).Width = 30
                .Cols(1).Width = 280

                'apply styles
                .Rows(0).Style = myFixedRowStyle
                .Cols(0).Style = myFixedColStyle
                .Cols(1).Style = myCellStyle

                'populate headers
                .Item(0, 0) = "No"
                ' The member column header is localized while the number column header stays "No".
                .Item(0, 1) = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_MEMBERS

                .Redraw = True
            End With
        Catch ex As Exception
        End Try

        ' With no measures available, the method returns here, and SelectedFunction is not called
        ' either.
        If MeasuresByCaption Is Nothing Then Exit Sub
        If MeasuresByCaption.Count <= 0 Then Exit Sub

        ' On the first run a preset measure wins. Its caption is shown and the object is kept in
        ' Tag for later use.
        If MojMeasure IsNot Nothing AndAlso IsFirstRun Then
            TextBoxMeasure.Text = MojMeasure.Caption
            TextBoxMeasure.Tag = MojMeasure
        End If

        ' When no measure was preset, the first entry of mvarQueryMeasures is used. In both
        ' branches Tag is cast to Measure, so the Measure overload of SetTxtValueFormats is the
        ' one called.
        If TextBoxMeasure.Text = "" Then
            TextBoxMeasure.Text = mvarQueryMeasures.Item(0).MemberCaption
            TextBoxMeasure.Tag = mvarQueryMeasures.Item(0)
            If TextBoxMeasure.Tag IsNot Nothing Then
                Dim mm = CType(TextBoxMeasure.Tag, Measure)
                SetTxtValueFormats(mm)
            End If
        Else
            If TextBoxMeasure.Tag IsNot Nothing Then
                Dim mm = CType(TextBoxMeasure.Tag, Measure)
                SetTxtValueFormats(mm)
            End If
        End If
        ' Runs last, after the function, the condition list and the value formats are in place.
        SelectedFunction()
    End Sub

    ''' <summary>
    ''' Nine entries with only position 6 filled ("NOT"), matching the position of "NOT" in the full
    ''' list so that cmbCondition index 6 means NOT for every function.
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
    ''' The order here fixes the meaning of each cmbCondition index: 0 is "Less than" through 5
    ''' "Different than", 6 "NOT", 7 "NOT IsEmpty" and 8 "NOT null".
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
    ''' Shows or hides the members grid together with its add and remove buttons, so the buttons are
    ''' never visible without the grid.
    ''' </summary>
    Private Sub SetGridmembersVisible(ByVal IsVisible As Boolean)
        Me.GridMembers.Visible = IsVisible
        Me.ButtonAddMembers.Visible = IsVisible
        Me.ButtonRemoveMembers.Visible = IsVisible
    End Sub

End Class
End Namespace
