' Fills the 2D graph ribbon's measure list from whichever query document is active, and handles
' the File menu's Run and Close commands for the main form. Both measure builders look up the
' active document's form type by its full name and read two menu items from its graph source. Each
' measure entry tagged with a QueryGraph2DAllMember becomes a ribbon button, then
' SetMeasureDropDownImages sets chart-type icons and SetGraph2DSettings is called with True.
' SetGraph2DSettings is called with False before anything is checked, so an early exit leaves that
' state and an empty list. Close works the same way, routing to the OnClose of the matching
' document form.
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.DockingManager
Imports GarroTix.Orion
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Core
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.Windows
Imports GarroTix.Utility.Objects
Imports GarroTix.WinForms

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
	Inherits MainFormBase
	Implements ILocalization, IApplication, IParticle

	''' <summary>
	''' Rebuilds MenuGraph2DSelectedMeasure from the measure entries of the active document's graph
	''' source. It depends on the form type list in the Select Case below, so a new document form
	''' with a graph source yields an empty menu until a case is added for it.
	''' </summary>
	Private Sub SetGraph2DMeasures()
		' Both ribbon targets must exist before anything is touched; returning here leaves the
		' current list and settings state unchanged.
		If MenuGraph2DSelectedMeasure Is Nothing Then Return
		If MenuGraph2DSettings Is Nothing Then Return

		Dim InitialItem As ToolStripMenuItem = Nothing
		Dim ActiveMeasureDropDown As ToolStripMenuItem = Nothing
		' Every measure button gets the same ImageList16 image at this index, and the index has to
		' stay within the list's image count or the lookup throws.
		Const colorValue As Integer = 101

		' Called with False before the checks below, so every later Return leaves it in that
		' state. Only a path where InitialItem has at least one drop-down entry reaches the True
		' call, even if none of those entries becomes a button.
		SetGraph2DSettings(False)
		' Clearing here, ahead of the document checks, means a missing or untagged active document
		' leaves the measure menu empty rather than showing the previous document's measures.
		MenuGraph2DSelectedMeasure.Items.Clear()

		Dim Button As C1.Win.C1Ribbon.RibbonButton = Nothing
		Dim QueryGraph2DAllMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember = Nothing

		If DockingManager.ActiveDocument Is Nothing Then Return
		' A document whose form has no Tag is treated as having nothing to graph.
		If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return

		' Dispatch uses the exact full type name of the form hosting the document, while the casts
		' apply to ActiveDocument itself. A derived form class has a different name and matches no
		' case, leaving both items Nothing.
		Select Case DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				' Each case reads the same two members of its own CubePlayerResultsGraph2DSource:
				' SelectedMeasure feeds the button list and SelectedGraphs feeds the icons, and
				' either may stay Nothing independently.
				If CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				If CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				If CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				If CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				If CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

		End Select

		' Without a selected-measure item there is nothing to list, so the menu stays cleared and
		' the settings stay in the False state.
		If InitialItem Is Nothing Then Return
		If InitialItem.DropDownItems Is Nothing Then Return

		' With zero entries the block is skipped, so the icons are not set either, even when
		' ActiveMeasureDropDown was found.
		If InitialItem.DropDownItems.Count > 0 Then

			For I As Integer = 0 To InitialItem.DropDownItems.Count - 1

				' Reset on each pass so an entry without a matching Tag cannot reuse the member
				' from the previous entry.
				QueryGraph2DAllMember = Nothing

				If InitialItem.DropDownItems.Item(I).Tag IsNot Nothing Then
					' The comparison is on the exact runtime type, so a Tag holding a subclass of
					' QueryGraph2DAllMember is skipped just like any other object.
					If InitialItem.DropDownItems.Item(I).Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember) Then
						QueryGraph2DAllMember = CType(InitialItem.DropDownItems.Item(I).Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember)
					End If
				End If
				If Not QueryGraph2DAllMember Is Nothing Then

					' The caption defaults to GraphName, and the image is the shared one at
					' colorValue.
					Button = New C1.Win.C1Ribbon.RibbonButton(QueryGraph2DAllMember.GraphName, Me.ImageList16.Images(colorValue))

					' The click handler receives this button as sender, and its Tag, set below, is
					' what ties the button to its member.
					AddHandler Button.Click, AddressOf Me.OnGraphMeasureChanged
					' Only an all-measure member whose CheckAllName is False is relabelled.
					' IsAllMeasure True with CheckAllName False shows All, True with True keeps
					' GraphName, and a member that is not an all-measure keeps GraphName.
					If QueryGraph2DAllMember.IsAllMeasure Then
						If QueryGraph2DAllMember.CheckAllName = False Then
							Button.Text = "All"
						End If
					End If
					Button.Tag = QueryGraph2DAllMember

					' Buttons follow the order of InitialItem's drop-down entries, and untagged
					' entries leave no gap.
					MenuGraph2DSelectedMeasure.Items.Add(Button)
				End If

			Next

			' Icons are set only after the list is built and only when entries existed; a Nothing
			' argument is ignored by the callee.
			SetMeasureDropDownImages(ActiveMeasureDropDown)

			SetGraph2DSettings(True)

		End If

	End Sub

	''' <summary>
	''' Gives the chart-type menu and its entries their icons, as both measure lists show them.
	''' </summary>
	Private Sub SetMeasureDropDownImages(ByVal ActiveMeasureDropDown As ToolStripMenuItem)
		' No chart-type menu means nothing to decorate.
		If ActiveMeasureDropDown Is Nothing Then Exit Sub
		' The parent item gets the image at index 85, whatever its entries hold.
		ActiveMeasureDropDown.Image = ImageList16.Images.Item(85)

		' The loop variable's type requires every entry in DropDownItems to be a
		' ToolStripMenuItem, and any other kind of entry fails the conversion.
		For Each MeasureDropDownMenuItem As ToolStripMenuItem In ActiveMeasureDropDown.DropDownItems
			' Captions are matched exactly as written, and an entry whose text is not listed keeps
			' whatever image it already had. The listed captions take consecutive indices 86 to 96
			' in the order shown.
			Select Case MeasureDropDownMenuItem.Text
				Case "Bar" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(86)
				Case "Stacked Bar" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(87)
				Case "Pie" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(88)
				Case "Area" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(89)
				Case "Line" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(90)
				Case "Bubble" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(91)
				Case "Candle" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(92)
				Case "HiLo" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(93)
				Case "HiLoOpenClose" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(94)
				Case "Polar" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(95)
				Case "Radar" : MeasureDropDownMenuItem.Image = ImageList16.Images.Item(96)
			End Select
		Next
	End Sub

	''' <summary>
	''' Runs the same steps as SetGraph2DMeasures, line for line. A change to the list of form
	''' types or the captions must be made in both; the icons come from SetMeasureDropDownImages.
	''' </summary>
	Private Sub SetGraph2DMeasures_PairMeasures()
		' Without both ribbon targets the method leaves the list and the settings untouched.
		If MenuGraph2DSelectedMeasure Is Nothing Then Return
		If MenuGraph2DSettings Is Nothing Then Return

		Dim InitialItem As ToolStripMenuItem = Nothing
		Dim ActiveMeasureDropDown As ToolStripMenuItem = Nothing
		Const colorValue As Integer = 101

		' The False call and the Clear come before any document check, so this method also empties
		' the list when it exits early.
		SetGraph2DSettings(False)
		MenuGraph2DSelectedMeasure.Items.Clear()

		Dim Button As C1.Win.C1Ribbon.RibbonButton = Nothing
		Dim QueryGraph2DAllMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember = Nothing

		If DockingManager.ActiveDocument Is Nothing Then Return
		If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return

		' Print, history and other document forms have no case here, so they fall through and the
		' method returns at the InitialItem check.
		Select Case DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				If CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				If CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				If CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				If CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				If CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
					If CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then InitialItem = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure
					If CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedGraphs IsNot Nothing Then ActiveMeasureDropDown = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedGraphs
				End If

		End Select

		' A graph source with no selected measure ends the method with the list empty.
		If InitialItem Is Nothing Then Return
		If InitialItem.DropDownItems Is Nothing Then Return

		If InitialItem.DropDownItems.Count > 0 Then

			For I As Integer = 0 To InitialItem.DropDownItems.Count - 1

				QueryGraph2DAllMember = Nothing

				If InitialItem.DropDownItems.Item(I).Tag IsNot Nothing Then
					' Only entries tagged with a QueryGraph2DAllMember itself, not a subclass,
					' turn into buttons.
					If InitialItem.DropDownItems.Item(I).Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember) Then
						QueryGraph2DAllMember = CType(InitialItem.DropDownItems.Item(I).Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember)
					End If
				End If
				If Not QueryGraph2DAllMember Is Nothing Then

					Button = New C1.Win.C1Ribbon.RibbonButton(QueryGraph2DAllMember.GraphName, Me.ImageList16.Images(colorValue))

					AddHandler Button.Click, AddressOf Me.OnGraphMeasureChanged
					If QueryGraph2DAllMember.IsAllMeasure Then
						' The caption choice affects only what the user sees; the Tag set next
						' holds the same member either way.
						If QueryGraph2DAllMember.CheckAllName = False Then
							Button.Text = "All"
						End If
					End If
					Button.Tag = QueryGraph2DAllMember

					MenuGraph2DSelectedMeasure.Items.Add(Button)
				End If

			Next

			' Icons for SelectedGraphs are applied only when InitialItem had entries, and a
			' Nothing item is skipped by the callee.
			SetMeasureDropDownImages(ActiveMeasureDropDown)

			' Reached whenever InitialItem had entries, even if no entry carried a member and the
			' menu is still empty.
			SetGraph2DSettings(True)

		End If

	End Sub

	#Region " Ribbon Application Menu "

	#Region " Ribbon Application Menu File "

	''' <summary>
	''' The Run item delegates straight to ExecuteCurrentObject, with no check on the active
	''' document here.
	''' </summary>
	Private Sub OnMenuFileRun(ByVal sender As System.Object, ByVal e As System.EventArgs) _
		Handles MenuFileRun.Click

		ExecuteCurrentObject()

	End Sub

	Private Sub OnMenuFileClose(ByVal sender As System.Object, ByVal e As System.EventArgs) _
		Handles MenuFileClose.Click

		' With no active document, or one whose form Tag is Nothing, the command does nothing.
		If DockingManager.ActiveDocument Is Nothing Then Exit Sub
		If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return

		' Each case casts the active document to the named form and calls its OnClose with no
		' sender and empty event arguments, so those handlers must cope with a Nothing sender. A
		' form type not listed here is not closed by this command.
		Select Case DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			' The start page closes through the same route as the query documents.
			Case "GarroTix.CubePlayer.Viewer.FormStartPage" : CType(DockingManager.ActiveDocument, FormStartPage).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" : CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" : CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" : CType(DockingManager.ActiveDocument, FormQueryPrintSource).OnClose(Nothing, EventArgs.Empty)
			' This one type lives outside the viewer namespace and is matched by its own full
			' name.
			Case "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource" : CType(DockingManager.ActiveDocument, GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" : CType(DockingManager.ActiveDocument, FormQueryResultsSource).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" : CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" : CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryHistoryEditorSource" : CType(DockingManager.ActiveDocument, FormQueryHistoryEditorSource).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner" : CType(DockingManager.ActiveDocument, FormABCAnalysisDesigner).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormMDXQuerySource" : CType(DockingManager.ActiveDocument, FormMDXQuerySource).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryTableSubtotals1" : CType(DockingManager.ActiveDocument, FormQueryTableSubtotals1).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormReportViewer" : CType(DockingManager.ActiveDocument, FormReportViewer).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough" : CType(DockingManager.ActiveDocument, FormQueryDrillThrough).OnClose(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryKPIResultsSource" : CType(DockingManager.ActiveDocument, FormQueryKPIResultsSource).OnClose(Nothing, EventArgs.Empty)

		End Select

	End Sub

	#End Region

	#End Region

End Class
End Namespace
