' Localises and edits cell styles for a query result grid inside a user control whose tree view
' holds one CellStyle per node in each node's Tag. ResetLocalization pushes the culture chosen
' through SelectedLanguage into the resource class and relabels the controls and tree nodes from
' it. Selecting a node loads that style into the editors and enables copy and paste. ApplayStyle
' then writes the editor values back into the style, spreads them to the node and its children and
' repaints the grid. The two alignment helpers translate between the grid's text alignment enum
' and the WinForms ContentAlignment shown on the preview label.
Imports System.Globalization
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd
Partial Class QueryContextTableProperty
    Inherits System.Windows.Forms.UserControl
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Rebuilds every visible caption from the resource class, so it has to run again after
    ''' SelectedLanguage changes, because that setter only swaps mvarCulture and touches no text.
    ''' </summary>
    Public Overridable Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        Try
            ' A culture is created here when none has been chosen yet, so the resource assignment
            ' below never receives Nothing from this path.
            If mvarCulture Is Nothing Then
                mvarCulture = CultureInfo.CurrentCulture
                mvarCulture = CultureInfo.CreateSpecificCulture("")
            End If
            ' The generated resource class keeps Culture as a shared property, so this changes the
            ' language of every later lookup on CubePlayerLocalization, not just the lookups made
            ' by this control.
            My.Resources.CubePlayerLocalization.Culture = mvarCulture
            TSOptions.Text = My.Resources.CubePlayerLocalization.Z0005_OPTIONS
            TSSave.Text = My.Resources.CubePlayerLocalization.Z0005_SAVE
            LabelImportLocal.Text = My.Resources.CubePlayerLocalization.Z0005_IMPORT_MY_CATALOG
            LabelImportMaster.Text = My.Resources.CubePlayerLocalization.Z0005_IMPORT_MASTER_CATALOG
            LabelFont.Text = My.Resources.CubePlayerLocalization.ELEMENT_FONT
            LabelBackColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_BACKCOLOR
            LabelForeColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_FORECOLOR
            LabelBorderColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_BORDERCOLOR
            LabelTextAlign.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_TEXT_ALIGN
            LabelPreview.Text = My.Resources.CubePlayerLocalization.ELEMENT_PREVIEW
            LabelApplyHeader.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_APPLY
            LabelResetHeader.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_RESET
            LabelDefault.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_DEFAULT
            LabelSave.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SAVE
            LabelLoad.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_LOAD
            LabelSelectbackColorHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            LabelSelectBorderColorHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            LabelSelectFontHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            LabelSelectForeColorHeader.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ' Static labels are set unconditionally above; from here on the texts depend on which
            ' styles the tree currently holds.
            GBAvailableStyles.Caption = My.Resources.CubePlayerLocalization.TABLE_STYLE_AVAILABLE_STYLE
            ' Only root nodes and their direct children are relabelled; deeper nodes keep whatever
            ' text they already have.
            If TreeViewControl.Nodes.Count > 0 Then
                For Each tnRoot As TreeNode In TreeViewControl.Nodes
                    ' The exact-type test means a Tag holding a subclass of CellStyle is skipped,
                    ' and any node whose style name matches none of the branches keeps its
                    ' existing text.
                    If Not tnRoot.Tag Is Nothing AndAlso tnRoot.Tag.GetType Is GetType(CellStyle) Then
                        Dim csStyle As CellStyle
                        Dim s As String
                        csStyle = CType(tnRoot.Tag, CellStyle)
                        s = csStyle.Name
                        ' Root nodes act as group captions, so a style name can give a root a
                        ' different resource key than the same name gives a child. For example,
                        ' DataStyle labels a root with ELEMENT_MEASURE but labels a child with
                        ' TABLE_STYLE_DATA_CELL.
                        If s = "TableColumnHeaderStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.Z0005_ROW
                        ElseIf s = "TableRowHeaderStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.Z0005_COLUMN
                        ElseIf s = "DataStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.ELEMENT_MEASURE
                        ElseIf s = "EmptyArea" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_EMPTY_AREA
                        ElseIf s = "QueryPercentInSeriesBottomStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES
                        ElseIf s = "QueryPercentInSetBottomStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET
                        ElseIf s = "QuerySumsBottomStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.Z0005_SUM
                        ElseIf s = "QueryMaxStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_MAX
                        ElseIf s = "QueryMinStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_MIN
                        ElseIf s = "QueryAverageBottomStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_AVERAGE
                        ElseIf s = "QueryRankBottomStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_RANK
                        ElseIf s = "QueryDifferenceBottomStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE
                        ElseIf s = "QuerySubtotalStyle" Then
                            tnRoot.Text = My.Resources.CubePlayerLocalization.Z0005_SUBTOTALS
                        End If
                    End If
                    ' Children get a longer list of names than roots, including the Right and
                    ' RightBottom variants that appear only at this level.
                    If tnRoot.Nodes.Count > 0 Then
                        For Each tnChild As TreeNode In tnRoot.Nodes
                            If Not tnChild.Tag Is Nothing AndAlso tnChild.Tag.GetType Is GetType(CellStyle) Then
                                Dim csStyle As CellStyle
                                Dim s As String
                                csStyle = CType(tnChild.Tag, CellStyle)
                                s = csStyle.Name
                                ' Each child is matched on the Name of its own CellStyle,
                                ' independently of its parent's name.
                                If s = "TableColumnHeaderStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_ROW_HEADER
                                ElseIf s = "TableExtraColumnHeaderStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_EXTRA_COLUMN_HEADER
                                ElseIf s = "TableRowHeaderStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_COLUMN_HEADER
                                ElseIf s = "TableExtraRowHeaderStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_EXTRA_ROW_HEADER
                                ElseIf s = "DataStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_DATA_CELL
                                ElseIf s = "EmptyArea" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_EMPTY_AREA
                                ElseIf s = "QueryPercentInSeriesBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SERIES_BOTTOM
                                ElseIf s = "QueryPercentInSeriesRightBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SERIES_RIGHT_BOTTOM
                                ElseIf s = "QueryPercentInSeriesRightStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SERIES_RIGHT
                                ElseIf s = "QueryPercentInSetBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SET_BOTTOM
                                ElseIf s = "QueryPercentInSetRightBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SET_RIGHT_BOTTOM
                                ElseIf s = "QueryPercentInSetRightStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SET_RIGHT
                                ElseIf s = "QuerySumsBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SUM_BOTTOM
                                ElseIf s = "QuerySumsRightBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SUM_RIGHT_BOTTOM
                                ElseIf s = "QuerySumsRightStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_SUM_RIGHT
                                ElseIf s = "QueryMaxStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_MAX
                                ElseIf s = "QueryMinStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_MIN
                                ElseIf s = "QueryAverageBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_AVERAGE_BOTTOM
                                ElseIf s = "QueryAverageRightBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_AVERAGE_RIGHT_BOTTOM
                                ElseIf s = "QueryAverageRightStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_AVERAGE_RIGHT
                                ElseIf s = "QueryRankBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_RANK_BOTTOM
                                ElseIf s = "QueryRankRightBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_RANK_RIGHT_BOTTOM
                                ElseIf s = "QueryRankRightStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_RANK_RIGHT
                                ElseIf s = "QueryDifferenceBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_DIFFERENCE_BOTTOM
                                ElseIf s = "QueryDifferenceRightBottomStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_DIFFERENCE_RIGHT_BOTTOM
                                ElseIf s = "QueryDifferenceRightStyle" Then
                                    tnChild.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_DIFFERENCE_RIGHT
                                End If
                            End If
                        Next
                    End If
                Next

                ' The group box caption is copied from the node after relabelling, so it shows the
                ' newly localised text; with an empty tree the caption is left untouched.
                If Not SelectedNode Is Nothing AndAlso Not SelectedNode.Tag Is Nothing AndAlso SelectedNode.Tag.GetType Is GetType(CellStyle) Then
                    GBSelectedStyle.Caption = SelectedNode.Text
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Maps the language enum to a culture but applies nothing to the UI by itself; callers follow
    ''' it with ResetLocalization to see the change.
    ''' </summary>
    Public Overridable Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get

        Set(value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            ' Assigning the current value again is a no-op, so mvarCulture is not rebuilt for a
            ' repeated selection.
            If Not mvarSelectedLanguage = value Then
                mvarSelectedLanguage = value
                ' Guarantees a culture object exists before the Select Case, so a language value
                ' that matches no case still leaves mvarCulture set.
                If mvarCulture Is Nothing Then
                    mvarCulture = CultureInfo.CurrentCulture
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                End If
                ' Croatian, French, German and Spanish map to their specific country cultures. Any
                ' enum value not listed keeps the culture that was already there.
                Select Case mvarSelectedLanguage
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English
                        mvarCulture = CultureInfo.CreateSpecificCulture("")
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian
                        mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.French
                        mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.German
                        mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Spanish
                        mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the tree view, so it is Nothing until the user or code selects a node.
    ''' </summary>
    Public ReadOnly Property SelectedNode() As TreeNode
        Get
            Return Me.TreeViewControl.SelectedNode
        End Get
    End Property

    ''' <summary>
    ''' Casts the selected node's Tag directly, so it assumes a node is selected and that its Tag is
    ''' a CellStyle.
    ''' </summary>
    Public ReadOnly Property SelectedStyle() As C1.Win.C1FlexGrid.CellStyle
        Get
            Return CType(Me.SelectedNode.Tag, C1.Win.C1FlexGrid.CellStyle)
        End Get
    End Property

    ''' <summary>
    ''' The editors are filled from the new node's style first, and only then are the copy and paste
    ''' buttons updated for that selection.
    ''' </summary>
    Private Sub TreeViewControl_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterSelect
        InitialiseSelectedItem()
        ToggleToolState()
    End Sub

    ''' <summary>
    ''' Compares enum member names as strings, so the combo items must be the BorderStyleEnum names
    ''' themselves.
    ''' </summary>
    Private Sub cmbBorderStyle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBorderStyle.SelectedIndexChanged
        ' A border direction means nothing when the style is None, so the direction box is
        ' disabled only in that case.
        Select Case Me.cmbBorderStyle.SelectedItem.ToString
            Case C1.Win.C1FlexGrid.BorderStyleEnum.None.ToString
                Me.cmbBorderDirection.Enabled = False
            Case Else
                Me.cmbBorderDirection.Enabled = True
        End Select
        ' Width is editable only for Flat and Double borders; every other border style disables
        ' the width box.
        Select Case Me.cmbBorderStyle.SelectedItem.ToString
            Case C1.Win.C1FlexGrid.BorderStyleEnum.Flat.ToString, C1.Win.C1FlexGrid.BorderStyleEnum.Double.ToString
                Me.numBorderWidth.Enabled = True
            Case Else
                Me.numBorderWidth.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' The trim-character count matters only when text is trimmed, so it is disabled while "show
    ''' all text" is checked.
    ''' </summary>
    Private Sub RBShowAllText_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBShowAllText.CheckedChanged
        If Me.RBShowAllText.Checked Then
            Me.numTrimChars.Enabled = False
        Else
            Me.numTrimChars.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Copy and paste work through the system clipboard as text, so a style can move between nodes
    ''' or between instances of the control.
    ''' </summary>
    Private Sub tbCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbCopy.Click
        CopyStyle()
    End Sub

    Private Sub tbPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPaste.Click
        PasteStyle()
    End Sub

    ''' <summary>
    ''' Both buttons depend only on whether any node is selected, not on the contents of the
    ''' clipboard.
    ''' </summary>
    Private Sub ToggleToolState()
        tbCopy.Enabled = Not (SelectedNode Is Nothing)
        tbPaste.Enabled = tbCopy.Enabled
    End Sub

    ''' <summary>
    ''' BuildString turns the whole style into one string, and ParseString in PasteStyle reads that
    ''' same format back.
    ''' </summary>
    Private Sub CopyStyle()
        Dim s As String
        s = Me.SelectedStyle.BuildString
        Clipboard.SetText(s)
    End Sub

    ''' <summary>
    ''' The clipboard text is parsed straight into the selected style object, so it changes that
    ''' style in place rather than working on a copy.
    ''' </summary>
    Private Sub PasteStyle()
        Dim str As String
        str = Clipboard.GetText
        ' ParseString returns False when the text is not a valid style string, and the user is
        ' then shown an error box.
        If Not Me.SelectedStyle.ParseString(str) Then
            MessageBox.Show("Can't parse style string from clipboard.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        ' The editors are reloaded from the style before ApplayStyle reads them back, so the
        ' pasted values are what get spread to the children and the grid. This reload and apply
        ' happens whether or not the parse succeeded.
        InitialiseSelectedItem()
        ApplayStyle()
    End Sub

    ''' <summary>
    ''' Converts for display on the preview label. The General alignments collapse to Left, and any
    ''' other value falls back to MiddleLeft.
    ''' </summary>
    Private Function TextAlignEnumToContentAlignment(ByVal align As C1.Win.C1FlexGrid.TextAlignEnum) As System.Drawing.ContentAlignment
        Select Case align
            Case C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom
                Return ContentAlignment.BottomCenter
            Case C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                Return ContentAlignment.MiddleCenter
            Case C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                Return ContentAlignment.TopCenter
            ' Because General maps to Left here and the reverse function has no General case, a
            ' round trip changes it. For example, GeneralTop becomes TopLeft and then LeftTop.
            Case C1.Win.C1FlexGrid.TextAlignEnum.GeneralBottom
                Return ContentAlignment.BottomLeft
            Case C1.Win.C1FlexGrid.TextAlignEnum.GeneralCenter
                Return ContentAlignment.MiddleLeft
            Case C1.Win.C1FlexGrid.TextAlignEnum.GeneralTop
                Return ContentAlignment.TopLeft
            Case C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom
                Return ContentAlignment.BottomLeft
            Case C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                Return ContentAlignment.MiddleLeft
            Case C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                Return ContentAlignment.TopLeft
            Case C1.Win.C1FlexGrid.TextAlignEnum.RightBottom
                Return ContentAlignment.BottomRight
            Case C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                Return ContentAlignment.MiddleRight
            Case C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                Return ContentAlignment.TopRight
            ' Values not listed above, such as the grid's non-positional alignments, are shown as
            ' MiddleLeft.
            Case Else
                Return ContentAlignment.MiddleLeft
        End Select
    End Function

    ''' <summary>
    ''' The reverse of TextAlignEnumToContentAlignment used when saving. It always produces a Left,
    ''' Center or Right value and never a General one.
    ''' </summary>
    Private Function ContentAlignmentToTextAlignEnum(ByVal align As System.Drawing.ContentAlignment) As C1.Win.C1FlexGrid.TextAlignEnum
        Select Case align
            Case ContentAlignment.BottomCenter
                Return C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom
            Case ContentAlignment.BottomLeft
                Return C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom
            Case ContentAlignment.BottomRight
                Return C1.Win.C1FlexGrid.TextAlignEnum.RightBottom
            Case ContentAlignment.MiddleCenter
                Return C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            Case ContentAlignment.MiddleRight
                Return C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            Case ContentAlignment.TopCenter
                Return C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
            Case ContentAlignment.TopLeft
                Return C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
            Case ContentAlignment.TopRight
                Return C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            ' MiddleLeft has no explicit case and arrives here, as does any combined or
            ' out-of-range flag value.
            Case Else
                'ContentAlignment.MiddleLeft
                Return C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        End Select
    End Function

    ''' <summary>
    ''' Copies every editor value into the given style. Font, colours and alignment come from the
    ''' preview label, and the rest comes from the combo boxes and numeric inputs.
    ''' </summary>
    Private Sub ApplayModifications(ByVal style As C1.Win.C1FlexGrid.CellStyle)
        style.Font = Me.LabelPreviewHeader.Font
        style.BackColor = Me.LabelPreviewHeader.BackColor
        style.ForeColor = Me.LabelPreviewHeader.ForeColor
        ' Enum.Parse needs each combo's SelectedItem to be an enum member name, and a combo with
        ' no selection would fail on ToString.
        style.Border.Style = CType(System.Enum.Parse(GetType(C1.Win.C1FlexGrid.BorderStyleEnum), Me.cmbBorderStyle.SelectedItem.ToString), C1.Win.C1FlexGrid.BorderStyleEnum)
        style.Border.Direction = CType(System.Enum.Parse(GetType(C1.Win.C1FlexGrid.BorderDirEnum), Me.cmbBorderDirection.SelectedItem.ToString), C1.Win.C1FlexGrid.BorderDirEnum)
        ' The width is copied even when the numeric box is disabled, so a non-Flat, non-Double
        ' border keeps whatever value the box last held.
        style.Border.Width = CInt(numBorderWidth.Value)
        style.Border.Color = TextBoxBorderColorHeader.BackColor
        ' The preview label's alignment goes through the converter, so a General alignment loaded
        ' earlier is saved as its Left counterpart.
        style.TextAlign = Me.ContentAlignmentToTextAlignEnum(Me.LabelPreviewHeader.TextAlign)
        style.TextDirection = CType(System.Enum.Parse(GetType(C1.Win.C1FlexGrid.TextDirectionEnum), Me.cmbTextDirection.SelectedItem.ToString), C1.Win.C1FlexGrid.TextDirectionEnum)
        style.TextEffect = CType(System.Enum.Parse(GetType(C1.Win.C1FlexGrid.TextEffectEnum), Me.cmbTextEffect.SelectedItem.ToString), C1.Win.C1FlexGrid.TextEffectEnum)
        style.Trimming = CType(System.Enum.Parse(GetType(System.Drawing.StringTrimming), Me.cmbTextTrimming.SelectedItem.ToString), StringTrimming)
    End Sub

    ''' <summary>
    ''' Saves the edited style and makes the grid show it. Drawing is suspended for the whole batch
    ''' of changes and is resumed only at the end.
    ''' </summary>
    Private Sub ApplayStyle()
        Dim tc As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult
        ' Turning Redraw off stops the grid repainting after each individual style property change
        ' below.
        Me.mvarIQueryGridSyle.GridQueryControl.Redraw = False
        Dim style As C1.Win.C1FlexGrid.CellStyle = CType(Me.SelectedNode.Tag, C1.Win.C1FlexGrid.CellStyle)
        Me.ApplayModifications(style)
        ' The same style object is passed for the selected node and for each direct child;
        ' grandchildren are not visited by this loop.
        ApplayStyle(Me.SelectedNode, style)
        ' Each direct child is passed the parent's style, not the CellStyle in its own Tag.
        For Each tncChild As TreeNode In Me.SelectedNode.Nodes
            Me.ApplayStyle(tncChild, style)
        Next

        ' Runs after the tree-wide apply, so it sees the style with the editor values already
        ' written into it.
        Me.ApplayStyleHotFix(style)

        ' Styles named like "Sales_MeasureStyle" belong to one measure, and the top-level form is
        ' told which measure changed.
        If style.Name.Contains("_MeasureStyle") Then
            'measure style is changed
            Dim mi As Reflection.MethodInfo = Me.TopLevelControl.GetType.GetMethod("MiniGraphGaleryIndexChanged", New Type() {GetType(Object), GetType(EventArgs)})
            If Not (mi Is Nothing) Then
                ' The measure name is passed as the sender argument. For example,
                ' "Sales_MeasureStyle" becomes "[Measures].[Sales]".
                mi.Invoke(Me.TopLevelControl, New Object() {String.Format("[Measures].[{0}]", style.Name.Replace("_MeasureStyle", "")), EventArgs.Empty})
            End If
        End If

        ' The table result repaints the query grid with the updated styles before the subtotal
        ' styles are synchronised.
        tc = Me.gridSyle.TableResult
        tc.RepaintGrid(Me.mvarIQueryGridSyle.GridQueryControl, "")
        ' Editing any style whose name contains "subtotal", in any letter case, pushes its look
        ' onto every grid style whose name contains "subt".
        If style.Name.ToLower.Contains("subtotal") Then
            For jj As Integer = Me.mvarIQueryGridSyle.GridQueryControl.Styles.Count - 1 To 0 Step -1
                ' Only the fore colour, back colour, text direction and font are copied; border,
                ' alignment, trimming and text effect of those styles stay as they were.
                If Me.mvarIQueryGridSyle.GridQueryControl.Styles.Item(jj).Name.ToLower.Contains("subt") Then
                    Me.mvarIQueryGridSyle.GridQueryControl.Styles.Item(jj).ForeColor = style.ForeColor
                    Me.mvarIQueryGridSyle.GridQueryControl.Styles.Item(jj).BackColor = style.BackColor
                    Me.mvarIQueryGridSyle.GridQueryControl.Styles.Item(jj).TextDirection = style.TextDirection
                    Me.mvarIQueryGridSyle.GridQueryControl.Styles.Item(jj).Font = style.Font
                End If
            Next
        End If

        ' Only these two table source types get the extended property step; any other
        ' implementation of the grid style source skips it.
        If TypeOf (Me.mvarIQueryGridSyle) Is CubePlayerResultsTableSource Then
            Dim resultGrid As CubePlayerResultsTableSource
            resultGrid = DirectCast(Me.mvarIQueryGridSyle, CubePlayerResultsTableSource)
            resultGrid.SetTableExtendedTableProperties_Apply_On_CPTS()

        ElseIf TypeOf (Me.mvarIQueryGridSyle) Is CubePlayerStaticReportTableSource Then
            Dim resultGrid As CubePlayerStaticReportTableSource
            resultGrid = DirectCast(Me.mvarIQueryGridSyle, CubePlayerStaticReportTableSource)
            resultGrid.SetTableExtendedTableProperties_Apply_On_CPTS()

        End If

        ' Re-enables drawing so all the changes above appear in a single repaint.
        Me.mvarIQueryGridSyle.GridQueryControl.Redraw = True

    End Sub

End Class
End Namespace
