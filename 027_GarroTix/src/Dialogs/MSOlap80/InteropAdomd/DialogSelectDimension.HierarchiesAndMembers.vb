' Builds and reads the tree views of an OLAP dimension picker. AddHierarchies fills a dimension
' node with hierarchy nodes, and AddMembers lazily expands level and member nodes, using
' placeholder children captioned DUMMY_NODE_CAPTION to show an expand glyph before the real
' children are loaded. The CheckNodeSelected and CheckFilterNodeSelected walks gather checked
' Member and Measure tags into shared fields: mvarMdxCommand, mvarWithMemberExpression,
' mvarFilterParserObjects and the mvarIsNodeChecked flag. They skip any subtree still holding only
' its placeholder. GetButtonStatus uses these walks to decide whether the current selection is
' usable, and the remaining handlers cover hit testing, highlight painting, the header icon,
' cancel and help.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Orion

Namespace Dialogs.MSOlap80.InteropAdomd
Partial Public Class DialogSelectDimension
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Methods"
    ''' <summary>
    ''' Adds child nodes under a dimension node whose Tag is a Dimension, and only when
    ''' HasTrueHierarchies is set. For MSAS servers the icon follows HierarchyOrigin, and a
    ''' hierarchy of any other origin gets no node. Hierarchies with a HierarchyGroup go under a
    ''' folder node, while the rest sit directly under the dimension. Other server types get one
    ''' flat list with the generic icon. In every branch the Caption replaces the Name text only
    ''' when it is non-empty and differs from the Name, and the Hierarchy object is kept in Tag for
    ''' later lookups.
    ''' </summary>
    Private Sub AddHierarchies(ByVal DimensionNode As TreeNode)
        Dim MyDimension As Dimension
        Dim MyHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Dim MyNewNode As TreeNode
        Dim MyGroup As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup
        Dim MyGroupExists As Boolean
        Dim MyGroupNode As TreeNode

        ' The cast assumes the caller stored a Dimension in the node's Tag; any other tag type
        ' makes CType throw.
        MyDimension = CType(DimensionNode.Tag, Dimension)
        If MyDimension.HasTrueHierarchies Then
            If MyDimension.ServerType = OlapServerType.MSAS Then
                For Each MyHierarchy In MyDimension.Heirarchies
                    If MyHierarchy.HierarchyGroup Is Nothing Then
                        Select Case MyHierarchy.HierarchyOrigin
                            Case HierarchyOriginEnum.enumAttributeHierarchy
                                MyNewNode = New TreeNode(MyHierarchy.Name, CP3ImageIndex.AttributeHierarchy, CP3ImageIndex.AttributeHierarchy)
                                If MyHierarchy.Caption <> "" Then
                                    If Not MyHierarchy.Name.Equals(MyHierarchy.Caption) Then
                                        MyNewNode.Text = MyHierarchy.Caption
                                    End If
                                End If
                                MyNewNode.Tag = MyHierarchy
                                DimensionNode.Nodes.Add(MyNewNode)
                            Case HierarchyOriginEnum.enumMultiLevelHierarchy
                                MyNewNode = New TreeNode(MyHierarchy.Name, CP3ImageIndex.MultilevelHierarchy, CP3ImageIndex.MultilevelHierarchy)
                                If MyHierarchy.Caption <> "" Then
                                    If Not MyHierarchy.Name.Equals(MyHierarchy.Caption) Then
                                        MyNewNode.Text = MyHierarchy.Caption
                                    End If
                                End If
                                MyNewNode.Tag = MyHierarchy
                                DimensionNode.Nodes.Add(MyNewNode)
                            Case HierarchyOriginEnum.enumNaturalHierarchy
                                MyNewNode = New TreeNode(MyHierarchy.Name, CP3ImageIndex.NaturalHierarchy, CP3ImageIndex.NaturalHierarchy)
                                If MyHierarchy.Caption <> "" Then
                                    If Not MyHierarchy.Name.Equals(MyHierarchy.Caption) Then
                                        MyNewNode.Text = MyHierarchy.Caption
                                    End If
                                End If
                                MyNewNode.Tag = MyHierarchy
                                DimensionNode.Nodes.Add(MyNewNode)
                        End Select

                    Else
                        ' These are reset on each grouped hierarchy so that no state from the
                        ' previous iteration decides whether a folder exists.
                        MyGroup = Nothing
                        MyGroupExists = False
                        MyGroupNode = Nothing
                        If Not MyDimension.HierarchyGroups Is Nothing Then
                            If MyDimension.HierarchyGroups.Count > 0 Then
                                ' The folder is looked up by the hierarchy's DisplayFolder, not by
                                ' its HierarchyGroup reference. When this lookup gives Nothing,
                                ' the hierarchy is left out of the tree entirely.
                                MyGroup = MyDimension.HierarchyGroups(MyHierarchy.DisplayFolder)
                                If Not MyGroup Is Nothing Then
                                    ' An existing folder node is found by scanning the dimension's
                                    ' direct children for a HierarchyGroup tag whose Name equals
                                    ' DisplayFolder. Two hierarchies in the same folder therefore
                                    ' share one folder node rather than creating a duplicate.
                                    If DimensionNode.GetNodeCount(False) > 0 Then
                                        For Each MyGroupNode In DimensionNode.Nodes
                                            If Not MyGroupNode.Tag Is Nothing Then
                                                ' The exact type comparison skips hierarchy nodes
                                                ' and any other tag types that sit beside folder
                                                ' nodes under the same dimension.
                                                If MyGroupNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup) Then
                                                    If CType(MyGroupNode.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup).Name.Equals(MyHierarchy.DisplayFolder) Then
                                                        MyGroupExists = True
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Else
                                        MyGroupExists = False
                                    End If
                                    ' When no match was found, a new folder node is created here.
                                    ' MyGroupNode then points at the node that will receive this
                                    ' hierarchy, whether that node was found or just created.
                                    If Not MyGroupExists Then
                                        MyGroupNode = New TreeNode(MyGroup.Name, ImageIndexEnum.ImageIndexFolder, ImageIndexEnum.ImageIndexFolder)
                                        MyGroupNode.Tag = MyGroup
                                        DimensionNode.Nodes.Add(MyGroupNode)
                                    End If
                                    If Not MyGroupNode Is Nothing Then
                                        Select Case MyHierarchy.HierarchyOrigin
                                            Case HierarchyOriginEnum.enumAttributeHierarchy
                                                MyNewNode = New TreeNode(MyHierarchy.Name, CP3ImageIndex.AttributeHierarchy, CP3ImageIndex.AttributeHierarchy)

                                                If MyHierarchy.Caption <> "" Then
                                                    If Not MyHierarchy.Name.Equals(MyHierarchy.Caption) Then
                                                        MyNewNode.Text = MyHierarchy.Caption
                                                    End If
                                                End If
                                                MyNewNode.Tag = MyHierarchy
                                                MyGroupNode.Nodes.Add(MyNewNode)
                                            Case HierarchyOriginEnum.enumMultiLevelHierarchy
                                                MyNewNode = New TreeNode(MyHierarchy.Name, CP3ImageIndex.MultilevelHierarchy, CP3ImageIndex.MultilevelHierarchy)
                                                If MyHierarchy.Caption <> "" Then
                                                    If Not MyHierarchy.Name.Equals(MyHierarchy.Caption) Then
                                                        MyNewNode.Text = MyHierarchy.Caption
                                                    End If
                                                End If
                                                MyNewNode.Tag = MyHierarchy
                                                MyGroupNode.Nodes.Add(MyNewNode)
                                            Case HierarchyOriginEnum.enumNaturalHierarchy
                                                MyNewNode = New TreeNode(MyHierarchy.Name, CP3ImageIndex.NaturalHierarchy, CP3ImageIndex.NaturalHierarchy)
                                                If MyHierarchy.Caption <> "" Then
                                                    If Not MyHierarchy.Name.Equals(MyHierarchy.Caption) Then
                                                        MyNewNode.Text = MyHierarchy.Caption
                                                    End If
                                                End If
                                                MyNewNode.Tag = MyHierarchy
                                                MyGroupNode.Nodes.Add(MyNewNode)
                                        End Select
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                ' Non-MSAS servers carry no origin or folder information in this code path, so
                ' every hierarchy is listed flat with the generic icon.
                For Each MyHierarchy In MyDimension.Heirarchies
                    MyNewNode = New TreeNode(MyHierarchy.Name, CP3ImageIndex.GenericHierarchy, CP3ImageIndex.GenericHierarchy)
                    If MyHierarchy.Caption <> "" Then
                        If Not MyHierarchy.Name.Equals(MyHierarchy.Caption) Then
                            MyNewNode.Text = MyHierarchy.Caption
                        End If
                    End If
                    MyNewNode.Tag = MyHierarchy
                    DimensionNode.Nodes.Add(MyNewNode)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets mvarIsNodeChecked to True if any descendant of the node is checked. The node itself is
    ''' not tested. The flag is only ever set here and never cleared, so callers reset it to False
    ''' before calling and read it afterwards. Exit Sub leaves only the current recursion level; a
    ''' True found deeper still survives in the field.
    ''' </summary>
    Private Sub CheckNodeSelected(ByVal MyTreeNode As TreeNode)
        Dim MyNode As TreeNode
        With MyTreeNode
            For Each MyNode In .Nodes
                If MyNode.Checked Then
                    mvarIsNodeChecked = True
                    Exit Sub
                End If
                If MyNode.Nodes.Count > 0 Then
                    CheckNodeSelected(MyNode)
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Walks a node collection depth-first and appends the UniqueName of each checked Member or
    ''' Measure tag to mvarMdxCommand, followed by a pipe. For example, checked members with unique
    ''' names [A] and [B] produce "[A]|[B]|". A checked measure with a non-empty
    ''' WithMemberExpression also appends that expression plus a pipe to mvarWithMemberExpression.
    ''' The expression field is set to an empty string first if it was Nothing.
    ''' </summary>
    Private Sub CheckNodeSelected(ByVal MyNodes As System.Windows.Forms.TreeNodeCollection)
        Dim MyNode As TreeNode
        Dim MyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim MyMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim MyResult As Boolean
        For Each MyNode In MyNodes
            If MyNode.Checked Then
                If Not MyNode.Tag Is Nothing Then
                    MyResult = True
                    ' Select Case on True runs the first Case whose expression is True. The exact
                    ' GetType comparison means only tags of exactly Member or Measure contribute,
                    ' and any other tag type is ignored.
                    Select Case MyResult
                        Case (MyNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member))
                            MyMember = CType(MyNode.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                            mvarMdxCommand = mvarMdxCommand & MyMember.UniqueName & "|"
                        Case (MyNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure))
                            MyMeasure = CType(MyNode.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                            mvarMdxCommand = mvarMdxCommand & MyMeasure.UniqueName & "|"

                            If MyMeasure.WithMemberExpression <> String.Empty Then
                                If mvarWithMemberExpression Is Nothing Then
                                    mvarWithMemberExpression = String.Empty
                                End If
                                mvarWithMemberExpression = mvarWithMemberExpression & MyMeasure.WithMemberExpression & "|"
                            End If
                    End Select
                End If
            End If
            If MyNode.GetNodeCount(False) > 0 Then
                ' A node whose only child is the placeholder has not been expanded yet. Its real
                ' members were never loaded, so there is nothing checked below it to collect and
                ' the recursion is skipped.
                If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then
                Else
                    CheckNodeSelected(MyNode.Nodes)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uses the same depth-first walk and placeholder skip as CheckNodeSelected, but wraps each
    ''' checked Member or Measure tag in a Parser.ParserObject. Only wrappers reporting
    ''' IsValidObject are added to mvarFilterParserObjects. The list is appended to, not cleared, so
    ''' a caller that wants a fresh set must empty it first.
    ''' </summary>
    Private Sub CheckFilterNodeSelected(ByVal MyNodes As System.Windows.Forms.TreeNodeCollection)
        Dim MyNode As TreeNode
        Dim MyParserObject As Parser.ParserObject
        Dim MyResult As Boolean
        For Each MyNode In MyNodes
            If MyNode.Checked Then
                If Not MyNode.Tag Is Nothing Then
                    MyResult = True
                    Select Case MyResult
                        Case (MyNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member))
                            MyParserObject = New Parser.ParserObject(MyNode.Tag)
                            If MyParserObject.IsValidObject Then
                                mvarFilterParserObjects.Add(MyParserObject)
                            End If
                        Case (MyNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure))
                            MyParserObject = New Parser.ParserObject(MyNode.Tag)
                            If MyParserObject.IsValidObject Then
                                mvarFilterParserObjects.Add(MyParserObject)
                            End If
                    End Select
                End If
            End If
            If MyNode.GetNodeCount(False) > 0 Then
                If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then
                Else
                    CheckFilterNodeSelected(MyNode.Nodes)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the TreeViewControl node at the given client coordinates, but only when the point
    ''' lies inside that node's Bounds rectangle, which is the node's label area. A point on the row
    ''' returned by GetNodeAt yet outside the label gives Nothing.
    ''' </summary>
    Private Function NodeMembersHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.TreeNode
        Dim MyNode As TreeNode
        Dim MyPoint As Point
        Dim MyRect As Rectangle

        MyNode = TreeViewControl.GetNodeAt(x, y)
        If Not MyNode Is Nothing Then
            MyPoint = New Point
            MyPoint.X = x
            MyPoint.Y = y
            MyRect = MyNode.Bounds
            If MyRect.Contains(MyPoint) Then
                Return MyNode
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Performs the same bounds-restricted hit test as NodeMembersHitTest, but against
    ''' TreeViewDimensions.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.TreeNode
        Dim MyNode As TreeNode
        Dim MyPoint As Point
        Dim MyRect As Rectangle

        MyNode = TreeViewDimensions.GetNodeAt(x, y)
        If Not MyNode Is Nothing Then
            MyPoint = New Point
            MyPoint.X = x
            MyPoint.Y = y
            MyRect = MyNode.Bounds
            If MyRect.Contains(MyPoint) Then
                Return MyNode
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Recolours mvarSelectedNode to look selected: the system highlight colours while the given
    ''' tree has focus, the control background otherwise. In the unfocused case the text colour is
    ''' taken from TreeViewControl whichever tree is passed in. Nothing happens when no node is
    ''' stored.
    ''' </summary>
    Private Sub PaintSelectedNode(ByRef MyTreeView As TreeView)
        Dim MyColor As Color
        Dim MyForeColor As Color

        If MyTreeView.Focused Then
            MyColor = SystemColors.Highlight
            MyForeColor = SystemColors.HighlightText
        Else
            MyColor = SystemColors.Control
            MyForeColor = TreeViewControl.ForeColor
        End If
        If Not mvarSelectedNode Is Nothing Then
            With mvarSelectedNode
                .BackColor = MyColor
                .ForeColor = MyForeColor
            End With
        End If
    End Sub
    ''' <summary>
    ''' Loads the real children of an expanded node whose Tag is a Level or a Member. Each child
    ''' becomes a node tagged with its Member, shown with the calculated-member icon when
    ''' MemberExpression is non-empty. A child whose MemberChildrenCardinality is above zero gets a
    ''' placeholder node, so it can be expanded and loaded the same way later.
    ''' </summary>
    Private Sub AddMembers(ByVal ParentNode As TreeNode)
        Dim MyLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim MyMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim MyNewNode As TreeNode
        Dim MyMembers As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        Dim MyDummyNode As TreeNode
        Dim MyParentMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim MyParentNode As TreeNode
        Dim MyChildren As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        Dim MyChildNode As TreeNode
        Dim MyChildMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim MyType As String

        If ParentNode Is Nothing Then
            Exit Sub
        End If
        If ParentNode.Tag Is Nothing Then
            Exit Sub
        End If
        ' The tag type is matched by its full name string, so a Tag of any other type adds no
        ' members and only reaches the empty-node check at the end.
        MyType = ParentNode.Tag.GetType.FullName
        If MyType = "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level" Then
            MyLevel = CType(ParentNode.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
            ' Levels at or above the server's LargeLevelTreshold are fetched through
            ' SelectLevelMembers instead of loading all AdomdMembers. With a threshold of 500, a
            ' level of cardinality 500 takes the SelectLevelMembers path, while 499 loads
            ' directly.
            If MyLevel.Cardinality >= MyLevel.Server.LargeLevelTreshold Then
                MyMembers = SelectLevelMembers(MyLevel)
            Else
                MyMembers = MyLevel.AdomdMembers
            End If
            ' BeginUpdate suspends repainting while possibly many nodes are added, and EndUpdate
            ' below repaints once.
            TreeViewControl.BeginUpdate()
            If Not MyMembers Is Nothing Then
                If MyMembers.Count > 0 Then
                    For Each MyMember In MyMembers
                        If MyMember.MemberExpression = "" Then
                            MyNewNode = New TreeNode(MyMember.MemberCaption, CP3ImageIndex.Member, CP3ImageIndex.Member)
                        Else
                            MyNewNode = New TreeNode(MyMember.MemberCaption, CP3ImageIndex.CalculatedMember, CP3ImageIndex.CalculatedMember)
                        End If
                        MyNewNode.Tag = MyMember
                        ParentNode.Nodes.Add(MyNewNode)
                        If MyMember.MemberChildrenCardinality > 0 Then
                            MyDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
                            MyNewNode.Nodes.Add(MyDummyNode)
                        End If
                    Next
                End If
            End If
            TreeViewControl.EndUpdate()
        ElseIf MyType = "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member" Then
            MyParentMember = CType(ParentNode.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
            ' Both the reported children cardinality and TrueChildCount must exceed the threshold,
            ' using a strict greater-than, before SelectChildMembers is used. With a threshold of
            ' 500, a member with cardinality 800 but a TrueChildCount of 300 loads its children
            ' directly.
            If MyParentMember.MemberChildrenCardinality > MyParentMember.Server.LargeLevelTreshold Then
                If MyParentMember.TrueChildCount > MyParentMember.Server.LargeLevelTreshold Then
                    MyChildren = SelectChildMembers(MyParentMember)
                Else
                    MyChildren = MyParentMember.AdomdChildren
                End If
            Else
                MyChildren = MyParentMember.AdomdChildren
            End If
            TreeViewControl.BeginUpdate()
            If Not MyChildren Is Nothing Then
                If MyChildren.Count > 0 Then
                    For Each MyChildMember In MyChildren
                        If MyChildMember.MemberExpression = "" Then
                            MyParentNode = New TreeNode(MyChildMember.MemberCaption, CP3ImageIndex.Member, CP3ImageIndex.Member)
                        Else
                            MyParentNode = New TreeNode(MyChildMember.MemberCaption, CP3ImageIndex.CalculatedMember, CP3ImageIndex.CalculatedMember)
                        End If
                        MyParentNode.Tag = MyChildMember
                        ParentNode.Nodes.Add(MyParentNode)
                        If MyChildMember.MemberChildrenCardinality > 0 Then
                            MyChildNode = New TreeNode(DUMMY_NODE_CAPTION)
                            MyParentNode.Nodes.Add(MyChildNode)
                        End If
                    Next
                End If
            End If
            TreeViewControl.EndUpdate()
        End If
        ' When nothing was added, a placeholder is put back so the node keeps its expand glyph
        ' rather than appearing as a leaf.
        If ParentNode.GetNodeCount(False) = 0 Then
            MyDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
            ParentNode.Nodes.Add(MyDummyNode)
        End If
    End Sub
    ''' <summary>
    ''' Decides whether the dialog's current selection is usable. In member mode, a checked root
    ''' counts on its own unless its Tag is a Heirarchy; otherwise some descendant of the first root
    ''' must be checked. In level mode only descendants of TreeViewLevel's first root count. Empty
    ''' trees, childless roots and the Case Else path all end with False, the Boolean default when
    ''' no value is returned.
    ''' </summary>
    Private Function GetButtonStatus() As Boolean
        Dim MyRootNode As TreeNode

        Select Case True
            Case (RadioButtonMember.Checked)
                If TreeViewControl.GetNodeCount(False) = 0 Then
                    Return False
                Else
                    MyRootNode = TreeViewControl.Nodes.Item(0)
                    If MyRootNode.Checked Then
                        If MyRootNode.Tag Is Nothing Then
                            Return True
                        Else
                            If Not MyRootNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                Return True
                            End If
                        End If
                    End If
                    If MyRootNode.GetNodeCount(False) = 0 Then
                        Return False
                    Else
                        ' The flag is cleared before the walk because CheckNodeSelected only ever
                        ' sets it to True.
                        mvarIsNodeChecked = False
                        CheckNodeSelected(MyRootNode)
                        Return mvarIsNodeChecked
                    End If
                End If
            Case (RadioButtonLevel.Checked)
                If TreeViewLevel.GetNodeCount(False) = 0 Then
                    Return False
                Else
                    MyRootNode = TreeViewLevel.Nodes.Item(0)
                    If MyRootNode.GetNodeCount(False) = 0 Then
                        Return False
                    Else
                        mvarIsNodeChecked = False
                        CheckNodeSelected(MyRootNode)
                        Return mvarIsNodeChecked
                    End If
                End If
            Case Else
        End Select
    End Function
    ''' <summary>
    ''' Rebuilds the header image list from the embedded resource named AddCubeDimension32.ico at 32
    ''' by 32 pixels and 32-bit colour depth, then shows its first image on the top panel. The Clear
    ''' call comes first so that index 0 is this icon. GetManifestResourceStream returns Nothing
    ''' when the resource is missing, and the Icon constructor then fails. The icon and stream are
    ''' disposed once AddFromImage has returned.
    ''' </summary>
    Private Sub PrepareHeaderIcons()
        Dim MyAssembly As System.Reflection.Assembly
        Dim MyIcon As System.Drawing.Icon
        Dim MyIconStream As System.IO.Stream

        ImageListHeader.Images.Clear()
        ImageListHeader.ColorDepth = ColorDepth.Depth32Bit
        ImageListHeader.ImageSize = New System.Drawing.Size(32, 32)
        MyAssembly = System.Reflection.Assembly.GetExecutingAssembly
        MyIconStream = MyAssembly.GetManifestResourceStream("AddCubeDimension32.ico")
        MyIcon = New System.Drawing.Icon(MyIconStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(MyIcon, ImageListHeader)
        MyIcon.Dispose()
        MyIconStream.Dispose()

        CType(PanelTop, GarroTix.Controls.ControlBase.SuperPanel).Image = ImageListHeader.Images.Item(0)
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' Marks the dialog as not accepted and hides it. Hiding rather than closing leaves the form
    ''' instance in place for the code that showed it.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Opens the dialog's help topic in Croatian when the localization culture is hr-HR, and in
    ''' English for the invariant culture (empty name), any other culture or no culture set. Any
    ''' exception raised while showing help is caught and ignored, so it does not reach the user.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            If Not My.Resources.CubePlayerLocalization.Culture Is Nothing Then
                Dim MyName As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                Select Case MyName
                    Case "hr-HR"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.enumDialogSelectDimension, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.enumCroatian)
                        Return
                    Case ""
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.enumDialogSelectDimension, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.enumEnglish)
                        Return
                End Select
            End If
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.enumDialogSelectDimension, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.enumEnglish)
        Catch MyException As Exception
        End Try
    End Sub
#End Region

End Class
End Namespace
