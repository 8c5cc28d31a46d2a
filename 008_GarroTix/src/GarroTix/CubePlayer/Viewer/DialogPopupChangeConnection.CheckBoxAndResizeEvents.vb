' Event handlers for a dialog that lists workspaces, dashboards, dynamic documents, static reports
' and folder trees as checkable items, plus a helper that writes an XML document to a local file.
' Item checks in the three tree views cascade down to child nodes. The check-all boxes push their
' state onto every item of their list or tree. Category checkboxes and tab changes do nothing
' while mvarFirstPass is True; otherwise they refresh button state. Resize handlers keep each
' list's first column at 95% of the control width, and Enter, Escape and F1 are routed to the Ok,
' Cancel and Help click handlers.
#Region " Imports "

Imports System.IO

Imports GarroTix.WinForms.Utility

Imports GarroTix.Orion.Core.Utility

Imports GarroTix.Common.ErrorInfo.ErrorInfo
Imports GarroTix.Common.Licensing.LicenceStatus
Imports GarroTix.Orion.Core
Imports GarroTix.Orion

Imports GarroTix.AdomdConstants
Imports GarroTix.Adomd.Server.v2000.ServerWrapper2000
Imports GarroTix.DimensionTree.DimensionTree
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.ControlBase
Imports CPLObjects
Imports GarroTix.ReportingServices.ReportingServices

Imports GarroTix.CubePlayer.Viewer.MDIParentForm

#End Region

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class DialogPopupChangeConnection
        Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " Declarations "

#Region " Windows Form Designer generated code "

#End Region
#End Region

        ''' <summary>
        ''' Saves myxmldoc to the DisplayFile path of MyLocalRepositoryFile. A failed save is caught
        ''' and shown to the user rather than rethrown, so the caller carries on as if the write
        ''' succeeded. Neither ByRef argument is reassigned here.
        ''' </summary>
        Private Sub WriteMe(ByRef myxmldoc As CubePlayerXmlDocument, ByRef MyLocalRepositoryFile As LocalRepositoryFile)

            Try

                myxmldoc.Save(MyLocalRepositoryFile.DisplayFile)

            Catch ex As System.Exception


                ' The message reads "Error writing file", a blank line, the file path, another
                ' blank line, then the exception text.
                Dim MyDescription As String = ""

                MyDescription += "Error writing file " & vbCrLf & vbCrLf
                MyDescription += MyLocalRepositoryFile.DisplayFile & vbCrLf & vbCrLf
                MyDescription += ex.Message.ToString

                MessageBox.Show(MyDescription, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

        End Sub

#Region " Events "


        ''' <summary>
        ''' Only mouse clicks and key presses cascade. Checked changes made in code raise AfterCheck with
        ''' TreeViewAction.Unknown, so the CheckAllChildNodes call here does not re-enter this
        ''' handler for every child. Unchecking a node also unchecks its ancestors, but checking one
        ''' never checks its parent.
        ''' </summary>
        Private Sub OnTreeviewAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewABC.AfterCheck, TreeViewLocal.AfterCheck, TreeViewSelected.AfterCheck


            If e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard Then
                ' Leaf nodes have nothing to cascade to, so only nodes with children go through
                ' CheckAllChildNodes, using the node's new checked value.
                If (e.Node.Nodes.Count > 0) Then
                    CheckAllChildNodes(e.Node, e.Node.Checked)
                End If
                If (Not e.Node.Checked) Then
                    UnCheckParentNodes(e.Node)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each category checkbox handler from here to the ABC Analysis one follows the same
        ''' pattern. It ignores state changes while mvarFirstPass is True, so setting the boxes
        ''' during that phase never reaches UpdateButtonStatus. Because they handle
        ''' CheckStateChanged, a change into or out of Indeterminate also triggers a refresh.
        ''' </summary>
        Private Sub CheckBoxLocalFiles_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxLocalFiles.CheckStateChanged
            If mvarFirstPass = True Then
                Exit Sub
            End If
            UpdateButtonStatus()
        End Sub
        Private Sub CheckBoxSelectedFolders_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxSelectedFolders.CheckStateChanged

            If mvarFirstPass = True Then
                Exit Sub
            End If
            UpdateButtonStatus()
        End Sub

        Private Sub CheckBoxDashboard_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxDashboard.CheckStateChanged
            If mvarFirstPass = True Then
                Exit Sub
            End If
            UpdateButtonStatus()
        End Sub
        Private Sub CheckBoxDynamicDocuments_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxDynamicDocuments.CheckStateChanged
            If mvarFirstPass = True Then
                Exit Sub
            End If
            UpdateButtonStatus()
        End Sub

        Private Sub CheckBoxStaticReports_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxStaticReports.CheckStateChanged
            If mvarFirstPass = True Then
                Exit Sub
            End If
            UpdateButtonStatus()
        End Sub
        Private Sub CheckBoxWorkspace_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxWorkspace.CheckStateChanged
            If mvarFirstPass = True Then
                Exit Sub
            End If
            UpdateButtonStatus()
        End Sub
        Private Sub CheckBoxABCAnalysis_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxABCAnalysis.CheckStateChanged
            If mvarFirstPass = True Then
                Exit Sub
            End If
            UpdateButtonStatus()
        End Sub

        ''' <summary>
        ''' One handler serves all seven check-all boxes. Select Case True compares the sender by
        ''' reference against each box, and the first Case that matches is the only one run.
        ''' </summary>
        Private Sub OnCheckAll(ByVal MySender As Object, ByVal e As System.EventArgs) Handles CheckAllWorkspace.CheckStateChanged, CheckAllDashboards.CheckStateChanged, CheckAllDynamicDocuments.CheckStateChanged, CheckAllStaticReports.CheckStateChanged, CheckAllLocal.CheckStateChanged, CheckAllSelected.CheckStateChanged, CheckAllABCAnalysis.CheckStateChanged
            Dim MyCheckbox As CheckBox
            ' The comparison is on the exact runtime type, so a sender of any class derived from
            ' CheckBox also exits here.
            If Not MySender.GetType Is GetType(CheckBox) Then Exit Sub
            MyCheckbox = CType(MySender, CheckBox)
            Select Case True
                Case MyCheckbox Is CheckAllDashboards
                    If ListViewDashboards.Items.Count > 0 Then
                        Dim itm As ListViewItem
                        For Each itm In ListViewDashboards.Items
                            ' Each item becomes checked only when the check-all box is exactly
                            ' Checked. Both Unchecked and Indeterminate uncheck every item.
                            itm.Checked = CheckAllDashboards.CheckState = CheckState.Checked
                        Next
                    End If
                Case MyCheckbox Is CheckAllDynamicDocuments
                    If ListViewDynamicDocuments.Items.Count > 0 Then
                        Dim itm As ListViewItem
                        For Each itm In ListViewDynamicDocuments.Items
                            itm.Checked = CheckAllDynamicDocuments.CheckState = CheckState.Checked
                        Next
                    End If
                Case MyCheckbox Is CheckAllLocal
                    ' GetNodeCount(False) counts root nodes only, and the loop visits only roots.
                    ' Setting Checked from code raises AfterCheck with TreeViewAction.Unknown,
                    ' which OnTreeviewAfterCheck ignores, so the descendants must be cascaded
                    ' explicitly here.
                    If TreeViewLocal.GetNodeCount(False) > 0 Then
                        Dim itm As TreeNode
                        For Each itm In TreeViewLocal.Nodes
                            itm.Checked = CheckAllLocal.CheckState = CheckState.Checked
                            If itm.Nodes.Count > 0 Then
                                CheckAllChildNodes(itm, itm.Checked)
                            End If
                        Next
                    End If
                Case MyCheckbox Is CheckAllSelected
                    ' Same root-plus-cascade logic as the local tree, applied to TreeViewSelected.
                    If TreeViewSelected.GetNodeCount(False) > 0 Then
                        Dim itm As TreeNode
                        For Each itm In TreeViewSelected.Nodes
                            itm.Checked = CheckAllSelected.CheckState = CheckState.Checked
                            If itm.Nodes.Count > 0 Then
                                CheckAllChildNodes(itm, itm.Checked)
                            End If
                        Next
                    End If
                Case MyCheckbox Is CheckAllABCAnalysis
                    ' Same root-plus-cascade logic, applied to the ABC Analysis tree.
                    If TreeViewABC.GetNodeCount(False) > 0 Then
                        Dim itm As TreeNode
                        For Each itm In TreeViewABC.Nodes
                            itm.Checked = CheckAllABCAnalysis.CheckState = CheckState.Checked
                            If itm.Nodes.Count > 0 Then
                                CheckAllChildNodes(itm, itm.Checked)
                            End If
                        Next
                    End If
                Case MyCheckbox Is CheckAllStaticReports
                    If ListViewStaticReports.Items.Count > 0 Then
                        Dim itm As ListViewItem
                        For Each itm In ListViewStaticReports.Items
                            itm.Checked = CheckAllStaticReports.CheckState = CheckState.Checked
                        Next
                    End If
                Case MyCheckbox Is CheckAllWorkspace
                    If ListViewWorkspaces.Items.Count > 0 Then
                        Dim itm As ListViewItem
                        For Each itm In ListViewWorkspaces.Items
                            itm.Checked = CheckAllWorkspace.CheckState = CheckState.Checked
                        Next
                    End If
            End Select

        End Sub
        ''' <summary>
        ''' Manage Ribbon/GUI
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub tabMain_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabMain.SelectionChanged
            ' During the first pass the buttons are left exactly as they were.
            If mvarFirstPass = True Then
                Exit Sub
            End If
            ' Back is hidden and Ok disabled by default, and only page index 1 turns them back on.
            ' Page 0 and any other index leave the dialog unable to confirm.
            ButtonBack.Visible = False
            ButtonOk.Enabled = False


            Select Case tabMain.SelectedPageIndex
                Case 0  '---settings key files and stuff

                Case 1 '---selected export---

                    ButtonBack.Visible = True
                    ButtonOk.Enabled = True

            End Select

        End Sub

#Region " Form Resize Events "
        Private Sub OnListViewWorkspacesResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewWorkspaces.Resize
            Try

                ' Width is an Integer, so the Double product is converted with banker's rounding:
                ' 400 pixels gives 380, and 401 gives 380.95, which becomes 381. The empty Catch
                ' swallows any error, such as Columns.Item(0) failing when the list has no columns
                ' yet, so a resize never throws.
                ListViewWorkspaces.Columns.Item(0).Width = ListViewWorkspaces.Width * 0.95

            Catch ex As Exception

            End Try
        End Sub
        Private Sub OnListViewDashboardsResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewDashboards.Resize
            Try

                ' Same 95% first-column sizing as the workspaces list.
                ListViewDashboards.Columns.Item(0).Width = ListViewDashboards.Width * 0.95

            Catch ex As Exception

            End Try
        End Sub
        Private Sub OnListViewDynamicDocumentsResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewDynamicDocuments.Resize
            Try

                ' Same 95% first-column sizing, for the dynamic documents list.
                ListViewDynamicDocuments.Columns.Item(0).Width = ListViewDynamicDocuments.Width * 0.95

            Catch ex As Exception

            End Try
        End Sub
        Private Sub OnListViewStaticReportsResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewStaticReports.Resize
            Try

                ' Same 95% first-column sizing, for the static reports list.
                ListViewStaticReports.Columns.Item(0).Width = ListViewStaticReports.Width * 0.95

            Catch ex As Exception

            End Try
        End Sub
#End Region
        ''' <summary>
        ''' The keyboard shortcuts call the button click handlers directly with a Nothing sender and
        ''' empty EventArgs. Those handlers must therefore not rely on sender.
        ''' </summary>
        Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            Select Case e.KeyCode

                Case System.Windows.Forms.Keys.Enter

                    ' Enter is ignored whenever Ok is disabled, which by the tab logic above means
                    ' any page other than index 1.
                    If Not ButtonOk.Enabled = True Then Exit Sub
                    Me.ButtonOk_Click(Nothing, System.EventArgs.Empty)

                Case System.Windows.Forms.Keys.Escape

                    ' Escape is always passed to the Cancel handler, whatever page is showing.
                    Me.ButtonCancel_Click(Nothing, System.EventArgs.Empty)


                Case System.Windows.Forms.Keys.F1
                    ' F1 opens help through the Help click handler on any page.
                    Me.ButtonHelp_Click(Nothing, System.EventArgs.Empty)

            End Select

        End Sub


        Private Sub GroupBoxLookIn_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBoxLookIn.Enter

        End Sub

#End Region

    End Class

End Namespace
