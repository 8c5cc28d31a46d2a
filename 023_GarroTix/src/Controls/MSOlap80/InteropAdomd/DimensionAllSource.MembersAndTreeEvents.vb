' Builds an OLAP browser tree lazily. Each expandable node first gets a single "_Dummy_node_"
' child, and OnTreeViewBeforeExpand swaps that placeholder for real children through AddMembers.
' Levels and members whose cardinality reaches the server's LargeLevelTreshold get their members
' from a search dialog rather than a full fetch, and the dialog's search settings are carried
' across calls in Last* fields. Mouse handlers take tooltips, drag data and selection from each
' node's Tag object. SelectedLanguage picks a culture and ResetLocalization applies it to the
' resource lookups. RefreshOlapElement rebuilds one node's children according to the type of its
' Tag.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Common.Tooltips
Imports System.Globalization
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class DimensionAllSource
    Inherits DimensionSource
Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region " Variables "




#End Region

#Region " Select Members "

    ''' <summary>
    ''' Seeds the dialog with the search settings left by the previous call, shows it modally, then
    ''' copies them back. The result is Nothing when the dialog is not confirmed. It is an empty
    ''' collection, after a message and with StartNewSearch set, when the dialog is confirmed but
    ''' finds no matches. StartMember is passed ByRef but never reassigned here.
    ''' </summary>
    Protected Overridable Function SelectChildMembers(ByRef StartMember As Member) As Members
        Dim DialogSelectMember As DialogSelectMembersWarning
        Dim ReturnedMembers As Members = Nothing
        DialogSelectMember = New DialogSelectMembersWarning(StartMember, "Designer")
        DialogSelectMember.ImageList16 = ImageList16
        DialogSelectMember.ImageList16Olap = ImageList16Olap
        DialogSelectMember.SetButtonIcons()
        DialogSelectMember.LastEndsWith = LastEndsWith
        DialogSelectMember.LastStartsWith = LastStartsWith
        DialogSelectMember.LastContains = LastContains
        DialogSelectMember.LastRestriction = LastSearchString
        DialogSelectMember.LastReturnedMembersNumber = LastReturnedMemberNumber
        DialogSelectMember.LastRadioButton = LastRadioButton
        DialogSelectMember.LastExcelLoadFromExcel = LastExcelLoadFromExcelDialogFind

        DialogSelectMember.LastFileLoadFromExcel = LastFileLoadFromExcelDialogFind

        DialogSelectMember.LastFolderLoadFromExcel = LastFolderLoadFromExcelDialogFind

        ' Every Last* value is assigned before InitializeDialog and ShowDialog run, so the dialog
        ' opens on the previous search.
        DialogSelectMember.InitializeDialog()

        DialogSelectMember.ShowDialog(Me)
        ' The settings are copied back before DialogOk is checked. A cancelled search therefore
        ' still keeps what the user typed for the next opening.
        LastEndsWith = DialogSelectMember.LastEndsWith
        LastStartsWith = DialogSelectMember.LastStartsWith
        LastContains = DialogSelectMember.LastContains
        LastReturnedMemberNumber = DialogSelectMember.LastReturnedMembersNumber
        LastRadioButton = DialogSelectMember.LastRadioButton
        LastSearchString = DialogSelectMember.LastRestriction

        LastExcelLoadFromExcelDialogFind = DialogSelectMember.LastExcelLoadFromExcel

        LastFileLoadFromExcelDialogFind = DialogSelectMember.LastFileLoadFromExcel

        LastFolderLoadFromExcelDialogFind = DialogSelectMember.LastFolderLoadFromExcel
        BringToFront()
        If DialogSelectMember.DialogOk Then
            ReturnedMembers = DialogSelectMember.Members
            MdxSearch = DialogSelectMember.MdxSearch
            ' A Nothing result is passed through silently. Only a confirmed, empty result triggers
            ' the message and flags a new search.
            If Not ReturnedMembers Is Nothing AndAlso ReturnedMembers.Count <= 0 Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00008_NO_MEMBERS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                StartNewSearch = True

            End If
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' explicitly once its results have been read.
        DialogSelectMember.Close()
        DialogSelectMember.Dispose()
        DialogSelectMember = Nothing
        Return ReturnedMembers
    End Function


    ''' <summary>
    ''' Fills a level node with its members. Suppose the threshold is 1000: a cardinality of 1000
    ''' goes through SelectLevelMembers with an empty restriction, while 999 takes MyLevel.Members
    ''' in full. Existing children, including a placeholder, are cleared only when a non-empty list
    ''' comes back. A Nothing or empty result leaves the node as it was.
    ''' </summary>
    Protected Overridable Sub AddLevelMembers(ByVal MyLevel As Level, ByVal myNode As TreeNode)
        Dim myMember As Member, DummyNode As TreeNode
        Dim myMembersNode As TreeNode, myMemberPropertiesNode As TreeNode
        Dim myMembers As Members, myMemberProperties As MemberProperties
        Dim myMemberChildren As Members
        If MyLevel.Cardinality >= MyLevel.Server.LargeLevelTreshold Then
            myMembers = SelectLevelMembers(MyLevel, "")
        Else
            myMembers = MyLevel.Members
        End If

        ' BeginUpdate and EndUpdate wrap the whole rebuild, so the tree repaints once rather than
        ' after every added node.
        TreeViewControl.BeginUpdate()

        If Not myMembers Is Nothing Then
            If myMembers.Count > 0 Then
                myNode.Nodes.Clear()

                For Each myMember In myMembers

                    myMembersNode = New TreeNode(myMember.MemberCaption)

                    myMembersNode.Tag = myMember

                    ' Each member node gets a "Member Properties" child tagged with a
                    ' MemberProperties object. That child holds only a placeholder, so the
                    ' properties are loaded when it is first expanded.
                    myMemberProperties = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberProperties(myMember)
                    myMemberPropertiesNode = New TreeNode("Member Properties")
                    myMemberPropertiesNode.Tag = myMemberProperties

                    ' The placeholder makes the node show an expand sign. OnTreeViewBeforeExpand
                    ' recognises it only by this exact text, so the text must match there.
                    DummyNode = New TreeNode("_Dummy_node_")
                    myMemberPropertiesNode.Nodes.Add(DummyNode)
                    myMembersNode.Nodes.Add(myMemberPropertiesNode)

                    ' A "Members" child is added only when the member has children. A member with
                    ' zero children ends up with just its properties node.
                    If myMember.MemberChildrenCardinality > 0 Then
                        ' The child collection is built from the level being listed plus the
                        ' member, and it stays unloaded until its node is expanded.
                        myMemberChildren = New Members(MyLevel, myMember)
                        myMemberPropertiesNode = New TreeNode("Members")
                        myMemberPropertiesNode.Tag = myMemberChildren

                        DummyNode = New TreeNode("_Dummy_node_")
                        myMemberPropertiesNode.Nodes.Add(DummyNode)
                        myMembersNode.Nodes.Add(myMemberPropertiesNode)
                    End If

                    myNode.Nodes.Add(myMembersNode)
                Next

            End If
        End If

        TreeViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Works like AddLevelMembers, but for one member's children. The threshold is compared with
    ''' MemberChildrenCardinality, and large sets go through SelectChildMembers. A cancelled dialog
    ''' returns Nothing, so the node keeps its current children.
    ''' </summary>
    Protected Overridable Sub AddChildMembers(ByVal MyParentMember As Member, ByVal myNode As TreeNode)
        Dim myMember As Member, DummyNode As TreeNode
        Dim myMembersNode As TreeNode, myMemberPropertiesNode As TreeNode
        Dim myMembers As Members, myMemberProperties As MemberProperties
        Dim myMemberChildren As Members
        If MyParentMember.MemberChildrenCardinality >= MyParentMember.Server.LargeLevelTreshold Then
            myMembers = SelectChildMembers(MyParentMember)
        Else
            myMembers = MyParentMember.Children
        End If

        TreeViewControl.BeginUpdate()

        If Not myMembers Is Nothing AndAlso myMembers.Count > 0 Then

            myNode.Nodes.Clear()

            For Each myMember In myMembers

                myMembersNode = New TreeNode(myMember.MemberCaption)

                myMembersNode.Tag = myMember

                myMemberProperties = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberProperties(myMember)
                myMemberPropertiesNode = New TreeNode("Member Properties")
                myMemberPropertiesNode.Tag = myMemberProperties

                DummyNode = New TreeNode("_Dummy_node_")
                myMemberPropertiesNode.Nodes.Add(DummyNode)
                myMembersNode.Nodes.Add(myMemberPropertiesNode)

                If myMember.MemberChildrenCardinality > 0 Then
                    ' The parent's Level is passed along with the child member. This mirrors
                    ' AddLevelMembers, which passes the level it is listing.
                    myMemberChildren = New Members(MyParentMember.Level, myMember)
                    myMemberPropertiesNode = New TreeNode("Members")
                    myMemberPropertiesNode.Tag = myMemberChildren

                    DummyNode = New TreeNode("_Dummy_node_")
                    myMemberPropertiesNode.Nodes.Add(DummyNode)
                    myMembersNode.Nodes.Add(myMemberPropertiesNode)
                End If

                myNode.Nodes.Add(myMembersNode)
            Next

        End If

        TreeViewControl.EndUpdate()

    End Sub

#End Region

#Region " Events "

    Public Property ToolTipIndent() As Integer
        Get
            Return mvarToolTipIndent
        End Get
        Set(ByVal value As Integer)
            mvarToolTipIndent = value
        End Set
    End Property

    ''' <summary>
    ''' Loads children only when the node's sole child is the placeholder. Nodes that are already
    ''' filled expand without reloading.
    ''' </summary>
    Protected Overrides Sub OnTreeViewBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        Dim MyNode As TreeNode
        MyNode = e.Node
        If MyNode Is Nothing Then Exit Sub
        If (MyNode.GetNodeCount(False) <> 1) OrElse (MyNode.Nodes(0).Text <> "_Dummy_node_") Then Exit Sub

        MyNode.Nodes.Clear()
        AddMembers(MyNode)
        ' When AddMembers adds nothing, the placeholder is restored. The node keeps its expand
        ' sign and is tried again on the next expansion.
        If MyNode.GetNodeCount(False) = 0 Then MyNode.Nodes.Add(New TreeNode("_Dummy_node_"))

    End Sub

    ''' <summary>
    ''' If loading left only the placeholder, the node is collapsed again so the placeholder is
    ''' never shown as an item.
    ''' </summary>
    Protected Overrides Sub OnTreeViewAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Dim MyNode As TreeNode
        MyNode = e.Node
        MyNode = e.Node
        If MyNode Is Nothing Then Exit Sub
        If (MyNode.GetNodeCount(False) = 1) AndAlso (MyNode.Nodes(0).Text = "_Dummy_node_") Then
            MyNode.Collapse()
        End If
    End Sub

    ''' <summary>
    ''' The control's own Tag stores the last mouse position as a Point, which filters out MouseMove
    ''' events that repeat at the same spot. On the very first call Tag is Nothing, so the last
    ''' position counts as (0,0), and a first move reported at (0,0) exits here too.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim LastPointX As Integer = 0
        Dim LastPointY As Integer = 0

        Dim ToolTipText As String, NodeText As String
        Dim MyNode As TreeNode

        If Not Me.Tag Is Nothing Then

            LastPointX = CType(Me.Tag, Point).X
            LastPointY = CType(Me.Tag, Point).Y
        End If

        Me.Tag = New Point(e.X, e.Y)

        If LastPointX = e.X AndAlso LastPointY = e.Y Then Exit Sub

        ' The ShowToolTip switch is checked only when a tooltip object exists. When switched off,
        ' the text is cleared so a stale tooltip does not linger.
        If Not mvarTooltip Is Nothing Then
            If Not ShowToolTip Then
                mvarTooltip.ToolTipText = ""
                Exit Sub
            End If
        End If

        ToolTipText = ""
        NodeText = ""
        MyNode = NodeHitTest(e.X, e.Y)

        If MyNode Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        NodeText = MyNode.Text

        ' A node without a Tag, such as a placeholder or a "Member Properties" label before
        ' loading, gets no tooltip.
        If MyNode.Tag Is Nothing Then
            mvarTooltip.ToolTipText = ""
            MyNode.ToolTipText = ""
            Exit Sub
        End If

        ' Select Case True runs the first case whose condition holds. GetType Is compares exact
        ' runtime types, so an object of a derived type matches no case and ToolTipText stays
        ' empty. Any exception thrown by ShortTooltip also leaves the text empty.
        Try
            Select Case True

                Case MyNode.Tag.GetType Is GetType(Member)
                    ToolTipText = CType(MyNode.Tag, Member).ShortTooltip

                Case MyNode.Tag.GetType Is GetType(Level)
                    ToolTipText = CType(MyNode.Tag, Level).ShortTooltip

                Case MyNode.Tag.GetType Is GetType(Measure)

                    ToolTipText = CType(MyNode.Tag, Measure).ShortTooltip
                Case MyNode.Tag.GetType Is GetType(Server)
                    ToolTipText = CType(MyNode.Tag, Server).ShortTooltip
                Case MyNode.Tag.GetType Is GetType(Database)
                    ToolTipText = CType(MyNode.Tag, Database).ShortTooltip
                Case MyNode.Tag.GetType Is GetType(Cube)
                    ToolTipText = CType(MyNode.Tag, Cube).ShortTooltip
                Case MyNode.Tag.GetType Is GetType(Dimension)
                    ToolTipText = CType(MyNode.Tag, Dimension).ShortTooltip

                Case MyNode.Tag.GetType Is GetType(Heirarchy)
                    ToolTipText = CType(MyNode.Tag, Heirarchy).ShortTooltip

                Case MyNode.Tag.GetType Is GetType(CPMeasureGroup)
                    ToolTipText = CType(MyNode.Tag, CPMeasureGroup).ShortTooltip

                Case MyNode.Tag.GetType Is GetType(MeasureDisplayFolder)
                    ToolTipText = CType(MyNode.Tag, MeasureDisplayFolder).ShortTooltip

                Case MyNode.Tag.GetType Is GetType(HierarchyGroup)
                    ToolTipText = CType(MyNode.Tag, HierarchyGroup).ShortTooltip

                    'KPIs------------------------------
                Case MyNode.Tag.GetType Is GetType(KPIs)
                    ToolTipText = CType(MyNode.Tag, KPIs).ShortTooltip
                Case MyNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPI)
                    ToolTipText = CType(MyNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPI).ShortTooltip
                Case MyNode.Tag.GetType Is GetType(KPIGroup)
                    ToolTipText = CType(MyNode.Tag, KPIGroup).ShortTooltip

                Case MyNode.Tag.GetType Is GetType(LocalCalculatedMember)
                    ToolTipText = CType(MyNode.Tag, LocalCalculatedMember).ShortTooltip
                Case MyNode.Tag.GetType Is GetType(LocalCalculatedSet)
                    ToolTipText = CType(MyNode.Tag, LocalCalculatedSet).ShortTooltip

                Case MyNode.Tag.GetType Is GetType(NamedSetGroup)
                    ToolTipText = CType(MyNode.Tag, NamedSetGroup).ShortTooltip

                Case MyNode.Tag.GetType Is GetType(NamedSet)
                    ToolTipText = CType(MyNode.Tag, NamedSet).ShortTooltip

            End Select
        Catch ex As Exception
            ToolTipText = ""

        End Try

        ' The same three delays are set on every move that gets this far: 2000 for auto-pop, 500
        ' initial and 4000 reshow.
        mvarTooltip.DelayTime(Win32APIHelper.DELAYTIMECONSTANTS.TTDT_AUTOPOP) = 2000 ' AutoPopDelay
        mvarTooltip.DelayTime(Win32APIHelper.DELAYTIMECONSTANTS.TTDT_INITIAL) = 500
        mvarTooltip.DelayTime(Win32APIHelper.DELAYTIMECONSTANTS.TTDT_RESHOW) = 4000

        ' Against a cropped tooltip, a changed text is first cleared and the delays set again before the
        ' new text goes in.

        If ToolTipText <> mvarTooltip.ToolTipText Then
            mvarTooltip.ToolTipText = ""
            mvarTooltip.DelayTime(Win32APIHelper.DELAYTIMECONSTANTS.TTDT_AUTOPOP) = 2000 ' AutoPopDelay
            mvarTooltip.DelayTime(Win32APIHelper.DELAYTIMECONSTANTS.TTDT_INITIAL) = 500
            mvarTooltip.DelayTime(Win32APIHelper.DELAYTIMECONSTANTS.TTDT_RESHOW) = 4000
            mvarTooltip.ToolTipText = ToolTipText
        End If

    End Sub

    ''' <summary>
    ''' Starts a copy drag with the left button when dragging is enabled. Only tags whose exact type
    ''' is Dimension, Heirarchy, Level, Member, Measure or LocalCalculatedMember can be dragged.
    ''' </summary>
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        Dim ddEffects As DragDropEffects, DataObj As DataObject
        Dim DragObject As Object
        Dim MyNode As TreeNode
        Dim myDataType As Type

        If mvarAllowDrag = False Then Exit Sub
        If Not e.Button = MouseButtons.Left Then Exit Sub
        If Not e.Item.GetType Is GetType(TreeNode) Then Exit Sub
        MyNode = e.Item
        DragObject = MyNode.Tag
        If DragObject Is Nothing Then Exit Sub


        myDataType = DragObject.GetType

        Select Case True
            ' The empty case bodies let the allowed types fall through to the drag code below.
            ' Case Else ends the method for every other type.
            Case myDataType Is GetType(Dimension)

            Case myDataType Is GetType(Heirarchy)

            Case myDataType Is GetType(Level)

            Case myDataType Is GetType(Member)

            Case myDataType Is GetType(Measure)

            Case myDataType Is GetType(LocalCalculatedMember)
            Case Else
                Exit Sub
        End Select

        DataObj = New DataObject
        ddEffects = DragDropEffects.Copy

        ' The data is stored under its own runtime type as the format, so a drop target must ask
        ' for that same Type to get the object back.
        DataObj.SetData(myDataType, DragObject)
        TreeViewControl.DoDragDrop(DataObj, ddEffects)

    End Sub


    ''' <summary>
    ''' First restores the default colours of the previously highlighted node and forgets it. Only a
    ''' hit node with a Tag becomes both the tree's SelectedNode and mvarSelectedNode.
    ''' PaintSelectedNode runs on every path after the reset, including clicks on empty space or on
    ''' untagged nodes.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyNode As TreeNode, MyTag As Object

        If mvarAllowMouseDown = False Then Exit Sub

        If Not mvarSelectedNode Is Nothing Then
            mvarSelectedNode.BackColor = TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If

        MyNode = NodeHitTest(e.X, e.Y)
        If MyNode Is Nothing Then

            PaintSelectedNode()

            Exit Sub
        End If

        MyTag = MyNode.Tag

        If MyTag Is Nothing Then
            PaintSelectedNode()
            Exit Sub
        End If

        TreeViewControl.SelectedNode = MyNode
        mvarSelectedNode = MyNode

        PaintSelectedNode()


    End Sub


    ''' <summary>
    ''' Beyond the mvarAllowMouseDown check, mouse-up does nothing here.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If mvarAllowMouseDown = False Then Exit Sub

    End Sub

#End Region

#Region " Localization "

    ''' <summary>
    ''' When no culture is set yet, the CurrentCulture assignment is immediately replaced by the
    ''' culture created on the next line. Whatever culture is held is then given to the resource
    ''' class, so later lookups such as the no-members message use it.
    ''' </summary>
    Public Overridable Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        If mvarCulture Is Nothing Then
            mvarCulture = CultureInfo.CurrentCulture
            mvarCulture = CultureInfo.CreateSpecificCulture("")
        End If

        My.Resources.CubePlayerLocalization.Culture = mvarCulture

    End Sub

    ''' <summary>
    ''' Setting the same value again does nothing. The setter only changes mvarCulture and never
    ''' touches the resource class, so the new language reaches resource lookups once
    ''' ResetLocalization runs.
    ''' </summary>
    Public Overridable Property SelectedLanguage() As LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As LanguageEnum)
            If mvarSelectedLanguage = value Then Exit Property
            mvarSelectedLanguage = value
            If mvarCulture Is Nothing Then
                mvarCulture = CultureInfo.CurrentCulture
                mvarCulture = CultureInfo.CreateSpecificCulture("")
            End If


            ' English, Croatian, French, German and Spanish each map to a culture. Any other
            ' LanguageEnum value keeps the culture already held.
            Select Case mvarSelectedLanguage
                Case LanguageEnum.English
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                Case LanguageEnum.Croatian
                    mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                Case LanguageEnum.French
                    mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                Case LanguageEnum.German
                    mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                Case LanguageEnum.Spanish
                    mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
            End Select


        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Rebuilds the children of one node according to its Tag type, but only while a cube is
    ''' loaded. Cube, Dimension, Heirarchy and Level tags are rebuilt. The other listed types match
    ''' a case with no body and leave the node unchanged.
    ''' </summary>
    Public Sub RefreshOlapElement(ByRef MyNode As TreeNode)

        Dim MyDimension As Dimension, MyHeirarchy As Heirarchy, MyLevel As Level, DummyNode As TreeNode
        If MyNode.Tag Is Nothing Then Exit Sub

        If mvarCube Is Nothing Then Exit Sub

        Select Case True
            Case MyNode.Tag.GetType Is GetType(Server)
            Case MyNode.Tag.GetType Is GetType(Database)

            ' Every display mode lists dimensions, so a cube node always gets its dimensions back
            ' after the clear.
            Case MyNode.Tag.GetType Is GetType(Cube)

                MyNode.Nodes.Clear()
                ' Every display mode lists dimensions. KPIs are added only in KPIs mode, and only
                ' when the server type is not MSOLAPServer_2000, which has none.
                Select Case mvarDisplayMode
                    Case DisplayModeEnum.All
                        AddDimensions(MyNode)
                    Case DisplayModeEnum.KPIs
                        AddDimensions(MyNode)
                        If mvarCube.ServerType <> OlapServerType.MSOLAPServer_2000 Then
                            AddKPIs(MyNode)
                        End If
                    Case DisplayModeEnum.Standard
                        AddDimensions(MyNode)
                    Case DisplayModeEnum.Measures
                        AddDimensions(MyNode)
                    Case DisplayModeEnum.NamedSets
                        AddDimensions(MyNode)

                End Select


            ' The dimension kind decides which server types get any children. For example, a time
            ' dimension on a MONDRIAN server matches no time-dimension case and is left empty.
            Case MyNode.Tag.GetType Is GetType(Dimension)
                MyDimension = MyNode.Tag
                If MyDimension Is Nothing Then Exit Sub
                MyNode.Nodes.Clear()
                ' Children depend on the dimension kind and server type. ESSBASE uses
                ' hierarchy groups, or measure groups for the measure dimension. A dimension with
                ' no hierarchies, or a server type not listed, stays empty after the clear.
                If MyDimension.IsStandardDimension Then
                    ' Standard dimensions on MSOLAPServer_2005, MSOLAPServer_2000, MONDRIAN and
                    ' ORACLE all get plain hierarchies.
                    Select Case MyDimension.ServerType
                        Case OlapServerType.MSOLAPServer_2005
                            If MyDimension.Heirarchies.Count > 0 Then AddHierarchies(MyNode)
                        Case OlapServerType.MSOLAPServer_2000
                            If MyDimension.Heirarchies.Count > 0 Then AddHierarchies(MyNode)
                        Case OlapServerType.MONDRIAN
                            If MyDimension.Heirarchies.Count > 0 Then AddHierarchies(MyNode)
                        Case OlapServerType.ORACLE
                            If MyDimension.Heirarchies.Count > 0 Then AddHierarchies(MyNode)
                        Case OlapServerType.ESSBASE
                            If MyDimension.Heirarchies.Count > 0 Then AddHierarchyGroups(MyNode)

                    End Select
                    ' Exit Sub here and after the time branch ends the method directly. The
                    ' measure branch reaches End Select by itself.
                    Exit Sub
                ElseIf MyDimension.IsTimeDimension Then
                    Select Case MyDimension.ServerType
                        Case OlapServerType.MSOLAPServer_2005
                            If MyDimension.Heirarchies.Count > 0 Then AddHierarchies(MyNode)
                        Case OlapServerType.ESSBASE
                            If MyDimension.Heirarchies.Count > 0 Then AddHierarchyGroups(MyNode)
                    End Select
                    Exit Sub
                ElseIf MyDimension.IsMeasureDimension Then
                    Select Case MyDimension.ServerType
                        Case OlapServerType.MSOLAPServer_2005
                            If MyDimension.Heirarchies.Count > 0 Then AddHierarchies(MyNode)
                        Case OlapServerType.ESSBASE
                            If MyDimension.Heirarchies.Count > 0 Then AddMeasureGroups(MyNode)
                    End Select

                End If
            Case MyNode.Tag.GetType Is GetType(Heirarchy)
                MyHeirarchy = MyNode.Tag
                If MyHeirarchy Is Nothing Then Exit Sub
                ' A hierarchy node is cleared and refilled with its levels.
                MyNode.Nodes.Clear()
                AddLevels(MyNode)
            Case MyNode.Tag.GetType Is GetType(Level)
                MyLevel = MyNode.Tag
                If MyLevel Is Nothing Then Exit Sub
                ' After Clear the node count is zero, so the placeholder is always added. The
                ' level's members are therefore reloaded through OnTreeViewBeforeExpand when the
                ' node is next expanded.
                MyNode.Nodes.Clear()
                If MyNode.GetNodeCount(False) = 0 Then
                    DummyNode = New TreeNode("_Dummy_node_")
                    MyNode.Nodes.Add(DummyNode)
                End If
            Case MyNode.Tag.GetType Is GetType(Member)
            Case MyNode.Tag.GetType Is GetType(CPMeasureGroup)
            Case MyNode.Tag.GetType Is GetType(KPIs)
            Case MyNode.Tag.GetType Is GetType(KPIGroup)
            Case MyNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPI)
        End Select

    End Sub

#End Region


End Class
End Namespace
