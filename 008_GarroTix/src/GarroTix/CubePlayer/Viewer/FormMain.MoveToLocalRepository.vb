' Handles Edit-menu commands for the active docked document, and opens or imports files into the
' workspace. The two copy handlers first check the active document's form type. They then walk
' down to its chart or grid control and return quietly when any link in that chain is missing,
' before putting an image or text on the clipboard. RemoteCall writes a query to a file and passes
' it to ExternalCall, which sends each existing file, by extension, to an explorer control, an ABC
' analysis run or the shell. The Move...ToLocalRepository functions share one pattern: derive a
' bare item name, show DialogExportToLocalRepository pointed at a configured directory, and report
' whether the user confirmed.
Imports System.IO
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports MSOLAP = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.MSOlap80.Adomd.Schema
Imports GarroTix.Forms.MSOlap80.ProjectData
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.CubePlayer.Viewer.Properties

Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization
    Implements GarroTix.Orion.Applications.IApplication
    Implements GarroTix.Orion.Core.IParticle

    '  ==========================================================================
    '	PROPERTIES
    '  ==========================================================================

#Region "Properties"


#End Region

#Region "Menus"

#Region "Edit"

    ''' <summary>
    ''' Dispatches on the exact runtime type of the active document's form. GetType Is matches only
    ''' that class itself, so a form derived from one of these types matches no case and nothing
    ''' happens. A missing active document, or a form whose Tag is Nothing, ends the call before any
    ''' type test.
    ''' </summary>
    Private Sub OnMenuEditRedo(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditRedo.Click
        If (Me.DockingManager.ActiveDocument Is Nothing) Then
            Exit Sub
        End If
        If (Me.DockingManager.ActiveDocument.DockHandler().Form.Tag Is Nothing) Then
            Exit Sub
        End If
        ' Select Case True runs only the first case whose test is True. Visual Basic cases do not
        ' fall through, so the two static report types and the ABC analysis designer end the
        ' Select with no action and never reach the MDX case below.
        Select Case True
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormStartPage))
                ' The start page moves its own StartPage control forward, while the query forms
                ' take MoveNext on the form itself.
                CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormStartPage).StartPage.MoveNext()
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryDashboardSource))
                CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).MoveNext()
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryDesignerSource))
                CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).MoveNext()
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryResultsSource))
                CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).MoveNext()
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource))
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource))
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner))
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormMDXQuerySource))
                ' The MDX form reuses its own redo menu handler, passing no sender and empty event
                ' arguments.
                CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormMDXQuerySource).OnMenuRedo(Nothing, EventArgs.Empty)
        End Select
    End Sub

#End Region
#Region "Copy"

    ''' <summary>
    ''' Finds the 2D chart behind the active document, renders it into a bitmap, writes a copy to a
    ''' fresh folder under the workspace mail directory, and places the image on the clipboard. Only
    ''' the five query form types listed below can supply a chart. Any other type leaves chart as
    ''' Nothing, and the method returns without a message.
    ''' </summary>
    Private Sub MenuCopyGraphToClipboard(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditCopyGraphToClipboard.Click

        If (Me.DockingManager.ActiveDocument Is Nothing) Then
            Exit Sub
        End If
        If (Me.DockingManager.ActiveDocument.DockHandler().Form.Tag Is Nothing) Then
            Exit Sub
        End If
        Dim chart As C1.Win.C1Chart.C1Chart = Nothing
        Select Case True
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryDashboardSource)
                ' Each case checks the graph panel flag, then the graph source, then its chart
                ' control. A document with no graph shown therefore leaves chart as Nothing
                ' instead of raising a null reference.
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).IsGraphPanelPresent = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource.Chart2DControl Is Nothing) Then
                            chart = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource.Chart2DControl
                        End If
                    End If
                End If
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryDesignerSource)
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).IsGraphPanelPresent = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsGraph2DSource.Chart2DControl Is Nothing) Then
                            chart = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsGraph2DSource.Chart2DControl
                        End If
                    End If
                End If
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryResultsSource))
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).IsGraphPanelPresent = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsGraph2DSource.Chart2DControl Is Nothing) Then
                            chart = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsGraph2DSource.Chart2DControl
                        End If
                    End If
                End If
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource))
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).IsGraphPanelPresent = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.Chart2DControl Is Nothing) Then
                            chart = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.Chart2DControl
                        End If
                    End If
                End If

            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource))
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).IsGraphPanelPresent = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.Chart2DControl Is Nothing) Then
                            chart = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.Chart2DControl
                        End If
                    End If
                End If
        End Select
        ' Reached when the type matched no case, or when any link in the panel, source and control
        ' chain was missing.
        If (chart Is Nothing) Then
            Exit Sub
        End If
        Try
            Using chartGraphics As System.Drawing.Graphics = chart.CreateGraphics
            ' This Bitmap overload takes its resolution from the chart's Graphics surface. A chart
            ' with zero width or height makes this constructor throw an ArgumentException, which
            ' the Catch below reports.
            Using bitmap As System.Drawing.Bitmap = New System.Drawing.Bitmap(chart.Width, chart.Height, chartGraphics)
            Dim directoryString As String = ""
            If (Not bitmap Is Nothing) Then
                ' Each copy goes into its own folder under MailDirectory, named by GuidHelper, so
                ' repeated copies do not overwrite one another's CubePlayer.bmp.
                directoryString = Me.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
                Dim directory As DirectoryInfo = New DirectoryInfo(directoryString)
                ' If a folder with that name already exists, it is deleted recursively, so Create
                ' always yields an empty folder.
                If (directory.Exists = True) Then
                    directory.Delete(True)
                End If
                directory.Create()
                ' The bitmap is saved to disk before it is placed on the clipboard. If anything in
                ' this block throws, the Catch shows the error message and the clipboard is not set.
                chart.DrawToBitmap(bitmap, New Rectangle(0, 0, chart.Width, chart.Height))
                bitmap.Save(directory.FullName & "\CubePlayer.bmp")
                Clipboard.SetImage(bitmap)
                bitmap.Dispose()
            End If
            End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format("Unexpected exception:" & vbCrLf & "{0}", ex.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the whole grid of the active document as Unicode text. Unlike the graph handler, this
    ''' one matches the type by its full type name string, so renaming or moving one of these
    ''' classes stops its case from matching. The print form and every unlisted type return at once
    ''' without touching the clipboard.
    ''' </summary>
    Private Sub MenuCopyTableToClipboard(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditCopyGridToClipboard.Click
        If (Me.DockingManager.ActiveDocument Is Nothing) Then
            Exit Sub
        End If
        If (Me.DockingManager.ActiveDocument.DockHandler().Form.Tag Is Nothing) Then
            Exit Sub
        End If
        Dim gridControl As C1.Win.C1FlexGrid.C1FlexGrid = Nothing
        Select Case True
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource")
                ' The grid is used only when IsTableDisplayEnabled is True and both the table
                ' source and its grid control exist. Otherwise gridControl stays Nothing, and the
                ' method returns below.
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).IsTableDisplayEnabled = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource() Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource.GridQueryControl Is Nothing) Then
                            gridControl = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource.GridQueryControl
                        End If
                    End If
                End If
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource")
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).IsTableDisplayEnabled = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource() Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource.GridQueryControl Is Nothing) Then
                            gridControl = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource.GridQueryControl
                        End If
                    End If
                End If

            ' The print form is excluded by its own case and returns before any grid lookup.
            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource")
                Exit Sub

            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource")
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).IsTableDisplayEnabled = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource() Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource.GridQueryControl Is Nothing) Then
                            gridControl = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource.GridQueryControl
                        End If
                    End If
                End If

            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource")
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).IsTableDisplayEnabled = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsTableSource() Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsTableSource.GridQueryControl Is Nothing) Then
                            gridControl = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsTableSource.GridQueryControl
                        End If
                    End If
                End If

            Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource")
                If (CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).IsTableDisplayEnabled = True) Then
                    If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsTableSource() Is Nothing) Then
                        If (Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsTableSource.GridQueryControl Is Nothing) Then
                            gridControl = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsTableSource.GridQueryControl
                        End If
                    End If
                End If
            Case Else
                Exit Sub
        End Select
        If (gridControl Is Nothing) Then
            Exit Sub
        End If
        Try
            Dim clipboardString As String = ""
            ' The range runs from row 0, column 0 to the last row and column, so fixed header rows
            ' and columns are included. For a grid of 5 rows and 3 columns, the range is (0,0) to
            ' (4,2).
            Dim crange As C1.Win.C1FlexGrid.CellRange = gridControl.GetCellRange(0, 0, gridControl.Rows.Count - 1, gridControl.Cols.Count - 1)
            ' Selecting with False changes the grid's selection to the full range without
            ' scrolling it into view, and that selection stays on screen after the copy. Clip then
            ' returns the text of the selection.
            gridControl.Select(crange, False)
            clipboardString = gridControl.Clip
            ' An empty result leaves whatever the clipboard held before.
            If (clipboardString <> "") Then
                Clipboard.SetText(clipboardString, TextDataFormat.UnicodeText)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Unexpected exception:" & vbCrLf & "{0}", ex.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region

#End Region


    ''' <summary>
    ''' Opens a query passed as text. The query is written to remote.dyndoc-cfg in the user's
    ''' desktop folder, and that single path is handed to ExternalCall. WriteAllText replaces any
    ''' earlier file of that name. The .dyndoc-cfg extension routes the file to
    ''' AddExistingDynamicDocument in the dynamic document explorer. The file is left on the desktop
    ''' afterward.
    ''' </summary>
    Friend Sub RemoteCall(ByVal query As String)
        Dim tempPath As String = String.Format("{0}\remote.dyndoc-cfg", Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        File.WriteAllText(tempPath, query)
        ExternalCall(New String() {tempPath})
    End Sub

    ''' <summary>
    ''' Opens each path in MyCmdArgs, in order, according to its extension. Empty strings and paths
    ''' that do not exist are skipped without a message. Each file has its own Catch, so a failing
    ''' file shows a message and the loop continues with the next one.
    ''' </summary>
    Friend Sub ExternalCall(ByVal MyCmdArgs() As String)
        Dim MyCurrentFile As String
        Try
            For Each myFileStr As String In MyCmdArgs
                Try
                MyCurrentFile = myFileStr
                If (MyCurrentFile <> "") Then
                    If (File.Exists(MyCurrentFile) = True) Then
                        Dim MyFileInfo As New FileInfo(MyCurrentFile)
                        ' Files ending in .mdx and .bbk are tested before the Select below and go
                        ' to the workspace explorer's AddExistingM4Item and AddExistingProclarity
                        ' calls.
                        If (MyFileInfo.Extension.ToLower = ".mdx") Then
                            Me.DCWorkspaceExplorer.WorkspaceExplorerControl.AddExistingM4Item(MyCurrentFile)
                        ElseIf (MyFileInfo.Extension.ToLower = ".bbk") Then
                            Me.DCWorkspaceExplorer.WorkspaceExplorerControl.AddExistingProclarity(MyCurrentFile)
                        Else
                            ' The extension is compared in lower case, so "Report.Dashboard-cfg"
                            ' matches ".dashboard-cfg", and every case below is written in lower
                            ' case.
                            Select Case MyFileInfo.Extension.ToLower
                                Case ".designer-cfg"
                                    ' The Backup and Basic editions may not open designer files.
                                    ' Exit For stops the whole loop, not just this file. For
                                    ' example, with the arguments {a.designer-cfg,
                                    ' b.dashboard-cfg} in the Basic edition, the restriction
                                    ' message appears and b is never opened.
                                    If (FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Backup) Then
                                        FormMain.MainForm.EditionRestrictionMessasge("D")
                                        Exit For
                                    ElseIf (FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Basic) Then
                                        FormMain.MainForm.EditionRestrictionMessasge("D")
                                        Exit For
                                    Else
                                        Me.DCWorkspaceExplorer.WorkspaceExplorerControl.AddExistingItem(MyCurrentFile)
                                    End If
                                ' Editor files go to the same AddExistingItem call as designer
                                ' files, but without an edition check.
                                Case ".editor-cfg"
                                    Me.DCWorkspaceExplorer.WorkspaceExplorerControl.AddExistingItem(MyCurrentFile)
                                Case ".dashboard-cfg"
                                    Me.DCProjectExplorer.DashBoardExplorerControl.AddExistingDashBoard(MyFileInfo, False, False, True, True)
                                Case ".sreport-cfg"
                                    Me.DCProjectExplorer.StaticReportExplorerControl.AddExistingStaticReport(MyFileInfo, False, True)
                                Case ".dyndoc-cfg"
                                    Me.DCProjectExplorer.DynamicDocumentExplorerControl.AddExistingDynamicDocument(MyFileInfo, False, True, False)
                                Case ".abcanalysis-cfg"
                                    ' The Basic and Standard editions are blocked here. As in the
                                    ' designer case, Exit For skips every remaining file in
                                    ' MyCmdArgs.
                                    If (FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Basic Or FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Standard) Then
                                        FormMain.MainForm.EditionRestrictionMessasge("ABC")
                                        Exit For
                                    Else
                                        ' Any other edition runs the ABC analysis directly from
                                        ' the file's full path.
                                        ExecuteABCAnalyis(MyFileInfo.FullName)
                                    End If
                                Case Else
                                    ' Errors raised by the shell are shown, and the loop then
                                    ' moves on to the next file. Errors anywhere else for a file
                                    ' are shown the same way by the Catch around that file.
                                    Try
                                        GarroTix.Utility.Shell.Execute(MyFileInfo.FullName)
                                    Catch ex As Exception
                                        MessageBox.Show(String.Format("Unexpected exception:" & vbCrLf & "{0}", ex.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    End Try
                            End Select
                        End If
                    End If
                End If
                Catch ex As Exception
                    MessageBox.Show(String.Format("Unexpected exception:" & vbCrLf & "{0}", ex.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            Next
        Catch ex As Exception
        End Try
        ' This line sits outside both Try blocks. It runs whether the loop finishes, leaves early
        ' through Exit For, or ends in the outer Catch.
        MainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the export dialog for a dynamic document and returns True only when the dialog reports
    ''' DialogOk. In that case MyFileName receives the ItemFile chosen in the dialog. When the
    ''' dialog is cancelled, MyFileName keeps its incoming value. Any exception makes the function
    ''' return False.
    ''' </summary>
    Friend Function MoveDyndocToLocalRepository(ByRef MyFileInfo As FileInfo, ByRef MyFileName As String) As Boolean
        Dim myItemName As String
        Dim myAborted As Boolean = False

        Try
            myItemName = ""
            myAborted = False
            ' Derives the bare item name. FileInfo.Name has no directory part, so removing
            ' DirectoryName and the slashes normally changes nothing. Replace removes every
            ' occurrence of the extension, not only the trailing one:
            ' "a.dyndoc-cfg-old.dyndoc-cfg" has the extension ".dyndoc-cfg" and becomes "a-old". A
            ' file with no extension passes an empty search string, and Replace then returns the
            ' name unchanged.
            myItemName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            myItemName = Replace(myItemName, "\", "")
            myItemName = Replace(myItemName, "/", "")
            myItemName = Replace(myItemName, MyFileInfo.Extension, "")
            Dim MyDialog As New DialogExportToLocalRepository(MyFileInfo.FullName)
            MyDialog.ItemName = myItemName
            ' The dialog opens in the configured dynamic document directory. Among these
            ' functions, only this one also sets ItemExtension.
            MyDialog.ItemLocation = FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory
            MyDialog.ExportType = DialogExportToLocalRepository.ExportTypeEnum.DynDoc
            MyDialog.ItemExtension = ".dyndoc-cfg"
            MyDialog.AllowReplacing = True
            MyDialog.ShowDialog(Me)
            ' A confirmed dialog is the only path that sets MyFileName and the True result. The
            ' dialog is then detached from this form and disposed.
            If (MyDialog.DialogOk = True) Then
                MyFileName = MyDialog.ItemFile
                myAborted = True
            End If
            Me.RemoveOwnedForm(MyDialog)
            MyDialog.Dispose()
            MyDialog = Nothing
            Return myAborted
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Follows the same flow as the dynamic document version. It starts in DashBoardDirectory with
    ''' the Dashboard export type and leaves ItemExtension unset. True means the user confirmed, and
    ''' only then is MyFileName assigned.
    ''' </summary>
    Friend Function MoveDashboardToLocalRepository(ByRef MyFileInfo As FileInfo, ByRef MyFileName As String) As Boolean
        Dim myItemName As String
        Dim myAborted As Boolean = False

        Try
            myItemName = ""
            myAborted = False
            myItemName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            myItemName = Replace(myItemName, "\", "")
            myItemName = Replace(myItemName, "/", "")
            myItemName = Replace(myItemName, MyFileInfo.Extension, "")
            Dim MyDialog As New DialogExportToLocalRepository(MyFileInfo.FullName)
            MyDialog.ItemName = myItemName
            MyDialog.ItemLocation = FormMain.MainForm.CPConfiguration.DashBoardDirectory
            MyDialog.ExportType = DialogExportToLocalRepository.ExportTypeEnum.Dashboard
            MyDialog.AllowReplacing = True
            MyDialog.ShowDialog(Me)
            If (MyDialog.DialogOk = True) Then
                MyFileName = MyDialog.ItemFile
                myAborted = True
            End If
            Me.RemoveOwnedForm(MyDialog)
            MyDialog.Dispose()
            MyDialog = Nothing
            Return myAborted
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Follows the same flow for static reports, starting in StaticReportDirectory with the
    ''' StaticReport export type. MyFileName is assigned only when the dialog reports DialogOk, and
    ''' exceptions return False.
    ''' </summary>
    Friend Function MoveStaticReportToLocalRepository(ByRef MyFileInfo As FileInfo, ByRef MyFileName As String) As Boolean
        Dim myItemName As String
        Dim myAborted As Boolean = False

        Try
            myItemName = ""
            myAborted = False
            myItemName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            myItemName = Replace(myItemName, "\", "")
            myItemName = Replace(myItemName, "/", "")
            myItemName = Replace(myItemName, MyFileInfo.Extension, "")
            Dim MyDialog As New DialogExportToLocalRepository(MyFileInfo.FullName)
            MyDialog.ItemName = myItemName
            MyDialog.ItemLocation = FormMain.MainForm.CPConfiguration.StaticReportDirectory
            MyDialog.ExportType = DialogExportToLocalRepository.ExportTypeEnum.StaticReport
            MyDialog.AllowReplacing = True
            MyDialog.ShowDialog(Me)
            If (MyDialog.DialogOk = True) Then
                MyFileName = MyDialog.ItemFile
                myAborted = True
            End If
            Me.RemoveOwnedForm(MyDialog)
            MyDialog.Dispose()
            MyDialog = Nothing
            Return myAborted
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Designer variant, starting in DesignersDirectory. It takes no file name parameter, so the
    ''' caller learns only whether the dialog reported DialogOk, not where the item was written.
    ''' Exceptions return False.
    ''' </summary>
    Friend Function MoveDesignerToLocalRepository(ByRef MyFileInfo As FileInfo) As Boolean
        Dim myItemName As String
        Dim myAborted As Boolean = False

        Try
            myItemName = ""
            myAborted = False
            myItemName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            myItemName = Replace(myItemName, "\", "")
            myItemName = Replace(myItemName, "/", "")
            myItemName = Replace(myItemName, MyFileInfo.Extension, "")
            Dim MyDialog As New DialogExportToLocalRepository(MyFileInfo.FullName)
            MyDialog.ItemName = myItemName
            MyDialog.ItemLocation = FormMain.MainForm.CPConfiguration.DesignersDirectory
            MyDialog.ExportType = DialogExportToLocalRepository.ExportTypeEnum.Designer
            MyDialog.AllowReplacing = True
            MyDialog.ShowDialog(Me)
            If (MyDialog.DialogOk = True) Then
                myAborted = True
            End If
            Me.RemoveOwnedForm(MyDialog)
            MyDialog.Dispose()
            MyDialog = Nothing
            Return myAborted
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' ABC analysis variant, starting in ABCAnalysisDirectory. Like the designer version, it
    ''' returns only the confirmation flag, and an exception yields False.
    ''' </summary>
    Friend Function MoveABCToLocalRepository(ByRef MyFileInfo As FileInfo) As Boolean
        Dim myItemName As String
        Dim myAborted As Boolean = False

        Try
            myItemName = ""
            myAborted = False
            myItemName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            myItemName = Replace(myItemName, "\", "")
            myItemName = Replace(myItemName, "/", "")
            myItemName = Replace(myItemName, MyFileInfo.Extension, "")
            Dim MyDialog As New DialogExportToLocalRepository(MyFileInfo.FullName)
            MyDialog.ItemName = myItemName
            MyDialog.ItemLocation = FormMain.MainForm.CPConfiguration.ABCAnalysisDirectory
            MyDialog.ExportType = DialogExportToLocalRepository.ExportTypeEnum.ABC
            MyDialog.AllowReplacing = True
            MyDialog.ShowDialog(Me)
            If (MyDialog.DialogOk = True) Then
                myAborted = True
            End If
            Me.RemoveOwnedForm(MyDialog)
            MyDialog.Dispose()
            MyDialog = Nothing
            Return myAborted
        Catch ex As Exception
        End Try
        Return False
    End Function



End Class
End Namespace
