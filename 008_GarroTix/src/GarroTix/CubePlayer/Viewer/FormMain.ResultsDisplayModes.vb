' Routes the main window's table "results display" menu commands to whichever docked document is
' currently active. Every handler follows the same steps. It returns early when no document is
' active or the active form has no Tag. It then calls ResetGrid on
' ActiveCubePlayerResultsTableSource if that is set. Finally it picks a target by the active
' form's full type name and calls that form's matching OnTableShowAs method with a Nothing sender
' and EventArgs.Empty. After the two static report forms switch mode, the mini graph menu is
' rebuilt. The only shared state is the docking manager's active document and
' ActiveCubePlayerResultsTableSource, and the grid reset always happens before the mode switch.
Option Strict Off
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO.Path
Imports System.Windows
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Preview
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports GarroTix.Utility
Imports GarroTix.Forms
Imports GarroTix.Utility.Forms
Imports GarroTix.Utility.Connections
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.Collections
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common.Xml
Imports GarroTix.ServiceProcess
Imports GarroTix.ReportingServices
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Help
Imports GarroTix.Connectors.MSOlap80.Common
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Functions
Imports GarroTix.Connectors.MSOlap80.Interop.Adomd
Imports GarroTix.Connectors.MSOlap80.Interop.Adomd.ADODB
Imports GarroTix.Connectors.MSOlap80.Interop.Adomd.Excel
Imports GarroTix.Connectors.MSOlap80.Interop.Adomd.Solution
Imports GarroTix.Connectors.MSOlap80.Interop.Adomd.Parse
Imports GarroTix.Connectors.MSOlap80.Interop.Adomd.Query
Imports GarroTix.Connectors.MSOlap80.Interop.Adomd.Report
Imports GarroTix.Connectors.MSOlap80.Interop.Adomd.Slice
Imports GarroTix.Connectors.MSOlap80.Interop.Repository
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.Adomd
Imports GarroTix.Forms.MSOlap80.AdomdControlBase

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
	Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region " Declares "
#End Region

	''' <summary>
	''' Switches the active document's table to the average view. The two guard clauses make the
	''' menu item a silent no-op until a document is both open and tagged.
	''' </summary>
	Private Sub OnMenuTableResultsDisplayAverage(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplayAverage.Click
		' The following check dereferences ActiveDocument.DockHandler.Form, so this null test must
		' come first or an empty workspace would throw on click.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Exit Sub
		End If
		' A form whose Tag was never set is left alone; neither the grid reset nor the mode switch
		' runs for it.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Exit Sub
		End If

		' The reset is independent of which form type is active and runs even when the later
		' Select matches no case. When ActiveCubePlayerResultsTableSource is Nothing, the reset is
		' simply skipped and the dispatch below still runs.
		If (Not ActiveCubePlayerResultsTableSource Is Nothing) Then
			' 20090521 Added
			ActiveCubePlayerResultsTableSource.ResetGrid()
		End If

		' Dispatch compares the runtime type's full name as a string. A form class that is
		' renamed, moved to another namespace or subclassed no longer matches any case, and
		' because there is no Case Else, the click then does nothing and reports no error.
		Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsAverage(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsAverage(Nothing, EventArgs.Empty)
			' The print source form is matched by an empty case, so it deliberately receives no
			' display-mode change; this also keeps it from reaching any other branch.
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsAverage(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnTableShowAsAverage(Nothing, EventArgs.Empty)
				' The static report forms get their mini graph menu rebuilt after the mode switch.
				' Any exception is swallowed, so a failure here never interrupts the display
				' change that has already been applied.
				Try : InitializeMiniGraphMenu() : Catch ex As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableShowAsAverage(Nothing, EventArgs.Empty)
				' Same rebuild for the multi-source static report; the separate exception variable
				' name only avoids a clash with ex in the same Select block.
				Try : InitializeMiniGraphMenu() : Catch ex2 As Exception : End Try
			' Drill-through documents support the average view, unlike the difference, rank and
			' sums-right handlers, which have no case for this form.
			Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
				CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough).OnTableShowAsAverage(Nothing, EventArgs.Empty)
		End Select

	End Sub

	''' <summary>
	''' Switches the active table to the difference view, using the same guards and reset as the
	''' average handler.
	''' </summary>
	Private Sub OnMenuTableResultsDisplayDifference(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplayDifference.Click
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Exit Sub
		End If
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Exit Sub
		End If

		If (Not ActiveCubePlayerResultsTableSource Is Nothing) Then
			' 20090521 Added
			ActiveCubePlayerResultsTableSource.ResetGrid()
		End If

		' There is no drill-through case here, so a drill-through document falls through with no
		' change, although its grid has already been reset above.
		Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsDifference(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsDifference(Nothing, EventArgs.Empty)
			' An empty case again means the print source form ignores this command.
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsDifference(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnTableShowAsDifference(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableShowAsDifference(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex2 As Exception : End Try
		End Select

	End Sub

	''' <summary>
	''' Switches the active table to the max/min view. Its case list is the same as the average
	''' handler's, drill-through included.
	''' </summary>
	Private Sub OnMenuTableResultsDisplayMaxMin(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplayMaxMin.Click
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Exit Sub
		End If
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Exit Sub
		End If

		' The reset precedes the switch so the max/min view is applied to a freshly reset grid
		' rather than layered on the previous mode.
		If (Not ActiveCubePlayerResultsTableSource Is Nothing) Then
			' 20090521 Added
			ActiveCubePlayerResultsTableSource.ResetGrid()
		End If

		' The cast below targets ActiveDocument itself, while the match is made on
		' DockHandler.Form, so both must refer to the same form instance for the cast to succeed.
		Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsMaxMin(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsMaxMin(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsMaxMin(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnTableShowAsMaxMin(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableShowAsMaxMin(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex2 As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
				CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough).OnTableShowAsMaxMin(Nothing, EventArgs.Empty)
		End Select

	End Sub

	''' <summary>
	''' Switches the active table to the percent-of-series view. It handles the same forms as the
	''' average and max/min handlers.
	''' </summary>
	Private Sub OnMenuTableResultsDisplayPercentSeries(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplayPercentSeries.Click
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Exit Sub
		End If
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Exit Sub
		End If

		If (Not ActiveCubePlayerResultsTableSource Is Nothing) Then
			' 20090521 Added
			ActiveCubePlayerResultsTableSource.ResetGrid()
		End If

		' Six form types receive the call, the print source is matched and ignored, and any other
		' type falls through untouched.
		Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsPercentSeries(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsPercentSeries(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsPercentSeries(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnTableShowAsPercentSeries(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableShowAsPercentSeries(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex2 As Exception : End Try
			' Drill-through documents take part in the percent-series view.
			Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
				CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough).OnTableShowAsPercentSeries(Nothing, EventArgs.Empty)
		End Select

	End Sub

	''' <summary>
	''' Switches the active table to the percent-of-set view, dispatching to the same set of forms
	''' as percent-series.
	''' </summary>
	Private Sub OnMenuTableResultsDisplayPercentSet(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplayPercentSet.Click
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Exit Sub
		End If
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Exit Sub
		End If

		If (Not ActiveCubePlayerResultsTableSource Is Nothing) Then
			' 20090521 Added
			ActiveCubePlayerResultsTableSource.ResetGrid()
		End If

		' For example, an active FormQueryResultsSource runs the guards, the reset, and then
		' OnTableShowAsPercentSet. The mini graph rebuild is skipped because only the two static
		' report cases call it.
		Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsPercentSet(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsPercentSet(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsPercentSet(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnTableShowAsPercentSet(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableShowAsPercentSet(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex2 As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
				CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough).OnTableShowAsPercentSet(Nothing, EventArgs.Empty)
		End Select

	End Sub

	''' <summary>
	''' Despite the menu name, this restores the normal view by calling OnTableShowAsNormal on the
	''' target form. It is the way back from any of the other display modes.
	''' </summary>
	Private Sub OnMenuTableResultsDisplayQueryResults(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplayQueryResults.Click
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Exit Sub
		End If
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Exit Sub
		End If

		' The grid is reset here too, so returning to the normal view starts from a cleared grid.
		If (Not ActiveCubePlayerResultsTableSource Is Nothing) Then
			' 20090521 Added
			ActiveCubePlayerResultsTableSource.ResetGrid()
		End If

		Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsNormal(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsNormal(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsNormal(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnTableShowAsNormal(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableShowAsNormal(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex2 As Exception : End Try
			' Drill-through documents can be returned to the normal view.
			Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
				CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough).OnTableShowAsNormal(Nothing, EventArgs.Empty)
		End Select

	End Sub

	''' <summary>
	''' Switches the active table to the rank view. As with difference, there is no drill-through
	''' case, so such documents are only reset.
	''' </summary>
	Private Sub OnMenuTableResultsDisplayRank(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplayRank.Click
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Exit Sub
		End If
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Exit Sub
		End If

		If (Not ActiveCubePlayerResultsTableSource Is Nothing) Then
			' 20090521 Added
			ActiveCubePlayerResultsTableSource.ResetGrid()
		End If

		' Forms not listed, including drill-through, reach no branch; the print source is named
		' only to be skipped.
		Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsRank(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsRank(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsRank(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnTableShowAsRank(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableShowAsRank(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex2 As Exception : End Try
		End Select

	End Sub

	''' <summary>
	''' Switches the active table to the sums-right view. Unlike every other handler in this class,
	''' it names neither the print source nor drill-through forms, and both simply fall through with
	''' no effect.
	''' </summary>
	Private Sub OnMenuTableResultsDisplaySumsRight(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplaySumsRight.Click
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Exit Sub
		End If
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Exit Sub
		End If

		' The reset still runs for print source and drill-through documents even though no
		' sums-right call follows for them.
		If (Not ActiveCubePlayerResultsTableSource Is Nothing) Then
			' 20090521 Added
			ActiveCubePlayerResultsTableSource.ResetGrid()
		End If

		' Only five form types are dispatched here: dashboard, designer, results and the two
		' static report forms.
		Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsSumsRight(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsSumsRight(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsSumsRight(Nothing, EventArgs.Empty)
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnTableShowAsSumsRight(Nothing, EventArgs.Empty)
				' Mini graph refresh for the single-source static report after sums-right;
				' failures are ignored as in the other handlers.
				Try : InitializeMiniGraphMenu() : Catch ex As Exception : End Try
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableShowAsSumsRight(Nothing, EventArgs.Empty)
				Try : InitializeMiniGraphMenu() : Catch ex2 As Exception : End Try
		End Select

	End Sub


End Class
End Namespace
