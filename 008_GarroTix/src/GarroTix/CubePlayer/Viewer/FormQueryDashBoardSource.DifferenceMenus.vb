' Builds the difference drop-down of the dashboard source form, listing other dashboard panels
' whose query results can be compared with the current panel's result. It collects the current
' result's column, row and slicer dimensions into three string lists, then walks every panel
' viewer and panel in MainPanelGroup, keeping only panels whose results run on the same cube per
' IsCubeSame. For each candidate, CheckDifferenceMenus decides which axis items stay enabled, and
' the result becomes a tree of axis item, group item, then panel item, with each panel item
' carrying that panel's query result in its Tag. It reads shared form state (CurrentPanelSource,
' QueryDashBoard, MainPanelGroup), so those must be set before it runs. Any missing piece or
' exception leaves the menu empty and disabled.
#Region " Imports "

Imports System.Runtime.InteropServices

Imports SPExpressions = GarroTix.CP3.Expressions
Imports SPFunctionResult = GarroTix.CP3.Expressions.SPFunctionResult
Imports SPExpression = GarroTix.CP3.Expressions.SPExpression
Imports SPExpressionError = GarroTix.CP3.Expressions.SPExpressionError

Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdParser

Imports CPqp = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParameter
Imports CPQC = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports AXA = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports CPSS = GarroTix.Controls.MSOlap80.AdomdServer.ServerState

Imports GarroTix.Strings
Imports GarroTix.Tooltips

#End Region

Namespace GarroTix.CubePlayer.Viewer

#Region " Class: FormQueryDashboardSource "

Partial Public Class FormQueryDashboardSource
    Inherits Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
    Implements Utility.Documents.ISavableDocument

    ''' <summary>
    ''' Rebuilds the menu from scratch on each call, so it can be run again whenever the current
    ''' panel or dashboard changes without leaving stale entries behind.
    ''' </summary>
    Protected Overrides Sub PrepareDifferenceMenus()
        ' These three lists are filled once from the current panel's result and then passed to
        ' every CheckDifferenceMenus call, so each candidate panel is compared against the same
        ' snapshot.
        Dim iRow As GarroTix.Strings.CPStrings = New GarroTix.Strings.CPStrings
        Dim iCol As GarroTix.Strings.CPStrings = New GarroTix.Strings.CPStrings
        Dim iSlicer As GarroTix.Strings.CPStrings = New GarroTix.Strings.CPStrings

        Try
            ' Clearing first means an early Exit Try below leaves the menu empty, and the final
            ' line then disables it.
            Me.mvarMenuDifference.DropDownItems.Clear()

            ' AndAlso short-circuits, so each DirectCast in the chain runs only after the link
            ' before it is known to be non-null. If CurrentPanelSource is not the expected
            ' multi-results source, DirectCast throws InvalidCastException, which the Catch
            ' swallows, also leaving the menu disabled.
            If CurrentPanelSource Is Nothing OrElse _
               CurrentPanelSource.QueryDashBoardPanel Is Nothing OrElse _
               CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup Is Nothing OrElse _
               DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource Is Nothing OrElse _
               DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult Is Nothing OrElse _
               DirectCast(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).CellSet Is Nothing OrElse _
               DirectCast(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).QueryAxisObjects Is Nothing OrElse _
              DirectCast(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).QueryAxisObjects.Count <= 0 Then Exit Try

            ' The guard above ensures at least one axis here, so column dimensions are always
            ' gathered once control reaches this point.
            If DirectCast(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).QueryAxisObjects.Count > 0 Then
                DirectCast(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).ExtractColumnDimensions(iCol, True)
            End If

            ' Row dimensions need a second axis. A one-axis query, for example, leaves iRow empty,
            ' and every row-based item then has nothing to compare.
            If DirectCast(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).QueryAxisObjects.Count > 1 Then
                DirectCast(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).ExtractRowDimensions(iRow, True)
            End If

            ' The slicer list is filled only when the query has a non-empty WHERE clause.
            ' Otherwise iSlicer stays empty and is still passed along.
            If DirectCast(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).WhereClause <> "" Then
                ExtractWhereClauses(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, iSlicer)
            End If

            ' Without any column dimension no menu is built at all, even if rows or slicers exist,
            ' and the menu ends up disabled.
            If iCol.Count > 0 Then
                ' Three parallel top-level items are built, one per axis choice. Each group and
                ' panel below is likewise created three times, once under each of them.
                Dim MenuColumn As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_COLUMNS)
                MenuColumn.Image = Me.ImageList16.Images(10)
                Dim MenuRow As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_ROWS)
                MenuRow.Image = Me.ImageList16.Images(9)
                Dim MenuBoth As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMTN_ON_BOTH)
                MenuBoth.Image = Me.ImageList16.Images(162)

                ' These Enabled settings apply only to the top-level items. Whether a panel entry
                ' is offered is decided per panel by CheckDifferenceMenus further down.
                If iRow.Count > 0 Then
                    MenuRow.Enabled = True
                End If

                If iCol.Count > 0 AndAlso iRow.Count > 0 Then
                    MenuBoth.Enabled = True
                End If

                ' The current panel's own panel and group names are what the loop uses to
                ' recognise it among all panels.
                Dim DashBoardGroupName As String = ""
                Dim DashBoardpanelName As String = ""

                ' Panels and groups are read through their BaseObject ItemName. A blank name on
                ' either makes the checks below stop the build.
                DashBoardpanelName = DirectCast(CurrentPanelSource.QueryDashBoardPanel, AdomdInterop.Solutions.BaseObject).ItemName
                DashBoardGroupName = DirectCast(CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup, AdomdInterop.Solutions.BaseObject).ItemName

                ' Every Exit Try from here on leaves the three top-level items unattached, because
                ' they are added only at the end of this block.
                If DashBoardpanelName = "" Then Exit Try
                If DashBoardGroupName = "" Then Exit Try
                If QueryDashBoard Is Nothing Then Exit Try
                If QueryDashBoard.QueryDashBoardGroups Is Nothing Then Exit Try
                If QueryDashBoard.QueryDashBoardGroups.Count <= 0 Then Exit Try

                ' MainPanelGroup supplies the on-screen panel viewers that are actually searched.
                ' QueryDashBoard is only checked for having at least one group.
                If MainPanelGroup Is Nothing Then Exit Try
                If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Try
                If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Try

                ' Each viewer stands for one dashboard group. Its name comes from its Tag, not
                ' from the viewer itself.
                For Each panelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer In MainPanelGroup.SmartPanelGroups
                    Dim curGroupName As String = "" '* Current group name
                    Dim curPanelName As String = "" '* Current panel name

                    If Not (panelViewer.Tag Is Nothing) Then
                        ' GetType Is compares the exact runtime type. A Tag of a type derived from
                        ' QueryDashBoardGroup therefore leaves curGroupName empty, and that viewer
                        ' is skipped.
                        If panelViewer.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryDashBoardGroup) Then
                            curGroupName = DirectCast(panelViewer.Tag, AdomdInterop.Solutions.QueryDashBoardGroup).ItemName
                        End If
                    End If

                    ' A group with no panels or no readable name adds nothing to any of the three
                    ' menus.
                    If panelViewer.SmartPanels.Count > 0 AndAlso Not (curGroupName = "") Then
                        ' Three separate group items are needed because a ToolStripMenuItem can
                        ' have only one owner, and the same group may appear under columns, rows
                        ' and both.
                        Dim MenuRow1 As New ToolStripMenuItem(curGroupName)
                        MenuRow1.Image = FormMain.MainForm.ImageList16.Images(107)
                        Dim MenuColumn1 As New ToolStripMenuItem(curGroupName)
                        MenuColumn1.Image = FormMain.MainForm.ImageList16.Images(107)
                        Dim MenuBoth1 As New ToolStripMenuItem(curGroupName)

                        MenuBoth1.Image = FormMain.MainForm.ImageList16.Images(107)

                        ' curPanelName is reset for each panel so that a panel failing the checks
                        ' does not inherit the previous panel's name.
                        For Each smartPanel As GarroTix.Controls.SmartPanel.SmartPanel In panelViewer.SmartPanels

                            Dim mvarObject2 As Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource
                            curPanelName = ""

                            ' Only the first hosted control is inspected, and only an exact
                            ' CubePlayerDashboardDataSource qualifies. Panels hosting anything
                            ' else are ignored.
                            If smartPanel.Controls.Count > 0 AndAlso smartPanel.Controls.Item(0).GetType Is GetType(Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                                mvarObject2 = Nothing
                                mvarObject2 = DirectCast(smartPanel.Controls.Item(0), Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)

                                If Not (mvarObject2 Is Nothing) Then
                                    ' A candidate needs a panel, a table source, a query result
                                    ' with a cell set, and the same cube as the current panel's
                                    ' result. Unlike the current result, its axes are not checked
                                    ' here.
                                    If Not (mvarObject2.QueryDashBoardPanel Is Nothing) AndAlso _
                                       Not (DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource Is Nothing) AndAlso _
                                       Not (DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult Is Nothing) AndAlso _
                                       Not (DirectCast(DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).CellSet Is Nothing) AndAlso _
                                       IsCubeSame(DirectCast(DirectCast(CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult) Then

                                        ' The name taken here identifies the candidate only within
                                        ' its group, which is why the group comparison below
                                        ' decides how it is treated.
                                        curPanelName = DirectCast(mvarObject2.QueryDashBoardPanel, AdomdInterop.Solutions.BaseObject).ItemName

                                        ' For example, with the current panel P1 in group G1,
                                        ' panel P1 in group G2 falls here and is listed, because
                                        ' the same name in another group is a different panel.
                                        If curGroupName <> DashBoardGroupName Then

                                            Dim MenuRow2 As New ToolStripMenuItem(curPanelName)
                                            MenuRow2.Image = FormMain.MainForm.ImageList16.Images(108)
                                            Dim MenuColumn2 As New ToolStripMenuItem(curPanelName)
                                            MenuColumn2.Image = FormMain.MainForm.ImageList16.Images(108)
                                            Dim MenuBoth2 As New ToolStripMenuItem(curPanelName)
                                            MenuBoth2.Image = FormMain.MainForm.ImageList16.Images(108)

                                            ' The candidate's result is compared against the
                                            ' current column, row and slicer lists. After the
                                            ' call, only each item's Enabled state is read to
                                            ' decide whether it is kept.
                                            CheckDifferenceMenus(DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, iCol, iRow, iSlicer, MenuColumn2, MenuRow2, MenuBoth2)

                                            ' Each enabled item gets the candidate's query result
                                            ' in its Tag and is nested under its group item.
                                            ' Disabled items are dropped, not shown greyed.
                                            If MenuColumn2.Enabled = True Then
                                                MenuColumn2.Tag = DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult
                                                MenuColumn1.DropDownItems.Add(MenuColumn2)
                                            End If
                                            If MenuRow2.Enabled = True Then
                                                MenuRow2.Tag = DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult
                                                MenuRow1.DropDownItems.Add(MenuRow2)
                                            End If
                                            If MenuBoth2.Enabled = True Then
                                                MenuBoth2.Tag = DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult
                                                MenuBoth1.DropDownItems.Add(MenuBoth2)
                                            End If
                                        Else
                                            ' Within the current group, the panel named like the
                                            ' current one is skipped, so the current panel never
                                            ' lists itself. With P1 current in G1, panel P2 in G1
                                            ' is listed but P1 in G1 is not.
                                            If curGroupName = DashBoardGroupName AndAlso Not (curPanelName = DashBoardpanelName) Then
                                                Dim MenuRow2 As New ToolStripMenuItem(curPanelName)
                                                MenuRow2.Image = FormMain.MainForm.ImageList16.Images(108)
                                                Dim MenuColumn2 As New ToolStripMenuItem(curPanelName)
                                                MenuColumn2.Image = FormMain.MainForm.ImageList16.Images(108)
                                                Dim MenuBoth2 As New ToolStripMenuItem(curPanelName)
                                                MenuBoth2.Image = FormMain.MainForm.ImageList16.Images(108)

                                                ' This call and the block after it match the
                                                ' other-group branch above, so a change to how
                                                ' entries are built or tagged must be made in both
                                                ' places.
                                                CheckDifferenceMenus(DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, iCol, iRow, iSlicer, MenuColumn2, MenuRow2, MenuBoth2)

                                                If MenuColumn2.Enabled = True Then
                                                    MenuColumn2.Tag = DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult
                                                    MenuColumn1.DropDownItems.Add(MenuColumn2)
                                                End If
                                                If MenuRow2.Enabled = True Then
                                                    MenuRow2.Tag = DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult
                                                    MenuRow1.DropDownItems.Add(MenuRow2)
                                                End If
                                                If MenuBoth2.Enabled = True Then
                                                    MenuBoth2.Tag = DirectCast(DirectCast(mvarObject2, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult
                                                    MenuBoth1.DropDownItems.Add(MenuBoth2)
                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        ' A group item is attached only if at least one of its panels survived, so
                        ' groups with no comparable panel do not appear.
                        If MenuColumn1.DropDownItems.Count > 0 Then
                            MenuColumn.DropDownItems.Add(MenuColumn1)
                        End If
                        If MenuRow1.DropDownItems.Count > 0 Then
                            MenuRow.DropDownItems.Add(MenuRow1)
                        End If
                        If MenuBoth1.DropDownItems.Count > 0 Then
                            MenuBoth.DropDownItems.Add(MenuBoth1)
                        End If
                    End If
                Next


                ' Top-level items are attached only when they hold at least one group, which in
                ' turn decides whether the final line enables the menu.
                If MenuColumn.DropDownItems.Count > 0 Then
                    Me.mvarMenuDifference.DropDownItems.Add(MenuColumn)
                End If

                If MenuRow.DropDownItems.Count > 0 Then
                    Me.mvarMenuDifference.DropDownItems.Add(MenuRow)
                End If
            End If

        Catch ex As Exception

        End Try
        ' This runs on every path, including each Exit Try and a caught exception, so any early
        ' exit leaves the difference menu disabled. It is enabled exactly when it holds entries.
        Me.mvarMenuDifference.Enabled = (Me.mvarMenuDifference.DropDownItems.Count > 0)
    End Sub

End Class

#End Region

End Namespace
