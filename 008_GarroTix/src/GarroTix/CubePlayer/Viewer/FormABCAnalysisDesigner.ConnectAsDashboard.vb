' Turns the current ABC analysis into a private dashboard. The user first picks a document
' direction. The code then builds one group with four panels (A, B, C and Aggregate) and generates
' an MDX query for each panel from the analysis tree. Each query is saved as an editor file in the
' solution's Editors folder and pasted into its panel. Panels whose query cannot be produced are
' removed. The dashboard is then added to the client's temporary dashboards and to the dashboard
' generator control.
#Region " Imports directives "
Imports System
Imports System.Drawing
Imports System.Collections
Imports System.Windows.Forms
Imports System.ComponentModel

Imports GarroTix.Utility.Documents.UserInterface

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Parser.Tables.Mdx

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Tree.Functions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Parser.Functions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SourceDescribers.Functions

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubeEditor
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Parser
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SourceDescribers


Imports C1.Win.C1Chart
Imports GarroTix.ReportingServices
Imports GarroTix.WinForms.Paste
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.CPDock.SPDockingManager
Imports GarroTix.Utility.Documents
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TypeConvertors
Imports GarroTix.MiniGraph
Imports System.Data.SqlClient
Imports GarroTix.DimensionTree

#End Region

Namespace GarroTix.CubePlayer.Viewer

	Partial Public Class FormABCAnalysisDesigner
		Inherits ABCAnalysisResultSource
		Implements ISavableDocument

#Region " Protected Methods "
		''' <summary>
		''' Ends without a message when Tag is not an ABCAnalysisParameter, when no solution is
		''' found, or when the direction dialog is not confirmed.
		''' </summary>
		Protected Overrides Sub OnConnectABCAsDashboard()
			If Me.Tag Is Nothing Then Exit Sub
			' The type test is exact, so an object of a class derived from ABCAnalysisParameter is
			' also rejected here.
			If Me.Tag.GetType Is GetType(ABCAnalysisParameter) = False Then Exit Sub

			Dim _Parameter As ABCAnalysisParameter = CType(Me.Tag, ABCAnalysisParameter)

			Dim Sol As Solution = Me.GetSolution("")
			' Nothing from GetSolution ends the method before the dialog is shown or any file is
			' created.
			If Sol Is Nothing Then Exit Sub

			Dim dialog As New DialogDocumentDirection()
			Dim IsOk As Boolean = False
			Dim DocDirection As QueryDocumentDirection = Nothing
			' The result and direction are read into locals before the dialog is closed and
			' disposed, because the dialog is not used after that.
			dialog.ShowDialog()
			If dialog.DialogOk Then
				IsOk = True
				DocDirection = dialog.Direction
			End If
			dialog.Close()
			dialog.Dispose()
			dialog = Nothing

			' A cancelled dialog leaves the repository untouched, since no file name has been
			' reserved yet.
			If IsOk = False Then Exit Sub

			Dim DashboardFile As String = ""
			Dim CaptionSub As String = "Dashboard"

			Dim DB As QueryDashBoard = Nothing

			Dim ErrorInfo As VirtualErrorInfoBase = Nothing
			' For a parameter named "Sales" the caption becomes "Sales.ABC". It is used as the
			' dashboard name and the friendly name.
			CaptionSub = _Parameter.Name
			CaptionSub += ".ABC"
			' create the group file 
			DashboardFile = HelperClass.GetFileName(FormMain.MainForm.RepositoryDashBoardDirectory, CaptionSub, ".dashboard-cfg", 100000)


			' Change the direction 
			Select Case DocDirection
				' Left and Right are swapped before they reach the dashboard: choosing Left gives
				' a dashboard with Direction Right. Any other direction passes through unchanged.
				Case QueryDocumentDirection.Left
					DocDirection = QueryDocumentDirection.Right
				Case QueryDocumentDirection.Right
					DocDirection = QueryDocumentDirection.Left
			End Select

			' The dashboard file path and the caption are used for the item file and the item
			' name. The item location is the repository dashboard directory, the same folder
			' passed to GetFileName.
			DB = New QueryDashBoard(FormMain.MainForm.SolutionClient)
			DB.Direction = DocDirection
			DB.ItemName = CaptionSub
			DB.ItemFile = DashboardFile
			DB.ItemLocation = FormMain.MainForm.RepositoryDashBoardDirectory

			' There is only one group, so every panel below belongs to it.
			Dim Group As New QueryDashBoardGroup(DB)
			Group.ItemName = "Group 1"
			DB.QueryDashBoardGroups.Add(Group)


			Dim Pane As QueryDashBoardPanel = Nothing

			' create panels 
			Pane = New QueryDashBoardPanel(Group)
			' The order in which the panels are added matters. The loop below picks the MDX
			' segment by position: the first panel gets A, the second B, the third C and the
			' fourth the aggregate.
			Pane.ItemName = "A"
			Group.QueryDashBoardPanels.Add(Pane)

			Pane = New QueryDashBoardPanel(Group)
			Pane.ItemName = "B"
			Group.QueryDashBoardPanels.Add(Pane)

			Pane = New QueryDashBoardPanel(Group)
			Pane.ItemName = "C"
			Group.QueryDashBoardPanels.Add(Pane)

			Pane = New QueryDashBoardPanel(Group)
			Pane.ItemName = "Aggregate"
			Group.QueryDashBoardPanels.Add(Pane)

			' Any exception in this block is reported to the user. If it happens before the dashboard is
			' registered, nothing is added, and editors already created stay in the workspace.
			Try
				' The XML node is built before the validity check. An invalid document exits here,
				' before anything is registered.
				DB.CreateXMLNode()
				If DB.IsValidDocument = False Then Exit Sub

				Dim RemoveList As New ArrayList
				' PanelType counts panels across all groups and is never reset. With the single
				' group above it runs 0 to 3.
				Dim PanelType As Integer = 0
				For Each Group In DB.QueryDashBoardGroups
					If Not Group.QueryDashBoardPanels Is Nothing Then
						If Group.QueryDashBoardPanels.Count > 0 Then

							For Each Pane In Group.QueryDashBoardPanels
								Dim MdxScript As String = String.Empty
								Dim Editor As QueryEditor = Nothing

								Select Case PanelType
									Case 0

										' The A segment is built from the column and where
										' clauses, the drilldown member and level, the measure,
										' the cube and the member limit. An empty result skips
										' editor creation, so Editor stays Nothing and the panel
										' is queued for removal.
										MdxScript = ABCAnalysisTableSource.ABCAnalysisSummary.GetMdxSegement_A_ABC(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
										If MdxScript.Equals(String.Empty) = False Then
											' Optimize MDX Command 
											Dim EditorFolder As String = ""
											Dim EditorFile As String = ""
											Dim EditorName As String = ""
											MdxScript = CommonRoutines.OptimizeMdxCommand(MdxScript)
											' For a project location Proj and a solution Sol, the
											' file becomes Proj\Sol\Editors\A.editor-cfg.
											EditorFolder = Sol.Project.ItemLocation + "\" + Sol.ItemName + "\" + "Editors"
											EditorName = "A"
											' The editor file is named after the editor, as the
											' solution reads it back, so each panel has its own.
											EditorFile = EditorFolder + "\" + EditorName + ".editor-cfg"
											' ErrorInfo is reset before each creation so that a
											' previous panel's error is not carried into this
											' call.
											ErrorInfo = Nothing
											Editor = Me.CreateQueryFile(Sol, EditorFile, EditorName, MdxScript, ErrorInfo)
										End If

									Case 1
										MdxScript = ""
										MdxScript = ABCAnalysisTableSource.ABCAnalysisSummary.GetMdxSegement_B_ABC(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
										If MdxScript.Equals(String.Empty) = False Then
											' Optimize MDX Command 
											Dim EditorFolder As String = ""
											Dim EditorFile As String = ""
											Dim EditorName As String = ""
											MdxScript = CommonRoutines.OptimizeMdxCommand(MdxScript)
											EditorFolder = Sol.Project.ItemLocation + "\" + Sol.ItemName + "\" + "Editors"
											EditorName = "B"
											EditorFile = EditorFolder + "\" + EditorName + ".editor-cfg"
											ErrorInfo = Nothing
											Editor = Me.CreateQueryFile(Sol, EditorFile, EditorName, MdxScript, ErrorInfo)
										End If
									Case 2
										MdxScript = ""
										MdxScript = ABCAnalysisTableSource.ABCAnalysisSummary.GetMdxSegement_C_ABC(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
										If MdxScript.Equals(String.Empty) = False Then
											' Optimize MDX Command 
											Dim EditorFolder As String = ""
											Dim EditorFile As String = ""
											Dim EditorName As String = ""
											MdxScript = CommonRoutines.OptimizeMdxCommand(MdxScript)
											EditorFolder = Sol.Project.ItemLocation + "\" + Sol.ItemName + "\" + "Editors"
											EditorName = "C"
											EditorFile = EditorFolder + "\" + EditorName + ".editor-cfg"
											ErrorInfo = Nothing
											Editor = Me.CreateQueryFile(Sol, EditorFile, EditorName, MdxScript, ErrorInfo)
										End If
									Case 3
										MdxScript = ""
										' Only the aggregate segment also receives the drilldown
										' hierarchy.
										MdxScript = ABCAnalysisTableSource.ABCAnalysisSummary.GetMdxSegement_Aggregate_ABC(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.DrilldownHierarchy, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
										If MdxScript.Equals(String.Empty) = False Then
											' Optimize MDX Command 
											Dim EditorFolder As String = ""
											Dim EditorFile As String = ""
											Dim EditorName As String = ""
											MdxScript = CommonRoutines.OptimizeMdxCommand(MdxScript)
											EditorFolder = Sol.Project.ItemLocation + "\" + Sol.ItemName + "\" + "Editors"
											' The aggregate editor is named ABC.Aggregate while
											' its panel was created as Aggregate. The rename below
											' gives the panel the editor's name.
											EditorName = "ABC.Aggregate"
											EditorFile = EditorFolder + "\" + EditorName + ".editor-cfg"
											ErrorInfo = Nothing
											Editor = Me.CreateQueryFile(Sol, EditorFile, EditorName, MdxScript, ErrorInfo)
										End If
								End Select
								' Editor is Nothing when the MDX was empty or when CreateQueryFile
								' returned no editor. Such panels are collected and removed after
								' the loop.
								If Editor Is Nothing = False Then
									' Attach the editor to the SolutionClient.ProjectQueries 
									Me.AddQueryEditorToWorkspace(Editor)

									' The pasted script is the optimized MDX, the same text that
									' was written to the editor file.
									Pane.Paste(Editor, MdxScript, False)

									Select Case PanelType
										Case 0
											' Renaming with the editor's name keeps each panel
											' name matched to its editor file. The rename reuses
											' the ErrorInfo left by CreateQueryFile.
											DB.RenameQueryDocumentPanel(Pane, "A", ErrorInfo, False)

										Case 1
											DB.RenameQueryDocumentPanel(Pane, "B", ErrorInfo, False)
										Case 2
											DB.RenameQueryDocumentPanel(Pane, "C", ErrorInfo, False)
										Case 3
											DB.RenameQueryDocumentPanel(Pane, "ABC.Aggregate", ErrorInfo, False)
									End Select
								Else


									' Remove it from the list 
									RemoveList.Add(Pane)
								End If
								' The counter advances for removed panels too, so each later panel
								' still maps to its own segment.
								PanelType += 1
							Next

							' Removal waits until the enumeration of the group's panel list has
							' finished. A failure to unregister one panel is swallowed so that the
							' remaining panels are still processed.
							If RemoveList.Count > 0 Then
								Dim obj As Object
								For Each obj In RemoveList
									' Only exact QueryDashBoardPanel entries are unregistered.
									' RemoveList holds nothing else.
									If obj.GetType Is GetType(QueryDashBoardPanel) Then
										Pane = CType(obj, QueryDashBoardPanel)
										Try
											ErrorInfo = Nothing
											Group.UnRegisterQueryLayoutPanel(Pane, ErrorInfo, True)
										Catch Ex As Exception
										End Try
									End If
								Next
							End If
						End If
					End If
				Next

				' Add the Node to the Repository 
				DB.Type = DashBoardType.Private

				' The friendly name equals the caption, for example Sales.ABC.
				DB.FriendlyName = CaptionSub

				' Add a New Pane 
				FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(DB)
				' The dashboard is added to the temporary list first and then to the generator
				' control.
				FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.AddQueryDashBoard(DB, True)

			Catch ex As Exception
				' Only the exception message is shown. Editors already added to the workspace stay
				' there.
				MessageBox.Show(ex.Message)
			End Try
		End Sub

#End Region
	End Class
End Namespace
