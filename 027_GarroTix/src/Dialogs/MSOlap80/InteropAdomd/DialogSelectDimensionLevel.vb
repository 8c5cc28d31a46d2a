' Builds its controls in code in the constructor; the caller then picks one Initialise method, and
' each passes FillTree a test on a dimension and hierarchy that decides which hierarchies appear.
' The tree is rebuilt fully expanded, and OK is enabled only while a Level node is selected. OK
' stores that level and sets DialogOk, and Cancel clears both. Either one hides the form rather
' than closing it, so the caller can still read the result afterwards.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Picks one level of the cube from a tree of dimensions, hierarchies and levels. Level holds the
''' choice after DialogOk. InitialiseControlState leaves out the dimensions and hierarchies the
''' query already uses; InitialiseControlState1 and InitialiseControlState_Time show the levels of
''' one hierarchy only.
''' </summary>
Public Class DialogSelectDimensionLevel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set only by the constructor. When it or its Dimensions is Nothing, FillTree leaves the tree
    ''' empty.
    ''' </summary>
    Private mvarCube As Cube
    Private mvarLevel As Level
    Private mvarDialogOk As Boolean
    Public WithEvents TreeViewDimensions As New TreeView
    Friend WithEvents ButtonOk As New Button
    Friend WithEvents ButtonCancel As New Button
    Public ImageList16 As ImageList
    ''' <summary>
    ''' Must be assigned before an Initialise call, because FillTree uses it only when the tree has
    ''' no image list yet; the node image indexes refer into it.
    ''' </summary>
    Public ImageList16Olap As ImageList

    Public Sub New(ByRef MyCube As Cube)
        mvarCube = MyCube
        Me.Text = "Select Level"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(320, 400)
        TreeViewDimensions.SetBounds(8, 8, 304, 346)
        TreeViewDimensions.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ' Keeps the chosen level highlighted while focus moves to the buttons.
        TreeViewDimensions.HideSelection = False
        ButtonOk.Text = "OK"
        ButtonOk.SetBounds(156, 364, 75, 24)
        ButtonOk.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        ' Stays disabled until AfterSelect lands on a Level node.
        ButtonOk.Enabled = False
        ButtonCancel.Text = "Cancel"
        ButtonCancel.SetBounds(237, 364, 75, 24)
        ButtonCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Controls.Add(TreeViewDimensions)
        Controls.Add(ButtonOk)
        Controls.Add(ButtonCancel)
        Me.AcceptButton = ButtonOk
        Me.CancelButton = ButtonCancel
        ' If the localized strings cannot be read, the English texts set above remain.
        Try
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
        Catch ex As Exception
        End Try
    End Sub

    Public Sub InitColors()
        Me.BackColor = Color.White
    End Sub
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
    Public ReadOnly Property Level() As Level
        Get
            Return mvarLevel
        End Get
    End Property

    ''' <summary>
    ''' Every dimension and hierarchy of the cube whose unique name is not among the values of
    ''' MyDimensions or MyHeirarchies (either may be Nothing).
    ''' </summary>
    Public Sub InitialiseControlState(ByRef MyDimensions As QueryStrings, ByRef MyHeirarchies As QueryStrings)
        ' Gathers every Value from both collections, and either collection may be Nothing.
        ' Duplicates are harmless because the list is only searched.
        Dim myUsed As New List(Of String)
        For Each myStrings As QueryStrings In New QueryStrings() {MyDimensions, MyHeirarchies}
            If myStrings Is Nothing Then Continue For
            For Each myString As QueryString In myStrings
                myUsed.Add(myString.Value)
            Next
        Next
        ' A hierarchy is dropped when either its dimension's unique name or its own is in the
        ' list, so a used dimension hides all of its hierarchies.
        FillTree(Function(d As Dimension, h As Heirarchy) Not myUsed.Contains(d.UniqueName) AndAlso Not myUsed.Contains(h.UniqueName))
    End Sub
    Public Sub InitialiseControlState1(ByVal MyDimensionUniqueName As String, ByVal MyHeirarchyUniqueName As String)
        ' Exact string equality. If nothing matches, only the bare cube node is shown.
        FillTree(Function(d As Dimension, h As Heirarchy) d.UniqueName = MyDimensionUniqueName AndAlso h.UniqueName = MyHeirarchyUniqueName)
    End Sub
    Public Sub InitialiseControlState_Time(ByVal MyDimensionUniqueName As String, ByVal MyHeirarchyUniqueName As String)
        InitialiseControlState1(MyDimensionUniqueName, MyHeirarchyUniqueName)
    End Sub

    Private Sub FillTree(ByVal MyFilter As Func(Of Dimension, Heirarchy, Boolean))
        ' Clearing first makes a second Initialise call replace the tree rather than append to it.
        TreeViewDimensions.Nodes.Clear()
        If TreeViewDimensions.ImageList Is Nothing Then TreeViewDimensions.ImageList = ImageList16Olap
        If mvarCube Is Nothing OrElse mvarCube.Dimensions Is Nothing Then Return
        TreeViewDimensions.BeginUpdate()
        Dim myCubeNode As New TreeNode(mvarCube.Name, 5, 5)
        myCubeNode.Tag = mvarCube
        For Each myDimension As Dimension In mvarCube.Dimensions
            Dim myDimensionNode As New TreeNode(myDimension.Name, 6, 6)
            myDimensionNode.Tag = myDimension
            ' A dimension with no hierarchy collection is skipped and never reaches the filter.
            If myDimension.Heirarchies Is Nothing Then Continue For
            For Each myHeirarchy As Heirarchy In myDimension.Heirarchies
                If Not MyFilter(myDimension, myHeirarchy) Then Continue For
                Dim myHeirarchyNode As New TreeNode(myHeirarchy.Name, 11, 11)
                myHeirarchyNode.Tag = myHeirarchy
                ' A hierarchy without levels still gets a node, but it offers nothing OK can
                ' accept.
                If Not myHeirarchy.Levels Is Nothing Then
                    For Each myLevel As Level In myHeirarchy.Levels
                        Dim myLevelNode As New TreeNode(myLevel.Name, 12, 12)
                        myLevelNode.Tag = myLevel
                        myHeirarchyNode.Nodes.Add(myLevelNode)
                    Next
                End If
                myDimensionNode.Nodes.Add(myHeirarchyNode)
            Next
            ' A dimension loses its node when every hierarchy was filtered out. For example, if
            ' both of its two hierarchies are in the used list, it is not shown at all.
            If myDimensionNode.Nodes.Count > 0 Then myCubeNode.Nodes.Add(myDimensionNode)
        Next
        TreeViewDimensions.Nodes.Add(myCubeNode)
        myCubeNode.ExpandAll()
        TreeViewDimensions.EndUpdate()
    End Sub

    Private Sub OnTreeViewAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeViewDimensions.AfterSelect
        ' TypeOf also accepts a subclass of Level, and OnButtonOk applies the same test.
        ButtonOk.Enabled = TypeOf e.Node.Tag Is Level
    End Sub
    Private Sub OnTreeViewDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewDimensions.DoubleClick
        If ButtonOk.Enabled Then ButtonOk.PerformClick()
    End Sub
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' Pressing OK without a level selected leaves DialogOk and Level unchanged and keeps the
        ' form open.
        If TreeViewDimensions.SelectedNode Is Nothing OrElse Not TypeOf TreeViewDimensions.SelectedNode.Tag Is Level Then Return
        mvarLevel = TreeViewDimensions.SelectedNode.Tag
        mvarDialogOk = True
        Hide()
    End Sub
    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        ' Clearing Level means a choice from an earlier OK does not survive a cancel.
        mvarDialogOk = False
        mvarLevel = Nothing
        Hide()
    End Sub
End Class
End Namespace
