' Builds Excel workbooks from the dashboard's result tables, either at a file the user picks or as
' a temporary mail attachment, and keeps the main form's menus and toolbars in step with grid and
' graph switches, panel activation and panel table commands. The whole-dashboard exports walk
' MainPanelGroup.SmartPanelGroups and add one sheet to a QueryContextExcelBook for each SmartPanel
' whose first control is a CubePlayerDashboardDataSource holding a CellSet, then save the book.
' The active-panel and menu exports write only the form's own CubePlayerResultsTableSource as one
' sheet. Mail variants write into a new GUID-named folder under the workspace mail directory and
' return the file path, or "" on any failure. Each export shows the wait cursor and a status text
' on the main form and clears them on the exit paths that follow.
Imports System.IO
Imports System.Runtime.InteropServices
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common.Licensing
Imports GarroTix.CubePlayer
Imports GarroTix.WinForms
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Solutions
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Utility.Documents
Imports GarroTix.CP3.Expressions
Imports GarroTix.Strings


Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormQueryDashboardSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
        Implements ISavableDocument

        ''' <summary>
        ''' Returns the full path of an .xls holding every qualifying panel table, and puts the
        ''' dashboard's item name in MyItemName for the caller. It returns "" when there are no
        ''' panel groups, print preview is off, Tag is not a QueryDashBoard, or anything throws. No
        ''' CompatibilityMode is set, so the book keeps its own default format despite the .xls
        ''' extension.
        ''' </summary>
        Friend Function GetMailExcelFile(ByRef MyItemName As String) As String
            Dim RetVal As String = ""
            Dim MailFolder As String = ""
            Dim MailFullName As String = ""
            Dim nbPanels As Integer = 0
            Dim NbTables As Integer = 0
            Try
                ' These checks match ExportToExcel's own guards, so mail export is offered in the
                ' same cases as file export.
                If (MainPanelGroup Is Nothing) Then
                    Return RetVal
                End If
                If (MainPanelGroup.SmartPanelGroups Is Nothing) Then
                    Return RetVal
                End If
                If (MainPanelGroup.SmartPanelGroups.Count <= 0) Then
                    Return RetVal
                End If
                If (Not Me.IsPrintPreviewEnabled) Then
                    Return RetVal
                End If
                If (Me.Tag Is Nothing) Then
                    Return ""
                End If
                ' This is an exact type match, so a Tag whose type derives from QueryDashBoard
                ' also returns "".
                If (Me.Tag.GetType() IsNot GetType(QueryDashBoard)) Then
                    Return ""
                End If
                ' MyItemName is assigned before any file work, so the caller keeps the name even
                ' when a later step fails and "" comes back.
                MyItemName = DirectCast(Me.Tag, QueryDashBoard).ItemName

                ' A new GUID folder per call keeps attachments from different calls apart; item
                ' name "Sales" gives <mail directory>\<guid>\Sales.xls.
                MailFolder = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GuidHelper.GetGUID(False, True)
                MailFullName = MailFolder & "\" & MyItemName & ".xls"
                If (MailFullName = "") Then
                    Return ""
                End If

                Dim MailDirectory As New DirectoryInfo(MailFolder)
                ' The recursive delete clears any leftover content, so the new folder holds only
                ' this workbook.
                If (MailDirectory.Exists) Then MailDirectory.Delete(True)
                MailDirectory.Create()
                FormMain.MainForm.Cursor = Cursors.WaitCursor
                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
                Dim qce As New QueryContextExcelBook()
                ' nbPanels counts every group, including groups that give no sheet, so prefixes
                ' follow group position: a table named "Q1" in the third group becomes sheet "G3
                ' Q1" even when groups 1 and 2 gave nothing.
                For Each cu As SmartPanelViewer In MainPanelGroup.SmartPanelGroups
                    nbPanels += 1
                    If (cu.SmartPanels.Count > 0) Then
                        For Each sm As SmartPanel In cu.SmartPanels
                            If (sm.Controls.Count > 0) Then
                                ' Only the first control of each SmartPanel is looked at, and the
                                ' check is exact, so a derived data source type is skipped.
                                If (sm.Controls(0).GetType() Is GetType(CubePlayerDashboardDataSource)) Then
                                    Dim cd As CubePlayerDashboardDataSource = DirectCast(sm.Controls(0), CubePlayerDashboardDataSource)
                                    If (Not cd.CubePlayerResultsTableSource Is Nothing) Then
                                        If (Not cd.CubePlayerResultsTableSource.QueryTableResult Is Nothing) Then
                                            If (Not cd.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing) Then
                                                If (Not cd.QueryDashBoardPanel Is Nothing) Then
                                                    ' False is passed for the GIS flag, so mail sheets
                                                    ' never use the GIS layout.
                                                    qce.SaveSheet(cd.CubePlayerResultsTableSource.QueryTableResult, cd.CubePlayerResultsTableSource.GridQueryControl, "G" + nbPanels.ToString() + " " + cd.QueryDashBoardPanel.ItemName, False, Nothing)
                                                Else
                                                    ' NbTables counts only tables without a
                                                    ' QueryDashBoardPanel, so these sheets are numbered
                                                    ' Mysheet1, Mysheet2 and so on, apart from group
                                                    ' position.
                                                    NbTables += 1
                                                    qce.SaveSheet(cd.CubePlayerResultsTableSource.QueryTableResult, cd.CubePlayerResultsTableSource.GridQueryControl, "Mysheet" + NbTables.ToString(), False, Nothing)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
                ' The book is saved once, after every sheet has been added.
                qce.Save(MailFullName)
                FormMain.MainForm.Cursor = Cursors.Default
                FormMain.MainForm.SetPanelStatus("")
                Return MailFullName
            Catch ex As Exception
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
            End Try
            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default
            Return ""
        End Function
        ''' <summary>
        ''' Asks for a target file through DialogFileLocation, builds the same per-group sheets as
        ''' GetMailExcelFile with the dialog's border, span, format and GIS options, saves, and
        ''' opens the file if the user asked. Errors are shown in a message box.
        ''' </summary>
        Public Overrides Sub ExportToExcel()


            Dim FullName As String = ""
            Dim CheckGis As Boolean = False
            ' The edition check comes before every other guard, so that edition gets the
            ' restriction message even on an empty dashboard.
            If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.CubePlayerLantin Then
                FormMain.MainForm.EditionRestrictionMessasge("Import")
                Return
            End If
            If (MainPanelGroup Is Nothing) Then
                Return
            End If
            If (MainPanelGroup.SmartPanelGroups Is Nothing) Then
                Return
            End If
            If (MainPanelGroup.SmartPanelGroups.Count <= 0) Then
                Return
            End If
            If (Not Me.IsPrintPreviewEnabled) Then
                Return
            End If
            Try

                If Me.Tag Is Nothing Then
                    Return
                End If
                If (Not Me.Tag.GetType() Is GetType(QueryDashBoard)) Then
                    Return
                End If
                ' The dashboard's item name fills the dialog's name box, but only when it is not
                ' empty.
                Dim DefaultFileName As String = DirectCast(Me.Tag, QueryDashBoard).ItemName

                Dim Dlg As DialogFileLocation = New DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, Nothing)
                Dim OpenDocument As Boolean
                Dim DaLiCheckMyAddin As Boolean = False
                Dim DaliDictionaryGisColumn As Dictionary(Of String, List(Of String)) = Nothing
                Dim ExcelBook2003or2007 As String = "2007"
                Dim nbPanel As Integer = 0
                Dim nbTable As Integer = 0

                'on affecte un nom par defaut a l'onglet pour permettre la recherche du nom du fichier excel
                Dlg.AllowReplacing = True
                If (DefaultFileName <> "") Then
                    Dlg.txtItemName.Text = DefaultFileName
                End If

                Dim DaLiBorder As Boolean = False
                ' LastExcelLocationToSave carries the chosen folder from one export to the next;
                ' it is updated only when the dialog is confirmed.
                Dlg.Location = LastExcelLocationToSave
                Dlg.ShowDialog(FormMain.MainForm)

                Dim DaLiDaSpanamColumn As Boolean = False
                Dim DaLiDaSpanamRow As Boolean = False

                FormMain.MainForm.FocusEnsure()

                If (Dlg.DialogOk) Then
                    FullName = Dlg.ItemFile
                    OpenDocument = Dlg.OpenDocument
                    LastExcelLocationToSave = Dlg.ItemLocation
                    DaLiBorder = Dlg.ExcelBorderi
                    DaLiDaSpanamRow = Dlg.SpanRows
                    DaLiDaSpanamColumn = Dlg.SpanColumns
                    CheckGis = Dlg.ExportForGis
                    ' A GIS export forces both span options off, whatever the span checkboxes say.
                    If CheckGis Then
                        DaLiDaSpanamRow = False
                        DaLiDaSpanamColumn = False
                    End If
                    ' The 2003 checkbox selects Excel97 compatibility below; otherwise the book is
                    ' written as Excel2007.
                    If Dlg.CheckBoxExportToExcel2003.Checked Then
                        ExcelBook2003or2007 = "2003"
                    End If
                    ' Only entries whose column list is not Nothing are copied.
                    If Not Dlg.GisColumn Is Nothing Then
                        DaliDictionaryGisColumn = New Dictionary(Of String, List(Of String))()
                        Dim GisColumn As KeyValuePair(Of String, List(Of String))
                        For Each GisColumn In Dlg.GisColumn
                            If Not GisColumn.Value Is Nothing Then
                                DaliDictionaryGisColumn.Add(GisColumn.Key, GisColumn.Value)
                            End If
                        Next
                    End If
                End If

                ' The dialog is released whether it was confirmed or cancelled; on cancel FullName
                ' stays "" and the next check returns.
                Me.RemoveOwnedForm(Dlg)
                Dlg.Dispose()
                FormMain.MainForm.FocusEnsure()
                ' A cancelled dialog or an empty file path ends here, before the cursor or status
                ' has been changed.
                If (FullName = "") Then
                    Return
                End If

                FormMain.MainForm.Cursor = Cursors.WaitCursor
                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
                Dim qce As New QueryContextExcelBook()
                ' These options are set on the book before any sheet is added.
                qce.DaLiBorder = DaLiBorder
                qce.DaLiDaSpanamColumn = DaLiDaSpanamColumn
                qce.DaLiDaSpanamRow = DaLiDaSpanamRow
                If (ExcelBook2003or2007 = "2003") Then
                    qce.CompatibilityMode = CompatibilityMode.Excel97
                Else
                    qce.CompatibilityMode = CompatibilityMode.Excel2007
                End If
                ' The walk and sheet naming match GetMailExcelFile, except that CheckGis is passed
                ' to every sheet.
                For Each cu As SmartPanelViewer In MainPanelGroup.SmartPanelGroups
                    nbPanel += 1
                    If (cu.SmartPanels.Count > 0) Then
                        For Each sm As SmartPanel In cu.SmartPanels
                            If (sm.Controls.Count > 0) Then
                                If (sm.Controls(0).GetType() Is GetType(CubePlayerDashboardDataSource)) Then
                                    Dim cd As CubePlayerDashboardDataSource = DirectCast(sm.Controls(0), CubePlayerDashboardDataSource)
                                    If (Not cd.CubePlayerResultsTableSource Is Nothing) Then
                                        If (Not cd.CubePlayerResultsTableSource.QueryTableResult Is Nothing) Then
                                            If (Not cd.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing) Then
                                                If (Not cd.QueryDashBoardPanel Is Nothing) Then
                                                    qce.SaveSheet(cd.CubePlayerResultsTableSource.QueryTableResult, cd.CubePlayerResultsTableSource.GridQueryControl, "G" + nbPanel.ToString() + " " + cd.QueryDashBoardPanel.ItemName, CheckGis, Nothing)
                                                Else
                                                    nbTable += 1
                                                    qce.SaveSheet(cd.CubePlayerResultsTableSource.QueryTableResult, cd.CubePlayerResultsTableSource.GridQueryControl, "Mysheet" + nbTable.ToString(), CheckGis, Nothing)
                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
                ' Process.Start with a file path lets the shell open the workbook in whatever
                ' program is associated with its extension.
                qce.Save(FullName)
                If (OpenDocument) Then
                    System.Diagnostics.Process.Start(FullName)
                End If


            Catch ex As Exception
                ' The user sees the exception text; Finally then clears the status and cursor
                ' again.
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
                MessageBox.Show("Error during export" + vbCrLf + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
            End Try
            ' Reached after normal completion or a caught error; early Returns inside Try are
            ' covered by Finally.
            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default
            Return
        End Sub
        ''' <summary>
        ''' This override has an empty body and does not call the base, so PDF export does no work
        ''' for this form.
        ''' </summary>
        Public Overrides Sub ExportToPDF()

        End Sub
        ''' <summary>
        ''' Writes the form's result table as a one-sheet .xls in a new GUID folder and returns its
        ''' path, or "". It needs CurrentPanelSource and its QueryDashBoardPanel, but unlike
        ''' GetMailExcelFile it does not check print preview or Tag.
        ''' </summary>
        Friend Function GetMailExcelFileForActivePanel(ByRef MyItemName As String) As String
            Dim MailFolder As String = ""
            Dim MailFullName As String = ""
            Try
                If (CurrentPanelSource Is Nothing) Then
                    Return ""
                End If
                If (CurrentPanelSource.QueryDashBoardPanel Is Nothing) Then
                    Return ""
                End If

                ' As in GetMailExcelFile, the name reaches the caller before the file exists.
                MyItemName = CurrentPanelSource.QueryDashBoardPanel.ItemName
                MailFolder = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GuidHelper.GetGUID(False, True)
                MailFullName = MailFolder & "\" & MyItemName & ".xls"
                If (MailFullName = "") Then
                    Return ""
                End If

                Dim MailDirectory As New DirectoryInfo(MailFolder)
                If (MailDirectory.Exists) Then MailDirectory.Delete(True)
                MailDirectory.Create()
                FormMain.MainForm.Cursor = Cursors.WaitCursor
                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
                Dim qce As New QueryContextExcelBook()
                ' An empty item name gives sheet "Mysheet" and a file named just ".xls" inside the
                ' GUID folder.
                If (MyItemName <> "") Then
                    ' The sheet comes from the form-level CubePlayerResultsTableSource, not from
                    ' the current panel's own data source.
                    qce.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, MyItemName, False, Nothing)
                Else
                    qce.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, "Mysheet", False, Nothing)
                End If


                qce.Save(MailFullName)
                FormMain.MainForm.Cursor = Cursors.Default
                FormMain.MainForm.SetPanelStatus("")
                Return MailFullName
            Catch ex As Exception
                FormMain.MainForm.Cursor = Cursors.Default
                FormMain.MainForm.SetPanelStatus("")
            End Try
            FormMain.MainForm.Cursor = Cursors.Default
            FormMain.MainForm.SetPanelStatus("")
            Return ""
        End Function
        ''' <summary>
        ''' Menu export of the displayed table only, and only when table display is enabled. An error
        ''' is shown in a message, as in ExportToExcel.
        ''' </summary>
        Public Overrides Sub OnMenuExportToExcel(ByVal sender As Object, ByVal e As EventArgs)


            Dim FullName As String = ""
            Dim OpenDocument As Boolean
            If (Not Me.IsTableDisplayEnabled) Then
                Return
            End If
            Try
                ' Unlike ExportToExcel, the dialog is owned by this form, no location is
                ' remembered, and no border, span, format or GIS option reaches the book.
                Dim Dlg As New DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, Nothing)
                Dlg.AllowReplacing = True
                Dlg.ShowDialog(Me)

                If (Dlg.DialogOk) Then
                    FullName = Dlg.ItemFile
                    OpenDocument = Dlg.OpenDocument
                End If

                Me.RemoveOwnedForm(Dlg)
                Dlg.Dispose()

                If (FullName = "") Then
                    Return
                End If

                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
                FormMain.MainForm.Cursor = Cursors.WaitCursor
                Dim qce As New QueryContextExcelBook()
                ' The sheet takes the current panel's item name when there is one, else "Mysheet".
                If CurrentPanelSource IsNot Nothing Then
                    If (Not CurrentPanelSource.QueryDashBoardPanel Is Nothing) Then
                        qce.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, CurrentPanelSource.QueryDashBoardPanel.ItemName, False, Nothing)
                    Else
                        qce.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, "Mysheet", False, Nothing)
                    End If
                Else
                    qce.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, "Mysheet", False, Nothing)
                End If
                qce.Save(FullName)
                If (OpenDocument) Then
                    System.Diagnostics.Process.Start(FullName)
                End If

            Catch ex As Exception
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
                MessageBox.Show("Error during export" + vbCrLf + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
            End Try

            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default

        End Sub
        ''' <summary>
        ''' After the base switches the view, the main form rebuilds its menu state and both
        ''' toolbars, except while IsTabChecking is set.
        ''' </summary>
        Public Overrides Sub OnMenuGraph(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            MyBase.OnMenuGraph(MySender, MyEvent)
            If (Not FormMain.MainForm.IsTabChecking) Then
                FormMain.MainForm.InitialiseMenuState()
                FormMain.MainForm.InitialiseGeneralToolbar()
                FormMain.MainForm.InitialiseApplicationToolbar()
            End If
        End Sub
        ''' <summary>
        ''' Same refresh as OnMenuGraph, after the base handles the switch to grid.
        ''' </summary>
        Public Overrides Sub OnMenuGrid(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            MyBase.OnMenuGrid(MySender, MyEvent)
            If (Not FormMain.MainForm.IsTabChecking) Then
                FormMain.MainForm.InitialiseMenuState()
                FormMain.MainForm.InitialiseGeneralToolbar()
                FormMain.MainForm.InitialiseApplicationToolbar()
            End If
        End Sub

        ''' <summary>
        ''' A panel made the current one (activated, or its panel or header clicked): the menus and
        ''' toolbars follow its view, as after OnMenuGraph and OnMenuGrid.
        ''' </summary>
        Protected Overrides Sub OnQueryDocumentDataSource(ByRef MySender As Object, ByVal MyProperty As CubePlayerMultiResultsDataSource.PropertyEnum, ByVal MyChildProperty As Integer, ByRef MyData As Object)
            ' The base runs first, so the refresh happens only after the base has handled the
            ' event.
            MyBase.OnQueryDocumentDataSource(MySender, MyProperty, MyChildProperty, MyData)
            ' Every other property is handled by the base alone and causes no refresh.
            Select Case MyProperty
                Case CubePlayerMultiResultsDataSource.PropertyEnum.Activated, CubePlayerMultiResultsDataSource.PropertyEnum.Panel, CubePlayerMultiResultsDataSource.PropertyEnum.Header
                    If (Not FormMain.MainForm.IsTabChecking) Then
                        FormMain.MainForm.InitialiseMenuState()
                        FormMain.MainForm.InitialiseGeneralToolbar()
                        FormMain.MainForm.InitialiseApplicationToolbar()
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' A panel table's Drill through, Show details, Run action and Exceptions commands, for the
        ''' current panel, as the designer window answers them for its query (same payload checks,
        ''' same suffixes), and its history steps; every other event goes to the base.
        ''' </summary>
        Protected Overrides Sub OnQueryResultsTableSource(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object)
            Dim MyMeasure As QueryMeasure = Nothing
            ' Only a CubePlayerTableSource sender supplies an exception measure; for any other
            ' sender MyMeasure stays Nothing and the fixed suffixes are used.
            If TypeOf MySender Is CubePlayerTableSource Then MyMeasure = DirectCast(MySender, CubePlayerTableSource).ExceptionMeasure
            Select Case MyProperty
                Case CubePlayerBaseSource.PropertyEnum.DrillThrough, CubePlayerBaseSource.PropertyEnum.OpenActionAction
                    ' A current panel is required because both runners take its
                    ' QueryDashBoardPanel.
                    If MyData Is Nothing OrElse Not MyData.GetType Is GetType(Server.Action) OrElse mvarCurrentPanelSource Is Nothing Then Exit Sub
                    Dim MyAction As Server.Action = DirectCast(MyData, Server.Action)
                    ' Only DrillThrough actions do anything, as in the designer window.
                    If MyAction.Type <> Server.ActionTypeEnum.DrillThrough Then Exit Sub
                    ' DrillThrough goes to RunDrillThrough and OpenActionAction to
                    ' RunActionAsDrillThrough, both with False as the last argument.
                    If MyProperty = CubePlayerBaseSource.PropertyEnum.DrillThrough Then
                        FormMain.MainForm.RunDrillThrough(MyAction, mvarCurrentPanelSource.QueryDashBoardPanel, False)
                    Else
                        FormMain.MainForm.RunActionAsDrillThrough(MyAction, mvarCurrentPanelSource.QueryDashBoardPanel, False)
                    End If

                ' High, Low and Middle (also All with one band): an exception editor, its suffix
                ' from the exception measure's bounds, or .ExHi / .ExLo / .ExMi without one.
                Case CubePlayerBaseSource.PropertyEnum.ExceptionMdx, CubePlayerBaseSource.PropertyEnum.IsolateMax
                    ' A non-string or empty payload is ignored.
                    If Not TypeOf MyData Is String OrElse CStr(MyData) = "" Then Exit Sub
                    ' CInt rounds to the nearest whole number with halves to even, so a maximum of
                    ' 1000.4 gives GetValidName("1000") and 2.5 gives "2".
                    CreateExceptionEditor(CStr(MyData), If(MyMeasure Is Nothing, ".ExHi", "." & FormMain.MainForm.GetValidName(CInt(MyMeasure.MaximumValue).ToString)))
                Case CubePlayerBaseSource.PropertyEnum.IsolateMinExceptionCommand, CubePlayerBaseSource.PropertyEnum.IsolateMin
                    If Not TypeOf MyData Is String OrElse CStr(MyData) = "" Then Exit Sub
                    CreateExceptionEditor(CStr(MyData), If(MyMeasure Is Nothing, ".ExLo", "." & FormMain.MainForm.GetValidName(CInt(MyMeasure.MinimumValue).ToString)))
                Case CubePlayerBaseSource.PropertyEnum.IsolateMiddleExceptionCommand, CubePlayerBaseSource.PropertyEnum.IsolateMiddle
                    If Not TypeOf MyData Is String OrElse CStr(MyData) = "" Then Exit Sub
                    ' The middle suffix joins both rounded bounds: minimum 10 and maximum 50 give
                    ' GetValidName("10_50").
                    CreateExceptionEditor(CStr(MyData), If(MyMeasure Is Nothing, ".ExMi", "." & FormMain.MainForm.GetValidName(CInt(MyMeasure.MinimumValue).ToString & "_" & CInt(MyMeasure.MaximumValue).ToString)))

                ' All: the exception dashboard of the High / Middle / Low statements.
                Case CubePlayerBaseSource.PropertyEnum.IsolateAll
                    ' The type check is exact, and an empty collection below is ignored, so the
                    ' dashboard is built only from at least one statement.
                    If MyData Is Nothing OrElse Not MyData.GetType() Is GetType(GarroTix.Strings.StringCollection) OrElse mvarCurrentPanelSource Is Nothing Then Exit Sub
                    If DirectCast(MyData, GarroTix.Strings.StringCollection).Count = 0 Then Exit Sub
                    ' MyMeasure is passed on even when it is Nothing.
                    FormMain.MainForm.CreateExceptionDashboard(mvarCurrentPanelSource.QueryDashBoardPanel, DirectCast(MyData, GarroTix.Strings.StringCollection), ".ExAll", MyMeasure)

                ' A step of the panel's query (an Isolate, a drill...): recorded in the current
                ' panel's history, as the results window records its own.
                Case CubePlayerBaseSource.PropertyEnum.OnHistoryAdded
                    ' Payloads that are not a QueryHistory are dropped, and these two cases never
                    ' reach the base.
                    If TypeOf MyData Is QueryHistory Then UpdateHistory(DirectCast(MyData, QueryHistory))
                Case CubePlayerBaseSource.PropertyEnum.OnHistoryAddedStarting
                    If TypeOf MyData Is QueryHistory Then UpdateHistory1(DirectCast(MyData, QueryHistory))

                ' Only properties without a case reach the base; handled cases that exit early are
                ' not passed on either.
                Case Else
                    MyBase.OnQueryResultsTableSource(MySender, MyProperty, MyData)
            End Select
        End Sub

        ''' <summary>
        ''' Public handler with the same body as the OnMenuGrid override, but it calls MyBase
        ''' directly, so any further override of OnMenuGrid in a derived class is bypassed.
        ''' </summary>
        Public Sub OnMenuGridAll(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            MyBase.OnMenuGrid(MySender, MyEvent)
            If (Not FormMain.MainForm.IsTabChecking) Then
                FormMain.MainForm.InitialiseMenuState()
                FormMain.MainForm.InitialiseGeneralToolbar()
                FormMain.MainForm.InitialiseApplicationToolbar()
            End If
        End Sub

        ''' <summary>
        ''' Graph counterpart of OnMenuGridAll: it calls MyBase.OnMenuGraph directly and then does
        ''' the same menu and toolbar refresh.
        ''' </summary>
        Public Sub OnMenuGraphAll(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            MyBase.OnMenuGraph(MySender, MyEvent)
            If (Not FormMain.MainForm.IsTabChecking) Then
                FormMain.MainForm.InitialiseMenuState()
                FormMain.MainForm.InitialiseGeneralToolbar()
                FormMain.MainForm.InitialiseApplicationToolbar()
            End If
        End Sub
    End Class
End Namespace
