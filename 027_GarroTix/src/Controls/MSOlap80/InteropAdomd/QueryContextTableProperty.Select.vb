Namespace Controls.MSOlap80.InteropAdomd

Partial Class QueryContextTableProperty

    ''' <summary>
    ''' The editors' Select buttons: the font and colour dialogs start from the preview's values and
    ''' give it the chosen one (ApplayModifications reads the preview, the border colour from its box).
    ''' </summary>
    Private Sub OnSelectFont(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectFontHeader.Click
        DialogSelectFont.Font = LabelPreviewHeader.Font
        If DialogSelectFont.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        LabelPreviewHeader.Font = DialogSelectFont.Font
        lblFont.Text = DialogSelectFont.Font.Name
    End Sub

    Private Sub OnSelectColor(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectbackColorHeader.Click, LabelSelectForeColorHeader.Click, LabelSelectBorderColorHeader.Click
        Dim MyBox As Label = If(sender Is LabelSelectbackColorHeader, TextBoxBackColorHeader, If(sender Is LabelSelectForeColorHeader, TextBoxForeColorHeader, TextBoxBorderColorHeader))
        DialogSelectColor.Color = MyBox.BackColor
        If DialogSelectColor.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        MyBox.BackColor = DialogSelectColor.Color
        If sender Is LabelSelectbackColorHeader Then LabelPreviewHeader.BackColor = DialogSelectColor.Color
        If sender Is LabelSelectForeColorHeader Then LabelPreviewHeader.ForeColor = DialogSelectColor.Color
    End Sub

    ''' <summary>Apply writes the editors into the selected style and the grid; Reset reloads them from it.</summary>
    Private Sub OnLabelApplyHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelApplyHeader.Click
        If TypeOf SelectedNode?.Tag Is C1.Win.C1FlexGrid.CellStyle Then ApplayStyle()
    End Sub

    Private Sub OnLabelResetHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelResetHeader.Click
        InitialiseSelectedItem()
    End Sub

End Class

End Namespace
