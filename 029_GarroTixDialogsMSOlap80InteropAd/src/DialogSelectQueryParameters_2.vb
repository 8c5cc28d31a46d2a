' Holds the dialog's query parameters, language and culture state, and its disposal logic. When
' disposing, it releases the component container, the grid, then the finder, editors and tab
' control, and clears the data source, with base disposal always running last.
Option Strict On
Option Explicit On

Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.Constants


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DialogSelectQueryParameters_2
	Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
	Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

	Private components As System.ComponentModel.IContainer

	Private mvarQueryParameters As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameters

	Dim lastSelectedLevel As String
	Dim zadnjiProcesiraniParametar As String
	Dim initDone As Boolean

	Dim mvarSelectedLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum
	Dim mvarCulture As System.Globalization.CultureInfo
	Private showMdxTab As Boolean
	Private selectedParamName As String

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If

			If disposing Then
				grid.Clear()
				grid.Dispose()

				' Each control is disposed only if it isn't already, then the field is set to
				' Nothing so a later Dispose call skips it.
				If elementFinder IsNot Nothing Then
					If elementFinder.IsDisposed = False Then
						elementFinder.Dispose()
					End If
					elementFinder = Nothing
				End If

				If elementEditor IsNot Nothing Then
					If elementEditor.IsDisposed = False Then
						elementEditor.Dispose()
					End If
					elementEditor = Nothing
				End If

				If MdxQueryEditor IsNot Nothing Then
					If MdxQueryEditor.IsDisposed = False Then
						MdxQueryEditor.Dispose()
					End If
					MdxQueryEditor = Nothing
				End If

				If tabMain IsNot Nothing Then
					If tabMain.IsDisposed = False Then
						tabMain.Dispose()
					End If
					tabMain = Nothing
				End If

				' The data source is emptied and released but not disposed.
				If dataSource IsNot Nothing Then
					dataSource.Clear()
					dataSource = Nothing
				End If
			End If

		Finally
			' Running this in Finally means the base form still disposes even if releasing a child
			' control throws.
			MyBase.Dispose(disposing)
		End Try
	End Sub

End Class
