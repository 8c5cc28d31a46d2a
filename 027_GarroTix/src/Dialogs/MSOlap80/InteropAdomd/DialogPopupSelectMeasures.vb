' Lets the user tick measures from a cube's measure dimension in a checkbox tree, then turns the
' ticked measures into a pipe-delimited MDX measure list plus the WITH MEMBER expressions they
' depend on. InitialiseControlState builds the tree through AddMeasureGroups,
' AddMeasureDisplayFolders and AddMeasures, and every node carries its cube object in Tag.
' AddMeasureGroups also records the level that ExtractWithMeasures reads later. Ticking one
' measure node mirrors the new state to every node with the same unique name, with mvarFirstPass
' guarding against re-entry. The OK handler collects the ticked measures, builds MdxCommand and
' WithMemberExpression, and hides the form so the caller can read those properties.
Imports System.ComponentModel
Imports System.Windows.Forms

Imports C1.Win.C1Ribbon

Imports GarroTix.Forms.FormBase
Imports GarroTix.Dialogs.DialogDimensions

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogPopupSelectMeasures

#Region "Members"

    ''' <summary>
    ''' Cube whose dimensions populate the tree; it is also exposed unchanged through the Cube
    ''' property.
    ''' </summary>
    Private mvarCube As Cube
    ''' <summary>
    ''' Tooltip bound to the tree's window handle; MouseMove sets its text to the short tooltip of
    ''' the measure under the pointer.
    ''' </summary>
    Private mvarMembersTooltip As Common.Tooltips
    ''' <summary>
    ''' Re-entry guard: it is True only while the code itself sets a node's Checked state, so the
    ''' AfterCheck events raised by those assignments are ignored.
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' Unique name of the measure whose check state is being mirrored; CheckAllMeasureNodes
    ''' compares against it while it recurses.
    ''' </summary>
    Private mvarUniqueName As String = ""
    ''' <summary>
    ''' Result read by the caller: unique names, each followed by "|", joined by ",|", then passed
    ''' through OptimizeMdxCommand.
    ''' </summary>
    Private mvarMdxCommand As String = ""
    ''' <summary>
    ''' Result read by the caller: the non-empty WithMemberExpression of each measure kept after the
    ''' dependency pass, each followed by "|".
    ''' </summary>
    Private mvarWithMemberExpression As String = ""
    ''' <summary>
    ''' Holds the last level visited by AddMeasureGroups, so after the tree is built it is the final
    ''' level of the first hierarchy; ExtractWithMeasures searches its user measure groups.
    ''' </summary>
    Private mvarLevel As Level

    ''' <summary>
    ''' Created lazily on the first ticked measure; it drops entries whose UniqueName is already
    ''' present.
    ''' </summary>
    Private mvarInternalMeasures As InternalMeasures

#End Region 'Members

#Region "Constructor"
    ''' <summary>
    ''' Applies localized captions and colors only; the tree stays empty until
    ''' InitialiseControlState is called.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        Me.mvarCube = MyCube
        ' The tooltip needs the tree's handle, and reading Handle creates the control's window if
        ' it does not exist yet.
        Me.mvarMembersTooltip = New Common.Tooltips(Me.TreeViewControl.Handle.ToInt32, "", False)

        ' Lets the form see Escape, Enter and F1 before the focused control does, which
        ' OnMeKeyDown relies on.
        Me.KeyPreview = True

        Me.mvarLevel = Nothing

        ' If a resource lookup throws, the remaining captions keep their designer text, because
        ' the empty catch skips the rest of the block.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_DEFINE_DIM_MEMBERS_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_DEFINE_DIM_MEMBERS_TITLE
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception
        End Try

        Me.InitColors()

    End Sub

#End Region 'Constructor

#Region "Public Methods"

    ''' <summary>
    ''' Matches the form's style to the exact type of the current ToolStrip renderer; a subclass of
    ''' a listed renderer falls to Case Else, because the test compares types with Is.
    ''' </summary>
    Public Sub InitColors()

        Try
            Const REGISTRY_RENDERER_BLACK As Boolean = True
            Const REGISTRY_RENDERER_DARK As Boolean = True
            Const REGISTRY_RENDERER_LIGHT As Boolean = True
            Const REGISTRY_RENDERER_2007 As Boolean = True
            Const REGISTRY_RENDERER_SILVER As Boolean = True

            Select Case True
                ' Not binds more loosely than =, so the right side reduces to the type test
                ' itself, and each Case matches when the renderer is exactly that type.
                Case REGISTRY_RENDERER_BLACK = (Not (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) = False)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver

                Case REGISTRY_RENDERER_DARK = (Not (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) = False)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                    ' Dark renderer: the header and footer panels get a flat mid grey, with all
                    ' three channels at 142.
                    Me.PanelTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer))
                    Me.PanelTop.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer))
                    Me.PanelTop.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer))
                    Me.PanelBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer))

                Case REGISTRY_RENDERER_LIGHT = (Not (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) = False)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    ' Light renderer: a pale grey panel at 232 with dark grey header text at 52,
                    ' so the text stays readable against it.
                    Me.PanelTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
                    Me.PanelTop.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
                    Me.PanelTop.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
                    Me.PanelTop.PanelForeColor = System.Drawing.Color.FromArgb(CType(CType(52, Byte), Integer), CType(CType(52, Byte), Integer), CType(CType(52, Byte), Integer))
                    Me.PanelBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))

                Case REGISTRY_RENDERER_2007 = (Not (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) = False)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7
                    Me.BackColor = System.Drawing.Color.White

                Case REGISTRY_RENDERER_SILVER = (Not (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) = False)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue

                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7
            End Select
            ' Runs after every branch, so the form background ends white whatever renderer is
            ' active, and the catch does the same when an exception occurs.
            Me.BackColor = System.Drawing.Color.White
        Catch ex As Exception
            Me.BackColor = System.Drawing.Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Fills the tree from the first dimension flagged as a measure dimension, and from no other;
    ''' without a cube or any dimensions it leaves the tree untouched.
    ''' </summary>
    Public Sub InitialiseControlState()

        If Me.mvarCube Is Nothing Then
            Exit Sub
        End If
        If Me.mvarCube.Dimensions Is Nothing Then
            Exit Sub
        End If
        If Me.mvarCube.Dimensions.Count <= 0 Then
            Exit Sub
        End If

        Me.TreeViewControl.CheckBoxes = True
        ' Image indexes used below refer to ImageList16Olap: 10 for the dimension, 29 for groups,
        ' 0 for display folders, and 30 or 31 for measures.
        Me.TreeViewControl.ImageList = Me.ImageList16Olap

        ' BeginUpdate and EndUpdate stop the tree from repainting once per added node.
        Me.TreeViewControl.BeginUpdate()
        For Each myDimension As Dimension In Me.mvarCube.Dimensions
            If myDimension.IsMeasureDimension = True Then
                Dim myNode As System.Windows.Forms.TreeNode
                myNode = New System.Windows.Forms.TreeNode(myDimension.Name, 10, 10)
                myNode.Tag = myDimension
                ' Children are added before the root goes into the tree, so the Expand call after
                ' it can tell whether there is anything to open.
                Call Me.AddMeasureGroups(myNode)

                Me.TreeViewControl.Nodes.Add(myNode)
                If myNode.Nodes.Count > 0 Then
                    myNode.Expand()
                End If
                ' Only one measure dimension is shown, even when the cube reports more.
                Exit For
            End If
        Next myDimension
        Me.TreeViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Reads only the first hierarchy of the dimension. Each level adds its default measure groups
    ''' first and then its user measure groups, all as direct children of the dimension node.
    ''' </summary>
    Private Sub AddMeasureGroups(ByVal ParentNode As TreeNode)

        Dim myDimension As Dimension = DirectCast(ParentNode.Tag, Dimension)
        If myDimension.IsMeasureDimension = False Then
            Exit Sub
        End If

        Dim myLevels As Levels = myDimension.Heirarchies(0).Levels
        If myLevels Is Nothing OrElse myLevels.Count <= 0 Then
            Exit Sub
        End If
        For Each myLevel As Level In myLevels
            ' Overwritten on every pass, so only the last level survives for ExtractWithMeasures.
            Me.mvarLevel = myLevel
            Dim myMeasureGroup As CPMeasureGroup
            Dim myNode As TreeNode

            Dim MyCollection As CPMeasureGroups
            MyCollection = myLevel.DefaultMeasureGroups
            If MyCollection IsNot Nothing AndAlso MyCollection.Count > 0 Then
                For Each myMeasureGroup In MyCollection
                    myNode = New TreeNode(myMeasureGroup.Name, 29, 29)
                    myNode.Tag = myMeasureGroup
                    ParentNode.Nodes.Add(myNode)
                    ' For SQL 2005 cubes that have display folders, the folder nodes come first
                    ' and AddMeasures then adds only the measures that have no folder, so no
                    ' measure is listed twice within the group.
                    If Me.mvarCube.ServerType = OlapServerType.Sql2005 Then
                        If myMeasureGroup.MeasureDisplayFolders IsNot Nothing AndAlso myMeasureGroup.MeasureDisplayFolders.Count > 0 Then
                            Me.AddMeasureDisplayFolders(myNode)
                        End If
                        Call Me.AddMeasures(myNode)
                    Else
                        Call Me.AddMeasures(myNode)
                    End If
                Next myMeasureGroup
            End If

            ' User measure groups never get folder nodes; all their measures go directly under the
            ' group.
            MyCollection = myLevel.UserMeasureGroups
            If MyCollection IsNot Nothing AndAlso MyCollection.Count > 0 Then
                For Each myMeasureGroup In MyCollection
                    myNode = New TreeNode(myMeasureGroup.Name, 29, 29)
                    myNode.Tag = myMeasureGroup
                    ParentNode.Nodes.Add(myNode)
                    Call Me.AddMeasures(myNode)
                Next myMeasureGroup
            End If

        Next myLevel

    End Sub

    ''' <summary>
    ''' Adds one node per display folder and fills it with the group's measures whose DisplayFolder
    ''' equals the folder name, compared case-sensitively. A folder with no matching measures is
    ''' still added, as an empty node.
    ''' </summary>
    Private Sub AddMeasureDisplayFolders(ByVal ParentNode As TreeNode)

        If ParentNode.Tag Is Nothing Then
            Exit Sub
        End If

        ' The check compares exact types, so a Tag of a type derived from CPMeasureGroup is
        ' skipped.
        If ParentNode.Tag.GetType IsNot GetType(CPMeasureGroup) Then
            Exit Sub
        End If
        Dim myMeasureGroup As CPMeasureGroup = DirectCast(ParentNode.Tag, CPMeasureGroup)

        If myMeasureGroup.MeasureDisplayFolders Is Nothing Then
            Exit Sub
        End If
        If myMeasureGroup.MeasureDisplayFolders.Count <= 0 Then
            Exit Sub
        End If

        ' Stays empty when the group has no cube or the cube has no default measure, and then no
        ' node gets the Default suffix.
        Dim mydefaultMeasureUniqueName As String = String.Empty
        If myMeasureGroup.Cube IsNot Nothing Then
            If myMeasureGroup.Cube.DefaultMeasure IsNot Nothing Then
                mydefaultMeasureUniqueName = myMeasureGroup.Cube.DefaultMeasure.UniqueName
            End If
        End If

        For Each myMeasureDisplayFolder As MeasureDisplayFolder In myMeasureGroup.MeasureDisplayFolders
            Dim myDisplayNode As New TreeNode(myMeasureDisplayFolder.Name, 0, 0)

            If myMeasureGroup.Measures Is Nothing = False Then
                If myMeasureGroup.Measures.Count > 0 Then
                    Dim myMeasures As Measures = myMeasureGroup.Measures
                    For Each myMeasure As Measure In myMeasures
                        If myMeasure.DisplayFolder Is Nothing = False Then
                            If myMeasure.DisplayFolder.Equals(myMeasureDisplayFolder.Name) = True Then
                                Dim myNode As TreeNode

                                ' Icon 30 marks a plain measure and 31 a measure with a member
                                ' expression, i.e. a calculated one.
                                If myMeasure.MemberExpression = "" Then
                                    myNode = New TreeNode(myMeasure.MemberCaption, 30, 30)
                                Else
                                    myNode = New TreeNode(myMeasure.MemberCaption, 31, 31)
                                End If

                                If mydefaultMeasureUniqueName <> String.Empty Then
                                    If myMeasure.UniqueName.Equals(mydefaultMeasureUniqueName) = True Then
                                        ' Example: a default measure captioned Sales appears as
                                        ' "Sales ( Default )"; only the visible text changes,
                                        ' while Tag keeps the Measure.
                                        myNode.Text = myNode.Text & " ( Default )"
                                    End If
                                End If

                                myNode.Tag = myMeasure
                                myDisplayNode.Nodes.Add(myNode)
                            End If
                        End If
                    Next myMeasure
                End If
            End If
            myDisplayNode.Tag = myMeasureDisplayFolder
            ParentNode.Nodes.Add(myDisplayNode)
        Next myMeasureDisplayFolder
    End Sub

    ''' <summary>
    ''' Adds a leaf node per measure, tagged with the Measure, under a group node. Which measures
    ''' are added depends on the server type and on whether the group has display folders.
    ''' </summary>
    Private Sub AddMeasures(ByVal ParentNode As TreeNode)

        If ParentNode.Tag Is Nothing Then
            Exit Sub
        End If
        If ParentNode.Tag.GetType IsNot GetType(CPMeasureGroup) Then
            Exit Sub
        End If
        Dim myMeasureGroup As CPMeasureGroup = DirectCast(ParentNode.Tag, CPMeasureGroup)

        Dim mydefaultMeasureUniqueName As String = String.Empty
        If myMeasureGroup.Cube IsNot Nothing Then
            If myMeasureGroup.Cube.DefaultMeasure IsNot Nothing Then
                mydefaultMeasureUniqueName = myMeasureGroup.Cube.DefaultMeasure.UniqueName
            End If
        End If

        If myMeasureGroup.Measures IsNot Nothing AndAlso myMeasureGroup.Measures.Count > 0 Then
            Dim myMeasures As Measures

            If Me.mvarCube.ServerType = OlapServerType.Sql2005 Then
                If myMeasureGroup.MeasureDisplayFolders IsNot Nothing Then
                    If myMeasureGroup.MeasureDisplayFolders.Count > 0 Then
                        ' The folder nodes added earlier already hold the foldered measures, so
                        ' only the rest are taken here.
                        myMeasures = myMeasureGroup.MeasuresNoDisplayFolder
                    Else
                        myMeasures = myMeasureGroup.Measures
                    End If
                Else
                    myMeasures = myMeasureGroup.Measures
                End If
            Else
                myMeasures = myMeasureGroup.Measures
            End If

            ' Builds the nodes the same way as AddMeasureDisplayFolders: icon by member
            ' expression, and a Default suffix matched by unique name.
            For Each myMeasure As Measure In myMeasures
                Dim myNode As TreeNode
                If myMeasure.MemberExpression = "" Then
                    myNode = New TreeNode(myMeasure.MemberCaption, 30, 30)
                Else
                    myNode = New TreeNode(myMeasure.MemberCaption, 31, 31)
                End If
                If mydefaultMeasureUniqueName <> String.Empty AndAlso myMeasure.UniqueName.Equals(mydefaultMeasureUniqueName) = True Then
                    myNode.Text = myNode.Text & " ( Default )"
                End If
                myNode.Tag = myMeasure
                ParentNode.Nodes.Add(myNode)
            Next
        End If

    End Sub

#End Region 'Public Methods

#Region "Properties"

    ''' <summary>
    ''' Read by the caller after the dialog hides; the values reflect the last successful OK.
    ''' </summary>
    Public ReadOnly Property Cube() As Cube
        Get
            Return Me.mvarCube
        End Get
    End Property

    Public ReadOnly Property WithMemberExpression() As String
        Get
            Return Me.mvarWithMemberExpression
        End Get
    End Property

    Public ReadOnly Property MdxCommand() As String
        Get
            Return Me.mvarMdxCommand
        End Get
    End Property

#End Region 'Properties

#Region "Evanets"

    ''' <summary>
    ''' GetNodeAt returns the node for the row at the point, and the Bounds test narrows that to the
    ''' node's label, so blank space to the right gets no tooltip.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode
        Dim myNode As TreeNode = Me.TreeViewControl.GetNodeAt(x, y)
        If myNode Is Nothing = False Then
            Dim myPoint As New Point
            myPoint.X = x
            myPoint.Y = y
            Dim myRectangle As Rectangle = myNode.Bounds
            If myRectangle.Contains(myPoint) = True Then
                Return myNode
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Only Measure tags produce tooltip text; group and folder nodes, empty space and lookup
    ''' errors all clear it.
    ''' </summary>
    Private Sub TreeViewControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove
        Dim myTooltip As String = ""

        Dim mNodeAt As TreeNode = Me.NodeHitTest(e.X, e.Y)
        If mNodeAt Is Nothing = True Then
            Me.mvarMembersTooltip.ToolTipText = String.Empty
        ElseIf mNodeAt.Tag Is Nothing = True Then
            Me.mvarMembersTooltip.ToolTipText = String.Empty
        Else
            Try
                Const REGISTRY_CASE_MEASURE As Boolean = True

                Select Case True
                    Case REGISTRY_CASE_MEASURE = (mNodeAt.Tag.GetType Is GetType(Measure))
                        myTooltip = DirectCast(mNodeAt.Tag, Measure).ShortTooltip
                End Select
            Catch ex As Exception
                myTooltip = String.Empty
            End Try
            ' Setting the tooltip only when the text differs avoids resetting it on every mouse
            ' move over the same node.
            If myTooltip <> Me.mvarMembersTooltip.ToolTipText Then
                Me.mvarMembersTooltip.ToolTipText = myTooltip
            End If
        End If

    End Sub

#End Region 'Evanets

#Region "Treeview Checks"

    ''' <summary>
    ''' When the user ticks or unticks a measure, every other measure node with the same unique name
    ''' takes the same state, both the roots and all their descendants.
    ''' </summary>
    Private Sub OnTreeviewAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterCheck
        ' Set while this code assigns Checked, so the nested AfterCheck events stop here instead
        ' of recursing.
        If Me.mvarFirstPass = True Then
            Exit Sub
        End If
        ' Cleared first, so a non-measure node or an empty unique name leaves nothing for the
        ' recursion to match.
        Me.mvarUniqueName = ""
        ' Only mouse and keyboard toggles are mirrored. A programmatic change affects just that
        ' node.
        If e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard Then
            If e.Node Is Nothing Then
                Exit Sub
            End If
            If e.Node.Tag Is Nothing Then
                Exit Sub
            End If
            If e.Node.Tag.GetType IsNot GetType(Measure) Then
                Exit Sub
            End If
            Dim mvarMeasure As Measure = DirectCast(e.Node.Tag, Measure)
            Me.mvarUniqueName = mvarMeasure.UniqueName
            If Me.mvarUniqueName = "" Then
                Exit Sub
            End If

            If Me.TreeViewControl.GetNodeCount(False) > 0 Then
                Dim myNode As TreeNode
                For Each myNode In TreeViewControl.Nodes
                    If myNode.Tag Is Nothing = False Then
                        Const REGISTRY_CASE_MEASURE As Boolean = True
                        Const REGISTRY_CASE_QUERYMEASURE As Boolean = True

                        Select Case True
                            ' Root nodes may hold either a Measure, matched by UniqueName, or a
                            ' QueryMeasure, matched by MeasureName; the recursion below only looks
                            ' at Measure tags.
                            Case REGISTRY_CASE_MEASURE = (myNode.Tag.GetType Is GetType(Measure))
                                If DirectCast(myNode.Tag, Measure).UniqueName.Equals(Me.mvarUniqueName) = True Then
                                    ' The flag wraps the single assignment so that the AfterCheck
                                    ' it raises is ignored.
                                    Me.mvarFirstPass = True
                                    myNode.Checked = e.Node.Checked
                                    Me.mvarFirstPass = False
                                End If

                            Case REGISTRY_CASE_QUERYMEASURE = (myNode.Tag.GetType Is GetType(QueryMeasure))
                                If DirectCast(myNode.Tag, QueryMeasure).MeasureName.Equals(Me.mvarUniqueName) = True Then
                                    Me.mvarFirstPass = True
                                    myNode.Checked = e.Node.Checked
                                    Me.mvarFirstPass = False
                                End If
                        End Select
                    End If
                    ' The recursion runs for every root with children, whether or not the root
                    ' itself matched.
                    If myNode.Nodes.Count > 0 Then
                        Call Me.CheckAllMeasureNodes(myNode, e.Node.Checked)
                    End If

                Next myNode
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks the subtree depth-first and gives nodeChecked to every Measure node whose UniqueName
    ''' equals mvarUniqueName, using the same re-entry guard around each assignment.
    ''' </summary>
    Private Sub CheckAllMeasureNodes(ByVal MyTreeNode As TreeNode, ByVal nodeChecked As Boolean)

        For Each myNode As TreeNode In MyTreeNode.Nodes
            If myNode.Tag Is Nothing = False AndAlso myNode.Tag.GetType Is GetType(Measure) Then
                If DirectCast(myNode.Tag, Measure).UniqueName.Equals(Me.mvarUniqueName) = True Then
                    Me.mvarFirstPass = True
                    myNode.Checked = nodeChecked
                    Me.mvarFirstPass = False
                End If
            End If
            If myNode.Nodes.Count > 0 Then
                Call Me.CheckAllMeasureNodes(myNode, nodeChecked)
            End If
        Next myNode
    End Sub

#End Region 'Treeview Checks

#Region "Monitor"

#Region "OnButtonCancelClick"

    ''' <summary>
    ''' Hides rather than closes, so the caller can still read the dialog's state after ShowDialog
    ''' returns.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.mvarDialogOk = False
        Me.Hide()
    End Sub

#End Region 'OnButtonCancelClick

#Region "OnButtonHelpClick"

    ''' <summary>
    ''' Culture hr-HR opens the Croatian help topic; en-US, any other culture or no culture opens
    ''' the English one. Any failure is swallowed, so Help then does nothing.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            If My.Resources.CubePlayerLocalization.Culture Is Nothing = False Then
                Dim myName As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString
                If myName = "hr-HR" Then
                    HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.DIALOG_SELECT_MEASURES, LanguageEnum.CroatianLanguage)
                    Exit Sub
                End If
                If myName = "en-US" Then
                    HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.DIALOG_SELECT_MEASURES, LanguageEnum.EnglishLanguage)
                    Exit Sub
                End If
            End If
            HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.DIALOG_SELECT_MEASURES, LanguageEnum.EnglishLanguage)
        Catch ex As Exception
        End Try
    End Sub

#End Region 'OnButtonHelpClick

#Region "OnButtonOkClick"

    ''' <summary>
    ''' Builds both results from the ticked measures. With nothing ticked it shows a message and
    ''' stays open; any exception also leaves the dialog open, because the catch skips Hide.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)

        ' Reset first, so a second OK does not append to the previous results.
        Me.mvarMdxCommand = ""
        Me.mvarWithMemberExpression = ""

        Try
            Dim myMeasure As Measure
            If Me.TreeViewControl.GetNodeCount(False) > 0 Then
                For Each myNode As TreeNode In TreeViewControl.Nodes
                    ' Roots are checked here and their descendants through
                    ' CheckMeasureNodeSelected; both add to the same deduplicating list.
                    If myNode.Tag Is Nothing = False AndAlso myNode.Checked = True AndAlso myNode.Tag.GetType Is GetType(Measure) Then
                        If Me.mvarInternalMeasures Is Nothing Then
                            Me.mvarInternalMeasures = New InternalMeasures
                        End If
                        Me.mvarInternalMeasures.Add(DirectCast(myNode.Tag, Measure))
                    End If
                    If myNode.GetNodeCount(False) > 0 Then
                        Call Me.CheckMeasureNodeSelected(myNode.Nodes)
                    End If
                Next
            End If
            If Me.mvarInternalMeasures Is Nothing = False AndAlso Me.mvarInternalMeasures.Count > 0 Then

                'Special Case With Members

                If Me.mvarInternalMeasures.Count > 0 Then
                    Dim myStrings As New GarroTix.Strings.CPStrings
                    For Each myMeasure In Me.mvarInternalMeasures
                        ' Example: ticking A then B gives "A|" and then "A|,|B|"; the separator
                        ' goes in only before the second and later names.
                        If Me.mvarMdxCommand <> "" Then
                            Me.mvarMdxCommand = Me.mvarMdxCommand & ",|"
                        End If
                        Me.mvarMdxCommand = Me.mvarMdxCommand & myMeasure.UniqueName & "|"
                        myStrings.Add(myMeasure.UniqueName)
                    Next
                    ' Adds the unique names of user measures that each selected measure's WITH
                    ' expression mentions, so their definitions can be emitted too.
                    For Each myMeasure In Me.mvarInternalMeasures
                        Call Me.ExtractAdditionMeasures(myStrings, myMeasure)
                    Next
                    If myStrings.Count > 0 Then

                        ' The list is rebuilt from the names: only measures found on the recorded
                        ' level with a non-empty WithMemberExpression come back, while MdxCommand
                        ' has already been built and keeps every ticked name.
                        Me.mvarInternalMeasures.Clear()
                        Dim i As Integer

                        For i = 0 To myStrings.Count - 1
                            Call Me.ExtractWithMeasures(myStrings(i))
                        Next i
                    End If
                End If

                If Me.mvarInternalMeasures.Count > 0 Then
                    For Each myMeasure In Me.mvarInternalMeasures
                        If myMeasure.WithMemberExpression <> "" Then
                            ' Each expression is followed by "|"; a name reached both directly and
                            ' as a dependency is added once, since the list ignores duplicate
                            ' unique names.
                            Me.mvarWithMemberExpression &= myMeasure.WithMemberExpression & "|"
                        End If
                    Next
                End If

            End If

            If Me.mvarMdxCommand.Equals(String.Empty) Then
                MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Applied only when the command is non-empty, right before the dialog reports success.
            Me.mvarMdxCommand = CommonRoutines.OptimizeMdxCommand(Me.mvarMdxCommand)

            Me.mvarDialogOk = True
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

#End Region 'OnButtonOkClick

#End Region 'Monitor

#Region "Internal Functions"

    ''' <summary>
    ''' Appends each ticked QueryMeasure's MeasureName, searching depth-first and using the same
    ''' ",|" separator as the OK handler, but with no trailing "|" after the name.
    ''' </summary>
    Private Sub CheckQueryMeasureNodeSelected(ByVal MyNodes As TreeNodeCollection)
        For Each myNode As TreeNode In MyNodes
            If myNode.Tag Is Nothing = False AndAlso myNode.Checked = True AndAlso myNode.Tag.GetType Is GetType(QueryMeasure) Then
                If Me.mvarMdxCommand <> "" Then
                    Me.mvarMdxCommand = Me.mvarMdxCommand & ",|"
                End If
                Me.mvarMdxCommand = Me.mvarMdxCommand & DirectCast(myNode.Tag, QueryMeasure).MeasureName
            End If
            If myNode.GetNodeCount(False) > 0 Then
                Call Me.CheckQueryMeasureNodeSelected(myNode.Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds every ticked Measure node in the collection and in all levels below it to
    ''' mvarInternalMeasures, creating the list on first use.
    ''' </summary>
    Private Sub CheckMeasureNodeSelected(ByVal MyNodes As TreeNodeCollection)
        Dim myMeasure As Measure
        For Each myNode As TreeNode In MyNodes
            If myNode.Tag Is Nothing = False AndAlso myNode.Checked = True AndAlso myNode.Tag.GetType Is GetType(Measure) Then
                myMeasure = DirectCast(myNode.Tag, Measure)
                If Me.mvarInternalMeasures Is Nothing Then
                    Me.mvarInternalMeasures = New InternalMeasures
                End If
                Me.mvarInternalMeasures.Add(myMeasure)
            End If
            If myNode.GetNodeCount(False) > 0 Then
                Call Me.CheckMeasureNodeSelected(myNode.Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Records dependencies of MyMeasure: any other measure in the user groups of MyMeasure's own
    ''' level whose unique name appears in MyMeasure's WITH expression, compared case-insensitively.
    ''' </summary>
    Private Sub ExtractAdditionMeasures(ByRef MyStrings As GarroTix.Strings.CPStrings, ByRef MyMeasure As Measure)

        Try
            If MyStrings Is Nothing Then
                ' ByRef allows a list to be created for the caller when none was passed.
                MyStrings = New GarroTix.Strings.CPStrings
            End If
            If MyMeasure.Level Is Nothing Then
                Exit Sub
            End If
            If MyMeasure.Level.UserMeasureGroups Is Nothing Then
                Exit Sub
            End If
            If MyMeasure.Level.UserMeasureGroups.Count <= 0 Then
                Exit Sub
            End If

            Dim myMeasureGroup As CPMeasureGroup
            For Each myMeasureGroup In MyMeasure.Level.UserMeasureGroups
                If myMeasureGroup.Measures.Count > 0 Then
                    Dim myExtractMeasure As Measure
                    For Each myExtractMeasure In myMeasureGroup.Measures
                        If myExtractMeasure.UniqueName.Equals(MyMeasure.UniqueName) = False Then
                            ' Example: an expression "[Measures].[Sales] * 2" makes
                            ' "[Measures].[Sales]" a dependency, since both sides are upper-cased
                            ' before the search.
                            If MyMeasure.WithMemberExpression.ToUpper.Contains(myExtractMeasure.UniqueName.ToUpper) = True Then
                                MyStrings.Add(myExtractMeasure.UniqueName)
                            End If
                        End If
                    Next myExtractMeasure
                End If
            Next myMeasureGroup
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds to mvarInternalMeasures the user measures on the level recorded during tree building
    ''' whose unique name matches exactly and that have a WITH expression. It does nothing unless
    ''' that level is a measure level with user groups.
    ''' </summary>
    Private Sub ExtractWithMeasures(ByRef MyUniqueName As String)

        Try
            If Me.mvarLevel Is Nothing Then
                Exit Sub
            End If
            If Me.mvarLevel.IsMeasureLevel = False Then
                Exit Sub
            End If
            If Me.mvarLevel.UserMeasureGroups Is Nothing Then
                Exit Sub
            End If
            If Me.mvarLevel.UserMeasureGroups.Count <= 0 Then
                Exit Sub
            End If

            For Each myMeasureGroup As CPMeasureGroup In Me.mvarLevel.UserMeasureGroups
                If myMeasureGroup.Measures.Count > 0 Then
                    For Each myExtractMeasure As Measure In myMeasureGroup.Measures
                        If myExtractMeasure.UniqueName.Equals(MyUniqueName) = True AndAlso myExtractMeasure.WithMemberExpression <> "" Then
                            ' Several groups holding the same name add it only once, since
                            ' InternalMeasures ignores duplicates.
                            Me.mvarInternalMeasures.Add(myExtractMeasure)
                        End If
                    Next myExtractMeasure
                End If
            Next myMeasureGroup
        Catch ex As Exception
        End Try
    End Sub

#End Region 'Internal Functions

#Region "Treat Controls Firtual Keys"

    ''' <summary>
    ''' Receives keys ahead of the tree because KeyPreview is set; each key calls the same handler
    ''' as its button, with no sender.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.OnButtonCancelClick(Nothing, System.EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Enter Then
            Me.OnButtonOkClick(Nothing, System.EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F1 Then
            Me.OnButtonHelpClick(Nothing, System.EventArgs.Empty)
        Else
        End If
    End Sub

#End Region 'Treat Controls Firtual Keys

#Region "Images Tracking"

    ''' <summary>
    ''' Not called by the constructor; the owner calls it after the images are loaded.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ' The designer puts no images in ImageList16, so they must be loaded before this call.
            ' Otherwise Images(ImageIndex.Help16) throws, and the catch skips every following assignment,
            ' leaving the buttons and the icon unset.
            Me.ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As System.Exception
        End Try
    End Sub

#End Region 'Images Tracking

#Region "Internal Classes"

    ''' <summary>
    ''' List of Measure objects that keeps one entry per UniqueName, compared case-sensitively, in
    ''' insertion order.
    ''' </summary>
    Private Class InternalMeasures
        Inherits CollectionBase

        ''' <summary>
        ''' A new name is appended at the end and its index returned. For a name already present
        ''' nothing is inserted, and the result is the position of the passed object found by
        ''' IndexOf.
        ''' </summary>
        Public Function Add(ByVal MyCategory As Measure) As Integer
            If CheckingExistingItem(MyCategory.UniqueName) = False Then
                Insert(Me.List.Count, MyCategory)
                Return Me.List.Count - 1
            Else
                Return IndexOf(MyCategory)
            End If
        End Function

        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Measure)
            ' Goes through CollectionBase.List, so CollectionBase's insert hooks and validation
            ' apply; it does not check for duplicates.
            Me.List.Insert(MyIndex, MyCategory)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Measure
            Get
                Return DirectCast(Me.List(Index), Measure)
            End Get
        End Property

        ''' <summary>
        ''' Linear search by exact unique name; it returns Nothing when the list is empty or no
        ''' entry matches.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Mykey As String) As Measure
            Get
                If Me.Count <= 0 Then
                    Return Nothing
                End If
                Dim i As Integer
                Dim myMeasure As Measure
                For i = 0 To Me.Count - 1
                    myMeasure = Me.Item(i)
                    If myMeasure.UniqueName.Equals(Mykey) = True Then
                        Return myMeasure
                    End If
                Next i
                Return Nothing
            End Get
        End Property

        Public Sub Remove(ByVal Category As Measure)
            ' Remove, Contains and IndexOf match by object equality, not by unique name.
            Me.List.Remove(Category)
        End Sub

        Public Function Contains(ByVal Category As Measure) As Boolean
            Return Me.List.Contains(Category)
        End Function

        Public Function IndexOf(ByVal Category As Measure) As Integer
            Return Me.List.IndexOf(Category)
        End Function

        ''' <summary>
        ''' Linear scan used by Add, so adding n measures costs on the order of n squared
        ''' comparisons.
        ''' </summary>
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean

            If Me.Count <= 0 Then
                Return False
            End If
            Dim i As Integer
            Dim myMeasure As Measure
            For i = 0 To Me.Count - 1
                myMeasure = Me.Item(i)
                If myMeasure.UniqueName.Equals(Key) = True Then
                    Return True
                End If
            Next i
            Return False
        End Function

    End Class

#End Region 'Internal Classes

End Class
End Namespace
