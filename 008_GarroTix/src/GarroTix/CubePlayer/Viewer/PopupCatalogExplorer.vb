' A folder-picker dialog that shows one root directory as a tree and fills each branch only when
' it is first expanded. InitialiseControlState adds the root with a placeholder child. Expanding a
' node swaps the placeholder for its subfolders through AddFolders, and a node left holding only
' the placeholder is collapsed again. Clicking a folder's label stores that node and enables
' Accept and New Folder, and New Folder creates a folder under it and adds it to the tree. Accept
' and Cancel set the DialogOk flag and hide the form, so DialogOk and SelectedDirectory can still
' be read afterwards.
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.Licensing
Imports GarroTix.Orion
Imports GarroTix.WinForms
Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon
Namespace GarroTix.CubePlayer.Viewer
Public Class PopupCatalogExplorer
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Holds the node whose label was last clicked. Every mouse press clears it, so it stays
    ''' Nothing if the press missed a label or hit a node with no Tag.
    ''' </summary>
    Private mvarSelectedNode As TreeNode = Nothing
    ''' <summary>
    ''' A node whose only child has this caption is treated as not yet loaded, and the placeholder
    ''' makes the tree draw an expand glyph before any folders are read.
    ''' </summary>
    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"
    ''' <summary>
    ''' Only the Accept and Cancel buttons change this flag, and it is not reset when the form is
    ''' shown again.
    ''' </summary>
    Private mvarDialogOk As Boolean


#Region "Constructor"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        mvarSelectedNode = Nothing
        ' Add any initialization after the InitializeComponent() call.
        Try
            ' If anything in this block fails, for example when the main form's image list is
            ' unavailable, the remaining captions and images are skipped but the form is still
            ' built.
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonFolder.Text = My.Resources.CubePlayerLocalization.ELEMENT_NEW_FOLDER
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonFolder.Image = FormMain.MainForm.ImageList16.Images(0)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            Me.Icon = FormMain.MainForm.Icon
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "Subroutines"
    ''' <summary>
    ''' Clears the tree first, so a Nothing, empty or nonexistent path leaves it empty. Subfolders
    ''' are not read here; they load when the root is first expanded.
    ''' </summary>
    Friend Sub InitialiseControlState(ByVal MyDirectory As String)
        'Populate the tree view here

        Me.TreeViewControl.ImageList = FormMain.MainForm.ImageList16
        TreeViewControl.Nodes.Clear()
        Try
            If MyDirectory Is Nothing Then Exit Sub
            If MyDirectory.Equals(String.Empty) Then Exit Sub

            Dim PathInformation As New IO.DirectoryInfo(MyDirectory)

            If PathInformation.Exists Then
                Me.TreeViewControl.BeginUpdate()

                Dim mvarNewNode As New TreeNode(PathInformation.Name)
                mvarNewNode.ImageIndex = 0
                mvarNewNode.SelectedImageIndex = 0
                mvarNewNode.Tag = PathInformation
                Dim DummyNode As New TreeNode(DUMMY_NODE_CAPTION)
                mvarNewNode.Nodes.Add(DummyNode)
                mvarNewNode.Collapse()
                Me.TreeViewControl.Nodes.Add(mvarNewNode)

                Me.TreeViewControl.EndUpdate()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Bounds covers only the node's label, so a press elsewhere on the row, such as on the expand
    ''' glyph, returns Nothing and the current selection is not changed.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode
        Dim SelectedNode As TreeNode = TreeViewControl.GetNodeAt(x, y)

        If Not SelectedNode Is Nothing Then
            Dim pointSelect As Point = New Point
            pointSelect.X = x
            pointSelect.Y = y
            Dim rectBound As Rectangle = SelectedNode.Bounds

            If rectBound.Contains(pointSelect) Then Return SelectedNode
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds one child per subdirectory, each with its own placeholder, and expects the caller to
    ''' have cleared the parent's nodes already. If GetDirectories throws, for example because
    ''' access is denied, the placeholder is restored so that a later expand tries again.
    ''' </summary>
    Private Sub AddFolders(ByVal MyParentNode As TreeNode)

        If MyParentNode.Tag Is Nothing Then Exit Sub
        If MyParentNode.Tag.GetType IsNot GetType(IO.DirectoryInfo) Then Exit Sub

        Try
            Dim MyParentPath As IO.DirectoryInfo = DirectCast(MyParentNode.Tag, IO.DirectoryInfo)

            If MyParentPath.Exists Then
                Dim MyDirectories As IO.DirectoryInfo() = MyParentPath.GetDirectories()
                If Not MyDirectories Is Nothing AndAlso MyDirectories.Length > 0 Then
                    For Each MyItem As IO.DirectoryInfo In MyDirectories
                        Dim mvarNewNode As New TreeNode(MyItem.Name)
                        mvarNewNode.ImageIndex = 0
                        mvarNewNode.SelectedImageIndex = 0
                        mvarNewNode.Tag = MyItem
                        Dim DummyNode As New TreeNode(DUMMY_NODE_CAPTION)
                        mvarNewNode.Nodes.Add(DummyNode)
                        MyParentNode.Nodes.Add(mvarNewNode)
                    Next
                    ' When this runs inside BeforeExpand, the nested expand finds real children
                    ' and so returns early in that handler. A folder with no subfolders is not
                    ' expanded here and ends up with no children.
                    MyParentNode.Expand()
                End If
            End If
        Catch ex As Exception
            MyParentNode.Nodes.Clear()
            Dim DummyNode As New TreeNode(DUMMY_NODE_CAPTION)
            MyParentNode.Nodes.Add(DummyNode)
        End Try
    End Sub
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Only mouse presses change the selection state. Keyboard navigation moves the tree's
    ''' highlight but leaves mvarSelectedNode and the buttons unchanged.
    ''' </summary>
    Private Sub OnTreeViewControlMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown

        ButtonFolder.Enabled = False
        ButtonOk.Enabled = False
        If Not Me.mvarSelectedNode Is Nothing Then Me.mvarSelectedNode = Nothing
        Dim MyNode As TreeNode = NodeHitTest(e.X, e.Y)

        If MyNode Is Nothing Then
            ' An area not on the node was clicked
        Else
            If MyNode.Tag Is Nothing Then Exit Sub
            Me.TreeViewControl.SelectedNode = MyNode
            Me.mvarSelectedNode = MyNode

            If Me.mvarSelectedNode.Tag.GetType Is GetType(IO.DirectoryInfo) Then
                ButtonFolder.Enabled = True
                ButtonOk.Enabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Example: the root "Data" holds only its placeholder. The first expand clears it and adds "A"
    ''' and "B", each with its own placeholder. A second expand finds two children and returns at
    ''' once.
    ''' </summary>
    Private Sub OnTreeViewBeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewControl.BeforeExpand
        Dim parentNode As TreeNode = e.Node

        ' This might happen if the tree was cleared during the expansion.
        If parentNode Is Nothing Then
            ' it just means the tree changed out from 
            ' under the operation, so bail out
            Exit Sub
        End If

        ' The first node is always a dummy node.  If the first node is the only entry, then it's a dummy.
        If (parentNode.GetNodeCount(False) <> 1) OrElse (parentNode.Nodes(0).Text <> DUMMY_NODE_CAPTION) Then

            ' we've already expanded this node before, so just use 
            ' the existing state, and don't query for our nodes
            Exit Sub
        End If

        parentNode.Nodes.Clear()
        Me.AddFolders(parentNode)
    End Sub

    Private Sub OnTreeViewAfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterExpand
        Dim parentNode As TreeNode = e.Node

        parentNode = e.Node

        ' This might happen if the tree was cleared during the expansion.
        If parentNode Is Nothing Then
            ' it just means the tree changed out from 
            ' under the operation, so bail out
            Exit Sub
        End If

        ' A node that still holds only its dummy child has no folders to show.
        If parentNode.GetNodeCount(False) = 1 AndAlso parentNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then
            ' This happens after AddFolders failed and put the placeholder back. Collapsing the
            ' node keeps it looking unloaded so that the next expand retries.
            parentNode.Collapse()
        End If
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Me.mvarDialogOk = True
        ' Hide rather than Close keeps the form and its selected node alive for the caller to
        ' read.
        Me.Hide()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.mvarDialogOk = False
        Me.Hide()
    End Sub

    Private Sub ButtonFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFolder.Click
        ' These checks match the ones that enable the button, which protects against the selection
        ' changing between enabling and clicking.
        If Me.mvarSelectedNode Is Nothing Then Exit Sub
        If Me.mvarSelectedNode.Tag Is Nothing Then Exit Sub
        If Me.mvarSelectedNode.Tag.GetType IsNot GetType(IO.DirectoryInfo) Then Exit Sub

        Dim MyDialog As New GarroTix.CubePlayer.Viewer.DialogCreateFolder()

        MyDialog.DefaultDirectory = DirectCast(Me.mvarSelectedNode.Tag, IO.DirectoryInfo).FullName

        Dim MyResult As String = ""

        MyDialog.ShowDialog()
        If MyDialog.DialogOk Then MyResult = MyDialog.ItemLocation
        MyDialog.Dispose()

        ' An empty result means the dialog was cancelled or returned no location.
        If MyResult = "" Then Exit Sub

        Try
            ' If the node was never loaded, loading it now picks up the new folder together with
            ' the existing ones and expands the node.
            If (Me.mvarSelectedNode.GetNodeCount(False) = 1) AndAlso (Me.mvarSelectedNode.Nodes(0).Text = DUMMY_NODE_CAPTION) Then
                Me.mvarSelectedNode.Nodes.Clear()
                Me.AddFolders(Me.mvarSelectedNode)
            Else
                ' The parent node is already expanded, so just add the new child node having no children itself
                Dim MyNewFolder As New IO.DirectoryInfo(MyResult)
                ' The new node is appended at the end, so it is not placed in order among its
                ' siblings.
                If MyNewFolder.Exists Then
                    Dim mvarNewNode As New TreeNode(MyNewFolder.Name)
                    mvarNewNode.ImageIndex = 0
                    mvarNewNode.SelectedImageIndex = 0
                    mvarNewNode.Tag = MyNewFolder
                    Dim DummyNode As New TreeNode(DUMMY_NODE_CAPTION)
                    mvarNewNode.Nodes.Add(DummyNode)

                    mvarNewNode.Collapse()
                    Me.mvarSelectedNode.Nodes.Add(mvarNewNode)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return Me.mvarDialogOk
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing unless the last press landed on a folder's label. The value is kept even
    ''' after Cancel, so callers should check DialogOk first.
    ''' </summary>
    Public ReadOnly Property SelectedDirectory() As IO.DirectoryInfo
        Get
            If Me.mvarSelectedNode Is Nothing Then Return Nothing
            If Me.mvarSelectedNode.Tag Is Nothing Then Return Nothing

            If Me.mvarSelectedNode.Tag.GetType() IsNot GetType(IO.DirectoryInfo) Then
                Return Nothing
            End If

            Return CType(Me.mvarSelectedNode.Tag, IO.DirectoryInfo)

        End Get
    End Property
#End Region

End Class
End Namespace
