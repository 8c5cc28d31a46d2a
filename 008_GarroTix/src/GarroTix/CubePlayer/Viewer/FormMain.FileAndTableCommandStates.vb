Imports Microsoft.Win32

Imports System.Drawing.Printing

Imports GarroTix.Utility
Imports GarroTix.MiniGraph
Imports GarroTix.CP3
Imports GarroTix.DockingManager
Imports GarroTix.CP3.Expressions
Imports GarroTix.CP3.Expressions.Serialization
Imports GarroTix.AdomdConstants
Imports GarroTix.AdomdConstants.Constants
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.CommonDefinitions
Imports GarroTix.FileLibrary
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.InteropAdomd.Solution
Imports C1.Win.C1FlexGridPrintable
Imports GarroTix.Common.Tooltips


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
	Inherits MainFormBase
	Implements ILocalization
	Implements GarroTix.Orion.Applications.IApplication
	Implements GarroTix.Orion.Core.IParticle

#Region " Methods "

	''' <summary>
	''' Returns whether the active document has its table display enabled, for the dashboard,
	''' designer and results forms only. Every helper in this region needs a non-Nothing
	''' ActiveDocument whose form has a Tag, and answers False otherwise.
	''' </summary>
	Private Function IsSaveAsStaticReportEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		' Select Case True with GetType(...) Is compares exact types. A form derived from one of
		' these classes falls to Case Else and returns False.
		Select Case True
			Case GetType(FormQueryDashboardSource) Is Me.DockingManager.ActiveDocument.DockHandler.Form.GetType()
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryMultiResultsSource).IsTableDisplayEnabled

			Case GetType(FormQueryDesignerSource) Is Me.DockingManager.ActiveDocument.DockHandler.Form.GetType()
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource), GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).IsTableDisplayEnabled

			Case GetType(FormQueryResultsSource) Is Me.DockingManager.ActiveDocument.DockHandler.Form.GetType()
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource), FormQueryResultsSource).IsTableDisplayEnabled

			' A drill-through document matches here but runs nothing, so the function returns the
			' Boolean default, False.
			Case GetType(FormQueryDrillThrough) Is Me.DockingManager.ActiveDocument.DockHandler.Form.GetType()

			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Save as MDX is enabled for an MDX query form, a drill-through form, or any document for
	''' which the static-report check passes.
	''' </summary>
	Private Function IsSaveAsMDXEnabled() As Boolean
		Dim CheckIsSaveAsMDXEnabled As Boolean = False
		Dim IsFormMDXQuerySource As Boolean = False
		Dim b As Boolean = True
		' The static-report result is computed even when there is no active form, but it is used
		' only when HasActiveForm is True. Without an active form the function returns False.
		b = IsSaveAsStaticReportEnabled()

		If Me.DockingManager.HasActiveForm = True Then
			IsFormMDXQuerySource = Me.DockingManager.ActiveForm.GetType Is GetType(FormMDXQuerySource)
			CheckIsSaveAsMDXEnabled = b Or IsFormMDXQuerySource
		End If
		If Me.DockingManager.HasActiveForm = True Then
			' A drill-through form always enables Save as MDX, whatever the static-report result
			' was.
			If Me.DockingManager.ActiveForm.GetType Is GetType(FormQueryDrillThrough) = True Then
				Return True
			End If
		End If
		Return CheckIsSaveAsMDXEnabled
	End Function

	Private Function IsSavedEnabled() As Boolean
		If DCWorkspaceExplorer Is Nothing = False Then
			If DCWorkspaceExplorer.LabelCreateDashBoard Is Nothing = False Then
				' The create-dashboard label is disabled before either guard below, so it stays
				' disabled whenever there is no active document, no Tag, or the active document is
				' not a dashboard. Moving this line after the guards would leave it enabled from
				' an earlier call.
				DCWorkspaceExplorer.LabelCreateDashBoard.Enabled = False
			End If
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If


		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		'If the Active Document is kind of FormQueryDashboardSource it has Save As Dashboard menu item when it is enabled.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType() Is GetType(FormQueryDashboardSource) Then
			If DCWorkspaceExplorer Is Nothing = False Then
				If DCWorkspaceExplorer.LabelCreateDashBoard Is Nothing = False Then
					DCWorkspaceExplorer.LabelCreateDashBoard.Enabled = True
				End If
			End If
		End If


		Select Case True
			' Only the two print-source form types disable Save. Every other document with a Tag,
			' including drill-through, returns True.
			Case GetType(FormQueryPrintSource) Is Me.DockingManager.ActiveDocument.DockHandler.Form.GetType
				Return False


			Case GetType(FormQueryDrillThrough) Is Me.DockingManager.ActiveDocument.DockHandler.Form.GetType()
				Return True


			Case GetType(QueryContextPrintSource) Is Me.DockingManager.ActiveDocument.DockHandler.Form.GetType()
				Return False

			Case Else
				Return True
		End Select
	End Function

	''' <summary>
	''' The active-document guards run first, so Save All stays off while no tagged document is
	''' active, even if other documents are open.
	''' </summary>
	Private Function IsSavedAllEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		Dim IsSaveAllEnabled As Boolean = False
		' This loop scans every open document, not only the active one. Any single document of a
		' listed type enables Save All, and the first hit ends the scan. With no open documents it
		' returns False, even though the active-document guards above passed.
		For Each UDockedDocument As DockContent In Me.DockingManager.Documents
			Select Case True
				' Each Case compares exact runtime types with Is, so a subclass of a listed form
				' does not match and does not enable Save All.
				Case GetType(FormStartPage) Is UDockedDocument.GetType()
					IsSaveAllEnabled = True

					Exit For                         'you should leave the for each loop
				Case GetType(FormQueryDashboardSource) Is UDockedDocument.GetType()
					IsSaveAllEnabled = True

					Exit For

				Case GetType(FormQueryDesignerSource) Is UDockedDocument.GetType()
					IsSaveAllEnabled = True

					Exit For

				Case GetType(FormQueryResultsSource) Is UDockedDocument.GetType()
					IsSaveAllEnabled = True

					Exit For

				Case GetType(FormQueryStaticReportSingleSource) Is UDockedDocument.GetType()
					IsSaveAllEnabled = True

					Exit For

				Case GetType(FormQueryStaticReportMultiSource) Is UDockedDocument.GetType()
					IsSaveAllEnabled = True

					Exit For

				Case GetType(FormABCAnalysisDesigner) Is UDockedDocument.GetType()
					IsSaveAllEnabled = True

					Exit For
				Case GetType(FormMDXQuerySource) Is UDockedDocument.GetType()
					IsSaveAllEnabled = True

					Exit For

			End Select
		Next
		Return IsSaveAllEnabled


	End Function

	''' <summary>
	''' Close and Close All share the same rule: an active document whose form carries a Tag.
	''' </summary>
	Private Function IsCloseEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If
		Return True
	End Function

	Private Function IsCloseAllEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Report group commands apply only to the start page.
	''' </summary>
	Private Function IsReportGroupEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If
		Dim ActiveDocumentFormName As String
		' Matching on GetType().FullName ties this check to the exact namespace and class name.
		' Renaming or moving FormStartPage turns this off without any compile error.
		ActiveDocumentFormName = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
		Select Case ActiveDocumentFormName

			Case "GarroTix.CubePlayer.Viewer.FormStartPage"
				Return True
			Case Else
				Return False
		End Select
	End Function

	Public ReadOnly Property IsRemoveGroupEnabled() As Boolean
		Get
			Dim isRemoveGroupEnable As Boolean = True
			'Before the DockingManager.HasActiveDocument check you have to make sure that 
			'dock manager hasn't got the active document and is currently closing.
			If Me.DockingManager.ActiveDocument Is Nothing Then
				Return False
			End If

			'Before the DockingManager.HasActiveDocument check you have to make sure that 
			'dock manager hasn't got the TAG property so no action can be performed.
			If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
				Return False
			End If

			Select Case True
				Case GetType(FormQueryDashboardSource) Is Me.DockingManager.ActiveDocument.DockHandler.Form.GetType() = isRemoveGroupEnable
					' This is a dashboard-only command. It delegates to the dashboard form's own
					' flag, and every other document type returns False.
					Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryDashboardSource).IsRemoveGroupEnabled
				Case Else
					Return False
			End Select
		End Get
	End Property

	Public ReadOnly Property IsRemovePanelEnabled() As Boolean
		Get
			Dim isRemovePanelEnable As Boolean = True
			'Before the DockingManager.HasActiveDocument check you have to make sure that 
			'dock manager hasn't got the active document and is currently closing.
			If Me.DockingManager.ActiveDocument Is Nothing Then
				Return False
			End If

			'Before the DockingManager.HasActiveDocument check you have to make sure that 
			'dock manager hasn't got the TAG property so no action can be performed.
			If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
				Return False
			End If

			Select Case True
				Case GetType(FormQueryDashboardSource) Is Me.DockingManager.ActiveDocument.DockHandler.Form.GetType() = isRemovePanelEnable
					' This is a dashboard-only command, like remove group. The panel flag comes
					' from the dashboard form, and every other type returns False.
					Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryDashboardSource).IsRemovePanelEnabled
				Case Else
					Return False
			End Select
		End Get
	End Property


	''' <summary>
	''' Group and panel commands apply only to a dashboard that already holds a panel.
	''' </summary>
	Private Function IsGroupPanelEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		Dim ActiveDocumentFormName As String
		' This is a string match on the full type name, so the names in each Case must follow any
		' rename of these forms.
		ActiveDocumentFormName = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
		Select Case ActiveDocumentFormName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				' A dashboard enables group and panel commands only once it has at least one smart
				' panel, that is, when FirstSmartPanel is not Nothing.
				Return Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryMultiResultsSource).FirstSmartPanel Is Nothing
			' The multi-source static report matches here but runs nothing, so it falls out to the
			' final Return False.
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"

			Case Else
		End Select
		Return False
	End Function

	Private Function IsTableExceptionEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		Dim activeDocumentFormName As String
		activeDocumentFormName = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
		Select Case activeDocumentFormName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryMultiResultsSource).IsTableExceptionEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource), GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).IsTableExceptionEnabled
			' VB does not fall through between Case blocks, so a print-source document matches
			' here, runs nothing, and returns False at the end. It never reaches the
			' results-source branch below.
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource), FormQueryResultsSource).IsTableExceptionEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource), FormQueryStaticReportSingleSource).IsTableExceptionEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource), FormQueryStaticReportMultiSource).IsTableExceptionEnabled


			' Drill-through documents take part in exceptions here, but they are absent from
			' IsTableDisplayEnabled, so those two commands can differ for the same document.
			Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough), FormQueryDrillThrough).IsTableExceptionEnabled
		End Select
		Return False
	End Function

	Private Function IsTableDisplayEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		Dim ActiveDocumentFormName As String
		ActiveDocumentFormName = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
		Select Case ActiveDocumentFormName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryMultiResultsSource).IsTableDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource), GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).IsTableDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"


				Return False

			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource), FormQueryResultsSource).IsTableDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource), FormQueryStaticReportSingleSource).IsTableDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource), FormQueryStaticReportMultiSource).IsTableDisplayEnabled
		End Select
		Return False
	End Function

	Private Function IsTableFullDisplayEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		Dim ActiveDocumentFormName As String
		ActiveDocumentFormName = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
		' Static reports are asked for IsTableFullDisplayEnabled. The dashboard, designer and
		' results forms answer with their plain IsTableDisplayEnabled, so for them full display
		' follows table display.
		Select Case ActiveDocumentFormName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryMultiResultsSource).IsTableDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource), GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).IsTableDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource), FormQueryResultsSource).IsTableDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource), FormQueryStaticReportSingleSource).IsTableFullDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource), FormQueryStaticReportMultiSource).IsTableFullDisplayEnabled
		End Select
		Return False
	End Function

	''' <summary>
	''' Subtotals need the table shown with measures on the default axis. The final answer comes
	''' from the form's axis-change flag.
	''' </summary>
	Private Function IsTableSubTotalsEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		Dim ActiveDocumentFormName As String
		ActiveDocumentFormName = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
		Select Case ActiveDocumentFormName
			' All three conditions must hold for the nested Ifs: table display enabled, measures
			' on the default axis position, and the form's IsTableChangeAxesEnabled. Any other
			' combination drops out of the Select and returns False.
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				If CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryMultiResultsSource).IsTableDisplayEnabled = True Then
					' The measures axis is read only after display is confirmed enabled. CType
					' throws InvalidCastException if CubePlayerResultsTableSource is not
					' convertible to CubePlayerTableSource, so the result source type must match
					' this cast.
					If CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.MeasuresAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then

						Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryMultiResultsSource).IsTableChangeAxesEnabled
					End If
				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				If CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource), GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).IsTableDisplayEnabled = True Then
					If CType(CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource), GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.MeasuresAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then

						Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource), GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).IsTableChangeAxesEnabled
					End If

				End If

			' A print-source document matches here and runs nothing, so subtotals are always off
			' for it.
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"

			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				If CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource), FormQueryResultsSource).IsTableDisplayEnabled = True Then
					If CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.MeasuresAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then
						Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource), FormQueryResultsSource).IsTableChangeAxesEnabled
					End If

				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				If CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource), FormQueryStaticReportSingleSource).IsTableDisplayEnabled = True Then
					' Static reports keep the axis position on
					' CubePlayerStaticReportBaseSource.QueryStaticResult.MeasureAxisPosition, with
					' singular "Measure", not on QueryTableResult. Keep this cast in step with the
					' source type the static report forms use.
					If CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.MeasureAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then
						Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource), FormQueryStaticReportSingleSource).IsTableChangeAxesEnabled
					End If

				End If

			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				If CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource), FormQueryStaticReportMultiSource).IsTableDisplayEnabled = True Then
					If CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.MeasureAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then
						Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource), FormQueryStaticReportMultiSource).IsTableChangeAxesEnabled
					End If

				End If

		End Select
		Return False
	End Function

	Private Function IsTableShowAsEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		Dim ActiveDocumentFormName As String
		ActiveDocumentFormName = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
		Select Case ActiveDocumentFormName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryMultiResultsSource).IsTableShowAsEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource), GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).IsTableShowAsEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource), FormQueryResultsSource).IsTableShowAsEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource), FormQueryStaticReportSingleSource).IsTableShowAsEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource), FormQueryStaticReportMultiSource).IsTableShowAsEnabled
			' Unlike table display and add-dimension, show-as is also answered by a drill-through
			' document.
			Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough), FormQueryDrillThrough).IsTableShowAsEnabled
		End Select
		Return False
	End Function


	''' <summary>
	''' This helper is True only for an active drill-through document, as gated below.
	''' </summary>
	Private Function IsDrillThrough() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		Dim ActiveDocumentFormName As String
		ActiveDocumentFormName = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
		Select Case ActiveDocumentFormName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"


				Return False

			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"

				Return False

			' A print source ends the Select here without reaching the results-source Case, and
			' returns False at the end.
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"


				Return False
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"

				Return False

			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"

				Return False

			' Only a drill-through document can return True. The value returned is that form's
			' IsTableShowAsEnabled, so a drill-through whose show-as is off also gives False.
			Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough), FormQueryDrillThrough).IsTableShowAsEnabled
		End Select
		Return False
	End Function

	Private Function IsTableAddCubeDimensionEnabled() As Boolean
		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the active document and is currently closing.
		If Me.DockingManager.ActiveDocument Is Nothing Then
			Return False
		End If

		'Before the DockingManager.HasActiveDocument check you have to make sure that 
		'dock manager hasn't got the TAG property so no action can be performed.
		If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
			Return False
		End If

		Dim ActiveDocumentFormName As String
		ActiveDocumentFormName = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
		Select Case ActiveDocumentFormName
			Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryMultiResultsSource).IsTableDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource), GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).IsTableDisplayEnabled
			' Print-source and both static-report types have empty Cases. They fall to Return
			' False, so adding dimensions is offered only for dashboard, designer and results
			' documents with table display enabled.
			Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
				Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource), FormQueryResultsSource).IsTableDisplayEnabled
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
			Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
		End Select
		Return False
	End Function

#End Region


End Class
End Namespace
