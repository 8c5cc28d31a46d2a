' Builds the intersect menu of a dashboard source form, offering other dashboard panels whose
' query results IsCubeSame accepts against the current panel's result. The current panel's column,
' row and where-clause dimensions are read once into three CPStrings lists. The code then walks
' every panel group of MainPanelGroup and asks CheckIntersectMenus to enable per-panel items
' against those lists. Enabled items are nested under one submenu per group, then under top-level
' column and row menus, and each carries the other panel's query result in its Tag. The menu ends
' enabled only when something was attached to it.
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Strings
Imports C1.C1Excel
Imports GarroTix.Utility.Files
Imports GarroTix.Utility.Documents
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource
    Inherits Global.GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource


#Region " Pointers on Intersection Members  "

	''' <summary>
	''' Rebuilds the menu from scratch on each call. Any missing link in the object chain jumps to
	''' EndFlag, which disables the menu because the list was cleared first.
	''' </summary>
	Protected Overrides Sub PrepareIntersectMenus()
		Dim clmKey, rwmKey As String
		clmKey = ""
		rwmKey = ""
		Dim ccl, crw As New CPStrings
		Dim msr As New CPStrings
		Try
			' Clearing first matters, since every early exit relies on the empty list to disable
			' the menu rather than leave entries from an earlier panel.
			Me.mvarMenuIntersect.DropDownItems.Clear()

			If CurrentPanelSource Is Nothing Then GoTo EndFlag
			If CurrentPanelSource.QueryDashBoardPanel Is Nothing Then GoTo EndFlag
			If CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup Is Nothing Then GoTo EndFlag
            ' CType on these references throws if the current source or its table source is not of
            ' the cast type; the Catch then drops to EndFlag with an empty menu.
            If CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource Is Nothing Then GoTo EndFlag
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing Then GoTo EndFlag
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.CellSet Is Nothing Then GoTo EndFlag
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects Is Nothing Then GoTo EndFlag
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects.Count <= 0 Then GoTo EndFlag

            ' ExtractColumnDimensions fills crw whenever at least one axis exists, while
            ' ExtractRowDimensions fills ccl only when there are two or more axes, so a
            ' single-axis result leaves ccl empty.
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects.Count > 0 Then
                CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ExtractColumnDimensions(crw, True)
            End If

            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects.Count > 1 Then
                CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ExtractRowDimensions(ccl, True)
            End If
            ' Where-clause members go into msr; with an empty clause msr stays empty but is still
            ' passed to each check.
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.WhereClause <> "" Then
                ExtractWhereClauses(CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, msr)
            End If
			' Without any entries in crw there is nothing to intersect, so the method stops and
			' the menu ends disabled.
			If crw.Count <= 0 Then GoTo EndFlag

			Dim mnuElementColumn As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_COLUMNS)
			mnuElementColumn.Image = ImageList16.Images(10)

			Dim mnuElementRow As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_ROWS)
			mnuElementRow.Image = ImageList16.Images(9)

			Dim mnuElementBoth As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMTN_ON_BOTH)
			mnuElementBoth.Image = ImageList16.Images(162)

			If ccl.Count > 0 Then mnuElementRow.Enabled = True
			If crw.Count > 0 AndAlso ccl.Count > 0 Then mnuElementBoth.Enabled = True

			' rwmKey is the current panel's name and clmKey is its group's name. Together they let
			' the scan below recognise the current panel, and an empty value for either stops the
			' build.
			rwmKey = CurrentPanelSource.QueryDashBoardPanel.ItemName
			clmKey = CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup.ItemName
			If rwmKey = "" Then GoTo EndFlag
			If clmKey = "" Then GoTo EndFlag
			If QueryDashBoard Is Nothing Then GoTo EndFlag
            If QueryDashBoard.QueryDashBoardGroups Is Nothing Then GoTo EndFlag
            ' The cast to List(Of QueryDashBoardGroup) throws for any other collection type, which
            ' also ends in the Catch and a disabled menu.
            If CType(QueryDashBoard.QueryDashBoardGroups, System.Collections.Generic.List(Of QueryDashBoardGroup)).Count <= 0 Then GoTo EndFlag

			If MainPanelGroup Is Nothing Then GoTo EndFlag
			If MainPanelGroup.SmartPanelGroups Is Nothing Then GoTo EndFlag
			If MainPanelGroup.SmartPanelGroups.Count <= 0 Then GoTo EndFlag

            ' Each SmartPanelViewer supplies a group name only when its Tag is exactly a
            ' QueryDashBoardGroup. GetType Is compares exact types, so a subclass in Tag leaves
            ' grpKey empty and the group is skipped.
            For Each grp As SmartPanelViewer In MainPanelGroup.SmartPanelGroups

                Dim grpKey As String = ""
                Dim itmKey As String = ""
                If Not grp.Tag Is Nothing Then
                    If grp.Tag.GetType Is GetType(QueryDashBoardGroup) Then
                        grpKey = CType(grp.Tag, QueryDashBoardGroup).ItemName
                    End If
                End If

                If grp.SmartPanels.Count > 0 AndAlso grpKey <> "" Then

                    ' These are the group-level entries, one for each of the three top menus and
                    ' labelled with the group name. Each one is attached only if at least one
                    ' panel gets an enabled item under it.
                    Dim spRow As New ToolStripMenuItem(grpKey)
                    spRow.Image = FormMain.MainForm.ImageList16.Images(107)

                    Dim spColumn As New ToolStripMenuItem(grpKey)
                    spColumn.Image = FormMain.MainForm.ImageList16.Images(107)

                    Dim spBoth As New ToolStripMenuItem(grpKey)
                    spBoth.Image = FormMain.MainForm.ImageList16.Images(107)

					For Each pnl As SmartPanel In grp.SmartPanels

						' Reset for each panel, so a panel that fails the checks below cannot
						' reuse the previous panel's name.
						itmKey = ""

                        If pnl.Controls.Count > 0 Then
							' Only panels whose first hosted control is exactly
							' CubePlayerDashboardDataSource are considered; empty panels and other
							' controls are passed over.
							If pnl.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                                Dim qps As CubePlayerDashboardDataSource = Nothing
								qps = pnl.Controls(0)
								If Not qps Is Nothing Then
                                    ' A candidate needs a dashboard panel, a table source, a query
                                    ' result and a cellset. IsCubeSame must also accept its result
                                    ' against the current one, or no items are made for it.
                                    If Not qps.QueryDashBoardPanel Is Nothing AndAlso Not CType(qps, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource Is Nothing AndAlso Not CType(CType(qps, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing AndAlso Not CType(CType(qps, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.CellSet Is Nothing AndAlso IsCubeSame(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult, CType(qps, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult) Then

                                        itmKey = CType(qps, CubePlayerDashboardDataSource).QueryDashBoardPanel.ItemName

                                        ' Example: the current panel is "Sales" in group "North".
                                        ' "Costs" in "South" takes this branch and "Margin" in
                                        ' "North" takes the ElseIf. "Sales" in "North" matches
                                        ' neither and is skipped, while a "Sales" in "South" is
                                        ' still offered because its group differs.
                                        If grpKey <> clmKey Then

                                            Dim mnuElementColumnClm As New ToolStripMenuItem(itmKey)
                                            mnuElementColumnClm.Image = FormMain.MainForm.ImageList16.Images(108)

                                            Dim mnuElementRowClm As New ToolStripMenuItem(itmKey)
                                            mnuElementRowClm.Image = FormMain.MainForm.ImageList16.Images(108)

                                            Dim mnuElementBothClm As New ToolStripMenuItem(itmKey)
                                            mnuElementBothClm.Image = FormMain.MainForm.ImageList16.Images(108)

                                            ' CheckIntersectMenus receives the candidate's result,
                                            ' the current crw, ccl and msr, and the three new
                                            ' items. The code here reads back only each item's
                                            ' Enabled state afterwards.
                                            CheckIntersectMenus(CType(CType(qps, CubePlayerDashboardDataSource), CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult, crw, ccl, msr, mnuElementRowClm, mnuElementColumnClm, mnuElementBothClm)

                                            ' Items are cross-filed: the row item goes under
                                            ' spColumn and the column item under spRow, while the
                                            ' both item goes under spBoth. Tag holds the
                                            ' candidate's QueryTableResult, so each item carries
                                            ' the other panel's result with it.
                                            If mnuElementRowClm.Enabled Then
                                                mnuElementRowClm.Tag = CType(CType(qps, CubePlayerDashboardDataSource), CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult
                                                spColumn.DropDownItems.Add(mnuElementRowClm)
                                            End If
                                            If mnuElementColumnClm.Enabled Then
                                                mnuElementColumnClm.Tag = CType(CType(qps, CubePlayerDashboardDataSource), CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult
                                                spRow.DropDownItems.Add(mnuElementColumnClm)
                                            End If
                                            If mnuElementBothClm.Enabled Then
                                                mnuElementBothClm.Tag = CType(CType(qps, CubePlayerDashboardDataSource), CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult
                                                spBoth.DropDownItems.Add(mnuElementBothClm)
                                            End If

                                        ElseIf grpKey = clmKey AndAlso itmKey <> rwmKey Then

                                            Dim mnuElementColumnClm As New ToolStripMenuItem(itmKey)
                                            mnuElementColumnClm.Image = FormMain.MainForm.ImageList16.Images(108)

                                            Dim mnuElementRowClm As New ToolStripMenuItem(itmKey)
                                            mnuElementRowClm.Image = FormMain.MainForm.ImageList16.Images(108)

                                            Dim mnuElementBothClm As New ToolStripMenuItem(itmKey)
                                            mnuElementBothClm.Image = FormMain.MainForm.ImageList16.Images(108)

                                            ' This branch handles the other panels of the current
                                            ' panel's own group exactly as the other-group branch
                                            ' does.
                                            CheckIntersectMenus(CType(CType(qps, CubePlayerDashboardDataSource), CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult, crw, ccl, msr, mnuElementRowClm, mnuElementColumnClm, mnuElementBothClm)

                                            If mnuElementRowClm.Enabled Then
                                                mnuElementRowClm.Tag = CType(CType(qps, CubePlayerDashboardDataSource), CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult
                                                spColumn.DropDownItems.Add(mnuElementRowClm)
                                            End If
                                            If mnuElementColumnClm.Enabled Then
                                                mnuElementColumnClm.Tag = CType(CType(qps, CubePlayerDashboardDataSource), CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult
                                                spRow.DropDownItems.Add(mnuElementColumnClm)
                                            End If
                                            If mnuElementBothClm.Enabled Then
                                                mnuElementBothClm.Tag = CType(CType(qps, CubePlayerDashboardDataSource), CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource.QueryTableResult
                                                spBoth.DropDownItems.Add(mnuElementBothClm)
                                            End If

                                        End If
                                    End If
								End If
							End If
						End If
					Next

                    ' Group submenus are attached to their top menu only when they hold at least
                    ' one panel item, so groups with no match never appear.
                    If spColumn.DropDownItems.Count > 0 Then mnuElementColumn.DropDownItems.Add(spColumn)
                    If spRow.DropDownItems.Count > 0 Then mnuElementRow.DropDownItems.Add(spRow)
                    If spBoth.DropDownItems.Count > 0 Then mnuElementBoth.DropDownItems.Add(spBoth)

                End If
            Next

            ' Only mnuElementColumn and mnuElementRow are attached to the intersect menu here,
            ' each only when it received at least one group.
            If mnuElementColumn.DropDownItems.Count > 0 Then Me.mvarMenuIntersect.DropDownItems.Add(mnuElementColumn)
            If mnuElementRow.DropDownItems.Count > 0 Then Me.mvarMenuIntersect.DropDownItems.Add(mnuElementRow)

		Catch ex As Exception
		End Try
' Every guard, normal completion and a swallowed exception all reach this point. Top menus are
' attached only in the two steps just above, so a failure earlier in the scan leaves the menu
' empty and therefore disabled.
EndFlag:
		Me.mvarMenuIntersect.Enabled = (Me.mvarMenuIntersect.DropDownItems.Count > 0)
	End Sub


#End Region


End Class


End Namespace
