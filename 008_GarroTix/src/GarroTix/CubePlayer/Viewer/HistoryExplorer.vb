' Shows a list of past queries, each wrapped in a CPHistory that is kept in the item's Tag, and
' offers View, Run and Delete on a right-click popup menu. A mouse-down hit-tests the list,
' enables or disables the menu entries and remembers the item that was hit; a double-click runs
' that remembered item. Run and View both reveal the main form's workspace explorer, switch its
' tab to index 3 and hand it the CPHistory. InitialiseControlState must run before
' ResetLocalization or any mouse handler, because it creates the menu items they use. After each
' add, delete or clear, UpdateButtonStatus updates the explorer's clear-history label.
Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Common

Namespace GarroTix.CubePlayer.Viewer
Public Class HistoryExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView
#Region " Private Members "
    Private mvarHistoryCount As Integer = 0
    ''' <summary>
    ''' Item under the last mouse-down. It is Nothing when the press missed every item or hit one
    ''' without a Tag. Only the double-click handler reads it.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem
#End Region 'Private Members
#Region " Public Methods "
    Public Sub New()

        ' This method is required for Windows Forms designer support.
        Call InitializeComponent()

        ' The tooltip is bound to the inner list view's window handle, and the mouse-move handler
        ' sets its text.
        mvarTooltip = New GarroTix.Common.Tooltips(Me.ListViewControl.Handle.ToInt32, "", True, 1000, True, Color.WhiteSmoke, Color.Black)
    End Sub

    ''' <summary>
    ''' Replaces the captions set in InitialiseControlState with resource strings, so it has to be
    ''' called after that method.
    ''' </summary>
    Friend Sub ResetLocalization()
        Me.MenuRun.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
        Me.MenuDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
        Me.MenuView.Text = My.Resources.CubePlayerLocalization.MENU_VIEW_HISTORY
    End Sub

    Friend Sub InitialiseControlState()
        Me.ListViewControl.SmallImageList = FormMain.MainForm.ImageList16
        Me.ListViewControl.MultiSelect = False

        ' These English captions stay in place until ResetLocalization replaces them.
        Me.MenuView = New ToolStripMenuItem("View Hostory")
        Me.MenuRun = New ToolStripMenuItem("Run")
        Me.MenuDelete = New ToolStripMenuItem("Delete")

        ' Icons come from the main form's shared image list, which is also the list view's small
        ' image list above.
        Me.MenuRun.Image = FormMain.MainForm.ImageList16.Images(106)
        Me.MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)

        ' The menu order is View, separator, Run, separator, Delete.
        Me.PopupMenu.Items.Add(MenuView)
        Me.PopupMenu.Items.Add(New ToolStripSeparator)
        Me.PopupMenu.Items.Add(MenuRun)
        Me.PopupMenu.Items.Add(New ToolStripSeparator)
        Me.PopupMenu.Items.Add(MenuDelete)

    End Sub

    ''' <summary>
    ''' Each call adds one item labelled with the CPHistory's FriendlyName. Nothing checks for
    ''' duplicates, so adding the same query twice gives two items.
    ''' </summary>
    Friend Sub AddHistory(ByRef MyHistory As QueryHistory)
        Dim ResultText As String = ""
        Dim mvarCPHistory As New CPHistory(MyHistory)
        Dim mvarItem As ListViewItem = Me.ListViewControl.Items.Add(mvarCPHistory.FriendlyName)
        mvarItem.ImageIndex = 17
        mvarItem.Tag = mvarCPHistory

        Call UpdateButtonStatus()
    End Sub

    Friend Sub ClearHistory()
        If ListViewControl IsNot Nothing Then
            If ListViewControl.Items.Count > 0 Then
                ' Answering No leaves the list untouched. The prompt only appears when there is
                ' something to clear.
                If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00031_CLEAR_GENERATOR_HISTORY, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then Exit Sub

                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ListViewControl.Items.Clear()
                ListViewControl.Refresh()
                Me.Cursor = System.Windows.Forms.Cursors.Default

                ' With the list now empty, this disables the clear-history label.
                Call UpdateButtonStatus()
            End If
        End If
    End Sub

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)

        If ((Me.ListViewControl IsNot Nothing) AndAlso (Me.ListViewControl.Columns.Count > 0)) Then
            ' Stretches the first column to the full control width, so the name fills the row. It
            ' is skipped while no columns exist.
            Me.ListViewControl.Columns.Item(0).Width = Me.ListViewControl.Width
        End If
    End Sub
#End Region 'Public Methods
#Region " Private Methods "
    ''' <summary>
    ''' Example: once the last item is removed, Count is 0 and the label is disabled. The check is
    ''' skipped when the label is Nothing.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        If FormMain.MainForm.DCWorkspaceExplorer.LabelClearHistory IsNot Nothing Then
            FormMain.MainForm.DCWorkspaceExplorer.LabelClearHistory.Enabled = (Me.ListViewControl.Items.Count > 0)
        End If
    End Sub
#End Region 'Private Methods
#Region " Overriden Methods "
    ''' <summary>
    ''' Every press first clears the remembered item and disables all three entries. They are
    ''' enabled again only when the press lands on an item that has a Tag, so right-clicking empty
    ''' space opens a menu with nothing enabled.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MouseHitItem As ListViewItem

        mvarSelectedListItem = Nothing
        MenuDelete.Enabled = False
        MenuRun.Enabled = False
        MenuView.Enabled = False

        If Me.ListViewControl.Items Is Nothing Then
            'Guard
        ElseIf Me.ListViewControl.Items.Count <= 0 Then
            'Guard
        Else
            MouseHitItem = Me.NodeHitTest(e.X, e.Y)
            If MouseHitItem Is Nothing Then
                'Guard
            ElseIf MouseHitItem.Tag Is Nothing Then
                'Guard
            Else
                MenuDelete.Enabled = True
                MenuRun.Enabled = True
                MenuView.Enabled = True
                mvarSelectedListItem = MouseHitItem
            End If
        End If
    End Sub

    Protected Overrides Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MouseHitItem As ListViewItem
        Dim MyCPHistory As CPHistory
        Dim ResultText As String = ""

        ' When the main form turns tooltips off, any current text is cleared.
        If (FormMain.MainForm.ShowToolTip = False) Then
            Me.mvarTooltip.ToolTipText = ""
            'Guard
        Else
            ResultText = ""
            MouseHitItem = Me.NodeHitTest(e.X, e.Y)

            If MouseHitItem Is Nothing Then
                Me.mvarTooltip.ToolTipText = ""
            ElseIf MouseHitItem.Tag Is Nothing Then
                Me.mvarTooltip.ToolTipText = ""
            ElseIf MouseHitItem.Tag.GetType IsNot GetType(CPHistory) Then
                Exit Sub
            Else
                MyCPHistory = CType(MouseHitItem.Tag, CPHistory)
                ResultText = MyCPHistory.ShortTooltip
                ' The text is assigned only when it differs, so moving within the same item does
                ' not reset the tooltip.
                If ResultText <> Me.mvarTooltip.ToolTipText Then Me.mvarTooltip.ToolTipText = ResultText
            End If
        End If
    End Sub

    ''' <summary>
    ''' The menu opens on right-button release at the cursor, converted from list coordinates to
    ''' screen coordinates. Its entries were already set by the preceding mouse-down.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim pt As New Drawing.Point(e.X, e.Y)
            Me.PopupMenu.Show(Me.ListViewControl.PointToScreen(pt))
        End If
    End Sub

    ''' <summary>
    ''' Dragging a history item does nothing.
    ''' </summary>
    Protected Overrides Sub OnListViewtemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
    End Sub

    ''' <summary>
    ''' Acts on the item remembered at mouse-down rather than on the list's selection. The exact
    ''' type comparison means only CPHistory itself qualifies, not a subclass.
    ''' </summary>
    Protected Overrides Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myCPHistory As CPHistory

        If mvarSelectedListItem Is Nothing Then
            'Guard
        ElseIf mvarSelectedListItem.Tag Is Nothing Then
            'Guard
        ElseIf mvarSelectedListItem.Tag.GetType() IsNot GetType(CPHistory) Then
            'Guard
        Else
            myCPHistory = CType(mvarSelectedListItem.Tag, CPHistory)
            Call RunItem(myCPHistory)
        End If
    End Sub
#End Region 'Overriden Methods
#Region " DO NOT REMOVE "
    '
    ' MenuView
    '
    Private WithEvents MenuView As ToolStripMenuItem
    ''' <summary>
    ''' Acts on the list's selection. MultiSelect is False, so at most one confirmation prompt
    ''' appears, and answering No keeps the item.
    ''' </summary>
    Friend Sub MenuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        Dim MyItem As ListViewItem
        Dim MyCPHistory As CPHistory

        If Me.ListViewControl.Items Is Nothing Then
            'Guard
        ElseIf Me.ListViewControl.Items.Count <= 0 Then
            'Guard
        Else
            If Me.ListViewControl.SelectedItems.Count > 0 Then
                For Each MyItem In Me.ListViewControl.SelectedItems
                    If (MyItem.Tag IsNot Nothing) AndAlso (MyItem.Tag.GetType Is GetType(CPHistory)) Then
                        MyCPHistory = CType(MyItem.Tag, CPHistory)
                        If MessageBox.Show("'" & MyItem.Text & "' will be deleted permenantly", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                            Me.ListViewControl.Items.Remove(MyItem)
                        End If
                    End If
                Next MyItem
            End If

            Me.ListViewControl.Refresh()
            Call UpdateButtonStatus()
        End If
    End Sub

    ''' <summary>
    ''' Opens each selected CPHistory for editing through ViewItem. Items whose Tag is missing or of
    ''' another type are skipped.
    ''' </summary>
    Public Sub MenuView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuView.Click
        Dim MyItem As ListViewItem
        Dim MyCPHistory As CPHistory

        If Me.ListViewControl.Items Is Nothing Then
            'Guard
        ElseIf Me.ListViewControl.Items.Count <= 0 Then
            'Guard
        Else
            If Me.ListViewControl.SelectedItems.Count > 0 Then
                For Each MyItem In Me.ListViewControl.SelectedItems
                    If (MyItem.Tag IsNot Nothing) AndAlso (MyItem.Tag.GetType Is GetType(CPHistory)) Then
                        MyCPHistory = CType(MyItem.Tag, CPHistory)
                        Call ViewItem(MyCPHistory)
                    End If
                Next MyItem
            End If
        End If
    End Sub
    '
    ' MenuRun
    '
    Private WithEvents MenuRun As ToolStripMenuItem
    ''' <summary>
    ''' Runs each selected CPHistory through RunItem, using the same checks as the View handler.
    ''' </summary>
    Public Sub MenuRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRun.Click
        Dim MyItem As ListViewItem
        Dim MyCPHistory As CPHistory

        If Me.ListViewControl.Items Is Nothing Then
            'Guard
        ElseIf Me.ListViewControl.Items.Count <= 0 Then
            'Guard
        Else
            If Me.ListViewControl.SelectedItems.Count > 0 Then
                For Each MyItem In Me.ListViewControl.SelectedItems
                    If (MyItem.Tag IsNot Nothing) AndAlso (MyItem.Tag.GetType Is GetType(CPHistory)) Then
                        MyCPHistory = CType(MyItem.Tag, CPHistory)
                        Call RunItem(MyCPHistory)
                    End If
                Next MyItem
            End If
        End If
    End Sub
    '
    ' MenuDelete
    '
    Private WithEvents MenuDelete As ToolStripMenuItem

    ''' <summary>
    ''' Shows and fronts the workspace explorer and selects its tab at index 3, then passes the item
    ''' to EditItem. Nothing happens while WorkspaceExplorerControl is Nothing.
    ''' </summary>
    Friend Overridable Sub ViewItem(ByVal MyItem As CPHistory)
        If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl IsNot Nothing Then
            FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
            FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
            FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(MyItem)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same steps as ViewItem, but ends with LoadItemInWorkspace, which the menu Run
    ''' entry and double-click both reach.
    ''' </summary>
    Friend Overridable Sub RunItem(ByVal MyItem As CPHistory)
        If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl IsNot Nothing Then
            FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
            FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
            FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(MyItem, True)
        End If
    End Sub
#End Region 'DO NOT REMOVE
End Class
End Namespace
