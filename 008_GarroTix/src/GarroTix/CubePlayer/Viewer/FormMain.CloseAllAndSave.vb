' Runs the main window's Close All and Save menu commands, and builds a query editor from the
' source behind a drill-through window. Close All takes a snapshot of the docked documents,
' leaving out the start page, and calls OnClose on each form whose type it recognises. Save sends
' the active document to its own OnSave according to its exact type. A drill-through window is
' instead saved by a helper chosen by the source object it holds. CreateEditorDrillThrough finds a
' Solution, creating one through GetSolution when needed, then looks for the item in that
' solution's Editors folder and keeps the new editor in qedd.
Option Explicit On

Imports System.Xml
Imports System.IO

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable
Imports C1.Win.C1Preview
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1Input
Imports C1.Win.C1Ribbon
Imports C1.C1Excel

Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Imports GarroTix.Connectors.MSOlap80.AdomdApp.Common
Imports GarroTix.Connectors.MSOlap80.AdomdApp.SystemConfig
Imports GarroTix.Connectors.MSOlap80.AdomdImports
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.CubePlayer.Viewer.DBMappings
Imports GarroTix.Connectors.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.InteropAdomd.Presentation
Imports GarroTix.Connectors.MSOlap80.Servers
Imports GarroTix.Controls.MSOlap80.InteropAdomd


Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormMain

        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region "PART 1.0 MAIN"

#Region "Local Variables"
        ''' <summary>
        ''' Holds the editor from the latest CreateEditorDrillThrough call. Each creation overwrites
        ''' it, and it becomes Nothing when the create call returns Nothing.
        ''' </summary>
        Private qedd As QueryEditor

#End Region

#Region "Public Properties"

#End Region

#Region "Private Methods"


        ''' <summary>
        ''' Closes every docked document except the start page by calling its form's OnClose. Forms
        ''' are matched by exact runtime type, so an unlisted form type, or a subclass of a listed
        ''' one, stays open.
        ''' </summary>
        Friend Sub OnMenuWindowsCloseAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuWindowsCloseAll.Click

            Dim doc As GarroTix.DockingManager.DockContent
            Dim aList As ArrayList
            Dim i As Integer

            ' The empty first branch lets Close All go ahead when nothing is active. It stops only
            ' when an active document exists whose form has no Tag.
            If Me.DockingManager.ActiveDocument Is Nothing Then
            ElseIf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            End If

            ' An exception from any OnClose jumps to the empty Catch. Documents later in the list
            ' are then not visited, and no message is shown.
            Try

                Dim dc As GarroTix.DockingManager.IDockContent
                ' Documents are copied into a separate list first, so the closing loop walks a
                ' fixed snapshot rather than the docking manager's live collection.
                aList = New ArrayList
                For Each dc In Me.DockingManager.Documents
                    doc = dc
                    ' The start page is left out by comparing its full type name as text, so
                    ' renaming or moving that class would stop it matching.
                    If Not doc.GetType.FullName = "GarroTix.CubePlayer.Viewer.FormStartPage" Then
                        aList.Add(doc)
                    End If
                Next

                ' When only the start page is open, there is nothing to close and the refresh
                ' below is skipped.
                If aList.Count = 0 Then
                    Exit Sub
                End If

                For i = 0 To aList.Count - 1
                    doc = aList(i)
                    ' Select Case True runs the first Case whose test is True. Each test compares
                    ' Type objects with Is, which is an exact match.
                    Select Case True
                        Case doc.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                            DirectCast(doc.DockHandler.Form, FormQueryDashboardSource).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                            DirectCast(doc.DockHandler.Form, FormQueryDesignerSource).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormQueryPrintSource)
                            DirectCast(doc.DockHandler.Form, FormQueryPrintSource).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(QueryContextPrintSource)
                            DirectCast(doc.DockHandler.Form, QueryContextPrintSource).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                            DirectCast(doc.DockHandler.Form, FormQueryResultsSource).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                            DirectCast(doc.DockHandler.Form, FormQueryStaticReportSingleSource).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                            DirectCast(doc.DockHandler.Form, FormQueryStaticReportMultiSource).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                            DirectCast(doc.DockHandler.Form, FormABCAnalysisDesigner).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                            DirectCast(doc.DockHandler.Form, FormMDXQuerySource).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormQueryTableSubtotals1)
                            DirectCast(doc.DockHandler.Form, FormQueryTableSubtotals1).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormReportViewer)
                            DirectCast(doc.DockHandler.Form, FormReportViewer).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormQueryDrillThrough)
                            DirectCast(doc.DockHandler.Form, FormQueryDrillThrough).OnClose(Nothing, EventArgs.Empty)
                        Case doc.DockHandler.Form.GetType Is GetType(FormQueryKPIResultsSource)
                            DirectCast(doc.DockHandler.Form, FormQueryKPIResultsSource).OnClose(Nothing, EventArgs.Empty)

                    End Select
                Next

                aList.Clear()
                Me.DockingManager.Refresh()

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' There must be an active document whose form has a Tag.
        ''' </summary>
        Friend Sub OnMenuFileSave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileSave.Click

            If Me.DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            ElseIf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            End If

            ' The dispatch tests the form's type, but the cast is applied to ActiveDocument
            ' itself, so each listed type must be both the docked content and its form. Types
            ' missing from this list, such as the report viewer or the subtotals table, save
            ' nothing.
            Select Case True
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormStartPage)
                    DirectCast(Me.DockingManager.ActiveDocument, FormStartPage).OnSave(Nothing, EventArgs.Empty)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                    DirectCast(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnSave(Nothing, EventArgs.Empty)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                    DirectCast(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnSave(Nothing, EventArgs.Empty)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryPrintSource)
                    DirectCast(Me.DockingManager.ActiveDocument, FormQueryPrintSource).OnSave(Nothing, EventArgs.Empty)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                    DirectCast(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnSave(Nothing, EventArgs.Empty)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                    DirectCast(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnSave(Nothing, EventArgs.Empty)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                    DirectCast(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnSave(Nothing, EventArgs.Empty)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                    DirectCast(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).OnSave(Nothing, EventArgs.Empty)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                    DirectCast(Me.DockingManager.ActiveDocument, FormMDXQuerySource).OnSave(Nothing, EventArgs.Empty)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDrillThrough)
                    ' A drill-through window picks its save helper by source: the editor first,
                    ' then the designer, then the dashboard panel. A window with none of these
                    ' saves nothing.
                    Dim f As FormQueryDrillThrough = Me.DockingManager.ActiveDocument.DockHandler.Form
                    Dim QueryText As String = ""
                    Dim ParentItemLocation As String = ""
                    Dim ItemLocation As String = ""
                    Dim ItemName As String = ""
                    Dim ReGenerate As Boolean = False
                    Dim msg As String = ""
                    If f IsNot Nothing AndAlso f.mvarQueryEditor IsNot Nothing Then
                        SaveDrillThroughEditor(f)
                    ElseIf f IsNot Nothing AndAlso f.mvarQueryDesigner IsNot Nothing Then
                        SaveDrillThroughDesigner(f)
                    ElseIf f IsNot Nothing AndAlso f.mvarQueryPanel IsNot Nothing Then
                        SaveDrillThroughPanel(f)
                    End If
            End Select

            ' Reached after any dispatch, including one where no type matched; only the two early
            ' exits above skip the cursor reset.
            MainForm.Cursor = System.Windows.Forms.Cursors.Default
        End Sub

        ''' <summary>
        ''' Builds a query editor from the source behind a drill-through window. It checks the
        ''' designer first, then the editor, then the panel, which is a different order from the
        ''' save dispatch.
        ''' </summary>
        Private Sub CreateEditorDrillThrough(ByVal ff As FormQueryDrillThrough)

            If ff Is Nothing Then
                Exit Sub
            End If

            Dim sourcefile = String.Empty
            Dim destfile As String
            Dim sourcename = String.Empty
            Dim sol As Solution
            Dim xml As String = Nothing


            Select Case True
                Case ff.mvarQueryDesigner IsNot Nothing
                    sol = ff.mvarQueryDesigner.Solution
                    sourcename = ff.mvarQueryDesigner.ItemName
                Case ff.mvarQueryEditor IsNot Nothing
                    Dim SourceQuery As QueryEditor = ff.mvarQueryEditor
                    xml = SourceQuery.GetQueryExceptionsInnerXML

                    sol = ff.mvarQueryEditor.Solution
                    sourcename = ff.mvarQueryEditor.ItemName
                Case ff.mvarQueryPanel IsNot Nothing
                    sol = ff.mvarQueryPanel.Solution
                    sourcename = ff.mvarQueryPanel.ItemName
                Case Else
                    Exit Sub
            End Select

            ' GetSolution returns Nothing whenever the window has no dashboard panel, and that
            ' ends this call.
            If sol Is Nothing Then
                sol = GetSolution(ff.mvarQueryPanel)
                If sol Is Nothing Then
                    Exit Sub
                End If
            End If

            ' The Editors folder lies under the project location and the solution name; for a
            ' project location Proj and a solution Sales it is Proj\Sales\Editors.
            destfile = sol.Project.ItemLocation & "\" & sol.ItemName & "\Editors"

            If CheckFolderExists(destfile) Then
                sourcefile = CheckFileExists(destfile, sourcename)
            End If

            ' sourcefile stays empty when the Editors folder is missing or CheckFileExists returns
            ' an empty name. Either empty value ends the call before any editor is built.
            If sourcefile = "" Then Exit Sub
            If sourcename = "" Then Exit Sub

            Dim ErrorInfo As VirtualErrorInfoBase = Nothing

            ' Only designer and panel sources produce an editor. A window that holds only an
            ' editor source reaches Case Else and leaves qedd unchanged.
            Select Case True
                Case ff.mvarQueryDesigner IsNot Nothing
                    qedd = CreateQueryFileFromDesigner(sol, sourcefile, sourcename, ErrorInfo, ff.mvarQueryDesigner)
                    If qedd IsNot Nothing Then
                        ' An exception from Paste or from setting Show2DGraph is discarded, and
                        ' qedd keeps the editor that was just created.
                        Try
                            Paste(ff.mvarQueryDesigner, False, True)
                            qedd.Show2DGraph = IsGraphPanelPresent()
                        Catch ex As Exception
                        End Try
                    End If
                Case ff.mvarQueryPanel IsNot Nothing
                    qedd = CreateQueryFileFromDasboardPanel(sol, sourcefile, sourcename, ErrorInfo, ff.mvarQueryPanel)
                    If qedd IsNot Nothing Then
                        Try
                            Paste(ff.mvarQueryPanel, False, True)
                            qedd.Show2DGraph = IsGraphPanelPresent()
                        Catch ex As Exception
                        End Try
                    End If
                Case Else
                    Exit Sub
            End Select

        End Sub
        ''' <summary>
        ''' Creates, registers and returns a new Solution for a dashboard panel, or returns Nothing.
        ''' If the panel or any part of the workspace explorer is missing, it returns Nothing
        ''' without showing the message at the end.
        ''' </summary>
        Private Function GetSolution(ByVal qp As QueryDashBoardPanel) As Solution
            If qp Is Nothing Then
                Return Nothing
            End If

            If MainForm.DCWorkspaceExplorer Is Nothing Then
                Return Nothing
            End If

            If MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing Then
                Return Nothing
            End If

            If MainForm.DCWorkspaceExplorer.SolutionDirectory Is Nothing Then
                Return Nothing
            End If

            If MainForm.DCWorkspaceExplorer.Project Is Nothing Then
                Return Nothing
            End If

            Dim SolutionName As String = MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.GetSolutionName(1, 100000)
            Dim di As New System.IO.DirectoryInfo(MainForm.DCWorkspaceExplorer.SolutionDirectory.FullName & "\" & SolutionName)
            ' A Solution is created only when its folder does not exist yet. An existing folder
            ' falls through to the error message and Nothing, rather than being reused.
            If Not di.Exists Then
                di.Create()
                ' The Editors subfolder made here is the one CreateEditorDrillThrough searches for
                ' source items.
                di.CreateSubdirectory("Designers")
                di.CreateSubdirectory("Editors")
                di.CreateSubdirectory("Documents")


                Dim Project As Project = MainForm.DCWorkspaceExplorer.Project
                ' The function name acts as the local variable. Server, database and cube are
                ' copied from the panel onto the new solution.
                GetSolution = New Solution(Project)
                GetSolution.ItemName = SolutionName
                GetSolution.DisplayName = SolutionName
                GetSolution.ItemDescription = ""
                GetSolution.ServerName = qp.ServerName
                GetSolution.DatabaseName = qp.DatabaseName
                GetSolution.CubeName = qp.CubeName
                Dim ErrorInfo As VirtualErrorInfoBase = Nothing

                ' The solution is added to the explorer and returned only when registration
                ' succeeds. If it fails, the folders created above stay on disk and the error
                ' message is shown.
                If MainForm.DCWorkspaceExplorer.Project.RegisterSolution(GetSolution, ErrorInfo) Then
                    MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddSolution(GetSolution, False, False)
                    Return GetSolution
                End If
            End If


            MessageBox.Show(Me, "Could not create new window", "Operation Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Function

#End Region

#End Region

    End Class

End Namespace
