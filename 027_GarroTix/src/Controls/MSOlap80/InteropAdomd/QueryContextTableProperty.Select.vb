' Handles the style editor's buttons. The font and colour dialogs change the preview label and the
' colour boxes. Apply and Reset push the selected tree node's style out or reload it. Save, Set as
' default and Load swap a QueryTableSetting with the handler of the PropertyChanged event, whose
' ByRef data argument carries the setting both ways. If the handler gives back nothing usable, the
' click simply ends. Loading applies the setting to the grid style before the editors are rebuilt
' from it.
Namespace Controls.MSOlap80.InteropAdomd

Partial Class QueryContextTableProperty

    ''' <summary>
    ''' The editors' Select buttons: the font and colour dialogs start from the preview's values and
    ''' give it the chosen one (ApplayModifications reads the preview, the border colour from its box).
    ''' </summary>
    Private Sub OnSelectFont(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectFontHeader.Click
        ' The dialog is seeded with the preview's font so it opens on the style being edited; if
        ' the user cancels, neither the preview nor lblFont changes.
        DialogSelectFont.Font = LabelPreviewHeader.Font
        If DialogSelectFont.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        LabelPreviewHeader.Font = DialogSelectFont.Font
        ' lblFont shows only the family name, so size and weight are visible only in the preview.
        lblFont.Text = DialogSelectFont.Font.Name
    End Sub

    Private Sub OnSelectColor(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSelectbackColorHeader.Click, LabelSelectForeColorHeader.Click, LabelSelectBorderColorHeader.Click
        ' Any sender other than the back and fore labels falls through to the border box; for
        ' example, LabelSelectBorderColorHeader picks TextBoxBorderColorHeader. The boxes are
        ' Labels whose BackColor holds the chosen colour.
        Dim MyBox As Label = If(sender Is LabelSelectbackColorHeader, TextBoxBackColorHeader, If(sender Is LabelSelectForeColorHeader, TextBoxForeColorHeader, TextBoxBorderColorHeader))
        DialogSelectColor.Color = MyBox.BackColor
        If DialogSelectColor.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        MyBox.BackColor = DialogSelectColor.Color
        ' A border colour only updates its box, while back and fore colours also go to the preview
        ' at once.
        If sender Is LabelSelectbackColorHeader Then LabelPreviewHeader.BackColor = DialogSelectColor.Color
        If sender Is LabelSelectForeColorHeader Then LabelPreviewHeader.ForeColor = DialogSelectColor.Color
    End Sub

    ''' <summary>Apply writes the editors into the selected style and the grid; Reset reloads them from it.</summary>
    Private Sub OnLabelApplyHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelApplyHeader.Click
        ' With no selected node, the null-conditional gives Nothing and the type test fails, so
        ' nothing is applied. The same happens when the node's Tag is not a CellStyle.
        If TypeOf SelectedNode?.Tag Is C1.Win.C1FlexGrid.CellStyle Then ApplayStyle()
    End Sub

    Private Sub OnLabelResetHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelResetHeader.Click
        InitialiseSelectedItem()
    End Sub

    ''' <summary>
    ''' Options: Save (as a named style) and Set as default ask the handler for the table style to
    ''' write, which takes the result's styles; Load applies the chosen style as Load Existing does.
    ''' </summary>
    Private Sub OnLabelSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSave.Click, TSSave.Click, LabelDefault.Click
        Dim MyData As Object = Nothing
        ' MyData is passed ByRef and the handler answers by placing a QueryTableSetting in it.
        ' LabelSave and TSSave both raise SaveStyle; only LabelDefault raises DefaultStyle.
        RaiseEvent PropertyChanged(Me, If(sender Is LabelDefault, PropertyEnum.DefaultStyle, PropertyEnum.SaveStyle), MyData)
        Dim MySetting As Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting = TryCast(MyData, Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting)
        ' If the handler leaves MyData as Nothing or puts another type in it, nothing is written.
        If MySetting Is Nothing Then Exit Sub
        ' The handler's setting object is filled in place from the current table style, including
        ' the row and column header trim lengths.
        With mvarIQueryGridSyle.IQueryTableStyle
            MySetting.QueryStyleType_Table = .QueryStyleType_Table
            MySetting.QueryAverageBottomStyle = .QueryAverageBottomStyle
            MySetting.QueryAverageRightBottomStyle = .QueryAverageRightBottomStyle
            MySetting.QueryAverageRightStyle = .QueryAverageRightStyle
            MySetting.QueryDifferenceBottomStyle = .QueryDifferenceBottomStyle
            MySetting.QueryDifferenceRightBottomStyle = .QueryDifferenceRightBottomStyle
            MySetting.QueryDifferenceRightStyle = .QueryDifferenceRightStyle
            MySetting.QueryMaxStyle = .QueryMaxStyle
            MySetting.QueryMinStyle = .QueryMinStyle
            MySetting.QueryPercentInSeriesBottomStyle = .QueryPercentInSeriesBottomStyle
            MySetting.QueryPercentInSeriesRightBottomStyle = .QueryPercentInSeriesRightBottomStyle
            MySetting.QueryPercentInSeriesRightStyle = .QueryPercentInSeriesRightStyle
            MySetting.QueryPercentInSetBottomStyle = .QueryPercentInSetBottomStyle
            MySetting.QueryPercentInSetRightBottomStyle = .QueryPercentInSetRightBottomStyle
            MySetting.QueryPercentInSetRightStyle = .QueryPercentInSetRightStyle
            MySetting.QueryRankBottomStyle = .QueryRankBottomStyle
            MySetting.QueryRankRightBottomStyle = .QueryRankRightBottomStyle
            MySetting.QueryRankRightStyle = .QueryRankRightStyle
            MySetting.QuerySumsBottomStyle = .QuerySumsBottomStyle
            MySetting.QuerySumsRightBottomStyle = .QuerySumsRightBottomStyle
            MySetting.QuerySumsRightStyle = .QuerySumsRightStyle
            MySetting.QueryTableColumnHeaderStyle = .QueryTableColumnHeaderStyle
            MySetting.QueryTableDataStyle = .QueryTableDataStyle
            MySetting.QueryTableEmptyAreaStyle = .QueryTableEmptyAreaStyle
            MySetting.QueryTableExtraColumnHeaderStyle = .QueryTableExtraColumnHeaderStyle
            MySetting.QueryTableExtraRowHeaderStyle = .QueryTableExtraRowHeaderStyle
            MySetting.QueryTableRowHeaderStyle = .QueryTableRowHeaderStyle
            MySetting.QuerySubtotalStyle = .QuerySubtotalStyle
            MySetting.QueryTableRowHeaderLength = .QueryTableRowHeaderLength
            MySetting.QueryTableColumnHeaderLength = .QueryTableColumnHeaderLength
        End With
    End Sub

    Private Sub OnLabelLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelLoad.Click
        Dim MyData As Object = Nothing
        RaiseEvent PropertyChanged(Me, PropertyEnum.LoadStyle, MyData)
        ' TypeOf is False for Nothing, so an unanswered load leaves the grid and the editors
        ' untouched.
        If Not TypeOf MyData Is Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting Then Exit Sub
        mvarIQueryGridSyle.SetTableStyle(CType(MyData, Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting), True)
        ' The editors are rebuilt only after the setting is applied, so they show the loaded style
        ' rather than the previous one.
        InitialiseControlState(mvarIQueryGridSyle)
    End Sub

End Class

End Namespace
