' Handles the main form's keyboard shortcuts. One KeyDown handler first checks a few key
' combinations: Alt+W, Ctrl+F, Ctrl+H and Ctrl+F1. It then sends function keys, Delete and Enter
' to whichever of three places is active: the project explorer, the workspace explorer, or the
' active document. Inside an explorer, the Name of the selected tab page picks the explorer
' control whose menu handler runs, so each key acts like that tab's matching menu command. In
' documents, FormMDXQuerySource is tested separately for most keys, while other documents call the
' small helper methods at the end of the file. A local flag that starts True decides whether the
' key press is suppressed, and exceptions from the commands are caught and handed to Ostalo.E so
' they do not leave the event.
Imports Microsoft.AnalysisServices.AdomdClient



Imports System.ComponentModel

Imports C1.Win.C1Preview

Imports GarroTix.Connectors.MSOLap80
Imports GarroTix.Connectors.MSOlap80.Enums
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Conversions
Imports GarroTix.Connectors.MSOlap80.Objects
Imports GarroTix.Connectors.MSOlap80.CommonInterfaces
Imports GarroTix.Connectors.MSOlap80.Common.Exceptions
Imports GarroTix.Connectors.MSOlap80.Common.Dialogs
Imports GarroTix.Connectors.MSOlap80.Common.Delegates
Imports GarroTix.Connectors.MSOlap80.InteropAdomd

Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Report.MSOlap80.MG

Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.LFExplorer
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.FolderExplorers
Imports GarroTix.Controls.MSOlap80.FolderExplorers.LongFolders

Imports GarroTix.Editors.MSOlap80
Imports GarroTix.Editors.MSOlap80.Editors
Imports GarroTix.Editors.MSOlap80.Editors.MDX
Imports GarroTix.Editors.MSOlap80.Editors.Regular
Imports GarroTix.Editors.MSOlap80.Editors.Regular.Dashboards

Imports GarroTix.Controls.MSOlap80.Common

Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Forms
Imports GarroTix.Orion.Forms.DockingForms

Imports GarroTix.Data.MSOlap80
Imports GarroTix.Data.MSOlap80.FolderDescriptions

Imports GarroTix.Utility
Imports System.Xml.XPath

Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports GarroTix.Data.MSOlap80.Dashboards

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region " MAIN FORM "

#Region " EVENT HANDLERS "

        '------------------------------------------------------------------------------------------------------------
        'EVENT HANDLERS
        '------------------------------------------------------------------------------------------------------------
        Private Sub FormMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

            If e.Control AndAlso e.KeyCode = Keys.W Then
                Dim noperation = String.Empty
            End If

            ' Alt+W calls OnMenuWindowsWindows under either language setting and returns at once.
            ' No later test sees the key, and e.SuppressKeyPress is not touched on this path.
            If MainForm.SelectedLanguage = LanguageEnum.ENGLISH Then
                If e.Alt AndAlso e.KeyCode = Keys.W Then
                    OnMenuWindowsWindows(sender, e)
                    Return
                End If
            Else
                If e.Alt AndAlso e.KeyCode = Keys.W Then
                    OnMenuWindowsWindows(sender, e)
                    Return
                End If
            End If

            ' Ctrl+F in a FormQueryDesignerSource document opens the find of its
            ' StandardDimensionSource, when it has one, and returns without suppressing the key.
            ' The type test is exact, so designer documents never reach the Ctrl+F test below,
            ' which only matches FormMDXQuerySource.
            If e.Control AndAlso e.KeyCode = Keys.F AndAlso ActiveDocumentType Is GetType(FormQueryDesignerSource) Then
                Dim designer = DirectCast(ActiveDocument, FormQueryDesignerSource)
                If designer IsNot Nothing AndAlso designer.StandardDimensionSource IsNot Nothing Then
                    designer.StandardDimensionSource.ShowFind()
                End If
                Return
            End If


            ' Ctrl+F and Ctrl+H without Alt share one path in a FormMDXQuerySource document. When
            ' the source itself is activated, its own OnMenuFind runs; otherwise the find of its
            ' StandardDimensionTab opens. Both keys end suppressed. Ctrl+Alt+F or Ctrl+Alt+H fail
            ' this test, match no case below, and land in Case Else, which lets them through.
            If (e.Control AndAlso e.KeyCode = Keys.F AndAlso Not e.Alt AndAlso ActiveDocumentType Is GetType(FormMDXQuerySource)) _
                Or (e.Control AndAlso e.KeyCode = Keys.H AndAlso Not e.Alt AndAlso ActiveDocumentType Is GetType(FormMDXQuerySource)) Then
                Dim source = DirectCast(ActiveDocument, FormMDXQuerySource)
                Dim mdxTab As CalculatedDimensionSource = source.StandardDimensionTab
                If source IsNot Nothing AndAlso mdxTab IsNot Nothing Then
                    If source.IsActivated Then
                        source.OnMenuFind(sender, e)
                    Else
                        mdxTab.ShowFind()
                    End If
                End If
                e.SuppressKeyPress = True
                Return
            Else
                ' Starts True, so a handled key is swallowed by default. Each branch that wants
                ' the key to go on to the focused control sets it False, and only the Select Case
                ' path copies it into e.SuppressKeyPress at the end. For example, F10 in any
                ' document ends False and passes on, while F2 in a designer document keeps True
                ' and is swallowed.
                Dim _SupressKeyPress As Boolean = True

                ' Ctrl+F1 outside a FormMDXQuerySource document calls OnNotes; in that document
                ' nothing is opened here. Because this branch never reaches the final assignment,
                ' it sets e.SuppressKeyPress itself, so Ctrl+F1 is always suppressed.
                If e.Control AndAlso e.KeyCode = Keys.F1 Then
                    Dim url As String = ""

                    Try
                        If (ActiveDocumentType IsNot GetType(FormMDXQuerySource)) Then
                            Me.OnNotes(Me, Nothing)
                        Else
                            Dim mdxHelpUrl As String = "http://help.example/cpag/mdx_construct/"

                        End If


                    Catch ex As Exception
                        ' Exceptions are caught and handed to Ostalo.E instead of escaping the
                        ' KeyDown event. The same Try pattern guards most of the key cases below.
                        Ostalo.E(ex)
                    End Try
                    _SupressKeyPress = False
                    e.SuppressKeyPress = True
                ElseIf e.KeyCode = Keys.F3 AndAlso MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Group3 Then
                    EditionRestrictionMessasge("E")
                ElseIf e.KeyCode = Keys.F3 AndAlso MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Group2 Then
                    EditionRestrictionMessasge("E")
                ElseIf e.KeyCode = Keys.F3 AndAlso MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Group4 Then
                    EditionRestrictionMessasge("E")
                Else
                    ' Dispatch is by e.KeyCode alone, so modifiers are ignored here: Shift+F5 or
                    ' Ctrl+F5 take the same branch as F5. For each key the order is: an activated
                    ' project explorer, then an activated workspace explorer, then the active
                    ' document. Keys without a case fall to Case Else and are never suppressed.
                    Select Case e.KeyCode

                        Case Windows.Forms.Keys.F12 'CLOSE ALL
#Region "Close All (F12)"
                            If Not (ActiveDocumentType Is GetType(FormMDXQuerySource)) Then
                                ' Answering No returns before the final assignment, so the key is
                                ' not suppressed. Answering Yes runs OnMenuWindowsCloseAll and
                                ' then Configure(False), in that order, and keeps the press
                                ' suppressed.
                                If MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_CLOSE_ALL_DOCUMENTS, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                    Return
                                End If
                                OnMenuWindowsCloseAll(Nothing, EventArgs.Empty)
                                Configure(False)
                            Else
                                ' In a FormMDXQuerySource document, F12 closes nothing and the key
                                ' is passed on.
                                _SupressKeyPress = False

                            End If
#End Region

                        Case Windows.Forms.Keys.F4 ' Execute
#Region "Executed (F4)"
                            Try
                                ' F4 does nothing while either explorer is activated. In a
                                ' FormMDXQuerySource document it runs ExecutePopUp, and in a
                                ' designer it opens a new designer. Any other document runs
                                ' ExecuteCurrentObject. The flag is cleared after the Try on every
                                ' path, so F4 is never suppressed.
                                If DCProjectExplorer.IsActivated OrElse Me.DCWorkspaceExplorer.IsActivated Then
                                ElseIf Me.ActiveDocumentType Is GetType(FormMDXQuerySource) Then
                                    ExecutePopUp()
                                ElseIf Me.ActiveDocumentType Is GetType(FormQueryDesignerSource) Then
                                    Me.OnMenuWindowsNewDesigner(Me, Nothing)
                                Else
                                    ExecuteCurrentObject()
                                    _SupressKeyPress = False
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                            _SupressKeyPress = False
#End Region

                        Case Windows.Forms.Keys.F9 ' Help
#Region "Help (F9)"
                            ' F9 runs ExecuteExternalHelp and stays suppressed, except in
                            ' FormMDXQuerySource, where it does nothing here and passes on.
                            If (ActiveDocumentType IsNot GetType(FormMDXQuerySource)) Then
                                ExecuteExternalHelp()
                            Else
                                _SupressKeyPress = False
                            End If
#End Region

                        Case Windows.Forms.Keys.F5 ' Refresh
#Region "Refresh (F5)"
                            Try
                                ' The selected tab page's Name string chooses the explorer
                                ' control, so these literals must match the page names exactly. A
                                ' page with no Case, such as tpProjectExplorer, makes F5 do
                                ' nothing. On tpConnections, F5 opens a new designer through
                                ' MenuNewDesigner_Click, the same call Enter makes on that tab.
                                If DCProjectExplorer.IsActivated Then
                                    Dim selectedPage As String = DirectCast(DCProjectExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpProjectExplorer"
                                            'Do Nothing
                                        Case "tpLFRepository"
                                            DCProjectExplorer.LFRepostioryExplorer.OnMenuExecute(Me, New EventArgs)
                                        Case "tpStaticReport"
                                            ' StaticReportExplorerControl has an F5-specific
                                            ' handler, OnMenuExecuteItem_F5. Enter on the same tab
                                            ' calls OnMenuExecuteItem instead.
                                            DCProjectExplorer.StaticReportExplorerControl.OnMenuExecuteItem_F5(Me, New EventArgs)
                                        Case "tpDynamicDocumentExplorer"
                                            DCProjectExplorer.DynamicDocumentExplorerControl.OnMenuExecuteItem(Me, New EventArgs)
                                        Case "tpDashBoardExplorer"
                                            DCProjectExplorer.DashBoardExplorerControl.OnMenuExecuteItem(Me, New EventArgs)
                                        Case "tpConnections"
                                            DCProjectExplorer.ConnectionsExplorerControl.MenuNewDesigner_Click(Me, New EventArgs)
                                        Case "tpReportingServices"
                                            DCProjectExplorer.RSExplorer.OnMenuExecute(Me, New EventArgs)
                                    End Select
                                ElseIf DCWorkspaceExplorer.IsActivated Then
                                    ' In the workspace explorer, only tpHistory (MenuRun_Click)
                                    ' and tpDocumentGenerator run something on F5. The workspace,
                                    ' static report generator and dashboard generator tabs have
                                    ' empty cases, and the key stays suppressed there.
                                    Dim selectedPage As String = DirectCast(DCWorkspaceExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpWorkspace"
                                            'Do nothing
                                        Case "tpHistory"
                                            DCWorkspaceExplorer.HistoryExplorerControl.MenuRun_Click(Me, New EventArgs)
                                        Case "tpDocumentGenerator"
                                            DCWorkspaceExplorer.DocumentGeneratorControl.OnMenuExecuteItem(Me, New EventArgs)
                                        Case "tpStaticReportGenerator"
                                        Case "tpDashBoardGenerator"
                                    End Select

                                Else
                                    ' With no explorer activated, F5 in a document other than
                                    ' FormMDXQuerySource runs ExecuteCurrentObject and lets the
                                    ' key through. In FormMDXQuerySource it calls PreviewResult
                                    ' and the press stays suppressed: of the keys in this Select
                                    ' Case, F5 is the only one swallowed in that document.
                                    If Not (ActiveDocumentType Is GetType(FormMDXQuerySource)) Then
                                        _SupressKeyPress = False
                                        ExecuteCurrentObject()
                                    Else
                                        PreviewResult()
                                    End If
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
#End Region

                        Case Windows.Forms.Keys.F10 ' Filters
#Region "Filters (F10)"
                            ' F10 calls OnToolButtonShowFilters only in a document that is neither
                            ' FormMDXQuerySource nor FormQueryCommentSource. Both explorers and
                            ' those two documents ignore it. The flag is cleared after the Try on
                            ' all paths, so F10 is never suppressed.
                            Try
                                If DCProjectExplorer.IsActivated Then
                                    'Do nothing
                                ElseIf Me.DCWorkspaceExplorer.IsActivated Then
                                    'Do nothing
                                Else
                                    If (ActiveDocumentType IsNot GetType(FormMDXQuerySource) AndAlso ActiveDocumentType IsNot GetType(FormQueryCommentSource)) Then
                                        Me.OnToolButtonShowFilters(Me, Nothing)
                                    Else
                                        'do nothing
                                    End If
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                            _SupressKeyPress = False
#End Region
                        Case Windows.Forms.Keys.F2 ' Rename
#Region "Rename (F2)"
                            Try
                                ' F2 renames through the selected explorer tab. The project
                                ' explorer tree uses ProjectExplorerControl.RenameItem, while the
                                ' other tabs use their OnMenuRename handlers. tpReportingServices
                                ' has no case, so F2 does nothing there and stays suppressed.
                                If DCProjectExplorer.IsActivated Then
                                    Dim selectedPage As String = DirectCast(DCProjectExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpProjectExplorer"
                                            DCProjectExplorer.ProjectExplorerControl.RenameItem()
                                        Case "tpLFRepository"
                                            DCProjectExplorer.LFRepostioryExplorer.OnMenuRename(Me, New EventArgs)
                                        Case "tpStaticReport"
                                            DCProjectExplorer.StaticReportExplorerControl.OnMenuRename(Me, New EventArgs)
                                        Case "tpDynamicDocumentExplorer"
                                            DCProjectExplorer.DynamicDocumentExplorerControl.OnMenuRename(Me, New EventArgs)
                                        Case "tpDashBoardExplorer"
                                            DCProjectExplorer.DashBoardExplorerControl.OnMenuRename(Me, New EventArgs)
                                        Case "tpConnections"
                                            DCProjectExplorer.ConnectionsExplorerControl.OnMenuRename(Me, New EventArgs)
                                    End Select
                                ElseIf Me.DCWorkspaceExplorer.IsActivated Then
                                    ' In the workspace explorer, tpWorkspace renames through
                                    ' WorkspaceExplorerControl.RenameItem. The generator tabs use
                                    ' their own rename handlers, and tpHistory has an empty case.
                                    Dim selectedPage As String = DirectCast(DCWorkspaceExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpWorkspace"
                                            DCWorkspaceExplorer.WorkspaceExplorerControl.RenameItem()
                                        Case "tpHistory"
                                        Case "tpDocumentGenerator"
                                            DCWorkspaceExplorer.DocumentGeneratorControl.MenuRename_Click(Me, New EventArgs)
                                        Case "tpStaticReportGenerator"
                                            DCWorkspaceExplorer.StaticReportGeneratorControl.MenuRename_Click(Me, New EventArgs)
                                        Case "tpDashBoardGenerator"
                                            DCWorkspaceExplorer.DashBoardGeneratorControl.OnMenuRename(Me, New EventArgs)
                                    End Select

                                Else
                                    ' In a document, F2 runs RenameCurrentObject and stays
                                    ' suppressed. In FormMDXQuerySource nothing is renamed and the
                                    ' key passes on.
                                    If Not (ActiveDocumentType Is GetType(FormMDXQuerySource)) Then
                                        RenameCurrentObject()
                                    Else
                                        _SupressKeyPress = False
                                    End If
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
#End Region
                        Case Windows.Forms.Keys.Delete
#Region "Delete (Del)"
                            Try
                                ' Delete follows the same tab dispatch as rename. It adds a case
                                ' for tpReportingServices in the project explorer and for
                                ' tpHistory in the workspace explorer. Whatever runs, the flag is
                                ' cleared after the Try, so Delete is never suppressed.
                                If DCProjectExplorer.IsActivated Then
                                    Dim selectedPage As String = DirectCast(DCProjectExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpProjectExplorer"
                                            DCProjectExplorer.ProjectExplorerControl.DeleteItem()
                                        Case "tpLFRepository"
                                            DCProjectExplorer.LFRepostioryExplorer.OnMenuDelete(Me, New EventArgs)
                                        Case "tpStaticReport"
                                            DCProjectExplorer.StaticReportExplorerControl.OnMenuDelete(Me, New EventArgs)
                                        Case "tpDynamicDocumentExplorer"
                                            DCProjectExplorer.DynamicDocumentExplorerControl.OnMenuDelete(Me, New EventArgs)
                                        Case "tpDashBoardExplorer"
                                            DCProjectExplorer.DashBoardExplorerControl.OnMenuDelete(Me, New EventArgs)
                                        Case "tpConnections"
                                            DCProjectExplorer.ConnectionsExplorerControl.OnMenuDelete(Me, New EventArgs)
                                        Case "tpReportingServices"
                                            DCProjectExplorer.RSExplorer.OnMenuDelete(Me, New EventArgs)
                                    End Select
                                ElseIf Me.DCWorkspaceExplorer.IsActivated Then
                                    Dim selectedPage As String = DirectCast(DCWorkspaceExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpWorkspace"
                                            DCWorkspaceExplorer.WorkspaceExplorerControl.DeleteItem()
                                        Case "tpHistory"
                                            DCWorkspaceExplorer.HistoryExplorerControl.MenuDelete_Click(Me, New EventArgs)
                                        Case "tpDocumentGenerator"
                                            DCWorkspaceExplorer.DocumentGeneratorControl.MenuDelete_Click(Me, New EventArgs)
                                        Case "tpStaticReportGenerator"
                                            DCWorkspaceExplorer.StaticReportGeneratorControl.MenuDelete_Click(Me, New EventArgs)
                                        Case "tpDashBoardGenerator"
                                            DCWorkspaceExplorer.DashBoardGeneratorControl.OnMenuDelete(Me, New EventArgs)
                                    End Select
                                Else
                                    ' In a document, Delete calls DeleteCurrentObject unless the
                                    ' document is FormMDXQuerySource or DCCommentExplorer is
                                    ' activated. In those two cases no command runs.
                                    If Not (ActiveDocumentType Is GetType(FormMDXQuerySource)) AndAlso Not DCCommentExplorer.IsActivated Then
                                        DeleteCurrentObject()
                                    Else
                                        _SupressKeyPress = False
                                    End If
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                            _SupressKeyPress = False

#End Region
                        Case Windows.Forms.Keys.F6 ' New Document
#Region "New Document (F6)"
                            Try
                                ' F6 does nothing in either explorer. In a document other than
                                ' FormMDXQuerySource it calls OnMenuWindowsNewDocument; in that
                                ' document it runs ExecuteCurrentObject instead. The flag is
                                ' cleared afterwards, so F6 is never suppressed.
                                If DCProjectExplorer.IsActivated Then
                                    'Do nothing
                                ElseIf Me.DCWorkspaceExplorer.IsActivated Then
                                    'do nothing
                                Else
                                    If Not (ActiveDocumentType Is GetType(FormMDXQuerySource)) Then
                                        Me.OnMenuWindowsNewDocument(Me, Nothing)
                                    Else
                                        ExecuteCurrentObject()
                                        _SupressKeyPress = False
                                    End If
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                            _SupressKeyPress = False
#End Region
                        Case Windows.Forms.Keys.F7 ' New Window / Dashboard
#Region "New Windows/New Dashboard (F7)"
                            Try
                                ' F7 builds a dashboard from the current object through
                                ' NewWindowDashbaordCurrentObject outside FormMDXQuerySource. In
                                ' that document it calls ExecuteSelectedMdxFragment(False), while
                                ' F8 there passes True. The flag is cleared on every path.
                                If DCProjectExplorer.IsActivated Then
                                    'Do nothing
                                ElseIf Me.DCWorkspaceExplorer.IsActivated Then
                                    'Do nothing
                                Else
                                    If Not (ActiveDocumentType Is GetType(FormMDXQuerySource)) Then
                                        NewWindowDashbaordCurrentObject()
                                    Else
                                        ExecuteSelectedMdxFragment(False)
                                        _SupressKeyPress = False
                                    End If
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                            _SupressKeyPress = False
#End Region
                        Case Windows.Forms.Keys.F8
#Region "Send Mail (F8)"
                            ' In the project explorer, F8 runs the mail handler of the selected
                            ' tab. tpProjectExplorer has an empty case, and tpConnections and
                            ' tpReportingServices have none. The workspace explorer ignores F8.
                            ' Unlike most keys here, this case has no Try.
                            If DCProjectExplorer.IsActivated Then
                                If DCProjectExplorer.IsActivated Then
                                    Dim selectedPage As String = DirectCast(DCProjectExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpProjectExplorer"
                                            'Do nothing
                                        Case "tpLFRepository"
                                            DCProjectExplorer.LFRepostioryExplorer.OnMenuMail(Me, New EventArgs)
                                        Case "tpStaticReport"
                                            DCProjectExplorer.StaticReportExplorerControl.OnMenuMail(Me, New EventArgs)
                                        Case "tpDynamicDocumentExplorer"
                                            DCProjectExplorer.DynamicDocumentExplorerControl.OnMenuMail(Me, New EventArgs)
                                        Case "tpDashBoardExplorer"
                                            DCProjectExplorer.DashBoardExplorerControl.OnMenuMail(Me, New EventArgs)
                                    End Select
                                End If
                            ElseIf Me.DCWorkspaceExplorer.IsActivated Then
                                'Do nothing
                            Else
                                ' In a document other than FormMDXQuerySource, F8 calls
                                ' OnMenuFileSendMail and stays suppressed. In that document it
                                ' runs ExecuteSelectedMdxFragment(True) and the key passes on.
                                If Not (ActiveDocumentType Is GetType(FormMDXQuerySource)) Then
                                    Me.OnMenuFileSendMail(Me, New EventArgs)
                                Else
                                    ExecuteSelectedMdxFragment(True)
                                    _SupressKeyPress = False
                                End If
                            End If
#End Region
                        Case Windows.Forms.Keys.F11
#Region "Preset State - (F11)"
                            Try
                                ' F11 toggles the preset through MGPreset_State only in a document
                                ' other than FormMDXQuerySource. Both explorers ignore it, and the
                                ' cleared flag means it is never suppressed.
                                If DCProjectExplorer.IsActivated Then
                                    'Do nothing
                                ElseIf Me.DCWorkspaceExplorer.IsActivated Then
                                    'Do nothing
                                Else
                                    If Not (ActiveDocumentType Is GetType(FormMDXQuerySource)) Then
                                        MGPreset_State()
                                    Else
                                        'Do nothing
                                    End If
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                            _SupressKeyPress = False
#End Region
                        Case Windows.Forms.Keys.Enter
#Region "Add to Workspace (ENTER)"
                            Try
                                ' Enter runs the selected explorer item with the same handlers as
                                ' F5, except that tpStaticReport calls OnMenuExecuteItem rather
                                ' than the F5 variant. With no explorer activated, Enter does
                                ' nothing here. The flag is cleared after the Try, so Enter is
                                ' never suppressed.
                                If DCProjectExplorer.IsActivated Then
                                    Dim selectedPage As String = DirectCast(DCProjectExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpProjectExplorer"
                                            'Do nothing
                                        Case "tpLFRepository"
                                            DCProjectExplorer.LFRepostioryExplorer.OnMenuExecute(Me, New EventArgs)
                                        Case "tpStaticReport"
                                            DCProjectExplorer.StaticReportExplorerControl.OnMenuExecuteItem(Me, New EventArgs)
                                        Case "tpDynamicDocumentExplorer"
                                            DCProjectExplorer.DynamicDocumentExplorerControl.OnMenuExecuteItem(Me, New EventArgs)
                                        Case "tpDashBoardExplorer"
                                            DCProjectExplorer.DashBoardExplorerControl.OnMenuExecuteItem(Me, New EventArgs)
                                        Case "tpConnections"
                                            DCProjectExplorer.ConnectionsExplorerControl.MenuNewDesigner_Click(Me, New EventArgs)
                                        Case "tpReportingServices"
                                            DCProjectExplorer.RSExplorer.OnMenuExecute(Me, New EventArgs)
                                    End Select
                                ElseIf Me.DCWorkspaceExplorer.IsActivated Then
                                    Dim selectedPage As String = DirectCast(DCWorkspaceExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpWorkspace"
                                            'Do nothing
                                        Case "tpHistory"
                                            DCWorkspaceExplorer.HistoryExplorerControl.MenuRun_Click(Me, New EventArgs)
                                        Case "tpDocumentGenerator"
                                            DCWorkspaceExplorer.DocumentGeneratorControl.OnMenuExecuteItem(Me, New EventArgs)
                                        Case "tpStaticReportGenerator"
                                        Case "tpDashBoardGenerator"
                                    End Select
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                            _SupressKeyPress = False
#End Region
                        Case Windows.Forms.Keys.F3
#Region "Edit (F3)"
                            Try
                                ' F3 reaches this case only in editions other than Group2, Group3
                                ' and Group4. In the project explorer, tpProjectExplorer and
                                ' tpReportingServices do nothing. In the workspace explorer, only
                                ' tpHistory (MenuView_Click) and tpDashBoardGenerator act; the
                                ' other tabs just keep the key suppressed.
                                If DCProjectExplorer.IsActivated Then
                                    Dim selectedPage As String = DirectCast(DCProjectExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpProjectExplorer"
                                            'Do nothing
                                        Case "tpLFRepository"
                                            DCProjectExplorer.LFRepostioryExplorer.OnMenuEdit(Me, New EventArgs)
                                        Case "tpStaticReport"
                                            DCProjectExplorer.StaticReportExplorerControl.OnMenuEdit(Me, New EventArgs)

                                        Case "tpDynamicDocumentExplorer"
                                            DCProjectExplorer.DynamicDocumentExplorerControl.OnMenuEdit(Me, New EventArgs)
                                        Case "tpDashBoardExplorer"
                                            DCProjectExplorer.DashBoardExplorerControl.OnMenuEdit(Me, New EventArgs)
                                        Case "tpConnections"
                                            DCProjectExplorer.ConnectionsExplorerControl.OnMenuEdit(Me, New EventArgs)
                                        Case "tpReportingServices"

                                    End Select
                                ElseIf Me.DCWorkspaceExplorer.IsActivated Then
                                    Dim selectedPage As String = DirectCast(DCWorkspaceExplorer.TabMain.SelectedTabPage, Control).Name
                                    Select Case selectedPage
                                        Case "tpWorkspace"
                                        Case "tpHistory"
                                            DCWorkspaceExplorer.HistoryExplorerControl.MenuView_Click(Me, New EventArgs)
                                        Case "tpDocumentGenerator"

                                        Case "tpStaticReportGenerator"

                                        Case "tpDashBoardGenerator"
                                            DCWorkspaceExplorer.DashBoardGeneratorControl.OnMenuEdit(Me, New EventArgs)
                                    End Select
                                Else
                                    ' In a document, F3 calls EditCurrentObject and stays
                                    ' suppressed. In FormMDXQuerySource nothing is edited and the
                                    ' key passes on.
                                    If Not (ActiveDocumentType Is GetType(FormMDXQuerySource)) Then
                                        EditCurrentObject()
                                    Else
                                        _SupressKeyPress = False
                                    End If
                                End If
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
#End Region
                        Case Else
                            _SupressKeyPress = False
                    End Select
                    ' Only keys that reach this Select Case set the flag here. Ctrl+F1 sets it
                    ' directly, while the edition-restricted F3 and an F12 answered with No never
                    ' assign it.
                    e.SuppressKeyPress = _SupressKeyPress
                End If
            End If
        End Sub

#End Region

#End Region

#Region " Current object (keys) "

        ''' <summary>
        ''' F3 in a document opens its query in the editor, as the Edit in Editor command does.
        ''' </summary>
        Private Sub EditCurrentObject()
            OnMenuEditInEditor(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Delete in a document removes the dashboard's current panel, as the Remove Panel command
        ''' does; other documents hold nothing the key deletes.
        ''' </summary>
        Private Sub DeleteCurrentObject()
            OnMenuWindowsRemovePanel(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' F7 opens a new dashboard with a panel of the active document's query, as the designer's
        ''' New Window (Dashboard) does; the result and dashboard documents give their editor item
        ''' or current panel with the shown MDX.
        ''' </summary>
        Private Sub NewWindowDashbaordCurrentObject()
            ' The form behind the active docked content decides where the MDX comes from. With no
            ' active document, nothing happens.
            If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
            Dim MyDocument As Object = Me.DockingManager.ActiveDocument.DockHandler.Form
            ' Collects the MDX handed to CreateExceptionDashboard. Each case below adds exactly
            ' one entry before the call, so the collection always holds one expression when it is
            ' passed on.
            Dim MyMdxs As New GarroTix.Strings.StringCollection
            ' Select Case True takes the first TypeOf test that matches. A document of any other
            ' type falls out of the Select, and no dashboard is created.
            Select Case True
                Case TypeOf MyDocument Is FormQueryDesignerSource
                    Dim MySource As FormQueryDesignerSource = CType(MyDocument, FormQueryDesignerSource)
                    Dim MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner = MySource.QueryDesigner
                    ' A designer with no QueryDesigner, or with an empty
                    ' MultidimensionalExpression, produces no dashboard. Otherwise the designer's
                    ' own expression is added and passed with its QueryDesigner.
                    If MyItem Is Nothing OrElse MySource.MultidimensionalExpression = "" Then Exit Sub
                    MyMdxs.Add(MySource.MultidimensionalExpression)
                    CreateExceptionDashboard(MyItem, MyMdxs)
                Case TypeOf MyDocument Is FormQueryResultsSource
                    ' The results document carries its QueryEditor in Tag. TryCast gives Nothing
                    ' if Tag holds anything else, which ends the method. The MDX taken is this
                    ' form's QueryResult.SourceMdx, not text read from the document.
                    Dim MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor = TryCast(CType(MyDocument, FormQueryResultsSource).Tag, Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
                    If MyItem Is Nothing OrElse QueryResult Is Nothing Then Exit Sub
                    MyMdxs.Add(QueryResult.SourceMdx)
                    CreateExceptionDashboard(MyItem, MyMdxs)
                Case TypeOf MyDocument Is FormQueryDashboardSource
                    Dim MySource As FormQueryDashboardSource = CType(MyDocument, FormQueryDashboardSource)
                    ' A dashboard document needs a current panel whose QueryDashBoardPanel is set,
                    ' and this form's QueryResult must exist. The new dashboard then gets that
                    ' panel item plus QueryResult.SourceMdx.
                    If MySource.CurrentPanelSource Is Nothing OrElse QueryResult Is Nothing Then Exit Sub
                    Dim MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel = MySource.CurrentPanelSource.QueryDashBoardPanel
                    If MyItem Is Nothing Then Exit Sub
                    MyMdxs.Add(QueryResult.SourceMdx)
                    CreateExceptionDashboard(MyItem, MyMdxs)
            End Select
        End Sub

        ''' <summary>
        ''' F11 turns the mini-graph preset of the active document on or off, as its ribbon toggle
        ''' does.
        ''' </summary>
        Private Sub MGPreset_State()
            ' While rbtMGLoadDefaults is disabled, F11 leaves it as it is. Otherwise its Pressed
            ' state flips, so two presses in a row return it to where it started.
            If Not rbtMGLoadDefaults.Enabled Then Exit Sub
            rbtMGLoadDefaults.Pressed = Not rbtMGLoadDefaults.Pressed
        End Sub

#End Region

    End Class

End Namespace
