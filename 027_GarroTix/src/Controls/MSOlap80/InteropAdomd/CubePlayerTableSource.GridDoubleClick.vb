' Reacts to a double-click on the query results grid, using the cell position held in mvarMouseRow
' and mvarMouseCol rather than the event coordinates, which serve only to place the popup menu. A
' double-click past the last column toggles the collapse of the extra columns. A double-click on a
' column header or row-name cell holding a drillable member builds a fresh drill-down popup menu,
' whose level entries depend on the server type of the member's next level. Otherwise a left
' double-click on a data cell either zooms the mini graph or runs the action returned by
' FastmouseAction as a drill-through.
Option Explicit On
Option Strict On
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimension
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region "Member Variables"
#End Region

    ''' <summary>
    ''' The Select Case has no Case Else, so display modes other than the three listed skip the
    ''' menus with all three flags False. They then go straight to the left-button action block at
    ''' the end.
    ''' </summary>
    Private Sub GridQueryResults_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults_MULTI.MouseDoubleClick
        Try
            Dim columnCorrection As Integer = GridColumnNumberCorrection
            Dim isMeasures As Boolean
            Dim isColumn As Boolean
            Dim isMember As Boolean
            ' A stored position of -1 in either axis ends the handler before any grid or result
            ' lookup is made.
            If mvarMouseRow = -1 Then Exit Sub
            If mvarMouseCol = -1 Then Exit Sub
            ' Protection against getting query while nothing is in the grid.
            If QueryTableResult Is Nothing Then Exit Sub
            ' Stops when the result has an empty column hierarchy collection; a collection that is
            ' Nothing passes this check.
            If QueryTableResult IsNot Nothing AndAlso QueryTableResult.CPColumnQueryHierarchies IsNot Nothing AndAlso QueryTableResult.CPColumnQueryHierarchies.Count < 1 Then Exit Sub
            'Try collapse/expand report
            If QueryTableResult.bDrillDown_QTR = False AndAlso QueryTableResult.bDoWeHaveRestrictions_QTR Then
            ElseIf mvarQueryTableResult.MeasuresAxisPosition = 0 AndAlso mvarMouseCol >= mvarQueryTableResult.ColumnCount + mvarQueryTableResult.FixedColumnCount Then   'Clicked past the last column, so expand or collapse
                ' Flipping the flag first means a False flag leads to ColapseColumns and a True
                ' one to ExpandColumns, so successive double-clicks alternate.
                ColapsExpandExtraColumns = Not ColapsExpandExtraColumns
                If ColapsExpandExtraColumns Then
                    Me.ColapseColumns(GridQueryControl)
                Else
                    Me.ExpandColumns(GridQueryControl)
                End If
                ' Leaving here keeps a toggle double-click from also reaching the drill-through
                ' logic.
                Exit Sub
            Else
                Select Case mvarDisplayMode
                    Case DisplayModeEnum.FastDisplay, DisplayModeEnum.BasicMultiCube
                        With GridQueryControl
                            isMeasures = False
                            isColumn = False
                            isMember = False
                            Dim fc As Integer = mvarQueryTableResult.FixedColumnCount
                            Dim fr As Integer = mvarQueryTableResult.FixedRowCount
                            ' Header rows are classified against the grid's own fixed row count,
                            ' while row names use the result's FixedColumnCount. A header cell
                            ' inside the fixed columns is therefore treated as a column.
                            If mvarMouseRow < .Rows.Fixed Then
                                ' Column
                                isMeasures = False
                                isColumn = True
                                isMember = False
                            ElseIf mvarMouseCol < fc Then
                                ' Row names
                                isMeasures = True
                                isColumn = False
                                isMember = False
                            Else
                                ' Cell
                                isMember = mvarMouseRow >= .Rows.Fixed
                                isMember = isMember And mvarMouseRow < .Rows.Count
                                isMember = isMember And mvarMouseCol >= fc
                                isMember = isMember And mvarMouseCol < .Cols.Count
                            End If
                            If isMember Then
                                isMeasures = False
                                isColumn = False
                            End If
                            ' A position matching none of the three kinds, such as one past the
                            ' grid edge, ends the handler without any action.
                            If isMeasures = False AndAlso isColumn = False AndAlso isMember = False Then Exit Sub
                            If isMeasures Or isColumn Then
                                ' GetType Is compares the exact type, so user data of a type
                                ' derived from the ADOMD Member does not match and no menu
                                ' appears.
                                If .GetUserData(mvarMouseRow, mvarMouseCol) IsNot Nothing AndAlso .GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                    Dim memberx As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
                                    memberx = DirectCast(.GetUserData(mvarMouseRow, mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.Member)
                                    ' Both sides are upper-cased, so the measures-level test
                                    ' ignores case. Measures members and members without children
                                    ' never get the drill-down menu.
                                    If memberx IsNot Nothing AndAlso memberx.LevelName.ToUpper <> "[Measures].[MeasuresLevel]".ToUpper AndAlso memberx.ChildCount > 0 Then
                                        ' The shared menuInternalDrillDownMember item is enabled
                                        ' and tagged with the member here, but it is not placed in
                                        ' PopupMenu.
                                        Me.menuInternalDrillDownMember.Enabled = True
                                        Me.menuInternalDrillDownMember.Tag = memberx
                                        Dim levelxx As Level = Nothing
                                        ' The level is looked up in the current cube by the
                                        ' member's LevelName, and may come back Nothing, in which
                                        ' case no level entries are built.
                                        levelxx = mvarCurrentCube.LevelFromUniqueName(memberx.LevelName)
                                        Dim menuInternalDrillDownMemberExtended As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_MEMBER_PLUS, Nothing, AddressOf DrillDownMemberExtendedMenuClicked)

                                        Dim menuInternalDrillDownMemberCollapse As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_MEMBER_MINUS, Nothing, AddressOf OnMenuInternalDrillDownMember)
                                        Dim menuInternalDrillDownSetExtended As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_SET_PLUS, Nothing, AddressOf Me.DrillDownSetExtendedClicked)
                                        Dim menuInternalDrillDownSetCollapse As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_SET_MINUS, Nothing, AddressOf Me.DrillDownSetMenuClicked)
                                        Dim menuInternalDrillDownLevelCollapse As ToolStripMenuItem = Nothing
                                        Dim menuInternalDrillDownLevelExpand As ToolStripMenuItem = Nothing
                                        ' Level entries exist only when the member's level has a
                                        ' NextLevel. That next level's ServerType picks the click
                                        ' handlers and its Depth picks the icon index in
                                        ' ImageList16Olap.
                                        If Not levelxx Is Nothing AndAlso Not levelxx.NextLevel Is Nothing Then
                                            levelxx = levelxx.NextLevel
                                            Select Case levelxx.ServerType
                                                Case OlapServerType.OLAP_2000_Server, OlapServerType.Oracle_Server, OlapServerType.PerformancePoint_Server, OlapServerType.SapBW_Server
                                                    menuInternalDrillDownLevelCollapse = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_MINUS, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(levelxx.Depth)), AddressOf Me.DrillDownLevelMenuClicked)
                                                    menuInternalDrillDownLevelExpand = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_PLUS, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(levelxx.Depth)), AddressOf Me.DrillDownLevelExtendedMenuClicked)
                                                Case OlapServerType.MSOLAP_Server
                                                    menuInternalDrillDownLevelCollapse = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_MINUS, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(levelxx.Depth)), AddressOf Me.DrillDownLevelDblClick)
                                                    menuInternalDrillDownLevelExpand = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_PLUS, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(levelxx.Depth)), AddressOf Me.DrillDownLevelExtendedMenuClicked)
                                                ' Teradata servers and NONE create no level entries,
                                                ' so the menu then holds only the set and member
                                                ' items.
                                                Case OlapServerType.Teradata_EG_Server, OlapServerType.Teradata_ACME_Server, OlapServerType.Teradata_GA_LoadIt_Server
                                                Case OlapServerType.NONE
                                            End Select
                                        End If
                                        ' Every new menu item carries the member in its Tag, which
                                        ' is how the shared click handlers learn which member was
                                        ' chosen.
                                        menuInternalDrillDownMemberExtended.Tag = memberx
                                        menuInternalDrillDownMemberCollapse.Tag = memberx
                                        menuInternalDrillDownSetExtended.Tag = memberx
                                        menuInternalDrillDownSetCollapse.Tag = memberx
                                        ' PopupMenu is shared and rebuilt on each double-click, so
                                        ' stale items from the previous menu must be removed
                                        ' first.
                                        PopupMenu.Items.Clear()
                                        ' The push-to-filter entry is the shared
                                        ' MenuPushDimensionToFilter item, re-added at the top of
                                        ' the menu only in dashboard DA mode.
                                        If Me.IsItDashboard AndAlso Me.IsItDAmode Then
                                            Me.MenuPushDimensionToFilter.Image = ImageList16.Images(206)
                                            PopupMenu.Items.Add(Me.MenuPushDimensionToFilter)
                                            Me.MenuPushDimensionToFilter.Tag = memberx
                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                        End If
                                        PopupMenu.Items.Add(menuInternalDrillDownSetExtended)
                                        PopupMenu.Items.Add(menuInternalDrillDownSetCollapse)
                                        If menuInternalDrillDownLevelExpand IsNot Nothing Then
                                            menuInternalDrillDownLevelExpand.Tag = memberx
                                            ' In this mode the separator goes before the level
                                            ' expand item and is added only when that item exists.
                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                            PopupMenu.Items.Add(menuInternalDrillDownLevelExpand)
                                        End If
                                        If menuInternalDrillDownLevelCollapse IsNot Nothing Then
                                            menuInternalDrillDownLevelCollapse.Tag = memberx
                                            PopupMenu.Items.Add(menuInternalDrillDownLevelCollapse)
                                        End If

                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                        PopupMenu.Items.Add(menuInternalDrillDownMemberExtended)
                                        PopupMenu.Items.Add(menuInternalDrillDownMemberCollapse)
                                        ' The event coordinates are relative to the grid, so they
                                        ' are converted to screen coordinates for Show.
                                        PopupMenu.Show(.PointToScreen(New Point(e.X, e.Y)))
                                    ElseIf memberx IsNot Nothing AndAlso memberx.LevelName.ToUpper <> "[Measures].[MeasuresLevel]".ToUpper AndAlso memberx.ChildCount = 0 Then
                                        If IsItDashboard AndAlso Me.IsItDAmode Then
                                            PopupMenu.Items.Clear()
                                            Me.MenuPushDimensionToFilter.Image = ImageList16.Images(206)
                                            PopupMenu.Items.Add(Me.MenuPushDimensionToFilter)
                                            Me.MenuPushDimensionToFilter.Tag = memberx
                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                            PopupMenu.Show(.PointToScreen(New Point(e.X, e.Y)))
                                        End If
                                    End If
                                End If
                            End If
                        End With
                        ' Falls through to the action block, where isColumn or isMeasures keeps
                        ' header and row-name double-clicks from triggering a drill-through.
                        Exit Select
                    Case DisplayModeEnum.PivotGrid
                        With GridQueryControl
                            Dim strSelectedMember As String = ""
                            Dim member As QueryTableParserMember = Nothing
                            ' Any failure while resolving the member or building the menu ends in
                            ' the Catch below, so the double-click simply does nothing.
                            Try
                                isMeasures = False
                                isColumn = False
                                isMember = False
                                Dim fc As Integer = mvarQueryTableResult.FixedColumnCount
                                Dim fr As Integer = mvarQueryTableResult.FixedRowCount
                                ' Data cell bounds come from the result's counts, not the grid's.
                                ' For example, with 2 fixed rows and 10 result rows, rows 2 to 11
                                ' count as data.
                                If mvarMouseRow >= QueryTableResult.FixedRowCount AndAlso mvarMouseRow < QueryTableResult.RowCount + QueryTableResult.FixedRowCount _
                                   AndAlso mvarMouseCol >= QueryTableResult.FixedColumnCount AndAlso mvarMouseCol < QueryTableResult.ColumnCount + QueryTableResult.FixedColumnCount Then
                                    isMember = True
                                Else
                                    isMember = False
                                End If
                                ' In pivot mode a double-click on a data cell ends here. Only
                                ' header and row-name cells can produce a menu, and the action
                                ' block is never reached with both flags False.
                                If isMember Then Exit Sub

                                ' Column 0 is excluded for headers and row names alike. The column
                                ' member index is relative to the first data column, so with 3
                                ' fixed columns grid column 5 maps to index 2.
                                If mvarMouseRow < .Rows.Fixed AndAlso mvarMouseCol >= mvarQueryTableResult.FixedColumnCount AndAlso mvarMouseCol < mvarQueryTableResult.FixedColumnCount + mvarQueryTableResult.ColumnCount AndAlso mvarMouseCol > 0 Then
                                    ' Column
                                    member = mvarQueryTableResult.GetColumnParserMember(mvarMouseRow, mvarMouseCol - fc)
                                    ' In relationship results mode the cell's own user data
                                    ' replaces the parsed member whenever it holds a
                                    ' QueryTableParserMember. Otherwise it is used only when the
                                    ' parser returns Nothing.
                                    If member Is Nothing Or ResultsMode = GridResultsModeEnum.PivotGridForRelationship Then
                                        If .GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(QueryTableParserMember) Then
                                            member = DirectCast(.GetUserData(mvarMouseRow, mvarMouseCol), QueryTableParserMember)
                                        End If
                                    End If
                                    isColumn = True
                                ElseIf mvarMouseRow >= .Rows.Fixed AndAlso mvarMouseCol < mvarQueryTableResult.FixedColumnCount AndAlso mvarMouseCol > 0 Then
                                    ' Row names
                                    member = mvarQueryTableResult.GetRowParserMember(mvarMouseRow - fr, mvarMouseCol - columnCorrection)
                                    If member Is Nothing Or ResultsMode = GridResultsModeEnum.PivotGridForRelationship Then
                                        If .GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(QueryTableParserMember) Then
                                            member = DirectCast(.GetUserData(mvarMouseRow, mvarMouseCol), QueryTableParserMember)
                                        End If
                                    End If
                                    isMeasures = True
                                End If
                                ' No member, a measures-level member or an empty cell text ends
                                ' the handler without a menu.
                                If member Is Nothing Then Exit Sub
                                If member.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then Exit Sub

                                ' Get row caption
                                If .Item(mvarMouseRow, mvarMouseCol) IsNot Nothing Then
                                    strSelectedMember = .Item(mvarMouseRow, mvarMouseCol).ToString
                                End If
                                If strSelectedMember = "" Then
                                    Exit Sub
                                End If

                                ' The cell text must equal the member caption exactly, with a
                                ' case-sensitive comparison, before any menu is shown. A mismatch
                                ' falls to the Else, which also requires equality, so nothing
                                ' happens.
                                If member.Caption.Equals(strSelectedMember) AndAlso member.ChildCount > 0 Then
                                    Me.menuInternalDrillDownMember.Enabled = True
                                    Me.menuInternalDrillDownMember.Tag = member
                                    ' The level comes from the parser member itself rather than
                                    ' from a cube lookup by name.
                                    Dim levelxx As Level = member.Level
                                    Dim menuInternalDrillDownMemberExtended As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_MEMBER_PLUS, Nothing, AddressOf DrillDownMemberExtendedMenuClicked)
                                    Dim menuInternalDrillDownMemberCollapse As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_MEMBER_MINUS, Nothing, AddressOf OnMenuInternalDrillDownMember)
                                    Dim menuInternalDrillDownSetExtended As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_SET_PLUS, Nothing, AddressOf Me.DrillDownSetExtendedClicked)
                                    Dim menuInternalDrillDownSetCollapse As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_SET_MINUS, Nothing, AddressOf Me.DrillDownSetMenuClicked)
                                    menuInternalDrillDownMemberExtended.Tag = member
                                    menuInternalDrillDownMemberCollapse.Tag = member
                                    menuInternalDrillDownSetExtended.Tag = member
                                    menuInternalDrillDownSetCollapse.Tag = member

                                    Dim menuInternalDrillDownLevelCollapse As ToolStripMenuItem = Nothing
                                    Dim menuInternalDrillDownLevelExpand As ToolStripMenuItem = Nothing
                                    If Not levelxx Is Nothing AndAlso Not levelxx.NextLevel Is Nothing Then
                                        levelxx = levelxx.NextLevel
                                        Select Case levelxx.ServerType
                                            Case OlapServerType.OLAP_2000_Server, OlapServerType.Oracle_Server, OlapServerType.PerformancePoint_Server, OlapServerType.SapBW_Server
                                                menuInternalDrillDownLevelCollapse = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_MINUS, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(levelxx.Depth)), AddressOf Me.DrillDownLevelMenuClicked)
                                                menuInternalDrillDownLevelExpand = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_PLUS, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(levelxx.Depth)), AddressOf Me.DrillDownLevelExtendedMenuClicked)
                                            Case OlapServerType.MSOLAP_Server
                                                menuInternalDrillDownLevelCollapse = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_MINUS, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(levelxx.Depth)), AddressOf Me.DrillDownLevelDblClick)
                                                ' In pivot mode an MSOLAP server's level expand
                                                ' entry calls DrillDownLevelDblClickExt, not the
                                                ' extended menu handler used for the same server in
                                                ' the other modes.
                                                menuInternalDrillDownLevelExpand = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_PLUS, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(levelxx.Depth)), AddressOf Me.DrillDownLevelDblClickExt)
                                            Case OlapServerType.Teradata_EG_Server, OlapServerType.Teradata_ACME_Server, OlapServerType.Teradata_GA_LoadIt_Server
                                            Case OlapServerType.NONE
                                        End Select
                                    End If

                                    PopupMenu.Items.Clear()
                                    If Me.IsItDashboard AndAlso Me.IsItDAmode Then
                                        Me.MenuPushDimensionToFilter.Image = ImageList16.Images(206)
                                        PopupMenu.Items.Add(Me.MenuPushDimensionToFilter)
                                        Me.MenuPushDimensionToFilter.Tag = member
                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                    End If
                                    PopupMenu.Items.Add(menuInternalDrillDownSetExtended)
                                    PopupMenu.Items.Add(menuInternalDrillDownSetCollapse)
                                    ' Here the separator follows the set items unconditionally.
                                    ' Another separator follows the level collapse entry only when
                                    ' it exists, so the separator placement differs from the other
                                    ' display modes.
                                    PopupMenu.Items.Add(New ToolStripSeparator)
                                    If menuInternalDrillDownLevelExpand IsNot Nothing Then
                                        menuInternalDrillDownLevelExpand.Tag = member
                                        PopupMenu.Items.Add(menuInternalDrillDownLevelExpand)
                                    End If
                                    If menuInternalDrillDownLevelCollapse IsNot Nothing Then
                                        menuInternalDrillDownLevelCollapse.Tag = member
                                        PopupMenu.Items.Add(menuInternalDrillDownLevelCollapse)
                                        PopupMenu.Items.Add(New ToolStripSeparator)
                                    End If

                                    PopupMenu.Items.Add(menuInternalDrillDownMemberExtended)
                                    PopupMenu.Items.Add(menuInternalDrillDownMemberCollapse)
                                    PopupMenu.Show(.PointToScreen(New Point(e.X, e.Y)))
                                Else
                                    If member.Caption.Equals(strSelectedMember) AndAlso member.ChildCount = 0 Then
                                        If IsItDashboard AndAlso Me.IsItDAmode Then
                                            PopupMenu.Items.Clear()
                                            Me.MenuPushDimensionToFilter.Image = ImageList16.Images(206)
                                            PopupMenu.Items.Add(Me.MenuPushDimensionToFilter)
                                            Me.MenuPushDimensionToFilter.Tag = member
                                            PopupMenu.Items.Add(New ToolStripSeparator)
                                            PopupMenu.Show(.PointToScreen(New Point(e.X, e.Y)))
                                        End If
                                    End If
                                End If


                            Catch ex As Exception
                                ' Swallowing the exception here keeps pivot-mode failures out of
                                ' the outer handler's error reporting.
                                Exit Sub

                            End Try


                        End With
                        Exit Select
                End Select
            End If

            Dim range As C1.Win.C1FlexGrid.CellRange

            ' Only the left button triggers an action, and only when the position was not
            ' classified as a column header or row name.
            If e.Button = System.Windows.Forms.MouseButtons.Left AndAlso Not isColumn AndAlso Not isMeasures Then
                ' Perform actions
                range = GridQueryControl.GetMergedRange(mvarMouseRow, mvarMouseCol)
                If Me.MiniGraph.Active Then
                    ' When the mini graph is active it takes the double-click instead of the
                    ' drill-through, zooming on the merged range's top-left position.
                    Me.MiniGraph.Zoom(range.TopRow, range.LeftCol)
                Else

                    ' FastmouseAction decides from the grid position which action applies; when it
                    ' returns Nothing the double-click has no further effect.
                    Dim act As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action = FastmouseAction(GridQueryControl, mvarMouseRow, mvarMouseCol, Nothing)

                    If Not act Is Nothing Then
                        OnDrillThrough_doubleclick_1(sender, Nothing, act)
                    End If

                End If
            End If
        Catch ex As Exception
            ' Exceptions outside the pivot-mode inner block, including those from the menu
            ' building, toggling and drill-through, are handed to Utility.E.
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub


#Region "Properties"
    ''' <summary>
    ''' Plain accessor over mvarIsPivotTable with no checks or side effects.
    ''' </summary>
    Private Property IsPivotTable() As Boolean
        Get
            Return mvarIsPivotTable
        End Get
        Set(ByVal value As Boolean)
            mvarIsPivotTable = value
        End Set
    End Property
    ''' <summary>
    ''' Plain accessor over mvarIsMixedTable with no checks or side effects.
    ''' </summary>
    Private Property IsMixedTable() As Boolean
        Get
            Return mvarIsMixedTable
        End Get
        Set(ByVal value As Boolean)
            mvarIsMixedTable = value
        End Set
    End Property

#End Region
End Class
End Namespace
