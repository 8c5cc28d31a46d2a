' Applies a master table style to the query grid, keeps the header preview and trim options in
' step with their controls, and assigns toolbar and label icons from the shared 16-pixel image
' list. The import path raises PropertyChanged, reads back the setting in oArg, copies its style
' strings into mvarIQueryGridSyle.IQueryTableStyle, and then parses those stored strings into the
' matching named styles of the C1FlexGrid. The grid's redraw is suspended while that happens. The
' alignment combo and the two radio buttons act only on the preview label and the trim-count
' control.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid
Imports System.Drawing


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryContextTableProperty
    Inherits System.Windows.Forms.UserControl
    Implements ILocalization

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' SetButtonIcons reads images from this list by position, so it must hold at least 169 images;
    ''' a shorter list makes that method stop at the first index that is out of range.
    ''' </summary>
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
#End Region

#Region "Private Implimentation"
    ''' <summary>
    ''' Handles a click on LabelImportMaster by copying every style of the chosen master setting
    ''' into the table style, pushing those strings into the grid's named styles, repainting and
    ''' resizing columns, and then enabling LabelApplyHeader.
    ''' </summary>
    Private Sub OnLabelImportMaster(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelImportMaster.Click
        ' Column counter for the auto-size loop further down.
        Dim Index As Integer
        Dim oArg As Object = Nothing
        ' oArg starts as Nothing and is read back after the event, so the import goes ahead only
        ' when the event leaves a setting object in it.
        RaiseEvent PropertyChanged(Me, PropertyEnum.ImportMaster, oArg)
        Dim oQueryTableSetting As QueryTableSetting
        If oArg Is Nothing Then Exit Sub
        ' This compares exact runtime types, so an object of a class derived from
        ' QueryTableSetting is also rejected and the method quietly does nothing.
        If Not oArg.GetType Is GetType(QueryTableSetting) Then Exit Sub
        oQueryTableSetting = CType(oArg, QueryTableSetting)
        ' The values are stored on IQueryTableStyle first because the grid step below reads them
        ' back from there and not from oQueryTableSetting.
        mvarIQueryGridSyle.IQueryTableStyle.QueryStyleType_Table = oQueryTableSetting.QueryStyleType_Table
        mvarIQueryGridSyle.IQueryTableStyle.QueryAverageBottomStyle = oQueryTableSetting.QueryAverageBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryAverageBottomStyle = oQueryTableSetting.QueryAverageBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryAverageRightBottomStyle = oQueryTableSetting.QueryAverageRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryAverageRightStyle = oQueryTableSetting.QueryAverageRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceBottomStyle = oQueryTableSetting.QueryDifferenceBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceRightBottomStyle = oQueryTableSetting.QueryDifferenceRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceRightStyle = oQueryTableSetting.QueryDifferenceRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryMaxStyle = oQueryTableSetting.QueryMaxStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryMinStyle = oQueryTableSetting.QueryMinStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesBottomStyle = oQueryTableSetting.QueryPercentInSeriesBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesRightBottomStyle = oQueryTableSetting.QueryPercentInSeriesRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesRightStyle = oQueryTableSetting.QueryPercentInSeriesRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetBottomStyle = oQueryTableSetting.QueryPercentInSetBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetRightBottomStyle = oQueryTableSetting.QueryPercentInSetRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetRightStyle = oQueryTableSetting.QueryPercentInSetRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryRankBottomStyle = oQueryTableSetting.QueryRankBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryRankRightBottomStyle = oQueryTableSetting.QueryRankRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryRankRightStyle = oQueryTableSetting.QueryRankRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QuerySumsBottomStyle = oQueryTableSetting.QuerySumsBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QuerySumsRightBottomStyle = oQueryTableSetting.QuerySumsRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QuerySumsRightStyle = oQueryTableSetting.QuerySumsRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableColumnHeaderStyle = oQueryTableSetting.QueryTableColumnHeaderStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableDataStyle = oQueryTableSetting.QueryTableDataStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableEmptyAreaStyle = oQueryTableSetting.QueryTableEmptyAreaStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableExtraColumnHeaderStyle = oQueryTableSetting.QueryTableExtraColumnHeaderStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableExtraRowHeaderStyle = oQueryTableSetting.QueryTableExtraRowHeaderStyle
        ' The results mode is stored with the styles but no grid style is parsed from it in this
        ' method.
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableResultsMode = oQueryTableSetting.QueryTableResultsMode
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableRowHeaderStyle = oQueryTableSetting.QueryTableRowHeaderStyle
        mvarIQueryGridSyle.IQueryTableStyle.QuerySubtotalStyle = oQueryTableSetting.QuerySubtotalStyle
        ' If any step in this block throws, the grid update is ended, the error is shown, and the
        ' later steps do not run, including enabling LabelApplyHeader.
        Dim moGrid As C1FlexGrid = Nothing
        Try
            ' The grid is taken from mvarIQueryGridSyle each time, so the styles land on whatever
            ' grid it holds when the click happens.
            moGrid = mvarIQueryGridSyle.GridQueryControl
            ' Redraw stays suspended from here until EndUpdate runs, either after the column loop
            ' or in the Catch block, so the many style changes produce one repaint.
            moGrid.BeginUpdate()
            ' Each named style is parsed only if the grid already defines it, so a grid that lacks
            ' a name skips that style silently and does not throw. ParseString applies the stored
            ' style definition text to that CellStyle.
            If Not moGrid.Styles("TableColumnHeaderStyle") Is Nothing Then moGrid.Styles("TableColumnHeaderStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableColumnHeaderStyle)
            If Not moGrid.Styles("TableRowHeaderStyle") Is Nothing Then moGrid.Styles("TableRowHeaderStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableRowHeaderStyle)
            If Not moGrid.Styles("DataStyle") Is Nothing Then moGrid.Styles("DataStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableDataStyle)
            If Not moGrid.Styles("TableExtraColumnHeaderStyle") Is Nothing Then moGrid.Styles("TableExtraColumnHeaderStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableExtraColumnHeaderStyle)
            If Not moGrid.Styles("TableExtraRowHeaderStyle") Is Nothing Then moGrid.Styles("TableExtraRowHeaderStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableExtraRowHeaderStyle)
            If Not moGrid.Styles("EmptyArea") Is Nothing Then moGrid.Styles("EmptyArea").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableEmptyAreaStyle)
            If Not moGrid.Styles("QueryPercentInSeriesBottomStyle") Is Nothing Then moGrid.Styles("QueryPercentInSeriesBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesBottomStyle)
            If Not moGrid.Styles("QueryPercentInSeriesRightBottomStyle") Is Nothing Then moGrid.Styles("QueryPercentInSeriesRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesRightBottomStyle)
            If Not moGrid.Styles("QueryPercentInSeriesRightStyle") Is Nothing Then moGrid.Styles("QueryPercentInSeriesRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesRightStyle)
            If Not moGrid.Styles("QueryPercentInSetBottomStyle") Is Nothing Then moGrid.Styles("QueryPercentInSetBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetBottomStyle)
            If Not moGrid.Styles("QueryPercentInSetRightBottomStyle") Is Nothing Then moGrid.Styles("QueryPercentInSetRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetRightBottomStyle)
            If Not moGrid.Styles("QueryPercentInSetRightStyle") Is Nothing Then moGrid.Styles("QueryPercentInSetRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetRightStyle)
            If Not moGrid.Styles("QuerySumsBottomStyle") Is Nothing Then moGrid.Styles("QuerySumsBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QuerySumsBottomStyle)
            If Not moGrid.Styles("QuerySumsRightBottomStyle") Is Nothing Then moGrid.Styles("QuerySumsRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QuerySumsRightBottomStyle)
            If Not moGrid.Styles("QuerySumsRightStyle") Is Nothing Then moGrid.Styles("QuerySumsRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QuerySumsRightStyle)
            If Not moGrid.Styles("QueryMaxStyle") Is Nothing Then moGrid.Styles("QueryMaxStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryMaxStyle)
            If Not moGrid.Styles("QueryMinStyle") Is Nothing Then moGrid.Styles("QueryMinStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryMinStyle)
            If Not moGrid.Styles("QueryAverageBottomStyle") Is Nothing Then moGrid.Styles("QueryAverageBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryAverageBottomStyle)
            If Not moGrid.Styles("QueryAverageRightBottomStyle") Is Nothing Then moGrid.Styles("QueryAverageRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryAverageRightBottomStyle)
            If Not moGrid.Styles("QueryAverageRightStyle") Is Nothing Then moGrid.Styles("QueryAverageRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryAverageRightStyle)
            If Not moGrid.Styles("QueryRankBottomStyle") Is Nothing Then moGrid.Styles("QueryRankBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryRankBottomStyle)
            If Not moGrid.Styles("QueryRankRightBottomStyle") Is Nothing Then moGrid.Styles("QueryRankRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryRankRightBottomStyle)
            If Not moGrid.Styles("QueryRankRightStyle") Is Nothing Then moGrid.Styles("QueryRankRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryRankRightStyle)
            If Not moGrid.Styles("QueryDifferenceBottomStyle") Is Nothing Then moGrid.Styles("QueryDifferenceBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceBottomStyle)
            If Not moGrid.Styles("QueryDifferenceRightBottomStyle") Is Nothing Then moGrid.Styles("QueryDifferenceRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceRightBottomStyle)
            If Not moGrid.Styles("QueryDifferenceRightStyle") Is Nothing Then moGrid.Styles("QueryDifferenceRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceRightStyle)
            If Not moGrid.Styles("QuerySubtotalStyle") Is Nothing Then moGrid.Styles("QuerySubtotalStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QuerySubtotalStyle)
            ' QuerySubtotalStyle1 is given the same string as QuerySubtotalStyle, so both subtotal
            ' styles in the grid end up looking the same.
            If Not moGrid.Styles("QuerySubtotalStyle1") Is Nothing Then moGrid.Styles("QuerySubtotalStyle1").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QuerySubtotalStyle)
            ' RepaintGrid runs after all styles are parsed and before the columns are sized, so
            ' the widths below are measured on the repainted content.
            gridSyle.TableResult.RepaintGrid(mvarIQueryGridSyle.GridQueryControl, "")
            ' The loop covers every column from index 0, fixed columns included. A grid with no
            ' columns skips it, because Count - 1 is then -1.
            For Index = 0 To moGrid.Cols.Count - 1
                moGrid.AutoSizeCol(Index)
            Next
            moGrid.EndUpdate()
            ' Clearing moGrid right after EndUpdate means that if InitialiseSelectedItem or the
            ' Enabled assignment throws, the Catch block does not call EndUpdate a second time.
            moGrid = Nothing
            ' This runs only after the grid has been fully updated, so the selected item is
            ' initialised against the imported styles.
            InitialiseSelectedItem()
            ' Applying the header becomes possible only after a successful import; any exception
            ' earlier in the Try leaves LabelApplyHeader as it was.
            LabelApplyHeader.Enabled = True
        Catch ex As Exception
            ' moGrid is still Nothing if reading GridQueryControl failed, and it was cleared after
            ' a normal EndUpdate, so EndUpdate runs here only when the failure came while redraw
            ' was suspended.
            If Not moGrid Is Nothing Then moGrid.EndUpdate()
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Disables the trim-character count when "show all text" becomes checked. Unchecking does
    ''' nothing here; the other radio button's handler re-enables the count.
    ''' </summary>
    Private Sub OnRBShowAllText(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.RBShowAllText.Checked = True Then Me.numTrimChars.Enabled = False
    End Sub
    ''' <summary>
    ''' Enables the trim-character count when "show first" becomes checked, so the user can set how
    ''' many characters to keep.
    ''' </summary>
    Private Sub OnRBShowFirst(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.RBShowFirst.Checked = True Then Me.numTrimChars.Enabled = True
    End Sub
    ''' <summary>
    ''' Updates the preview label's alignment from the combo's text. While mvarFirstPass is True the
    ''' handler returns at once, so changes made to the combo during that phase do not touch the
    ''' preview.
    ''' </summary>
    Private Sub OnComboSelectTextAlignSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTextAlign.SelectedIndexChanged
        If mvarFirstPass Then Exit Sub
        Dim value As String
        ' A SelectedIndex of -1 means no item is selected, and in that case the preview keeps both
        ' its alignment and its text.
        If cboTextAlign.SelectedIndex >= 0 Then
            value = Me.cboTextAlign.Text
            ' The combo text is compared with the names of the ContentAlignment members. For
            ' example, the text "MiddleLeft" matches ContentAlignment.MiddleLeft.ToString and sets
            ' that alignment. Text that matches no member leaves the alignment unchanged.
            If value = ContentAlignment.BottomCenter.ToString Then
                Me.LabelPreviewHeader.TextAlign = ContentAlignment.BottomCenter
            ElseIf value = ContentAlignment.BottomLeft.ToString Then
                Me.LabelPreviewHeader.TextAlign = ContentAlignment.BottomLeft
            ElseIf value = ContentAlignment.BottomRight.ToString Then
                Me.LabelPreviewHeader.TextAlign = ContentAlignment.BottomRight
            ElseIf value = ContentAlignment.MiddleCenter.ToString Then
                Me.LabelPreviewHeader.TextAlign = ContentAlignment.MiddleCenter
            ElseIf value = ContentAlignment.MiddleLeft.ToString Then
                Me.LabelPreviewHeader.TextAlign = ContentAlignment.MiddleLeft
            ElseIf value = ContentAlignment.MiddleRight.ToString Then
                Me.LabelPreviewHeader.TextAlign = ContentAlignment.MiddleRight
            ElseIf value = ContentAlignment.TopCenter.ToString Then
                Me.LabelPreviewHeader.TextAlign = ContentAlignment.TopCenter
            ElseIf value = ContentAlignment.TopLeft.ToString Then
                Me.LabelPreviewHeader.TextAlign = ContentAlignment.TopLeft
            ElseIf value = ContentAlignment.TopRight.ToString Then
                Me.LabelPreviewHeader.TextAlign = ContentAlignment.TopRight
            End If
            ' This runs for any selected item, even one that matched no alignment, so the preview
            ' text is always reset to this fixed sample once something is selected.
            Me.LabelPreviewHeader.Text = "Cube"
        End If
    End Sub
#End Region

#Region "ILocalization - Font, Images"
    ''' <summary>
    ''' Points the tree view at ImageList16 and loads the apply and save icons by position in the
    ''' list. The save icon is shared by the label and the toolbar button.
    ''' </summary>
    Public Sub SetButtonIcons()
        ' Any exception, such as an index beyond the end of the list, is swallowed. Assignments
        ' made before the failing line stay in place and the later ones are skipped.
        Try
            ' This runs first, so the tree view gets the list even if a later image lookup fails.
            TreeViewControl.ImageList = ImageList16
            LabelApplyHeader.Image = CType(ImageList16.Images(168), Image) 'Apply
            LabelSave.Image = CType(ImageList16.Images(21), Image) 'Save
            TSSave.Image = CType(ImageList16.Images(21), Image) 'Save
        Catch ex As Exception
        End Try
    End Sub
#End Region


End Class
End Namespace
