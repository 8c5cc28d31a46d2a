' Builds a modal picker that lets the user tick measures of a cube in a checkbox tree and returns
' the ticked ones. The tree is filled on demand by InitialiseControlState: it takes the first
' measure dimension, adds its measure groups from the first hierarchy's levels, and under each
' group adds display-folder nodes and measure nodes, each tagged with its model object. Ticking a
' measure by mouse or keyboard mirrors the new state onto every other node tagged with a measure
' of the same UniqueName; the shared mvarUniqueName and mvarFirstPass fields carry that state
' through the recursion. OK walks the whole tree into the Measures collection and hides the form,
' so the caller can read Measures afterwards.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80
Imports System.Windows.Forms
Imports System.ComponentModel
Namespace Dialogs.MSOlap80.InteropAdomd

Public Class DialogPopupAddMeasures : Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Measure list kept unique by UniqueName: Add inserts only when no stored measure has the same
    ''' UniqueName, comparing case-sensitively with String.Equals.
    ''' </summary>
    Private Class InternalMeasures
        Inherits CollectionBase

        Public Function Add(ByVal MyCategory As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Integer
            ' When the name is new, the measure is appended at the end and its new index, Count -
            ' 1, is returned. Otherwise nothing is inserted and the result is IndexOf for the
            ' passed object, not a search by name.
            If CheckingExistingItem(MyCategory.UniqueName) = False Then
                Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                Return IndexOf(MyCategory)
            End If
        End Function

        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
            List.Insert(MyIndex, MyCategory)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
            Get
                Return CType(List(Index), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
            End Get
        End Property

        ''' <summary>
        ''' Linear search by UniqueName that returns the first match, or Nothing when the list is
        ''' empty or no name matches exactly.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Mykey As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
            Get
                Dim MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

                If Count <= 0 Then
                    Return Nothing
                End If
                For I As Integer = 0 To Count - 1
                    MyMeasure = Item(I)
                    If MyMeasure.UniqueName.Equals(Mykey) Then
                        Return MyMeasure
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public Sub Remove(ByVal Category As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
            List.Remove(Category)
        End Sub

        Public Function Contains(ByVal Category As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Boolean
            Return List.Contains(Category)
        End Function

        Public Function IndexOf(ByVal Category As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Integer
            Return List.IndexOf(Category)
        End Function

        ''' <summary>
        ''' Returns True as soon as any stored measure has exactly this UniqueName. An empty list
        ''' gives False.
        ''' </summary>
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean
            Dim MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

            If Count <= 0 Then
                Return False
            End If
            For I As Integer = 0 To Count - 1
                MyMeasure = Item(I)
                If MyMeasure.UniqueName.Equals(Key) Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    Private mvarCube As Cube
    Private mvarMembersTooltip As Common.Tooltips
    ''' <summary>
    ''' Re-entrancy guard: it is True only while the check handlers set Checked in code, so the
    ''' AfterCheck events those assignments raise are ignored.
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' UniqueName of the measure whose tick is being mirrored. OnTreeviewAfterCheck sets it before
    ''' CheckAllMeasureNodes reads it during the recursion.
    ''' </summary>
    Private mvarUniqueName As String = ""
    ''' <summary>
    ''' Overwritten by each level that AddMeasureGroups visits, so after filling it holds the last
    ''' level of the first hierarchy.
    ''' </summary>
    Private mvarLevel As Level
    ''' <summary>
    ''' Result collection, created lazily by the Measures property and refilled by each OK click.
    ''' </summary>
    Private mvarMeasures As CPMeasures
    Private mvarInternalMeasures As InternalMeasures

    Public Sub New(ByRef MyCube As Cube)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mvarCube = MyCube
        ' The tooltip helper is bound to the tree's window handle, so the tree handle is created
        ' here, before the tree is filled.
        mvarMembersTooltip = New Common.Tooltips(TreeViewControl.Handle.ToInt32, "", False)
        ' KeyPreview lets the form's KeyDown handler see Enter, Escape and F1 before the focused
        ' child control does.
        KeyPreview = True
        mvarLevel = Nothing
        ' Any exception while applying the localized captions is swallowed, so the form keeps its
        ' designer texts and construction continues.
        Try
            Me.Text = "Select..."
            PanelTop.PanelText = "Measures"
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception
        End Try

        InitColors()
    End Sub

    ''' <summary>
    ''' Matches the current tool strip renderer type to a visual style. Select Case True takes the
    ''' first Case whose type test is True. An unknown renderer falls back to Office2010Blue.
    ''' </summary>
    Public Sub InitColors()

        Try
            Select Case True
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    BackColor = Color.White
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select

            ' The background ends up white in every branch, including when the type checks throw.
            BackColor = Color.White
        Catch ex As Exception
            BackColor = Color.White
        End Try

    End Sub

    ''' <summary>
    ''' Not called by the constructor, so the owner must call it before showing the dialog, or the
    ''' tree stays empty. It returns early when there is no cube or the cube has no dimensions.
    ''' </summary>
    Public Sub InitialiseControlState()
        Dim MyDimension As Dimension
        Dim MyNewNode As TreeNode

        If mvarCube Is Nothing Then
            Exit Sub
        End If
        If mvarCube.Dimensions Is Nothing Then
            Exit Sub
        End If
        If mvarCube.Dimensions.Count <= 0 Then
            Exit Sub
        End If

        ' Checkboxes must be on before nodes are added, because the AfterCheck and OK logic both
        ' rely on node Checked states.
        TreeViewControl.CheckBoxes = True
        TreeViewControl.ImageList = ImageList16Olap
        TreeViewControl.BeginUpdate()
        For Each MyDimension In mvarCube.Dimensions
            ' Only the first measure dimension found is shown. Exit For stops the scan, and the
            ' root is expanded only when it got at least one group node.
            If MyDimension.IsMeasureDimension = True Then
                MyNewNode = New TreeNode(MyDimension.Name, 10, 10)
                MyNewNode.Tag = MyDimension
                Call AddMeasureGroups(MyNewNode)
                TreeViewControl.Nodes.Add(MyNewNode)
                If MyNewNode.Nodes.Count > 0 Then
                    MyNewNode.Expand()
                End If
                Exit For
            End If
        Next
        TreeViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Adds one node per measure group under the dimension node. For each level, default groups
    ''' come first and user groups follow. Levels come from the first hierarchy only, and a missing
    ''' or empty level list adds nothing.
    ''' </summary>
    Private Sub AddMeasureGroups(ByVal ParentNode As TreeNode)
        Dim CurrentDimension As Dimension
        Dim MyNodeMeasureGroup As TreeNode
        Dim MyGroup As CPMeasureGroups
        Dim MyMeasureGroup As CPMeasureGroup
        Dim MyLevel As Level
        Dim MyLevels As Levels

        CurrentDimension = ParentNode.Tag
        If Not CurrentDimension.IsMeasureDimension Then
            Exit Sub
        End If
        MyLevels = CurrentDimension.Heirarchies.Item(0).Levels
        If MyLevels Is Nothing OrElse MyLevels.Count <= 0 Then
            Exit Sub
        End If
        For Each MyLevel In MyLevels
            mvarLevel = MyLevel
            MyGroup = MyLevel.DefaultMeasureGroups
            ' The empty Then branch means a missing or empty group list is simply skipped.
            If MyGroup Is Nothing OrElse MyGroup.Count <= 0 Then
            Else
                For Each MyMeasureGroup In MyGroup
                    MyNodeMeasureGroup = New TreeNode(MyMeasureGroup.Name, 29, 29)
                    MyNodeMeasureGroup.Tag = MyMeasureGroup
                    ParentNode.Nodes.Add(MyNodeMeasureGroup)
                    ' For the MSAS server type, a group that has display folders gets its folder
                    ' nodes first. AddMeasures then adds only the measures outside any folder, so
                    ' no measure is listed twice within that group.
                    If mvarCube.ServerType = OlapServerType.MSAS Then
                        If Not MyMeasureGroup.MeasureDisplayFolders Is Nothing AndAlso MyMeasureGroup.MeasureDisplayFolders.Count > 0 Then
                            Call AddMeasureDisplayFolders(MyNodeMeasureGroup)
                        End If
                        Call AddMeasures(MyNodeMeasureGroup)
                    Else
                        Call AddMeasures(MyNodeMeasureGroup)
                    End If
                Next
            End If
            ' User measure groups are never given display folders here. Their measures all go
            ' directly under the group node.
            MyGroup = MyLevel.UserMeasureGroups
            If MyGroup Is Nothing OrElse MyGroup.Count <= 0 Then
            Else
                For Each MyMeasureGroup In MyGroup
                    MyNodeMeasureGroup = New TreeNode(MyMeasureGroup.Name, 29, 29)
                    MyNodeMeasureGroup.Tag = MyMeasureGroup
                    ParentNode.Nodes.Add(MyNodeMeasureGroup)
                    Call AddMeasures(MyNodeMeasureGroup)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds one node per display folder of the group, each holding the group's measures whose
    ''' DisplayFolder equals the folder name exactly. For example, a measure with DisplayFolder
    ''' "Sales" lands only under the folder named "Sales". A folder with no matching measure still
    ''' gets an empty node.
    ''' </summary>
    Private Sub AddMeasureDisplayFolders(ByVal ParentNode As TreeNode)
        Dim MySelectedMeasure As Measure
        Dim MyNodeMeasure As TreeNode
        Dim MyFolder As MeasureDisplayFolder
        Dim MyMeasureGroup As CPMeasureGroup
        Dim MyNodeDisplayFolder As TreeNode
        Dim MyFolderMeasures As Measures
        Dim MyUniqueName As String = String.Empty

        If ParentNode.Tag Is Nothing Then
            Exit Sub
        End If
        ' The exact type test rejects a Nothing tag or any other tag type, so only measure-group
        ' nodes are expanded.
        If Not ParentNode.Tag.GetType Is GetType(CPMeasureGroup) Then
            Exit Sub
        End If
        MyMeasureGroup = ParentNode.Tag
        If MyMeasureGroup.MeasureDisplayFolders Is Nothing Then
            Exit Sub
        End If
        If MyMeasureGroup.MeasureDisplayFolders.Count <= 0 Then
            Exit Sub
        End If
        ' The default measure's UniqueName is read once. If it stays empty, no measure gets the
        ' default suffix.
        If Not MyMeasureGroup.Cube Is Nothing Then
            If Not MyMeasureGroup.Cube.DefaultMeasure Is Nothing Then
                MyUniqueName = MyMeasureGroup.Cube.DefaultMeasure.UniqueName
            End If
        End If
        For Each MyFolder In MyMeasureGroup.MeasureDisplayFolders
            MyNodeDisplayFolder = New TreeNode(MyFolder.Name, 0, 0)
            If Not MyMeasureGroup.Measures Is Nothing Then
                If MyMeasureGroup.Measures.Count > 0 Then
                    MyFolderMeasures = MyMeasureGroup.Measures
                    ' Every folder rescans the group's full measure list. A measure whose
                    ' DisplayFolder is Nothing is skipped here and belongs to the group-level list
                    ' instead.
                    For Each MySelectedMeasure In MyFolderMeasures
                        If Not MySelectedMeasure.DisplayFolder Is Nothing Then
                            If MySelectedMeasure.DisplayFolder.Equals(MyFolder.Name) Then
                                ' Measures with an empty MemberExpression get a different image
                                ' from those with one.
                                If MySelectedMeasure.MemberExpression = "" Then
                                    MyNodeMeasure = New TreeNode(MySelectedMeasure.MemberCaption, 30, 30)
                                Else
                                    MyNodeMeasure = New TreeNode(MySelectedMeasure.MemberCaption, 31, 31)
                                End If
                                If MyUniqueName <> String.Empty Then
                                    If MySelectedMeasure.UniqueName.Equals(MyUniqueName) Then
                                        ' The suffix changes only the visible text. The tag still
                                        ' points at the Measure, which the check and OK logic use.
                                        MyNodeMeasure.Text = MyNodeMeasure.Text & " ( Default )"
                                    End If
                                End If
                                MyNodeMeasure.Tag = MySelectedMeasure
                                MyNodeDisplayFolder.Nodes.Add(MyNodeMeasure)
                            End If
                        End If
                    Next
                End If
            End If
            ' The folder node is tagged with its MeasureDisplayFolder, so the Measure-only type
            ' checks elsewhere pass over folder nodes.
            MyNodeDisplayFolder.Tag = MyFolder
            ParentNode.Nodes.Add(MyNodeDisplayFolder)
        Next
    End Sub

    ''' <summary>
    ''' Adds the group's measures directly under its node, marking the cube default measure with a
    ''' suffix in the same way as the folder variant.
    ''' </summary>
    Private Sub AddMeasures(ByVal ParentNode As TreeNode)
        Dim MySelectedMeasure As Measure
        Dim MyNodeMeasure As TreeNode
        Dim MyMeasureGroup As CPMeasureGroup
        Dim MyMeasures As Measures
        Dim MyUniqueName As String = String.Empty

        If ParentNode.Tag Is Nothing Then
            Exit Sub
        End If
        If Not ParentNode.Tag.GetType Is GetType(CPMeasureGroup) Then
            Exit Sub
        End If
        MyMeasureGroup = ParentNode.Tag
        If Not MyMeasureGroup.Cube Is Nothing Then
            If Not MyMeasureGroup.Cube.DefaultMeasure Is Nothing Then
                MyUniqueName = MyMeasureGroup.Cube.DefaultMeasure.UniqueName
            End If
        End If
        If Not MyMeasureGroup.Measures Is Nothing Then
            If MyMeasureGroup.Measures.Count > 0 Then
                ' The measure list is chosen by case. For MSAS with at least one display folder,
                ' it is MeasuresNoDisplayFolder, because those folders were already filled. In
                ' every other case, including non-MSAS servers or no folders, it is the full
                ' Measures list.
                If mvarCube.ServerType = OlapServerType.MSAS Then
                    If Not MyMeasureGroup.MeasureDisplayFolders Is Nothing Then
                        If MyMeasureGroup.MeasureDisplayFolders.Count > 0 Then
                            MyMeasures = MyMeasureGroup.MeasuresNoDisplayFolder
                        Else
                            MyMeasures = MyMeasureGroup.Measures
                        End If
                    Else
                        MyMeasures = MyMeasureGroup.Measures
                    End If
                Else
                    MyMeasures = MyMeasureGroup.Measures
                End If
                For Each MySelectedMeasure In MyMeasures
                    If MySelectedMeasure.MemberExpression = "" Then
                        MyNodeMeasure = New TreeNode(MySelectedMeasure.MemberCaption, 30, 30)
                    Else
                        MyNodeMeasure = New TreeNode(MySelectedMeasure.MemberCaption, 31, 31)
                    End If
                    If MyUniqueName <> String.Empty Then
                        If MySelectedMeasure.UniqueName.Equals(MyUniqueName) Then
                            MyNodeMeasure.Text = MyNodeMeasure.Text & " ( Default )"
                        End If
                    End If
                    MyNodeMeasure.Tag = MySelectedMeasure
                    ParentNode.Nodes.Add(MyNodeMeasure)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Never returns Nothing: the first read creates an empty collection. It holds the result of
    ''' the last successful OK.
    ''' </summary>
    Public ReadOnly Property Measures() As CPMeasures
        Get
            If mvarMeasures Is Nothing Then
                mvarMeasures = New CPMeasures
            End If
            Measures = mvarMeasures
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Cube = mvarCube
        End Get
    End Property

    ''' <summary>
    ''' GetNodeAt matches anywhere on a node's row, so the extra Bounds test limits hits to the
    ''' node's label. Outside it, the function returns its default, Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode
        Dim MySelectedNode As TreeNode
        Dim MyPoint As Drawing.Point
        Dim MyRectangleAngle As Drawing.Rectangle

        MySelectedNode = TreeViewControl.GetNodeAt(x, y)
        If Not MySelectedNode Is Nothing Then
            MyPoint = New Drawing.Point
            MyPoint.X = x
            MyPoint.Y = y
            MyRectangleAngle = MySelectedNode.Bounds
            If MyRectangleAngle.Contains(MyPoint) Then
                NodeHitTest = MySelectedNode
            End If
        End If
    End Function

    Private Sub TreeViewControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove
        Dim MyMeasure As Measure
        Dim MySelectedNode As TreeNode
        Dim MyTooltip As String = ""
        
        ' Empty row space or a node without a tag clears the tooltip.
        MySelectedNode = NodeHitTest(e.X, e.Y)
        If MySelectedNode Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
        Else
            If MySelectedNode.Tag Is Nothing Then
                mvarMembersTooltip.ToolTipText = String.Empty
            Else
                Try
                    ' Only measure nodes give tooltip text. Group and folder nodes fall to the
                    ' empty Case Else and leave MyTooltip empty, which clears the tooltip.
                    Select Case True
                        Case MySelectedNode.Tag.GetType Is GetType(Measure)
                            MyMeasure = MySelectedNode.Tag
                            MyTooltip = MyMeasure.ShortTooltip
                        Case Else
                    End Select
                Catch ex As Exception
                    MyTooltip = String.Empty
                End Try
                ' The tooltip is assigned only when its text changes, so moving within one node
                ' does not reassign it on every mouse move.
                If Not MyTooltip = mvarMembersTooltip.ToolTipText Then
                    mvarMembersTooltip.ToolTipText = MyTooltip
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A measure can appear in more than one node, so a mouse or key check sets every node with the same
    ''' UniqueName to the clicked state.
    ''' </summary>
    Private Sub OnTreeviewAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterCheck
        Dim MyNode As TreeNode

        ' Ignores the AfterCheck events raised by the Checked assignments below, which would
        ' otherwise restart the mirroring for each copy.
        If mvarFirstPass = True Then
            Exit Sub
        End If
        mvarUniqueName = ""
        ' Only mouse and keyboard toggles are mirrored; checks set in code change just that node.
        If e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard Then
            If e.Node Is Nothing Then
                Exit Sub
            End If
            If e.Node.Tag Is Nothing Then
                Exit Sub
            End If
            If Not e.Node.Tag.GetType Is GetType(Measure) Then
                Exit Sub
            End If
            mvarUniqueName = CType(e.Node.Tag, Measure).UniqueName
            If mvarUniqueName = "" Then
                Exit Sub
            End If
            ' Each root node is tested against the name and then searched recursively through
            ' CheckAllMeasureNodes, so copies at any depth are reached. The clicked node itself is
            ' matched too and simply given the state it already has.
            If Not TreeViewControl.GetNodeCount(False) <= 0 Then
                For Each MyNode In TreeViewControl.Nodes
                    If Not MyNode.Tag Is Nothing AndAlso MyNode.Tag.GetType Is GetType(Measure) Then
                        If CType(MyNode.Tag, Measure).UniqueName.Equals(mvarUniqueName) Then
                            mvarFirstPass = True
                            MyNode.Checked = e.Node.Checked
                            mvarFirstPass = False
                        End If
                    End If
                    If MyNode.Nodes.Count > 0 Then
                        CheckAllMeasureNodes(MyNode, e.Node.Checked)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Depth-first walk that applies nodeChecked to every measure node whose UniqueName equals
    ''' mvarUniqueName, setting the guard around each assignment. It needs mvarUniqueName to be set
    ''' first.
    ''' </summary>
    Private Sub CheckAllMeasureNodes(ByVal MyTreeNode As TreeNode, ByVal nodeChecked As Boolean)
        Dim MyNode As TreeNode

        For Each MyNode In MyTreeNode.Nodes
            If Not MyNode.Tag Is Nothing AndAlso MyNode.Tag.GetType Is GetType(Measure) Then
                If CType(MyNode.Tag, Measure).UniqueName.Equals(mvarUniqueName) Then
                    mvarFirstPass = True
                    MyNode.Checked = nodeChecked
                    mvarFirstPass = False
                End If
            End If
            If MyNode.Nodes.Count > 0 Then
                CheckAllMeasureNodes(MyNode, nodeChecked)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hide rather than Close keeps the form object alive, so the owner can still read the dialog
    ''' result flag and the properties.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            ' The "hr-HR" culture opens Croatian help. An empty name, meaning the invariant
            ' culture, any other culture or no culture at all opens the English help for the same
            ' topic. Any failure is swallowed silently.
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                    Case "hr-HR"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_ADDSELECT, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.CROATIAN)
                    Case ""
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_ADDSELECT, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.ENGLISH)
                    Case Else
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_ADDSELECT, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.ENGLISH)
                End Select
            Else
                GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_ADDSELECT, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.ENGLISH)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Dim MyNode As TreeNode

        Try
            ' The result is rebuilt from scratch on each click, so unticked measures from an
            ' earlier OK do not remain.
            Measures.Clear()
            If Not TreeViewControl.GetNodeCount(False) <= 0 Then
                For Each MyNode In TreeViewControl.Nodes
                    ' Only ticked nodes tagged with a Measure are collected. Ticked group or
                    ' folder nodes add nothing themselves, but their children are still searched.
                    If Not MyNode.Tag Is Nothing AndAlso MyNode.Checked AndAlso MyNode.Tag.GetType Is GetType(Measure) Then
                        Measures.Add(CType(MyNode.Tag, Measure), True)
                    End If
                    If Not MyNode.GetNodeCount(False) <= 0 Then
                        Call CheckMeasureNodeSelected(MyNode.Nodes)
                    End If
                Next
            End If
            ' With nothing collected, the message is shown and the dialog stays open with the
            ' result flag unchanged. Exceptions are swallowed in the same way, without hiding the
            ' form.
            If Measures.Count = 0 Then
                MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                mvarDialogOk = True
                Hide()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Recursive helper of OK that adds every ticked measure node found at any depth below the
    ''' given collection.
    ''' </summary>
    Private Sub CheckMeasureNodeSelected(ByVal MyNodes As TreeNodeCollection)
        Dim MyNode As TreeNode

        For Each MyNode In MyNodes
            If Not MyNode.Tag Is Nothing AndAlso MyNode.Checked AndAlso MyNode.Tag.GetType Is GetType(Measure) Then
                Measures.Add(CType(MyNode.Tag, Measure), True)
            End If
            If Not MyNode.GetNodeCount(False) <= 0 Then
                Call CheckMeasureNodeSelected(MyNode.Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Routed here through KeyPreview, so Enter, Escape and F1 act like the OK, Cancel and Help
    ''' buttons from any focused control. The handlers do not use the Nothing sender.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Return Then
            OnButtonOkClick(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            OnButtonCancelClick(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F1 Then
            OnButtonHelpClick(Nothing, EventArgs.Empty)
        Else
        End If
    End Sub

    ''' <summary>
    ''' Not called by the constructor, so the owner must call it. If an image index or the icon load
    ''' fails, the rest is skipped and the buttons keep their current images.
    ''' </summary>
    Public Sub SetButtonIcons()

        Try
            ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
            ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
            ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)

            Icon = Global.GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
