' Fills the style editors from the CellStyle tagged on the selected tree node, so they start from
' that style's current values. The preview label, colour boxes, border width and enum combos take
' the style's own fields, and the header-length panel takes the table style's row or column header
' length.
Namespace Controls.MSOlap80.InteropAdomd

Partial Class QueryContextTableProperty

    ''' <summary>
    ''' Loads the editors from the selected node's style: the reverse of ApplayModifications. The
    ''' combos hold the member names of their enums (filled here on first use), since
    ''' ApplayModifications parses them back with Enum.Parse. The header-length panel shows for
    ''' the row and column header styles only.
    ''' </summary>
    Private Sub InitialiseSelectedItem()
        ' Nodes without a CellStyle tag leave the editors as they are.
        If SelectedNode Is Nothing OrElse Not TypeOf SelectedNode.Tag Is C1.Win.C1FlexGrid.CellStyle Then Exit Sub
        Dim style As C1.Win.C1FlexGrid.CellStyle = SelectedStyle

        Me.LabelPreviewHeader.Font = style.Font
        Me.LabelPreviewHeader.BackColor = style.BackColor
        Me.LabelPreviewHeader.ForeColor = style.ForeColor
        Me.LabelPreviewHeader.TextAlign = TextAlignEnumToContentAlignment(style.TextAlign)
        Me.TextBoxBorderColorHeader.BackColor = style.Border.Color
        Me.TextBoxBackColorHeader.BackColor = style.BackColor
        Me.TextBoxForeColorHeader.BackColor = style.ForeColor
        If style.Font IsNot Nothing Then Me.lblFont.Text = style.Font.Name
        Me.GBSelectedStyle.Caption = SelectedNode.Text
        ' Clamped because NumericUpDown.Value throws outside Minimum..Maximum; for example, a
        ' width of 12 with a maximum of 10 shows 10.
        Me.numBorderWidth.Value = System.Math.Max(Me.numBorderWidth.Minimum, System.Math.Min(Me.numBorderWidth.Maximum, style.Border.Width))

        SelectEnumName(Me.cmbBorderStyle, GetType(C1.Win.C1FlexGrid.BorderStyleEnum), style.Border.Style)
        SelectEnumName(Me.cmbBorderDirection, GetType(C1.Win.C1FlexGrid.BorderDirEnum), style.Border.Direction)
        SelectEnumName(Me.cmbTextDirection, GetType(C1.Win.C1FlexGrid.TextDirectionEnum), style.TextDirection)
        SelectEnumName(Me.cmbTextEffect, GetType(C1.Win.C1FlexGrid.TextEffectEnum), style.TextEffect)
        SelectEnumName(Me.cmbTextTrimming, GetType(System.Drawing.StringTrimming), style.Trimming)

        ' -1 marks a style with no header length and hides the panel. 0 means all text is shown,
        ' and a positive value is the count of leading characters kept.
        Dim MyLength As Integer = -1
        If style.Name = "TableRowHeaderStyle" Then MyLength = mvarIQueryGridSyle.IQueryTableStyle.QueryTableRowHeaderLength
        If style.Name = "TableColumnHeaderStyle" Then MyLength = mvarIQueryGridSyle.IQueryTableStyle.QueryTableColumnHeaderLength
        Me.pnlHeaderText.Visible = MyLength >= 0
        If MyLength >= 0 Then
            Me.RBShowAllText.Checked = MyLength = 0
            Me.RBShowFirst.Checked = MyLength > 0
            ' Clamped into the control's range like the border width.
            If MyLength > 0 Then Me.numTrimChars.Value = System.Math.Max(Me.numTrimChars.Minimum, System.Math.Min(Me.numTrimChars.Maximum, MyLength))
        End If
    End Sub

    Private Shared Sub SelectEnumName(ByVal MyCombo As ComboBox, ByVal MyEnumType As Type, ByVal MyValue As Object)
        ' Filled only on the first call for each combo; later calls just select.
        If MyCombo.Items.Count = 0 Then MyCombo.Items.AddRange(System.Enum.GetNames(MyEnumType))
        ' A name not found in the list gives index -1, which leaves no item selected.
        MyCombo.SelectedIndex = MyCombo.FindStringExact(System.Enum.GetName(MyEnumType, MyValue))
    End Sub

End Class

End Namespace
