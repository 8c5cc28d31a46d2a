' Shows the rows and columns of an existing OLAP query result as two check-box trees, lets the
' user uncheck members and reorder members or hierarchies, and rebuilds an MDX SELECT from what
' remains. The caller constructs the form with a QueryTableResult and calls IntialiseControlState
' to fill the trees (and SetButtonIcons for images). It then shows the form and, after OK or
' Cancel hides it, reads DialogOk and MdxCommand. Each tree has one root whose children are
' hierarchy nodes tagged with a Heirarchy, and their children are member nodes tagged with a
' parser member or an AdomdClient Member. Check and mouse handlers keep mvarSelectedNode and the
' button states in step, and OnButtonOk walks both trees in display order to form the axis sets.
Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Both dialog buttons end with Hide rather than Close, so the form and its result properties stay
''' readable by the caller afterwards.
''' </summary>
Public Class DialogOrganizeAllDimensionMembers
    ''' <summary>
    ''' Source query whose axes fill the trees and whose WITH, WHERE, cube name and cell properties
    ''' clauses are carried into the rebuilt command.
    ''' </summary>
    Private mvarQueryTableResult As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
    ''' <summary>
    ''' Scratch flag for CheckNodeSelected; GetButtonStatus clears it before each search, and the
    ''' recursion stops once it turns True.
    ''' </summary>
    Private mvarIsNodeChecked As Boolean
    ''' <summary>
    ''' Node under the last mouse-down in either tree, or Nothing; MoveUpDown acts on it and
    ''' UpdateButtonStatus reads its siblings.
    ''' </summary>
    Private mvarSelectedNode As TreeNode
    ''' <summary>
    ''' Set True only after OnButtonOk produced a non-empty command; Cancel sets it False.
    ''' </summary>
    Private mvarDialogOk As Boolean
    ''' <summary>
    ''' Finished MDX text, empty until OnButtonOk builds one; its pieces are joined with a '|'
    ''' separator before OptimizeMdxCommand is applied.
    ''' </summary>
    Private mvarMdxCommand As String

    ''' <summary>
    ''' Stores the query result but leaves both trees empty; IntialiseControlState must be called
    ''' before the form is shown.
    ''' </summary>
    Public Sub New(ByRef MyQueryTableResult As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        mvarQueryTableResult = MyQueryTableResult
        Me.KeyPreview = True
        ' Starts with no selection, so the move buttons stay disabled until a node is clicked.
        mvarSelectedNode = Nothing
        mvarMdxCommand = ""

        ' A failure loading any localized text leaves that caption and all the ones after it at
        ' their designer values.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_ORGANIZE_ALL_MEMBERS_TITLE
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
            TSMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
            TSMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
        Catch ex As Exception

        End Try

        Me.InitColors()
    End Sub

#Region " Init Colors "
    ''' <summary>
    ''' Picks a ribbon visual style from the exact runtime type of the current ToolStrip renderer.
    ''' The first matching Case wins, and a subclass of any listed renderer falls to Case Else
    ''' because Is compares the types exactly.
    ''' </summary>
    Public Sub InitColors()
        Try
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    ' Only the dark renderer recolours the bottom panel, to a mid gray
                    ' (142,142,142); the form background still ends white after the Select.
                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.System
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.System
            End Select

            ' Every path, including an exception, leaves the form background white, so the White
            ' set in the plain renderer case adds nothing lasting.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Returns the same reference that was passed to the constructor.
    ''' </summary>
    Public ReadOnly Property QueryTableResult() As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        Get
            Return mvarQueryTableResult
        End Get
    End Property
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property
#End Region

#Region " CheckAllChildNodes "
    ''' <summary>
    ''' Recursively sets every descendant to the given state. These changes do not cascade again,
    ''' because OnTreeviewAfterCheck acts only on mouse and keyboard actions.
    ''' </summary>
    Private Sub CheckAllChildNodes(ByVal MyTreeNode As TreeNode, ByVal nodeChecked As Boolean)
        ' Walks depth first, so every level below MyTreeNode gets the state, not just the direct
        ' children.
        For Each MyNode As TreeNode In MyTreeNode.Nodes
            MyNode.Checked = nodeChecked
            If MyNode.Nodes.Count > 0 Then
                Me.CheckAllChildNodes(MyNode, nodeChecked)
            End If
        Next
    End Sub
#End Region

#Region " InitailiseControlState "
    ''' <summary>
    ''' Adds one child node per member under MyRootNode, captioned with the member caption and
    ''' tagged with the member itself so that OnButtonOk can later read its UniqueName. Nothing is
    ''' added for a null or empty collection. Any exception stops the adding silently and keeps the
    ''' nodes already added.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers, ByRef MyHierarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, ByVal MyRootNode As TreeNode)
        Try
            If MyMembers Is Nothing Then Exit Sub
            If MyMembers.Count <= 0 Then Exit Sub

            Dim MyNode As TreeNode
            Dim MyParserMember As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember

            ' Measures get image 30, switched to 31 when the cube's measure with that unique name
            ' has a non-empty MemberExpression or when no such measure exists. An empty or missing
            ' Measures collection leaves 30.
            If MyHierarchy.IsMeasureHierarchy Then
                Dim MyMeasures As Connectors.MSOlap80.AdomdInterop.Server.Measures = MyHierarchy.Cube.Measures
                For Each MyParserMember In MyMembers
                    MyNode = MyRootNode.Nodes.Add(MyParserMember.Caption)
                    MyNode.ImageIndex = 30
                    MyNode.SelectedImageIndex = 30

                    If Not MyMeasures Is Nothing AndAlso MyMeasures.Count > 0 Then
                        If Not MyMeasures.ItemByUniqueName(MyParserMember.UniqueName) Is Nothing Then
                            If MyMeasures.ItemByUniqueName(MyParserMember.UniqueName).MemberExpression <> "" Then
                                MyNode.ImageIndex = 31
                                MyNode.SelectedImageIndex = 31
                            End If
                        Else
                            MyNode.ImageIndex = 31
                            MyNode.SelectedImageIndex = 31
                        End If
                    End If
                    MyNode.Tag = MyParserMember
                Next
            Else
                ' Other hierarchies get image 33, switched to 34 when the member's unique name is
                ' found among the hierarchy's local calculated members, which are fetched once
                ' before the loop.
                Dim MyLocalCalculatedMembers As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers = Nothing
                If MyHierarchy.IsLocalCalculatedMembersAvailable Then
                    MyLocalCalculatedMembers = MyHierarchy.GetLocalCalculatedMembers
                End If

                For Each MyParserMember In MyMembers
                    MyNode = MyRootNode.Nodes.Add(MyParserMember.Caption)
                    MyNode.ImageIndex = 33
                    MyNode.SelectedImageIndex = 33
                    If Not MyLocalCalculatedMembers Is Nothing AndAlso MyLocalCalculatedMembers.Count > 0 Then
                        If Not MyLocalCalculatedMembers.ItembyUniqueName(MyParserMember.UniqueName) Is Nothing Then
                            MyNode.ImageIndex = 34
                            MyNode.SelectedImageIndex = 34
                        End If
                    End If
                    MyNode.Tag = MyParserMember
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same layout as the parser-member overload, but for AdomdClient Member objects, which become
    ''' the node tags.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers, ByRef MyHierarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, ByVal MyRootNode As TreeNode)
        Try
            If MyMembers Is Nothing Then Exit Sub
            If MyMembers.Count <= 0 Then Exit Sub

            Dim MyNode As TreeNode
            Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member

            If MyHierarchy.IsMeasureHierarchy Then
                Dim MyMeasures As Connectors.MSOlap80.AdomdInterop.Server.Measures = MyHierarchy.Cube.Measures
                For Each MyMember In MyMembers
                    MyNode = MyRootNode.Nodes.Add(MyMember.Caption)
                    MyNode.ImageIndex = 30
                    MyNode.SelectedImageIndex = 30

                    If Not MyMeasures Is Nothing AndAlso MyMeasures.Count > 0 Then
                        If Not MyMeasures.ItemByUniqueName(MyMember.UniqueName) Is Nothing Then
                            If MyMeasures.ItemByUniqueName(MyMember.UniqueName).MemberExpression <> "" Then
                                MyNode.ImageIndex = 31
                                MyNode.SelectedImageIndex = 31
                            End If
                        Else
                            MyNode.ImageIndex = 31
                            MyNode.SelectedImageIndex = 31
                        End If
                    End If
                    MyNode.Tag = MyMember
                Next
            Else
                Dim MyLocalCalculatedMembers As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers = Nothing
                If MyHierarchy.IsLocalCalculatedMembersAvailable Then
                    MyLocalCalculatedMembers = MyHierarchy.GetLocalCalculatedMembers
                End If

                For Each MyMember In MyMembers
                    MyNode = MyRootNode.Nodes.Add(MyMember.Caption)
                    MyNode.ImageIndex = 33
                    MyNode.SelectedImageIndex = 33
                    If Not MyLocalCalculatedMembers Is Nothing AndAlso MyLocalCalculatedMembers.Count > 0 Then
                        If Not MyLocalCalculatedMembers.ItembyUniqueName(MyMember.UniqueName) Is Nothing Then
                            MyNode.ImageIndex = 34
                            MyNode.SelectedImageIndex = 34
                        End If
                    End If
                    MyNode.Tag = MyMember
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Builds an unchecked, childless node for a hierarchy and tags it with that hierarchy so
    ''' OnButtonOk recognises it. Returns Nothing when the hierarchy is Nothing, or, for a
    ''' dimension-level hierarchy, when its dimension is Nothing.
    ''' </summary>
    Private Function GetHierarchyNode(ByVal MyHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) As TreeNode
        Dim MyDimension As Connectors.MSOlap80.AdomdInterop.Server.Dimension = Nothing
        Dim MyTreeNode As TreeNode = Nothing

        If Not MyHeirarchy Is Nothing Then
            ' A hierarchy whose unique name differs from its dimension's is labelled
            ' 'Dimension.Hierarchy', so dimension Time with hierarchy Fiscal shows 'Time.Fiscal'.
            ' On a relational server the selected image depends on the hierarchy origin; otherwise
            ' both images are 11.
            If MyHeirarchy.Dimension.UniqueName <> MyHeirarchy.UniqueName Then
                If MyHeirarchy.ServerType = Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Relational Then
                    Select Case MyHeirarchy.HierarchyOrigin
                        Case Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.HierarchyOriginCalculationFormula
                            MyTreeNode = New TreeNode(MyHeirarchy.Dimension.Name & "." & MyHeirarchy.Name, 11, 48)
                            MyTreeNode.Tag = MyHeirarchy
                        Case Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.HierarchyOriginCubeDimension
                            MyTreeNode = New TreeNode(MyHeirarchy.Dimension.Name & "." & MyHeirarchy.Name, 11, 47)
                            MyTreeNode.Tag = MyHeirarchy
                        Case Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.HierarchyOriginUserDefined
                            MyTreeNode = New TreeNode(MyHeirarchy.Dimension.Name & "." & MyHeirarchy.Name, 11, 46)
                            MyTreeNode.Tag = MyHeirarchy
                        Case Else
                            MyTreeNode = New TreeNode(MyHeirarchy.Dimension.Name & "." & MyHeirarchy.Name, 11, 46)
                            MyTreeNode.Tag = MyHeirarchy
                    End Select

                Else
                    MyTreeNode = New TreeNode(MyHeirarchy.Dimension.Name & "." & MyHeirarchy.Name, 11, 11)
                    MyTreeNode.Tag = MyHeirarchy
                End If
            Else
                ' When the hierarchy's unique name equals the dimension's, the node shows only the
                ' dimension name. Its image is chosen by the first true dimension kind, testing
                ' standard first.
                MyDimension = MyHeirarchy.Dimension
                If Not MyDimension Is Nothing Then
                    Select Case True
                        Case MyDimension.IsStandardDimension
                            MyTreeNode = New TreeNode(MyDimension.Name, 6, 6)
                            MyTreeNode.Tag = MyHeirarchy
                        Case MyDimension.IsTimeDimension
                            MyTreeNode = New TreeNode(MyDimension.Name, 9, 9)
                            MyTreeNode.Tag = MyHeirarchy
                        Case MyDimension.IsMeasureDimension
                            MyTreeNode = New TreeNode(MyDimension.Name, 10, 10)
                            MyTreeNode.Tag = MyHeirarchy
                        Case Else
                            MyTreeNode = New TreeNode(MyDimension.Name, 6, 6)
                            MyTreeNode.Tag = MyHeirarchy
                    End Select
                End If
            End If
        End If

        If Not MyTreeNode Is Nothing Then
            Return MyTreeNode
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Depth-first search for any checked member node, one tagged with a parser member or an
    ''' AdomdClient Member, below MyTreeNode; hierarchy nodes are only descended into. The result
    ''' goes to mvarIsNodeChecked, and the guard at entry makes the remaining recursive calls return
    ''' at once after a hit.
    ''' </summary>
    Private Sub CheckNodeSelected(ByVal MyTreeNode As TreeNode)
        If mvarIsNodeChecked Then Exit Sub

        For Each MyNode As TreeNode In MyTreeNode.Nodes
            If Not MyNode.Tag Is Nothing Then
                Select Case True
                    Case MyNode.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        If MyNode.Checked Then
                            mvarIsNodeChecked = True
                            Exit Sub
                        End If
                    Case MyNode.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        If MyNode.Checked Then
                            mvarIsNodeChecked = True
                            Exit Sub
                        End If
                End Select
            End If

            If MyNode.Nodes.Count > 0 Then
                Me.CheckNodeSelected(MyNode)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Enables OK only when the column tree's root has children and at least one member under it is
    ''' checked. The row tree is not consulted, because OnButtonOk requires a column set but can
    ''' leave out rows.
    ''' </summary>
    Protected Overridable Function GetButtonStatus() As Boolean
        If tvColumnMembers.GetNodeCount(False) = 0 Then Return False

        Dim MyTreeNode As TreeNode = tvColumnMembers.Nodes.Item(0)
        If MyTreeNode.GetNodeCount(False) = 0 Then Return False

        ' Must be reset here, because CheckNodeSelected only ever sets it True and returns early
        ' when it already is True.
        mvarIsNodeChecked = False
        Me.CheckNodeSelected(MyTreeNode)
        Return mvarIsNodeChecked
    End Function
    ''' <summary>
    ''' Clears Checked on every ancestor up to the root, so a parent never stays checked after one
    ''' of its children is unchecked. For example, unchecking a member clears its hierarchy node and
    ''' the tree root, while its siblings keep their state.
    ''' </summary>
    Private Sub UnCheckParentNodes(ByVal ParentNode As TreeNode)
        Try
            Dim MyTreeNode As TreeNode
            Dim MyParentTreeNode As TreeNode = ParentNode.Parent
            While Not MyParentTreeNode Is Nothing
                MyTreeNode = MyParentTreeNode.Parent
                MyParentTreeNode.Checked = False
                MyParentTreeNode = MyTreeNode
            End While
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Disables every action first, then re-enables OK from GetButtonStatus and the move buttons
    ''' from the selected node's siblings; TSCreateSet is left disabled here.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Try
            TSCreateSet.Enabled = False
            TSMoveDown.Enabled = False
            TSMoveUp.Enabled = False

            ButtonOk.Enabled = False

            ButtonOk.Enabled = Me.GetButtonStatus()
            ' Root nodes have no parent and so are never movable; the first of three sibling
            ' members gets Move Down only, and the last gets Move Up only.
            If Not mvarSelectedNode Is Nothing AndAlso Not mvarSelectedNode.Parent Is Nothing Then
                TSMoveDown.Enabled = Not mvarSelectedNode.NextNode Is Nothing
                TSMoveUp.Enabled = Not mvarSelectedNode.PrevNode Is Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills the row tree from the row axis and the column tree from the column axis, one hierarchy
    ''' node per member collection, then checks every node. Each axis entry is either parser members
    ''' or AdomdCell members, and its hierarchy is taken from the first member of the entry. Entries
    ''' of other types, empty collections and hierarchies that cannot be resolved are skipped. An
    ''' exception stops the filling and is swallowed.
    ''' </summary>
    Public Sub IntialiseControlState()
        Try
            Dim MyRowHeirarchies As ArrayList = Me.QueryTableResult.GetDimensionMembers(Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisRows, True)
            Dim MyColumnHeirarchies As ArrayList = Me.QueryTableResult.GetDimensionMembers(Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisColumns, True)

            tvRowMembers.ImageList = ImageList16Olap
            tvColumnMembers.ImageList = ImageList16Olap

            Dim MyTreeRoot As TreeNode
            ' An axis with no entries leaves its tree without even a root node; for the column
            ' tree, GetButtonStatus then keeps OK disabled.
            If MyRowHeirarchies.Count > 0 Then
                Dim MyParserMembersEnumerator As IEnumerator = MyRowHeirarchies.GetEnumerator
                Dim MyParserMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers
                Dim MyHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                Dim MyHeirarchyNode As TreeNode
                Dim MyCellMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers
                Dim MyCellMember As Microsoft.AnalysisServices.AdomdClient.Member

                ' BeginUpdate suspends repainting while the nodes are built, and ExpandAll runs
                ' before EndUpdate so the tree paints once, fully expanded.
                tvRowMembers.BeginUpdate()
                MyTreeRoot = New TreeNode("Row Members", 0, 0)
                MyTreeRoot.Tag = Me.QueryTableResult.SelectedCube
                While MyParserMembersEnumerator.MoveNext
                    Select Case True
                        Case MyParserMembersEnumerator.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                            MyParserMembers = CType(MyParserMembersEnumerator.Current, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                            If MyParserMembers.Count > 0 Then
                                MyHeirarchy = MyParserMembers(0).Level.Heirarchy
                                If Not MyHeirarchy Is Nothing Then
                                    MyHeirarchyNode = Me.GetHierarchyNode(MyHeirarchy)
                                    If Not MyHeirarchyNode Is Nothing Then
                                        MyTreeRoot.Nodes.Add(MyHeirarchyNode)
                                        Me.InitailiseControlState(MyParserMembers, MyHeirarchy, MyHeirarchyNode)
                                    End If
                                End If
                            End If

                        Case MyParserMembersEnumerator.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                            MyCellMembers = CType(MyParserMembersEnumerator.Current, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                            If MyCellMembers.Count > 0 Then
                                MyCellMember = MyCellMembers.Item(0)
                                MyHeirarchy = Me.QueryTableResult.SelectedCube.GetParentHeirarchy(MyCellMember)
                                If Not MyHeirarchy Is Nothing Then
                                    MyHeirarchyNode = Me.GetHierarchyNode(MyHeirarchy)
                                    If Not MyHeirarchyNode Is Nothing Then
                                        MyTreeRoot.Nodes.Add(MyHeirarchyNode)
                                        Me.InitailiseControlState(MyCellMembers, MyHeirarchy, MyHeirarchyNode)
                                    End If
                                End If
                            End If
                    End Select
                End While

                tvRowMembers.Nodes.Add(MyTreeRoot)
                tvRowMembers.ExpandAll()
                tvRowMembers.EndUpdate()
                ' Checking from code raises AfterCheck with an action that is neither mouse nor
                ' keyboard, so the descendants are checked explicitly on the next line.
                MyTreeRoot.Checked = True
                Me.CheckAllChildNodes(MyTreeRoot, MyTreeRoot.Checked)
            End If

            ' Mirrors the row block for the column axis; this is the tree that GetButtonStatus
            ' inspects.
            If MyColumnHeirarchies.Count > 0 Then
                Dim MyParserMembersEnumerator As IEnumerator = MyColumnHeirarchies.GetEnumerator
                Dim MyParserMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers
                Dim MyHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                Dim MyHeirarchyNode As TreeNode
                Dim MyCellMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers
                Dim MyCellMember As Microsoft.AnalysisServices.AdomdClient.Member

                tvColumnMembers.BeginUpdate()
                MyTreeRoot = New TreeNode("Column Members", 0, 0)
                MyTreeRoot.Tag = Me.QueryTableResult.SelectedCube
                While MyParserMembersEnumerator.MoveNext
                    Select Case True
                        Case MyParserMembersEnumerator.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                            MyParserMembers = CType(MyParserMembersEnumerator.Current, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                            If MyParserMembers.Count > 0 Then
                                MyHeirarchy = MyParserMembers(0).Level.Heirarchy
                                If Not MyHeirarchy Is Nothing Then
                                    MyHeirarchyNode = GetHierarchyNode(MyHeirarchy)
                                    If Not MyHeirarchyNode Is Nothing Then
                                        MyTreeRoot.Nodes.Add(MyHeirarchyNode)
                                        Me.InitailiseControlState(MyParserMembers, MyHeirarchy, MyHeirarchyNode)
                                    End If
                                End If
                            End If

                        Case MyParserMembersEnumerator.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                            MyCellMembers = CType(MyParserMembersEnumerator.Current, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                            If MyCellMembers.Count > 0 Then
                                MyCellMember = MyCellMembers.Item(0)
                                MyHeirarchy = Me.QueryTableResult.SelectedCube.GetParentHeirarchy(MyCellMember)
                                If Not MyHeirarchy Is Nothing Then
                                    MyHeirarchyNode = Me.GetHierarchyNode(MyHeirarchy)
                                    If Not MyHeirarchyNode Is Nothing Then
                                        MyTreeRoot.Nodes.Add(MyHeirarchyNode)
                                        Me.InitailiseControlState(MyCellMembers, MyHeirarchy, MyHeirarchyNode)
                                    End If
                                End If
                            End If
                    End Select

                End While

                tvColumnMembers.Nodes.Add(MyTreeRoot)
                tvColumnMembers.ExpandAll()
                tvColumnMembers.EndUpdate()
                MyTreeRoot.Checked = True
                Me.CheckAllChildNodes(MyTreeRoot, MyTreeRoot.Checked)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Assigns the button images and the form icon; a failure leaves the remaining images unset.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images.Item(ImageIndex.Help16)
            ButtonOk.Image = ImageList16.Images.Item(ImageIndex.IconOk)
            ButtonCancel.Image = ImageList16.Images.Item(ImageIndex.IconCancel)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception

        End Try
    End Sub


#Region " OnTreeview... "
    Private Sub OnTreeviewAfterCheck(ByVal MySender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvRowMembers.AfterCheck, tvColumnMembers.AfterCheck
        ' Only mouse clicks and key presses cascade and refresh the buttons. Check changes made
        ' from code, as in CheckAllChildNodes and UnCheckParentNodes, arrive with another action,
        ' so they do not re-enter this handler.
        If e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard Then
            ' Checking or unchecking a hierarchy or root node applies the same state to all its
            ' descendants, and unchecking also clears every ancestor. OK is then re-evaluated from
            ' the column tree.
            If e.Node.Nodes.Count > 0 Then Me.CheckAllChildNodes(e.Node, e.Node.Checked)
            If e.Node.Checked = False Then Me.UnCheckParentNodes(e.Node)
            Me.UpdateButtonStatus()
        End If
    End Sub
    ''' <summary>
    ''' Each click first clears the selection, so clicking empty space, a check box or a node
    ''' without a tag leaves nothing selected and disables the move buttons. UpdateButtonStatus sits
    ''' after the Try, so it runs on every path.
    ''' </summary>
    Private Sub OnTreeViewColMouseDown(ByVal MySender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvColumnMembers.MouseDown
        Try
            tvColumnMembers.SelectedNode = Nothing
            mvarSelectedNode = Nothing
            Dim MyTreeNode As TreeNode = NodeHitTest(e.X, e.Y, tvColumnMembers)
            If MyTreeNode Is Nothing Then Exit Try
            If MyTreeNode.Tag Is Nothing Then Exit Try

            tvColumnMembers.SelectedNode = MyTreeNode
            mvarSelectedNode = MyTreeNode

        Catch ex As Exception

        End Try
        Me.UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' Row-tree counterpart; mvarSelectedNode is shared with the column handler, so the tree
    ''' clicked last decides which node the move buttons act on.
    ''' </summary>
    Private Sub OnTreeViewRowMouseDown(ByVal MySender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvRowMembers.MouseDown
        Try
            tvRowMembers.SelectedNode = Nothing
            mvarSelectedNode = Nothing
            Dim MyTreeNode As TreeNode = NodeHitTest(e.X, e.Y, tvRowMembers)
            If MyTreeNode Is Nothing Then Exit Try
            If MyTreeNode.Tag Is Nothing Then Exit Try

            tvRowMembers.SelectedNode = MyTreeNode
            mvarSelectedNode = MyTreeNode

        Catch ex As Exception

        End Try
        Me.UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' GetNodeAt matches anywhere on the node's row, so the point is also tested against the node's
    ''' Bounds, which cover only the label; clicks on the check box, indent or expander return
    ''' Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByRef MyTreeView As TreeView) As TreeNode
        ' Return the node at the specified (x, y) coordinates.
        Dim MyTreeNode As TreeNode = MyTreeView.GetNodeAt(x, y)
        If Not MyTreeNode Is Nothing Then
            Dim pt As New Point
            pt.X = x
            pt.Y = y

            Dim r As Rectangle = MyTreeNode.Bounds
            If r.Contains(pt) Then Return MyTreeNode
        End If
        Return Nothing
    End Function
#End Region

#Region " Dialog Events "
    ''' <summary>
    ''' Hides the form rather than closing it and leaves DialogOk False for the caller.
    ''' </summary>
    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            mvarDialogOk = False
            Me.Hide()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only the hr-HR culture opens the Croatian help page. Any other culture, including the
    ''' invariant one with an empty name, or no culture at all, opens the English page.
    ''' </summary>
    Private Sub OnButtonHelp(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Dim MyLocale As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString
                Select Case MyLocale
                    Case "hr-HR"
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CP_PAGE_ORGANIZE_ALL_MEMBERS, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.LanguageCroatian)
                    Case ""
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CP_PAGE_ORGANIZE_ALL_MEMBERS, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.LanguageEnglish)
                    Case Else
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CP_PAGE_ORGANIZE_ALL_MEMBERS, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.LanguageEnglish)
                End Select
            Else
                Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CP_PAGE_ORGANIZE_ALL_MEMBERS, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.LanguageEnglish)
            End If


            Exit Sub
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the new query from the checked members in current tree order. Each hierarchy node
    ''' becomes a list of member UniqueNames, hierarchies with nothing checked are dropped, and the
    ''' lists of each axis are cross-joined. Without any column member the command stays empty and
    ''' the dialog stays open; with no row member only AXIS(0) is written.
    ''' </summary>
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            Dim MyRows As New ArrayList
            Dim MyColumns As New ArrayList
            Dim MyKeyValues As String
            Dim MyRoot As TreeNode
            Dim MyRowStrings As GarroTix.Strings.CPStrings = Nothing
            Dim MyColStrings As GarroTix.Strings.CPStrings = Nothing
            Dim MyRowCommand As String = ""
            Dim MyColumnCommand As String = ""
            Dim MyCount As Integer
            Dim MyColumnCommandHeirarchy As String

            ' Trenutno organiziranje
            If tvRowMembers.GetNodeCount(False) > 0 Then
                MyRoot = tvRowMembers.Nodes.Item(0)
                ' Only direct children of hierarchy-tagged nodes are read, so tree order as
                ' changed by MoveUpDown becomes both the order of members within each set and the
                ' order of hierarchies in the cross join.
                For Each MyDimension As TreeNode In MyRoot.Nodes
                    MyRowStrings = New GarroTix.Strings.CPStrings
                    If Not MyDimension.Tag Is Nothing AndAlso MyDimension.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                        If MyDimension.Nodes.Count > 0 Then
                            For Each MyLevel As TreeNode In MyDimension.Nodes
                                If MyLevel.Checked AndAlso Not MyLevel.Tag Is Nothing Then
                                    ' Tags of any other type are skipped, so only member nodes
                                    ' contribute names.
                                    Select Case True
                                        Case MyLevel.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                                            MyRowStrings.Add(CType(MyLevel.Tag, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).UniqueName)
                                        Case MyLevel.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                                            MyRowStrings.Add(CType(MyLevel.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName)
                                    End Select
                                End If
                            Next
                        End If
                    End If

                    If MyRowStrings.Count > 0 Then
                        MyRows.Add(MyRowStrings)
                    End If
                Next
            End If
            Dim MyKeyValuesColumns As String = ""
            MyKeyValues = ""
            ' Dimension properties come from axis object 0 for columns and from axis object 1 for
            ' rows. A missing axis object leaves its string empty, and then no DIMENSION
            ' PROPERTIES clause is written for that axis.
            If mvarQueryTableResult.QueryAxisObjects.Count > 0 Then MyKeyValuesColumns = CType(Me.QueryTableResult.QueryAxisObjects.Item(0), Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAxisObject).DimensionPropertiesString(True)
            If mvarQueryTableResult.QueryAxisObjects.Count > 1 Then MyKeyValues = CType(Me.QueryTableResult.QueryAxisObjects.Item(1), Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAxisObject).DimensionPropertiesString(True)

            If tvColumnMembers.GetNodeCount(False) > 0 Then
                MyRoot = tvColumnMembers.Nodes.Item(0)
                For Each MyDimension As TreeNode In MyRoot.Nodes
                    MyColStrings = New GarroTix.Strings.CPStrings
                    If Not MyDimension.Tag Is Nothing AndAlso MyDimension.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                        If MyDimension.Nodes.Count > 0 Then
                            For Each MyLevel As TreeNode In MyDimension.Nodes
                                If MyLevel.Checked AndAlso Not MyLevel.Tag Is Nothing Then
                                    Select Case True
                                        Case MyLevel.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                                            MyColStrings.Add(CType(MyLevel.Tag, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).UniqueName)
                                        Case MyLevel.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                                            MyColStrings.Add(CType(MyLevel.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName)
                                    End Select
                                End If
                            Next
                        End If
                    End If

                    If MyColStrings.Count > 0 Then
                        MyColumns.Add(MyColStrings)
                    End If
                Next
            End If

            ' One hierarchy gives '{members}', and two give 'CrossJoin({a},{b})'.
            If MyColumns.Count > 0 Then
                MyCount = MyColumns.Count
                Select Case MyCount
                    Case 1
                        MyColumnCommand &= "{|"
                        MyColumnCommand &= Me.GetHeirarchyCommand(CType(MyColumns(0), GarroTix.Strings.CPStrings))
                        MyColumnCommand &= "}|"

                    Case 2
                        MyColumnCommand &= "CrossJoin|"
                        MyColumnCommand &= "(|"

                        MyColumnCommand &= "{|"
                        MyColumnCommand &= Me.GetHeirarchyCommand(CType(MyColumns(0), GarroTix.Strings.CPStrings))
                        MyColumnCommand &= "}|"

                        MyColumnCommand &= ",|"
                        MyColumnCommand &= "{|"
                        MyColumnCommand &= Me.GetHeirarchyCommand(CType(MyColumns(1), GarroTix.Strings.CPStrings))
                        MyColumnCommand &= "}|"

                        MyColumnCommand &= ")|"
                    ' More than two hierarchies nest to the left. The loop first opens one
                    ' 'CrossJoin(' per extra hierarchy, then the pair of the first two follows,
                    ' and each extra set closes one level. For three hierarchies a, b, c the
                    ' result is CrossJoin(CrossJoin({a},{b}),{c}); for four it is
                    ' CrossJoin(CrossJoin(CrossJoin({a},{b}),{c}),{d}).
                    Case Is > 2
                        MyColumnCommandHeirarchy = ""
                        MyColumnCommandHeirarchy &= "CrossJoin|"
                        MyColumnCommandHeirarchy &= "(|"
                        MyColumnCommandHeirarchy &= "{|"
                        MyColumnCommandHeirarchy &= Me.GetHeirarchyCommand(CType(MyColumns(0), GarroTix.Strings.CPStrings))
                        MyColumnCommandHeirarchy &= "}|"

                        MyColumnCommandHeirarchy &= ",|"
                        MyColumnCommandHeirarchy &= "{|"
                        MyColumnCommandHeirarchy &= Me.GetHeirarchyCommand(CType(MyColumns(1), GarroTix.Strings.CPStrings))
                        MyColumnCommandHeirarchy &= "}|"

                        MyColumnCommandHeirarchy &= ")|"

                        Dim MyForCounter As Integer = MyColumns.Count - 3
                        If MyForCounter >= 0 Then
                            For l As Integer = 2 To MyColumns.Count - 1
                                MyColumnCommand &= "CrossJoin|"
                                MyColumnCommand &= "(|"

                            Next
                            MyColumnCommand &= MyColumnCommandHeirarchy
                            For l As Integer = 2 To MyColumns.Count - 1
                                MyColumnCommand &= ",|"
                                MyColumnCommand &= "{|"
                                MyColumnCommand &= Me.GetHeirarchyCommand(CType(MyColumns(l), GarroTix.Strings.CPStrings))
                                MyColumnCommand &= "}|"

                                MyColumnCommand &= ")|"
                            Next
                        End If
                End Select

                ' NON EMPTY is prefixed only when the original query had it on the column axis,
                ' and DIMENSION PROPERTIES follows the set.
                If MyColumnCommand <> "" Then
                    If Me.QueryTableResult.IsNonEmptyDefinedOnColumn Then MyColumnCommand = "NON EMPTY|" & MyColumnCommand
                    If MyKeyValuesColumns <> "" Then
                        MyColumnCommand &= "|DIMENSION PROPERTIES|"
                        MyColumnCommand &= MyKeyValuesColumns & "|"
                    End If
                End If
            End If

            ' Rows are assembled the same way as columns, with their own NON EMPTY flag and the
            ' dimension properties of axis object 1.
            If MyRows.Count > 0 Then
                MyCount = MyRows.Count
                Select Case MyCount
                    Case 1
                        MyRowCommand &= "{|"
                        MyRowCommand &= Me.GetHeirarchyCommand(CType(MyRows(0), GarroTix.Strings.CPStrings))
                        MyRowCommand &= "}|"

                    Case 2
                        MyRowCommand &= "CrossJoin|"
                        MyRowCommand &= "(|"

                        MyRowCommand &= "{|"
                        MyRowCommand &= Me.GetHeirarchyCommand(CType(MyRows(0), GarroTix.Strings.CPStrings))
                        MyRowCommand &= "}|"

                        MyRowCommand &= ",|"
                        MyRowCommand &= "{|"
                        MyRowCommand &= Me.GetHeirarchyCommand(CType(MyRows(1), GarroTix.Strings.CPStrings))
                        MyRowCommand &= "}|"

                        MyRowCommand &= ")|"
                    Case Is > 2
                        Dim MyRowCrossJoinCommand As String = ""
                        MyRowCrossJoinCommand &= "CrossJoin|"
                        MyRowCrossJoinCommand &= "(|"

                        MyRowCrossJoinCommand &= "{|"
                        MyRowCrossJoinCommand &= Me.GetHeirarchyCommand(CType(MyRows(0), GarroTix.Strings.CPStrings))
                        MyRowCrossJoinCommand &= "}|"
                        MyRowCrossJoinCommand &= ",|"

                        MyRowCrossJoinCommand &= "{|"
                        MyRowCrossJoinCommand &= Me.GetHeirarchyCommand(CType(MyRows(1), GarroTix.Strings.CPStrings))
                        MyRowCrossJoinCommand &= "}|"

                        MyRowCrossJoinCommand &= ")|"

                        Dim MyForCounter As Integer = MyRows.Count - 3
                        If MyForCounter >= 0 Then
                            For l As Integer = 2 To MyRows.Count - 1
                                MyRowCommand &= "CrossJoin|"
                                MyRowCommand &= "(|"
                            Next
                            MyRowCommand &= MyRowCrossJoinCommand

                            For l As Integer = 2 To MyRows.Count - 1
                                MyRowCommand &= ",|"
                                MyRowCommand &= "{|"
                                MyRowCommand &= Me.GetHeirarchyCommand(CType(MyRows(l), GarroTix.Strings.CPStrings))
                                MyRowCommand &= "}|"

                                MyRowCommand &= ")|"
                            Next
                        End If
                End Select

                If MyRowCommand <> "" Then
                    If Me.QueryTableResult.IsNonEmptyDefinedOnRow Then MyRowCommand = "NON EMPTY|" & MyRowCommand
                    If MyKeyValues <> "" Then
                        MyRowCommand &= "|DIMENSION PROPERTIES|"
                        MyRowCommand &= MyKeyValues & "|"
                    End If
                End If
            End If

            ' Cleared before assembly so that an empty column set leaves no earlier text; the Exit
            ' Try then jumps to the empty check after the Try, which keeps the dialog open.
            mvarMdxCommand = ""
            If MyColumnCommand = "" Then Exit Try
            ' WITH and WHERE text from the original query is reused unchanged, so any members or
            ' sets defined there, and the slicer, still apply.
            If Me.QueryTableResult.WithClause <> "" Then mvarMdxCommand &= "WITH|" & Me.QueryTableResult.WithClause & "|"

            ' Pieces are '|' separated; with one column set and one row set the raw text reads
            ' SELECT|…|ON AXIS(0)|,|…|ON AXIS(1)|FROM|cube|, which is then passed through
            ' OptimizeMdxCommand.
            mvarMdxCommand &= "SELECT|"
            mvarMdxCommand &= MyColumnCommand & "|"
            mvarMdxCommand &= "ON AXIS(0)|"
            If MyRowCommand <> "" Then
                mvarMdxCommand &= ",|"
                mvarMdxCommand &= MyRowCommand & "|"
                mvarMdxCommand &= "ON AXIS(1)|"
            End If
            mvarMdxCommand &= "FROM|"
            mvarMdxCommand &= Me.QueryTableResult.CubeName & "|"
            If Me.QueryTableResult.WhereClause <> "" Then mvarMdxCommand &= "WHERE|" & Me.QueryTableResult.WhereClause

            mvarMdxCommand = Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(mvarMdxCommand)
        Catch ex As Exception

        End Try

        ' An empty command, whether from having no columns or from an exception after it was
        ' cleared, keeps the dialog open with DialogOk unchanged. The CELL PROPERTIES clause is
        ' appended after OptimizeMdxCommand, using CR LF breaks instead of the '|' separator.
        If mvarMdxCommand = "" Then Exit Sub
        If Me.QueryTableResult.CellPropertiesClause <> "" Then mvarMdxCommand &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryTableResult.CellPropertiesClause

        mvarDialogOk = True
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Joins member unique names with ',|' and ends the result with '|'. For example, two names x
    ''' and y give 'x,|y|', and an empty list gives an empty string, so the caller writes '{|}|'.
    ''' </summary>
    Private Function GetHeirarchyCommand(ByRef MyStrings As GarroTix.Strings.CPStrings) As String
        Dim MyCounter As Integer = 0
        Dim MyCommand As String = ""

        For MyCounter = 0 To MyStrings.Count - 1
            If MyCommand <> "" Then MyCommand &= ",|"
            MyCommand &= MyStrings.Item(MyCounter)
        Next

        If MyCommand <> "" Then MyCommand &= "|"
        Return MyCommand
    End Function

    Private Sub OnTSMoveDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSMoveDown.Click
        Me.MoveUpDown(False)
    End Sub
    Private Sub OnTSMoveUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSMoveUp.Click
        Me.MoveUpDown(True)
    End Sub

    ''' <summary>
    ''' Moves the selected node one place among its siblings by cloning it, removing the original
    ''' and inserting the clone. Clone copies the node's subtree too, so a moved hierarchy keeps its
    ''' members. For example, siblings A,B,C with A at index 0 moving down become B,C after Remove,
    ''' and inserting at 1 gives B,A,C.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Parent Is Nothing Then Exit Sub

        Dim MyParent As TreeNode
        MyParent = mvarSelectedNode.Parent

        ' A node with no siblings stays in place, but the buttons are still refreshed.
        If MyParent.Nodes.Count > 1 Then
            Dim MyClone As Object = mvarSelectedNode.Clone
            Dim MyIndex As Integer = mvarSelectedNode.Index

            mvarSelectedNode.Remove()

            If MoveUp Then
                MyParent.Nodes.Insert(MyIndex - 1, CType(MyClone, TreeNode))
            Else
                MyParent.Nodes.Insert(MyIndex + 1, CType(MyClone, TreeNode))
            End If
            ' Making the clone the selection lets repeated clicks keep moving the same node, and
            ' it keeps the button state tied to the node now in the tree.
            mvarSelectedNode = CType(MyClone, TreeNode)
            mvarSelectedNode.TreeView.SelectedNode = mvarSelectedNode
        End If
        Me.UpdateButtonStatus()
    End Sub
#End Region

End Class

End Namespace
