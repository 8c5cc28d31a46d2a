' Builds and refreshes the toolbar of one query-designer list (filter, row, column or measure),
' choosing the controls by DataType. Each button and menu is created once, behind an Is Nothing
' check on its field. Every later call only re-derives Visible, Enabled, Checked, images and the
' rebuilt drop-downs from the item counts of this list and of the parent form's filter, row,
' column and measure sources. For rows and columns the pass also collects the hierarchy unique
' names of the listed items into mvarSetHierarchies, builds the create-set menu from them,
' refreshes the CPHeirarchies used by dimension functions and reconciles mvarOrganizeDimensions.
' Any exception ends the pass silently.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports System.Windows.Forms

Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors
Imports GarroTix.Strings

Imports GarroTix.Controls.Backend.Keyboard
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports System.Drawing
Imports System.Drawing.Design
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region "GUI Comands"
    ''' <summary>
    ''' MySource supplies the row and column function selectors and, near the end, the measure
    ''' placement flags; CPParentForm supplies the sibling data sources. The whole body sits in a
    ''' Try whose Catch is empty, so a failure midway leaves the toolbar partly updated and shows no
    ''' error.
    ''' </summary>
    Friend Sub PrepareSetToolbar(ByRef MySource As FormQueryDesignerSource)

        ' These start as Nothing, so a missing parent form or source leaves them unset and the
        ' later Is Nothing checks skip the work that needs them.
        Dim MyRowSource As QueryDesignerDataSource = Nothing
        Dim MyColumnSource As QueryDesignerDataSource = Nothing
        Dim MyMeasureSource As QueryDesignerDataSource = Nothing

        Dim myParserFunction As ParserFunction
        Dim MenuFunction As ToolStripMenuItem
        Dim oKeys() As String
        Dim oFirstKey As String
        Dim oFunctionTemplate As String

        Try
            If Not (Me.CPParentForm Is Nothing) Then
                ' The sibling sources are read once up front for the row and column organize
                ' check; the filter and measure branches re-read the form properties they need.
                If Not (CPParentForm.RowDataSource Is Nothing) Then MyRowSource = CPParentForm.RowDataSource
                If Not (CPParentForm.ColumnDataSource Is Nothing) Then MyColumnSource = CPParentForm.ColumnDataSource
                If Not (CPParentForm.MeasureDataSource Is Nothing) Then MyMeasureSource = CPParentForm.MeasureDataSource
            End If
            ' Each arm handles one kind of list. FilterData always returns from inside its arm, so
            ' the code after End Select runs only for the other kinds, and not when the row/column
            ' arm leaves by Exit Sub.
            Select Case DataType
                Case QueryDesignerDataSource.DataTypeEnum.FilterData
                    ' First call for a filter list: create the delete button, set its state and
                    ' return, so the refresh block below does not run a second time in the same
                    ' pass.
                    If ToolButtonDelete Is Nothing Then
                        ToolButtonDelete = New ToolStripButton(ImageList16.Images(177))
                        ToolButtonDelete.ToolTipText = My.Resources.CubePlayerLocalization.POPUP_MENU_DELETE
                        ' Right alignment keeps the delete button at the far end of the strip,
                        ' apart from the left-aligned tools.
                        ToolButtonDelete.ImageAlign = ContentAlignment.MiddleRight
                        ToolButtonDelete.Alignment = ToolStripItemAlignment.Right
                        ' A ToolStripItem raises DragOver and DragDrop only when AllowDrop is
                        ' True, so without this line the two handlers added below would never
                        ' fire.
                        ToolButtonDelete.AllowDrop = True
                        AddHandler ToolButtonDelete.DragOver, AddressOf OnListViewDragOver
                        AddHandler ToolButtonDelete.DragDrop, AddressOf OnListViewDragDrop
                        ToolStripGeneral.Items.Add(ToolButtonDelete)

                        ' This inner Try keeps a failure in the count check from ending the pass;
                        ' the new button then keeps its default state, visible and enabled.
                        Try
                            If Not (Me.CPParentForm Is Nothing) Then
                                ' MyRowSource is reused here to hold the filter source, replacing
                                ' the row source read at the top of the method.
                                MyRowSource = CPParentForm.FilterDataSource

                                If Not (MyRowSource Is Nothing) Then
                                    ' Visible and Enabled both follow whether the filter list has
                                    ' items: 0 items hides and disables the button, 1 or more
                                    ' shows and enables it. If the filter source is Nothing the
                                    ' state is left unchanged.
                                    If MyRowSource.ListViewControl.Items.Count > 0 Then
                                        ToolButtonDelete.Visible = True
                                        ToolButtonDelete.Enabled = True
                                    Else
                                        ToolButtonDelete.Visible = False
                                        ToolButtonDelete.Enabled = False
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                        Exit Sub
                    End If
                    ' Later calls for a filter list only refresh the existing delete button, using
                    ' the same count rule as the creation pass.
                    If Not (Me.CPParentForm Is Nothing) Then
                        MyRowSource = CPParentForm.FilterDataSource

                        If Not (MyRowSource Is Nothing) Then
                            If MyRowSource.ListViewControl.Items.Count > 0 Then
                                ToolButtonDelete.Visible = True
                                ToolButtonDelete.Enabled = True
                            Else
                                ToolButtonDelete.Visible = False
                                ToolButtonDelete.Enabled = False
                            End If
                        End If
                    End If
                    Exit Sub

                ' Rows and columns share this arm; DataType picks the tooltips, the organize
                ' wording and which function selector of MySource is read.
                Case QueryDesignerDataSource.DataTypeEnum.RowData, QueryDesignerDataSource.DataTypeEnum.ColumnData

                    ' The Non Empty toggle is created once, so its tooltip is fixed by the
                    ' DataType in force on the first call.
                    If ToolButtonNonEmpty Is Nothing Then

                        ToolButtonNonEmpty = New ToolStripButton
                        ToolButtonNonEmpty.Text = "Non Empty"

                        If DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
                            ' The tooltip is assembled from localized resource lines, with an
                            ' underscore rule under the heading line, giving a multi-line tip.
                            ToolButtonNonEmpty.ToolTipText = My.Resources.CubePlayerLocalization.Z0079_NON_EMPTY_ROWS & vbNewLine &
                                "_____________________________________" & vbNewLine &
                                My.Resources.CubePlayerLocalization.Z0079_NON_EMPTY_ROWS_0 & vbNewLine &
                                My.Resources.CubePlayerLocalization.Z0079_NON_EMPTY_ROWS1 & vbNewLine & vbNewLine &
                                My.Resources.CubePlayerLocalization.Z0079_NON_EMPTY_ROWS_2 & "."
                        ElseIf DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then

                            ToolButtonNonEmpty.ToolTipText = My.Resources.CubePlayerLocalization.Z0078_NON_EMPTY_COLS & vbNewLine &
                                "_____________________________________" & vbNewLine &
                                My.Resources.CubePlayerLocalization.Z0078_NON_EMPTY_COLS_0 & vbNewLine &
                                My.Resources.CubePlayerLocalization.Z0078_NON_EMPTY_COLS_1 & vbNewLine &
                                My.Resources.CubePlayerLocalization.Z0078_NON_EMPTY_COLS_2 & "."
                        End If

                        ToolButtonNonEmpty.Alignment = ToolStripItemAlignment.Left
                        ToolButtonNonEmpty.Visible = True
                        ' Index 1 places the toggle right after the strip's first existing item.
                        ' Insert throws if the strip has no items at this point, which the outer
                        ' Catch would absorb, ending the pass.
                        ToolStripGeneral.Items.Insert(1, ToolButtonNonEmpty)
                    End If

                    ' Checked is re-read from the parent form on every call, so the toggle mirrors
                    ' IsDiscardEmptyColumn or IsDiscardEmptyRows even after the button already
                    ' exists.
                    If Not (Me.CPParentForm Is Nothing) AndAlso Me.DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then
                        ToolButtonNonEmpty.Checked = CPParentForm.IsDiscardEmptyColumn
                    ElseIf Not (Me.CPParentForm Is Nothing) AndAlso Me.DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
                        ToolButtonNonEmpty.Checked = CPParentForm.IsDiscardEmptyRows
                    End If


                    ' The organize drop-down and its menu item are created together. The ElseIf
                    ' arms below run only when the drop-down is new but
                    ' ToolButtonOrganizeDimensions already exists; the same text and image choice
                    ' is applied again after End Select on every pass.
                    If ToolButtonOrganize Is Nothing Then
                        ToolButtonOrganize = New ToolStripDropDownButton(ImageList16.Images(ImageListMap16.ChooseDimension))
                        ToolStripGeneral.Items.Add(ToolButtonOrganize)
                        ToolButtonOrganize.DisplayStyle = ToolStripItemDisplayStyle.Image
                        ToolButtonOrganize.ToolTipText = msgPOPUP_MENU_ORGANIZE
                        If ToolButtonOrganizeDimensions Is Nothing Then
                            ToolButtonOrganizeDimensions = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_ORGANIZE_DIMENSIONS, ImageList16.Images(52))
                            ToolButtonOrganize.DropDownItems.Add(ToolButtonOrganizeDimensions)
                        ElseIf DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then
                            ToolButtonOrganizeDimensions.Image = ImageList16.Images(176)
                            ToolButtonOrganizeDimensions.Text = My.Resources.CubePlayerLocalization.Z0022_MOVE_UP_DOWN
                        ElseIf DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
                            ToolButtonOrganizeDimensions.Image = ImageList16.Images(52)
                            ToolButtonOrganizeDimensions.Text = My.Resources.CubePlayerLocalization.Z0022_MOVE_LEFT_RIGHT
                        End If

                        ' MenuUseGenerate is created, with its separator, only together with the
                        ' organize drop-down. Its Checked state is therefore taken from
                        ' mvarQueryDesigner once, at creation, and is not refreshed by later
                        ' calls.
                        If MenuUseGenerate Is Nothing Then
                            ToolButtonOrganize.DropDownItems.Add(New ToolStripSeparator)

                            MenuUseGenerate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_USE_GENERATE_FUNCTION)

                            ToolButtonOrganize.DropDownItems.Add(MenuUseGenerate)

                            If DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then
                                MenuUseGenerate.Checked = mvarQueryDesigner.UseColumnGenerateFunction
                            ElseIf DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
                                MenuUseGenerate.Checked = mvarQueryDesigner.UseRowGenerateFunction
                            End If
                        End If
                    End If

                    ' The create-set drop-down gets a leading separator; its items are rebuilt
                    ' further down on every pass.
                    If ToolButtonCreateSet Is Nothing Then
                        ToolStripGeneral.Items.Add(New ToolStripSeparator)
                        ToolButtonCreateSet = New ToolStripDropDownButton(ImageList16Olap.Images(42))
                        ToolStripGeneral.Items.Add(ToolButtonCreateSet)
                        ToolButtonCreateSet.DisplayStyle = ToolStripItemDisplayStyle.Image
                        ToolButtonCreateSet.ToolTipText = msgPOPUP_MENU_NEW_SET
                    End If

                    ' Inserting the button and then a separator at index 0 leaves the functions
                    ' button first on the strip, followed by that separator.
                    If ToolButtonFunctions Is Nothing Then
                        ToolButtonFunctions = New ToolStripDropDownButton(ImageList16.Images(53))
                        ToolStripGeneral.Items.Insert(0, New ToolStripSeparator)
                        ToolStripGeneral.Items.Insert(0, ToolButtonFunctions)
                        ToolButtonFunctions.DisplayStyle = ToolStripItemDisplayStyle.Image
                        ToolButtonFunctions.ToolTipText = msgPOPUP_MENU_FUNCTIONS
                        If DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
                            ' Only RowData and ColumnData reach this arm, so the Else always means
                            ' a column list.
                            PrepareSetFunction("Row")
                        Else
                            PrepareSetFunction("Column")
                        End If

                    End If

                    ' PrepareDimFunctions runs here at creation and again below whenever the
                    ' CPHeirarchies collection is replaced.
                    If ToolButtonDimensionFunctions Is Nothing Then
                        ToolStripGeneral.Items.Add(New ToolStripSeparator)
                        ToolButtonDimensionFunctions = New ToolStripDropDownButton(ImageList16.Images(200))
                        ToolStripGeneral.Items.Add(ToolButtonDimensionFunctions)
                        ToolButtonDimensionFunctions.DisplayStyle = ToolStripItemDisplayStyle.Image
                        ToolButtonDimensionFunctions.ToolTipText = msgPOPUP_MENU_DIMENSION_FUNCTIONS
                        PrepareDimFunctions()
                    End If
                    ' The create-set menu is rebuilt from scratch each pass, so the old dimension
                    ' entries are cleared before the hierarchies are collected again.
                    If ToolButtonCreateSet.DropDownItems.Count > 0 Then
                        ToolButtonCreateSet.DropDownItems.Clear()
                    End If

                    ' Both collections are created on demand because the code below calls Clear,
                    ' Count and Add on them without further checks.
                    If mvarSetHierarchies Is Nothing Then mvarSetHierarchies = New CPStrings
                    If mvarOrganizeDimensions Is Nothing Then mvarOrganizeDimensions = New CPStrings
                    ' Everything starts disabled and is re-enabled below only when the counts
                    ' allow it, so a pass that stops early leaves these controls disabled.
                    ToolButtonOrganize.Enabled = False
                    ToolButtonOrganizeDimensions.Enabled = False
                    MenuUseGenerate.Enabled = False


                    ToolButtonCreateSet.Enabled = False
                    ToolButtonFunctions.Enabled = False
                    ToolButtonDimensionFunctions.Enabled = False

                    ToolButtonNonEmpty.Enabled = False

                    ' mvarSetHierarchies is recomputed from the list items on every pass, while
                    ' mvarOrganizeDimensions is kept across passes and cleared only when it no
                    ' longer applies.
                    mvarSetHierarchies.Clear()

                    If Not (Me.CPParentForm Is Nothing) Then

                        ' When measures sit on this axis and both this axis list and the measure
                        ' list have items, the saved order is kept; if either list is empty it is
                        ' discarded. For the other axis, or with measures on neither, it is
                        ' discarded too. If either source is Nothing nothing is cleared here.
                        If CPParentForm.IsMeasureInColumn AndAlso DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then
                            If Not (MyColumnSource Is Nothing) AndAlso Not (MyMeasureSource Is Nothing) Then
                                If MyColumnSource.ListViewControl.Items.Count > 0 AndAlso MyMeasureSource.ListViewControl.Items.Count > 0 Then

                                Else
                                    mvarOrganizeDimensions.Clear()
                                End If
                            End If
                        ElseIf CPParentForm.IsMeasureInRow AndAlso DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
                            If Not (MyRowSource Is Nothing) AndAlso Not (MyMeasureSource Is Nothing) Then
                                If MyRowSource.ListViewControl.Items.Count > 0 AndAlso MyMeasureSource.ListViewControl.Items.Count > 0 Then

                                Else
                                    mvarOrganizeDimensions.Clear()
                                End If
                            End If
                        Else
                            mvarOrganizeDimensions.Clear()
                        End If


                    End If

                    ' These four controls depend only on this list having at least one item.
                    ToolButtonCreateSet.Enabled = Me.ListViewControl.Items.Count > 0
                    ToolButtonFunctions.Enabled = Me.ListViewControl.Items.Count > 0
                    ToolButtonDimensionFunctions.Enabled = Me.ListViewControl.Items.Count > 0

                    ToolButtonNonEmpty.Enabled = Me.ListViewControl.Items.Count > 0


                    ' The function menus are rebuilt only when this list has items; otherwise the
                    ' functions button just returns to its plain image.
                    If ToolButtonFunctions.Enabled Then
                        ' The Remove and Edit sub-menus are created once, each after its own
                        ' separator; their children are cleared and rebuilt below so they match
                        ' the selector's current ParserFunctions.
                        If MenuRemoveFunctions Is Nothing Then
                            MenuRemoveFunctions = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_REMOVE_FUNCTIONS)
                            ToolButtonFunctions.DropDownItems.Add(New ToolStripSeparator)
                            ToolButtonFunctions.DropDownItems.Add(MenuRemoveFunctions)
                        End If

                        If MenuEditFunctions Is Nothing Then
                            MenuEditFunctions = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_EDIT)
                            ToolButtonFunctions.DropDownItems.Add(New ToolStripSeparator)
                            ToolButtonFunctions.DropDownItems.Add(MenuEditFunctions)
                        End If

                        MenuRemoveFunctions.DropDownItems.Clear()
                        MenuEditFunctions.DropDownItems.Clear()


                        Select Case DataType
                            Case QueryDesignerDataSource.DataTypeEnum.RowData
                                ' For row lists the delete button is created here, so it exists
                                ' only once the row list has had at least one item.
                                If ToolButtonDelete Is Nothing Then
                                    ToolButtonDelete = New ToolStripButton(ImageList16.Images(177))
                                    ToolButtonDelete.ImageAlign = ContentAlignment.MiddleRight
                                    ToolButtonDelete.Alignment = ToolStripItemAlignment.Right
                                    ToolButtonDelete.ToolTipText = My.Resources.CubePlayerLocalization.POPUP_MENU_DELETE
                                    ToolButtonDelete.AllowDrop = True
                                    AddHandler ToolButtonDelete.DragOver, AddressOf OnListViewDragOver
                                    AddHandler ToolButtonDelete.DragDrop, AddressOf OnListViewDragDrop
                                    ToolStripGeneral.Items.Add(ToolButtonDelete)
                                End If

                                ' The delete button follows the same count rule as for filters,
                                ' applied to the parent's row source.
                                If Not (Me.CPParentForm Is Nothing) Then
                                    MyRowSource = CPParentForm.RowDataSource

                                    If Not (MyRowSource Is Nothing) Then
                                        If MyRowSource.ListViewControl.Items.Count > 0 Then
                                            ToolButtonDelete.Visible = True
                                            ToolButtonDelete.Enabled = True
                                        Else
                                            ToolButtonDelete.Visible = False
                                            ToolButtonDelete.Enabled = False
                                        End If
                                    End If
                                End If

                                ' Exit Select leaves only the inner Select, so a missing or empty
                                ' selector still reaches the enable step after it, which then
                                ' disables both sub-menus because they have no children.
                                If MySource.QueryRowFunctionSelector Is Nothing Then Exit Select
                                If MySource.QueryRowFunctionSelector.ParserFunctions Is Nothing Then Exit Select
                                If MySource.QueryRowFunctionSelector.ParserFunctions.Count <= 0 Then Exit Select

                                ' Each ParserFunction yields two menu items with the same label,
                                ' one under Remove and one under Edit, and each item's Tag carries
                                ' that ParserFunction to its click handler.
                                For Each myParserFunction In MySource.QueryRowFunctionSelector.ParserFunctions

                                    oFunctionTemplate = GetFunctionTemplate(myParserFunction)

                                    ' The label key is the part after " -" when there is one.
                                    ' Example: "Sales -Region" splits into {"Sales", "Region"},
                                    ' giving "Region"; a name without " -" is used whole. With
                                    ' three or more parts only the second is taken.
                                    oKeys = Split(myParserFunction.FunctionItemName, " -")
                                    If oKeys.Length > 1 Then
                                        If Not (oKeys(1) Is Nothing) Then
                                            oFirstKey = oKeys(1)
                                        Else
                                            oFirstKey = myParserFunction.FunctionItemName
                                        End If
                                    Else
                                        oFirstKey = myParserFunction.FunctionItemName
                                    End If

                                    ' The label reads key, " , ", then FunctionName with the
                                    ' template in parentheses, e.g. "Region , F(t)"; the Text
                                    ' assignment below sets the same string again.
                                    MenuFunction = New ToolStripMenuItem(oFirstKey & " , " & myParserFunction.FunctionName & "(" & oFunctionTemplate & ")", ImageList16.Images(161))

                                    AddHandler MenuFunction.Click, AddressOf OnMenuRemoveSetFunction
                                    MenuFunction.Tag = myParserFunction
                                    MenuFunction.Text = oFirstKey & " , " & myParserFunction.FunctionName & "(" & oFunctionTemplate & ")"
                                    MenuRemoveFunctions.DropDownItems.Add(MenuFunction)

                                    MenuFunction = New ToolStripMenuItem(oFirstKey & " , " & myParserFunction.FunctionName & "(" & oFunctionTemplate & ")", ImageList16.Images(161))
                                    AddHandler MenuFunction.Click, AddressOf OnMenuEditSetFunction
                                    MenuFunction.Tag = myParserFunction
                                    MenuFunction.Text = oFirstKey & " , " & myParserFunction.FunctionName & "(" & oFunctionTemplate & ")"
                                    MenuEditFunctions.DropDownItems.Add(MenuFunction)
                                Next

                            ' Column lists mirror the row arm, reading the parent's column source
                            ' and MySource.QueryColumnFunctionSelector instead.
                            Case QueryDesignerDataSource.DataTypeEnum.ColumnData
                                If ToolButtonDelete Is Nothing Then
                                    ToolButtonDelete = New ToolStripButton(ImageList16.Images(177))
                                    ToolButtonDelete.ImageAlign = ContentAlignment.MiddleRight
                                    ToolButtonDelete.Alignment = ToolStripItemAlignment.Right
                                    ToolButtonDelete.ToolTipText = My.Resources.CubePlayerLocalization.POPUP_MENU_DELETE
                                    ToolButtonDelete.AllowDrop = True
                                    AddHandler ToolButtonDelete.DragOver, AddressOf OnListViewDragOver
                                    AddHandler ToolButtonDelete.DragDrop, AddressOf OnListViewDragDrop
                                    ToolStripGeneral.Items.Add(ToolButtonDelete)
                                End If

                                If Not (Me.CPParentForm Is Nothing) Then
                                    MyColumnSource = CPParentForm.ColumnDataSource

                                    If Not (MyColumnSource Is Nothing) Then
                                        If MyColumnSource.ListViewControl.Items.Count > 0 Then
                                            ToolButtonDelete.Visible = True
                                            ToolButtonDelete.Enabled = True
                                        Else
                                            ToolButtonDelete.Visible = False
                                            ToolButtonDelete.Enabled = False
                                        End If
                                    End If
                                End If

                                If MySource.QueryColumnFunctionSelector Is Nothing Then Exit Select
                                If MySource.QueryColumnFunctionSelector.ParserFunctions Is Nothing Then Exit Select
                                If MySource.QueryColumnFunctionSelector.ParserFunctions.Count <= 0 Then Exit Select

                                For Each myParserFunction In MySource.QueryColumnFunctionSelector.ParserFunctions

                                    oFunctionTemplate = GetFunctionTemplate(myParserFunction)

                                    oKeys = Split(myParserFunction.FunctionItemName, " -")
                                    If oKeys.Length > 1 Then
                                        If Not (oKeys(1) Is Nothing) Then
                                            oFirstKey = oKeys(1)
                                        Else
                                            oFirstKey = myParserFunction.FunctionItemName
                                        End If
                                    Else
                                        oFirstKey = myParserFunction.FunctionItemName
                                    End If

                                    MenuFunction = New ToolStripMenuItem(oFirstKey & " , " & myParserFunction.FunctionName & "(" & oFunctionTemplate & ")", ImageList16.Images(161))
                                    AddHandler MenuFunction.Click, AddressOf OnMenuRemoveSetFunction
                                    MenuFunction.Tag = myParserFunction
                                    MenuFunction.Text = oFirstKey & " , " & myParserFunction.FunctionName & "(" & oFunctionTemplate & ")"
                                    MenuRemoveFunctions.DropDownItems.Add(MenuFunction)

                                    MenuFunction = New ToolStripMenuItem(oFirstKey & " , " & myParserFunction.FunctionName & "(" & oFunctionTemplate & ")", ImageList16.Images(161))
                                    AddHandler MenuFunction.Click, AddressOf OnMenuEditSetFunction
                                    MenuFunction.Tag = myParserFunction
                                    MenuFunction.Text = oFirstKey & " , " & myParserFunction.FunctionName & "(" & oFunctionTemplate & ")"
                                    MenuEditFunctions.DropDownItems.Add(MenuFunction)

                                Next
                        End Select

                        ' Each sub-menu is enabled only when it gained at least one child. The
                        ' functions button image is reset on every pass, including the empty-list
                        ' path, so it always reflects whether any set function exists.
                        MenuRemoveFunctions.Enabled = (MenuRemoveFunctions.DropDownItems.Count > 0)
                        MenuEditFunctions.Enabled = (MenuEditFunctions.DropDownItems.Count > 0)
                        If MenuRemoveFunctions.Enabled Then
                            ToolButtonFunctions.Image = ImageList16.Images(196)
                        Else
                            ToolButtonFunctions.Image = ImageList16.Images(53)
                        End If
                    Else
                        ToolButtonFunctions.Image = ImageList16.Images(53)
                    End If

                    ' ToolButtonCreateSet.Enabled was just set from this same item count, so in
                    ' effect this only requires a non-empty list.
                    If ListViewControl.Items.Count > 0 AndAlso ToolButtonCreateSet.Enabled = True Then

                        Dim myLiItem As ListViewItem

                        For Each myLiItem In ListViewControl.Items

                            ' Comparing True with an exact GetType match means a subclass of a
                            ' listed type does not match. Each recognised Tag type contributes the
                            ' unique name of the hierarchy it belongs to.
                            Dim isTypeDim As Boolean = True

                            ' A Tag of Nothing makes GetType throw, which the outer Catch absorbs,
                            ' ending the pass.
                            If isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)) Then
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName)
                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)) Then
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).HierarchyUniqueName)
                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)) Then
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Level.HierarchyUniqueName)
                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)) Then
                                ' CPMember reaches its hierarchy through its Parent's Level,
                                ' unlike Member, which uses its own Level.
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).Parent.Level.HierarchyUniqueName)
                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)) Then
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel).Level.HierarchyUniqueName)
                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)) Then
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).Level.HierarchyUniqueName)
                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)) Then
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).Level.HierarchyUniqueName)
                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)) Then
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).Level.HierarchyUniqueName)
                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)) Then
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).Heirarchy.UniqueName)
                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)) Then
                                mvarSetHierarchies.Add(CType(myLiItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).Level.HierarchyUniqueName)


                            ElseIf isTypeDim = (myLiItem.Tag.GetType Is GetType(NamedSet)) Then

                                ' A named set can span several hierarchies and contributes each
                                ' one; a set with no hierarchies contributes nothing.
                                Dim MyNamedSet As NamedSet = CType(myLiItem.Tag, NamedSet)

                                If MyNamedSet.Heirarchies.Count > 0 Then
                                    For Each myHeirarchy As Heirarchy In MyNamedSet.Heirarchies
                                        mvarSetHierarchies.Add(myHeirarchy.UniqueName)
                                    Next
                                End If

                            Else

                                ' An item of any other type discards the saved order and returns
                                ' at once, skipping the create-set menu, the enable step and the
                                ' caption update for this pass.
                                mvarOrganizeDimensions.Clear()
                                Exit Sub
                            End If
                        Next

                        ' The names are processed in the order their items appear in the list.
                        If mvarSetHierarchies.Count > 0 Then

                            Dim myHeirarchy As Heirarchy
                            Dim myDimToolStrip As ToolStripMenuItem
                            Dim myDimMenuSetToolStrip As ToolStripMenuItem
                            Dim myTempCPHeirarchy As CPHeirarchy
                            Dim myItemIndex As Integer
                            Dim myNewCPHeirarchies As CPHeirarchies
                            Dim myCPHeirarchy As CPHeirarchy

                            For myItemIndex = 0 To mvarSetHierarchies.Count - 1
                                myHeirarchy = Nothing

                                ' A name the cube cannot resolve produces neither a CPHeirarchy
                                ' nor a menu entry.
                                myHeirarchy = Cube.HeirarchyFromUniqueName(mvarSetHierarchies(myItemIndex))
                                If Not (myHeirarchy Is Nothing) Then
                                    myTempCPHeirarchy = New CPHeirarchy(myHeirarchy)
                                    ' The resolved hierarchy is wrapped and appended to
                                    ' CPHeirarchies, which the Clone call below reads.
                                    CPHeirarchies.Add(myTempCPHeirarchy)
                                End If

                                If Not (myHeirarchy Is Nothing) Then

                                    myDimMenuSetToolStrip = Nothing

                                    ' A hierarchy whose unique name differs from its dimension's
                                    ' is shown as "Dimension.Hierarchy" and tagged with the
                                    ' hierarchy; otherwise the entry stands for the dimension
                                    ' itself and is tagged with the dimension.
                                    If myHeirarchy.Dimension.UniqueName <> myHeirarchy.UniqueName Then
                                        ' For any server type other than OLAP_UNSELECTED2000 the
                                        ' icon follows HierarchyOrigin, with local and
                                        ' unrecognised origins sharing one image.
                                        If Not (myHeirarchy.ServerType = OlapServerType.OLAP_UNSELECTED2000) Then
                                            Select Case myHeirarchy.HierarchyOrigin
                                                Case HierarchyOriginEnum.OLAP_SHARED_DIMENSION
                                                    myDimMenuSetToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(48))
                                                Case HierarchyOriginEnum.OLAP_VIRTUAL_DIMENSION
                                                    myDimMenuSetToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(47))
                                                Case HierarchyOriginEnum.OLAP_LOCAL_DIMENSION
                                                    myDimMenuSetToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(46))
                                                Case Else
                                                    myDimMenuSetToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(46))
                                            End Select
                                        Else
                                            myDimMenuSetToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(11))
                                        End If

                                        If Not (myDimMenuSetToolStrip Is Nothing) Then

                                            myDimMenuSetToolStrip.Text = myHeirarchy.Dimension.Name & "." & myHeirarchy.Name
                                            myDimMenuSetToolStrip.Tag = myHeirarchy
                                        End If
                                    Else

                                        ' Select Case True takes the first flag that is set, so a
                                        ' dimension flagged both standard and time gets the
                                        ' standard icon, and one with no flag set falls back to
                                        ' that same image.
                                        Select Case True
                                            Case myHeirarchy.Dimension.IsStandardDimension
                                                myDimMenuSetToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(6))
                                            Case myHeirarchy.Dimension.IsTimeDimension
                                                myDimMenuSetToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(9))
                                            Case myHeirarchy.Dimension.IsMeasureDimension
                                                myDimMenuSetToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(10))
                                            Case Else
                                                myDimMenuSetToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(6))
                                        End Select
                                        If Not (myDimMenuSetToolStrip Is Nothing) Then

                                            myDimMenuSetToolStrip.Text = myHeirarchy.Dimension.Name
                                            myDimMenuSetToolStrip.Tag = myHeirarchy.Dimension
                                        End If
                                    End If

                                    ' Each entry gets two children, Set and Member, both carrying
                                    ' the entry's Tag so their handlers receive the same hierarchy
                                    ' or dimension.
                                    If Not (myDimMenuSetToolStrip Is Nothing) Then

                                        myDimToolStrip = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0003_ELEMENT_SET, ImageList16Olap.Images(42), AddressOf OnMenuCreateSet)
                                        myDimToolStrip.Tag = myDimMenuSetToolStrip.Tag
                                        myDimMenuSetToolStrip.DropDownItems.Add(myDimToolStrip)

                                        myDimToolStrip = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0003_ELEMENT_MEMBER, ImageList16Olap.Images(34), AddressOf OnMenuCreateMember)
                                        myDimToolStrip.Tag = myDimMenuSetToolStrip.Tag
                                        ' The parent entry is added to the drop-down before its
                                        ' second child; the order of these two Adds does not
                                        ' change the menu that results.
                                        ToolButtonCreateSet.DropDownItems.Add(myDimMenuSetToolStrip)
                                        myDimMenuSetToolStrip.DropDownItems.Add(myDimToolStrip)
                                    End If
                                End If
                            Next

                            ' CPHeirarchies is replaced only when at least one menu entry was
                            ' built. Clone runs before Clear, so the new collection is built while
                            ' the old one still holds its contents.
                            If ToolButtonCreateSet.DropDownItems.Count > 0 AndAlso mvarSetHierarchies.Count > 0 AndAlso CPHeirarchies.Count > 0 Then

                                myNewCPHeirarchies = CPHeirarchies.Clone(mvarSetHierarchies)
                                mvarCPHeirarchies.Clear()
                                mvarCPHeirarchies = myNewCPHeirarchies

                                ' PrepareDimFunctions is re-run against the replaced collection.
                                PrepareDimFunctions()
                            Else
                                mvarCPHeirarchies.Clear()
                            End If

                            ' Image 200 is the default; it switches to 196, the same index the
                            ' functions button uses when functions exist, as soon as one hierarchy
                            ' has inner functions.
                            ToolButtonDimensionFunctions.Image = ImageList16.Images(200)

                            If mvarCPHeirarchies.Count > 0 Then
                                For Each myCPHeirarchy In mvarCPHeirarchies
                                    If myCPHeirarchy.CPInnerFunctions.Count > 0 Then
                                        ToolButtonDimensionFunctions.Image = ImageList16.Images(196)
                                        Exit For
                                    End If
                                Next
                            End If

                            ' With two or more dimension entries the menu also offers an
                            ' all-named-set item and a tuple item, both tagged with the Cube
                            ' instead of a single hierarchy.
                            If ToolButtonCreateSet.DropDownItems.Count > 0 Then
                                If ToolButtonCreateSet.DropDownItems.Count > 1 Then
                                    ToolButtonCreateSet.DropDownItems.Add(New ToolStripSeparator)

                                    myDimToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(42))
                                    myDimToolStrip.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ALL_NAMED_SET
                                    myDimToolStrip.Tag = Cube
                                    AddHandler myDimToolStrip.Click, AddressOf OnMenuCreateSet
                                    ToolButtonCreateSet.DropDownItems.Add(myDimToolStrip)
                                    ToolButtonCreateSet.DropDownItems.Add(New ToolStripSeparator)


                                    myDimToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(38))
                                    myDimToolStrip.Text = My.Resources.CubePlayerLocalization.Z0023_TUPLE_CREATE
                                    myDimToolStrip.Tag = Cube
                                    AddHandler myDimToolStrip.Click, AddressOf OnMenuCreateTuple
                                    ToolButtonCreateSet.DropDownItems.Add(myDimToolStrip)

                                Else

                                    ' With a single entry, a tuple item is offered only when
                                    ' measures are placed on this same axis and the measure list
                                    ' has items.
                                    If Not (Me.CPParentForm Is Nothing) Then
                                        Dim myParentMeasureSource As QueryDesignerDataSource = Nothing
                                        myParentMeasureSource = Me.CPParentForm.MeasureDataSource

                                        If Me.DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then

                                            If Me.CPParentForm.IsMeasureInColumn AndAlso Not (myParentMeasureSource Is Nothing) AndAlso Not (myParentMeasureSource.ListViewControl Is Nothing) AndAlso myParentMeasureSource.ListViewControl.Items.Count > 0 Then
                                                ToolButtonCreateSet.DropDownItems.Add(New ToolStripSeparator)

                                                myDimToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(38))
                                                myDimToolStrip.Text = "Create Tuple"
                                                myDimToolStrip.Tag = Cube
                                                AddHandler myDimToolStrip.Click, AddressOf OnMenuCreateTuple
                                                ToolButtonCreateSet.DropDownItems.Add(myDimToolStrip)
                                            End If

                                        ElseIf Me.DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then

                                            If Me.CPParentForm.IsMeasureInRow AndAlso Not (myParentMeasureSource Is Nothing) AndAlso Not (myParentMeasureSource.ListViewControl Is Nothing) AndAlso myParentMeasureSource.ListViewControl.Items.Count > 0 Then
                                                ToolButtonCreateSet.DropDownItems.Add(New ToolStripSeparator)

                                                myDimToolStrip = New ToolStripMenuItem(ImageList16Olap.Images(38))
                                                myDimToolStrip.Text = "Create Tuple"
                                                myDimToolStrip.Tag = Cube
                                                AddHandler myDimToolStrip.Click, AddressOf OnMenuCreateTuple
                                                ToolButtonCreateSet.DropDownItems.Add(myDimToolStrip)
                                            End If

                                        End If
                                    End If

                                End If
                            End If

                            ' The Then part is empty, so the Else appends "[Measures]" for a
                            ' column list only when MySource reports measures on columns and the
                            ' measure list has items. It comes after the menu and CPHeirarchies
                            ' were built, so it affects only the organize counts below.
                            If Not (Me.DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData) OrElse Not (MySource.IsMeasureInColumn) OrElse Not (MySource.MeasureDataSource.ListViewControl.Items.Count > 0) Then
                            Else
                                mvarSetHierarchies.Add("[Measures]")
                            End If

                            ' For a row list the test is that measures are not on columns.
                            ' Example: RowData, IsMeasureInColumn False and 2 measures appends
                            ' "[Measures]", so one listed dimension counts as two for organizing.
                            If Not (Me.DataType = QueryDesignerDataSource.DataTypeEnum.RowData) OrElse (MySource.IsMeasureInColumn) OrElse Not (MySource.MeasureDataSource.ListViewControl.Items.Count > 0) Then
                            Else
                                mvarSetHierarchies.Add("[Measures]")
                            End If
                        End If
                    End If


                    ' Create-set is usable only if the rebuild produced entries; organizing needs
                    ' at least two hierarchies, "[Measures]" included.
                    ToolButtonCreateSet.Enabled = ToolButtonCreateSet.DropDownItems.Count > 0
                    ToolButtonOrganize.Enabled = mvarSetHierarchies.Count > 1
                    ToolButtonOrganizeDimensions.Enabled = mvarSetHierarchies.Count > 1
                    MenuUseGenerate.Enabled = mvarSetHierarchies.Count > 1
                    ' This second assignment overrides the one above, so MenuUseGenerate follows
                    ' the CPHeirarchies count alone.
                    MenuUseGenerate.Enabled = CPHeirarchies.Count > 1

                    Dim myOrganized As Boolean
                    Dim myIndex As Integer

                    ' The saved order is reconciled with the current hierarchies. With one or none
                    ' it is cleared and the Select is left, skipping the rebuild. With the same
                    ' count and every name found by key, the saved order is kept. Otherwise, or if
                    ' a lookup throws, it is cleared and rebuilt in list order.
                    Try
                        If mvarSetHierarchies.Count <= 1 Then
                            mvarOrganizeDimensions.Clear()
                            Exit Select
                        ElseIf Not (mvarSetHierarchies.Count = mvarOrganizeDimensions.Count) Then
                            mvarOrganizeDimensions.Clear()
                        Else
                            myOrganized = True
                            For myIndex = 0 To mvarSetHierarchies.Count - 1

                                ' Example: current {[A],[B]} and saved {[B],[A]}: the counts match
                                ' and both keys resolve, so the user's [B],[A] order survives.
                                ' Adding [C] gives 3 against 2, and a rebuild as [A],[B],[C].
                                If mvarOrganizeDimensions(mvarSetHierarchies(myIndex)) Is Nothing Then
                                    myOrganized = False
                                End If

                            Next
                            If myOrganized Then Exit Select
                        End If
                    Catch ex As Exception
                        mvarOrganizeDimensions.Clear()
                    End Try

                    ' Reached only when the saved order no longer fits, so it is emptied here
                    ' before being refilled.
                    mvarOrganizeDimensions.Clear()

                    ' The count is always above 1 here, because the one-or-none case left the
                    ' Select earlier.
                    If mvarSetHierarchies.Count > 1 Then
                        For myIndex = 0 To mvarSetHierarchies.Count - 1
                            mvarOrganizeDimensions.Add(mvarSetHierarchies(myIndex))
                        Next
                    End If

                ' The measure list has no set or function tools; it gets a measure-position
                ' button, an organize drop-down and a delete button.
                Case QueryDesignerDataSource.DataTypeEnum.MeasureData

                    ' ToolButtonOrganize guards this whole creation block, so the position, delete
                    ' and organize items are created only on a call where the organize drop-down
                    ' does not exist yet.
                    If ToolButtonOrganize Is Nothing Then

                        If ToolButtonMeasurePosition Is Nothing Then
                            ToolButtonMeasurePosition = New ToolStripButton(ImageList16.Images(131))
                            ToolButtonMeasurePosition.Text = "Ivo"
                            ToolButtonMeasurePosition.ToolTipText = msgChangeMeasurePosition
                            ToolButtonMeasurePosition.ImageAlign = ContentAlignment.MiddleLeft
                            ToolButtonMeasurePosition.TextAlign = ContentAlignment.MiddleCenter
                            ToolButtonMeasurePosition.Alignment = ToolStripItemAlignment.Left
                            ToolStripGeneral.Items.Add(ToolButtonMeasurePosition)
                            SHTitle.Visible = False
                        End If

                        ToolButtonOrganize = New ToolStripDropDownButton(ImageList16.Images(ImageListMap16.ChooseDimension))
                        ToolStripGeneral.Items.Add(ToolButtonOrganize)
                        ToolButtonOrganize.DisplayStyle = ToolStripItemDisplayStyle.Image
                        ToolButtonOrganize.ToolTipText = msgPOPUP_MENU_ORGANIZE

                        If ToolButtonDelete Is Nothing Then
                            ToolButtonDelete = New ToolStripButton(ImageList16.Images(177))
                            ToolButtonDelete.ToolTipText = My.Resources.CubePlayerLocalization.POPUP_MENU_DELETE
                            ToolButtonDelete.ImageAlign = ContentAlignment.MiddleRight
                            ToolButtonDelete.Alignment = ToolStripItemAlignment.Right
                            ToolButtonDelete.AllowDrop = True
                            AddHandler ToolButtonDelete.DragOver, AddressOf OnListViewDragOver
                            AddHandler ToolButtonDelete.DragDrop, AddressOf OnListViewDragDrop
                            ToolStripGeneral.Items.Add(ToolButtonDelete)
                        End If

                        If ToolButtonOrganizeDimensions Is Nothing Then
                            ToolButtonOrganizeDimensions = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_ORGANIZE_DIMENSIONS, ImageList16.Images(159))
                            ToolButtonOrganize.DropDownItems.Add(ToolButtonOrganizeDimensions)
                        End If

                        ' New organize controls start disabled; the block below enables them when
                        ' the layout allows it.
                        ToolButtonOrganize.Enabled = False
                        ToolButtonOrganizeDimensions.Enabled = False
                    End If


                    If Not (Me.CPParentForm Is Nothing) Then

                        MyColumnSource = CPParentForm.ColumnDataSource
                        MyMeasureSource = CPParentForm.MeasureDataSource
                        MyRowSource = CPParentForm.RowDataSource

                        ' Organizing is possible only when measures share an axis whose list has
                        ' items and the measure list is non-empty. Column placement offers up/down
                        ' with one image, row placement left/right with another.
                        If CPParentForm.IsMeasureInColumn Then

                            If Not (MyColumnSource Is Nothing) AndAlso Not (MyMeasureSource Is Nothing) Then

                                If MyColumnSource.ListViewControl.Items.Count > 0 AndAlso MyMeasureSource.ListViewControl.Items.Count > 0 Then
                                    ToolButtonOrganize.Enabled = True
                                    ToolButtonOrganizeDimensions.Enabled = True
                                    ToolButtonOrganizeDimensions.Text = My.Resources.CubePlayerLocalization.Z0022_MOVE_UP_DOWN
                                    ToolButtonOrganizeDimensions.Image = ImageList16.Images(176)
                                    ToolButtonOrganize.Image = ImageList16.Images(67)
                                Else
                                    ToolButtonOrganize.Enabled = False
                                    ToolButtonOrganizeDimensions.Enabled = False
                                End If
                            End If

                        ElseIf CPParentForm.IsMeasureInRow Then

                            If Not (MyRowSource Is Nothing) AndAlso Not (MyMeasureSource Is Nothing) Then
                                If MyRowSource.ListViewControl.Items.Count > 0 AndAlso MyMeasureSource.ListViewControl.Items.Count > 0 Then
                                    ToolButtonOrganize.Enabled = True
                                    ToolButtonOrganizeDimensions.Enabled = True
                                    ToolButtonOrganizeDimensions.Text = My.Resources.CubePlayerLocalization.Z0022_MOVE_LEFT_RIGHT
                                    ToolButtonOrganizeDimensions.Image = ImageList16.Images(52)
                                    ToolButtonOrganize.Image = ImageList16.Images(67)

                                Else
                                    ToolButtonOrganize.Enabled = False
                                    ToolButtonOrganizeDimensions.Enabled = False
                                End If
                            End If

                        Else

                            ' Measures on neither axis, or no parent form, leave organizing
                            ' disabled.
                            ToolButtonOrganize.Enabled = False
                            ToolButtonOrganizeDimensions.Enabled = False

                        End If
                    Else
                        ToolButtonOrganize.Enabled = False
                        ToolButtonOrganizeDimensions.Enabled = False
                    End If

                    ' MyMeasureSource was re-read above, or is still Nothing from the start of the
                    ' method when there is no parent form, in which case the delete button is left
                    ' as it is.
                    If Not (MyMeasureSource Is Nothing) AndAlso Not (ToolButtonDelete Is Nothing) Then
                        If MyMeasureSource.ListViewControl.Items.Count > 0 Then
                            ToolButtonDelete.Visible = True
                            ToolButtonDelete.Enabled = True
                        Else
                            ToolButtonDelete.Visible = False
                            ToolButtonDelete.Enabled = False
                        End If
                    End If


            End Select

            ' After the arms, the organize item's text and image are re-applied for row and column
            ' lists; the measure list keeps what its arm set.
            If Not (ToolButtonOrganizeDimensions Is Nothing) Then
                If DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then
                    ToolButtonOrganizeDimensions.Image = ImageList16.Images(176)
                    ToolButtonOrganizeDimensions.Text = My.Resources.CubePlayerLocalization.Z0022_MOVE_UP_DOWN
                ElseIf DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
                    ToolButtonOrganizeDimensions.Image = ImageList16.Images(52)
                    ToolButtonOrganizeDimensions.Text = My.Resources.CubePlayerLocalization.Z0022_MOVE_LEFT_RIGHT
                End If
            End If
            ' The caption is set for row and column lists only; filter passes returned earlier,
            ' and the measure list keeps whatever caption it already had.
            If DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then
                Caption = My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN
            ElseIf DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
                Caption = My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
End Namespace
