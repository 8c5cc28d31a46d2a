' Builds and shows the right-click popup menu of the cube player's query grid when the mouse
' button is released over a cell, and picks the items by where the click landed. The method first
' drops clicks on a result with no column hierarchies, on member-property data cells and on
' trailing subtotal rows or columns. It then takes one of two paths: one for header and caption
' cells, one for data cells inside the fixed-row and fixed-column bounds. Each path finds the
' clicked QueryTableParserMember, or the full member set of the cell, from mvarQueryTableResult
' and the grid's per-cell user data. It stores that member in the Tag of shared class-level menu
' items, whose click handlers read it back, and appends those items to PopupMenu. The items are
' reused across clicks, so their drop-down lists are cleared before each rebuild, and every exit
' restores the default cursor.
Imports System.Data.Common
Imports System.Drawing.Drawing2D

Imports GarroTix.Strings
Imports GarroTix.Converters
Imports GarroTix.CP3.Expressions
Imports GarroTix.Constants

Imports GarroTix.Connectors.MSOlap80.AdomdConstants

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Controls.ControlBase


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' MyRow and MyColumn are grid coordinates of the released cell, and e is used only to place
    ''' the popup at the mouse position. MyGridControl is read for user data and display values but
    ''' is not reassigned inside the method.
    ''' </summary>
    Protected Overridable Sub OnFullMouseUp(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' The wait cursor stays on until the ExitMouseUp label at the end. Every early exit in
        ' this method jumps there, so any new early return must also use GoTo ExitMouseUp rather
        ' than Exit Sub, or the busy cursor will remain after the menu closes.
        Cursor = Cursors.WaitCursor

        ' The flag is set before any branch reads it. Every copy-special and paste decision
        ' further down tests this flag, on both the header path and the data-cell path.
        Me.AllowCopySpecial = True

        ' The clipboard check runs before any menu is built. The paste branches below read
        ' ExternalClipboardEmpty when they decide whether to add the paste-from-external-clipboard
        ' entry.
        OnMenuCheckClipboard_External(Me, Nothing)

        Dim i As Integer
        ' Holds the member behind the clicked header cell. Later it is reused as the For Each
        ' variable over full members and exception members, so after those loops it holds the last
        ' member iterated, not the clicked one.
        Dim MyCurrentParserMember As QueryTableParserMember = Nothing
        ' Unique names of the clicked data cell's full members. It is filled only when the
        ' isolate-cell item is built, and it feeds the run-action lookup and each action's
        ' CellMembers list.
        Dim MDXColumnsAxis As New CPStrings
        ' Unique names of the measure-exception last-level members, filled at the same point as
        ' MDXColumnsAxis. A non-empty list is what allows the drill-through items on the data-cell
        ' path.
        Dim DrillThroughRowsAxis As New CPStrings
        ' Set only when a non-measure header click lands on the member's own caption. It gates the
        ' member-properties items built near the end of the header path.
        Dim bMustAddSort As Boolean = False

        '2012.04.11.
        Dim GridColumnNumberCorrect As Integer = GridColumnNumberCorrection 'so that all drill actions are performed as if there is no row numbering visible

        ' Both drill-direction flags are reset on every click. Only the column-header and
        ' row-header cases below set them, so a caption click, a data-cell click or a click on the
        ' area right of the data columns leaves both False.
        myDrillOnRows = False
        myDrillOnColumns = False

        Dim bMustCorrect As Boolean = False
        ' The fixed counts come from the query result, not from the grid. The header tests below
        ' also use the grid's own Rows.Fixed, and the row-parser lookup subtracts this result
        ' value from the clicked row.
        Dim nFixedColumnCount As Integer = mvarQueryTableResult.FixedColumnCount
        Dim nFixedRowCount As Integer = mvarQueryTableResult.FixedRowCount

        'no need to check at the beginning 2 times for slicer case
        Dim IsSlicerCase As Boolean = QueryTableResult IsNot Nothing AndAlso QueryTableResult.CPColumnQueryHierarchies IsNot Nothing

        ' Members that define the clicked cell, returned by GetFullMembers. On the data path its
        ' first item becomes the Tag of the More Options and table filter items, and the whole
        ' collection tags the drill groups.
        Dim QueryTableFullMembers As QueryTableParserMembers
        ' Measure-exception last-level members, passed to GetFullMembers on both paths and read
        ' afterwards. It is Nothing until something assigns it, and every use below checks for
        ' that first.
        Dim MeasureExceptionsLastLevelParserMembers As QueryTableParserMembers
        ' Holds the clicked header cell's displayed text. It is compared with the parser member's
        ' caption to tell a click on the member itself from a click on another cell.
        Dim sMeasureUniqueName As String
        Dim MyMenuItem As ToolStripMenuItem
        Dim subMenuIsolate As ToolStripMenuItem
        Dim menuColumnZeroDrillUp As ToolStripMenuItem
        Dim menucolumnZeroDrillUpSort As ToolStripMenuItem
        Dim menuSortDscd As ToolStripMenuItem

        ' A result with a column hierarchy collection that holds no entries has nothing to attach
        ' a menu to, so the handler leaves without showing one. When CPColumnQueryHierarchies is
        ' Nothing, this test is skipped and processing goes on.
        If IsSlicerCase Then
            If QueryTableResult.CPColumnQueryHierarchies.Count < 1 Then
                GoTo ExitMouseUp
            End If
        End If

        'DMA case -> user clicked on property and empty cell
        If MyRow >= QueryTableResult.FixedRowCount AndAlso Not MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing _
            AndAlso MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
            ' A data-area cell whose user data is an ADOMD MemberProperty gets no menu at all. The
            ' click ends here, before any menu state is touched or cleared.
            GoTo ExitMouseUp
        End If

        ' The culture is fixed once per instance, while the field is still Nothing, and is handed
        ' to the localization resource class. Every My.Resources caption used below then resolves
        ' in that same culture, on this click and on later ones.
        If mvarCulture Is Nothing Then


            mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            My.Resources.CubePlayerLocalization.Culture = mvarCulture

        End If

        ' The push-to-filter icon depends on the mode: one image in dashboard DA mode, another
        ' otherwise. It is set here, before any of the branches that may add
        ' MenuPushDimensionToFilter to the popup.
        If IsItDashboard AndAlso IsItDAmode Then
            MenuPushDimensionToFilter.Image = ImageList16.Images(206)
        Else
            MenuPushDimensionToFilter.Image = ImageList16.Images(11)
        End If

        ' menuAddDimension is rebuilt when the result was cleared after execution or its drop-down
        ' list is missing, which drops any stale level items. A field that is still Nothing is
        ' left alone; this block does not create it.
        If Not menuAddDimension Is Nothing Then
            If QueryTableResult.ClearedAfterExecution OrElse menuAddDimension.DropDownItems Is Nothing OrElse menuAddDimension.DropDownItems.Count < 0 Then
                menuAddDimension = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_CUBE_DIMENSIONS, ImageList16.Images(125), AddressOf OnMenuAddDimension)
                menuAddDimension.Name = "Add Cube Dimensions"
            End If
        End If

        ' Member-property items are rebuilt on each click, so the shared submenu is emptied up
        ' front. Only the bMustAddSort branch on the header path refills it.
        If Not menuMemberProperties Is Nothing Then
            menuMemberProperties.DropDownItems.Clear()
        End If

        With MyGridControl

            ' Tests for a data cell: the row is past the grid's fixed rows, the column is past the
            ' result's fixed columns, and both lie inside the grid. With 2 fixed rows and 3 fixed
            ' columns, cell (2,3) is a data cell, while (1,5) is a header and takes the header
            ' path.
            bMustCorrect = (MyRow >= .Rows.Fixed AndAlso MyRow < .Rows.Count AndAlso MyColumn >= nFixedColumnCount AndAlso MyColumn < .Cols.Count)


            ' The cell style is updated for the clicked cell before the subtotal exits below, so
            ' even clicks that end without a menu pass through this call.
            SetCellStyleOnMouseDown(MyGridControl, MyRow, MyColumn)

            ' Clicks in the trailing subtotal columns below the fixed rows end the handler with no
            ' menu. With 12 grid columns and SumColumnCount 2, columns 10 and 11 qualify. The
            ' column count comes from GridQueryControl, not from the MyGridControl argument.
            If MyRow > nFixedRowCount AndAlso MyColumn >= (GridQueryControl.Cols.Count - QueryTableResult.SumColumnCount) Then
                'this is the case where user clicked on the grid's sub totals (columns or rows ) cell
                GoTo ExitMouseUp
            End If


            ' Clicks in the trailing subtotal rows also end the handler, at any column including
            ' the header columns. With 30 rows and SumRowCount 1, row 29 gets no menu.
            If MyRow >= (GridQueryControl.Rows.Count - QueryTableResult.SumRowCount) Then
                'this is the case where user clicked on the grid's sub totals (columns or rows ) cell
                GoTo ExitMouseUp
            End If

            ' Header path, covering column headers, row headers and caption cells. The shared
            ' submenus are emptied first because the items left from the previous click would
            ' otherwise pile up under them.
            If Not bMustCorrect Then

                If PopupMenu.Items.Count > 0 Then
                    PopupMenu.Items.Clear()
                End If

                menuFilter.DropDownItems.Clear()
                menuIsolate.DropDownItems.Clear()
                MenuExceptions.DropDownItems.Clear()
                menuCopySpecial.DropDownItems.Clear()
                MyCurrentParserMember = Nothing

                ' Select Case on a True value picks the first Case whose condition evaluates to
                ' True. The order of the three cases therefore matters, and clicks that match
                ' none, such as column 0, fall to the empty Case Else with no member.
                Dim bUseRowColParser As Boolean = True
                Select Case bUseRowColParser

                    ' Column header over a data column. With FixedColumnCount 3 and ColumnCount 5,
                    ' columns 3 to 7 qualify, and column 5 maps to parser column 2. The grid's
                    ' user data replaces the parser result when the parser returns nothing or
                    ' results are interpreted as a cube.
                    Case (MyRow < .Rows.Fixed AndAlso MyColumn >= mvarQueryTableResult.FixedColumnCount AndAlso MyColumn < mvarQueryTableResult.FixedColumnCount + mvarQueryTableResult.ColumnCount AndAlso MyColumn > 0)
                        MyCurrentParserMember = mvarQueryTableResult.GetColumnParserMember(MyRow, MyColumn - nFixedColumnCount)
                        If MyCurrentParserMember Is Nothing Or Me.ResultsMode = GridResultsModeEnum.InterpretAsCube Then

                            If Not MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing AndAlso MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(QueryTableParserMember) Then
                                MyCurrentParserMember = CType(MyGridControl.GetUserData(MyRow, MyColumn), QueryTableParserMember)
                            End If
                        End If

                        myDrillOnColumns = True
                    ' Row header cell. The parser is asked for row MyRow minus the result's fixed
                    ' rows and for column MyColumn minus GridColumnNumberCorrect. Column 0 is
                    ' excluded by the MyColumn > 0 test.
                    Case (MyRow >= .Rows.Fixed AndAlso MyColumn < mvarQueryTableResult.FixedColumnCount AndAlso MyColumn > 0)
                        MyCurrentParserMember = mvarQueryTableResult.GetRowParserMember(MyRow - nFixedRowCount, MyColumn - GridColumnNumberCorrect)
                        If MyCurrentParserMember Is Nothing Or Me.ResultsMode = GridResultsModeEnum.InterpretAsCube Then
                            If Not MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing AndAlso MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(QueryTableParserMember) Then
                                MyCurrentParserMember = CType(MyGridControl.GetUserData(MyRow, MyColumn), QueryTableParserMember)
                            End If
                        End If
                        myDrillOnRows = True

                    ' Header cell to the right of the last data column, which is column 8 onwards
                    ' when FixedColumnCount is 3 and ColumnCount is 5. Outside cube interpretation
                    ' only a Sort submenu is shown; in cube mode the case falls through with no
                    ' member.
                    Case (MyRow < .Rows.Fixed AndAlso MyColumn >= mvarQueryTableResult.FixedColumnCount AndAlso MyColumn >= mvarQueryTableResult.FixedColumnCount + mvarQueryTableResult.ColumnCount AndAlso MyColumn > 0)
                        'modified for Grouping view as will rollup to the columns heaers when user click anywher ein the grid!
                        If QueryTableResult.ResultsMode <> GridResultsModeEnum.InterpretAsCube Then
                            If PopupMenu.Items.Count > 0 Then
                                PopupMenu.Items.Clear()
                            End If

                            menuColumnZeroDrillUp = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))
                            menucolumnZeroDrillUpSort = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), AddressOf OnSortAscending)
                            menuSortDscd = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), AddressOf OnSortDescending)

                            ' Both sort items carry MyCurrentParserMember, which is still Nothing
                            ' here because this case does not assign it. OnSortAscending and
                            ' OnSortDescending receive that Tag.
                            menucolumnZeroDrillUpSort.Tag = MyCurrentParserMember
                            menuSortDscd.Tag = MyCurrentParserMember

                            menuColumnZeroDrillUp.DropDownItems.Add(menucolumnZeroDrillUpSort)
                            menuColumnZeroDrillUp.DropDownItems.Add(menuSortDscd)
                            PopupMenu.Items.Add(menuColumnZeroDrillUp)
                            ' The popup opens at the mouse position converted to screen
                            ' coordinates. Control then jumps to the exit, so no other items are
                            ' added for this cell.
                            PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))
                            GoTo ExitMouseUp 'no futher processing 
                        End If
                    Case Else

                End Select

                ' No parser member was found, so the cell may be a caption holding a Dimension, a
                ' Heirarchy, an ADOMD MemberProperty or the row-number marker string. The whole
                ' block sits in a Try with an empty Catch, so a failure leaves whatever menu was
                ' already built or shown.
                If MyCurrentParserMember Is Nothing Then
                    Try
                        ' Exit Try leaves the block with no menu when the cell carries no user
                        ' data.
                        If MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing Then
                            Exit Try
                        End If

                        Dim MDXRowsAxisData As New CPStrings
                        Dim sUniquename As String = ""
                        Dim sName As String = ""
                        Dim LastDimensionIsOk As Boolean = True
                        ' The same Select Case True pattern is used here. The first matching type
                        ' fills sUniquename, which locates the clicked entry in the row list
                        ' below, and sName, which appears in the menu captions.
                        Select Case LastDimensionIsOk
                            Case (MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(Dimension))
                                sUniquename = CType(MyGridControl.GetUserData(MyRow, MyColumn), Dimension).UniqueName
                                sName = CType(MyGridControl.GetUserData(MyRow, MyColumn), Dimension).Name
                            ' A hierarchy caption reads Dimension.Hierarchy, for example
                            ' Time.Fiscal, so hierarchies with the same name in different
                            ' dimensions stay distinct in the menu captions.
                            Case (MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(Heirarchy))
                                sUniquename = CType(MyGridControl.GetUserData(MyRow, MyColumn), Heirarchy).UniqueName
                                sName = CType(MyGridControl.GetUserData(MyRow, MyColumn), Heirarchy).Dimension.Name & "." & CType(MyGridControl.GetUserData(MyRow, MyColumn), Heirarchy).Name

                            Case (MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty))
                                sUniquename = CType(MyGridControl.GetUserData(MyRow, MyColumn), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                                sName = CType(MyGridControl.GetUserData(MyRow, MyColumn), Microsoft.AnalysisServices.AdomdClient.MemberProperty).Name & "." & CType(MyGridControl.GetUserData(MyRow, MyColumn), Microsoft.AnalysisServices.AdomdClient.MemberProperty).Name

                            ' The row-number header cell is recognised by the literal string
                            ' stored in its user data. Outside cube mode it gets only Remove Row
                            ' Numbers and a Sort submenu, then the handler exits.
                            Case (Not MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing _
                                AndAlso MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(String) AndAlso CStr(MyGridControl.GetUserData(MyRow, MyColumn)) = "RWNH")

                                If QueryTableResult.ResultsMode <> GridResultsModeEnum.InterpretAsCube Then
                                    If PopupMenu.Items.Count > 0 Then
                                        PopupMenu.Items.Clear()
                                    End If
                                    Dim MenuRWNHRemove As ToolStripMenuItem
                                    MenuRWNHRemove = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_REMOVE_ROW_NUMBERS, ImageList16.Images(28), AddressOf OnMenu_RowNumbersRemove)
                                    MenuRWNHRemove.Name = "REMOVE_RWNH"
                                    MenuRWNHRemove.Tag = "REMOVE_RWNH"
                                    PopupMenu.Items.Add(MenuRWNHRemove)

                                    menuColumnZeroDrillUp = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))
                                    menucolumnZeroDrillUpSort = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), AddressOf OnSortAscending)
                                    menuSortDscd = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), AddressOf OnSortDescending)

                                    menucolumnZeroDrillUpSort.Tag = MyCurrentParserMember
                                    menuSortDscd.Tag = MyCurrentParserMember

                                    menuColumnZeroDrillUp.DropDownItems.Add(menucolumnZeroDrillUpSort)
                                    menuColumnZeroDrillUp.DropDownItems.Add(menuSortDscd)
                                    PopupMenu.Items.Add(menuColumnZeroDrillUp)
                                    PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))
                                    GoTo ExitMouseUp 'no futher processing 
                                End If
                            Case Else

                        End Select

                        '2013.04.14.
                        '1. get all visible columns
                        For i = 1 To (QueryTableResult.FixedColumnCount - 1)
                            ' Collects, left to right, the unique names of the caption objects in
                            ' this row across fixed columns 1 onwards, leaving column 0 out. This
                            ' ordered list is the current row-axis layout that the move and remove
                            ' items rewrite; cells holding other user data types are skipped.
                            If Not MyGridControl.GetUserData(MyRow, i) Is Nothing Then
                                Dim bIsColumnObject As Boolean = True
                                Select Case bIsColumnObject
                                    Case (MyGridControl.GetUserData(MyRow, i).GetType() Is GetType(Dimension))
                                        MDXRowsAxisData.Add(CType(MyGridControl.GetUserData(MyRow, i), Dimension).UniqueName)
                                    Case (MyGridControl.GetUserData(MyRow, i).GetType() Is GetType(Heirarchy))
                                        MDXRowsAxisData.Add(CType(MyGridControl.GetUserData(MyRow, i), Heirarchy).UniqueName)
                                    Case (MyGridControl.GetUserData(MyRow, i).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty))
                                        MDXRowsAxisData.Add(CType(MyGridControl.GetUserData(MyRow, i), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName)
                                End Select
                            End If
                        Next

                        ' menuHierarchy is a class-level field. It keeps the clicked Heirarchy for
                        ' later use and stays unchanged when the caption cell holds another type.
                        If Not MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing AndAlso MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(Heirarchy) Then
                            menuHierarchy = CType(MyGridControl.GetUserData(MyRow, MyColumn), Heirarchy)
                        End If
                        Dim nCounter As Integer


                        ' The number of caption objects decides the layout. One object offers only
                        ' removal, two give a left/right pair, more than two enable both
                        ' directions by position, and zero adds nothing here and goes straight to
                        ' the row-number items.
                        nCounter = MDXRowsAxisData.Count
                        Dim menuColumnDrillDownDimensionRemove As ToolStripMenuItem
                        Dim menuColumnDrillDownDimensionMoveDown As ToolStripMenuItem
                        Dim menuColumnDrillDownDimensionMoveUp As ToolStripMenuItem

                        Dim colChangedPosition As CPStrings

                        Select Case nCounter
                            Case 1

                                If PopupMenu.Items.Count > 0 Then
                                    PopupMenu.Items.Clear()
                                End If

                                ' With a single row object, the remove item is captioned with
                                ' MENU_FILTER followed by the object's name in brackets.
                                menuColumnDrillDownDimensionRemove = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & sName & ")", ImageList16.Images(28), AddressOf OnMenuRowDimensionRemoveSP)

                                'code added for automatic editoring
                                menuColumnDrillDownDimensionRemove.Name = "REMOVE_DIMENSION"

                                ' The list is cleared before it is set as the Tag, so
                                ' OnMenuRowDimensionRemoveSP receives an empty layout: removing
                                ' the only row object leaves none on the axis.
                                MDXRowsAxisData.Clear()

                                menuColumnDrillDownDimensionRemove.Tag = MDXRowsAxisData
                                PopupMenu.Items.Add(menuColumnDrillDownDimensionRemove)
                                ' The popup is shown at this point. The row-number and sort items
                                ' further down are added to this same popup after Show has run.
                                PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))

                            Case 2

                                If PopupMenu.Items.Count > 0 Then
                                    PopupMenu.Items.Clear()
                                End If

                                ' With two objects, all three items start disabled and are enabled
                                ' by the position of the clicked entry. Move Left applies to the
                                ' object in position 1, Move Right to the object in position 0.
                                menuColumnDrillDownDimensionMoveUp = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_LEFT & " (" & sName & ")", ImageList16.Images(60), AddressOf OnMenuRowDimensionPositionSP)
                                menuColumnDrillDownDimensionMoveDown = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_RIGHT & " (" & sName & ")", ImageList16.Images(61), AddressOf OnMenuRowDimensionPositionSP)
                                menuColumnDrillDownDimensionRemove = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & sName & ")", ImageList16.Images(28), AddressOf OnMenuRowDimensionRemoveSP)
                                menuColumnDrillDownDimensionRemove.Name = "REMOVE_DIMENSION"

                                menuColumnDrillDownDimensionMoveUp.Enabled = False
                                menuColumnDrillDownDimensionMoveDown.Enabled = False
                                menuColumnDrillDownDimensionRemove.Enabled = False

                                PopupMenu.Items.Add(menuColumnDrillDownDimensionMoveUp)
                                PopupMenu.Items.Add(menuColumnDrillDownDimensionMoveDown)
                                PopupMenu.Items.Add(New ToolStripSeparator)
                                PopupMenu.Items.Add(menuColumnDrillDownDimensionRemove)

                                ' For layout [A, B], a click on B (i = 1) enables Move Left and
                                ' Remove, and a click on A enables Move Right and Remove. A name
                                ' that matches neither entry leaves all three items disabled.
                                For i = 0 To MDXRowsAxisData.Count - 1
                                    If MDXRowsAxisData(i).Equals(sUniquename) Then


                                        If i = 0 Then
                                            menuColumnDrillDownDimensionMoveDown.Enabled = True
                                            menuColumnDrillDownDimensionRemove.Enabled = True
                                        Else
                                            menuColumnDrillDownDimensionMoveUp.Enabled = True
                                            menuColumnDrillDownDimensionRemove.Enabled = True
                                        End If

                                    End If
                                Next

                                ' Remove's Tag is the layout without the clicked object, for
                                ' example [A] after a click on B. The Tag stays unset when nothing
                                ' else would remain.
                                If menuColumnDrillDownDimensionRemove.Enabled Then
                                    Dim MoveParams As CPStrings

                                    MoveParams = New CPStrings
                                    For i = 0 To MDXRowsAxisData.Count - 1
                                        If Not MDXRowsAxisData.Item(i).Equals(sUniquename) Then
                                            MoveParams.Add(MDXRowsAxisData.Item(i))
                                        End If
                                    Next
                                    If MoveParams.Count > 0 Then
                                        menuColumnDrillDownDimensionRemove.Tag = MoveParams
                                    End If
                                End If

                                'return back the dimension name to the collection in order to preserve the column position
                                If menuColumnDrillDownDimensionMoveDown.Enabled Then


                                    If Not Nothing Is MDXRowsAxisData.Item(sUniquename) Then
                                        MDXRowsAxisData.Remove(MDXRowsAxisData.Item(sUniquename))
                                    End If
                                    ' Move Right removes the clicked name and appends it, so [A,
                                    ' B] with A clicked becomes [B, A]. This edits MDXRowsAxisData
                                    ' itself rather than a copy; with two distinct names only one
                                    ' of the two direction items is enabled.
                                    MDXRowsAxisData.Add(sUniquename)
                                    menuColumnDrillDownDimensionMoveDown.Tag = MDXRowsAxisData
                                End If

                                If menuColumnDrillDownDimensionMoveUp.Enabled Then
                                    If Not Nothing Is MDXRowsAxisData.Item(sUniquename) Then
                                        MDXRowsAxisData.Remove(MDXRowsAxisData.Item(sUniquename))
                                    End If

                                    ' Move Left removes the clicked name and puts it first, so [A,
                                    ' B] with B clicked becomes [B, A].
                                    MDXRowsAxisData.Insert(0, sUniquename)
                                    menuColumnDrillDownDimensionMoveUp.Tag = MDXRowsAxisData
                                End If

                                PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))
                            Case Is > 2
                                If PopupMenu.Items.Count > 0 Then
                                    PopupMenu.Items.Clear()
                                End If

                                menuColumnDrillDownDimensionMoveUp = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_LEFT & " (" & sName & ")", ImageList16.Images(60), AddressOf OnMenuRowDimensionPositionSP)
                                menuColumnDrillDownDimensionMoveDown = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_RIGHT & " (" & sName & ")", ImageList16.Images(61), AddressOf OnMenuRowDimensionPositionSP)
                                menuColumnDrillDownDimensionRemove = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & sName & ")", ImageList16.Images(28), AddressOf OnMenuRowDimensionRemoveSP)
                                menuColumnDrillDownDimensionRemove.Name = "REMOVE_DIMENSION"

                                menuColumnDrillDownDimensionMoveUp.Enabled = False
                                menuColumnDrillDownDimensionMoveDown.Enabled = False
                                menuColumnDrillDownDimensionRemove.Enabled = False

                                PopupMenu.Items.Add(menuColumnDrillDownDimensionMoveUp)
                                PopupMenu.Items.Add(menuColumnDrillDownDimensionMoveDown)
                                PopupMenu.Items.Add(New ToolStripSeparator)
                                PopupMenu.Items.Add(menuColumnDrillDownDimensionRemove)

                                Dim nIndex As Integer
                                Dim sDimDrillDown As CPStrings
                                ' With more than two objects, only the first matching position is
                                ' used. It is kept in nIndex, and the Remove item is enabled.
                                For i = 0 To MDXRowsAxisData.Count - 1
                                    If MDXRowsAxisData.Item(i).Equals(sUniquename) Then
                                        menuColumnDrillDownDimensionRemove.Enabled = True
                                        nIndex = i
                                        Exit For
                                    End If
                                Next
                                If menuColumnDrillDownDimensionRemove.Enabled Then
                                    ' Remove's Tag lists the remaining objects in their order, for
                                    ' example [A, C] after B is clicked in [A, B, C].
                                    sDimDrillDown = New CPStrings
                                    For i = 0 To MDXRowsAxisData.Count - 1
                                        If Not MDXRowsAxisData.Item(i).Equals(sUniquename) Then
                                            sDimDrillDown.Add(MDXRowsAxisData.Item(i))
                                        End If
                                    Next
                                    If sDimDrillDown.Count > 0 Then
                                        menuColumnDrillDownDimensionRemove.Tag = sDimDrillDown
                                    End If
                                End If

                                ' The direction items are enabled by position alone: Move Left
                                ' unless the clicked object is first, Move Right unless it is
                                ' last.
                                menuColumnDrillDownDimensionMoveUp.Enabled = nIndex > 0
                                menuColumnDrillDownDimensionMoveDown.Enabled = nIndex < MDXRowsAxisData.Count - 1

                                If menuColumnDrillDownDimensionMoveDown.Enabled Then
                                    ' Each direction gets its own copy of the layout, with the
                                    ' clicked name moved one step. For [A, B, C] with B at nIndex
                                    ' 1, removing B gives [A, C], and inserting it at 2 yields [A,
                                    ' C, B].
                                    colChangedPosition = New CPStrings
                                    For i = 0 To MDXRowsAxisData.Count - 1
                                        colChangedPosition.Add(MDXRowsAxisData.Item(i))
                                    Next
                                    If Not colChangedPosition.Item(sUniquename) Is Nothing Then
                                        colChangedPosition.Remove(colChangedPosition.Item(sUniquename))
                                    End If
                                    colChangedPosition.Insert(nIndex + 1, sUniquename)
                                    menuColumnDrillDownDimensionMoveDown.Tag = colChangedPosition
                                End If
                                If menuColumnDrillDownDimensionMoveUp.Enabled Then
                                    colChangedPosition = New CPStrings
                                    For i = 0 To MDXRowsAxisData.Count - 1
                                        colChangedPosition.Add(MDXRowsAxisData.Item(i))
                                    Next
                                    If Not colChangedPosition.Item(sUniquename) Is Nothing Then
                                        colChangedPosition.Remove(colChangedPosition.Item(sUniquename))
                                    End If
                                    ' Move Left inserts at nIndex - 1, so [A, B, C] with B clicked
                                    ' becomes [B, A, C].
                                    colChangedPosition.Insert(nIndex - 1, sUniquename)
                                    menuColumnDrillDownDimensionMoveUp.Tag = colChangedPosition
                                End If


                                ' The popup opens with the move and remove items. The row-number,
                                ' reset and sort items below are appended to the same popup
                                ' afterwards.
                                PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))
                        End Select

                        'show ADD ROW NUMBERS menu
                        If QueryTableResult.ResultsMode <> GridResultsModeEnum.InterpretAsCube Then
                            If Not QueryTableResult.DoIHaveRowNumbers Then
                                PopupMenu.Items.Add(New ToolStripSeparator)
                                Dim MenuRWNHRemove As ToolStripMenuItem
                                MenuRWNHRemove = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_ADD_ROW_NUMBERS, Nothing, AddressOf OnMenu_RowNumbersSet)
                                MenuRWNHRemove.Name = "ADD_RWNH"
                                MenuRWNHRemove.Tag = "ADD_RWNH"
                                PopupMenu.Items.Add(MenuRWNHRemove)
                            End If

                            'show RESET COLUMNS menu
                            If QueryTableResult.DoIhaveNewColumnsOrder Then
                                PopupMenu.Items.Add(New ToolStripSeparator)
                                Dim MenuResetColumnsOrder As ToolStripMenuItem
                                MenuResetColumnsOrder = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_RESET_COLUMNS_ORDER, Nothing, AddressOf OnResetColumnOrder)
                                MenuResetColumnsOrder.Name = "RESET_COLUMNS"
                                ' Reset Columns Order carries the clicked cell's own user data as
                                ' its Tag: the Dimension, Heirarchy or property object found
                                ' above.
                                MenuResetColumnsOrder.Tag = MyGridControl.GetUserData(MyRow, MyColumn)
                                PopupMenu.Items.Add(MenuResetColumnsOrder)
                            End If


                            '2016.01.04.
                            If PopupMenu.Items.Count > 0 Then
                                ' The shared pre-sort separator goes in only when some item
                                ' already precedes the Sort submenu.
                                PopupMenu.Items.Add(Menu_Before_Sort_separator)
                            End If

                            menuColumnZeroDrillUp = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))
                            menucolumnZeroDrillUpSort = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), AddressOf OnSortAscending)
                            menuSortDscd = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), AddressOf OnSortDescending)

                            ' The sort Tags are Nothing on this path, since no parser member was
                            ' found for a caption cell.
                            menucolumnZeroDrillUpSort.Tag = MyCurrentParserMember
                            menuSortDscd.Tag = MyCurrentParserMember

                            menuColumnZeroDrillUp.DropDownItems.Add(menucolumnZeroDrillUpSort)
                            menuColumnZeroDrillUp.DropDownItems.Add(menuSortDscd)
                            PopupMenu.Items.Add(menuColumnZeroDrillUp)
                            If QueryTableResult.ResultsMode <> GridResultsModeEnum.InterpretAsCube Then
                                ' Formatting items for caption cells are requested with the
                                ' DIMENSIONS key and a Nothing member.
                                FormatMenuesFull(MyCurrentParserMember, "DIMENSIONS")
                            End If
                            ' Show is called here only when the popup holds exactly one item. In
                            ' the counted layouts above, Show has already run before these extra
                            ' items were appended.
                            If PopupMenu.Items.Count = 1 Then
                                PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Else


                    ' A parser member was found. Measures-level members get the measure menu, and
                    ' other members get the filter, organize and drill menus. The level test
                    ' compares the names without regard to case.
                    If Not MyCurrentParserMember Is Nothing Then
                        If MyCurrentParserMember.LevelName.ToUpper() = "[Measures].[MeasuresLevel]".ToUpper Then


                            '20110714
                            'For Measures case:
                            '
                            'First situation - User clicks on the Sub - total (Subtotal grid or subtotal of the client grid )- in both cases show menu for all visible measures
                            'Second situation - User clicks on Member - show only measure caption as popup menu's caption
                            'Third situation - User clicks on the Top - level measures name - in this case we need to show popup menu 
                            'for all dimensions used in lowest level for which at least one measure have change sign 
                            'or if measure name is changed then for all other lowest level dimensions - point is size of menu
                            'used in this case is as short as possible in order to avoid long list of substituted measures
                            If Not MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing Then
                                ' The measure filter, isolate and copy items are built only when
                                ' the cell's own user data is a parser member. Otherwise the menu
                                ' starts at Create Measure.
                                If MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(QueryTableParserMember) Then
                                    ' Filter offers the measure itself, a separator and a More
                                    ' Options entry wired to OnMenuRemoveMembers. Isolate below
                                    ' has the same shape, with OnMenuIsolateMembers.
                                    MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(30), AddressOf OnFilterMember)
                                    MyMenuItem.Tag = MyCurrentParserMember
                                    menuFilter.DropDownItems.Add(MyMenuItem)
                                    menuFilter.DropDownItems.Add(New ToolStripSeparator)
                                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnMenuRemoveMembers)
                                    MyMenuItem.Tag = MyCurrentParserMember
                                    menuFilter.DropDownItems.Add(MyMenuItem)

                                    MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(30), AddressOf OnIsolateMember)
                                    MyMenuItem.Tag = MyCurrentParserMember
                                    menuIsolate.DropDownItems.Add(MyMenuItem)
                                    menuIsolate.DropDownItems.Add(New ToolStripSeparator)

                                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnMenuIsolateMembers)
                                    MyMenuItem.Tag = MyCurrentParserMember
                                    menuIsolate.DropDownItems.Add(MyMenuItem)


                                    PopupMenu.Items.Add(menuFilter)
                                    PopupMenu.Items.Add(menuIsolate)


                                    If Me.AllowCopySpecial Then
                                        MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(30), AddressOf OnCopySpecial)
                                        MyMenuItem.Tag = MyCurrentParserMember
                                        menuCopySpecial.DropDownItems.Add(MyMenuItem)

                                        ' The paste submenu is emptied and its Tag cleared before
                                        ' OnPropertyChanged repopulates it. It is enabled only
                                        ' when it ends up with at least one entry.
                                        MenuPasteMember.DropDownItems.Clear()
                                        MenuPasteMember.Tag = Nothing

                                        ' 20170315 - this call actually fills the MenuPasteMember sub menu 
                                        Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.MenuPasteMember, MenuPasteMember)

                                        ' The external-clipboard paste entry is added only while
                                        ' ExternalClipboardEmpty is False, and it carries the
                                        ' clicked member.
                                        If Not ExternalClipboardEmpty Then
                                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD, ImageList16Olap.Images(33), AddressOf OnPasteFromClipboard)
                                            MyMenuItem.Tag = MyCurrentParserMember
                                            MenuPasteMember.DropDownItems.Add(MyMenuItem)
                                        End If
                                        MenuPasteMember.Enabled = MenuPasteMember.DropDownItems.Count > 0

                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                        PopupMenu.Items.Add(menuCopyAndPaste)

                                        menuCopyAndPaste.DropDownItems.Add(menuCopySpecial)
                                        menuCopyAndPaste.DropDownItems.Add(MenuPasteMember)
                                    End If

                                    PopupMenu.Items.Add(Menu_Before_CreateCalculatedMeasure_separator)
                                End If
                            End If
                            ' Create Measure is added for every measures-level member, whatever
                            ' data the cell holds.
                            PopupMenu.Items.Add(menuCreateMeasure)
                            'prepare exhibited dimensions for calculated measure menu items
                            Dim QueryHierarchies As CPQueryHierarchies

                            ' Gathers the hierarchies on the clicked member's axis for the
                            ' calculated-measure menus. A top-side member takes the parser members
                            ' in the column header rows above this column, when there are at least
                            ' two header rows. A left-side member takes those across row header
                            ' columns 1 onwards, and entries lacking a level or hierarchy are
                            ' skipped.
                            QueryHierarchies = New CPQueryHierarchies
                            Select Case (MyCurrentParserMember.TableAxisIndex)

                                Case TableAxisIndexEnum.TopSideQueryAxis

                                    If MyGridControl.Rows.Fixed > 1 Then
                                        For i = 0 To MyGridControl.Rows.Fixed - 1
                                            If Not MyGridControl.GetUserData(i, MyColumn) Is Nothing AndAlso MyGridControl.GetUserData(i, MyColumn).GetType() Is GetType(QueryTableParserMember) AndAlso _
                                            Not CType(MyGridControl.GetUserData(i, MyColumn), QueryTableParserMember).Level Is Nothing AndAlso _
                                            Not CType(MyGridControl.GetUserData(i, MyColumn), QueryTableParserMember).Level.Heirarchy Is Nothing Then
                                                QueryHierarchies.Add(CType(MyGridControl.GetUserData(i, MyColumn), QueryTableParserMember).Level.Heirarchy)
                                            End If
                                        Next
                                    End If

                                Case TableAxisIndexEnum.LeftSideQueryAxis


                                    For i = 1 To QueryTableResult.FixedColumnCount - 1
                                        If Not MyGridControl.GetUserData(MyRow, i) Is Nothing AndAlso MyGridControl.GetUserData(MyRow, i).GetType() Is GetType(QueryTableParserMember) AndAlso _
                                            Not CType(MyGridControl.GetUserData(MyRow, i), QueryTableParserMember).Level Is Nothing AndAlso _
                                            Not CType(MyGridControl.GetUserData(MyRow, i), QueryTableParserMember).Level.Heirarchy Is Nothing Then
                                            QueryHierarchies.Add(CType(MyGridControl.GetUserData(MyRow, i), QueryTableParserMember).Level.Heirarchy)
                                        End If
                                    Next


                                Case Else

                            End Select
                            ' PrepareCalculatedMeasureMenus receives the member and the gathered
                            ' hierarchies. For any other axis an empty collection is passed.
                            menuCreateMeasure.Tag = MyCurrentParserMember
                            PrepareCalculatedMeasureMenus(MyCurrentParserMember, QueryHierarchies)
                            PopupMenu.Items.Add(New ToolStripSeparator)


                            ' The organize texts switch to the measure wording. The same shared
                            ' items get member wording in the non-measure branch, so their text
                            ' has to be set again on every click.
                            PopupMenu.Items.Add(menuOrganize)
                            menuOrganize.DropDownItems.Add(menuOrganizeMembers)
                            menuOrganize.DropDownItems.Add(menuAddRemoveMembers)
                            menuAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_REMOVE_MEASURES
                            menuOrganizeMembers.Text = My.Resources.CubePlayerLocalization.MENU_ORGANIZE_MEASURES

                            PopupMenu.Items.Add(menuAddLevel)
                            PopupMenu.Items.Add(New ToolStripSeparator)
                            PopupMenu.Items.Add(menuAddDimension)

                            PopupMenu.Items.Add(menuOrganizeDimensions)

                            ' Both replace items carry the clicked member as their Tag.
                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimension)
                            MenuReplaceDimension.Tag = MyCurrentParserMember
                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimensionOnly)
                            MenuReplaceDimensionOnly.Tag = MyCurrentParserMember


                            '2011.05.12 Change for ROLAP cube strategy - do not allow move of members from row axis
                            Select Case (MyCurrentParserMember.TableAxisIndex)
                                ' Axis moves, push to filter, NON EMPTY and cell properties are
                                ' offered to a column-side member only when the columns hold more
                                ' than one hierarchy. A row-side member gets them when the rows
                                ' hold at least one hierarchy.
                                Case TableAxisIndexEnum.TopSideQueryAxis
                                    If Me.QueryTableResult.CPColumnQueryHierarchies.Count > 1 Then
                                        menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                        MenuMoveToAnotherAxis.Tag = MyCurrentParserMember
                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_ROWS

                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)

                                        Me.MenuPushDimensionToFilter.Tag = MyCurrentParserMember


                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                        MenuHandleNONEMPTY.Tag = MyCurrentParserMember
                                        ' The NON EMPTY item's text toggles: the remove wording
                                        ' when NON EMPTY is already defined on the column axis,
                                        ' the add wording otherwise. The handler reads the member
                                        ' from Tag.
                                        If Me.QueryTableResult.IsNonEmptyDefinedOnColumn Then
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_COL
                                        Else
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_COL
                                        End If

                                        PopupMenu.Items.Add(MenuCellProperties)
                                        PopupMenu.Items.Add(Menu_Before_DrillDown_separator)
                                    End If
                                ' The row-side counterpart uses the row hierarchy count and the
                                ' row NON EMPTY state.
                                Case TableAxisIndexEnum.LeftSideQueryAxis
                                    If Me.QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                                        menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                        MenuMoveToAnotherAxis.Tag = MyCurrentParserMember
                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_COLUMNS

                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)

                                        Me.MenuPushDimensionToFilter.Tag = MyCurrentParserMember


                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                        MenuHandleNONEMPTY.Tag = MyCurrentParserMember
                                        If Me.QueryTableResult.IsNonEmptyDefinedOnRow Then
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_ROW
                                        Else
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_ROW
                                        End If

                                        PopupMenu.Items.Add(MenuCellProperties)
                                        PopupMenu.Items.Add(Menu_Before_DrillDown_separator)
                                    End If
                            End Select

                        Else
                            '20110714
                            'here we need to add check -
                            'if user clicked on Top Side Dimension caption then display popup menu
                            'only in case when measure name is changed
                            'or when user clicked on Leftyside Dimension caption then display popup
                            'menu only in case when any of the measure has sign change parameter turned on in measure properties
                            '
                            '20110720
                            'here we need to add support for isolate and filter case as on level where only one measure is defined any expansion of the measure 
                            'with only one member cause filter or isolate - in that case we, when user clicks on measure itself we will filter/isolate member itself 
                            'instead showing the sub menu with only one item in it. That's why first OnFilterMember, OnIsolateMember, OnCopySpecial and DrillDown
                            'are edited and measure filtering/isolation are added
                            '
                            'Also required to add that in some cases some members affects some other AXis mambers
                            'This is especially important in case of RANGE TLSRUN functions where Odometer becomes multiedit member and 
                            'method for changing values becomes valuefactor member
                            Try

                                ' Each axis branch validates its inputs step by step. A failed
                                ' lookup uses Exit Try and goes on to the shared tail below, but a
                                ' cell with no text jumps to ExitMouseUp, which skips the tail and
                                ' shows no menu.
                                Select Case (MyCurrentParserMember.TableAxisIndex)
                                    Case TableAxisIndexEnum.TopSideQueryAxis

                                        If MyCurrentParserMember.Caption = "" Then
                                            Exit Try 'all for measure captions which are not  processed in this area 
                                        End If

                                        ' MyGridControl(MyRow, MyColumn) is the cell's displayed
                                        ' value, as opposed to its user data. Its string form is
                                        ' compared below with the parser member's caption.
                                        If MyGridControl(MyRow, MyColumn) Is Nothing Then
                                            GoTo ExitMouseUp
                                        End If

                                        sMeasureUniqueName = CStr(MyGridControl(MyRow, MyColumn))
                                        If sMeasureUniqueName.Trim = "" Then
                                            GoTo ExitMouseUp
                                        End If

                                        If QueryTableResult.TableColumnParser Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        If QueryTableResult.TableColumnParser.Hierarchies Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If


                                        If QueryTableResult.TableColumnParser.Hierarchies.Count <= 0 Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        Dim colhierarchyMeasure As QueryTableParserHeirarchy = Nothing
                                        Dim parserMember As QueryTableParserMember = Nothing

                                        ' The member is looked up again in the column parser,
                                        ' first by its hierarchy unique name and then by its own
                                        ' unique name. This parser copy supplies the caption
                                        ' compared with the cell text.
                                        colhierarchyMeasure = QueryTableResult.TableColumnParser.Hierarchies.Item(MyCurrentParserMember.HierarchyUniqueName)
                                        If colhierarchyMeasure Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        If colhierarchyMeasure.ParserMembers Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        If colhierarchyMeasure.ParserMembers.Count <= 0 Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        parserMember = colhierarchyMeasure.ParserMembers.Item(MyCurrentParserMember.UniqueName)
                                        If parserMember Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        'from here starts Filter menu for meaures

                                        If parserMember.Caption.Equals(sMeasureUniqueName) Then

                                            ' The cell text equals the member's caption, so the
                                            ' click is on the member itself. Only this case sets
                                            ' bMustAddSort and builds the full member menu;
                                            ' otherwise only the cell's own parser member gets
                                            ' parent filter and isolate items.
                                            bMustAddSort = True
                                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf OnFilterMember)
                                            MyMenuItem.Tag = MyCurrentParserMember
                                            menuFilter.DropDownItems.Add(MyMenuItem)

                                            'Filter for All Members
                                            menuFilter.DropDownItems.Add(New ToolStripSeparator)
                                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnMenuRemoveMembers)
                                            MyMenuItem.Tag = MyCurrentParserMember
                                            menuFilter.DropDownItems.Add(MyMenuItem)

                                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf OnIsolateMember)
                                            MyMenuItem.Tag = MyCurrentParserMember
                                            menuIsolate.DropDownItems.Add(MyMenuItem)

                                            'Isolate for All Members
                                            menuIsolate.DropDownItems.Add(New ToolStripSeparator)

                                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnMenuIsolateMembers)
                                            MyMenuItem.Tag = MyCurrentParserMember
                                            menuIsolate.DropDownItems.Add(MyMenuItem)


                                            PopupMenu.Items.Add(menuFilter)
                                            PopupMenu.Items.Add(menuIsolate)

                                            If Me.AllowCopySpecial Then
                                                MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf OnCopySpecial)
                                                MyMenuItem.Tag = MyCurrentParserMember
                                                menuCopySpecial.DropDownItems.Add(MyMenuItem)
                                                MenuPasteMember.DropDownItems.Clear()
                                                MenuPasteMember.Tag = Nothing

                                                ' 20170315
                                                Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.MenuPasteMember, MenuPasteMember)
                                                If Not ExternalClipboardEmpty Then
                                                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD, ImageList16Olap.Images(33), AddressOf OnPasteFromClipboard)
                                                    MyMenuItem.Tag = MyCurrentParserMember
                                                    MenuPasteMember.DropDownItems.Add(MyMenuItem)
                                                End If

                                                MenuPasteMember.Enabled = MenuPasteMember.DropDownItems.Count > 0

                                                PopupMenu.Items.Add(New ToolStripSeparator)
                                                PopupMenu.Items.Add(menuCopyAndPaste)
                                                menuCopyAndPaste.DropDownItems.Add(menuCopySpecial)
                                                menuCopyAndPaste.DropDownItems.Add(MenuPasteMember)

                                            End If
                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                            PopupMenu.Items.Add(menuOrganize)

                                            menuOrganize.DropDownItems.Add(menuOrganizeMembers)
                                            menuOrganize.DropDownItems.Add(menuAddRemoveMembers)
                                            ' Here the organize texts use the generic objects and
                                            ' members wording, not the measure wording.
                                            menuAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_REMOVE_OBJECTS
                                            menuOrganizeMembers.Text = My.Resources.CubePlayerLocalization.MENU_ORGANIZE_MEMBERS


                                            PopupMenu.Items.Add(menuAddLevel)
                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                            PopupMenu.Items.Add(menuAddDimension)

                                            PopupMenu.Items.Add(menuOrganizeDimensions)

                                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimension)

                                            MenuReplaceDimension.Tag = MyCurrentParserMember
                                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimensionOnly)

                                            MenuReplaceDimensionOnly.Tag = MyCurrentParserMember


                                            ' The thresholds for axis moves and NON EMPTY repeat
                                            ' those of the measure branch: more than one column
                                            ' hierarchy, or at least one row hierarchy.
                                            Select Case (MyCurrentParserMember.TableAxisIndex)
                                                Case TableAxisIndexEnum.TopSideQueryAxis
                                                    If Me.QueryTableResult.CPColumnQueryHierarchies.Count > 1 Then
                                                        Me.menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                                        MenuMoveToAnotherAxis.Tag = MyCurrentParserMember
                                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_ROWS

                                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)
                                                        MenuPushDimensionToFilter.Tag = MyCurrentParserMember

                                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                                        MenuHandleNONEMPTY.Tag = MyCurrentParserMember
                                                        If Me.QueryTableResult.IsNonEmptyDefinedOnColumn Then
                                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_COL
                                                        Else
                                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_COL
                                                        End If
                                                        PopupMenu.Items.Add(MenuCellProperties)
                                                        PopupMenu.Items.Add(Menu_Before_DrillDown_separator)

                                                    End If

                                                Case TableAxisIndexEnum.LeftSideQueryAxis

                                                    If Me.QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                                                        Me.menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                                        MenuMoveToAnotherAxis.Tag = MyCurrentParserMember
                                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_COLUMNS

                                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)
                                                        MenuPushDimensionToFilter.Tag = MyCurrentParserMember

                                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                                        MenuHandleNONEMPTY.Tag = MyCurrentParserMember
                                                        If Me.QueryTableResult.IsNonEmptyDefinedOnRow Then
                                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_ROW
                                                        Else
                                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_ROW
                                                        End If


                                                        PopupMenu.Items.Add(MenuCellProperties)
                                                        PopupMenu.Items.Add(Menu_Before_DrillDown_separator)
                                                    End If

                                                Case Else


                                            End Select


                                            ' The internal drill submenus are emptied and
                                            ' disabled, then re-enabled from the member.
                                            ' Drill-down items need a ChildCount above 0 and
                                            ' drill-up items a LevelDepth above 0, so a leaf at
                                            ' depth 2 gets only drill-up.
                                            menuInternalDrillDownMember.DropDownItems.Clear()
                                            menuInternalDrillDownSet.DropDownItems.Clear()
                                            menuInternalDrillDownLevel.DropDownItems.Clear()

                                            menuInternalDrillDownMember.Enabled = False
                                            menuInternalDrillDownLevel.Enabled = False

                                            menuInternalDrillDownSet.Enabled = False

                                            menuInternalDrillUpMember.Enabled = False

                                            menuInternalDrillUpSet.Enabled = False

                                            If MyCurrentParserMember.ChildCount > 0 Then

                                                menuInternalDrillDownMember.Enabled = True
                                                menuInternalDrillDownLevel.Enabled = True
                                                menuInternalDrillDownSet.Enabled = True

                                                menuInternalDrillDownMember.Tag = MyCurrentParserMember
                                                menuInternalDrillDownLevel.Tag = MyCurrentParserMember
                                                menuInternalDrillDownSet.Tag = MyCurrentParserMember

                                                ' These calls are handed the member and the
                                                ' drill-down submenu that each belongs in:
                                                ' descendant levels, next levels and set descendant
                                                ' levels.
                                                PrepareInternalDescendantLevels(MyCurrentParserMember, menuInternalDrillDownMember)
                                                PrepareInternalDrillDownNextLevels(MyCurrentParserMember, menuInternalDrillDownLevel)
                                                PrepareInternalSetDescendantLevels(MyCurrentParserMember, menuInternalDrillDownSet)
                                            End If
                                            If MyCurrentParserMember.LevelDepth > 0 Then
                                                menuInternalDrillUpMember.Enabled = True
                                                menuInternalDrillUpSet.Enabled = True

                                                menuInternalDrillUpMember.Tag = MyCurrentParserMember
                                                menuInternalDrillUpSet.Tag = MyCurrentParserMember
                                            End If


                                            ' The drill items are added even when disabled, so
                                            ' they appear greyed out rather than missing.
                                            PopupMenu.Items.Add(menuInternalDrillDownSet)
                                            PopupMenu.Items.Add(menuInternalDrillDownLevel)
                                            PopupMenu.Items.Add(menuInternalDrillDownMember)
                                            PopupMenu.Items.Add(Menu_Before_DrillUp_separator)
                                            PopupMenu.Items.Add(menuInternalDrillUpMember)
                                            PopupMenu.Items.Add(menuInternalDrillUpSet)

                                        Else
                                            ' Other cells: the clicked cell must carry its own
                                            ' parser member. That member gets parent filter and
                                            ' isolate items only, with no copy, axis or drill
                                            ' items.
                                            If MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing Then
                                                Exit Try
                                            End If

                                            If Not MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(QueryTableParserMember) Then
                                                Exit Try
                                            End If

                                            parserMember = CType(MyGridControl.GetUserData(MyRow, MyColumn), QueryTableParserMember)

                                            'from here starts Filter menu for meaures

                                            MyMenuItem = New ToolStripMenuItem(parserMember.Caption, ImageList16Olap.Images(33), AddressOf OnFilterParent)
                                            MyMenuItem.Tag = parserMember
                                            menuFilter.DropDownItems.Add(MyMenuItem)

                                            MyMenuItem = New ToolStripMenuItem(parserMember.Caption, ImageList16Olap.Images(33), AddressOf OnIsolateParent)
                                            MyMenuItem.Tag = parserMember
                                            menuIsolate.DropDownItems.Add(MyMenuItem)

                                            PopupMenu.Items.Add(menuFilter)
                                            PopupMenu.Items.Add(menuIsolate)

                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                            PopupMenu.Items.Add(menuOrganize)

                                            menuOrganize.DropDownItems.Add(menuOrganizeMembers)
                                            menuOrganize.DropDownItems.Add(menuAddRemoveMembers)
                                            menuAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_REMOVE_OBJECTS
                                            menuOrganizeMembers.Text = My.Resources.CubePlayerLocalization.MENU_ORGANIZE_MEMBERS

                                            PopupMenu.Items.Add(menuAddDimension)
                                            PopupMenu.Items.Add(menuAddLevel)
                                        End If
                                    ' The row-side branch mirrors the column-side one and uses
                                    ' TableRowParser for the hierarchy and member lookups.
                                    Case TableAxisIndexEnum.LeftSideQueryAxis

                                        If MyCurrentParserMember.Caption = "" Then
                                            Exit Try 'all for measure captions which are not  processed in this area 
                                        End If

                                        If MyGridControl(MyRow, MyColumn) Is Nothing Then
                                            GoTo ExitMouseUp
                                        End If

                                        sMeasureUniqueName = CStr(MyGridControl(MyRow, MyColumn))
                                        If sMeasureUniqueName.Trim = "" Then
                                            GoTo ExitMouseUp
                                        End If

                                        If QueryTableResult.TableRowParser Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        If QueryTableResult.TableRowParser.Hierarchies Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If


                                        If QueryTableResult.TableRowParser.Hierarchies.Count <= 0 Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        Dim rowhierarchyMeasure As QueryTableParserHeirarchy = Nothing
                                        Dim parserMember As QueryTableParserMember = Nothing

                                        ' The row parser lookup follows the same two steps, by
                                        ' hierarchy unique name and then by member unique name.
                                        rowhierarchyMeasure = QueryTableResult.TableRowParser.Hierarchies.Item(MyCurrentParserMember.HierarchyUniqueName)
                                        If rowhierarchyMeasure Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        If rowhierarchyMeasure.ParserMembers Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        If rowhierarchyMeasure.ParserMembers.Count <= 0 Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        parserMember = rowhierarchyMeasure.ParserMembers.Item(MyCurrentParserMember.UniqueName)
                                        If parserMember Is Nothing Then
                                            Exit Try 'all for measure captions which are not  processed in this area possible when clicked on color band (in the color band area) 
                                        End If

                                        'from here starts Filter menu for meaures

                                        If parserMember.Caption.Equals(sMeasureUniqueName) Then

                                            ' A click on the row member's own caption sets
                                            ' bMustAddSort and builds the full menu, as on the
                                            ' column side.
                                            bMustAddSort = True
                                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf OnFilterMember)
                                            MyMenuItem.Tag = MyCurrentParserMember
                                            menuFilter.DropDownItems.Add(MyMenuItem)

                                            'Filter for All Members
                                            menuFilter.DropDownItems.Add(New ToolStripSeparator)
                                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnMenuRemoveMembers)
                                            MyMenuItem.Tag = MyCurrentParserMember
                                            menuFilter.DropDownItems.Add(MyMenuItem)

                                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf OnIsolateMember)
                                            MyMenuItem.Tag = MyCurrentParserMember
                                            menuIsolate.DropDownItems.Add(MyMenuItem)

                                            'Isolate for All Members
                                            menuIsolate.DropDownItems.Add(New ToolStripSeparator)

                                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnMenuIsolateMembers)
                                            MyMenuItem.Tag = MyCurrentParserMember
                                            menuIsolate.DropDownItems.Add(MyMenuItem)


                                            PopupMenu.Items.Add(menuFilter)
                                            PopupMenu.Items.Add(menuIsolate)

                                            If Me.AllowCopySpecial Then
                                                MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf OnCopySpecial)
                                                MyMenuItem.Tag = MyCurrentParserMember
                                                menuCopySpecial.DropDownItems.Add(MyMenuItem)
                                                MenuPasteMember.DropDownItems.Clear()
                                                MenuPasteMember.Tag = Nothing

                                                '  20170315
                                                Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.MenuPasteMember, MenuPasteMember)

                                                If Not ExternalClipboardEmpty Then
                                                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD, ImageList16Olap.Images(33), AddressOf OnPasteFromClipboard)
                                                    MyMenuItem.Tag = MyCurrentParserMember
                                                    MenuPasteMember.DropDownItems.Add(MyMenuItem)
                                                End If

                                                MenuPasteMember.Enabled = MenuPasteMember.DropDownItems.Count > 0

                                                PopupMenu.Items.Add(New ToolStripSeparator)
                                                PopupMenu.Items.Add(menuCopyAndPaste)

                                                menuCopyAndPaste.DropDownItems.Add(menuCopySpecial)
                                                menuCopyAndPaste.DropDownItems.Add(MenuPasteMember)

                                            End If
                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                            PopupMenu.Items.Add(menuOrganize)

                                            menuOrganize.DropDownItems.Add(menuOrganizeMembers)
                                            menuOrganize.DropDownItems.Add(menuAddRemoveMembers)
                                            menuAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_REMOVE_OBJECTS
                                            menuOrganizeMembers.Text = My.Resources.CubePlayerLocalization.MENU_ORGANIZE_MEMBERS

                                            PopupMenu.Items.Add(menuAddLevel)
                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                            PopupMenu.Items.Add(menuAddDimension)

                                            PopupMenu.Items.Add(menuOrganizeDimensions)

                                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimension)

                                            MenuReplaceDimension.Tag = MyCurrentParserMember
                                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimensionOnly)

                                            MenuReplaceDimensionOnly.Tag = MyCurrentParserMember

                                            Select Case (MyCurrentParserMember.TableAxisIndex)
                                                Case TableAxisIndexEnum.TopSideQueryAxis
                                                    If Me.QueryTableResult.CPColumnQueryHierarchies.Count > 1 Then
                                                        Me.menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                                        MenuMoveToAnotherAxis.Tag = MyCurrentParserMember

                                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_ROWS

                                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)
                                                        MenuPushDimensionToFilter.Tag = MyCurrentParserMember

                                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                                        MenuHandleNONEMPTY.Tag = MyCurrentParserMember
                                                        If Me.QueryTableResult.IsNonEmptyDefinedOnColumn Then
                                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_COL
                                                        Else
                                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_COL
                                                        End If

                                                        PopupMenu.Items.Add(MenuCellProperties)
                                                        PopupMenu.Items.Add(Menu_Before_DrillDown_separator)
                                                    End If
                                                Case TableAxisIndexEnum.LeftSideQueryAxis
                                                    If Me.QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                                                        Me.menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                                        MenuMoveToAnotherAxis.Tag = MyCurrentParserMember
                                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_COLUMNS

                                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)
                                                        MenuPushDimensionToFilter.Tag = MyCurrentParserMember

                                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                                        MenuHandleNONEMPTY.Tag = MyCurrentParserMember
                                                        If Me.QueryTableResult.IsNonEmptyDefinedOnRow Then
                                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_ROW
                                                        Else
                                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_ROW
                                                        End If
                                                        PopupMenu.Items.Add(MenuCellProperties)
                                                        PopupMenu.Items.Add(Menu_Before_DrillDown_separator)

                                                    End If

                                                Case Else


                                            End Select


                                            ' The internal drill submenus are reset and re-enabled
                                            ' by ChildCount and LevelDepth, as in the column-side
                                            ' branch.
                                            menuInternalDrillDownMember.DropDownItems.Clear()
                                            menuInternalDrillDownSet.DropDownItems.Clear()
                                            menuInternalDrillDownLevel.DropDownItems.Clear()
                                            menuInternalDrillDownMember.Enabled = False
                                            menuInternalDrillDownLevel.Enabled = False
                                            menuInternalDrillDownSet.Enabled = False
                                            menuInternalDrillUpMember.Enabled = False
                                            menuInternalDrillUpSet.Enabled = False

                                            If MyCurrentParserMember.ChildCount > 0 Then
                                                menuInternalDrillDownMember.Enabled = True
                                                menuInternalDrillDownLevel.Enabled = True
                                                menuInternalDrillDownSet.Enabled = True
                                                menuInternalDrillDownMember.Tag = MyCurrentParserMember
                                                menuInternalDrillDownLevel.Tag = MyCurrentParserMember
                                                menuInternalDrillDownSet.Tag = MyCurrentParserMember


                                                PrepareInternalDescendantLevels(MyCurrentParserMember, menuInternalDrillDownMember)
                                                PrepareInternalDrillDownNextLevels(MyCurrentParserMember, menuInternalDrillDownLevel)
                                                PrepareInternalSetDescendantLevels(MyCurrentParserMember, menuInternalDrillDownSet)


                                            End If

                                            If MyCurrentParserMember.LevelDepth > 0 Then
                                                menuInternalDrillUpMember.Enabled = True
                                                menuInternalDrillUpSet.Enabled = True
                                                menuInternalDrillUpMember.Tag = MyCurrentParserMember
                                                menuInternalDrillUpSet.Tag = MyCurrentParserMember

                                            End If

                                            PopupMenu.Items.Add(menuInternalDrillDownSet)
                                            PopupMenu.Items.Add(menuInternalDrillDownLevel)
                                            PopupMenu.Items.Add(menuInternalDrillDownMember)
                                            PopupMenu.Items.Add(Menu_Before_DrillUp_separator)
                                            PopupMenu.Items.Add(menuInternalDrillUpMember)
                                            PopupMenu.Items.Add(menuInternalDrillUpSet)

                                        Else
                                            If MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing Then
                                                Exit Try
                                            End If

                                            If Not MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(QueryTableParserMember) Then
                                                Exit Try
                                            End If

                                            ' The same parent filter and isolate fallback as in
                                            ' the column-side branch, tagged with the cell's own
                                            ' parser member.
                                            parserMember = CType(MyGridControl.GetUserData(MyRow, MyColumn), QueryTableParserMember)

                                            'from here starts Filter menu for meaures

                                            MyMenuItem = New ToolStripMenuItem(parserMember.Caption, ImageList16Olap.Images(33), AddressOf OnFilterParent)
                                            MyMenuItem.Tag = parserMember
                                            menuFilter.DropDownItems.Add(MyMenuItem)

                                            MyMenuItem = New ToolStripMenuItem(parserMember.Caption, ImageList16Olap.Images(33), AddressOf OnIsolateParent)
                                            MyMenuItem.Tag = parserMember
                                            menuIsolate.DropDownItems.Add(MyMenuItem)

                                            PopupMenu.Items.Add(menuFilter)
                                            PopupMenu.Items.Add(menuIsolate)

                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                            PopupMenu.Items.Add(menuOrganize)

                                            menuOrganize.DropDownItems.Add(menuOrganizeMembers)
                                            menuOrganize.DropDownItems.Add(menuAddRemoveMembers)
                                            menuAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_REMOVE_OBJECTS
                                            menuOrganizeMembers.Text = My.Resources.CubePlayerLocalization.MENU_ORGANIZE_MEMBERS

                                            PopupMenu.Items.Add(menuAddDimension)
                                            PopupMenu.Items.Add(menuAddLevel)
                                        End If

                                    Case Else

                                End Select
                            Catch exC As Exception

                            End Try
                        End If
                    End If
                    ' These Tags are set on every header path that found a member, including
                    ' measures and cases where the Try above left early. The add and organize
                    ' handlers therefore see the clicked member.
                    menuAddLevel.Tag = MyCurrentParserMember

                    menuAddDimension.Tag = MyCurrentParserMember

                    menuAddRemoveMembers.Tag = MyCurrentParserMember
                    menuOrganizeMembers.Tag = MyCurrentParserMember

                    ' PrepareLevelMenus is called for menuAddDimension unless TestFasterMenu is
                    ' set.
                    If Not TestFasterMenu Then
                        PrepareLevelMenus(menuAddDimension)
                    End If

                    ' Column-side members get a Sort submenu at the end, outside cube mode. A
                    ' separator is added only when other items precede it.
                    If Not MyCurrentParserMember Is Nothing Then
                        If MyCurrentParserMember.TableAxisIndex = TableAxisIndexEnum.TopSideQueryAxis Then
                            If Me.QueryTableResult.ResultsMode <> GridResultsModeEnum.InterpretAsCube Then
                                If PopupMenu.Items.Count > 0 Then
                                    PopupMenu.Items.Add(New ToolStripSeparator)
                                End If
                                menuColumnZeroDrillUp = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))
                                menucolumnZeroDrillUpSort = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), AddressOf OnSortAscending)
                                menuSortDscd = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), AddressOf OnSortDescending)

                                menucolumnZeroDrillUpSort.Tag = MyCurrentParserMember
                                menuSortDscd.Tag = MyCurrentParserMember

                                menuColumnZeroDrillUp.DropDownItems.Add(menucolumnZeroDrillUpSort)
                                menuColumnZeroDrillUp.DropDownItems.Add(menuSortDscd)
                                PopupMenu.Items.Add(menuColumnZeroDrillUp)

                            End If
                        End If
                    End If

                    ' Exception items: for a measures-level member whose cell data is a parser
                    ' member, only the matching measure is listed, with names compared regardless
                    ' of case. For any other member, every measure with exceptions is listed. Each
                    ' entry has All, High, Middle and Low isolate items.
                    If QueryTableResult.IsExceptionDefined Then

                        '2012.06.04
                        MenuExceptions.DropDownItems.Clear()

                        Dim nMeasureExcNo As Integer

                        If MyCurrentParserMember.LevelName.ToUpper() = "[Measures].[MeasuresLevel]".ToUpper Then
                            If Not MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing Then
                                If MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(QueryTableParserMember) Then
                                    For nMeasureExcNo = 0 To QueryTableResult.QueryMeasures.Count - 1
                                        If QueryTableResult.QueryMeasures.Item(nMeasureExcNo).IsExceptionDefined Then
                                            If QueryTableResult.QueryMeasures.Item(nMeasureExcNo).MeasureName.ToUpper.Equals(MyCurrentParserMember.UniqueName.ToUpper) Then
                                                MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(30))
                                                MyMenuItem.Tag = MyCurrentParserMember
                                                MenuExceptions.DropDownItems.Add(MyMenuItem)
                                                subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ALL, ImageList16.Images(170), AddressOf OnIsolateAllException)
                                                subMenuIsolate.Tag = MyCurrentParserMember
                                                MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                                MyMenuItem.DropDownItems.Add(New ToolStripSeparator)
                                                subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIGH, ImageList16.Images(171), AddressOf OnIsolateMaxException)
                                                subMenuIsolate.Tag = MyCurrentParserMember
                                                MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                                subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MIDDLE, ImageList16.Images(172), AddressOf OnIsolateNoException)
                                                subMenuIsolate.Tag = MyCurrentParserMember
                                                MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                                subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_LOW, ImageList16.Images(173), AddressOf OnIsolateMinException)
                                                subMenuIsolate.Tag = MyCurrentParserMember
                                                MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                            End If
                                        End If
                                    Next

                                    If MenuExceptions.DropDownItems.Count > 0 Then
                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                        PopupMenu.Items.Add(MenuExceptions)
                                    End If
                                End If
                            End If
                        Else
                            ' Here the Tag is the QueryMeasure itself rather than a parser member,
                            ' so the exception handlers receive either type depending on the
                            ' branch.
                            For nMeasureExcNo = 0 To QueryTableResult.QueryMeasures.Count - 1
                                If QueryTableResult.QueryMeasures.Item(nMeasureExcNo).IsExceptionDefined Then
                                    MyMenuItem = New ToolStripMenuItem(QueryTableResult.QueryMeasures.Item(nMeasureExcNo).MeasureCaption, ImageList16Olap.Images(30))
                                    MyMenuItem.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MenuExceptions.DropDownItems.Add(MyMenuItem)
                                    subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ALL, ImageList16.Images(170), AddressOf OnIsolateAllException)
                                    subMenuIsolate.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                    MyMenuItem.DropDownItems.Add(New ToolStripSeparator)
                                    subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIGH, ImageList16.Images(171), AddressOf OnIsolateMaxException)
                                    subMenuIsolate.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                    subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MIDDLE, ImageList16.Images(172), AddressOf OnIsolateNoException)
                                    subMenuIsolate.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                    subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_LOW, ImageList16.Images(173), AddressOf OnIsolateMinException)
                                    subMenuIsolate.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                End If
                            Next

                            If MenuExceptions.DropDownItems.Count > 0 Then
                                PopupMenu.Items.Add(New ToolStripSeparator)
                                PopupMenu.Items.Add(MenuExceptions)
                            End If
                        End If
                    End If

                    ' Builds column dimension reorder items for a column-side member whose clicked
                    ' cell holds a Dimension or Heirarchy. Errors are swallowed and leave the
                    ' popup as already built.
                    Try

                        If MyCurrentParserMember Is Nothing Then
                            Exit Try
                        End If
                        If Not MyCurrentParserMember.TableAxisIndex = TableAxisIndexEnum.TopSideQueryAxis Then
                            Exit Try
                        End If

                        If MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing Then
                            Exit Try
                        End If

                        Dim LastDimensionIsOk As Boolean = True
                        Select Case LastDimensionIsOk
                            Case (MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(Dimension)), (MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(Heirarchy))

                                'here we need to add support for removing dimensions from the bottom side of the Grid query control
                                Dim MyColumnDimensions As New CPStrings
                                Dim sHierarchy As String = ""
                                Dim sCubeName As String = ""
                                Dim nCounter As Integer

                                ' The label is the dimension name, with the hierarchy name added
                                ' when the hierarchy's unique name differs from the dimension's,
                                ' for example Time.Fiscal versus Time.
                                sHierarchy = MyCurrentParserMember.HierarchyUniqueName
                                If Not MyCurrentParserMember.HierarchyUniqueName = MyCurrentParserMember.DimensionUniqueName Then
                                    sCubeName = MyCurrentParserMember.Level.Dimension.Name & "." & MyCurrentParserMember.Level.Heirarchy.Name
                                Else
                                    sCubeName = MyCurrentParserMember.Level.Dimension.Name
                                End If
                                ' The column layout is read top to bottom from the fixed rows of
                                ' the clicked column, with one hierarchy unique name for each
                                ' header row that holds a parser member.
                                For i = 0 To MyGridControl.Rows.Fixed - 1
                                    If Not MyGridControl.GetUserData(i, MyColumn) Is Nothing Then
                                        If MyGridControl.GetUserData(i, MyColumn).GetType Is GetType(QueryTableParserMember) Then
                                            Dim ParserMember As QueryTableParserMember
                                            ParserMember = CType(MyGridControl.GetUserData(i, MyColumn), QueryTableParserMember)
                                            MyColumnDimensions.Add(ParserMember.HierarchyUniqueName)
                                        End If
                                    End If
                                Next
                                nCounter = MyColumnDimensions.Count

                                Dim menuColumnDrillDownDimensionRemove As ToolStripMenuItem
                                Dim menuColumnDrillDownDimensionMoveDown As ToolStripMenuItem
                                Dim menuColumnDrillDownDimensionMoveUp As ToolStripMenuItem

                                Dim colChangedPosition As CPStrings

                                ' Exactly two entries follow the same rule as the row case: Move
                                ' Up for the lower entry, Move Down for the upper one. A single
                                ' entry gets no reorder items.
                                If nCounter = 2 Then

                                    menuColumnDrillDownDimensionMoveUp = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_UP & " (" & sCubeName & ")", ImageList16.Images(34), AddressOf OnMenuColumnDimensionPositionSP)
                                    menuColumnDrillDownDimensionMoveDown = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN & " (" & sCubeName & ")", ImageList16.Images(35), AddressOf OnMenuColumnDimensionPositionSP)
                                    menuColumnDrillDownDimensionRemove = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & sCubeName & ")", ImageList16.Images(28), AddressOf OnMenuColumnDimensionRemoveSP)
                                    menuColumnDrillDownDimensionRemove.Name = "REMOVE_DIMENSION"

                                    menuColumnDrillDownDimensionMoveUp.Enabled = False
                                    menuColumnDrillDownDimensionMoveDown.Enabled = False
                                    menuColumnDrillDownDimensionRemove.Enabled = False

                                    If PopupMenu.Items.Count > 0 Then
                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                    End If

                                    PopupMenu.Items.Add(menuColumnDrillDownDimensionMoveUp)
                                    PopupMenu.Items.Add(menuColumnDrillDownDimensionMoveDown)
                                    PopupMenu.Items.Add(New ToolStripSeparator)
                                    PopupMenu.Items.Add(menuColumnDrillDownDimensionRemove)


                                    ' For [H1, H2], a click whose hierarchy is H2 enables Move Up
                                    ' and Remove; H1 enables Move Down and Remove.
                                    For i = 0 To MyColumnDimensions.Count - 1
                                        If MyColumnDimensions.Item(i).Equals(sHierarchy) Then
                                            If i = 0 Then
                                                menuColumnDrillDownDimensionMoveDown.Enabled = True
                                                menuColumnDrillDownDimensionRemove.Enabled = True
                                            Else
                                                menuColumnDrillDownDimensionMoveUp.Enabled = True
                                                menuColumnDrillDownDimensionRemove.Enabled = True
                                            End If
                                        End If
                                    Next

                                    If menuColumnDrillDownDimensionRemove.Enabled Then
                                        Dim MoveParams As CPStrings

                                        MoveParams = New CPStrings
                                        For i = 0 To MyColumnDimensions.Count - 1
                                            If Not MyColumnDimensions.Item(i).Equals(sHierarchy) Then
                                                MoveParams.Add(MyColumnDimensions.Item(i))
                                            End If
                                        Next
                                        If MoveParams.Count > 0 Then
                                            menuColumnDrillDownDimensionRemove.Tag = MoveParams
                                        End If
                                    End If

                                    ' Move Down appends the clicked hierarchy, so [H1, H2] with H1
                                    ' clicked becomes [H2, H1], and Move Up puts it first. Both
                                    ' edit MyColumnDimensions itself.
                                    If menuColumnDrillDownDimensionMoveDown.Enabled Then
                                        If Not MyColumnDimensions.Item(sHierarchy) Is Nothing Then
                                            MyColumnDimensions.Remove(MyColumnDimensions.Item(sHierarchy))
                                        End If
                                        MyColumnDimensions.Add(sHierarchy)
                                        menuColumnDrillDownDimensionMoveDown.Tag = MyColumnDimensions
                                    End If

                                    If menuColumnDrillDownDimensionMoveUp.Enabled Then
                                        If Not MyColumnDimensions.Item(sHierarchy) Is Nothing Then
                                            MyColumnDimensions.Remove(MyColumnDimensions.Item(sHierarchy))
                                        End If
                                        MyColumnDimensions.Insert(0, sHierarchy)
                                        menuColumnDrillDownDimensionMoveUp.Tag = MyColumnDimensions
                                    End If

                                ElseIf nCounter > 2 Then

                                    ' With more than two entries, positions are computed as in the
                                    ' row case, and each direction works on its own copy of the
                                    ' list.
                                    menuColumnDrillDownDimensionMoveUp = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_UP & " (" & sCubeName & ")", ImageList16.Images(34), AddressOf OnMenuColumnDimensionPositionSP)
                                    menuColumnDrillDownDimensionMoveDown = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN & " (" & sCubeName & ")", ImageList16.Images(35), AddressOf OnMenuColumnDimensionPositionSP)
                                    menuColumnDrillDownDimensionRemove = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & sCubeName & ")", ImageList16.Images(28), AddressOf OnMenuColumnDimensionRemoveSP)
                                    menuColumnDrillDownDimensionRemove.Name = "REMOVE_DIMENSION"

                                    menuColumnDrillDownDimensionMoveUp.Enabled = False
                                    menuColumnDrillDownDimensionMoveDown.Enabled = False
                                    menuColumnDrillDownDimensionRemove.Enabled = False

                                    If PopupMenu.Items.Count > 0 Then
                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                    End If

                                    PopupMenu.Items.Add(menuColumnDrillDownDimensionMoveUp)
                                    PopupMenu.Items.Add(menuColumnDrillDownDimensionMoveDown)
                                    PopupMenu.Items.Add(New ToolStripSeparator)
                                    PopupMenu.Items.Add(menuColumnDrillDownDimensionRemove)

                                    Dim nIndex As Integer
                                    Dim sDimDrillDown As CPStrings
                                    For i = 0 To MyColumnDimensions.Count - 1
                                        If MyColumnDimensions.Item(i).Equals(sHierarchy) Then
                                            menuColumnDrillDownDimensionRemove.Enabled = True
                                            nIndex = i
                                            Exit For
                                        End If
                                    Next
                                    If menuColumnDrillDownDimensionRemove.Enabled Then
                                        sDimDrillDown = New CPStrings
                                        For i = 0 To MyColumnDimensions.Count - 1
                                            If Not MyColumnDimensions.Item(i).Equals(sHierarchy) Then
                                                sDimDrillDown.Add(MyColumnDimensions.Item(i))
                                            End If
                                        Next
                                        If sDimDrillDown.Count > 0 Then
                                            menuColumnDrillDownDimensionRemove.Tag = sDimDrillDown
                                        End If
                                    End If

                                    menuColumnDrillDownDimensionMoveUp.Enabled = nIndex > 0
                                    menuColumnDrillDownDimensionMoveDown.Enabled = nIndex < MyColumnDimensions.Count - 1

                                    If menuColumnDrillDownDimensionMoveDown.Enabled Then
                                        colChangedPosition = New CPStrings
                                        For i = 0 To MyColumnDimensions.Count - 1
                                            colChangedPosition.Add(MyColumnDimensions.Item(i))
                                        Next
                                        If Not colChangedPosition.Item(sHierarchy) Is Nothing Then
                                            colChangedPosition.Remove(colChangedPosition.Item(sHierarchy))
                                        End If
                                        ' For [H1, H2, H3] with H2 clicked, Move Down gives [H1,
                                        ' H3, H2] and Move Up gives [H2, H1, H3].
                                        colChangedPosition.Insert(nIndex + 1, sHierarchy)
                                        menuColumnDrillDownDimensionMoveDown.Tag = colChangedPosition
                                    End If
                                    If menuColumnDrillDownDimensionMoveUp.Enabled Then
                                        colChangedPosition = New CPStrings
                                        For i = 0 To MyColumnDimensions.Count - 1
                                            colChangedPosition.Add(MyColumnDimensions.Item(i))
                                        Next
                                        If Not colChangedPosition.Item(sHierarchy) Is Nothing Then
                                            colChangedPosition.Remove(colChangedPosition.Item(sHierarchy))
                                        End If
                                        colChangedPosition.Insert(nIndex - 1, sHierarchy)
                                        menuColumnDrillDownDimensionMoveUp.Tag = colChangedPosition
                                    End If
                                End If
                            Case Else
                                ' Any other cell data ends this block with no reorder items.
                                Exit Try
                        End Select

                    Catch Exc As Exception

                    End Try


                    ' Member properties are offered only after a click on a non-measure member's
                    ' own caption. Properties already stored in CPTableMemberProperties under the
                    ' member's unique name are used first; otherwise one is built from the ADOMD
                    ' member and its level.
                    If bMustAddSort Then

                        Dim bMustAddsignchange As Boolean = False

                        If Not MyCurrentParserMember Is Nothing AndAlso _
                            QueryTableResult.CPTableMemberProperties.Count > 0 Then
                            Dim MyTableMemberProperty As CPTableMemberProperty
                            MyTableMemberProperty = Nothing


                            MyTableMemberProperty = QueryTableResult.CPTableMemberProperties.Item(MyCurrentParserMember.UniqueName)

                            If Not MyTableMemberProperty Is Nothing AndAlso _
                                MyTableMemberProperty.QueryMemberProperties.Count > 0 Then
                                Dim menuMemberPropertiesItemTable As ToolStripMenuItem
                                Dim menuMemberPropertiesItemToolTip As ToolStripMenuItem

                                ' The Table and ToolTip items share the same property object as
                                ' their Tag, and their Name holds Table or ToolTip.
                                menuMemberPropertiesItemTable = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES & " - Table", ImageList16.Images(30), AddressOf OnShowMemberProperties)

                                menuMemberPropertiesItemTable.Tag = MyTableMemberProperty
                                menuMemberPropertiesItemTable.Name = "Table"

                                PopupMenu.Items.Add(New ToolStripSeparator)
                                menuMemberPropertiesItemToolTip = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES & " - ToolTip", ImageList16.Images(30), AddressOf OnDemandShowMemberProperties)
                                menuMemberPropertiesItemToolTip.Tag = MyTableMemberProperty
                                menuMemberPropertiesItemToolTip.Name = "ToolTip"

                                PopupMenu.Items.Add(menuMemberProperties)

                                menuMemberProperties.DropDownItems.Add(menuMemberPropertiesItemTable)
                                menuMemberProperties.DropDownItems.Add(menuMemberPropertiesItemToolTip)

                            Else
                                ' The stored entry is missing or has no properties, so the code
                                ' falls back to building one.
                                bMustAddsignchange = True

                            End If
                        Else
                            bMustAddsignchange = True

                        End If

                        ' The fallback needs an ADOMD member and a non-measure level, found by
                        ' LevelFromUniqueName, that defines at least one level property.
                        If bMustAddsignchange AndAlso Not MyCurrentParserMember Is Nothing AndAlso Not MyCurrentParserMember.Member Is Nothing Then
                            Dim MDXLevel As Level
                            MDXLevel = Nothing
                            MDXLevel = LevelFromUniqueName(MyCurrentParserMember.LevelName)

                            If Not MDXLevel Is Nothing AndAlso Not MDXLevel.IsMeasureLevel AndAlso MDXLevel.LevelProperties.Count > 0 Then
                                Dim MyTableMemberProperty As CPTableMemberProperty
                                Dim MyMDXMember As Microsoft.AnalysisServices.AdomdClient.Member

                                MyMDXMember = MyCurrentParserMember.Member
                                ' A new CPTableMemberProperty is built from the ADOMD member and
                                ' the level for these two items.
                                MyTableMemberProperty = New CPTableMemberProperty(MyMDXMember, MDXLevel)

                                Dim menuMemberPropertiesItemTable As ToolStripMenuItem
                                Dim menuMemberPropertiesItemToolTip As ToolStripMenuItem

                                menuMemberPropertiesItemTable = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES & " Table", ImageList16.Images(30), AddressOf OnShowMemberProperties)

                                menuMemberPropertiesItemTable.Tag = MyTableMemberProperty
                                menuMemberPropertiesItemTable.Name = "Table"

                                PopupMenu.Items.Add(New ToolStripSeparator)
                                menuMemberPropertiesItemToolTip = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES & " ToolTip", ImageList16.Images(30), AddressOf OnDemandShowMemberProperties)
                                menuMemberPropertiesItemToolTip.Tag = MyTableMemberProperty
                                menuMemberPropertiesItemToolTip.Name = "ToolTip"

                                PopupMenu.Items.Add(menuMemberProperties)

                                menuMemberProperties.DropDownItems.Add(menuMemberPropertiesItemTable)
                                menuMemberProperties.DropDownItems.Add(menuMemberPropertiesItemToolTip)
                            End If
                        End If
                    End If

                    ' Formatting items are requested with the key MEASURES when the member's
                    ' unique name starts with measuresHUn, compared regardless of case, and with
                    ' NOMEASURES otherwise.
                    If Me.QueryTableResult.ResultsMode <> GridResultsModeEnum.InterpretAsCube Then
                        Dim MeasureDimensionUniqueName As String = "NOMEASURES"
                        If MyCurrentParserMember.UniqueName.ToUpper.StartsWith(Me.measuresHUn.ToUpper) Then MeasureDimensionUniqueName = "MEASURES"

                        FormatMenuesFull(MyCurrentParserMember, MeasureDimensionUniqueName)

                    End If


                    ' The popup opens at the click point. The Run Action submenu below is added to
                    ' this popup after it opens.
                    PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))

                End If

                ' The three restriction passes run after the header menu items are in place.
                SetTableEditionRestrictions()
                SetDesignerTableOperationRestrictions()
                SetTableMDXRestrictions()


                '2010.10.08.
                Dim MyDrillThroughMemberUniqueNames As New CPStrings

                ' The member names for the action lookup start with MDXColumnsAxis and then gain
                ' the unique names of the clicked cell's full members from GetFullMembers.
                If Not MDXColumnsAxis Is Nothing AndAlso MDXColumnsAxis.Count > 0 Then

                    Dim nCount As Integer
                    For nCount = 0 To MDXColumnsAxis.Count - 1
                        MyDrillThroughMemberUniqueNames.Add(MDXColumnsAxis.Item(nCount))
                    Next
                End If


                ' GetFullMembers is asked for the members at the clicked cell. The loop reuses
                ' MyCurrentParserMember, which from here on holds the last full member.
                QueryTableFullMembers = QueryTableResult.GetFullMembers(MyGridControl, MyRow, MyColumn, MeasureExceptionsLastLevelParserMembers)
                For Each MyCurrentParserMember In QueryTableFullMembers
                    MyDrillThroughMemberUniqueNames.Add(MyCurrentParserMember.UniqueName)
                Next


                ' 20161217 - changing actions executed by drillthrough to call actions by drillthrough method
                ' Since firing action executed by drillthrough cause some problems as search for members then executes members 
                ' and in the end from the members collects set of member unique names as parameters and cols !!!
                Dim MyActions As Actions

                '20151011.
                'check if cube support cube actions, then cas from there get drillthrough actions if any is defined 


                MyActions = mvarCurrentCube.ActionsByDrillThrough(MyDrillThroughMemberUniqueNames)

                If Not MyActions Is Nothing AndAlso MyActions.Count > 0 Then

                    ' The Run Action item is created on first use and then reused, with its old
                    ' entries cleared.
                    If menuRunAction Is Nothing Then
                        menuRunAction = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_RUN_ACTION)
                    End If
                    menuRunAction.DropDownItems.Clear()
                    Dim MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action

                    For Each MyAction In MyActions

                        ' Every action gets the same measure and member lists before it is bound
                        ' to its item, and the handler reads the action from Tag.
                        MyAction.CellMeasures = DrillThroughRowsAxis
                        MyAction.CellMembers = MDXColumnsAxis

                        ' Caption is preferred, and an action with an empty caption is labelled by
                        ' its Name. URL actions get a different icon.
                        If Not (MyAction.Caption = "") Then
                            Select Case (MyAction.Type = ActionTypeEnum.URL)
                                Case True
                                    MyMenuItem = New ToolStripMenuItem(MyAction.Caption, ImageList16.Images(117), AddressOf OnRunAction)
                                Case Else
                                    MyMenuItem = New ToolStripMenuItem(MyAction.Caption, ImageList16Olap.Images(43), AddressOf OnRunAction)
                            End Select

                        Else
                            Select Case (MyAction.Type = ActionTypeEnum.URL)
                                Case True
                                    MyMenuItem = New ToolStripMenuItem(MyAction.Name, ImageList16.Images(117), AddressOf OnRunAction)
                                Case Else
                                    MyMenuItem = New ToolStripMenuItem(MyAction.Name, ImageList16Olap.Images(43), AddressOf OnRunAction)
                            End Select
                        End If
                        MyMenuItem.Tag = MyAction


                        menuRunAction.DropDownItems.Add(MyMenuItem)

                    Next

                    If menuRunAction.DropDownItems.Count > 0 Then
                        PopupMenu.Items.Add(menuRunAction)
                    End If


                End If
            Else
                ' Data-cell path: every shared submenu this path fills is emptied first, since
                ' each item is reused across clicks.
                If PopupMenu.Items.Count > 0 Then
                    PopupMenu.Items.Clear()
                End If

                menuDrillDownCell.DropDownItems.Clear()
                menuFilter.DropDownItems.Clear()
                menuIsolate.DropDownItems.Clear()
                menuCopySpecial.DropDownItems.Clear()
                menuDrillUpCell.DropDownItems.Clear()
                menuDrillDownSet.DropDownItems.Clear()
                menuDrillDownLevel.DropDownItems.Clear()
                menuDrillDownLevelExtended.DropDownItems.Clear()
                menuDrillDownMember.DropDownItems.Clear()
                menuDrillDownMemberExtended.DropDownItems.Clear()
                menuDrillUpSet.DropDownItems.Clear()
                menuDrillUpMember.DropDownItems.Clear()

                ' MenuOrder is created on first use, and its text, image and entries are reset on
                ' every click. It is shown further down only if something has filled it.
                If MenuOrder Is Nothing Then
                    MenuOrder = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ORDER, ImageList16.Images(69))
                End If
                MenuOrder.Text = My.Resources.CubePlayerLocalization.MENU_ORDER
                MenuOrder.Image = ImageList16.Images(69)
                MenuOrder.DropDownItems.Clear()

                '2012.05.06.
                'this part allow last level information about measure exceptions
                MeasureExceptionsLastLevelParserMembers = Nothing

                ' GetFullMembers is given GridQueryControl rather than MyGridControl. If it
                ' throws, the error is swallowed and QueryTableFullMembers stays Nothing, so
                ' neither branch below runs and no menu appears.
                Try

                    QueryTableFullMembers = mvarQueryTableResult.GetFullMembers(GridQueryControl, MyRow, MyColumn, MeasureExceptionsLastLevelParserMembers)
                Catch ex As Exception

                End Try
                ' An empty member list gets only Add Dimension. That happens only when the cell's
                ' user data is a QueryTableCell whose CellMeasure names a measure in
                ' QueryMeasures.
                If Not QueryTableFullMembers Is Nothing AndAlso QueryTableFullMembers.Count <= 0 Then
                    Try
                        'HERE SHOULD BE SUB TOTALS OR COL SPAN !
                        If Not MyGridControl(MyRow, MyColumn) Is Nothing AndAlso Not MyGridControl.GetUserData(MyRow, MyColumn) Is Nothing _
                            AndAlso MyGridControl.GetUserData(MyRow, MyColumn).GetType() Is GetType(QueryTableCell) Then
                            Dim MyQueryTableCell As QueryTableCell
                            Dim MyMeasure As QueryMeasure

                            MyQueryTableCell = CType(MyGridControl.GetUserData(MyRow, MyColumn), QueryTableCell)
                            If MyQueryTableCell.CellMeasure = "" Then
                                Exit Try
                            End If
                            MyMeasure = Nothing
                            MyMeasure = QueryTableResult.QueryMeasures(MyQueryTableCell.CellMeasure)
                            If MyMeasure Is Nothing Then
                                Exit Try
                            End If

                            If Not TestFasterMenu Then
                                PrepareLevelMenus(menuAddDimension)
                            End If
                            ' The popup is shown only when the add-dimension submenu has entries,
                            ' with the current cube as its Tag.
                            If menuAddDimension.DropDownItems.Count > 0 Then
                                menuAddDimension.Tag = mvarCurrentCube
                                PopupMenu.Items.Add(menuAddDimension)
                                PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))
                            End If

                        End If
                    Catch Exc As Exception

                    End Try
                ElseIf Not QueryTableFullMembers Is Nothing AndAlso QueryTableFullMembers.Count > 0 Then
                    ' Each full member of the cell adds one Filter entry, one Isolate entry and,
                    ' when copy is allowed, one Copy entry, each tagged with that member.
                    For Each MyCurrentParserMember In QueryTableFullMembers
                        MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf OnFilterMember)
                        MyMenuItem.Tag = MyCurrentParserMember
                        menuFilter.DropDownItems.Add(MyMenuItem)

                        MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf OnIsolateMember)
                        MyMenuItem.Tag = MyCurrentParserMember
                        menuIsolate.DropDownItems.Add(MyMenuItem)

                        If Me.AllowCopySpecial Then
                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf OnCopySpecial)
                            MyMenuItem.Tag = MyCurrentParserMember
                            menuCopySpecial.DropDownItems.Add(MyMenuItem)
                        End If

                        ' A member with children adds a drill-down-set entry with its descendant
                        ' levels and a drill-down-member entry. The next-level entry depends on
                        ' the server type found on the member's level.
                        If MyCurrentParserMember.ChildCount > 0 Then
                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(69), AddressOf DrillDownSetMenuClicked)
                            MyMenuItem.Tag = MyCurrentParserMember
                            menuDrillDownSet.DropDownItems.Add(MyMenuItem)
                            PrepareSetDescendantLevels(MyCurrentParserMember, MyMenuItem)
                            Dim MDXLevel As Level
                            MDXLevel = Nothing
                            MDXLevel = LevelFromUniqueName(MyCurrentParserMember.LevelName)
                            If Not MDXLevel Is Nothing AndAlso Not MDXLevel.NextLevel Is Nothing Then
                                Select Case (MDXLevel.ServerType)
                                    ' For MSOLAP90 to MSOLAP120, the next level is listed directly
                                    ' with its caption and cardinality, for example City ( 250
                                    ' Members ). MSOLAP80 gets a submenu built by
                                    ' PrepareInternalDrillDownNextLevels, and other server types
                                    ' add no next-level entry.
                                    Case OlapServerType.MSOLAP90, OlapServerType.MSOLAP100, OlapServerType.MSOLAP110, OlapServerType.MSOLAP120
                                        MDXLevel = MDXLevel.NextLevel

                                        MyMenuItem = New ToolStripMenuItem(MDXLevel.Caption & " ( " & MDXLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(MDXLevel.Depth)), AddressOf OnMenuInternalDrillDownLevel)
                                        MyMenuItem.Tag = MyCurrentParserMember
                                        menuDrillDownLevel.DropDownItems.Add(MyMenuItem)
                                    Case OlapServerType.MSOLAP80
                                        Dim ExtendedMenu As ToolStripMenuItem
                                        ExtendedMenu = New ToolStripMenuItem(MDXLevel.Caption, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(MDXLevel.Depth)))
                                        ExtendedMenu.Tag = MyCurrentParserMember
                                        PrepareInternalDrillDownNextLevels(MyCurrentParserMember, ExtendedMenu)
                                        menuDrillDownLevel.DropDownItems.Add(ExtendedMenu)

                                End Select


                            End If

                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownMemberMenuClicked)
                            MyMenuItem.Tag = MyCurrentParserMember
                            menuDrillDownMember.DropDownItems.Add(MyMenuItem)
                            PrepareDescendantLevels(MyCurrentParserMember, MyMenuItem)
                        End If
                        ' The drill-up entries need a LevelDepth above 0. The drill-up-member
                        ' entry also depends on the parent test on the next line.
                        If MyCurrentParserMember.LevelDepth > 0 Then
                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(69), AddressOf DrillUpSetMenuClicked)
                            MyMenuItem.Tag = MyCurrentParserMember
                            menuDrillUpSet.DropDownItems.Add(MyMenuItem)
                            If Not MyCurrentParserMember.GetParentMemberUniqueName().Equals(MyCurrentParserMember.HierarchyUniqueName) Then 'last condition is hidden condition which prevent adding details menu item for Parent of All menu !!!
                                MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(33), AddressOf DrillUpMemberMenuClicked)
                                MyMenuItem.Tag = MyCurrentParserMember
                                menuDrillUpMember.DropDownItems.Add(MyMenuItem)
                            End If
                        End If


                    Next

                    ' Measure-exception members join Filter, Isolate and Copy after the full
                    ' members, with a different icon.
                    If Not MeasureExceptionsLastLevelParserMembers Is Nothing Then
                        For Each MyCurrentParserMember In MeasureExceptionsLastLevelParserMembers
                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(30), AddressOf OnFilterMember)
                            MyMenuItem.Tag = MyCurrentParserMember
                            menuFilter.DropDownItems.Add(MyMenuItem)
                            MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(30), AddressOf OnIsolateMember)
                            MyMenuItem.Tag = MyCurrentParserMember
                            menuIsolate.DropDownItems.Add(MyMenuItem)
                            If Me.AllowCopySpecial Then
                                MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(30), AddressOf OnCopySpecial)
                                MyMenuItem.Tag = MyCurrentParserMember
                                menuCopySpecial.DropDownItems.Add(MyMenuItem)
                            End If

                        Next
                    End If

                    ' Isolate Cell appears only when Isolate already has two or more entries.
                    ' Building it also fills MDXColumnsAxis and DrillThroughRowsAxis, so the
                    ' drill-through and run-action items further down exist only for such cells.
                    If menuIsolate.DropDownItems.Count > 1 Then

                        menuIsolate.DropDownItems.Add(New ToolStripSeparator)
                        Dim MultiMembersParserMembers As QueryTableParserMembers

                        MultiMembersParserMembers = New QueryTableParserMembers

                        For Each MyCurrentParserMember In QueryTableFullMembers
                            MultiMembersParserMembers.Add(MyCurrentParserMember, True)
                            MDXColumnsAxis.Add(MyCurrentParserMember.UniqueName)
                        Next

                        If Not MeasureExceptionsLastLevelParserMembers Is Nothing Then
                            For Each MyCurrentParserMember In MeasureExceptionsLastLevelParserMembers
                                MultiMembersParserMembers.Add(MyCurrentParserMember, True)
                                DrillThroughRowsAxis.Add(MyCurrentParserMember.UniqueName)
                            Next
                        End If

                        MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_CELL, ImageList16Olap.Images(42), AddressOf OnIsolateCell)
                        MyMenuItem.Tag = MultiMembersParserMembers
                        menuIsolate.DropDownItems.Add(MyMenuItem)
                        Try
                            If Not MyGridControl(MyRow, MyColumn) Is Nothing Then
                                ' The cell text goes into the item caption and into the
                                ' collection's Tag, for example Cell ( 1,204 ). The extended drill
                                ' submenus are prepared only when the plain ones have entries.
                                MyMenuItem.Text = My.Resources.CubePlayerLocalization.MENU_CELL & " ( " & CStr(MyGridControl(MyRow, MyColumn)) & " )"
                                MultiMembersParserMembers.Tag = CStr(MyGridControl(MyRow, MyColumn))
                                PrepareIsolateCellMenus(MyGridControl.GetUserData(MyRow, MyColumn), menuIsolate)
                                If menuDrillDownMember.DropDownItems.Count > 0 Then
                                    PrepareDescendantMembersExtended(MyGridControl.GetUserData(MyRow, MyColumn))
                                End If
                                If menuDrillDownLevel.DropDownItems.Count > 0 Then
                                    PrepareDescendantLevelsExtended(MyGridControl.GetUserData(MyRow, MyColumn))
                                End If
                            End If
                        Catch exU As Exception

                        End Try
                    End If

                    ' More Options under Filter is tagged with the first full member only.
                    If menuFilter.DropDownItems.Count > 0 Then
                        MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnFilterMemberMoreOptions)
                        MyMenuItem.Tag = QueryTableFullMembers.Item(0)
                        menuFilter.DropDownItems.Add(MyMenuItem)
                    End If

                    PopupMenu.Items.Add(menuTableChangeAxis)

                    PopupMenu.Items.Add(menuFilter)
                    PopupMenu.Items.Add(menuIsolate)
                    'copy special menu is a special case because row withot column cannot have it!
                    If Me.AllowCopySpecial AndAlso Not ((Me.QueryTableResult.CPColumnQueryHierarchies.Count > 0) AndAlso (Me.QueryTableResult.CPRowQueryHierarchies.Count = 0)) Then
                        ' 20170320 - formatting does not work correctly for a column only cell 
                        ' Anyway there is no good sense to make such a copy for column only case 
                        PopupMenu.Items.Add(New ToolStripSeparator)
                        ' Copy and paste are not offered for a column-only cell, one with
                        ' column hierarchies but no row hierarchies.
                        PopupMenu.Items.Add(menuCopyAndPaste)
                        menuCopyAndPaste.DropDownItems.Add(menuCopySpecial)
                        menuCopyAndPaste.DropDownItems.Add(MenuPasteMember)

                    End If

                    ' On data cells, Add Dimension appears only when the query has exactly one
                    ' axis object.
                    If Not QueryTableResult.QueryAxisObjects Is Nothing AndAlso QueryTableResult.QueryAxisObjects.Count = 1 Then
                        If Not TestFasterMenu Then
                            PrepareLevelMenus(menuAddDimension)
                        End If

                        If menuAddDimension.DropDownItems.Count > -1 Then
                            menuAddDimension.Tag = mvarCurrentCube
                            PopupMenu.Items.Add(New ToolStripSeparator)
                            PopupMenu.Items.Add(menuAddDimension)
                        End If
                    End If

                    ' Drill Down Cell heads the drill-down group whenever any of the three
                    ' submenus has entries, and it carries all full members. Each submenu gets a
                    ' More Options entry once it holds two or more items.
                    If menuDrillDownMember.DropDownItems.Count > 0 Or menuDrillDownLevel.DropDownItems.Count > 0 Or menuDrillDownSet.DropDownItems.Count > 0 Then
                        PopupMenu.Items.Add(Menu_Before_DrillDown_separator)
                        PopupMenu.Items.Add(menuDrillDownCell)
                        'consider if menuDrillDownCell.tag obj as full members has to be adjusted for IsertField case
                        menuDrillDownCell.Tag = QueryTableFullMembers
                    End If
                    If menuDrillDownSet.DropDownItems.Count > 0 Then
                        PopupMenu.Items.Add(menuDrillDownSet)
                        If menuDrillDownSet.DropDownItems.Count >= 2 Then
                            menuDrillDownSet.DropDownItems.Add(New ToolStripSeparator)
                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownSetMoreOptions)
                            MyMenuItem.Tag = QueryTableFullMembers
                            menuDrillDownSet.DropDownItems.Add(MyMenuItem)
                        End If
                    End If

                    If menuDrillDownLevel.DropDownItems.Count > 0 Then
                        PopupMenu.Items.Add(menuDrillDownLevel)
                        If menuDrillDownLevel.DropDownItems.Count >= 2 Then
                            menuDrillDownLevel.DropDownItems.Add(New ToolStripSeparator)
                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownLevelMoreOptions)
                            MyMenuItem.Tag = QueryTableFullMembers
                            menuDrillDownLevel.DropDownItems.Add(MyMenuItem)
                        End If
                    End If

                    If menuDrillDownMember.DropDownItems.Count > 0 Then
                        PopupMenu.Items.Add(menuDrillDownMember)
                        If menuDrillDownMember.DropDownItems.Count >= 2 Then
                            menuDrillDownMember.DropDownItems.Add(New ToolStripSeparator)
                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownMemberMoreOptions)
                            MyMenuItem.Tag = QueryTableFullMembers
                            menuDrillDownMember.DropDownItems.Add(MyMenuItem)
                        End If
                    End If
                    ' The extended drill items are made visible only when they have entries, which
                    ' were prepared above from the cell data.
                    If menuDrillDownLevelExtended.DropDownItems.Count > 0 OrElse menuDrillDownMemberExtended.DropDownItems.Count > 0 Then
                        PopupMenu.Items.Add(Menu_Before_DrillExtended_separator)
                        If menuDrillDownLevelExtended.DropDownItems.Count > 0 Then
                            PopupMenu.Items.Add(menuDrillDownLevelExtended)
                            menuDrillDownLevelExtended.Visible = True
                        End If
                        If menuDrillDownMemberExtended.DropDownItems.Count > 0 Then
                            PopupMenu.Items.Add(menuDrillDownMemberExtended)
                            menuDrillDownMemberExtended.Visible = True
                        End If

                    End If
                    ' Drill Up Cell heads the drill-up group in the same way and is tagged with
                    ' all full members.
                    If (menuDrillUpSet.DropDownItems.Count > 0 Or menuDrillUpMember.DropDownItems.Count > 0) Then
                        PopupMenu.Items.Add(Menu_Before_DrillUp_separator)
                        PopupMenu.Items.Add(menuDrillUpCell)
                        menuDrillUpCell.Tag = QueryTableFullMembers
                    End If

                    If menuDrillUpSet.DropDownItems.Count > 0 Then
                        PopupMenu.Items.Add(menuDrillUpSet)
                        If menuDrillUpSet.DropDownItems.Count >= 2 Then
                            menuDrillUpSet.DropDownItems.Add(New ToolStripSeparator)
                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf DrillUpSetMoreOptions)
                            MyMenuItem.Tag = QueryTableFullMembers
                            menuDrillUpSet.DropDownItems.Add(MyMenuItem)
                        End If
                    End If

                    If menuDrillUpMember.DropDownItems.Count > 0 Then
                        PopupMenu.Items.Add(menuDrillUpMember)
                        If menuDrillUpMember.DropDownItems.Count >= 2 Then
                            menuDrillUpMember.DropDownItems.Add(New ToolStripSeparator)
                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf DrillUpMemberMoreOptions)
                            MyMenuItem.Tag = QueryTableFullMembers
                            menuDrillUpMember.DropDownItems.Add(MyMenuItem)
                        End If

                    End If


                    ' The Order submenu is appended, after a separator, only when it holds
                    ' entries.
                    If MenuOrder.DropDownItems.Count > 0 Then
                        PopupMenu.Items.Add(New ToolStripSeparator)
                        PopupMenu.Items.Add(MenuOrder)
                    End If

                    ' The add and remove filter menus are prepared, then grouped under
                    ' menuTableFilters only when either has entries. Replace goes in together with
                    ' Remove, and all three take the first full member as their Tag.
                    PrepareAddFilterMenus()
                    PrepareRemoveFilterMenus()

                    If menuAddFilter.DropDownItems.Count > 0 OrElse menuRemoveFilter.DropDownItems.Count > 0 Then
                        menuTableFilters.DropDownItems.Clear()
                        PopupMenu.Items.Add(Menu_Before_Filter_separator)
                        ' A title header's popup may hold it (PrepareFilterMenues hands it there); Mono's Add
                        ' leaves it there, drawn by that popup, so it leaves it first, as .NET's Add takes it out.
                        If menuTableFilters.Owner IsNot Nothing Then menuTableFilters.Owner.Items.Remove(menuTableFilters)
                        PopupMenu.Items.Add(menuTableFilters)
                        If menuAddFilter.DropDownItems.Count > 0 Then
                            menuTableFilters.DropDownItems.Add(menuAddFilter)
                            menuAddFilter.Tag = QueryTableFullMembers.Item(0)

                        End If
                        If menuRemoveFilter.DropDownItems.Count > 0 Then
                            menuTableFilters.DropDownItems.Add(menuRemoveFilter)
                            menuRemoveFilter.Tag = QueryTableFullMembers.Item(0)


                            '2013.07.01.
                            menuTableFilters.DropDownItems.Add(menuReplaceFilter)
                            menuReplaceFilter.Tag = QueryTableFullMembers.Item(0)
                        End If
                    End If

                    'is Exception Defined
                    If QueryTableResult.IsExceptionDefined Then

                        ' When no measure is specified, every measure with exceptions is listed.
                        ' Otherwise only the exception members whose unique name matches a measure
                        ' with exceptions are listed, compared regardless of case.
                        Dim bIsExceptionDimensionColumnIncluded As Boolean = False
                        MenuExceptions.DropDownItems.Clear()
                        Dim nMeasureExcNo As Integer
                        'this is the case for top level (user clicked on measure name point) and we allow having defined exceptions for column zero members only
                        If QueryTableResult.MeasureNotSpecified Then
                            For nMeasureExcNo = 0 To QueryTableResult.QueryMeasures.Count - 1
                                If QueryTableResult.QueryMeasures.Item(nMeasureExcNo).IsExceptionDefined Then
                                    MyMenuItem = New ToolStripMenuItem(QueryTableResult.QueryMeasures.Item(nMeasureExcNo).MeasureCaption, ImageList16Olap.Images(30))
                                    MyMenuItem.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MenuExceptions.DropDownItems.Add(MyMenuItem)
                                    subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ALL, ImageList16.Images(170), AddressOf OnIsolateAllException)
                                    subMenuIsolate.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                    MyMenuItem.DropDownItems.Add(New ToolStripSeparator)
                                    subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIGH, ImageList16.Images(171), AddressOf OnIsolateMaxException)
                                    subMenuIsolate.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                    subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MIDDLE, ImageList16.Images(172), AddressOf OnIsolateNoException)
                                    subMenuIsolate.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                    subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_LOW, ImageList16.Images(173), AddressOf OnIsolateMinException)
                                    subMenuIsolate.Tag = QueryTableResult.QueryMeasures.Item(nMeasureExcNo)
                                    MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                End If
                            Next

                        ElseIf Not MeasureExceptionsLastLevelParserMembers Is Nothing Then
                            If MeasureExceptionsLastLevelParserMembers.Count > 0 Then
                                For nMeasureExcNo = 0 To QueryTableResult.QueryMeasures.Count - 1
                                    If QueryTableResult.QueryMeasures.Item(nMeasureExcNo).IsExceptionDefined Then
                                        For Each MyCurrentParserMember In MeasureExceptionsLastLevelParserMembers
                                            If QueryTableResult.QueryMeasures.Item(nMeasureExcNo).MeasureName.ToUpper.Equals(MyCurrentParserMember.UniqueName.ToUpper) Then
                                                MyMenuItem = New ToolStripMenuItem(MyCurrentParserMember.Caption, ImageList16Olap.Images(30))
                                                MyMenuItem.Tag = MyCurrentParserMember
                                                MenuExceptions.DropDownItems.Add(MyMenuItem)
                                                subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ALL, ImageList16.Images(170), AddressOf OnIsolateAllException)
                                                subMenuIsolate.Tag = MyCurrentParserMember
                                                MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                                MyMenuItem.DropDownItems.Add(New ToolStripSeparator)
                                                subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIGH, ImageList16.Images(171), AddressOf OnIsolateMaxException)
                                                subMenuIsolate.Tag = MyCurrentParserMember
                                                MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                                subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MIDDLE, ImageList16.Images(172), AddressOf OnIsolateNoException)
                                                subMenuIsolate.Tag = MyCurrentParserMember
                                                MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                                subMenuIsolate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_LOW, ImageList16.Images(173), AddressOf OnIsolateMinException)
                                                subMenuIsolate.Tag = MyCurrentParserMember
                                                MyMenuItem.DropDownItems.Add(subMenuIsolate)
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If

                        ' The exception submenu and its separator are appended only when at least
                        ' one entry was built.
                        If MenuExceptions.DropDownItems.Count > 0 Then
                            PopupMenu.Items.Add(Menu_Before_Exceptions_separator)
                            PopupMenu.Items.Add(MenuExceptions)
                        End If

                    End If


                    ' This Try covers formatting, drill-through, actions and grouping. Any error
                    ' ends it silently, and the popup is still shown below.
                    Try
                        If QueryTableResult.ResultsMode <> GridResultsModeEnum.InterpretAsCube Then
                            ' MyCurrentParserMember holds the member left by the most recent For
                            ' Each loop above, not a member chosen for this step. Both this call
                            ' and the calculated-measure test use it.
                            FormatMenuesFull(MyCurrentParserMember, "MEASURES")
                        End If

                        Dim nMeasureNo As Integer
                        ' A calculated measure jumps straight to the grouping part, so it gets
                        ' neither drill-through nor run-action items. The match is on the member's
                        ' UniqueName, ignoring case.
                        For nMeasureNo = 0 To QueryTableResult.QueryMeasures.Count - 1
                            If QueryTableResult.QueryMeasures.Item(nMeasureNo).MeasureName.ToUpper.Equals(MyCurrentParserMember.UniqueName.ToUpper) Then
                                If QueryTableResult.QueryMeasures.Item(nMeasureNo).IsCalculated Then
                                    GoTo SkipDrillThrough
                                End If
                            End If
                        Next

                        Dim MyCellAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action

                        ' Drill-through needs exception-member names, and each cube action found
                        ' for them gives a Drill Through item. Without such actions, a cube with
                        ' drill-through enabled on MSOLAP90 to MSOLAP120 gets a single action from
                        ' GetDrillThroughAction.
                        If Not DrillThroughRowsAxis Is Nothing AndAlso DrillThroughRowsAxis.Count > 0 Then
                            Dim MyDrillThroughActions As Actions = mvarCurrentCube.ActionsByDrillThrough(DrillThroughRowsAxis)
                            If Not MyDrillThroughActions Is Nothing AndAlso MyDrillThroughActions.Count > 0 Then
                                PopupMenu.Items.Add(Menu_Before_DrillThrough_separator)
                                For Each MyCellAction In MyDrillThroughActions
                                    MyCellAction.CellMeasures = DrillThroughRowsAxis
                                    MyCellAction.CellMembers = MDXColumnsAxis
                                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_DRILL_THROUGH, ImageList16Olap.Images(43), AddressOf OnDrillThrough)
                                    MyMenuItem.Name = "Drill Through..."
                                    MyMenuItem.Tag = MyCellAction
                                    PopupMenu.Items.Add(MyMenuItem)
                                Next
                            ElseIf mvarCurrentCube.IsDrillThroughEnabled Then
                                Select Case mvarCurrentCube.ServerType
                                    Case OlapServerType.MSOLAP90, OlapServerType.MSOLAP100, OlapServerType.MSOLAP110, OlapServerType.MSOLAP120
                                        ' Only the first name in DrillThroughRowsAxis picks the
                                        ' action.
                                        MyCellAction = mvarCurrentCube.GetDrillThroughAction(DrillThroughRowsAxis(0))
                                        If Not MyCellAction Is Nothing Then
                                            PopupMenu.Items.Add(Menu_Before_DrillThrough_separator)
                                            MyCellAction.IsDrillthrough = True
                                            MyCellAction.CellMeasures = DrillThroughRowsAxis
                                            MyCellAction.CellMembers = MDXColumnsAxis
                                            If Not QueryTableFullMembers Is Nothing AndAlso QueryTableFullMembers.Count > 0 Then
                                                For Each MyCurrentParserMember In QueryTableFullMembers
                                                    ' Every full member, and every exception member
                                                    ' after them, is added to the action's ActionMembers
                                                    ' with True as the second argument.
                                                    MyCellAction.ActionMembers.Add(MyCurrentParserMember.Member, True)
                                                Next
                                            End If
                                            If Not MeasureExceptionsLastLevelParserMembers Is Nothing AndAlso MeasureExceptionsLastLevelParserMembers.Count > 0 Then
                                                For Each MyCurrentParserMember In MeasureExceptionsLastLevelParserMembers
                                                    MyCellAction.ActionMembers.Add(MyCurrentParserMember.Member, True)
                                                Next
                                            End If
                                            MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_DRILL_THROUGH, ImageList16Olap.Images(43), AddressOf OnDrillThrough)
                                            MyMenuItem.Name = "Drill Through..."
                                            MyMenuItem.Tag = MyCellAction
                                            PopupMenu.Items.Add(MyMenuItem)
                                        End If
                                End Select
                            End If
                        End If

                        ' Run actions use only the names in MDXColumnsAxis. When none were
                        ' collected, Exit Try leaves here, which also skips the grouping items
                        ' after the label.
                        Dim MyDrillThroughMemberNames As New CPStrings
                        If Not MDXColumnsAxis Is Nothing AndAlso MDXColumnsAxis.Count > 0 Then
                            Dim nMemberNo As Integer
                            For nMemberNo = 0 To MDXColumnsAxis.Count - 1
                                MyDrillThroughMemberNames.Add(MDXColumnsAxis.Item(nMemberNo))
                            Next
                        End If
                        If MyDrillThroughMemberNames Is Nothing Then
                            Exit Try
                        End If
                        If MyDrillThroughMemberNames.Count <= 0 Then
                            Exit Try
                        End If

                        Dim MyRunActions As Actions = mvarCurrentCube.ActionsByDrillThrough(MyDrillThroughMemberNames)
                        If Not MyRunActions Is Nothing AndAlso MyRunActions.Count > 0 Then
                            If menuRunAction Is Nothing Then
                                menuRunAction = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_RUN_ACTION)
                            End If
                            menuRunAction.DropDownItems.Clear()
                            For Each MyCellAction In MyRunActions
                                MyCellAction.CellMeasures = DrillThroughRowsAxis
                                MyCellAction.CellMembers = MDXColumnsAxis
                                If Not (MyCellAction.Caption = "") Then
                                    If MyCellAction.Type = ActionTypeEnum.URL Then
                                        MyMenuItem = New ToolStripMenuItem(MyCellAction.Caption, ImageList16.Images(117), AddressOf OnRunAction)
                                    Else
                                        MyMenuItem = New ToolStripMenuItem(MyCellAction.Caption, ImageList16Olap.Images(43), AddressOf OnRunAction)
                                    End If
                                Else
                                    If MyCellAction.Type = ActionTypeEnum.URL Then
                                        MyMenuItem = New ToolStripMenuItem(MyCellAction.Name, ImageList16.Images(117), AddressOf OnRunAction)
                                    Else
                                        MyMenuItem = New ToolStripMenuItem(MyCellAction.Name, ImageList16Olap.Images(43), AddressOf OnRunAction)
                                    End If
                                End If
                                MyMenuItem.Tag = MyCellAction
                                menuRunAction.DropDownItems.Add(MyMenuItem)
                            Next
                            If menuRunAction.DropDownItems.Count > 0 Then
                                PopupMenu.Items.Add(menuRunAction)
                            End If
                        End If

' Reached directly for calculated measures, or by falling through. In cube mode it appends a
' Grouping submenu whose item Tags pack the subtotal member string and the mouse column as
' members||||column.
SkipDrillThrough:
                        If ResultsMode = GridResultsModeEnum.InterpretAsCube Then
                            Dim sColumnMembers As String = ""
                            Dim sSubTotalType As String = "Sum"
                            Dim menuGrouping As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING, Nothing)
                            Dim menuGroupingItem As ToolStripMenuItem
                            menuGrouping.Name = "FORMAT_x"
                            ' MouseCol is read from GridQueryControl, not from MyGridControl.
                            menuGrouping.Tag = GridQueryControl.MouseCol.ToString
                            PopupMenu.Items.Add(menuGrouping)

                            If sColumnMembers.Length > 2 Then
                                sColumnMembers = sColumnMembers.Substring(0, sColumnMembers.Length - 2)
                            End If

                            Dim sSubTotalMembers As String = ""
                            ' The subtotal key is built from the members at the first data row of
                            ' the clicked column. It replaces sColumnMembers and is the key used
                            ' to look up SubTotalsColTypes.
                            sSubTotalMembers = QueryTableResult.GetFullMembersSubTotals(MyGridControl, nFixedRowCount, MyColumn, Nothing)
                            sColumnMembers = sSubTotalMembers

                            ' The grouping item shows the current grouping column number when one
                            ' is set, for example Grouping by (3). The Clear item is offered only
                            ' in that case.
                            If QueryTableResult.DoIHaveSubtotalsGrouping Then
                                Dim nGroupingColumn As Integer = QueryTableResult.SubtotalsGroupingColumn
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_BY & " (" & nGroupingColumn.ToString & ")", ImageList16.Images(168), AddressOf OnMenuSetGroupingCol)
                            Else
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_SET, Nothing, AddressOf OnMenuSetGroupingCol)
                            End If
                            menuGroupingItem.Tag = sColumnMembers & "||||" & GridQueryControl.MouseCol.ToString
                            menuGrouping.DropDownItems.Add(menuGroupingItem)

                            If QueryTableResult.DoIHaveSubtotalsGrouping Then
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_CLEAR, ImageList16.Images(28), AddressOf OnMenuGroupingColClear)
                                menuGroupingItem.Tag = GridQueryControl.MouseCol.ToString
                                menuGrouping.DropDownItems.Add(menuGroupingItem)
                            End If
                            menuGrouping.DropDownItems.Add(New ToolStripSeparator)

                            ' The subtotal position item offers the opposite of the current
                            ' placement: below when the subtotals are at the top, above otherwise.
                            If QueryTableResult.bIsSubtotalAtTableTop Then
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0057_SUBTOTALS_BELOW, Nothing, AddressOf OnMenuSetSubtotalAboveBelow)
                                menuGroupingItem.Tag = GridQueryControl.MouseCol.ToString
                                menuGrouping.DropDownItems.Add(menuGroupingItem)
                                menuGrouping.DropDownItems.Add(New ToolStripSeparator)
                            Else
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0057_SUBTOTALS_ABOVE, Nothing, AddressOf OnMenuSetSubtotalAboveBelow)
                                menuGroupingItem.Tag = GridQueryControl.MouseCol.ToString
                                menuGrouping.DropDownItems.Add(menuGroupingItem)
                                menuGrouping.DropDownItems.Add(New ToolStripSeparator)
                            End If

                            ' The stored type is the text after the separator when the entry
                            ' splits into exactly two parts, so members|€|€|Avg gives Avg. Any
                            ' other shape keeps Sum.
                            If QueryTableResult.DoIHaveSubtotalsColumnsType Then
                                If QueryTableResult.SubTotalsColTypes.Contains(sColumnMembers) Then
                                    Dim SubTotalTypeParts() As String = Split(CStr(QueryTableResult.SubTotalsColTypes(sColumnMembers)), "|€|€|")
                                    If SubTotalTypeParts.Length = 2 Then
                                        sSubTotalType = SubTotalTypeParts(1)
                                    End If
                                End If
                            End If

                            ' The current subtotal type is marked by giving its item an icon, and
                            ' the other two items have none.
                            If sSubTotalType = "Sum" Then
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM, ImageList16.Images(168), AddressOf OnMenuSubTotalsSum)
                            Else
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM, Nothing, AddressOf OnMenuSubTotalsSum)
                            End If
                            menuGroupingItem.Tag = sColumnMembers & "||||" & GridQueryControl.MouseCol.ToString
                            menuGrouping.DropDownItems.Add(menuGroupingItem)

                            If sSubTotalType = "Count" Then
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_COUNT, ImageList16.Images(168), AddressOf OnMenuSubTotalsCount)
                            Else
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_COUNT, Nothing, AddressOf OnMenuSubTotalsCount)
                            End If
                            menuGroupingItem.Tag = sColumnMembers & "||||" & GridQueryControl.MouseCol.ToString
                            menuGrouping.DropDownItems.Add(menuGroupingItem)

                            If sSubTotalType = "Avg" Then
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_AVERAGE, ImageList16.Images(168), AddressOf OnMenuSubTotalsAvg)
                            Else
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_AVERAGE, Nothing, AddressOf OnMenuSubTotalsAvg)
                            End If
                            menuGroupingItem.Tag = sColumnMembers & "||||" & GridQueryControl.MouseCol.ToString
                            menuGrouping.DropDownItems.Add(menuGroupingItem)

                            ' Sum All is offered only when a column subtotal type is defined.
                            If QueryTableResult.DoIHaveSubtotalsColumnsType Then
                                menuGrouping.DropDownItems.Add(New ToolStripSeparator)
                                menuGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM_ALL, Nothing, AddressOf OnMenuSubTotalsClearAll)
                                menuGroupingItem.Tag = sColumnMembers & "||||" & GridQueryControl.MouseCol.ToString
                                menuGrouping.DropDownItems.Add(menuGroupingItem)
                            End If

                            PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))
                        End If
                    Catch ex As Exception

                    End Try

                    ' The popup is shown at the click point after the Try, whatever point the Try
                    ' reached.
                    PopupMenu.Show(MyGridControl.PointToScreen(New Point(e.X, e.Y)))

                    ' The restriction passes run last, over the data-cell menu as built.
                    SetTableEditionRestrictions()
                    SetDesignerTableOperationRestrictions()
                    SetTableMDXRestrictions()
                End If

            End If
        End With
' All the early GoTo exits and the normal end of both paths meet here to restore the default
' cursor.
ExitMouseUp:
        Cursor = Cursors.Default
    End Sub

End Class
End Namespace
