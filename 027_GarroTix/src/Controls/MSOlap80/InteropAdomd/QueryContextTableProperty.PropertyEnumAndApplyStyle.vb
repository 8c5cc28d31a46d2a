' Declares the property identifiers and change delegate for the table property control, and pushes
' an edited grid cell style back into the live table result and the stored table style.
' ApplayStyle copies the edited style onto the style held in a tree node, updates header trim
' lengths, repaints headers only when a length changed, then records the style string.
' ApplayStyleHotFix spreads a DataStyle edit to every per-measure and maximum/minimum style in the
' grid, or stores a single measure's style, then re-registers the measure styles.
Option Strict On
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryContextTableProperty
	Inherits System.Windows.Forms.UserControl
	Implements ILocalization

#Region "Declarations"

	''' <summary>
	''' Each value names the property a PropertyChangeHandler reports as changed.
	''' </summary>
	Public Enum PropertyEnum
		RowHeaderStyle
		ColumnHeaderStyle
		DataStyle

		ExtraRowHeaderStyle
		ExtraColumnHeaderStyle
		EmptyHeaderStyle
		EmptyDataStyle

		SumsBottomStyle
		SumsRightStyle
		SumsRightBottomStyle

		PercentInSetBottomStyle
		PercentInSetRightStyle
		PercentInSetRightBottomStyle

		PercentInSeriesBottomStyle
		PercentInSeriesRightStyle
		PercentInSeriesRightBottomStyle

		AverageBottomStyle
		AverageRightStyle
		AverageRightBottomStyle

		RankBottomStyle
		RankRightStyle
		RankRightBottomStyle

		DifferenceBottomStyle
		DifferenceRightStyle
		DifferenceRightBottomStyle

		MaxStyle
		MinStyle

		DefaultStyle
		SaveStyle
		LoadStyle

		ImportLocal
		ImportMaster
	End Enum

	'calling object, identifies which property changed, changed property returned as ByRef
	Public Delegate Sub PropertyChangeHandler(ByVal MySender As QueryContextTableProperty, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

#End Region

	''' <summary>
	''' ApplayStyle to all measures if is need for all data style
	''' </summary>
	Private Sub ApplayStyleHotFix(ByVal style As C1.Win.C1FlexGrid.CellStyle)
		' Only a style named exactly "DataStyle" fans out to all measures, a name containing
		' "_MeasureStyle" updates one measure, and any other name does nothing here.
		If style.Name = "DataStyle" Then

			Dim hasMeasureStyles = False
			'Update all measures if need
			For Each c As C1.Win.C1FlexGrid.CellStyle In mvarIQueryGridSyle.GridQueryControl.Styles
				Dim styleName = c.Name
				' Stripping the suffixes gives the measure caption, e.g. "Sales_MAXIMUM" becomes
				' "Sales". Grid styles without these suffixes stay unchanged and are skipped by
				' the comparison below.
				Dim measureName = styleName.Replace("_MAXIMUM", "").Replace("_MINIMUM", "").Replace("_MeasureStyle", "")
				' This is reset for every style, so it describes only the current name:
				' "Sales_MeasureStyle" updates the measure, while "Sales_MAXIMUM" updates the
				' exception.
				hasMeasureStyles = styleName.Contains("_MeasureStyle")
				If styleName <> measureName Then

					Dim measure = gridSyle.TableResult.QueryMeasures.GetByCaption(measureName)
					Dim exc = mvarIQueryGridSyle.IQueryTableStyle.QueryExceptions.Item(measureName)

					' Only font, border, text alignment, direction, effect and UserData are
					' copied, so any other settings on each measure style are kept.
					c.Font = style.Font
					c.Border.Style = style.Border.Style
					c.Border.Direction = style.Border.Direction
					c.Border.Color = style.Border.Color
					c.Border.Width = style.Border.Width
					c.TextAlign = style.TextAlign
					c.TextDirection = style.TextDirection
					c.TextEffect = style.TextEffect
					c.UserData = style.UserData

					If Not measure Is Nothing And hasMeasureStyles Then
						measure.Style = c.BuildString
					End If

					If Not exc Is Nothing And Not hasMeasureStyles Then
						' A name reaching here lacks "_MeasureStyle" but lost a suffix when
						' stripped, so it contains "_MAXIMUM" or "_MINIMUM".
						Dim exceptionStyle As QueryException.ExceptionStyleType
						If c.Name.Contains("_MAXIMUM") Then
							exceptionStyle = QueryException.ExceptionStyleType.MAXIMUM
						ElseIf c.Name.Contains("_MINIMUM") Then
							exceptionStyle = QueryException.ExceptionStyleType.MINIMUM
						End If
						exc.Style(exceptionStyle).Style = c.BuildString
					End If
				End If
			Next

			' Re-registers the measure styles once, after every measure has been edited. Return
			' keeps the single-measure branch from running.
			mvarIQueryGridSyle.IQueryTableStyle.AddMeasureStyles(gridSyle.TableResult.QueryMeasures)
			Return
		ElseIf style.Name.Contains("_MeasureStyle") Then
			' The caption is the style name minus "_MeasureStyle".
			Dim measure = gridSyle.TableResult.QueryMeasures.GetByCaption(style.Name.Replace("_MeasureStyle", ""))
			If Not measure Is Nothing Then
				measure.Style = style.BuildString
			End If
			mvarIQueryGridSyle.IQueryTableStyle.AddMeasureStyles(gridSyle.TableResult.QueryMeasures)
		End If

	End Sub

	''Handles attaching styles, etc for datastyles.
	Private Sub ApplayStyle(ByVal node As System.Windows.Forms.TreeNode, ByVal style As C1.Win.C1FlexGrid.CellStyle)
		' pStyle is the live result that gets repainted, and pIStyle holds the saved settings.
		Dim pStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult = gridSyle.TableResult
		Dim pIStyle As IQueryTableStyle = mvarIQueryGridSyle.IQueryTableStyle

		' node.Tag must hold a CellStyle. Its Name selects the header handling and is the key the
		' style is saved under.
		Dim cstyle As C1.Win.C1FlexGrid.CellStyle = CType(node.Tag, C1.Win.C1FlexGrid.CellStyle)
		Dim s As String = cstyle.Name
		If s = "TableRowHeaderStyle" Then
			'Check for trimexceptionheader
			If pnlHeaderText.Visible Then
				' "Show all" stores 0. "Show first" stores the spinner value, e.g. 12.
				If Me.RBShowAllText.Checked Then
					pIStyle.QueryTableRowHeaderLength = 0
				End If
				If Me.RBShowFirst.Checked Then
					pIStyle.QueryTableRowHeaderLength = Convert.ToInt32(Me.numTrimChars.Value)
				End If
			End If
			' Repainting happens only when the saved length differs from the live one, so
			' unchanged headers are not redrawn.
			If pStyle.TableRowHeaderLength <> pIStyle.QueryTableRowHeaderLength Then
				pStyle.TableRowHeaderLength = pIStyle.QueryTableRowHeaderLength
				pStyle.RepaintRowHeaders(mvarIQueryGridSyle.GridQueryControl, "")
			End If
		End If
		If s = "TableColumnHeaderStyle" Then
			'Check for trimexceptionheader
			If pnlHeaderText.Visible Then
				If Me.RBShowAllText.Checked Then
					pIStyle.QueryTableColumnHeaderLength = 0
				End If
				If Me.RBShowFirst.Checked Then
					pIStyle.QueryTableColumnHeaderLength = Convert.ToInt32(Me.numTrimChars.Value)
				End If
			End If
			If pStyle.TableColumnHeaderLength <> pIStyle.QueryTableColumnHeaderLength Then
				pStyle.TableColumnHeaderLength = pIStyle.QueryTableColumnHeaderLength
				pStyle.RepaintColumnHeaders(mvarIQueryGridSyle.GridQueryControl, "")
			End If
		End If

		' Round-tripping through the style string copies the edited settings into the node's
		' style. UserData is assigned on its own, and the same string is then saved under the
		' node's style name.
		Dim outstring As String = style.BuildString
		cstyle.ParseString(outstring)
		cstyle.UserData = style.UserData
		pIStyle.SetStyle(s, outstring)

	End Sub

End Class

End Namespace
