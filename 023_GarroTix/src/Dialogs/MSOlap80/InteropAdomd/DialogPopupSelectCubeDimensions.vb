' Shows a cube's dimensions and hierarchies as a tree and turns the checked nodes into a
' comma-separated list of unique names. The caller builds the dialog with a Cube and must then
' call InitialiseControlState to fill the tree. AddDimensions adds one node per dimension. It then
' passes to AddHierarchies or AddHierarchyGroups, depending on the dimension's server type. Each
' node's Tag holds the cube object it shows, which the tooltip and the OK handler use. On OK the
' tree is walked depth first into SetDimensions, and the form is hidden with the dialog flag set,
' so the caller reads the result afterwards.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdClientX
Imports GarroTix.Common
Imports GarroTix.CubesPlayerResizeBars

Namespace Dialogs.MSOlap80.InteropAdomd

Public Class DialogPopupSelectCubeDimensions
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Private Data Members"

    ''' <summary>
    ''' Source of every node in the tree; when Nothing, InitialiseControlState leaves the tree
    ''' empty.
    ''' </summary>
    Private mvarCube As Cube
    Private mvarHeirarchies As ArrayList
    ''' <summary>
    ''' Tooltip bound to the tree's window handle; MouseMove replaces its text as the pointer moves
    ''' between nodes.
    ''' </summary>
    Private mvarMembersTooltip As Tooltips
    Private mvarSelectedNode As TreeNode

    'Contains the output of the dialog
    Private mvarSetDimensions As String
#End Region


    Sub New(ByRef MyCube As Cube)
        MyBase.New()
        InitializeComponent()
        mvarCube = MyCube
        mvarSelectedNode = Nothing
        mvarHeirarchies = New ArrayList
        mvarSetDimensions = String.Empty
        ' Reading TreeViewControl.Handle forces the tree's window handle to exist, so the tooltip
        ' can be attached before the form is shown.
        mvarMembersTooltip = New Tooltips(TreeViewControl.Handle.ToInt32, "", False)
        ' KeyPreview lets the form's KeyDown handler see Enter and Escape even while the tree has
        ' focus.
        MyClass.KeyPreview = True
    End Sub

#Region "Public Properties"

    ''' <summary>
    ''' Comma-separated unique names collected by the last OK click; it stays empty until OK
    ''' succeeds.
    ''' </summary>
    Public ReadOnly Property SetDimensions() As String
        Get
            Return mvarSetDimensions
        End Get
    End Property

    Public ReadOnly Property Heirarchies() As ArrayList
        Get
            Return mvarHeirarchies
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Builds the tree from mvarCube, so it must be called after construction and before showing
    ''' the dialog; each call adds another cube root node.
    ''' </summary>
    Public Sub InitialiseControlState()

        Dim MyNode As TreeNode

        ' With no cube or a disconnected database the tree stays empty, and OK will then always
        ' report that nothing was selected.
        If mvarCube Is Nothing Then
            Exit Sub
        End If

        If mvarCube.Database.IsConnected = False Then
            Exit Sub
        End If

        TreeViewControl.ImageList = ImageList16Olap

        ' BeginUpdate and EndUpdate stop the tree redrawing while all the dimension and hierarchy
        ' nodes are added.
        TreeViewControl.BeginUpdate()

        ' The cube is the only root node, built with its children and expanded before it is
        ' attached to the tree.
        MyNode = New TreeNode(mvarCube.Name, 5, 5)
        MyNode.Tag = mvarCube
        Call AddDimensions(MyNode)
        MyNode.Expand()
        TreeViewControl.Nodes.Add(MyNode)

        TreeViewControl.EndUpdate()

        'Set up the dialogue buttons
        Try
            ' Failures while loading captions and images are swallowed, so the already built tree
            ' is still usable.
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonHelp.Image = ImageList16.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonHelp)
            ButtonOk.Image = ImageList16.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonOK)
            ButtonCancel.Image = ImageList16.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonCancel)

            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_POPUP_CUBE_DIMENSIONS_CAPTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_POPUP_CUBE_DIMENSIONS_TITLE
        Catch ex As Exception
        End Try

    End Sub
    
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Adds one child node per dimension under the cube node, with the image index chosen by the
    ''' dimension's kind.
    ''' </summary>
    Private Sub AddDimensions(ByVal MyCubeNode As TreeNode)

        Dim MyDimension As Dimension
        Dim MyNode As TreeNode

        If mvarCube.Dimensions Is Nothing Then
            Exit Sub
        End If

        If mvarCube.Dimensions.Count <= 0 Then
            Exit Sub
        End If

        ' The standard, time and measure checks are separate If blocks, so a dimension with more
        ' than one flag gets one node for each.
        For Each MyDimension In mvarCube.Dimensions

            If MyDimension.IsStandardDimension Then
                If MyDimension.IsVirtual Then
                    MyNode = New TreeNode(MyDimension.Name, 8, 8)
                    MyNode.Tag = MyDimension
                Else
                    MyNode = New TreeNode(MyDimension.Name, 6, 6)
                    MyNode.Tag = MyDimension
                End If

                MyCubeNode.Nodes.Add(MyNode)

                ' For a 2000 server, hierarchies hang directly under the dimension; for a 2005
                ' server they go through display-folder groups; for any other type the dimension
                ' node stays childless.
                Select Case MyDimension.ServerType
                    Case OlapServerType.MSOLAPServer_2000
                        If MyDimension.Heirarchies.Count > 0 Then
                            AddHierarchies(MyNode)
                        End If
                    Case OlapServerType.MSOLAPServer_2005
                        If MyDimension.Heirarchies.Count > 0 Then
                            AddHierarchyGroups(MyNode)
                        End If
                End Select
            End If

            If MyDimension.IsTimeDimension Then

                MyNode = New TreeNode(MyDimension.Name, 9, 9)
                MyNode.Tag = MyDimension

                MyCubeNode.Nodes.Add(MyNode)

                Select Case MyDimension.ServerType
                    Case OlapServerType.MSOLAPServer_2000
                        If MyDimension.Heirarchies.Count > 0 Then
                            AddHierarchies(MyNode)
                        End If
                    Case OlapServerType.MSOLAPServer_2005
                        If MyDimension.Heirarchies.Count > 0 Then
                            AddHierarchyGroups(MyNode)
                        End If
                End Select
            End If

            ' Measure dimensions never get child nodes, so only the dimension itself can be
            ' checked.
            If MyDimension.IsMeasureDimension Then

                MyNode = New TreeNode(MyDimension.Name, 10, 10)
                MyNode.Tag = MyDimension
                MyCubeNode.Nodes.Add(MyNode)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Adds each hierarchy as a direct child of the dimension node, whose Tag must already hold the
    ''' Dimension.
    ''' </summary>
    Private Sub AddHierarchies(ByVal DimensionNode As TreeNode)

        Dim MyDimension As Dimension
        Dim MyHierarchy As Heirarchy
        Dim MyNode As TreeNode

        MyDimension = DimensionNode.Tag

        ' A dimension without true hierarchies gets no children; OnButtonOkClick then uses the
        ' dimension's own unique name when it is checked.
        If MyDimension.HasTrueHierarchies Then
            For Each MyHierarchy In MyDimension.Heirarchies

                MyNode = New TreeNode(MyHierarchy.Name, 11, 11)
                MyNode.Tag = MyHierarchy

                DimensionNode.Nodes.Add(MyNode)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds the tree for a 2005 dimension: a node per hierarchy group with its matching
    ''' hierarchies, then the ungrouped hierarchies directly under the dimension.
    ''' </summary>
    Private Sub AddHierarchyGroups(ByVal DimensionNode As TreeNode)

        Dim MyDimension As Dimension
        Dim MyH_Group As HierarchyGroup
        Dim MyHierarchy As Heirarchy

        Dim MyGroupNode As TreeNode
        Dim MyNode As TreeNode

        MyDimension = DimensionNode.Tag

        ' Any exception stops the build quietly, leaving whatever nodes were already added.
        Try

            If Not MyDimension.HierarchyGroups Is Nothing AndAlso _
                MyDimension.HierarchyGroups.Count > 0 Then
                For Each MyH_Group In MyDimension.HierarchyGroups

                    MyGroupNode = New TreeNode(MyH_Group.Name, 0, 0)
                    MyGroupNode.Tag = MyH_Group
                    DimensionNode.Nodes.Add(MyGroupNode)

                    If Not MyH_Group.Hierarchies Is Nothing Then
                        If MyH_Group.Hierarchies.Count > 0 Then
                            For Each MyHierarchy In MyH_Group.Hierarchies
                                ' String.Equals compares ordinally and case-sensitively, so a
                                ' hierarchy appears under a group only when its DisplayFolder
                                ' exactly matches the group name.
                                If String.Equals(MyHierarchy.DisplayFolder, MyH_Group.Name) Then
                                    ' Hierarchies whose origin is none of these three values are
                                    ' left out of the tree.
                                    Select Case MyHierarchy.HierarchyOrigin
                                        Case HierarchyOriginEnum.User
                                            MyNode = New TreeNode(MyHierarchy.Name, 48, 48)
                                            MyNode.Tag = MyHierarchy
                                            MyGroupNode.Nodes.Add(MyNode)
                                        Case HierarchyOriginEnum.Attribute
                                            MyNode = New TreeNode(MyHierarchy.Name, 47, 47)
                                            MyNode.Tag = MyHierarchy
                                            MyGroupNode.Nodes.Add(MyNode)
                                        Case HierarchyOriginEnum.ParentChild
                                            MyNode = New TreeNode(MyHierarchy.Name, 46, 46)
                                            MyNode.Tag = MyHierarchy
                                            MyGroupNode.Nodes.Add(MyNode)
                                    End Select

                                End If
                            Next
                        End If
                    End If
                Next
            End If

            ' Only hierarchies with no HierarchyGroup are added here, next to the group nodes.
            For Each MyHierarchy In MyDimension.Heirarchies
                If MyHierarchy.HierarchyGroup Is Nothing Then
                    Select Case MyHierarchy.HierarchyOrigin
                        Case HierarchyOriginEnum.User
                            MyNode = New TreeNode(MyHierarchy.Name, 48, 48)
                            MyNode.Tag = MyHierarchy
                            DimensionNode.Nodes.Add(MyNode)
                        Case HierarchyOriginEnum.Attribute
                            MyNode = New TreeNode(MyHierarchy.Name, 47, 47)
                            MyNode.Tag = MyHierarchy
                            DimensionNode.Nodes.Add(MyNode)
                        Case HierarchyOriginEnum.ParentChild
                            MyNode = New TreeNode(MyHierarchy.Name, 46, 46)
                            MyNode.Tag = MyHierarchy
                            DimensionNode.Nodes.Add(MyNode)
                    End Select
                End If
            Next

            Exit Sub

        Catch ex As Exception
            'Just eat it
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Returns the node under a point only when the point lies inside the node's label rectangle,
    ''' otherwise Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Int32, ByVal y As Int32) As TreeNode

        Dim MyNode As TreeNode
        Dim MyPoint As Point
        Dim TestRect As Rectangle

        MyNode = TreeViewControl.GetNodeAt(x, y)

        If MyNode Is Nothing = False Then
            MyPoint = New Point
            MyPoint.X = x
            MyPoint.Y = y
            TestRect = MyNode.Bounds
            ' TreeNode.Bounds covers only the label, so a point over the indent or the icon gives
            ' Nothing.
            If TestRect.Contains(MyPoint) Then
                Return MyNode
            End If
        End If

        Return Nothing

    End Function

    Private Sub TreeViewControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown


    End Sub

    ''' <summary>
    ''' Shows the short tooltip of the cube, dimension or hierarchy under the pointer and clears it
    ''' elsewhere.
    ''' </summary>
    Private Sub TreeViewControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove

        Dim MyNode As TreeNode
        Dim MyNewTipText As String = String.Empty

        MyNode = NodeHitTest(e.X, e.Y)

        If MyNode Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
            Exit Sub
        End If

        If MyNode.Tag Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
            Exit Sub
        End If

        Try

            ' GetType Is compares exact types, so group nodes and any subclass of these types get
            ' empty tooltip text.
            Select Case True
                Case MyNode.Tag.GetType Is GetType(Cube)
                    MyNewTipText = CType(MyNode.Tag, Cube).ShortTooltip
                Case MyNode.Tag.GetType Is GetType(Dimension)
                    MyNewTipText = CType(MyNode.Tag, Dimension).ShortTooltip
                Case MyNode.Tag.GetType Is GetType(Heirarchy)
                    MyNewTipText = CType(MyNode.Tag, Heirarchy).ShortTooltip
                Case Else
            End Select

        Catch ex As Exception

            MyNewTipText = String.Empty

        End Try

        ' The text is assigned only when it changes, so moving within the same node leaves the
        ' tooltip alone.
        If MyNewTipText <> mvarMembersTooltip.ToolTipText Then
            mvarMembersTooltip.ToolTipText = MyNewTipText
        End If

    End Sub

    ''' <summary>
    ''' Recursive depth-first walk that appends the unique name of each checked dimension or
    ''' hierarchy to mvarSetDimensions, in tree order.
    ''' </summary>
    Private Sub CheckNodeSelected(ByVal MyNodes As TreeNodeCollection)

        Dim MyNode As TreeNode
        
        For Each MyNode In MyNodes

            If MyNode.Checked Then

                If Not MyNode.Tag Is Nothing Then
                    ' A checked Dimension counts only when HasTrueHierarchies is False; cube and
                    ' group nodes add nothing even when checked.
                    Select Case True
                        Case MyNode.Tag.GetType Is GetType(Dimension)
                            If CType(MyNode.Tag, Dimension).HasTrueHierarchies = False Then
                                If mvarSetDimensions <> "" Then
                                    mvarSetDimensions += ","
                                End If
                                mvarSetDimensions += CType(MyNode.Tag, Dimension).UniqueName
                            End If
                        Case MyNode.Tag.GetType Is GetType(Heirarchy)
                            If mvarSetDimensions <> "" Then
                                mvarSetDimensions += ","
                            End If
                            mvarSetDimensions += CType(MyNode.Tag, Heirarchy).UniqueName
                    End Select
                End If

            End If

            ' Children are visited whether or not the parent is checked, so a checked hierarchy
            ' under an unchecked dimension is still collected.
            If (MyNode.GetNodeCount(False)) > 0 Then
                Call CheckNodeSelected(MyNode.Nodes)
            End If

        Next


    End Sub

#End Region

    'Converts the string back to the original presentation
    Private Function OptimizeMdxCommand(ByVal MyInputString As String) As String

        Dim i As Int32
        Dim MyTest As String = String.Empty

        Try

            ' Reformats text using "|" as a line break: tabs become three spaces, blank lines
            ' collapse and leading spaces on each line are removed.
            MyTest = MyInputString

            If MyTest.Length > 0 Then

                MyTest = Replace(MyTest, "|", Chr(13) + Chr(10), 1, -1)

                MyTest = Replace(MyTest, Chr(9), Space(3), 1, -1)

                'Strip out redundant elements
                MyTest = MyTest.Trim

                While True
                    ' Each Replace pass can create new double line breaks, so the loop repeats
                    ' until none remain; for example, three breaks in a row become two and then
                    ' one.
                    i = InStr(1, MyTest, Chr(13) + Chr(10) + Chr(13) + Chr(10), vbTextCompare)
                    If i > 0 Then
                        MyTest = Replace(MyTest, Chr(13) + Chr(10) + Chr(13) + Chr(10), Chr(13) + Chr(10), 1, -1)
                        MyTest = MyTest.Trim
                    Else
                        Exit While
                    End If
                End While

                While True
                    ' Each pass strips one space after every line break; "x|   y" becomes "x",
                    ' CRLF, "y" after three passes.
                    i = InStr(1, MyTest, Chr(13) + Chr(10) + " ", vbTextCompare)
                    If i > 0 Then
                        MyTest = Replace(MyTest, Chr(13) + Chr(10) + " ", Chr(13) + Chr(10), 1, -1)
                        MyTest = MyTest.Trim
                    Else
                        Exit While
                    End If
                End While

                ' These checks drop one CRLF pair still left at either end of the text.
                If Microsoft.VisualBasic.Left(MyTest, vbCrLf.Length) = vbCrLf Then
                    MyTest = Mid(MyTest, vbCrLf.Length + 1)
                End If

                If Microsoft.VisualBasic.Right(MyTest, vbCrLf.Length) = vbCrLf Then
                    MyTest = Mid(MyTest, 1, MyTest.Length - vbCrLf.Length)
                End If

            End If

            Return MyTest

        Catch ex As Exception

        Finally
            ' After a swallowed exception the function returns whatever MyTest held at that point;
            ' a Nothing input fails on Length and returns Nothing.
            OptimizeMdxCommand = MyTest
        End Try

    End Function

#Region "System Event Handlers"

    ''' <summary>
    ''' Hiding rather than closing keeps the instance alive, so the caller can still read the dialog
    ''' flag and SetDimensions.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Rebuilds the selection from the checked nodes and accepts only when at least one unique name
    ''' was collected.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)

        Dim MyNode As TreeNode

        'Collect the elements which were selected in the tree and append these to the output string
        Me.mvarSetDimensions = String.Empty
        ' The string is cleared just before this so that repeated OK clicks do not append to an
        ' earlier result; root nodes are checked here and CheckNodeSelected handles all deeper
        ' levels.
        If TreeViewControl.GetNodeCount(False) > 0 Then
            For Each MyNode In TreeViewControl.Nodes
                If MyNode.Checked Then
                    If Not MyNode.Tag Is Nothing Then
                        Select Case True
                            Case MyNode.Tag.GetType Is GetType(Dimension)
                                If CType(MyNode.Tag, Dimension).HasTrueHierarchies = False Then
                                    If mvarSetDimensions <> "" Then
                                        mvarSetDimensions += ","
                                    End If
                                    mvarSetDimensions += CType(MyNode.Tag, Dimension).UniqueName
                                End If
                            Case MyNode.Tag.GetType Is GetType(Heirarchy)
                                If mvarSetDimensions <> "" Then
                                    mvarSetDimensions += ","
                                End If
                                mvarSetDimensions += CType(MyNode.Tag, Heirarchy).UniqueName
                        End Select
                    End If
                End If
                If (MyNode.GetNodeCount(False)) > 0 Then
                    Call CheckNodeSelected(MyNode.Nodes)
                End If

            Next
        End If

        ' With nothing selected the dialog stays open and mvarDialogOk is left unchanged.
        If mvarSetDimensions.Equals(String.Empty) Then
            MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        mvarDialogOk = True
        Me.Hide()
    End Sub
    
    ''' <summary>
    ''' Enter acts as OK and Escape as Cancel; every other key is ignored here.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyClass.KeyDown
        If e.KeyCode = Keys.Enter Then
            Call OnButtonOkClick(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            Call OnButtonCancelClick(Nothing, EventArgs.Empty)
        Else

        End If
    End Sub

#End Region

End Class

End Namespace
