' Turns the dashboard's grid styles, fonts and names into HTML and CSS-ready strings, and saves
' the current dashboard as a static report configuration file. The style getters read a named grid
' style, or create it with default colours and font when it is missing, and pass its back colour
' to GetHTMLColor. The font helpers and GetColumnWidth convert screen pixels to points with a 0.75
' factor. OnSaveAsStaticReport checks the dashboard, asks for a target with DialogCreateFile,
' clears any report already at that target, writes the XML wrapper, and then either registers the
' file or lists it in the local file explorer.
Imports C1.Win.C1Ribbon
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.UI.WinForms
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.ErrorInfo.TypeInfo
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.IO
Imports System.ComponentModel
Imports System.Xml
Imports Garrotix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.ReportingServices.RPCProxy.ReportService2005
Imports GarroTix.CP3.Expressions
Imports GarroTix.CP3.Expressions.Var
Imports GarroTix.CP3.Expressions.ExpressionResolver

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource
	Inherits Global.GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
	Implements ISavableDocument

#Region "Private Methods"

	''' <summary>
	''' Searches the fixed columns of the last fixed row for a header whose UserData is a Dimension
	''' or Heirarchy matching the level, and returns that column's display width in points (pixels ×
	''' 0.75, so 120 px gives 90). Types are compared exactly, so subclasses of Dimension or
	''' Heirarchy never match.
	''' </summary>
	Private Function GetColumnWidth(ByRef MyCubePlayerResultsTableSource As CubePlayerResultsTableSource, ByRef MyLevel As Level) As Integer
		Select Case MyCubePlayerResultsTableSource.DisplayMode
			Case DisplayModeEnum.Table, DisplayModeEnum.AccessDB
			Dim TableGrid As C1.Win.C1FlexGrid.C1FlexGrid = CType(CubePlayerResultsTableSource, CubePlayerTableSource).GridQueryControl
			Dim fRow, lCol As Integer
			Dim i As Integer
			' The last fixed row holds the header cells whose UserData carries the Dimension or
			' Heirarchy objects that the loop inspects.
			fRow = TableGrid.Rows.Fixed - 1
			lCol = TableGrid.Cols.Fixed - 1
			For i = 0 To lCol
				If Not IsNothing(TableGrid.GetUserData(fRow, i)) Then
					If TableGrid.GetUserData(fRow, i).GetType Is GetType(Dimension) Then
						If DirectCast(TableGrid.GetUserData(fRow, i), Dimension).UniqueName.Equals(MyLevel.Dimension.UniqueName) Then
							GetColumnWidth = CInt(TableGrid.Cols(i).WidthDisplay * 0.75)
							Exit Select
						End If
					ElseIf TableGrid.GetUserData(fRow, i).GetType Is GetType(Heirarchy) Then
						If DirectCast(TableGrid.GetUserData(fRow, i), Heirarchy).UniqueName.Equals(MyLevel.Heirarchy.UniqueName) Then
							GetColumnWidth = CInt(TableGrid.Cols(i).WidthDisplay * 0.75)
							Exit Select
						End If
					End If
				End If
			Next
			GetColumnWidth = CInt(TableGrid.Cols(i).WidthDisplay * 0.75)
			Case DisplayModeEnum.Excel
		End Select
	End Function

	Private Function GetFontSize(ByVal MyFont As Font) As String
		' Replacing the comma keeps a dot as the decimal point under any culture, as CSS requires:
		' a size of 8.25 printed as "8,25" becomes "8.25pt".
		Return Replace(MyFont.SizeInPoints.ToString(), ",", ".") & "pt"
	End Function

	Private Function GetFontHeight(ByVal MyFont As Font) As String
		' Font.Height is in pixels, and 0.75 converts it to points, so a height of 13 gives
		' "9.75pt". The comma is replaced for the same culture reason as in GetFontSize.
		Return Replace((MyFont.Height * 0.75).ToString(), ",", ".") & "pt"
	End Function

	''' <summary>
	''' Alpha is ignored, so only pure black counts as empty. Any other colour falls through and
	''' returns the Boolean default, False.
	''' </summary>
	Private Function IsEmptyColor(ByVal MyColor As Color) As Boolean
		If MyColor.R = 0 AndAlso MyColor.G = 0 AndAlso MyColor.B = 0 Then
			Return True
		End If
	End Function

	''' <summary>
	''' Replacements run in order: spaces, dashes, dots, "&amp;", "%" and ";" become underscores,
	''' and the other listed characters are dropped. For example, "Sales (2010) #1" becomes
	''' "Sales_(2010)_#1", then "Sales_2010_#1", then "Sales_2010_1".
	''' </summary>
	Private Function GetValidName(ByVal MyName As String) As String
		GetValidName = MyName
		GetValidName = Replace(GetValidName, " ", "_")
		GetValidName = Replace(GetValidName, "(", "")
		GetValidName = Replace(GetValidName, ")", "")
		GetValidName = Replace(GetValidName, "#", "")
		GetValidName = Replace(GetValidName, "-", "_")
		GetValidName = Replace(GetValidName, ".", "_")
		GetValidName = Replace(GetValidName, "\", "")
		GetValidName = Replace(GetValidName, "/", "")
		GetValidName = Replace(GetValidName, ":", "")
		GetValidName = Replace(GetValidName, "*", "")
		GetValidName = Replace(GetValidName, "?", "")
		GetValidName = Replace(GetValidName, Chr(34), "")
		GetValidName = Replace(GetValidName, "<", "")
		GetValidName = Replace(GetValidName, ">", "")
		GetValidName = Replace(GetValidName, "|", "")
		GetValidName = Replace(GetValidName, "+", "")
		GetValidName = Replace(GetValidName, "$", "")
		GetValidName = Replace(GetValidName, "÷", "")
		GetValidName = Replace(GetValidName, "&", "_")
		GetValidName = Replace(GetValidName, "%", "_")
		GetValidName = Replace(GetValidName, ";", "_")
	End Function

	Private Function GetHTMLRowHeaderBackgroundColor(ByRef MyCubePlayerResultsTableSource As CubePlayerResultsTableSource) As String
		Dim TableGrid As CubePlayerTableSource = MyCubePlayerResultsTableSource
		Dim MyTableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
		' A missing style is added to the grid with the defaults below, so later calls and the
		' grid itself find it already present.
		If TableGrid.GridQueryControl.Styles.Item("TableRowHeaderStyle") IsNot Nothing Then
			MyTableRowHeaderStyle = TableGrid.GridQueryControl.Styles.Item("TableRowHeaderStyle")
		Else
			' Created row headers default to ControlLight on ControlText and are centred, unlike
			' column headers, which are left-aligned.
			MyTableRowHeaderStyle = TableGrid.GridQueryControl.Styles.Add("TableRowHeaderStyle")
			MyTableRowHeaderStyle.Font = New Font(TableGrid.GridQueryControl.Font, FontStyle.Regular)
			MyTableRowHeaderStyle.BackColor = System.Drawing.SystemColors.ControlLight
			MyTableRowHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
			MyTableRowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
		End If
		Return GetHTMLColor(MyTableRowHeaderStyle.BackColor)
	End Function

	Private Function GetHTMLColumnHeaderBackgroundColor(ByRef MyCubePlayerResultsTableSource As CubePlayerResultsTableSource) As String
		Dim TableGrid As CubePlayerTableSource = MyCubePlayerResultsTableSource
		Dim MyTableColumnHeadertyle As C1.Win.C1FlexGrid.CellStyle
		If TableGrid.GridQueryControl.Styles.Item("TableColumnHeaderStyle") IsNot Nothing Then
			MyTableColumnHeadertyle = TableGrid.GridQueryControl.Styles.Item("TableColumnHeaderStyle")
		Else
			MyTableColumnHeadertyle = TableGrid.GridQueryControl.Styles.Add("TableColumnHeaderStyle")
			MyTableColumnHeadertyle.Font = New Font(TableGrid.GridQueryControl.Font, FontStyle.Regular)
			MyTableColumnHeadertyle.BackColor = System.Drawing.SystemColors.ControlLight
			MyTableColumnHeadertyle.ForeColor = System.Drawing.SystemColors.ControlText
			MyTableColumnHeadertyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
		End If
		Return GetHTMLColor(MyTableColumnHeadertyle.BackColor)
	End Function

	Private Function GetHTMLDataCellBackgroundColor(ByRef MyCubePlayerResultsTableSource As CubePlayerResultsTableSource) As String
		Dim TableGrid As CubePlayerTableSource = MyCubePlayerResultsTableSource
		Dim MyDataStyle As C1.Win.C1FlexGrid.CellStyle
		' When the data style is created, its back colour defaults to white rather than a system
		' colour.
		If TableGrid.GridQueryControl.Styles.Item("DataStyle") IsNot Nothing Then
			MyDataStyle = TableGrid.GridQueryControl.Styles.Item("DataStyle")
		Else
			MyDataStyle = TableGrid.GridQueryControl.Styles.Add("DataStyle")
			MyDataStyle.Font = New Font(TableGrid.GridQueryControl.Font, FontStyle.Regular)
			MyDataStyle.BackColor = Color.White
			MyDataStyle.ForeColor = System.Drawing.SystemColors.ControlText
			MyDataStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
		End If
		Return GetHTMLColor(MyDataStyle.BackColor)
	End Function

	''' <summary>
	''' Each channel is padded to two uppercase hex digits, and alpha is dropped, so (10, 200, 255)
	''' gives "0A", "C8", "FF" and returns "#0AC8FF".
	''' </summary>
	Private Function GetHTMLColor(ByVal MyColor As Color) As String
		Dim TmpR As String = "", TmpG As String = "", TmpB As String = ""
		If MyColor.R <= 15 Then
			TmpR = "0" & Hex(MyColor.R)
		Else
			TmpR = Hex(MyColor.R)
		End If
		If MyColor.G <= 15 Then
			TmpG = "0" & Hex(MyColor.G)
		Else
			TmpG = Hex(MyColor.G)
		End If
		If MyColor.B <= 15 Then
			TmpB = "0" & Hex(MyColor.B)
		Else
			TmpB = Hex(MyColor.B)
		End If
		Return "#" & TmpR & TmpG & TmpB
	End Function

#End Region

#Region "Protected Methods"

	''' <summary>
	''' Returns an empty string when the comment explorer is missing, the dashboard or its
	''' ItemComments are missing or empty, or the explorer throws. Otherwise the raw ItemComments
	''' are passed through the explorer's GetComments.
	''' </summary>
	Protected Overrides Function GetComments() As String
		GetComments = ""
		If FormMain.MainForm.DCCommentExplorer Is Nothing Then
			Exit Function
		End If
		Try
			If QueryDashBoard Is Nothing Then
				Exit Function
			End If
			If QueryDashBoard.ItemComments Is Nothing Then
				Exit Function
			End If
			If QueryDashBoard.ItemComments = "" Then
				Exit Function
			End If
			GetComments = QueryDashBoard.ItemComments
			GetComments = FormMain.MainForm.DCCommentExplorer.GetComments(GetComments)
		Catch ex As Exception
			GetComments = ""
		End Try
	End Function

#End Region

	Public Overrides Sub OnSaveAsStaticReport()
		' The Standard edition cannot save dashboards as static reports, and the user is told so
		' through the edition message.
		If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Standard Then
			FormMain.MainForm.EditionRestrictionMessasge("DBAsStatic")
			Exit Sub
		End If
		If Tag Is Nothing Then
			Exit Sub
		End If
		' The exact-type check guarantees that the DirectCast calls on Tag further down succeed.
		If Not Tag.GetType Is GetType(QueryDashBoard) Then
			Exit Sub
		End If

		If QueryDashBoard Is Nothing Then
			Exit Sub
		End If
		If Not QueryDashBoard.IsValidDocument Then
			Exit Sub
		End If

		If QueryDashBoard.QueryDashBoardGroups Is Nothing Then
			Exit Sub
		End If

		If QueryDashBoard.QueryDashBoardGroups.Count <= 0 Then
			Exit Sub
		End If
		Dim HasPanel As Boolean
		' Saving goes ahead only if at least one group holds at least one panel.
		For Each SelectedQueryDSGroup As QueryDashBoardGroup In QueryDashBoard.QueryDashBoardGroups
			If Not SelectedQueryDSGroup.QueryDashBoardPanels Is Nothing Then
				If SelectedQueryDSGroup.QueryDashBoardPanels.Count > 0 Then
					HasPanel = True
					Exit For
				End If
			End If
		Next

		If Not HasPanel Then
			Exit Sub
		End If

		Dim ItemName As String = "", ItemFile As String = "", ItemLocation As String = "", ItemComments As String = ""

		Dim ItemDescription As String
		Dim AllowReplacing As Boolean
		Dim IsOK As Boolean
		Dim Register As Boolean
		Dim Message As String
		Dim ErrorInfo As VirtualErrorInfoBase

		ItemName = DirectCast(Tag, QueryDashBoard).ItemName
		ItemComments = DirectCast(Tag, QueryDashBoard).ItemComments

		IsOK = False
		Register = False
		ItemDescription = ""

		Dim Dialog As New DialogCreateFile
		DialogCreateFile.LocationList.Source1 = "SR"
		Dialog.ItemExtension = ".sreport-cfg"
		Dialog.ItemName = ItemName
		Dialog.RegisteredLocation = FormMain.MainForm.SolutionClient.StaticReportDirectory
		' A non-empty configured static report directory takes precedence over the solution's own
		' directory as the initial location.
		If FormMain.MainForm.CPConfiguration.StaticReportDirectory.Equals(String.Empty) Then
			Dialog.ItemLocation = FormMain.MainForm.SolutionClient.StaticReportDirectory
		Else
			Dialog.ItemLocation = FormMain.MainForm.CPConfiguration.StaticReportDirectory
		End If
		Dialog.ItemExtension = ".sreport-cfg"
		Dialog.AllowReplacing = True
		Call Dialog.ShowDialog(FormMain.MainForm)
		If Dialog.DialogOk Then
			IsOK = True
			ItemName = Dialog.ItemName
			ItemFile = Dialog.ItemFile
			ItemLocation = Dialog.ItemLocation
			Register = Dialog.Register
			ItemDescription = Dialog.ItemDescription
			AllowReplacing = Dialog.AllowReplacing
		End If
		FormMain.MainForm.FocusEnsure()
		Call Dialog.Close()
		Call Dialog.Dispose()
		Dialog = Nothing

		If Not IsOK Then
			Exit Sub
		End If

		IsOK = False

		' The dialog's values are rechecked after OK, and an empty name, location or file ends the
		' save silently.
		If ItemName = "" Then
			Exit Sub
		End If
		If ItemLocation = "" Then
			Exit Sub
		End If
		If ItemFile = "" Then
			Exit Sub
		End If

		FormMain.MainForm.Cursor = Cursors.WaitCursor
		FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
		Try

		' The report is built inside the Try, so an early Exit Sub still runs the Finally block
		' that restores the cursor and clears the status text.
		Dim MyStaticReport As QueryStaticReport = GetStaticReport(ItemName, ItemComments)

		If MyStaticReport Is Nothing Then
			Exit Sub
		End If

		Dim SRXML As String

		SRXML = ""

		' indx stays -1 unless a replaced report's tree node is found and removed. Its old index
		' is then passed to AddStaticReport_StartUp when the new report is added.
		Dim indx As Integer = -1

		Message = ""

			SRXML = MyStaticReport.GetOuterXML()
			' IsOK records whether the target was cleared or no clearing was needed. With Register
			' and AllowReplacing, an existing report of the same name is unregistered; if the
			' solution has no static reports, the file is deleted instead. Without registration,
			' AllowReplacing deletes the existing file.
			If Register Then
				If AllowReplacing Then
					If FormMain.MainForm.SolutionClient.StaticReports.Count > 0 Then

						Dim SRT As StaticReport
						SRT = FormMain.MainForm.SolutionClient.StaticReports(ItemName)
						If Not SRT Is Nothing Then
							' FindNode is cleared first, so a match left over from an earlier
							' search is not taken as this report's node.
							FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode = Nothing
							FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindTreeNode(SRT, Nothing, False)

							ErrorInfo = Nothing
							If SRT.Client.UnRegisterStaticReport(SRT, ErrorInfo) Then
								If Not FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode Is Nothing Then
									indx = FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode.Index
									FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode.Remove()
								End If
								IsOK = True
							End If
						End If
					Else
						If File.Exists(ItemFile) Then
							File.Delete(ItemFile)
							IsOK = True
						End If
					End If
				Else
					IsOK = True
				End If
			Else
				If AllowReplacing Then
					If File.Exists(ItemFile) Then
						File.Delete(ItemFile)
						IsOK = True
					End If
				Else
					IsOK = True
				End If
			End If

			' When the target could not be cleared, the file is not written and the user sees the
			' localized error.
			If Not IsOK Then
				Message = My.Resources.CubePlayerLocalization.Z00131_ERR_COULD_NOT_STATIC & "."
				MessageBox.Show(Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			End If

			Dim xmlDoc As CubePlayerXmlDocument
			Dim xmlDec As XmlDeclaration
			Dim xmlRoot As XmlElement
			Dim xmlTmpRoot As XmlElement

			xmlDoc = New CubePlayerXmlDocument
			' The declaration names UTF-16, and XmlDocument.Save(path) writes the file in the
			' encoding its declaration names.
			xmlDec = xmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
			xmlRoot = xmlDoc.CreateElement("StaticReport")
			Call xmlRoot.SetAttribute("name", ItemName)
			Call xmlRoot.SetAttribute("description", ItemDescription)
			Call xmlDoc.AppendChild(xmlRoot)
			' The declaration is inserted ahead of the root after the root is appended, so it ends
			' up as the first node.
			Call xmlDoc.InsertBefore(xmlDec, xmlRoot)
			xmlTmpRoot = xmlDoc.CreateElement("QueryStaticReports")
			Call xmlRoot.AppendChild(xmlTmpRoot)
			If Not SRXML = "" Then
				' Assigning InnerXml parses the report's outer XML as child markup of
				' QueryStaticReports. An empty string leaves that element empty.
				xmlTmpRoot.InnerXml = SRXML
			End If

			Call xmlDoc.Save(ItemFile)

			If Register Then
				Dim TmpStaticReport As StaticReport
				' The saved file is reloaded as a StaticReport and must be a valid document before
				' the solution registers it and the explorer tree shows it.
				TmpStaticReport = New StaticReport(FormMain.MainForm.SolutionClient, ItemFile)
				If TmpStaticReport.IsValidDocument Then
					ErrorInfo = Nothing
					If FormMain.MainForm.SolutionClient.RegisterStaticReport(TmpStaticReport, ErrorInfo) Then
						FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.AddStaticReport_StartUp(TmpStaticReport, False, indx)
					Else
						Message = My.Resources.CubePlayerLocalization.Z00131_ERR_STATIC_NOT_VALID & "."
						MessageBox.Show(Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Exit Sub
					End If
				Else
					Message = My.Resources.CubePlayerLocalization.Z00131_ERR_STATIC_NOT_VALID & "."
					MessageBox.Show(Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Exit Sub
				End If
			Else
				' Unregistered reports are not added to the solution, so the file is only listed
				' in the local file repository explorer.
				Call FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(ItemFile)
			End If
		Catch ex As Exception
			' Any exception while building, deleting, saving or registering is shown to the user,
			' and the save ends without rethrowing.
			MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Finally
			FormMain.MainForm.Cursor = Cursors.Default
			FormMain.MainForm.SetPanelStatus("")

		End Try

	End Sub

End Class
End Namespace
