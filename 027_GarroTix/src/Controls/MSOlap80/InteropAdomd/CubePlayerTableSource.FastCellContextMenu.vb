' Builds and shows the right-click popup for a grid that displays an OLAP query result, picking
' its items from the zone of the clicked cell and from state held in QueryTableResult,
' mvarCurrentCube and many long-lived menu fields of the class. The single method first decides
' whether the click hit column headers, row headers or a value cell. It then fills PopupMenu with
' new items and with shared submenus, whose drop-down lists it clears before refilling. Layout
' items carry as Tag a CPStrings list of hierarchy unique names in their new order, while filter,
' isolate, drill, sort and action items carry the member, measure or action they act on.
Option Strict Off
Option Explicit On
Imports C1.Win.C1FlexGrid
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Grid Events"

#Region "Mouse Down"

        ''' <summary>
        ''' Builds and shows the right-click menu for the clicked grid cell. The click falls into
        ''' one of three zones, each with its own menu: column headers (any row above Rows.Fixed),
        ''' row headers (data rows left of the first value column) or value cells. Every early exit
        ''' jumps to ResetCursor, so the wait cursor set at the start is restored on those paths.
        ''' </summary>
        Public Overridable Sub OnFastMouseUp(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.OnFastMouseUp

            'ver 6.0.3
            Me.Cursor = Cursors.WaitCursor

            ' Every click starts with copy special allowed; the copy and paste items below test
            ' this flag.
            AllowCopySpecial = True

            'ver 6.0.0.7
            OnMenuCheckClipboard_External(Me, Nothing)

            ' Free_Desc gathers member unique names on the value cell path, each followed by "||".
            ' It is read only by the Excel mode grouping blocks, which trim its last separator and
            ' then overwrite it with the key that GetFastMembersSubTotals reads from the clicked
            ' column. So in practice the grouping and subtotal tags carry that key, and the names
            ' gathered here never reach a tag. Outside Excel mode the string is built but not read
            ' again in this method.
            Dim Free_Desc As String
            ' Sub_Metric_Type receives the second part of a SubTotalsColTypes entry and decides
            ' which of the Sum, Count and Average subtotal items gets the marker image. It is a
            ' local variable, so every click starts again from its initial value, and a mark shown
            ' on one click never carries over to the next.
            Dim Sub_Metric_Type As String
            Dim MyMenuFilterTag As Integer = 0

            ' CPSel_Metric_Sets is filled with the axis members' unique names only inside the cell
            ' isolate block at AfterCellMembers. The same list object is then assigned to
            ' CellMembers on each drill-through and run action, and a copy of it keys the run
            ' action lookup. For that reason it has to be complete before those sections run.
            Dim CPSel_Metric_Sets As New GarroTix.Strings.CPStrings
            ' Cell_Metrics gets the unique names of the members left in tmpCellMembersCollection,
            ' in the same block as CPSel_Metric_Sets. A non-empty Cell_Metrics is what lets the
            ' drill-through section ask the cube for server actions. It is also assigned to each
            ' action as CellMeasures.
            Dim Cell_Metrics As New CPStrings

            Dim bIsItMemberProperty As Boolean = False

            Free_Desc = ""
            ' This start value matches none of "Sum", "Count" or "Avg", so no subtotal item is
            ' marked until a type is read from SubTotalsColTypes.
            Sub_Metric_Type = "Bla"

            'ver 6.0.3
            myDrillOnRows = False
            ' The zone flags, MouseRow and MouseCol are not declared in this method, so they are
            ' members of the class. They keep the zone and position of the latest click after this
            ' method returns. Resetting the flags first means an early exit cannot leave the flags
            ' of an earlier click in place.
            myDrillOnColumns = False
            myDrillOnCells = False

            ' Set before any exit, so they hold the clicked cell even when no menu is shown.
            MouseRow = MyRow
            MouseCol = MyColumn

            'determine the drill zones
            Dim mymin1 As Integer
            ' mymin2 is the first data row of the query result. The Excel mode grouping blocks
            ' pass it as the start row when they read the subtotal key of the clicked column.
            Dim mymin2 As Integer
            ' myc is a shared loop index. The corner menu reuses it for the scan of the clicked
            ' header row and for the loops that build the position and filter tags.
            Dim myc As Integer

            Dim tmpHeirarchy As Server.Heirarchy

            ' theMember first holds the clicked cell's Member, if it has one. Several For Each
            ' loops below reuse it as their loop variable, so after them it holds the last member
            ' iterated. Sort tags, filter tags, the filter More Options item and the calls to
            ' FormatMenues read it at whatever value it has at that point.
            Dim theMember As Microsoft.AnalysisServices.AdomdClient.Member
            ' tmpLevel is the server level of the clicked header member. The header path stops
            ' without a menu when the level cannot be found, and the column layout blocks read the
            ' hierarchy and dimension names from it.
            Dim tmpLevel As Server.Level

            ' tmpAdomdCellMembers holds the axis members behind the clicked cell, as returned by
            ' GetFastDrillDownElements. Drill items, the cell drill items and the Show Details
            ' action are all built from this collection.
            Dim tmpAdomdCellMembers As QueryAdomdCellMembers
            ' tmpCellMembersCollection is passed into the same GetFastDrillDownElements call and
            ' read afterwards as the cell members. The value path uses its first entry to look up
            ' the cell's query measure by unique name.
            Dim tmpCellMembersCollection As QueryAdomdCellMembers

            Dim tmpMenuItemGroup As ToolStripMenuItem
            Dim tmpMenuItem As ToolStripMenuItem
            Dim tmpSortAscendingMenu As ToolStripMenuItem
            Dim tmpSortDescendingMenu As ToolStripMenuItem
            ' tmpTableAxisIndex records whether the clicked header member lies on the column axis
            ' or the row axis. It selects the axis-specific items of both header member menus and
            ' the hierarchy collection given to the calculated measure menus.
            Dim tmpTableAxisIndex As TableAxisIndexEnum

            If QueryTableResult.CPColumnQueryHierarchies.Count < 1 Then

            End If

            ' Member property cells below the header rows get no menu at all.
            If MyRow >= QueryTableResult.FixedRowCount AndAlso MyGridControl.GetUserData(MyRow, MyColumn) IsNot Nothing AndAlso (MyGridControl.GetUserData(MyRow, MyColumn)).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                GoTo ResetCursor
            End If

            ' The culture is set only on the first click. The resource culture follows the second
            ' assignment, which replaces the current culture read just before it.
            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                'ver 6.1.2
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                ' Every caption read from CubePlayerLocalization after this assignment uses the
                ' culture set here. That is why this step runs before any menu item or message
                ' text is built in this method.
                My.Resources.CubePlayerLocalization.Culture = mvarCulture
            End If

            If QueryTableResult.CPColumnQueryHierarchies.Count < 1 Then

            End If

            ' Everything below reads mvarCurrentCube, so a lost connection ends the click with a
            ' message.
            If mvarCurrentCube Is Nothing Then
                ' A lost connection ends the click before any menu item is built or any shared
                ' submenu is cleared. The message is the localized resource text followed by a
                ' period, with an OK button and an exclamation icon.
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0034_CONNECTION_TO_SERVER_LOST & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GoTo ResetCursor
            End If

            ' menuMemberProperties may be unset when this runs, so the clear is guarded. The
            ' member properties section further down adds it to the popup only after placing its
            ' fresh entries in it.
            If menuMemberProperties IsNot Nothing Then
                ' Member property items are appended below on each click, so the submenu is
                ' emptied first.
                menuMemberProperties.DropDownItems.Clear()
            End If

            'ver 6.1.8.1
            If IsItDashboard AndAlso IsItDAmode = True Then
                ' The push-to-filter item is a shared field, so its icon is set again on every
                ' click. That way it follows the current dashboard mode even though the item
                ' object itself is reused from click to click.
                MenuPushDimensionToFilter.Image = ImageList16.Images(206)
            Else
                MenuPushDimensionToFilter.Image = ImageList16.Images(11)
            End If

            'ver 6.0.7 clean the add cube (additional) dimensions menu 
            If menuAddDimension IsNot Nothing Then
                ' Rebuilding the add dimensions item replaces the object held in menuAddDimension.
                ' Sub items that PrepareLevelMenus placed in the old object on earlier clicks are
                ' dropped with it. The new object has the same fixed name and is wired to
                ' OnMenuAddDimension when it is constructed.
                If QueryTableResult.ClearedAfterExecution OrElse menuAddDimension.DropDownItems Is Nothing OrElse menuAddDimension.DropDownItems.Count < 0 Then
                    ' After an execution, Add Cube Dimensions becomes a new item with no sub
                    ' items, which OnMenuAddDimension fills when it is clicked.
                    menuAddDimension = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_CUBE_DIMENSIONS, ImageList16.Images(125), New System.EventHandler(AddressOf OnMenuAddDimension))
                    menuAddDimension.Name = "Add Cube Dimensions" 'DO NOT TRANSLATE
                End If
            End If

            Dim Cell_Properties_Menu As ToolStripMenuItem
            Cell_Properties_Menu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0058_CELL_PROPERTIES, Nothing, New System.EventHandler(AddressOf OnMenuCellProperties))
            Cell_Properties_Menu.Tag = "Cell properties" 'DO NOT TRANSLATE

            ' Inside this With block, each call that starts with a dot (such as .Rows, .Cols,
            ' .GetUserData and .Item) targets the grid passed in as MyGridControl. Zone tests
            ' therefore use that grid's own fixed rows and column counts.
            With MyGridControl

                'ver 6.2.2 - Adding internal column in excel mode that is NOT fixed 
                If ResultsMode = GridResultsModeEnum.ExcelMode Then
                    ' In Excel mode an extra internal column is not fixed but still belongs to the
                    ' row headers. Example: with FixedColumnCount 2, columns 0 to 2 are row
                    ' headers and values start at column 3.
                    mymin1 = mvarQueryTableResult.FixedColumnCount + 1
                Else
                    ' Outside Excel mode the row headers end at the query result's fixed column
                    ' count. Example: FixedColumnCount 2 makes columns 0 and 1 row headers, and
                    ' column 2 is the first value column.
                    mymin1 = mvarQueryTableResult.FixedColumnCount
                End If

                ' mymin2 comes from the query result, while the zone tests below use the grid's
                ' own Rows.Fixed. The two values serve different purposes, so they are kept in
                ' separate variables.
                mymin2 = mvarQueryTableResult.FixedRowCount

                ' Rows above the fixed rows count as column headers even in the left columns, so
                ' the top-left corner belongs to the column zone. This test must stay ahead of the
                ' column test.
                If MyRow < .Rows.Fixed Then
                    myDrillOnRows = False
                    myDrillOnColumns = True
                    myDrillOnCells = False
                Else
                    ' The row header test uses mymin1, so in Excel mode the extra internal column
                    ' counts as a row header. A click on it in a data row opens the row header
                    ' menus, never the value cell menu.
                    If MyColumn < mymin1 Then
                        myDrillOnRows = True
                        myDrillOnColumns = False
                        myDrillOnCells = False
                    Else
                        ' A value cell must lie inside the grid. A click beyond the last row or
                        ' column leaves all three flags False and ends at the check below.
                        myDrillOnCells = MyRow >= .Rows.Fixed
                        ' The four bounds checks are joined with And, which evaluates every
                        ' operand; none of them depends on short-circuiting. Example: with
                        ' Rows.Fixed 2, Rows.Count 10 and Cols.Count 6, a click at row 12, column
                        ' 3 gives True, then False, and myDrillOnCells ends False.
                        myDrillOnCells = myDrillOnCells And MyRow < .Rows.Count
                        myDrillOnCells = myDrillOnCells And MyColumn >= FixedColumnCount
                        myDrillOnCells = myDrillOnCells And MyColumn < .Cols.Count
                    End If
                End If

                ' Clearing the other two flags leaves exactly one zone set when a value cell is
                ' hit. This matters because the header branch further down is chosen by testing
                ' the row and column flags before the cell flag.
                If myDrillOnCells Then
                    myDrillOnRows = False
                    myDrillOnColumns = False
                End If

                ' A click that falls in no zone, for example below the last row, gets no menu, no
                ' cell style change and none of the restriction calls.
                If myDrillOnRows = False AndAlso myDrillOnColumns = False AndAlso myDrillOnCells = False Then
                    GoTo ResetCursor
                End If

                ' Both variables are cleared on each click before the user data is read. As a
                ' result, a cell without a Member leaves theMember Nothing, and the click is
                ' routed to the header branches that handle cells without a member.
                theMember = Nothing
                tmpLevel = Nothing

                'ver 6.2.2
                If .GetUserData(MyRow, MyColumn) IsNot Nothing AndAlso (.GetUserData(MyRow, MyColumn)).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                    ' Option Strict Off lets the Object returned by GetUserData be assigned to the
                    ' Member variable without an explicit cast. The type test in the condition
                    ' keeps that implicit conversion from failing.
                    theMember = .GetUserData(MyRow, MyColumn)
                End If

                ' Applied before any menu decision, including clicks that end without a menu.
                Call SetCellStyleOnMouseDown(MyGridControl, MyRow, MyColumn)

                ' Reached only for header cells without a member. Corner cells (above the fixed
                ' rows and left of FixedColumnCount) get the dimension layout menu; other column
                ' header cells get sort and filter items. Row header cells without a member skip
                ' this block and end without any menu.
                If theMember Is Nothing AndAlso (myDrillOnCells = False) Then

                    If MyRow < .Rows.Fixed Then
                        If MyColumn < FixedColumnCount Then

                            ' Any failure while the corner menu is built is swallowed here, and
                            ' the click continues at stopYourself. PopupMenu then still holds
                            ' whatever items were added before the failure, but this block does
                            ' not show it.
                            Try
                                Dim bDimension As Boolean = False

                                ' An empty corner cell is classified by the cell beneath it. If
                                ' that cell is empty, reading its type throws, the inner Catch
                                ' swallows it, and the code goes on to the Select below.
                                If .GetUserData(MyRow, MyColumn) Is Nothing Then
                                    Try
                                        ' Sort items here and in the marker cases below are tagged
                                        ' with theMember, which is Nothing for these cells.
                                        If (.GetUserData(MyRow + 1, MyColumn)).GetType Is GetType(String) AndAlso CType(.GetUserData(MyRow + 1, MyColumn), String) = "UGR" Then
                                            ' In Excel mode the UGR case builds nothing and leaves
                                            ' bDimension False. Control then reaches the type
                                            ' Select below while the clicked corner cell holds no
                                            ' user data.
                                            If QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then
                                            Else
                                                If PopupMenu.Items.Count > 0 Then
                                                    ' PopupMenu is one long-lived strip. Its items from
                                                    ' the previous click are removed before the sort
                                                    ' group is added, so the menu shows only sort for
                                                    ' this marker cell.
                                                    PopupMenu.Items.Clear()
                                                End If

                                                ' The sort group is a parent item without its own
                                                ' handler. Only its Ascending and Descending
                                                ' children respond to clicks, through
                                                ' OnSortAscending and OnSortDescending.
                                                tmpMenuItemGroup = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))

                                                tmpSortAscendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), New System.EventHandler(AddressOf OnSortAscending))
                                                tmpSortDescendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), New System.EventHandler(AddressOf OnSortDescending))

                                                tmpSortAscendingMenu.Tag = theMember
                                                tmpSortDescendingMenu.Tag = theMember

                                                tmpMenuItemGroup.DropDownItems.Add(tmpSortAscendingMenu)
                                                tmpMenuItemGroup.DropDownItems.Add(tmpSortDescendingMenu)

                                                PopupMenu.Items.Add(tmpMenuItemGroup)
                                                ' PointToScreen converts the mouse position, which
                                                ' is relative to the grid, into screen coordinates.
                                                ' This makes the popup open at the pointer wherever
                                                ' the grid sits on its form.
                                                PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                                                GoTo ResetCursor
                                            End If
                                        Else
                                            ' Any other content below an empty corner cell counts
                                            ' as a dimension cell, and stopYourself then skips
                                            ' every menu in this block.
                                            bDimension = True
                                        End If
                                    Catch ex As Exception

                                    End Try

                                    'ver 6.1.3
                                    If bDimension = True Then
                                        ' The jump leaves the Try. With no member, the code after
                                        ' it shows no menu for this click and only applies the
                                        ' restrictions.
                                        GoTo stopYourself
                                    End If

                                ' A header cell whose user data is the marker string UGRH gets a
                                ' remove user groups item followed by the sort group. This happens
                                ' only outside Excel mode; in Excel mode the branch adds nothing.
                                ElseIf .GetUserData(MyRow, MyColumn) IsNot Nothing AndAlso (.GetUserData(MyRow, MyColumn)).GetType Is GetType(String) AndAlso CType(.GetUserData(MyRow, MyColumn), String) = "UGRH" Then
                                    Try
                                        If QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then
                                        Else
                                            If PopupMenu.Items.Count > 0 Then
                                                PopupMenu.Items.Clear()
                                            End If

                                            ' The remove item's Name and Tag both hold the same
                                            ' fixed marker, so it can be recognised by either
                                            ' property whatever language its caption is in.
                                            Dim tmpUserGroupRemoveMenuItm As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_REMOVE_USER_GROUPS, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenu_UserGroupsRemove))
                                            tmpUserGroupRemoveMenuItm.Name = "REMOVE_UGRH" 'DO NOT TRANSLATE!
                                            tmpUserGroupRemoveMenuItm.Tag = "REMOVE_UGRH" 'DO NOT TRANSLATE!
                                            PopupMenu.Items.Add(tmpUserGroupRemoveMenuItm)

                                            tmpMenuItemGroup = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))

                                            tmpSortAscendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), New System.EventHandler(AddressOf OnSortAscending))
                                            tmpSortDescendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), New System.EventHandler(AddressOf OnSortDescending))

                                            tmpSortAscendingMenu.Tag = theMember
                                            tmpSortDescendingMenu.Tag = theMember

                                            tmpMenuItemGroup.DropDownItems.Add(tmpSortAscendingMenu)
                                            tmpMenuItemGroup.DropDownItems.Add(tmpSortDescendingMenu)

                                            PopupMenu.Items.Add(tmpMenuItemGroup)
                                            PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                                            GoTo ResetCursor
                                        End If

                                    Catch ex As Exception

                                    End Try

                                    'ver 6.1.3
                                    If bDimension = True Then
                                        GoTo stopYourself
                                    End If

                                ' A header cell marked RWNH gets the sort group. When the result
                                ' currently has row numbers, a remove row numbers item comes
                                ' before it.
                                ElseIf .GetUserData(MyRow, MyColumn) IsNot Nothing AndAlso (.GetUserData(MyRow, MyColumn)).GetType Is GetType(String) AndAlso CType(.GetUserData(MyRow, MyColumn), String) = "RWNH" Then
                                    Try
                                        If QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then
                                        Else
                                            If PopupMenu.Items.Count > 0 Then
                                                PopupMenu.Items.Clear()
                                            End If

                                            ' The remove row numbers item is offered only while
                                            ' DoIHaveRowNumbers is True. Without row numbers, the
                                            ' marker cell's menu holds just the sort group.
                                            If QueryTableResult.DoIHaveRowNumbers Then
                                                Dim tmpRowNumbersRemoveMenuItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_REMOVE_ROW_NUMBERS, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenu_RowNumbersRemove))
                                                tmpRowNumbersRemoveMenuItem.Name = "REMOVE_RWNH" 'DO NOT TRANSLATE!
                                                tmpRowNumbersRemoveMenuItem.Tag = "REMOVE_RWNH" 'DO NOT TRANSLATE!
                                                PopupMenu.Items.Add(tmpRowNumbersRemoveMenuItem)
                                            End If

                                            tmpMenuItemGroup = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))

                                            tmpSortAscendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), New System.EventHandler(AddressOf OnSortAscending))
                                            tmpSortDescendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), New System.EventHandler(AddressOf OnSortDescending))

                                            tmpSortAscendingMenu.Tag = theMember
                                            tmpSortDescendingMenu.Tag = theMember

                                            tmpMenuItemGroup.DropDownItems.Add(tmpSortAscendingMenu)
                                            tmpMenuItemGroup.DropDownItems.Add(tmpSortDescendingMenu)

                                            PopupMenu.Items.Add(tmpMenuItemGroup)
                                            PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                                            GoTo ResetCursor
                                        End If

                                    Catch ex As Exception

                                    End Try

                                    'ver 6.1.3
                                    If bDimension = True Then
                                        GoTo stopYourself
                                    End If
                                End If

                                ' These locals describe the clicked corner cell. myDimensionslist
                                ' holds the layout of its header row, and the unique name and
                                ' caption identify the clicked dimension, hierarchy or member
                                ' property for the tags and captions built below.
                                Dim myDimensionslist As New CPStrings
                                Dim myDimensionUName As String = ""
                                Dim myDimensionCaption As String = ""

                                ' The first matching type wins. Member property columns get the
                                ' "(MP)||" prefix on their unique name so the filter tagging below
                                ' can tell them apart from hierarchy names. A hierarchy caption
                                ' joins the dimension and hierarchy names, e.g.
                                ' "Product.Category".
                                Select Case True
                                    ' Select Case True tests each Case expression in order and
                                    ' runs the first one that is True. When the cell holds none of
                                    ' the three types, the name and caption stay empty, and the
                                    ' layout captions show empty parentheses.
                                    Case .GetUserData(MyRow, MyColumn).GetType Is GetType(Server.Dimension)
                                        myDimensionUName = CType(.GetUserData(MyRow, MyColumn), Server.Dimension).UniqueName
                                        myDimensionCaption = CType(.GetUserData(MyRow, MyColumn), Server.Dimension).Name
                                    Case .GetUserData(MyRow, MyColumn).GetType Is GetType(Server.Heirarchy)
                                        myDimensionUName = CType(.GetUserData(MyRow, MyColumn), Server.Heirarchy).UniqueName
                                        myDimensionCaption = CType(.GetUserData(MyRow, MyColumn), Server.Heirarchy).Dimension.Name & "." & CType(.GetUserData(MyRow, MyColumn), Server.Heirarchy).Name
                                    Case .GetUserData(MyRow, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty)
                                        myDimensionUName = "(MP)||" & CType(.GetUserData(MyRow, MyColumn), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                                        myDimensionCaption = CType(.GetUserData(MyRow, MyColumn), Microsoft.AnalysisServices.AdomdClient.MemberProperty).Name
                                        bIsItMemberProperty = True
                                End Select

                                ' Lists, left to right, the unique names of the dimension and
                                ' hierarchy header cells in the clicked row; member property
                                ' columns are not listed. The count decides which layout items are
                                ' offered, and the move items rearrange this order.
                                For myc = 0 To FixedColumnCount - 1
                                    ' The Nothing test keeps empty header cells out of the scan.
                                    ' Unlike the Select above, an empty cell here is skipped
                                    ' instead of making GetType throw.
                                    If Not .GetUserData(MyRow, myc) Is Nothing Then
                                        Select Case True
                                            Case (.GetUserData(MyRow, myc)).GetType Is GetType(Server.Dimension)
                                                myDimensionslist.Add(CType(.GetUserData(MyRow, myc), Server.Dimension).UniqueName)
                                            Case (.GetUserData(MyRow, myc)).GetType Is GetType(Server.Heirarchy)
                                                myDimensionslist.Add(CType(.GetUserData(MyRow, myc), Server.Heirarchy).UniqueName)
                                        End Select
                                    End If
                                Next

                                ' menuHierarchy is a member of the class and is set only when the
                                ' clicked cell holds a hierarchy. Clicking a dimension or a member
                                ' property leaves it holding the hierarchy from an earlier click.
                                If .GetUserData(MyRow, MyColumn) IsNot Nothing AndAlso (.GetUserData(MyRow, MyColumn)).GetType Is GetType(Server.Heirarchy) Then
                                    menuHierarchy = .GetUserData(MyRow, MyColumn)
                                End If

                                ' With a single dimension only the filter item is offered, tagged
                                ' with a list holding that one name. In the other cases the filter
                                ' tag holds the names that would remain.
                                Select Case myDimensionslist.Count
                                    Case 1
                                        If PopupMenu.Items.Count > 0 Then
                                            PopupMenu.Items.Clear()
                                        End If

                                        Dim RemoveDimensionMenu As ToolStripMenuItem

                                        ' The caption is the localized filter text followed by the
                                        ' clicked caption in parentheses. Its fixed Name,
                                        ' REMOVE_DIMENSION, is shared with the filter items of the
                                        ' other layout cases, so code can find it whatever the
                                        ' caption says.
                                        RemoveDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & myDimensionCaption & ")", ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuRowDimensionRemoveSP))
                                        RemoveDimensionMenu.Name = "REMOVE_DIMENSION" 'DO NOT TRANSLATE!

                                        RemoveDimensionMenu.Tag = myDimensionslist

                                        PopupMenu.Items.Add(RemoveDimensionMenu)

                                    ' With two dimensions the clicked one can only move toward the
                                    ' other side: the first position enables Move Right, the
                                    ' second enables Move Left. A clicked column not in the list,
                                    ' such as a member property, enables neither.
                                    Case 2
                                        If PopupMenu.Items.Count > 0 Then
                                            PopupMenu.Items.Clear()
                                        End If

                                        Dim LeftDimensionMenu As ToolStripMenuItem
                                        Dim RightDimensionMenu As ToolStripMenuItem
                                        Dim RemoveDimensionMenu As ToolStripMenuItem

                                        LeftDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_LEFT & " (" & myDimensionCaption & ")", ImageList16.Images(60), New System.EventHandler(AddressOf OnMenuRowDimensionPositionSP))
                                        RightDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_RIGHT & " (" & myDimensionCaption & ")", ImageList16.Images(61), New System.EventHandler(AddressOf OnMenuRowDimensionPositionSP))
                                        RemoveDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & myDimensionCaption & ")", ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuRowDimensionRemoveSP))
                                        RemoveDimensionMenu.Name = "REMOVE_DIMENSION" 'DO NOT TRANSLATE!

                                        ' All three items start disabled. The position scan below
                                        ' enables them only when the clicked name is found in the
                                        ' list, so a column outside the layout shows them greyed
                                        ' out unless the member property rule enables its filter
                                        ' item.
                                        LeftDimensionMenu.Enabled = False
                                        RightDimensionMenu.Enabled = False
                                        RemoveDimensionMenu.Enabled = False

                                        PopupMenu.Items.Add(LeftDimensionMenu)
                                        PopupMenu.Items.Add(RightDimensionMenu)
                                        PopupMenu.Items.Add(New ToolStripSeparator())
                                        PopupMenu.Items.Add(RemoveDimensionMenu)

                                        For myc = 0 To myDimensionslist.Count - 1
                                            ' The test looks at the index where the name was
                                            ' found. Index 0 means the clicked dimension is on the
                                            ' left and can only move right. Any other index, which
                                            ' is 1 when there are two entries, means it can only
                                            ' move left.
                                            If myDimensionslist.Item(myc).Equals(myDimensionUName) Then
                                                If myc = 0 Then
                                                    RightDimensionMenu.Enabled = True
                                                    RemoveDimensionMenu.Enabled = True
                                                    RightDimensionMenu.Visible = True
                                                    RemoveDimensionMenu.Visible = True
                                                Else
                                                    LeftDimensionMenu.Enabled = True
                                                    RemoveDimensionMenu.Enabled = True
                                                    LeftDimensionMenu.Visible = True
                                                    RemoveDimensionMenu.Visible = True
                                                End If
                                            End If
                                        Next

                                        ' The filter tag is the layout that would remain. Example:
                                        ' list ["[A]","[B]"], click "[A]": tag ["[B]"]. The tag is
                                        ' left unset when nothing would remain.
                                        If RemoveDimensionMenu.Enabled Then
                                            Dim myMenuTagCP As New GarroTix.Strings.CPStrings
                                            For myc = 0 To myDimensionslist.Count - 1
                                                If Not myDimensionslist.Item(myc).Equals(myDimensionUName) Then
                                                    myMenuTagCP.Add(myDimensionslist.Item(myc))
                                                End If
                                            Next

                                            If myMenuTagCP.Count > 0 Then
                                                RemoveDimensionMenu.Tag = myMenuTagCP
                                            End If
                                        Else
                                            ' A member property column is not in the list, so only
                                            ' its filter item is enabled, tagged with its prefixed
                                            ' name alone.
                                            If Not myDimensionUName = "" AndAlso myDimensionUName.StartsWith("(MP)||") Then
                                                Dim tmpMP_CP As New GarroTix.Strings.CPStrings
                                                tmpMP_CP.Add(myDimensionUName)
                                                If tmpMP_CP.Count > 0 Then
                                                    RemoveDimensionMenu.Tag = tmpMP_CP
                                                    RemoveDimensionMenu.Enabled = True
                                                End If
                                            End If
                                        End If

                                        ' With two dimensions only one move item is enabled, so
                                        ' myDimensionslist is changed once for its tag. Example:
                                        ' click "[A]" in ["[A]","[B]"] gives a Move Right tag of
                                        ' ["[B]","[A]"].
                                        If RightDimensionMenu.Enabled Then
                                            ' Move Right takes the clicked name out and appends
                                            ' it, so the name ends up last. The guard removes an
                                            ' entry only when the lookup by name finds one.
                                            If Not myDimensionslist.Item(myDimensionUName) Is Nothing Then
                                                myDimensionslist.Remove(myDimensionslist.Item(myDimensionUName))
                                            End If
                                            myDimensionslist.Add(myDimensionUName)
                                            RightDimensionMenu.Tag = myDimensionslist
                                        End If

                                        If LeftDimensionMenu.Enabled Then
                                            If Not myDimensionslist.Item(myDimensionUName) Is Nothing Then
                                                myDimensionslist.Remove(myDimensionslist.Item(myDimensionUName))
                                            End If
                                            ' Insert at index 0 puts the clicked name first.
                                            ' Example: clicking "[B]" in ["[A]","[B]"] gives a
                                            ' Move Left tag of ["[B]","[A]"].
                                            myDimensionslist.Insert(0, myDimensionUName)
                                            LeftDimensionMenu.Tag = myDimensionslist
                                        End If

                                    ' With three or more dimensions both moves may be offered, so
                                    ' each tag is built on its own copy of the list to keep the
                                    ' other tag intact.
                                    Case Is > 2
                                        If PopupMenu.Items.Count > 0 Then
                                            PopupMenu.Items.Clear()
                                        End If

                                        Dim LeftDimensionMenu As ToolStripMenuItem
                                        Dim RightDimensionMenu As ToolStripMenuItem
                                        Dim RemoveDimensionMenu As ToolStripMenuItem

                                        LeftDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_LEFT & " (" & myDimensionCaption & ")", ImageList16.Images(60), New System.EventHandler(AddressOf OnMenuRowDimensionPositionSP))
                                        RightDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_RIGHT & " (" & myDimensionCaption & ")", ImageList16.Images(61), New System.EventHandler(AddressOf OnMenuRowDimensionPositionSP))
                                        RemoveDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & myDimensionCaption & ")", ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuRowDimensionRemoveSP))
                                        RemoveDimensionMenu.Name = "REMOVE_DIMENSION" 'DO NOT TRANSLATE!
                                        ' As in the two-dimension case, the three items start
                                        ' disabled. The scan and the position tests below turn
                                        ' them on.
                                        LeftDimensionMenu.Enabled = False
                                        RightDimensionMenu.Enabled = False
                                        RemoveDimensionMenu.Enabled = False

                                        PopupMenu.Items.Add(LeftDimensionMenu)
                                        PopupMenu.Items.Add(RightDimensionMenu)
                                        PopupMenu.Items.Add(New ToolStripSeparator())
                                        PopupMenu.Items.Add(RemoveDimensionMenu)

                                        Dim myDimensionPosition As Integer

                                        ' Position of the first matching name. It stays 0 when the
                                        ' clicked name is not in the list.
                                        For myc = 0 To myDimensionslist.Count - 1
                                            If myDimensionslist.Item(myc).Equals(myDimensionUName) Then
                                                RemoveDimensionMenu.Enabled = True
                                                myDimensionPosition = myc
                                                Exit For
                                            End If
                                        Next

                                        ' With three or more dimensions, the filter tag lists the
                                        ' other names in their current order. Example:
                                        ' ["[A]","[B]","[C]"] with "[B]" clicked gives the tag
                                        ' ["[A]","[C]"].
                                        If RemoveDimensionMenu.Enabled Then
                                            Dim myMenuTagCP As New GarroTix.Strings.CPStrings
                                            For myc = 0 To myDimensionslist.Count - 1
                                                If Not myDimensionslist.Item(myc).Equals(myDimensionUName) Then
                                                    myMenuTagCP.Add(myDimensionslist.Item(myc))
                                                End If
                                            Next

                                            If myMenuTagCP.Count > 0 Then
                                                RemoveDimensionMenu.Tag = myMenuTagCP
                                            End If
                                        End If

                                        ' Example: list ["[A]","[B]","[C]"], click "[B]" at
                                        ' position 1. Both moves are enabled; the Move Right tag
                                        ' is ["[A]","[C]","[B]"] and the Move Left tag is
                                        ' ["[B]","[A]","[C]"].
                                        LeftDimensionMenu.Enabled = myDimensionPosition > 0
                                        ' Move Right needs a dimension after the clicked one.
                                        ' Example: with three names and the clicked one at
                                        ' position 2, the test 2 < 2 fails, so only Move Left is
                                        ' enabled.
                                        RightDimensionMenu.Enabled = myDimensionPosition < myDimensionslist.Count - 1

                                        If RightDimensionMenu.Enabled Then
                                            ' The right move gets a fresh copy of the list, so the
                                            ' left move below still starts from the original
                                            ' order.
                                            Dim myTmpDimensionslist As New CPStrings
                                            For myc = 0 To myDimensionslist.Count - 1
                                                myTmpDimensionslist.Add(myDimensionslist.Item(myc))
                                            Next

                                            If Not myTmpDimensionslist.Item(myDimensionUName) Is Nothing Then
                                                myTmpDimensionslist.Remove(myTmpDimensionslist.Item(myDimensionUName))
                                            End If
                                            ' Removing the name shifts later entries one place
                                            ' left, then the name is inserted one place past its
                                            ' old index. Example: ["[A]","[B]","[C]"] with "[A]"
                                            ' clicked at position 0 becomes ["[B]","[C]"] after
                                            ' removal and ["[B]","[A]","[C]"] after the insert at
                                            ' 1.
                                            myTmpDimensionslist.Insert(myDimensionPosition + 1, myDimensionUName)
                                            RightDimensionMenu.Tag = myTmpDimensionslist
                                        Else
                                            If Not myDimensionUName = "" AndAlso myDimensionUName.StartsWith("(MP)||") Then
                                                Dim tmpMP_CP As New GarroTix.Strings.CPStrings
                                                tmpMP_CP.Add(myDimensionUName)
                                                If tmpMP_CP.Count > 0 Then
                                                    RemoveDimensionMenu.Tag = tmpMP_CP
                                                    RemoveDimensionMenu.Enabled = True
                                                End If
                                            End If
                                        End If

                                        If LeftDimensionMenu.Enabled Then
                                            Dim myTmpDimensionslist As New CPStrings
                                            For myc = 0 To myDimensionslist.Count - 1
                                                myTmpDimensionslist.Add(myDimensionslist.Item(myc))
                                            Next

                                            If Not myTmpDimensionslist.Item(myDimensionUName) Is Nothing Then
                                                myTmpDimensionslist.Remove(myTmpDimensionslist.Item(myDimensionUName))
                                            End If
                                            ' For a left move the name is inserted one place
                                            ' before its old index. Example: ["[A]","[B]","[C]"]
                                            ' with "[C]" clicked at position 2 becomes
                                            ' ["[A]","[B]"] after removal and ["[A]","[C]","[B]"]
                                            ' after the insert at 1.
                                            myTmpDimensionslist.Insert(myDimensionPosition - 1, myDimensionUName)
                                            LeftDimensionMenu.Tag = myTmpDimensionslist
                                        End If
                                End Select

                                ' Outside Excel mode the corner menu also gets user groups, row
                                ' numbers, the Excel mode toggle, a column order reset and sort,
                                ' and leaves through ResetCursor. In Excel mode only the layout
                                ' items built above are shown, by the Show after this block.
                                If Not QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then
                                    ' Add user groups is offered while none exist. Once groups are
                                    ' defined, only the hierarchy they were defined on gets the
                                    ' item, under the define caption. Both items carry the clicked
                                    ' cell's user data as their tag.
                                    If Not QueryTableResult.DoIHaveUserGroups Then

                                        ' The separator sets the add user groups item apart from
                                        ' the layout items that the count Select placed above it.
                                        PopupMenu.Items.Add(New ToolStripSeparator())

                                        Dim tmpGroupMenuItem As ToolStripMenuItem
                                        ' The add item and the define item both call
                                        ' OnMenu_UserGroupsSet and share the ADD_GROUPS name. They
                                        ' differ only in their captions.
                                        tmpGroupMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_ADD_USER_GROUPS, Nothing, New System.EventHandler(AddressOf OnMenu_UserGroupsSet))
                                        tmpGroupMenuItem.Name = "ADD_GROUPS" 'DO NOT TRANSLATE!
                                        tmpGroupMenuItem.Tag = .GetUserData(MyRow, MyColumn)
                                        PopupMenu.Items.Add(tmpGroupMenuItem)
                                    Else

                                        If QueryTableResult.UserGroupsHierarchy = myDimensionUName Then
                                            PopupMenu.Items.Add(New ToolStripSeparator())

                                            Dim tmpGroupMenuItem As ToolStripMenuItem
                                            tmpGroupMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_DEFINE_USER_GROUPS, Nothing, New System.EventHandler(AddressOf OnMenu_UserGroupsSet))
                                            tmpGroupMenuItem.Name = "ADD_GROUPS" 'DO NOT TRANSLATE!
                                            tmpGroupMenuItem.Tag = .GetUserData(MyRow, MyColumn)
                                            PopupMenu.Items.Add(tmpGroupMenuItem)
                                        End If
                                    End If

                                    ' tmpExcelMode is reused for the add row numbers item and for
                                    ' the Excel mode toggle. Each assignment creates a new item,
                                    ' so the two menu entries share no state.
                                    Dim tmpExcelMode As ToolStripMenuItem

                                    ' Row numbers are offered as add or remove according to
                                    ' DoIHaveRowNumbers. Only the add item is preceded by its own
                                    ' separator here.
                                    If Not QueryTableResult.DoIHaveRowNumbers Then

                                        PopupMenu.Items.Add(New ToolStripSeparator())

                                        tmpExcelMode = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_ADD_ROW_NUMBERS, Nothing, New System.EventHandler(AddressOf OnMenu_RowNumbersSet))
                                        tmpExcelMode.Name = "ADD_RWNH" 'DO NOT TRANSLATE!
                                        tmpExcelMode.Tag = "ADD_RWNH" 'DO NOT TRANSLATE!
                                        PopupMenu.Items.Add(tmpExcelMode)
                                    Else
                                        Dim tmpRowNumbersRemoveMenuItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_REMOVE_ROW_NUMBERS, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenu_RowNumbersRemove))
                                        tmpRowNumbersRemoveMenuItem.Name = "REMOVE_RWNH" 'DO NOT TRANSLATE!
                                        tmpRowNumbersRemoveMenuItem.Tag = "REMOVE_RWNH" 'DO NOT TRANSLATE!
                                        PopupMenu.Items.Add(tmpRowNumbersRemoveMenuItem)
                                    End If

                                    'ver 6.1.3
                                    If Not QueryTableResult.DoIHaveColNumbers Then
                                        ' The Excel mode toggle follows DoIHaveColNumbers. Without
                                        ' column numbers, the on item calls OnMenu_ColNumbersSet;
                                        ' with them, the off item calls OnMenu_ColNumbersRemove.
                                        ' Both keep the name and tag ADD_CWNH, so they can only be
                                        ' told apart by caption and handler.
                                        PopupMenu.Items.Add(New ToolStripSeparator())
                                        tmpExcelMode = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_EXCEL_MODE_ON, Nothing, New System.EventHandler(AddressOf OnMenu_ColNumbersSet))
                                        tmpExcelMode.Name = "ADD_CWNH"
                                        tmpExcelMode.Tag = "ADD_CWNH"
                                        PopupMenu.Items.Add(tmpExcelMode)
                                    Else
                                        PopupMenu.Items.Add(New ToolStripSeparator())
                                        tmpExcelMode = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_EXCEL_MODE_OFF, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenu_ColNumbersRemove))
                                        tmpExcelMode.Name = "ADD_CWNH"
                                        tmpExcelMode.Tag = "ADD_CWNH"
                                        PopupMenu.Items.Add(tmpExcelMode)
                                    End If

                                    ' Reset columns order appears only after the column order has
                                    ' been changed.
                                    If QueryTableResult.DoIhaveNewColumnsOrder Then
                                        PopupMenu.Items.Add(New ToolStripSeparator())

                                        Dim tmpResetMenuItem As ToolStripMenuItem
                                        tmpResetMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_RESET_COLUMNS_ORDER, Nothing, New System.EventHandler(AddressOf OnResetColumnOrder))
                                        tmpResetMenuItem.Name = "RESET_COLUMNS" 'DO NOT TRANSLATE!
                                        ' The reset item carries the clicked cell's user data, the
                                        ' same object the user group items receive as their tag.
                                        tmpResetMenuItem.Tag = .GetUserData(MyRow, MyColumn)
                                        PopupMenu.Items.Add(tmpResetMenuItem)
                                    End If

                                    PopupMenu.Items.Add(New ToolStripSeparator())

                                    ' The corner sort group is tagged with theMember, which is
                                    ' Nothing on this path because the corner cell holds no
                                    ' Member.
                                    tmpMenuItemGroup = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))

                                    tmpSortAscendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), New System.EventHandler(AddressOf OnSortAscending))
                                    tmpSortDescendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), New System.EventHandler(AddressOf OnSortDescending))

                                    tmpSortAscendingMenu.Tag = theMember
                                    tmpSortDescendingMenu.Tag = theMember

                                    tmpMenuItemGroup.DropDownItems.Add(tmpSortAscendingMenu)
                                    tmpMenuItemGroup.DropDownItems.Add(tmpSortDescendingMenu)

                                    PopupMenu.Items.Add(tmpMenuItemGroup)

                                    'ver 6.3.5
                                    If Not QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then
                                        ' FormatMenues receives the member and a section keyword.
                                        ' The corner path passes DIMENSIONS, the measure header
                                        ' and value cell paths pass MEASURES, and the other header
                                        ' member path passes NOMEASURE.
                                        Call FormatMenues(theMember, "DIMENSIONS")
                                    End If

                                    PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                                    GoTo ResetCursor
                                End If

                                PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                                GoTo ResetCursor

                            Catch ex As Exception

                            End Try
' Target of the early jumps above, and where any swallowed failure in this block ends. Nothing is
' shown from here; the header-member test that follows builds nothing when theMember is Nothing.
stopYourself:

                        Else

                            ' Column header cells without a member. Outside Excel mode they get
                            ' sort and the column layout items; in Excel mode nothing is built
                            ' here and the click ends without a menu.
                            Try
                                If Not QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then

                                    If PopupMenu.Items.Count > 0 Then
                                        PopupMenu.Items.Clear()
                                    End If

                                    'ver 5.1.1.5
                                    tmpMenuItemGroup = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))

                                    tmpSortAscendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), New System.EventHandler(AddressOf OnSortAscending))
                                    tmpSortDescendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), New System.EventHandler(AddressOf OnSortDescending))

                                    tmpSortAscendingMenu.Tag = theMember
                                    tmpSortDescendingMenu.Tag = theMember

                                    tmpMenuItemGroup.DropDownItems.Add(tmpSortAscendingMenu)
                                    tmpMenuItemGroup.DropDownItems.Add(tmpSortDescendingMenu)

                                    PopupMenu.Items.Add(tmpMenuItemGroup)

                                    Dim tmpCPSel_Metric_Unames As New GarroTix.Strings.CPStrings
                                    Dim myMetric_UName As String = ""
                                    Dim myMetric_Caption As String = ""

                                    ' When the clicked header cell is empty, GetType throws. The
                                    ' Catch below swallows it, the sort group already added is
                                    ' never shown, and the click goes on to the header member
                                    ' test, which clears PopupMenu.
                                    Select Case True
                                        Case .GetUserData(MyRow, MyColumn).GetType Is GetType(Server.Dimension)
                                            myMetric_UName = CType(.GetUserData(MyRow, MyColumn), Server.Dimension).UniqueName
                                            myMetric_Caption = CType(.GetUserData(MyRow, MyColumn), Server.Dimension).Name
                                        Case .GetUserData(MyRow, MyColumn).GetType Is GetType(Server.Heirarchy)
                                            myMetric_UName = CType(.GetUserData(MyRow, MyColumn), Server.Heirarchy).UniqueName
                                            myMetric_Caption = CType(.GetUserData(MyRow, MyColumn), Server.Heirarchy).Dimension.Name & "." & CType(.GetUserData(MyRow, MyColumn), Server.Heirarchy).Name
                                        Case .GetUserData(MyRow, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty)
                                            myMetric_UName = "(MP)||" & CType(.GetUserData(MyRow, MyColumn), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                                            myMetric_Caption = CType(.GetUserData(MyRow, MyColumn), Microsoft.AnalysisServices.AdomdClient.MemberProperty).Name
                                            bIsItMemberProperty = True
                                    End Select

                                    Dim LeftDimensionMenu As ToolStripMenuItem
                                    Dim RightDimensionMenu As ToolStripMenuItem
                                    Dim RemoveDimensionMenu As ToolStripMenuItem

                                    LeftDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_LEFT & " (" & myMetric_Caption & ")", ImageList16.Images(60), New System.EventHandler(AddressOf OnMenuRowDimensionPositionSP))
                                    RightDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_RIGHT & " (" & myMetric_Caption & ")", ImageList16.Images(61), New System.EventHandler(AddressOf OnMenuRowDimensionPositionSP))
                                    ' The filter item of a column header uses the column handler,
                                    ' while its move items use the row handler.
                                    RemoveDimensionMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & myMetric_Caption & ")", ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuColumnDimensionRemoveSP))
                                    RemoveDimensionMenu.Name = "REMOVE_DIMENSION" 'DO NOT TRANSLATE!

                                    LeftDimensionMenu.Enabled = False
                                    RightDimensionMenu.Enabled = False
                                    RemoveDimensionMenu.Enabled = False

                                    PopupMenu.Items.Add(LeftDimensionMenu)
                                    PopupMenu.Items.Add(RightDimensionMenu)
                                    PopupMenu.Items.Add(New ToolStripSeparator())

                                    PopupMenu.Items.Add(RemoveDimensionMenu)

                                    Dim myMetricIndex As Integer

                                    For myMetricIndex = 0 To tmpCPSel_Metric_Unames.Count - 1
                                        If tmpCPSel_Metric_Unames.Item(myMetricIndex).Equals(myMetric_UName) Then
                                            If myMetricIndex = 0 Then
                                                RightDimensionMenu.Enabled = True
                                                RemoveDimensionMenu.Enabled = True
                                                RightDimensionMenu.Visible = True
                                                RemoveDimensionMenu.Visible = True
                                            Else
                                                LeftDimensionMenu.Enabled = True
                                                RemoveDimensionMenu.Enabled = True
                                                LeftDimensionMenu.Visible = True
                                                RemoveDimensionMenu.Visible = True
                                            End If
                                        End If
                                    Next

                                    If RemoveDimensionMenu.Enabled Then
                                        Dim myMenuTagCP As New GarroTix.Strings.CPStrings
                                        For myMetricIndex = 0 To tmpCPSel_Metric_Unames.Count - 1
                                            If Not tmpCPSel_Metric_Unames.Item(myMetricIndex).Equals(myMetric_UName) Then
                                                myMenuTagCP.Add(tmpCPSel_Metric_Unames.Item(myMetricIndex))
                                            End If
                                        Next

                                        If myMenuTagCP.Count > 0 Then
                                            RemoveDimensionMenu.Tag = myMenuTagCP
                                        End If
                                    Else
                                        If Not myMetric_UName = "" AndAlso myMetric_UName.StartsWith("(MP)||") Then
                                            Dim tmpMP_CP As New GarroTix.Strings.CPStrings
                                            tmpMP_CP.Add(myMetric_UName)
                                            If tmpMP_CP.Count > 0 Then
                                                RemoveDimensionMenu.Tag = tmpMP_CP
                                                RemoveDimensionMenu.Enabled = True
                                            End If
                                        End If
                                    End If

                                    If RemoveDimensionMenu.Enabled Then
                                        PopupMenu.Items.Add(RemoveDimensionMenu)
                                    End If
                                    PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                                    GoTo ResetCursor
                                End If

                            Catch ex As Exception

                            End Try

                        End If
                    End If
                End If

                ' Header cells with a member. theMember is Nothing only for row headers that had
                ' none; those skip to the restrictions without a menu.
                If myDrillOnRows = True Or myDrillOnColumns = True Then
                    ' PopupMenu is cleared even when theMember is Nothing. A row header click
                    ' without a member therefore leaves an empty strip, and no Show is called for
                    ' it.
                    If PopupMenu.Items.Count > 0 Then
                        PopupMenu.Items.Clear()
                    End If
                    If Not theMember Is Nothing Then
                        ' The axis decides whether column or row items (move to the other axis,
                        ' push to filter, NON EMPTY) are added below.
                        tmpTableAxisIndex = GetTableAxisIndex(theMember)

                        ' A member whose level cannot be resolved in the cube gets no menu.
                        tmpLevel = LevelFromUniqueName(theMember.LevelName)

                        ' Leaving here skips the restriction calls at the end of the header branch
                        ' as well as the menu.
                        If tmpLevel Is Nothing Then
                            GoTo ResetCursor
                        End If

                        If PopupMenu.Items.Count > 0 Then
                            PopupMenu.Items.Clear()
                        End If

                        ' These submenus are shared between clicks and get items appended below,
                        ' so they are emptied first to avoid carrying items over from a previous
                        ' menu.
                        menuFilter.DropDownItems.Clear()
                        menuIsolate.DropDownItems.Clear()
                        menuCopySpecial.DropDownItems.Clear()

                        ' menuTableChangeAxis is added first on both header member paths, so it is
                        ' the top item of those menus.
                        PopupMenu.Items.Add(menuTableChangeAxis)
                        ' Changing the axis is enabled only when the result has exactly two axes.
                        menuTableChangeAxis.Enabled = Me.CellSet(False, Nothing, -1).Axes.Count = 2

                        ' Measure members are recognised by their level name, compared without
                        ' case. They get filter, isolate, copy and paste, calculated measures and
                        ' measure organizing. The Else branch handles members of other dimensions,
                        ' with drill down and drill up.
                        If theMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then

                            ' The filter submenu pairs a direct item for the clicked member,
                            ' handled by OnFilterFastMember_RemoveEMasure, with a More Options
                            ' item handled by OnMenuRemoveMembers. A separator sits between them,
                            ' and both carry the member.
                            tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30), New System.EventHandler(AddressOf OnFilterFastMember_RemoveEMasure))
                            tmpMenuItem.Tag = theMember
                            menuFilter.DropDownItems.Add(tmpMenuItem)

                            menuFilter.DropDownItems.Add(New ToolStripSeparator())

                            tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnMenuRemoveMembers))
                            tmpMenuItem.Tag = theMember
                            menuFilter.DropDownItems.Add(tmpMenuItem)

                            ' Isolate mirrors filter: a direct item handled by
                            ' OnIsolateFastMember, a separator, then More Options handled by
                            ' OnMenuIsolateMembers. Both items are tagged with the clicked member.
                            tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30), New System.EventHandler(AddressOf OnIsolateFastMember))
                            ''ver 6.0.9.4
                            tmpMenuItem.Tag = theMember

                            menuIsolate.DropDownItems.Add(tmpMenuItem)

                            menuIsolate.DropDownItems.Add(New ToolStripSeparator())

                            tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnMenuIsolateMembers))
                            tmpMenuItem.Tag = theMember
                            menuIsolate.DropDownItems.Add(tmpMenuItem)

                            'ver 6.0.7
                            If AllowCopySpecial Then
                                ' For a measure header, copy special depends on AllowCopySpecial
                                ' alone. This method set that flag to True at the start of the
                                ' click, before the clipboard check call.
                                tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30), New System.EventHandler(AddressOf OnCopySpecial))
                                tmpMenuItem.Tag = theMember
                                menuCopySpecial.DropDownItems.Add(tmpMenuItem)

                                'ver 6.0.7
                                MenuPasteMember.DropDownItems.Clear()
                                ' With the paste submenu's items cleared just above, its Tag is
                                ' also reset before OnPropertyChanged reports MenuPasteMember.
                                ' Whatever is notified therefore sees the submenu without entries
                                ' from an earlier click.
                                MenuPasteMember.Tag = Nothing
                                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.menuPasteMember, MenuPasteMember)

                                ' ExternalClipboardEmpty is read here, after the external
                                ' clipboard check made at the start of the click. When it is set,
                                ' no paste item is added, and the next line leaves the paste
                                ' submenu disabled.
                                If Not ExternalClipboardEmpty Then
                                    tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnPasteFromClipboard))
                                    tmpMenuItem.Tag = theMember
                                    MenuPasteMember.DropDownItems.Add(tmpMenuItem)
                                End If

                                MenuPasteMember.Enabled = MenuPasteMember.DropDownItems.Count > 0
                            End If

                            ' Both organize items receive the member here. Their captions are set
                            ' further down, so the same two objects serve both measure and
                            ' non-measure menus.
                            menuAddRemoveMembers.Tag = theMember
                            menuOrganizeMembers.Tag = theMember

                            PopupMenu.Items.Add(menuFilter)
                            PopupMenu.Items.Add(menuIsolate)

                            'ver 6.0.7
                            If AllowCopySpecial Then
                                PopupMenu.Items.Add(New ToolStripSeparator())

                                ' These shared items are added to the popup again on each click.
                                ' WinForms keeps an item in only one collection at a time, so
                                ' adding it moves the item rather than copying it.
                                PopupMenu.Items.Add(menuCopyAndPaste)

                                menuCopyAndPaste.DropDownItems.Add(menuCopySpecial)

                                menuCopyAndPaste.DropDownItems.Add(MenuPasteMember)
                            End If

                            PopupMenu.Items.Add(New ToolStripSeparator())

                            ' menuCreateMeasure appears only in the measure header menu. It is
                            ' tagged with the member, and its submenus come from
                            ' PrepareCalculatedMeasureMenus below.
                            PopupMenu.Items.Add(menuCreateMeasure)

                            ' The calculated measure menus get the hierarchies of the member's
                            ' axis only when that axis shows more than one header level, e.g.
                            ' Rows.Fixed 2 for columns. Otherwise they get an empty collection.
                            Dim tmpQueryHeirarchies As New CPQueryHierarchies

                            Select Case tmpTableAxisIndex

                                Case TableAxisIndexEnum.ColumnAxis
                                    ' On the column axis, the grid's fixed row count stands for
                                    ' the number of header levels; on the row axis,
                                    ' FixedColumnCount does. Example: Rows.Fixed 1 on the column
                                    ' axis leaves tmpQueryHeirarchies as the new, empty
                                    ' collection.
                                    If .Rows.Fixed > 1 Then
                                        tmpQueryHeirarchies = QueryTableResult.CPColumnQueryHierarchies
                                    End If

                                Case TableAxisIndexEnum.RowAxis
                                    If FixedColumnCount > 1 Then
                                        tmpQueryHeirarchies = QueryTableResult.CPRowQueryHierarchies
                                    End If
                            End Select

                            ' PrepareCalculatedMeasureMenus receives the member together with
                            ' either the axis hierarchies or an empty collection. The tag set next
                            ' gives menuCreateMeasure the same member.
                            PrepareCalculatedMeasureMenus(theMember, tmpQueryHeirarchies)
                            menuCreateMeasure.Tag = theMember

                            PopupMenu.Items.Add(New ToolStripSeparator())
                            'ver 6.4.2
                            menuAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_REMOVE_MEASURES
                            ' The two organize items serve both measures and other members, so
                            ' their captions are rewritten on each click: to the measure texts
                            ' here, and to the object and member texts on the non-measure path.
                            menuOrganizeMembers.Text = My.Resources.CubePlayerLocalization.MENU_ORGANIZE_MEASURES
                            PopupMenu.Items.Add(menuOrganize)
                            menuOrganize.DropDownItems.Add(menuOrganizeMembers)
                            menuOrganize.DropDownItems.Add(menuAddRemoveMembers)

                            'ver 6.0.7
                            PopupMenu.Items.Add(New ToolStripSeparator())

                            ' menuAddDimension is the item rebuilt at the start of the click after
                            ' an execution. It gets the member as its tag below, and its sub items
                            ' come from PrepareLevelMenus when TestFasterMenu is False.
                            PopupMenu.Items.Add(menuAddDimension)

                            PopupMenu.Items.Add(menuOrganizeDimensions)

                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimension)
                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimensionOnly)

                            Select Case tmpTableAxisIndex

                                Case TableAxisIndexEnum.ColumnAxis

                                    'ver 6.0.9.35
                                    If QueryTableResult.CPColumnQueryHierarchies.Count > 1 Then

                                        ' For measures on the column axis, this whole group,
                                        ' including NON EMPTY and cell properties, requires more
                                        ' than one column hierarchy. The non-measure path still
                                        ' offers NON EMPTY and cell properties when there is
                                        ' exactly one.
                                        menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                        MenuMoveToAnotherAxis.Tag = theMember

                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_ROWS

                                        ''ver 6.1.8.1
                                        PopupMenu.Items.Add(Menu_Before_Push_To_Filter_separator)
                                        ' The separator in front of push to filter is a shared
                                        ' field. It is added together with the push-to-filter
                                        ' item, which is tagged with the member.
                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)
                                        MenuPushDimensionToFilter.Tag = theMember

                                        PopupMenu.Items.Add(New ToolStripSeparator())

                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                        MenuHandleNONEMPTY.Tag = theMember

                                        ' The NON EMPTY caption names the opposite of the current
                                        ' setting, so the item toggles it.
                                        If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_COL
                                        Else
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_COL
                                        End If
                                        PopupMenu.Items.Add(MenuCellProperties)

                                    End If

                                Case TableAxisIndexEnum.RowAxis

                                    ' On the row axis a single hierarchy is enough for the move,
                                    ' push-to-filter and NON EMPTY items. The column axis of the
                                    ' measure path needs more than one.
                                    If QueryTableResult.CPRowQueryHierarchies.Count > 0 Then

                                        menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                        MenuMoveToAnotherAxis.Tag = theMember

                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_COLUMNS

                                        'ver 6.1.8.1
                                        PopupMenu.Items.Add(Menu_Before_Push_To_Filter_separator)
                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)
                                        MenuPushDimensionToFilter.Tag = theMember

                                        PopupMenu.Items.Add(New ToolStripSeparator())

                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                        MenuHandleNONEMPTY.Tag = theMember

                                        ' The row NON EMPTY caption follows
                                        ' IsNonEmptyDefinedOnRow. It offers removal when NON EMPTY
                                        ' is set on rows and adding it otherwise.
                                        If QueryTableResult.IsNonEmptyDefinedOnRow Then
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_ROW
                                        Else
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_ROW
                                        End If

                                        PopupMenu.Items.Add(MenuCellProperties)
                                    End If
                            End Select

                            ' The replace items were placed under organize dimensions above. Their
                            ' tags, and that of the add dimensions item, are set here so that all
                            ' three refer to the clicked member.
                            menuAddDimension.Tag = theMember
                            MenuReplaceDimension.Tag = theMember
                            MenuReplaceDimensionOnly.Tag = theMember

                            ' menuAddLevel is added and tagged with the member on both header
                            ' member paths, whichever axis the member is on.
                            PopupMenu.Items.Add(menuAddLevel)
                            menuAddLevel.Tag = theMember

                            ' When TestFasterMenu is True the level menus are not rebuilt and keep
                            ' whatever they held before.
                            If TestFasterMenu = False Then
                                Call PrepareLevelMenus(menuAddDimension)
                            End If

                            ' Exception items are added only for measures whose name matches the
                            ' clicked member's unique name, compared without case. Each gets All,
                            ' High, Middle and Low isolate items tagged with the member.
                            If QueryTableResult.IsExceptionDefined Then

                                ' Clearing MenuExceptions before the loop keeps exception items
                                ' from an earlier click out of the submenu. It is added to the
                                ' popup only when the loop finds a match.
                                MenuExceptions.DropDownItems.Clear()

                                For mvarItem As Integer = 0 To QueryTableResult.QueryMeasures.Count - 1
                                    If QueryTableResult.QueryMeasures.Item(mvarItem).IsExceptionDefined Then
                                        ' MeasureName and the member's unique name are both
                                        ' upper-cased before the comparison, so differences in
                                        ' case do not prevent a match.
                                        If QueryTableResult.QueryMeasures.Item(mvarItem).MeasureName.ToUpper.Equals(theMember.UniqueName.ToUpper) Then

                                            tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30))
                                            tmpMenuItem.Tag = theMember

                                            MenuExceptions.DropDownItems.Add(tmpMenuItem)

                                            ' The four children map to OnIsolateAllException,
                                            ' OnIsolateMaxException, OnIsolateNoException and
                                            ' OnIsolateMinException, with a separator after All.
                                            ' The parent entry has no handler of its own.
                                            Dim tmpIsolateMenuItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ALL, ImageList16.Images(170), New System.EventHandler(AddressOf OnIsolateAllException))
                                            tmpIsolateMenuItem.Tag = theMember
                                            tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                            tmpMenuItem.DropDownItems.Add(New ToolStripSeparator())

                                            tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIGH, ImageList16.Images(171), New System.EventHandler(AddressOf OnIsolateMaxException))
                                            tmpIsolateMenuItem.Tag = theMember
                                            tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                            tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MIDDLE, ImageList16.Images(172), New System.EventHandler(AddressOf OnIsolateNoException))
                                            tmpIsolateMenuItem.Tag = theMember
                                            tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                            tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_LOW, ImageList16.Images(173), New System.EventHandler(AddressOf OnIsolateMinException))
                                            tmpIsolateMenuItem.Tag = theMember
                                            tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)
                                        End If

                                    End If
                                Next

                                If MenuExceptions.DropDownItems.Count > 0 Then
                                    PopupMenu.Items.Add(New ToolStripSeparator())
                                    PopupMenu.Items.Add(MenuExceptions)
                                End If

                            End If

                            'ver 6.1.4 - moving the filter menu on the top
                            If myDrillOnColumns Then

                                ' The column layout items need at least two header rows. A single
                                ' header row cannot hold two column dimensions to reorder.
                                If .Rows.Fixed > 1 Then
                                    Try
                                        Dim myColumnDimensionslist As New CPStrings
                                        Dim myColumnDimensionUName As String = ""
                                        Dim myDimensionCaption As String = ""
                                        Dim myColIndex As Integer
                                        Dim tmpColumnMember As Microsoft.AnalysisServices.AdomdClient.Member

                                        ' The clicked dimension's key is its level's hierarchy
                                        ' unique name. The scan below compares this key with the
                                        ' parent hierarchy name found in each header row.
                                        myColumnDimensionUName = tmpLevel.Heirarchy.UniqueName
                                        ' The caption is "Dimension.Hierarchy" when the hierarchy
                                        ' differs from the dimension, otherwise just the dimension
                                        ' name.
                                        If Not tmpLevel.Heirarchy.UniqueName = tmpLevel.Dimension.UniqueName Then
                                            myDimensionCaption = tmpLevel.Dimension.Name & "." & tmpLevel.Heirarchy.Name
                                        Else
                                            myDimensionCaption = tmpLevel.Dimension.Name
                                        End If

                                        ' Each header row of the clicked column that holds a
                                        ' Member adds its parent hierarchy's unique name, from the
                                        ' top row down. The resulting list matches the current
                                        ' column layout.
                                        For myColIndex = 0 To .Rows.Fixed - 1
                                            If Not .GetUserData(myColIndex, MyColumn) Is Nothing AndAlso
                                                (.GetUserData(myColIndex, MyColumn)).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

                                                tmpColumnMember = .GetUserData(myColIndex, MyColumn)

                                                myColumnDimensionslist.Add(mvarCurrentCube.GetParentHeirarchyUniqueName(tmpColumnMember))
                                            End If
                                        Next

                                        ' Same rules as the row layout above, with up and down
                                        ' instead of left and right. Example:
                                        ' ["[Time]","[Product]"], click on the "[Product]" row:
                                        ' the Move Up tag is ["[Product]","[Time]"] and the filter
                                        ' tag is ["[Time]"].
                                        Select Case myColumnDimensionslist.Count
                                            Case 2
                                                Dim tmpMinusMenu As ToolStripMenuItem
                                                Dim tmpPlusMenu As ToolStripMenuItem
                                                Dim tmpRemoveMenu As ToolStripMenuItem

                                                ' The minus item moves the dimension up and the plus
                                                ' item moves it down. Both call
                                                ' OnMenuColumnDimensionPositionSP, while the filter
                                                ' item calls OnMenuColumnDimensionRemoveSP, and all
                                                ' three start disabled.
                                                tmpMinusMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_UP & " (" & myDimensionCaption & ")", ImageList16.Images(34), New System.EventHandler(AddressOf OnMenuColumnDimensionPositionSP))
                                                tmpPlusMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN & " (" & myDimensionCaption & ")", ImageList16.Images(35), New System.EventHandler(AddressOf OnMenuColumnDimensionPositionSP))
                                                tmpRemoveMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & myDimensionCaption & ")", ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuColumnDimensionRemoveSP))
                                                tmpRemoveMenu.Name = "REMOVE_DIMENSION" 'DO NOT TRANSLATE!

                                                tmpMinusMenu.Enabled = False
                                                tmpPlusMenu.Enabled = False
                                                tmpRemoveMenu.Enabled = False

                                                ' The column layout items are appended after the
                                                ' measure items already in the popup, each group set
                                                ' apart by a separator.
                                                PopupMenu.Items.Add(New ToolStripSeparator())
                                                PopupMenu.Items.Add(tmpMinusMenu)
                                                PopupMenu.Items.Add(tmpPlusMenu)
                                                PopupMenu.Items.Add(New ToolStripSeparator())
                                                PopupMenu.Items.Add(tmpRemoveMenu)

                                                ' Index 0 means the clicked hierarchy is in the top
                                                ' header row and can only move down. Index 1 means
                                                ' it can only move up.
                                                For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                    If myColumnDimensionslist.Item(myColIndex).Equals(myColumnDimensionUName) Then
                                                        If myColIndex = 0 Then
                                                            tmpPlusMenu.Enabled = True
                                                            tmpRemoveMenu.Enabled = True
                                                        Else
                                                            tmpMinusMenu.Enabled = True
                                                            tmpRemoveMenu.Enabled = True
                                                        End If
                                                    End If
                                                Next

                                                If tmpRemoveMenu.Enabled Then
                                                    Dim myMenuTagCP As New GarroTix.Strings.CPStrings
                                                    For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                        If Not myColumnDimensionslist.Item(myColIndex).Equals(myColumnDimensionUName) Then
                                                            myMenuTagCP.Add(myColumnDimensionslist.Item(myColIndex))
                                                        End If
                                                    Next

                                                    If myMenuTagCP.Count > 0 Then
                                                        tmpRemoveMenu.Tag = myMenuTagCP
                                                    End If
                                                End If

                                                ' Move Down appends the clicked name to
                                                ' myColumnDimensionslist itself. With two entries
                                                ' only one of the two moves can be enabled, so
                                                ' changing the list in place does not disturb the
                                                ' other tag.
                                                If tmpPlusMenu.Enabled Then
                                                    If Not myColumnDimensionslist.Item(myColumnDimensionUName) Is Nothing Then
                                                        myColumnDimensionslist.Remove(myColumnDimensionslist.Item(myColumnDimensionUName))
                                                    End If
                                                    myColumnDimensionslist.Add(myColumnDimensionUName)
                                                    tmpPlusMenu.Tag = myColumnDimensionslist
                                                End If

                                                If tmpMinusMenu.Enabled Then
                                                    If Not myColumnDimensionslist.Item(myColumnDimensionUName) Is Nothing Then
                                                        myColumnDimensionslist.Remove(myColumnDimensionslist.Item(myColumnDimensionUName))
                                                    End If
                                                    myColumnDimensionslist.Insert(0, myColumnDimensionUName)
                                                    tmpMinusMenu.Tag = myColumnDimensionslist
                                                End If

                                            ' With three or more column dimensions, the clicked
                                            ' position decides both moves, and each tag is built
                                            ' on its own copy of the list.
                                            Case Is > 2
                                                Dim tmpMinusMenu As ToolStripMenuItem
                                                Dim tmpPlusMenu As ToolStripMenuItem
                                                Dim tmpRemoveMenu As ToolStripMenuItem

                                                tmpMinusMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_UP & " (" & myDimensionCaption & ")", ImageList16.Images(34), New System.EventHandler(AddressOf OnMenuColumnDimensionPositionSP))
                                                tmpPlusMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN & " (" & myDimensionCaption & ")", ImageList16.Images(35), New System.EventHandler(AddressOf OnMenuColumnDimensionPositionSP))
                                                tmpRemoveMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & myDimensionCaption & ")", ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuColumnDimensionRemoveSP))
                                                tmpRemoveMenu.Name = "REMOVE_DIMENSION" 'DO NOT TRANSLATE!

                                                tmpMinusMenu.Enabled = False
                                                tmpPlusMenu.Enabled = False
                                                tmpRemoveMenu.Enabled = False

                                                PopupMenu.Items.Add(New ToolStripSeparator())
                                                PopupMenu.Items.Add(tmpMinusMenu)
                                                PopupMenu.Items.Add(tmpPlusMenu)
                                                PopupMenu.Items.Add(New ToolStripSeparator())
                                                PopupMenu.Items.Add(tmpRemoveMenu)

                                                Dim myDimensionPosition As Integer

                                                For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                    If myColumnDimensionslist.Item(myColIndex).Equals(myColumnDimensionUName) Then
                                                        tmpRemoveMenu.Enabled = True
                                                        myDimensionPosition = myColIndex
                                                        Exit For
                                                    End If
                                                Next

                                                If tmpRemoveMenu.Enabled Then
                                                    Dim myMenuTagCP As New GarroTix.Strings.CPStrings
                                                    For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                        If Not myColumnDimensionslist.Item(myColIndex).Equals(myColumnDimensionUName) Then
                                                            myMenuTagCP.Add(myColumnDimensionslist.Item(myColIndex))
                                                        End If
                                                    Next

                                                    If myMenuTagCP.Count > 0 Then
                                                        tmpRemoveMenu.Tag = myMenuTagCP
                                                    End If
                                                End If

                                                ' Move Up needs a dimension above the clicked one,
                                                ' and Move Down needs one below. Example: with four
                                                ' names and the clicked one at position 0, only Move
                                                ' Down is enabled.
                                                tmpMinusMenu.Enabled = myDimensionPosition > 0

                                                tmpPlusMenu.Enabled = myDimensionPosition < myColumnDimensionslist.Count - 1

                                                If tmpPlusMenu.Enabled Then
                                                    Dim tmpLastColDimensionslist As New CPStrings
                                                    For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                        tmpLastColDimensionslist.Add(myColumnDimensionslist.Item(myColIndex))
                                                    Next

                                                    If Not tmpLastColDimensionslist.Item(myColumnDimensionUName) Is Nothing Then
                                                        tmpLastColDimensionslist.Remove(tmpLastColDimensionslist.Item(myColumnDimensionUName))
                                                    End If
                                                    ' Example: ["[A]","[B]","[C]"] with "[B]" clicked at
                                                    ' position 1 becomes ["[A]","[C]"] after removal and
                                                    ' ["[A]","[C]","[B]"] after the insert at 2.
                                                    tmpLastColDimensionslist.Insert(myDimensionPosition + 1, myColumnDimensionUName)
                                                    tmpPlusMenu.Tag = tmpLastColDimensionslist
                                                End If

                                                If tmpMinusMenu.Enabled Then
                                                    Dim tmpLastColDimensionslist As New CPStrings
                                                    For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                        tmpLastColDimensionslist.Add(myColumnDimensionslist.Item(myColIndex))
                                                    Next

                                                    If Not tmpLastColDimensionslist.Item(myColumnDimensionUName) Is Nothing Then
                                                        tmpLastColDimensionslist.Remove(tmpLastColDimensionslist.Item(myColumnDimensionUName))
                                                    End If
                                                    ' Example with the same list and "[B]" clicked: the
                                                    ' insert at 0 gives ["[B]","[A]","[C]"].
                                                    tmpLastColDimensionslist.Insert(myDimensionPosition - 1, myColumnDimensionUName)
                                                    tmpMinusMenu.Tag = tmpLastColDimensionslist
                                                End If

                                        End Select

                                    Catch ex As Exception

                                    End Try
                                End If

                            End If

                            ' Outside Excel mode, the measure menu ends with a sort group tagged
                            ' with the clicked member.
                            If Not QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then

                                PopupMenu.Items.Add(New ToolStripSeparator())

                                tmpMenuItemGroup = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))

                                tmpSortAscendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), New System.EventHandler(AddressOf OnSortAscending))
                                tmpSortDescendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), New System.EventHandler(AddressOf OnSortDescending))

                                tmpSortAscendingMenu.Tag = theMember
                                tmpSortDescendingMenu.Tag = theMember

                                tmpMenuItemGroup.DropDownItems.Add(tmpSortAscendingMenu)
                                tmpMenuItemGroup.DropDownItems.Add(tmpSortDescendingMenu)

                                PopupMenu.Items.Add(tmpMenuItemGroup)
                            End If

                            If Not QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then
                                Call FormatMenues(theMember, "MEASURES")
                            End If

                            'ver 6.2.4
                            Call SetTableEditionRestrictions()

                            Call SetTableMDXRestrictions()

                            ' Edition and MDX restrictions were applied just above because this
                            ' path leaves through ResetCursor and skips the calls at the end of
                            ' the header branch. The designer operation restrictions are not
                            ' applied on this path.
                            PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                            GoTo ResetCursor

                        Else
                            ' Members of other dimensions. The drill items start disabled on each
                            ' click; drill down needs children, and drill up needs a level below
                            ' the top (LevelDepth above 0).
                            menuInternalDrillDownMember.DropDownItems.Clear()
                            menuInternalDrillDownSet.DropDownItems.Clear()
                            menuInternalDrillDownLevel.DropDownItems.Clear()

                            menuInternalDrillDownMember.Enabled = False
                            menuInternalDrillDownLevel.Enabled = False
                            menuInternalDrillDownSet.Enabled = False

                            menuInternalDrillUpMember.Enabled = False
                            menuInternalDrillUpSet.Enabled = False

                            ' ChildCount is the member's child count from ADOMD.NET. A member
                            ' without children keeps the three drill down items disabled, and
                            ' their submenus stay empty after the clears above.
                            If theMember.ChildCount > 0 Then
                                menuInternalDrillDownMember.Enabled = True
                                menuInternalDrillDownLevel.Enabled = True
                                menuInternalDrillDownSet.Enabled = True

                                menuInternalDrillDownMember.Tag = theMember
                                menuInternalDrillDownLevel.Tag = theMember
                                menuInternalDrillDownSet.Tag = theMember

                                ' The three Prepare calls fill the submenus that were just
                                ' cleared, each working from the clicked member.
                                Call PrepareInternalDescendantLevels(theMember, menuInternalDrillDownMember)
                                Call PrepareInternalDrillDownNextLevels(theMember, menuInternalDrillDownLevel)
                                Call PrepareInternalSetDescendantLevels(theMember, menuInternalDrillDownSet)
                            End If

                            ' LevelDepth 0 is the top level of the hierarchy, so a member on the
                            ' top level keeps both drill up items disabled.
                            If theMember.LevelDepth > 0 Then
                                menuInternalDrillUpMember.Enabled = True
                                menuInternalDrillUpSet.Enabled = True

                                menuInternalDrillUpMember.Tag = theMember
                                menuInternalDrillUpSet.Tag = theMember
                            End If

                            ' Members of other dimensions get the same filter, isolate and copy
                            ' layout as measures, with a different icon index from
                            ' ImageList16Olap.
                            tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnFilterFastMember_RemoveEMasure))
                            tmpMenuItem.Tag = theMember
                            menuFilter.DropDownItems.Add(tmpMenuItem)

                            menuFilter.DropDownItems.Add(New ToolStripSeparator())

                            tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnMenuRemoveMembers))
                            tmpMenuItem.Tag = theMember
                            menuFilter.DropDownItems.Add(tmpMenuItem)

                            tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnIsolateFastMember))
                            ''ver 6.0.9.4
                            tmpMenuItem.Tag = theMember

                            menuIsolate.DropDownItems.Add(tmpMenuItem)

                            menuIsolate.DropDownItems.Add(New ToolStripSeparator())

                            tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnMenuIsolateMembers))
                            tmpMenuItem.Tag = theMember
                            menuIsolate.DropDownItems.Add(tmpMenuItem)

                            'ver 6.0.7
                            If AllowCopySpecial Then
                                ' For header members, copy special depends on AllowCopySpecial
                                ' alone. The value cell path also requires that the columns or the
                                ' rows carry no hierarchy.
                                tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnCopySpecial))
                                tmpMenuItem.Tag = theMember
                                menuCopySpecial.DropDownItems.Add(tmpMenuItem)
                                'ver 6.0.7
                                MenuPasteMember.DropDownItems.Clear()
                                MenuPasteMember.Tag = Nothing
                                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.menuPasteMember, MenuPasteMember)
                                If Not ExternalClipboardEmpty Then
                                    tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnPasteFromClipboard))
                                    tmpMenuItem.Tag = theMember
                                    MenuPasteMember.DropDownItems.Add(tmpMenuItem)
                                End If
                                MenuPasteMember.Enabled = MenuPasteMember.DropDownItems.Count > 0
                            End If

                            menuAddRemoveMembers.Tag = theMember
                            menuOrganizeMembers.Tag = theMember

                            PopupMenu.Items.Add(menuFilter)
                            PopupMenu.Items.Add(menuIsolate)

                            'ver 6.0.7
                            If AllowCopySpecial Then
                                PopupMenu.Items.Add(New ToolStripSeparator())

                                PopupMenu.Items.Add(menuCopyAndPaste)

                                menuCopyAndPaste.DropDownItems.Add(menuCopySpecial)

                                menuCopyAndPaste.DropDownItems.Add(MenuPasteMember)
                            End If

                            PopupMenu.Items.Add(New ToolStripSeparator())

                            PopupMenu.Items.Add(menuOrganize)
                            menuOrganize.DropDownItems.Add(menuOrganizeMembers)
                            menuOrganize.DropDownItems.Add(menuAddRemoveMembers)

                            'ver 6.4.4
                            menuAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_REMOVE_OBJECTS
                            ' These captions replace the measure captions that a measure header
                            ' click may have set on the shared organize items.
                            menuOrganizeMembers.Text = My.Resources.CubePlayerLocalization.MENU_ORGANIZE_MEMBERS

                            PopupMenu.Items.Add(New ToolStripSeparator())

                            ' Unlike the measure path, this path offers no create measure item and
                            ' no calculated measure submenus.
                            PopupMenu.Items.Add(menuAddDimension)
                            PopupMenu.Items.Add(menuOrganizeDimensions)

                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimension)
                            menuOrganizeDimensions.DropDownItems.Add(MenuReplaceDimensionOnly)

                            Select Case tmpTableAxisIndex

                                Case TableAxisIndexEnum.ColumnAxis

                                    ' With a single hierarchy on columns, only NON EMPTY and cell
                                    ' properties are offered. It is not offered a move to rows or
                                    ' a push to filter.
                                    If QueryTableResult.CPColumnQueryHierarchies.Count > 1 Then

                                        menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                        MenuMoveToAnotherAxis.Tag = theMember

                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_ROWS

                                        'ver 6.1.8.1
                                        PopupMenu.Items.Add(Menu_Before_Push_To_Filter_separator)
                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)
                                        MenuPushDimensionToFilter.Tag = theMember

                                        PopupMenu.Items.Add(New ToolStripSeparator())

                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                        MenuHandleNONEMPTY.Tag = theMember

                                        If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_COL
                                        Else
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_COL
                                        End If
                                        PopupMenu.Items.Add(MenuCellProperties)

                                        'ver 6.0.9.28
                                    ElseIf QueryTableResult.CPColumnQueryHierarchies.Count = 1 Then
                                        PopupMenu.Items.Add(New ToolStripSeparator())

                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                        MenuHandleNONEMPTY.Tag = theMember

                                        If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_COL
                                        Else
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_COL
                                        End If

                                        PopupMenu.Items.Add(MenuCellProperties)

                                    End If

                                Case TableAxisIndexEnum.RowAxis

                                    If QueryTableResult.CPRowQueryHierarchies.Count > 0 Then

                                        menuOrganizeDimensions.DropDownItems.Add(MenuMoveToAnotherAxis)
                                        MenuMoveToAnotherAxis.Tag = theMember

                                        MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_COLUMNS

                                        'ver 6.1.8.1
                                        PopupMenu.Items.Add(Menu_Before_Push_To_Filter_separator)
                                        PopupMenu.Items.Add(MenuPushDimensionToFilter)
                                        MenuPushDimensionToFilter.Tag = theMember

                                        PopupMenu.Items.Add(New ToolStripSeparator())

                                        PopupMenu.Items.Add(MenuHandleNONEMPTY)
                                        MenuHandleNONEMPTY.Tag = theMember

                                        If QueryTableResult.IsNonEmptyDefinedOnRow Then
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_ROW
                                        Else
                                            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_ROW
                                        End If

                                        PopupMenu.Items.Add(MenuCellProperties)
                                    End If
                            End Select

                            menuAddDimension.Tag = theMember
                            MenuReplaceDimension.Tag = theMember
                            MenuReplaceDimensionOnly.Tag = theMember

                            PopupMenu.Items.Add(menuAddLevel)
                            menuAddLevel.Tag = theMember

                            If TestFasterMenu = False Then
                                Call PrepareLevelMenus(menuAddDimension)
                            End If

                            ' The drill items are added whether or not they were enabled above. A
                            ' member without children or on the top level therefore shows them
                            ' greyed out.
                            PopupMenu.Items.Add(Menu_Before_DrillDown_separator)

                            PopupMenu.Items.Add(menuInternalDrillDownSet)

                            PopupMenu.Items.Add(menuInternalDrillDownLevel)

                            PopupMenu.Items.Add(menuInternalDrillDownMember)

                            PopupMenu.Items.Add(Menu_Before_DrillUp_separator)
                            PopupMenu.Items.Add(menuInternalDrillUpMember)

                            PopupMenu.Items.Add(menuInternalDrillUpSet)

                            'ver 6.1.0.5
                            If Not QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then

                                ' A shared separator field is used before the sort group here,
                                ' instead of a new separator.
                                PopupMenu.Items.Add(Menu_Before_Sort_separator)

                                tmpMenuItemGroup = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_SORT, ImageList16.Images(204))

                                tmpSortAscendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), New System.EventHandler(AddressOf OnSortAscending))
                                tmpSortDescendingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), New System.EventHandler(AddressOf OnSortDescending))

                                tmpSortAscendingMenu.Tag = theMember
                                tmpSortDescendingMenu.Tag = theMember

                                tmpMenuItemGroup.DropDownItems.Add(tmpSortAscendingMenu)
                                tmpMenuItemGroup.DropDownItems.Add(tmpSortDescendingMenu)

                                PopupMenu.Items.Add(tmpMenuItemGroup)
                            End If

                            ' Unlike the measure branch, every measure with exceptions is listed,
                            ' and its items are tagged with the QueryMeasure rather than a member.
                            If QueryTableResult.IsExceptionDefined Then

                                MenuExceptions.DropDownItems.Clear()

                                For mvarItem As Integer = 0 To QueryTableResult.QueryMeasures.Count - 1
                                    If QueryTableResult.QueryMeasures.Item(mvarItem).IsExceptionDefined Then
                                        ' Here each exception entry is captioned with the
                                        ' measure's caption. The isolate items receive the
                                        ' QueryMeasure as their tag, not a Member as on the
                                        ' measure path.
                                        tmpMenuItem = New ToolStripMenuItem(QueryTableResult.QueryMeasures.Item(mvarItem).MeasureCaption, ImageList16Olap.Images(30))
                                        tmpMenuItem.Tag = QueryTableResult.QueryMeasures.Item(mvarItem)
                                        MenuExceptions.DropDownItems.Add(tmpMenuItem)

                                        Dim tmpIsolateMenuItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ALL, ImageList16.Images(170), New System.EventHandler(AddressOf OnIsolateAllException))
                                        tmpIsolateMenuItem.Tag = QueryTableResult.QueryMeasures.Item(mvarItem)
                                        tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                        tmpMenuItem.DropDownItems.Add(New ToolStripSeparator())

                                        tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIGH, ImageList16.Images(171), New System.EventHandler(AddressOf OnIsolateMaxException))
                                        tmpIsolateMenuItem.Tag = QueryTableResult.QueryMeasures.Item(mvarItem)
                                        tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                        tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MIDDLE, ImageList16.Images(172), New System.EventHandler(AddressOf OnIsolateNoException))
                                        tmpIsolateMenuItem.Tag = QueryTableResult.QueryMeasures.Item(mvarItem)
                                        tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                        tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_LOW, ImageList16.Images(173), New System.EventHandler(AddressOf OnIsolateMinException))
                                        tmpIsolateMenuItem.Tag = QueryTableResult.QueryMeasures.Item(mvarItem)
                                        tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)
                                    End If
                                Next

                                If MenuExceptions.DropDownItems.Count > 0 Then
                                    ' The shared exceptions separator comes before the submenu
                                    ' only when at least one measure has exceptions defined.
                                    PopupMenu.Items.Add(Menu_Before_Exceptions_separator)
                                    PopupMenu.Items.Add(MenuExceptions)
                                End If
                            End If

                            'ver 6.1.4 - moving filtermenu on the top
                            If myDrillOnColumns Then

                                ' The column layout for a member header repeats the block from the
                                ' measure path. Its items are appended after the sort and
                                ' exceptions groups.
                                If .Rows.Fixed > 1 Then
                                    Try
                                        Dim myColumnDimensionslist As New CPStrings
                                        Dim myColumnDimensionUName As String = ""
                                        Dim myDimensionCaption As String = ""
                                        Dim myColIndex As Integer
                                        Dim tmpColumnMember As Microsoft.AnalysisServices.AdomdClient.Member

                                        myColumnDimensionUName = tmpLevel.Heirarchy.UniqueName
                                        If Not tmpLevel.Heirarchy.UniqueName = tmpLevel.Dimension.UniqueName Then
                                            myDimensionCaption = tmpLevel.Dimension.Name & "." & tmpLevel.Heirarchy.Name
                                        Else
                                            myDimensionCaption = tmpLevel.Dimension.Name
                                        End If

                                        For myColIndex = 0 To .Rows.Fixed - 1
                                            If Not .GetUserData(myColIndex, MyColumn) Is Nothing AndAlso
                                                (.GetUserData(myColIndex, MyColumn)).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

                                                tmpColumnMember = .GetUserData(myColIndex, MyColumn)

                                                myColumnDimensionslist.Add(mvarCurrentCube.GetParentHeirarchyUniqueName(tmpColumnMember))
                                            End If
                                        Next

                                        Select Case myColumnDimensionslist.Count
                                            Case 2
                                                Dim tmpMinusMenu As ToolStripMenuItem
                                                Dim tmpPlusMenu As ToolStripMenuItem
                                                Dim tmpRemoveMenu As ToolStripMenuItem

                                                tmpMinusMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_UP & " (" & myDimensionCaption & ")", ImageList16.Images(34), New System.EventHandler(AddressOf OnMenuColumnDimensionPositionSP))
                                                tmpPlusMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN & " (" & myDimensionCaption & ")", ImageList16.Images(35), New System.EventHandler(AddressOf OnMenuColumnDimensionPositionSP))
                                                tmpRemoveMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & myDimensionCaption & ")", ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuColumnDimensionRemoveSP))

                                                tmpRemoveMenu.Name = "REMOVE_DIMENSION" 'DO NOT TRANSLATE!

                                                tmpMinusMenu.Enabled = False
                                                tmpPlusMenu.Enabled = False
                                                tmpRemoveMenu.Enabled = False

                                                PopupMenu.Items.Add(New ToolStripSeparator())
                                                PopupMenu.Items.Add(tmpMinusMenu)
                                                PopupMenu.Items.Add(tmpPlusMenu)
                                                PopupMenu.Items.Add(New ToolStripSeparator())
                                                PopupMenu.Items.Add(tmpRemoveMenu)

                                                For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                    If myColumnDimensionslist.Item(myColIndex).Equals(myColumnDimensionUName) Then
                                                        If myColIndex = 0 Then
                                                            tmpPlusMenu.Enabled = True
                                                            tmpRemoveMenu.Enabled = True
                                                        Else
                                                            tmpMinusMenu.Enabled = True
                                                            tmpRemoveMenu.Enabled = True
                                                        End If
                                                    End If
                                                Next

                                                If tmpRemoveMenu.Enabled Then
                                                    Dim myMenuTagCP As New GarroTix.Strings.CPStrings
                                                    For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                        If Not myColumnDimensionslist.Item(myColIndex).Equals(myColumnDimensionUName) Then
                                                            myMenuTagCP.Add(myColumnDimensionslist.Item(myColIndex))
                                                        End If
                                                    Next

                                                    If myMenuTagCP.Count > 0 Then
                                                        tmpRemoveMenu.Tag = myMenuTagCP
                                                    End If
                                                End If

                                                If tmpPlusMenu.Enabled Then
                                                    If Not myColumnDimensionslist.Item(myColumnDimensionUName) Is Nothing Then
                                                        myColumnDimensionslist.Remove(myColumnDimensionslist.Item(myColumnDimensionUName))
                                                    End If
                                                    myColumnDimensionslist.Add(myColumnDimensionUName)
                                                    tmpPlusMenu.Tag = myColumnDimensionslist
                                                End If

                                                If tmpMinusMenu.Enabled Then
                                                    If Not myColumnDimensionslist.Item(myColumnDimensionUName) Is Nothing Then
                                                        myColumnDimensionslist.Remove(myColumnDimensionslist.Item(myColumnDimensionUName))
                                                    End If
                                                    myColumnDimensionslist.Insert(0, myColumnDimensionUName)
                                                    tmpMinusMenu.Tag = myColumnDimensionslist
                                                End If

                                            Case Is > 2
                                                Dim tmpMinusMenu As ToolStripMenuItem
                                                Dim tmpPlusMenu As ToolStripMenuItem
                                                Dim tmpRemoveMenu As ToolStripMenuItem

                                                tmpMinusMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_UP & " (" & myDimensionCaption & ")", ImageList16.Images(34), New System.EventHandler(AddressOf OnMenuColumnDimensionPositionSP))
                                                tmpPlusMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN & " (" & myDimensionCaption & ")", ImageList16.Images(35), New System.EventHandler(AddressOf OnMenuColumnDimensionPositionSP))
                                                tmpRemoveMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER & " (" & myDimensionCaption & ")", ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuColumnDimensionRemoveSP))
                                                tmpRemoveMenu.Name = "REMOVE_DIMENSION" 'DO NOT TRANSLATE!

                                                tmpMinusMenu.Enabled = False
                                                tmpPlusMenu.Enabled = False
                                                tmpRemoveMenu.Enabled = False

                                                PopupMenu.Items.Add(New ToolStripSeparator())
                                                PopupMenu.Items.Add(tmpMinusMenu)
                                                PopupMenu.Items.Add(tmpPlusMenu)
                                                PopupMenu.Items.Add(New ToolStripSeparator())
                                                PopupMenu.Items.Add(tmpRemoveMenu)

                                                Dim myDimensionPosition As Integer

                                                For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                    If myColumnDimensionslist.Item(myColIndex).Equals(myColumnDimensionUName) Then
                                                        tmpRemoveMenu.Enabled = True
                                                        myDimensionPosition = myColIndex
                                                        Exit For
                                                    End If
                                                Next

                                                If tmpRemoveMenu.Enabled Then
                                                    Dim myMenuTagCP As New GarroTix.Strings.CPStrings
                                                    For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                        If Not myColumnDimensionslist.Item(myColIndex).Equals(myColumnDimensionUName) Then
                                                            myMenuTagCP.Add(myColumnDimensionslist.Item(myColIndex))
                                                        End If
                                                    Next

                                                    If myMenuTagCP.Count > 0 Then
                                                        tmpRemoveMenu.Tag = myMenuTagCP
                                                    End If
                                                End If

                                                tmpMinusMenu.Enabled = myDimensionPosition > 0

                                                tmpPlusMenu.Enabled = myDimensionPosition < myColumnDimensionslist.Count - 1

                                                If tmpPlusMenu.Enabled Then
                                                    Dim tmpLastColDimensionslist As New CPStrings
                                                    For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                        tmpLastColDimensionslist.Add(myColumnDimensionslist.Item(myColIndex))
                                                    Next

                                                    If Not tmpLastColDimensionslist.Item(myColumnDimensionUName) Is Nothing Then
                                                        tmpLastColDimensionslist.Remove(tmpLastColDimensionslist.Item(myColumnDimensionUName))
                                                    End If
                                                    tmpLastColDimensionslist.Insert(myDimensionPosition + 1, myColumnDimensionUName)
                                                    tmpPlusMenu.Tag = tmpLastColDimensionslist
                                                End If

                                                If tmpMinusMenu.Enabled Then
                                                    Dim tmpLastColDimensionslist As New CPStrings
                                                    For myColIndex = 0 To myColumnDimensionslist.Count - 1
                                                        tmpLastColDimensionslist.Add(myColumnDimensionslist.Item(myColIndex))
                                                    Next

                                                    If Not tmpLastColDimensionslist.Item(myColumnDimensionUName) Is Nothing Then
                                                        tmpLastColDimensionslist.Remove(tmpLastColDimensionslist.Item(myColumnDimensionUName))
                                                    End If
                                                    tmpLastColDimensionslist.Insert(myDimensionPosition - 1, myColumnDimensionUName)
                                                    tmpMinusMenu.Tag = tmpLastColDimensionslist
                                                End If
                                        End Select

                                    Catch ex As Exception

                                    End Try
                                End If

                            End If

                            ' myAx1 marks that the query holds no member properties for this
                            ' member, either none at all or none under its unique name. The
                            ' level's properties from the cube are then offered instead.
                            Dim myAx1 As Boolean = False

                            If Not theMember Is Nothing AndAlso QueryTableResult.CPTableMemberProperties.Count > 0 Then

                                Dim tmpTableMemberProperty As CPTableMemberProperty = Nothing

                                ' The member property table is looked up by the member's unique
                                ' name through the collection's default indexer. A missing entry,
                                ' or one without query properties, falls back to the cube's level
                                ' properties below.
                                tmpTableMemberProperty = QueryTableResult.CPTableMemberProperties(theMember.UniqueName)

                                If tmpTableMemberProperty IsNot Nothing AndAlso tmpTableMemberProperty.QueryMemberProperties.Count > 0 Then

                                    Dim tmpTableMenuitem As ToolStripMenuItem
                                    Dim tmpToolTipMenuItem As ToolStripMenuItem

                                    ' The two entries differ in their handlers:
                                    ' OnShowMemberProperties for the table view and
                                    ' OnDemandShowMemberProperties for the tooltip view. Both
                                    ' carry the same CPTableMemberProperty.
                                    tmpTableMenuitem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES & " - Table", ImageList16.Images(30), New System.EventHandler(AddressOf OnShowMemberProperties))
                                    tmpTableMenuitem.Tag = tmpTableMemberProperty
                                    tmpTableMenuitem.Name = "Table" 'DO NOT TRANSLATE!
                                    PopupMenu.Items.Add(New ToolStripSeparator())

                                    tmpToolTipMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES & " - ToolTip", ImageList16.Images(30), New System.EventHandler(AddressOf OnDemandShowMemberProperties))
                                    tmpToolTipMenuItem.Tag = tmpTableMemberProperty
                                    tmpToolTipMenuItem.Name = "ToolTip" 'DO NOT TRANSLATE!

                                    ' menuMemberProperties was emptied at the start of the click,
                                    ' so here it holds just these two entries.
                                    PopupMenu.Items.Add(menuMemberProperties)

                                    menuMemberProperties.DropDownItems.Add(tmpTableMenuitem)
                                    menuMemberProperties.DropDownItems.Add(tmpToolTipMenuItem)

                                Else
                                    myAx1 = True
                                End If
                            Else
                                myAx1 = True
                            End If

                            If myAx1 AndAlso Not theMember Is Nothing Then
                                Dim tmpMemberLevel As Server.Level = Nothing

                                ' The level is looked up again from the member's level name. This
                                ' branch does not reuse tmpLevel, which was resolved earlier from
                                ' the same name.
                                tmpMemberLevel = LevelFromUniqueName(theMember.LevelName)

                                ' Measure levels and levels with no properties in the cube get no
                                ' member properties menu.
                                If Not tmpMemberLevel Is Nothing AndAlso tmpMemberLevel.IsMeasureLevel = False AndAlso tmpMemberLevel.LevelProperties_from_mycube.Count > 0 Then
                                    ' A new CPTableMemberProperty is built from the member and its
                                    ' level. Both entries share it in place of an entry from the
                                    ' query.
                                    Dim tmpTableMemberProperty1 As New CPTableMemberProperty(theMember, tmpMemberLevel)

                                    Dim tmpTableMenuitem1 As ToolStripMenuItem
                                    Dim tmpToolTipMenuItem1 As ToolStripMenuItem

                                    ' These captions append Table and ToolTip without the dash
                                    ' used for query properties, so entries from the two sources
                                    ' read differently in the menu.
                                    tmpTableMenuitem1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES & " Table", ImageList16.Images(30), New System.EventHandler(AddressOf OnShowMemberProperties))
                                    tmpTableMenuitem1.Tag = tmpTableMemberProperty1
                                    tmpTableMenuitem1.Name = "Table" 'DO NOT TRANSLATE!
                                    PopupMenu.Items.Add(New ToolStripSeparator())

                                    tmpToolTipMenuItem1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES & " ToolTip", ImageList16.Images(30), New System.EventHandler(AddressOf OnDemandShowMemberProperties))
                                    tmpToolTipMenuItem1.Tag = tmpTableMemberProperty1
                                    tmpToolTipMenuItem1.Name = "ToolTip" 'DO NOT TRANSLATE!

                                    PopupMenu.Items.Add(menuMemberProperties)

                                    menuMemberProperties.DropDownItems.Add(tmpTableMenuitem1)
                                    menuMemberProperties.DropDownItems.Add(tmpToolTipMenuItem1)

                                End If

                            End If

                            'ver 6.1.8.1
                            If Not QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then
                                Call FormatMenues(theMember, "NOMEASURE")
                            End If

                            ' CPSel_Metric_Sets is still empty on this path, since it is filled
                            ' only in the value cell branch. The action lookup therefore uses only
                            ' the unique names of the clicked cell's drill-down members.
                            Dim tmpSel_Metric_Sets As New CPStrings

                            Dim tmpMDXText As String = ""

                            If CPSel_Metric_Sets IsNot Nothing AndAlso CPSel_Metric_Sets.Count > 0 Then
                                For mvarItem As Integer = 0 To CPSel_Metric_Sets.Count - 1
                                    tmpSel_Metric_Sets.Add(CPSel_Metric_Sets.Item(mvarItem))
                                Next
                            End If

                            ' On the header path tmpCellMembersCollection has not been assigned
                            ' yet, so the call receives Nothing for it.
                            tmpAdomdCellMembers = QueryTableResult.GetFastDrillDownElements(MyGridControl, MyRow, MyColumn, tmpCellMembersCollection)

                            ' theMember is reused as the loop variable. After this loop it holds
                            ' the last drill-down member, not the clicked header member.
                            For Each theMember In tmpAdomdCellMembers
                                tmpSel_Metric_Sets.Add(theMember.UniqueName)
                            Next

                            Dim tmpActions As Server.Actions

                            ' ActionsByDrillThrough is asked for actions matching the collected
                            ' unique names. Nothing is added when it returns Nothing or an empty
                            ' set.
                            tmpActions = mvarCurrentCube.ActionsByDrillThrough(tmpSel_Metric_Sets)

                            If tmpActions IsNot Nothing AndAlso tmpActions.Count > 0 Then
                                ' menuRunAction is created on first use and kept afterwards. Its
                                ' submenu is emptied each time actions are found, so it lists only
                                ' the current actions.
                                If menuRunAction Is Nothing Then
                                    menuRunAction = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_RUN_ACTION)
                                End If

                                menuRunAction.DropDownItems.Clear()

                                Dim tmpAction As Server.Action
                                For Each tmpAction In tmpActions
                                    ' Cell_Metrics is empty on this path.
                                    tmpAction.CellMeasures = Cell_Metrics
                                    tmpAction.CellMembers = CPSel_Metric_Sets

                                    ' Actions without a caption are listed by name. HTML actions
                                    ' get a different icon from the others.
                                    If Not tmpAction.Caption = "" Then
                                        If tmpAction.Type = Server.ActionTypeEnum.adActionTypeHtml Then
                                            tmpMenuItem = New ToolStripMenuItem(tmpAction.Caption, ImageList16.Images(117), New System.EventHandler(AddressOf OnRunAction))
                                        Else
                                            tmpMenuItem = New ToolStripMenuItem(tmpAction.Caption, ImageList16Olap.Images(43), New System.EventHandler(AddressOf OnRunAction))
                                        End If
                                    Else
                                        If tmpAction.Type = Server.ActionTypeEnum.adActionTypeHtml Then
                                            tmpMenuItem = New ToolStripMenuItem(tmpAction.Name, ImageList16.Images(117), New System.EventHandler(AddressOf OnRunAction))
                                        Else
                                            tmpMenuItem = New ToolStripMenuItem(tmpAction.Name, ImageList16Olap.Images(43), New System.EventHandler(AddressOf OnRunAction))
                                        End If
                                    End If

                                    ' Each entry carries its action as its Tag and calls
                                    ' OnRunAction. The action has already received the cell
                                    ' measure and member lists.
                                    tmpMenuItem.Tag = tmpAction
                                    menuRunAction.DropDownItems.Add(tmpMenuItem)
                                Next

                                If menuRunAction.DropDownItems.Count > 0 Then
                                    PopupMenu.Items.Add(menuRunAction)
                                End If

                            End If

                            PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                        End If
                    End If

                    ' Applied after the popup is shown, on every header path that did not leave
                    ' through ResetCursor.
                    Call SetTableEditionRestrictions()

                    Call SetDesignerTableOperationRestrictions()

                    Call SetTableMDXRestrictions()

                Else
                    ' Value cells. Each submenu filled below is shared between clicks, so all are
                    ' cleared first.
                    If myDrillOnCells = True Then
                        If PopupMenu.Items.Count > 0 Then
                            PopupMenu.Items.Clear()
                        End If

                        ' The value cell menu uses its own drill submenus, separate from the
                        ' menuInternal items of the header path. Both drill down and drill up sets
                        ' are emptied here.
                        menuDrillDownCell.DropDownItems.Clear()
                        menuFilter.DropDownItems.Clear()
                        menuIsolate.DropDownItems.Clear()
                        menuCopySpecial.DropDownItems.Clear()

                        menuDrillDownSet.DropDownItems.Clear()
                        menuDrillDownLevel.DropDownItems.Clear()
                        menuDrillDownMember.DropDownItems.Clear()
                        menuDrillDownMemberExtended.DropDownItems.Clear()
                        menuDrillDownLevelExtended.DropDownItems.Clear()

                        menuDrillUpCell.DropDownItems.Clear()
                        menuDrillUpSet.DropDownItems.Clear()
                        menuDrillUpMember.DropDownItems.Clear()

                        ' MenuOrder is created on first use. Its text and image are reset and its
                        ' items cleared on each click, so it reaches the popup only when it holds
                        ' items.
                        If MenuOrder Is Nothing Then
                            MenuOrder = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ORDER, ImageList16.Images(69))
                        End If
                        MenuOrder.Text = My.Resources.CubePlayerLocalization.MENU_ORDER 'DO NOT TRANSLATE!
                        MenuOrder.Image = ImageList16.Images(69)

                        MenuOrder.DropDownItems.Clear()

                        tmpCellMembersCollection = Nothing

                        ' GetFastDrillDownElements returns the axis members of the clicked cell.
                        ' tmpCellMembersCollection is read after the call as the cell members, and
                        ' the code tests it for Nothing before each use.
                        tmpAdomdCellMembers = QueryTableResult.GetFastDrillDownElements(MyGridControl, MyRow, MyColumn, tmpCellMembersCollection)

                        ' Nothing and non-empty lists continue below, where Nothing exits. An
                        ' empty list is handled in the Else block, which always ends at
                        ' ResetCursor.
                        If tmpAdomdCellMembers Is Nothing OrElse tmpAdomdCellMembers.Count > 0 Then

                        Else
                            Try
                                ' This path handles a value cell without axis members. It needs a
                                ' displayed value and an ADOMD.NET Cell as the user data; other
                                ' cells go to the Excel mode measure lookup in the Else.
                                If Not .Item(MyRow, MyColumn) Is Nothing AndAlso Not .GetUserData(MyRow, MyColumn) Is Nothing AndAlso (.GetUserData(MyRow, MyColumn)).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                    Dim tmpCell As Microsoft.AnalysisServices.AdomdClient.Cell = .GetUserData(MyRow, MyColumn)
                                    Dim tmpCellMeasure As QueryMeasure = Nothing

                                    ' With no measure specified in the query, the first query
                                    ' measure applies; otherwise the first cell member names the
                                    ' measure. Without a measure there is no menu.
                                    If QueryTableResult.MeasureNotSpecified Then
                                        ' QueryMeasures(0) is the first query measure. It is used
                                        ' whenever the query names no measure, regardless of the
                                        ' cell members.
                                        tmpCellMeasure = QueryTableResult.QueryMeasures(0)
                                    ElseIf Not tmpCellMembersCollection Is Nothing AndAlso tmpCellMembersCollection.Count > 0 Then
                                        ' Otherwise the measure is looked up by the unique name of
                                        ' the first cell member.
                                        tmpCellMeasure = QueryTableResult.QueryMeasures(tmpCellMembersCollection(0).UniqueName)
                                    End If

                                    If tmpCellMeasure Is Nothing Then
                                        GoTo ResetCursor
                                    End If

                                    If TestFasterMenu = False Then
                                        Call PrepareLevelMenus(menuAddDimension)
                                    End If

                                    If menuAddDimension.DropDownItems.Count > -1 Then
                                        ' On this path the add dimensions item is tagged with the
                                        ' current cube, because the cell has no axis member to tag
                                        ' it with.
                                        menuAddDimension.Tag = mvarCurrentCube
                                        PopupMenu.Items.Add(menuAddDimension)
                                        PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))
                                    End If

                                    ' The measure name starts Free_Desc. In Excel mode the
                                    ' grouping block below replaces it with the subtotal key.
                                    Free_Desc = Free_Desc & tmpCellMeasure.MeasureName & "||"
                                Else
                                    Try
                                        ' In Excel mode the measure is resolved the same way for
                                        ' cells whose user data is not a Cell. A failure is
                                        ' swallowed here so the grouping menu is still built.
                                        If ResultsMode = GridResultsModeEnum.ExcelMode Then
                                            Dim tmpMeasure As QueryMeasure
                                            If QueryTableResult.MeasureNotSpecified Then
                                                tmpMeasure = QueryTableResult.QueryMeasures(0)
                                            ElseIf Not tmpCellMembersCollection Is Nothing AndAlso tmpCellMembersCollection.Count > 0 Then
                                                tmpMeasure = QueryTableResult.QueryMeasures(tmpCellMembersCollection(0).UniqueName)
                                            End If

                                            If Not tmpMeasure Is Nothing Then
                                                Free_Desc = Free_Desc & tmpMeasure.MeasureName & "||"
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try
                                End If

                                ' The grouping submenu exists only in Excel mode. It has a fixed
                                ' Name, and its tag is the clicked column taken from
                                ' GridQueryControl.MouseCol, as text.
                                If ResultsMode = GridResultsModeEnum.ExcelMode Then
                                    Dim tmpGroupingMenu As ToolStripMenuItem
                                    Dim tmpGroupingItem As ToolStripMenuItem

                                    tmpGroupingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING, Nothing)

                                    tmpGroupingMenu.Name = "FORMAT_x" 'DO NOT TRANSLATE!
                                    tmpGroupingMenu.Tag = GridQueryControl.MouseCol.ToString

                                    PopupMenu.Items.Add(tmpGroupingMenu)

                                    ' Example: "[M].[Sales]||" is trimmed to "[M].[Sales]". A
                                    ' string of two characters or fewer is left as it is.
                                    If Free_Desc.Length > 2 Then
                                        Free_Desc = Free_Desc.Substring(0, Free_Desc.Length - 2)
                                    End If

                                    Dim tmp_Overall_Flat_Space As String = ""

                                    ' The subtotal key is read from the grid, starting at the
                                    ' first data row mymin2 in the clicked column. It replaces the
                                    ' names gathered in Free_Desc, and all grouping and subtotal
                                    ' tags use it.
                                    tmp_Overall_Flat_Space = QueryTableResult.GetFastMembersSubTotals(MyGridControl, mymin2, MyColumn, Nothing)

                                    Free_Desc = tmp_Overall_Flat_Space

                                    ' With grouping defined, the set item shows the current
                                    ' grouping column in its caption and gets the marker image.
                                    ' Without grouping it shows the set caption. Both versions
                                    ' call OnMenuSetGroupingCol.
                                    If QueryTableResult.DoIHaveSubtotalsGrouping Then
                                        Dim tmpMemberTotalsAreGrouping As Integer = QueryTableResult.SubtotalsGroupingColumn
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_BY & " (" & tmpMemberTotalsAreGrouping.ToString & ")", ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSetGroupingCol))
                                    Else
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_SET, Nothing, New System.EventHandler(AddressOf OnMenuSetGroupingCol))
                                    End If

                                    ' Tag format is the key, "||||", then the clicked column.
                                    ' Example: key K and column 5 give "K||||5".
                                    tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                    tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)
                                    If QueryTableResult.DoIHaveSubtotalsGrouping Then
                                        ' The clear item appears only while grouping exists. Its
                                        ' tag holds just the column, without the key.
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_CLEAR, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuGroupingColClear))
                                        tmpGroupingItem.Tag = GridQueryControl.MouseCol.ToString
                                        tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)
                                    End If

                                    tmpGroupingMenu.DropDownItems.Add(New ToolStripSeparator())
                                    ' The position item names the opposite of the current
                                    ' placement. Subtotals at the top offer the below item, and
                                    ' otherwise the above item is offered; both call
                                    ' OnMenuSetSubtotalAboveBelow.
                                    If QueryTableResult.bIsSubtotalAtTableTop Then
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0057_SUBTOTALS_BELOW, Nothing, New System.EventHandler(AddressOf OnMenuSetSubtotalAboveBelow))
                                        tmpGroupingItem.Tag = GridQueryControl.MouseCol.ToString
                                        tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)

                                        tmpGroupingMenu.DropDownItems.Add(New ToolStripSeparator())
                                    Else
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0057_SUBTOTALS_ABOVE, Nothing, New System.EventHandler(AddressOf OnMenuSetSubtotalAboveBelow))
                                        tmpGroupingItem.Tag = GridQueryControl.MouseCol.ToString
                                        tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)

                                        tmpGroupingMenu.DropDownItems.Add(New ToolStripSeparator())
                                    End If

                                    If QueryTableResult.DoIHaveSubtotalsColumnsType Then
                                        ' SubTotalsColTypes is keyed by the same key. Only a value
                                        ' that splits into exactly two parts sets Sub_Metric_Type,
                                        ' taken from its second part.
                                        If QueryTableResult.SubTotalsColTypes.Contains(Free_Desc) Then
                                            ' Split cuts the stored value at each separator.
                                            ' Example: "K|€|€|Avg" gives ["K","Avg"], so
                                            ' Sub_Metric_Type becomes "Avg". A value without the
                                            ' separator gives one part and leaves the type
                                            ' unchanged.
                                            Dim tmpType_of_GroupingValue() As String = Split(QueryTableResult.SubTotalsColTypes.Item(Free_Desc), "|€|€|")

                                            If tmpType_of_GroupingValue.Length = 2 Then
                                                Sub_Metric_Type = tmpType_of_GroupingValue(1)
                                            End If
                                        End If
                                    End If

                                    ' The item matching the current subtotal type gets an image;
                                    ' the others get none.
                                    If Sub_Metric_Type = "Sum" Then
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM, ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSubTotalsSum))
                                    Else
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsSum))
                                    End If
                                    tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                    tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)

                                    If Sub_Metric_Type = "Count" Then
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_COUNT, ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSubTotalsCount))
                                    Else
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_COUNT, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsCount))
                                    End If
                                    tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                    tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)

                                    If Sub_Metric_Type = "Avg" Then
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_AVERAGE, ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSubTotalsAvg))
                                    Else
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_AVERAGE, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsAvg))
                                    End If
                                    tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                    tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)

                                    If QueryTableResult.DoIHaveSubtotalsColumnsType Then
                                        tmpGroupingMenu.DropDownItems.Add(New ToolStripSeparator())
                                        ' The clear all item appears only when subtotal column
                                        ' types exist. It uses the same key-and-column tag as the
                                        ' three type items.
                                        tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM_ALL, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsClearAll))
                                        tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                        tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)
                                    End If
                                Else
                                End If

                                ' The jump leaves the Try and skips the Show below. The shared
                                ' tail at AfterCellMembers builds and shows the rest of the menu.
                                If Not tmpCellMembersCollection Is Nothing Then
                                    ' Here the cell members fill the filter, isolate and paste
                                    ' menus. Their unique names are appended to Free_Desc after
                                    ' the grouping key was used, so they do not reach the grouping
                                    ' tags.
                                    For Each theMember In tmpCellMembersCollection
                                        tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30), New System.EventHandler(AddressOf OnFilterFastMember_RemoveEMasure))
                                        tmpMenuItem.Tag = theMember
                                        menuFilter.DropDownItems.Add(tmpMenuItem)

                                        tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30), New System.EventHandler(AddressOf OnIsolateFastMember))
                                        tmpMenuItem.Tag = theMember
                                        menuIsolate.DropDownItems.Add(tmpMenuItem)

                                        ' Copy special for a cell member is offered only when the
                                        ' columns or the rows carry no hierarchy.
                                        If AllowCopySpecial AndAlso (QueryTableResult.CPColumnQueryHierarchies.Count <= 0 OrElse QueryTableResult.CPRowQueryHierarchies.Count <= 0) Then
                                            tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30), New System.EventHandler(AddressOf OnCopySpecial))
                                            tmpMenuItem.Tag = theMember
                                            menuCopySpecial.DropDownItems.Add(tmpMenuItem)
                                        End If

                                        Free_Desc = Free_Desc & theMember.UniqueName & "||"

                                        If Not ExternalClipboardEmpty Then
                                            tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnPasteFromClipboard))
                                            tmpMenuItem.Tag = theMember
                                            MenuPasteMember.DropDownItems.Add(tmpMenuItem)
                                        End If

                                        MenuPasteMember.Enabled = MenuPasteMember.DropDownItems.Count > 0
                                    Next

                                    GoTo AfterCellMembers
                                End If

                                ' Reached only when no cell members came back. The popup shows
                                ' what this branch added, and the jump after the Try then skips
                                ' the restriction calls at the end of the value path.
                                PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                            Catch ex As Exception

                            End Try

                            GoTo ResetCursor
                        End If

                        ' From here on the cell has at least one axis member.
                        If tmpAdomdCellMembers Is Nothing Then
                            GoTo ResetCursor
                        End If
                        If tmpAdomdCellMembers.Count <= 0 Then
                            GoTo ResetCursor
                        End If

                        ' Each axis member adds its own filter and isolate items, plus copy items
                        ' when allowed. During the loop theMember holds the current member.
                        For Each theMember In tmpAdomdCellMembers
                            tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnFilterFastMember_RemoveEMasure))
                            tmpMenuItem.Tag = theMember
                            menuFilter.DropDownItems.Add(tmpMenuItem)

                            tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnIsolateFastMember))
                            ''ver 6.0.9.4
                            tmpMenuItem.Tag = theMember

                            menuIsolate.DropDownItems.Add(tmpMenuItem)

                            'ver 6.0.7
                            If AllowCopySpecial AndAlso (QueryTableResult.CPColumnQueryHierarchies.Count <= 0 OrElse QueryTableResult.CPRowQueryHierarchies.Count <= 0) Then

                                tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnCopySpecial))
                                tmpMenuItem.Tag = theMember
                                menuCopySpecial.DropDownItems.Add(tmpMenuItem)

                                ' Because the clear sits inside the loop, after the loop the paste
                                ' submenu holds at most one item, the one for the last axis
                                ' member.
                                MenuPasteMember.DropDownItems.Clear()
                                MenuPasteMember.Tag = Nothing
                                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.menuPasteMember, MenuPasteMember)

                                If Not ExternalClipboardEmpty Then
                                    tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD, ImageList16Olap.Images(33), New System.EventHandler(AddressOf OnPasteFromClipboard))
                                    tmpMenuItem.Tag = theMember
                                    MenuPasteMember.DropDownItems.Add(tmpMenuItem)
                                End If

                                MenuPasteMember.Enabled = MenuPasteMember.DropDownItems.Count > 0
                            End If

                            ' Drill down needs children. The level item depends on the server.
                            ' Older Analysis Services versions get one item naming the next level
                            ' and its member count, e.g. "Month ( 12 Members)". SQLServer_2012
                            ' gets a submenu built by PrepareInternalDrillDownNextLevels. Tabular
                            ' and PowerPivot get none. A level with no next level gets no level
                            ' item.
                            If theMember.ChildCount > 0 Then
                                tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(69), New System.EventHandler(AddressOf DrillDownSetMenuClicked))
                                tmpMenuItem.Tag = theMember
                                menuDrillDownSet.DropDownItems.Add(tmpMenuItem)
                                ' PrepareSetDescendantLevels receives the member's new set item to
                                ' fill, so anything it adds appears under this member's entry.
                                Call PrepareSetDescendantLevels(theMember, tmpMenuItem)

                                Dim tmpDrillLevel As Server.Level = Nothing
                                ' The next level comes from the cube's level object. A member
                                ' whose level cannot be resolved, or that sits on the last level,
                                ' gets no level item.
                                tmpDrillLevel = LevelFromUniqueName(theMember.LevelName)

                                If Not tmpDrillLevel Is Nothing AndAlso Not tmpDrillLevel.NextLevel Is Nothing Then
                                    Select Case tmpDrillLevel.ServerType
                                        Case Server.OlapServerType.AnalysisServer_2000, Server.OlapServerType.AnalysisServer_2005, Server.OlapServerType.AnalysisServer_2008, Server.OlapServerType.AnalysisServer_2008r2
                                            tmpDrillLevel = tmpDrillLevel.NextLevel
                                            ' IconHelper chooses the icon from the next level's
                                            ' depth. The item is tagged with the member, not with
                                            ' the level.
                                            tmpMenuItem = New ToolStripMenuItem(tmpDrillLevel.Caption & " ( " & tmpDrillLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(tmpDrillLevel.Depth)), New System.EventHandler(AddressOf OnMenuInternalDrillDownLevel))
                                            tmpMenuItem.Tag = theMember
                                            menuDrillDownLevel.DropDownItems.Add(tmpMenuItem)

                                        Case Server.OlapServerType.SQLServer_2012
                                            Dim tmpLevelMenu As ToolStripMenuItem
                                            ' For SQLServer_2012 the entry is a parent captioned
                                            ' with the current level, and
                                            ' PrepareInternalDrillDownNextLevels fills its
                                            ' children.
                                            tmpLevelMenu = New ToolStripMenuItem(tmpDrillLevel.Caption, ImageList16Olap.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(tmpDrillLevel.Depth)))
                                            tmpLevelMenu.Tag = theMember
                                            Call PrepareInternalDrillDownNextLevels(theMember, tmpLevelMenu)
                                            menuDrillDownLevel.DropDownItems.Add(tmpLevelMenu)

                                        Case Server.OlapServerType.SSAS_Tabular, Server.OlapServerType.PowerPivot

                                    End Select
                                End If

                                tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(33), New System.EventHandler(AddressOf DrillDownMemberMenuClicked))
                                tmpMenuItem.Tag = theMember
                                menuDrillDownMember.DropDownItems.Add(tmpMenuItem)
                                Call PrepareDescendantLevels(theMember, tmpMenuItem)
                            End If

                            If theMember.LevelDepth > 0 Then
                                ' Drill up set needs a level below the top, as on the header path.
                                ' The drill up member item below has an extra parent name test.
                                tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(69), New System.EventHandler(AddressOf DrillUpSetMenuClicked))
                                tmpMenuItem.Tag = theMember
                                menuDrillUpSet.DropDownItems.Add(tmpMenuItem)

                                ' Drill up member is offered only when the parent unique name is
                                ' not empty and is not the hierarchy's own unique name.
                                If Not (CommonRoutines.GetParentMemberUniqueName(theMember.UniqueName) = "" OrElse CommonRoutines.GetParentMemberUniqueName(theMember.UniqueName) = mvarCurrentCube.GetParentHeirarchyUniqueName(theMember)) Then
                                    tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(33), New System.EventHandler(AddressOf DrillUpMemberMenuClicked))
                                    tmpMenuItem.Tag = theMember
                                    menuDrillUpMember.DropDownItems.Add(tmpMenuItem)
                                End If
                            End If

                            ' Free_Desc collects unique names, each followed by "||". Example:
                            ' "[A].[x]||[B].[y]||".
                            Free_Desc = Free_Desc & theMember.UniqueName & "||"
                        Next

                        ' Cell members add filter, isolate and copy items after the axis members,
                        ' and their names are appended to Free_Desc too. They get no drill items.
                        If Not tmpCellMembersCollection Is Nothing Then

                            For Each theMember In tmpCellMembersCollection

                                tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30), New System.EventHandler(AddressOf OnFilterFastMember_RemoveEMasure))
                                tmpMenuItem.Tag = theMember
                                menuFilter.DropDownItems.Add(tmpMenuItem)

                                tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30), New System.EventHandler(AddressOf OnIsolateFastMember))
                                ''ver 6.0.9.4
                                tmpMenuItem.Tag = theMember

                                menuIsolate.DropDownItems.Add(tmpMenuItem)

                                'ver 6.0.7
                                If AllowCopySpecial AndAlso (QueryTableResult.CPColumnQueryHierarchies.Count <= 0 OrElse QueryTableResult.CPRowQueryHierarchies.Count <= 0) Then

                                    tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30), New System.EventHandler(AddressOf OnCopySpecial))
                                    tmpMenuItem.Tag = theMember

                                    menuCopySpecial.DropDownItems.Add(tmpMenuItem)

                                End If

                                Free_Desc = Free_Desc & theMember.UniqueName & "||"

                            Next
                        End If

AfterCellMembers:
                        ' The cell isolate item appears only when more than one isolate item
                        ' exists. This block also fills CPSel_Metric_Sets with axis members and
                        ' Cell_Metrics with cell members. The drill-through and action sections
                        ' below depend on both, so they add nothing when this block is skipped.
                        If menuIsolate.DropDownItems.Count > 1 Then
                            ' The separator sets the member isolate items apart from the cell item
                            ' added below.
                            menuIsolate.DropDownItems.Add(New ToolStripSeparator())

                            ' The collection gathers the axis members first and the cell members
                            ' after them. It becomes the Tag of the cell isolate item, so
                            ' OnIsolateCell receives both groups in that order.
                            Dim mytmpAdomdCellMembers As New QueryAdomdCellMembers

                            For Each theMember In tmpAdomdCellMembers
                                mytmpAdomdCellMembers.Add(theMember)
                                'ver 6.0.3.6
                                CPSel_Metric_Sets.Add(theMember.UniqueName)
                            Next

                            If Not tmpCellMembersCollection Is Nothing Then
                                For Each theMember In tmpCellMembersCollection
                                    mytmpAdomdCellMembers.Add(theMember)
                                    Cell_Metrics.Add(theMember.UniqueName)
                                Next
                            End If

                            tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_CELL, ImageList16Olap.Images(42), New System.EventHandler(AddressOf OnIsolateCell))
                            tmpMenuItem.Tag = mytmpAdomdCellMembers
                            menuIsolate.DropDownItems.Add(tmpMenuItem)

                            Try

                                ' The cell's displayed value appears in the caption and is carried
                                ' as the Tag of the member collection.
                                If Not .Item(MyRow, MyColumn) Is Nothing Then
                                    ' The caption shows the cell's grid value, converted to text,
                                    ' in parentheses after the cell caption.
                                    tmpMenuItem.Text = My.Resources.CubePlayerLocalization.MENU_CELL & " ( " & CType(.Item(MyRow, MyColumn), String) & " )"
                                    mytmpAdomdCellMembers.Tag = CType(.Item(MyRow, MyColumn), String)
                                    'ver 6.0.4
                                    Call PrepareIsolateCellMenusFast(.GetUserData(MyRow, MyColumn), MyRow, MyColumn, menuIsolate)

                                    ' The extended drill submenus are built from the cell's user
                                    ' data only when the matching plain drill submenu already has
                                    ' entries.
                                    If (menuDrillDownMember.DropDownItems.Count > 0) Then
                                        PrepareDescendantMembersExtendedFast(.GetUserData(MyRow, MyColumn))
                                    End If

                                    If menuDrillDownLevel.DropDownItems.Count > 0 Then
                                        PrepareDescendantLevelsExtendedFast(.GetUserData(MyRow, MyColumn))
                                    End If
                                End If

                            Catch ex As Exception

                            End Try

                        End If

                        ' More Options ends the filter submenu only when it has entries. It calls
                        ' OnFilterMemberMoreOptions, not OnMenuRemoveMembers as on the header
                        ' paths.
                        If menuFilter.DropDownItems.Count > 0 Then
                            menuFilter.DropDownItems.Add(New ToolStripSeparator())

                            tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnFilterMemberMoreOptions))
                            ' theMember holds the last member from the loops above.
                            tmpMenuItem.Tag = theMember
                            menuFilter.DropDownItems.Add(tmpMenuItem)
                        End If
                        ' The value menu starts with change axis, filter and isolate, in that
                        ' order. Any grouping items added earlier on the empty member path sit
                        ' above them.
                        PopupMenu.Items.Add(menuTableChangeAxis)
                        PopupMenu.Items.Add(menuFilter)
                        PopupMenu.Items.Add(menuIsolate)

                        'ver 6.0.7
                        If AllowCopySpecial AndAlso (QueryTableResult.CPColumnQueryHierarchies.Count <= 0 OrElse QueryTableResult.CPRowQueryHierarchies.Count <= 0) Then

                            ' Copy and paste appears on value cells only when the columns or the
                            ' rows carry no hierarchy. This is the same test used for each copy
                            ' item above.
                            PopupMenu.Items.Add(New ToolStripSeparator())

                            PopupMenu.Items.Add(menuCopyAndPaste)

                            menuCopyAndPaste.DropDownItems.Add(menuCopySpecial)

                            menuCopyAndPaste.DropDownItems.Add(MenuPasteMember)

                        End If

                        'ver 6.0.7
                        If Not QueryTableResult.QueryAxisObjects Is Nothing AndAlso QueryTableResult.QueryAxisObjects.Count = 1 Then
                            ' With a single query axis object, the add dimensions item is offered
                            ' on value cells too, tagged with the current cube.
                            If TestFasterMenu = False Then
                                Call PrepareLevelMenus(menuAddDimension)
                            End If

                            If menuAddDimension.DropDownItems.Count > -1 Then
                                menuAddDimension.Tag = mvarCurrentCube
                                PopupMenu.Items.Add(New ToolStripSeparator())
                                PopupMenu.Items.Add(menuAddDimension)
                            End If
                        End If

                        ' The drill down group appears when any drill down submenu has items. A
                        ' More Options item is added only to submenus with two or more items;
                        ' drill up below follows the same rule.
                        If menuDrillDownMember.DropDownItems.Count > 0 Or menuDrillDownLevel.DropDownItems.Count > 0 Or menuDrillDownSet.DropDownItems.Count > 0 Then

                            ' The drill down separator field is shared with the non-measure header
                            ' path, which adds it before its own drill items.
                            PopupMenu.Items.Add(Menu_Before_DrillDown_separator)

                            PopupMenu.Items.Add(menuDrillDownCell)
                            ' The cell drill down item carries the axis members of the clicked
                            ' cell, the same collection the More Options items receive.
                            menuDrillDownCell.Tag = tmpAdomdCellMembers
                        End If

                        If menuDrillDownSet.DropDownItems.Count > 0 Then

                            PopupMenu.Items.Add(menuDrillDownSet)
                            ' With a single entry the submenu holds just that member; More Options
                            ' appears once there are two or more entries.
                            If menuDrillDownSet.DropDownItems.Count >= 2 Then
                                menuDrillDownSet.DropDownItems.Add(New ToolStripSeparator())

                                tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf DrillDownSetMoreOptions))
                                tmpMenuItem.Tag = tmpAdomdCellMembers
                                menuDrillDownSet.DropDownItems.Add(tmpMenuItem)
                            End If
                        End If

                        If menuDrillDownLevel.DropDownItems.Count > 0 Then
                            PopupMenu.Items.Add(menuDrillDownLevel)
                            If menuDrillDownLevel.DropDownItems.Count >= 2 Then
                                menuDrillDownLevel.DropDownItems.Add(New ToolStripSeparator())

                                tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf DrillDownLevelMoreOptions))
                                tmpMenuItem.Tag = tmpAdomdCellMembers
                                menuDrillDownLevel.DropDownItems.Add(tmpMenuItem)
                            End If
                        End If

                        If menuDrillDownMember.DropDownItems.Count > 0 Then
                            PopupMenu.Items.Add(menuDrillDownMember)
                            If menuDrillDownMember.DropDownItems.Count >= 2 Then
                                menuDrillDownMember.DropDownItems.Add(New ToolStripSeparator())

                                tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf DrillDownMemberMoreOptions))
                                tmpMenuItem.Tag = tmpAdomdCellMembers
                                menuDrillDownMember.DropDownItems.Add(tmpMenuItem)
                            End If
                        End If

                        ' The extended submenus are filled only inside the isolate cell block
                        ' above, and only when the matching drill down submenu had items.
                        If menuDrillDownLevelExtended.DropDownItems.Count > 0 Or menuDrillDownMemberExtended.DropDownItems.Count > 0 Then

                            PopupMenu.Items.Add(Menu_Before_DrillExtended_separator)
                            If menuDrillDownLevelExtended.DropDownItems.Count > 0 Then
                                PopupMenu.Items.Add(menuDrillDownLevelExtended)
                                ' The extended items are made Visible when they are added, so they
                                ' show even if something else hid them before.
                                menuDrillDownLevelExtended.Visible = True
                            End If

                            If menuDrillDownMemberExtended.DropDownItems.Count > 0 Then
                                PopupMenu.Items.Add(menuDrillDownMemberExtended)
                                menuDrillDownMemberExtended.Visible = True
                            End If

                        End If

                        ' Drill up gets its own separator and a cell drill up parent tagged with
                        ' the axis members. They appear when either drill up submenu has entries.
                        If menuDrillUpSet.DropDownItems.Count > 0 Or menuDrillUpMember.DropDownItems.Count > 0 Then
                            PopupMenu.Items.Add(Menu_Before_DrillUp_separator)
                            PopupMenu.Items.Add(menuDrillUpCell)
                            menuDrillUpCell.Tag = tmpAdomdCellMembers
                        End If

                        If menuDrillUpSet.DropDownItems.Count > 0 Then
                            PopupMenu.Items.Add(menuDrillUpSet)
                            If menuDrillUpSet.DropDownItems.Count >= 2 Then
                                menuDrillUpSet.DropDownItems.Add(New ToolStripSeparator())

                                tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf DrillUpSetMoreOptions))
                                tmpMenuItem.Tag = tmpAdomdCellMembers
                                menuDrillUpSet.DropDownItems.Add(tmpMenuItem)
                            End If
                        End If

                        If menuDrillUpMember.DropDownItems.Count > 0 Then
                            PopupMenu.Items.Add(menuDrillUpMember)
                            If menuDrillUpMember.DropDownItems.Count >= 2 Then
                                menuDrillUpMember.DropDownItems.Add(New ToolStripSeparator())

                                tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf DrillUpMemberMoreOptions))
                                tmpMenuItem.Tag = tmpAdomdCellMembers
                                menuDrillUpMember.DropDownItems.Add(tmpMenuItem)
                            End If
                        End If

                        If MenuOrder.DropDownItems.Count > 0 Then

                            PopupMenu.Items.Add(New ToolStripSeparator())

                            PopupMenu.Items.Add(MenuOrder)

                        End If

                        ' Both Prepare calls run before the counts of menuAddFilter and
                        ' menuRemoveFilter are read, and those counts decide whether the filters
                        ' group appears.
                        Call PrepareAddFilterMenus()

                        'ver 6.1.3
                        Call PrepareRemoveFilterMenus()

                        ' Replace filter is offered only together with remove filter.
                        If menuAddFilter.DropDownItems.Count > 0 OrElse menuRemoveFilter.DropDownItems.Count > 0 Then
                            ' menuTableFilters is emptied before it gets the add, remove and
                            ' replace items that have entries on this click.
                            menuTableFilters.DropDownItems.Clear()

                            PopupMenu.Items.Add(Menu_Before_Filter_separator)
                            ' A title header's popup may hold it (PrepareFilterMenues hands it there); Mono's
                            ' Add leaves it there, drawn by that popup, so it leaves it first, as .NET's Add does.
                            If menuTableFilters.Owner IsNot Nothing Then menuTableFilters.Owner.Items.Remove(menuTableFilters)
                            PopupMenu.Items.Add(menuTableFilters)

                            If (menuAddFilter.DropDownItems.Count > 0) Then

                                menuTableFilters.DropDownItems.Add(menuAddFilter)
                                ' The filter items are tagged with theMember, which here is the
                                ' last member from the loops above.
                                menuAddFilter.Tag = theMember

                            End If
                            If (menuRemoveFilter.DropDownItems.Count > 0) Then

                                menuTableFilters.DropDownItems.Add(menuRemoveFilter)
                                menuRemoveFilter.Tag = theMember

                                menuTableFilters.DropDownItems.Add(menuReplaceFilter)
                                menuReplaceFilter.Tag = theMember

                            End If
                        End If

                        ' With no measure specified, every measure with exceptions is listed.
                        ' Otherwise only measures matching one of the cell members are listed,
                        ' compared without case.
                        If QueryTableResult.IsExceptionDefined Then
                            Dim tmpIsCalculatedException As Boolean = False
                            Dim mvarItem As Integer
                            MenuExceptions.DropDownItems.Clear()

                            ' When the query names no measure, the exception entries are tagged
                            ' with QueryMeasure objects; otherwise they are tagged with the
                            ' matching cell Member.
                            If QueryTableResult.MeasureNotSpecified Then
                                For mvarItem = 0 To QueryTableResult.QueryMeasures.Count - 1
                                    If QueryTableResult.QueryMeasures(mvarItem).IsExceptionDefined Then
                                        tmpMenuItem = New ToolStripMenuItem(QueryTableResult.QueryMeasures(mvarItem).MeasureCaption, ImageList16Olap.Images(30))
                                        tmpMenuItem.Tag = QueryTableResult.QueryMeasures(mvarItem)
                                        MenuExceptions.DropDownItems.Add(tmpMenuItem)

                                        Dim tmpIsolateMenuItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ALL, ImageList16.Images(170), New System.EventHandler(AddressOf OnIsolateAllException))
                                        tmpIsolateMenuItem.Tag = QueryTableResult.QueryMeasures(mvarItem)
                                        tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                        tmpMenuItem.DropDownItems.Add(New ToolStripSeparator())

                                        tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIGH, ImageList16.Images(171), New System.EventHandler(AddressOf OnIsolateMaxException))
                                        tmpIsolateMenuItem.Tag = QueryTableResult.QueryMeasures(mvarItem)
                                        tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                        tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MIDDLE, ImageList16.Images(172), New System.EventHandler(AddressOf OnIsolateNoException))
                                        tmpIsolateMenuItem.Tag = QueryTableResult.QueryMeasures(mvarItem)
                                        tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                        tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_LOW, ImageList16.Images(173), New System.EventHandler(AddressOf OnIsolateMinException))
                                        tmpIsolateMenuItem.Tag = QueryTableResult.QueryMeasures(mvarItem)
                                        tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)
                                    End If
                                Next
                            Else
                                ' Without cell members there is nothing to match, so
                                ' MenuExceptions stays empty and is left out of the popup.
                                If Not tmpCellMembersCollection Is Nothing AndAlso tmpCellMembersCollection.Count > 0 Then
                                    For mvarItem = 0 To QueryTableResult.QueryMeasures.Count - 1

                                        If QueryTableResult.QueryMeasures.Item(mvarItem).IsExceptionDefined Then
                                            'ver 5.1.1.3
                                            For Each theMember In tmpCellMembersCollection
                                                ' Both names are upper-cased, so the measure matches
                                                ' a cell member regardless of case.
                                                If QueryTableResult.QueryMeasures.Item(mvarItem).MeasureName.ToUpper.Equals(theMember.UniqueName.ToUpper) Then
                                                    tmpMenuItem = New ToolStripMenuItem(theMember.Caption, ImageList16Olap.Images(30))
                                                    tmpMenuItem.Tag = theMember
                                                    MenuExceptions.DropDownItems.Add(tmpMenuItem)

                                                    Dim tmpIsolateMenuItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ALL, ImageList16.Images(170), New System.EventHandler(AddressOf OnIsolateAllException))
                                                    tmpIsolateMenuItem.Tag = theMember
                                                    tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                                    tmpMenuItem.DropDownItems.Add(New ToolStripSeparator())

                                                    tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIGH, ImageList16.Images(171), New System.EventHandler(AddressOf OnIsolateMaxException))
                                                    tmpIsolateMenuItem.Tag = theMember
                                                    tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                                    tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_MIDDLE, ImageList16.Images(172), New System.EventHandler(AddressOf OnIsolateNoException))
                                                    tmpIsolateMenuItem.Tag = theMember
                                                    tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)

                                                    tmpIsolateMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_LOW, ImageList16.Images(173), New System.EventHandler(AddressOf OnIsolateMinException))
                                                    tmpIsolateMenuItem.Tag = theMember
                                                    tmpMenuItem.DropDownItems.Add(tmpIsolateMenuItem)
                                                End If
                                            Next
                                        End If
                                    Next

                                End If

                            End If
                            If MenuExceptions.DropDownItems.Count > 0 Then
                                PopupMenu.Items.Add(Menu_Before_Exceptions_separator)
                                PopupMenu.Items.Add(MenuExceptions)
                            End If

                        End If

                        Try
                            Dim tmpDrillThroughAction As Server.Action

                            'ver 6.1.8.1 Menu Members Properties
                            If Not QueryTableResult.ResultsMode = GridResultsModeEnum.ExcelMode Then
                                ' Value cells call FormatMenues with MEASURES, the same keyword
                                ' the measure header path passes.
                                Call FormatMenues(theMember, "MEASURES")
                            End If

                            ' theMember holds the last member from the loops above. When its unique
                            ' name matches a calculated query measure, Show Details, drill-through
                            ' and actions are skipped, and only the Excel mode grouping at Lbla
                            ' follows.
                            For mvarItem As Integer = 0 To QueryTableResult.QueryMeasures.Count - 1
                                If QueryTableResult.QueryMeasures.Item(mvarItem).MeasureName.ToUpper.Equals(theMember.UniqueName.ToUpper) Then
                                    If QueryTableResult.QueryMeasures.Item(mvarItem).IsCalculated Then
                                        GoTo Lbla
                                    End If
                                End If
                            Next

                            Try
                                If True Then
                                    ' Show Details is always added for non-calculated cells. It is
                                    ' a drill-through action carrying every axis and cell member
                                    ' of the clicked cell.
                                    Dim tmpShowDetailsAction As New Server.Action(mvarCurrentCube)

                                    ' Axis members are added before cell members, so the action
                                    ' lists them in the same order as the cell isolate tag.
                                    If Not tmpAdomdCellMembers Is Nothing AndAlso tmpAdomdCellMembers.Count > 0 Then
                                        For Each theMember In tmpAdomdCellMembers
                                            tmpShowDetailsAction.ActionMembers.Add(theMember, True)
                                        Next
                                    End If

                                    If Not tmpCellMembersCollection Is Nothing AndAlso tmpCellMembersCollection.Count > 0 Then
                                        For Each theMember In tmpCellMembersCollection
                                            tmpShowDetailsAction.ActionMembers.Add(theMember, True)
                                        Next
                                    End If

                                    Dim myShowDetailsMenu As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0095_SHOW_DETAILS, Nothing, New System.EventHandler(AddressOf OnDrillThrough))
                                    ' The action is created for the current cube and marked as a
                                    ' drill-through action. The menu item then hands it to
                                    ' OnDrillThrough as its Tag.
                                    tmpShowDetailsAction.Type = Server.ActionTypeEnum.adActionTypeDrillthrough
                                    tmpShowDetailsAction.IsDrillthrough = True
                                    myShowDetailsMenu.Tag = tmpShowDetailsAction

                                    PopupMenu.Items.Add(myShowDetailsMenu)
                                End If

                            Catch ex As Exception

                            End Try

                            ' Server drill-through actions need the cell members gathered in
                            ' Cell_Metrics. Without any, older Analysis Services versions fall
                            ' back to the cube's drill-through action for the first entry, which
                            ' the count check guarantees exists. The other server types get no
                            ' drill-through item.
                            If Not Cell_Metrics Is Nothing AndAlso Cell_Metrics.Count > 0 Then

                                ' Server drill-through actions are looked up by the cell member
                                ' names. Each action found receives both the cell list and the
                                ' axis list.
                                Dim tmpDrillThroughActions As Server.Actions = mvarCurrentCube.ActionsByDrillThrough(Cell_Metrics)
                                If tmpDrillThroughActions IsNot Nothing AndAlso tmpDrillThroughActions.Count > 0 Then
                                    PopupMenu.Items.Add(Menu_Before_DrillThrough_separator)

                                    Dim myMenuCounter As Integer = 0
                                    ' The parent Drill Through item has no handler. There is one
                                    ' child per action, named and captioned by that action, and
                                    ' each child calls OnDrillThrough.
                                    tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_DRILL_THROUGH, ImageList16Olap.Images(43))

                                    For Each tmpDrillThroughAction In tmpDrillThroughActions
                                        tmpDrillThroughAction.CellMeasures = Cell_Metrics
                                        tmpDrillThroughAction.CellMembers = CPSel_Metric_Sets
                                        Dim theMenu As ToolStripMenuItem
                                        theMenu = New ToolStripMenuItem(tmpDrillThroughAction.Caption, ImageList16Olap.Images(43), New System.EventHandler(AddressOf OnDrillThrough))
                                        theMenu.Name = tmpDrillThroughAction.Caption
                                        theMenu.Tag = tmpDrillThroughAction
                                        tmpMenuItem.DropDownItems.Add(theMenu)

                                        myMenuCounter += 1
                                    Next

                                    PopupMenu.Items.Add(tmpMenuItem)

                                    Dim myDrillThroughMenuCounter As Integer = 0
                                Else
                                    ' The fallback needs drill-through enabled on the cube and one
                                    ' of the older Analysis Services server types. SQLServer_2012,
                                    ' Tabular and PowerPivot get no fallback item.
                                    If mvarCurrentCube.IsDrillThroughEnabled Then
                                        Select Case mvarCurrentCube.ServerType
                                            Case Server.OlapServerType.AnalysisServer_2000, Server.OlapServerType.AnalysisServer_2005, Server.OlapServerType.AnalysisServer_2008, Server.OlapServerType.AnalysisServer_2008r2
                                                ' GetDrillThroughAction is asked for the first cell
                                                ' member's name. The returned action receives the
                                                ' member lists and the cell's axis and cell members
                                                ' before it is placed on the item.
                                                tmpDrillThroughAction = mvarCurrentCube.GetDrillThroughAction(Cell_Metrics(0))
                                                If Not tmpDrillThroughAction Is Nothing Then
                                                    PopupMenu.Items.Add(Menu_Before_DrillThrough_separator)

                                                    tmpDrillThroughAction.IsDrillthrough = True

                                                    tmpDrillThroughAction.CellMeasures = Cell_Metrics
                                                    tmpDrillThroughAction.CellMembers = CPSel_Metric_Sets

                                                    If Not tmpAdomdCellMembers Is Nothing AndAlso tmpAdomdCellMembers.Count > 0 Then
                                                        For Each theMember In tmpAdomdCellMembers
                                                            tmpDrillThroughAction.ActionMembers.Add(theMember, True)
                                                        Next
                                                    End If

                                                    If Not tmpCellMembersCollection Is Nothing AndAlso tmpCellMembersCollection.Count > 0 Then
                                                        For Each theMember In tmpCellMembersCollection
                                                            tmpDrillThroughAction.ActionMembers.Add(theMember, True)
                                                        Next
                                                    End If

                                                    tmpMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_DRILL_THROUGH, ImageList16Olap.Images(43), New System.EventHandler(AddressOf OnDrillThrough))
                                                    ' The fallback item gets a fixed English name,
                                                    ' unlike the per-action items above, which are named
                                                    ' by their captions.
                                                    tmpMenuItem.Name = "Drill Through..."
                                                    tmpMenuItem.Tag = tmpDrillThroughAction

                                                    PopupMenu.Items.Add(tmpMenuItem)
                                                End If

                                            Case Server.OlapServerType.SQLServer_2012, Server.OlapServerType.SSAS_Tabular, Server.OlapServerType.PowerPivot

                                        End Select
                                    End If

                                End If

                            End If

                            If True Then
                                ' A copy of CPSel_Metric_Sets is passed to the lookup, while the
                                ' actions themselves receive the original list as CellMembers.
                                Dim tmpCPSel_Metric_Sets As New CPStrings

                                Dim mymword As String = ""

                                If Not CPSel_Metric_Sets Is Nothing AndAlso CPSel_Metric_Sets.Count > 0 Then
                                    For mvarItm As Integer = 0 To CPSel_Metric_Sets.Count - 1
                                        tmpCPSel_Metric_Sets.Add(CPSel_Metric_Sets.Item(mvarItm))
                                    Next
                                End If

                                ' An empty member list skips the actions and also the Excel mode
                                ' grouping at Lbla.
                                If tmpCPSel_Metric_Sets Is Nothing Then
                                    GoTo ShowCellMenu
                                End If

                                If tmpCPSel_Metric_Sets.Count <= 0 Then
                                    GoTo ShowCellMenu
                                End If

                                ' Run actions are looked up by the axis member names, while
                                ' drill-through actions above are looked up by the cell member
                                ' names.
                                Dim tmpActions As Server.Actions = mvarCurrentCube.ActionsByDrillThrough(tmpCPSel_Metric_Sets)

                                If Not tmpActions Is Nothing AndAlso tmpActions.Count > 0 Then
                                    If menuRunAction Is Nothing Then
                                        menuRunAction = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0066_RUN_ACTION)
                                    End If

                                    menuRunAction.DropDownItems.Clear()

                                    ' tmpDrillThroughAction is reused as the loop variable for run
                                    ' actions. The entries follow the same caption and icon rules
                                    ' as on the header path.
                                    For Each tmpDrillThroughAction In tmpActions
                                        tmpDrillThroughAction.CellMeasures = Cell_Metrics
                                        tmpDrillThroughAction.CellMembers = CPSel_Metric_Sets

                                        If Not tmpDrillThroughAction.Caption = "" Then
                                            If tmpDrillThroughAction.Type = Server.ActionTypeEnum.adActionTypeHtml Then
                                                tmpMenuItem = New ToolStripMenuItem(tmpDrillThroughAction.Caption, ImageList16.Images(117), New System.EventHandler(AddressOf OnRunAction))
                                            Else
                                                tmpMenuItem = New ToolStripMenuItem(tmpDrillThroughAction.Caption, ImageList16Olap.Images(43), New System.EventHandler(AddressOf OnRunAction))
                                            End If
                                        Else
                                            If tmpDrillThroughAction.Type = Server.ActionTypeEnum.adActionTypeHtml Then
                                                tmpMenuItem = New ToolStripMenuItem(tmpDrillThroughAction.Name, ImageList16.Images(117), New System.EventHandler(AddressOf OnRunAction))
                                            Else
                                                tmpMenuItem = New ToolStripMenuItem(tmpDrillThroughAction.Name, ImageList16Olap.Images(43), New System.EventHandler(AddressOf OnRunAction))
                                            End If
                                        End If

                                        tmpMenuItem.Tag = tmpDrillThroughAction
                                        menuRunAction.DropDownItems.Add(tmpMenuItem)
                                    Next

                                    If menuRunAction.DropDownItems.Count > 0 Then
                                        PopupMenu.Items.Add(menuRunAction)
                                    End If

                                End If

                            End If

Lbla:

                            ' This is the Excel mode grouping for value cells that have axis
                            ' members. It repeats the grouping built in the empty member branch,
                            ' reading the key from the clicked column starting at mymin2.
                            If ResultsMode = GridResultsModeEnum.ExcelMode Then
                                Dim tmpGroupingMenu As ToolStripMenuItem
                                Dim tmpGroupingItem As ToolStripMenuItem

                                tmpGroupingMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING, Nothing)

                                tmpGroupingMenu.Name = "FORMAT_x" 'DO NOT TRANSLATE!
                                tmpGroupingMenu.Tag = GridQueryControl.MouseCol.ToString

                                PopupMenu.Items.Add(tmpGroupingMenu)

                                If Free_Desc.Length > 2 Then
                                    Free_Desc = Free_Desc.Substring(0, Free_Desc.Length - 2)
                                End If

                                Dim tmp_Overall_Flat_Space As String = ""

                                ' The key replaces the member names gathered in Free_Desc, so the
                                ' tags below carry what GetFastMembersSubTotals reads for the
                                ' clicked column, not the names of the clicked cell's members.
                                tmp_Overall_Flat_Space = QueryTableResult.GetFastMembersSubTotals(MyGridControl, mymin2, MyColumn, Nothing)

                                Free_Desc = tmp_Overall_Flat_Space

                                If QueryTableResult.DoIHaveSubtotalsGrouping Then
                                    Dim tmpMemberTotalsAreGrouping As Integer = QueryTableResult.SubtotalsGroupingColumn
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_BY & " (" & tmpMemberTotalsAreGrouping.ToString & ")", ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSetGroupingCol))
                                Else
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_SET, Nothing, New System.EventHandler(AddressOf OnMenuSetGroupingCol))
                                End If

                                tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)
                                If QueryTableResult.DoIHaveSubtotalsGrouping Then

                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_CLEAR, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuGroupingColClear))
                                    tmpGroupingItem.Tag = GridQueryControl.MouseCol.ToString
                                    tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)
                                End If

                                tmpGroupingMenu.DropDownItems.Add(New ToolStripSeparator())
                                If QueryTableResult.bIsSubtotalAtTableTop Then
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0057_SUBTOTALS_BELOW, Nothing, New System.EventHandler(AddressOf OnMenuSetSubtotalAboveBelow))
                                    tmpGroupingItem.Tag = GridQueryControl.MouseCol.ToString
                                    tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)

                                    tmpGroupingMenu.DropDownItems.Add(New ToolStripSeparator())

                                Else
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0057_SUBTOTALS_ABOVE, Nothing, New System.EventHandler(AddressOf OnMenuSetSubtotalAboveBelow))
                                    tmpGroupingItem.Tag = GridQueryControl.MouseCol.ToString
                                    tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)

                                    tmpGroupingMenu.DropDownItems.Add(New ToolStripSeparator())

                                End If

                                If QueryTableResult.DoIHaveSubtotalsColumnsType Then
                                    ' Contains is checked before Item. A key without a stored type
                                    ' leaves Sub_Metric_Type at its start value, so none of the
                                    ' type items gets the marker image.
                                    If QueryTableResult.SubTotalsColTypes.Contains(Free_Desc) Then
                                        Dim tmpType_of_GroupingValue() As String = Split(QueryTableResult.SubTotalsColTypes.Item(Free_Desc), "|€|€|")

                                        If tmpType_of_GroupingValue.Length = 2 Then
                                            Sub_Metric_Type = tmpType_of_GroupingValue(1)
                                        End If
                                    End If
                                End If

                                If Sub_Metric_Type = "Sum" Then
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM, ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSubTotalsSum))
                                Else
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsSum))
                                End If
                                tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)
                                If Sub_Metric_Type = "Count" Then
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_COUNT, ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSubTotalsCount))
                                Else
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_COUNT, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsCount))
                                End If
                                tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)

                                If Sub_Metric_Type = "Avg" Then
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_AVERAGE, ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSubTotalsAvg))
                                Else
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_AVERAGE, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsAvg))
                                End If
                                tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)
                                If QueryTableResult.DoIHaveSubtotalsColumnsType Then
                                    tmpGroupingMenu.DropDownItems.Add(New ToolStripSeparator())
                                    tmpGroupingItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM_ALL, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsClearAll))
                                    tmpGroupingItem.Tag = Free_Desc & "||||" & GridQueryControl.MouseCol.ToString
                                    tmpGroupingMenu.DropDownItems.Add(tmpGroupingItem)
                                End If

                                'ver 6.3.5
                                PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))
                            End If

                        Catch ex As Exception

                        End Try

' Reached by the normal flow, by the jumps above, and after any swallowed failure in the Try. The
' popup then shows whatever items were added before the failure.
ShowCellMenu:
                        PopupMenu.Show(MyGridControl.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                        ' The value cell path applies the edition, designer operation and MDX
                        ' restrictions after its Show, in the same order as the header path.
                        Call SetTableEditionRestrictions()

                        Call SetDesignerTableOperationRestrictions()

                        Call SetTableMDXRestrictions()

                    Else
                        Call SetTableEditionRestrictions()

                        Call SetDesignerTableOperationRestrictions()

                        Call SetTableMDXRestrictions()

                    End If

                End If

            End With

' All GoTo exits land here to restore the default cursor.
ResetCursor:
            'ver 6.0.3
            Me.Cursor = Cursors.Default

        End Sub

#End Region

#End Region

    End Class
End Namespace
