' Lets the user pick members from the header cells of a static query result grid, for either its
' row axis or its column axis, and turns the checked members into pipe-delimited entry strings.
' The constructor stores the result and grid source and enables only the tree for the chosen axis.
' IntialiseControlState then reads header cells through GetDimensionMembers and builds one
' hierarchy node per header column or row, with member nodes under it. Check changes cascade down
' and up the tree and drive UpdateButtonStatus. OK writes the per-hierarchy lists into the public
' list properties and hides the form, so the caller reads results afterwards.
Imports GarroTix.Strings

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd


Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogOrganizeAllDimensionMembersColorsStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Public Methods"
    ''' <summary>
    ''' Stores the result and the grid source by reference and fixes the axis from bColumns.
    ''' IntialiseControlState later reads both fields, so neither may be Nothing when the trees are
    ''' filled. The constructor does not fill the trees itself.
    ''' </summary>
    Public Sub New(ByRef MyQueryStaticResult As QueryStaticResult, _
                    Optional ByVal bColumns As Boolean = False, _
                    Optional ByVal ActiveCPSource As CubePlayerStaticReportTableSource = Nothing)

        ' This call is required by the designer.
        InitializeComponent()

        mvarQueryStaticResult = MyQueryStaticResult
        mvarActiveCPSource = ActiveCPSource

        ' Add any initialization after the InitializeComponent() call.
        KeyPreview = True
        ' ISItColumns decides which tree is enabled, which axis GetDimensionMembers reads, which
        ' tree GetButtonStatus inspects and which root gets checked on load.
        ISItColumns = bColumns
        mvarSelectedNode = Nothing
        mvarMdxCommand = ""

        If ISItColumns = False Then
            SPColumns.Enabled = False
            tvColumnMembers.Enabled = False
            SPRows.Enabled = True
            tvRowMembers.Enabled = True
        Else

            SPColumns.Enabled = True
            tvColumnMembers.Enabled = True
            SPRows.Enabled = False
            tvRowMembers.Enabled = False
        End If

        ' Any exception while applying localized captions is ignored, and construction goes on to
        ' InitColors.
        Try

            Me.Text = My.Resources.CubePlayerLocalization.Z0018_DIALOG_SELECT_MEMBER_FOR_COLORS
            Me.ButtonCancel1.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk1.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
            Me.TSMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
            Me.TSMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN

            ' Help and the move buttons start hidden and disabled. UpdateButtonStatus may later
            ' set the move buttons' Enabled state, but nothing shown makes them visible again.
            Me.ButtonHelp.Visible = False
            Me.ButtonHelp.Enabled = False

            Me.TSMoveDown.Enabled = False
            Me.TSMoveDown.Visible = False
            Me.TSMoveUp.Enabled = False
            Me.TSMoveUp.Visible = False

            ' The If below sets SPColumns again, so a column-axis dialog still ends with SPColumns
            ' enabled.
            Me.SPColumns.Enabled = False

            If ISItColumns = False Then
                SPColumns.Enabled = False
                tvColumnMembers.Enabled = False
                SPRows.Enabled = True
                tvRowMembers.Enabled = True
            Else

                SPColumns.Enabled = True
                tvColumnMembers.Enabled = True
                SPRows.Enabled = False
                tvRowMembers.Enabled = False
            End If

        Catch ex As Exception

        End Try
        InitColors()


    End Sub
    ''' <summary>
    ''' Matches the ribbon visual style to the exact runtime type of the current ToolStripManager
    ''' renderer. A renderer derived from one of these classes falls to Case Else and gets the blue
    ''' style.
    ''' </summary>
    Public Sub InitColors()
        Try
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    Me.BackColor = Global.System.Drawing.Color.White
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue

            End Select
            ' BackColor ends up White on every path, including the catch, whatever style was
            ' chosen.
            Me.BackColor = Global.System.Drawing.Color.White
        Catch ex As Exception
            Me.BackColor = Global.System.Drawing.Color.White
        End Try
    End Sub
    ''' <summary>
    ''' The same object passed to the constructor. GetDimensionMembers reads its fixed counts, row
    ''' and column counts and hierarchies.
    ''' </summary>
    Public ReadOnly Property QueryStaticTableResult() As QueryStaticResult
        Get
            Return mvarQueryStaticResult
        End Get
    End Property
    ''' <summary>
    ''' True only after OK was clicked. Cancel sets it False, and it stays False if the form is
    ''' closed some other way.
    ''' </summary>
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk1
        End Get
    End Property
    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Sets Checked on every descendant, depth first, to the given value. Because it changes
    ''' Checked from code, AfterCheck fires with TreeViewAction.Unknown and does not cascade again.
    ''' </summary>
    Private Sub CheckAllChildNodes(ByVal MyTreeNode As Windows.Forms.TreeNode, ByVal nodeChecked As Boolean)
        For Each sibNode As TreeNode In MyTreeNode.Nodes
            sibNode.Checked = nodeChecked
            If sibNode.Nodes.Count > 0 Then
                ' If the current node has child nodes, call the CheckAllChildsNodes method recursively
                CheckAllChildNodes(sibNode, nodeChecked)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds one child node per report member under MyRootNode and stores the member in the node's
    ''' Tag. CheckNodeSelected and OnButtonOk1 find members through that Tag. An empty or Nothing
    ''' collection adds nothing.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As QueryStaticReportMembers, ByRef MyHierarchy As QueryStaticReportHierarchy, ByVal MyRootNode As TreeNode)
        Dim myMember As QueryStaticReportMember
        Try
            If MyMembers Is Nothing Then Exit Sub
            If MyMembers.Count <= 0 Then Exit Sub

            ' For a measure hierarchy, every member gets the same icon: 31 when the source's
            ' QueryMeasures has items, otherwise 30.
            If MyHierarchy.IsMeasureHeirarchy = True Then
                Dim myMeasures As QueryMeasures = mvarActiveCPSource.QueryStaticResult.QueryMeasures
                For Each myMember In MyMembers

                    Dim myNode As TreeNode = MyRootNode.Nodes.Add(myMember.MemberCaption)
                    myNode.ImageIndex = 30
                    myNode.SelectedImageIndex = 30
                    If Not myMeasures Is Nothing AndAlso myMeasures.Count > 0 Then
                        myNode.ImageIndex = 31
                        myNode.SelectedImageIndex = 31
                    End If
                    myNode.Tag = myMember

                Next
            Else
                Dim myLocalMembers As LocalCalculatedMembers = Nothing

                For Each myMember In MyMembers
                    Dim myNode As TreeNode = MyRootNode.Nodes.Add(myMember.MemberCaption)
                    myNode.ImageIndex = 33
                    myNode.SelectedImageIndex = 33
                    If Not myLocalMembers Is Nothing AndAlso myLocalMembers.Count > 0 Then
                        If Not myLocalMembers.ItembyUniqueName(myMember.MemberUniqueName) Is Nothing Then
                            myNode.ImageIndex = 34
                            myNode.SelectedImageIndex = 34
                        End If
                    End If
                    myNode.Tag = myMember
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Same tree building as the report-member overload, but for ADOMD members of a server
    ''' hierarchy. The icon here depends on each member's lookup.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As QueryAdomdCellMembers, ByRef MyHierarchy As Heirarchy, ByVal MyRootNode As TreeNode)
        Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member
        Try
            If MyMembers Is Nothing Then Exit Sub

            If MyMembers.Count <= 0 Then Exit Sub


            If MyHierarchy.IsMeasureHierarchy = True Then
                Dim myMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures = MyHierarchy.Cube.Measures
                For Each myMember In MyMembers


                    Dim myNode As TreeNode = MyRootNode.Nodes.Add(myMember.Caption)
                    myNode.ImageIndex = 30
                    myNode.SelectedImageIndex = 30
                    ' A measure found in the cube keeps icon 30 unless its MemberExpression is
                    ' non-empty. A measure not found in the cube gets 31. An empty cube measure
                    ' list leaves every member at 30.
                    If Not myMeasures Is Nothing AndAlso myMeasures.Count > 0 Then
                        If Not myMeasures.ItemByUniqueName(myMember.UniqueName) Is Nothing Then
                            If CType(myMeasures.ItemByUniqueName(myMember.UniqueName), BaseMember).MemberExpression <> "" Then
                                myNode.ImageIndex = 31
                                myNode.SelectedImageIndex = 31
                            End If

                        Else
                            myNode.ImageIndex = 31
                            myNode.SelectedImageIndex = 31
                        End If
                    End If
                    myNode.Tag = myMember

                Next
            Else
                Dim myLocalMembers As LocalCalculatedMembers = Nothing
                ' Members that also appear among the hierarchy's local calculated members get icon
                ' 34 instead of 33.
                If MyHierarchy.IsLocalCalculatedMembersAvailable = True Then
                    myLocalMembers = MyHierarchy.GetLocalCalculatedMembers
                End If

                For Each myMember In MyMembers
                    Dim myNode As TreeNode = MyRootNode.Nodes.Add(myMember.Caption)
                    myNode.ImageIndex = 33
                    myNode.SelectedImageIndex = 33
                    If Not myLocalMembers Is Nothing AndAlso myLocalMembers.Count > 0 Then
                        If Not myLocalMembers.ItembyUniqueName(myMember.UniqueName) Is Nothing Then
                            myNode.ImageIndex = 34
                            myNode.SelectedImageIndex = 34
                        End If

                    End If
                    myNode.Tag = myMember
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Builds the hierarchy node, tagged with the hierarchy so OnButtonOk1 can tell hierarchy nodes
    ''' from member nodes. Icon 11 is used when the dimension and hierarchy unique names differ, and
    ''' icon 6 when they are equal. Input of Nothing returns Nothing.
    ''' </summary>
    Private Function GetHierarchyNode(ByVal MyHeirarchy As QueryStaticReportHierarchy) As TreeNode


        Dim myDimension As Dimension = Nothing
        Dim myRootNode As TreeNode = Nothing

        If Not MyHeirarchy Is Nothing Then
            If MyHeirarchy.DimensionUniqueName <> MyHeirarchy.HierarchyUniqueName Then
                myRootNode = New TreeNode(MyHeirarchy.HierarchyName, 11, 11)
                myRootNode.Tag = MyHeirarchy
            Else

                myRootNode = New TreeNode(MyHeirarchy.HierarchyName, 6, 6)
                myRootNode.Tag = MyHeirarchy
            End If
        End If

        If Not myRootNode Is Nothing Then
            Return myRootNode
        End If

        Return Nothing


    End Function
    ''' <summary>
    ''' Searches depth first for any checked node whose Tag is exactly a QueryStaticReportMember.
    ''' Hierarchy and root nodes never count. mvarIsNodeChecked both carries the answer and stops
    ''' the remaining recursion once it is True. This is why GetButtonStatus must reset it before
    ''' the call.
    ''' </summary>
    Private Sub CheckNodeSelected(ByVal MyTreeNode As TreeNode)
        If mvarIsNodeChecked = True Then Return
        For Each sibNode As TreeNode In MyTreeNode.Nodes
            If Not sibNode.Tag Is Nothing Then
                If GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember) Is sibNode.Tag.GetType Then
                    If sibNode.Checked = True Then
                        mvarIsNodeChecked = True
                        Exit Sub

                    End If
                End If
            End If
            If sibNode.Nodes.Count > 0 Then
                ' If the current node has child nodes, call the CheckAllChildsNodes method recursively
                CheckNodeSelected(sibNode)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns whether the active axis tree has at least one checked member node. Nodes(0) is the
    ''' root built by IntialiseControlState, so this needs that tree to be populated.
    ''' </summary>
    Private Function GetButtonStatus() As Boolean

        Dim MyRootNode As TreeNode

        If ISItColumns = True Then
            MyRootNode = tvColumnMembers.Nodes(0)
        Else
            MyRootNode = tvRowMembers.Nodes(0)

        End If
        mvarIsNodeChecked = False
        CheckNodeSelected(MyRootNode)

        Return mvarIsNodeChecked

    End Function
    ''' <summary>
    ''' Clears Checked on every ancestor up to the root. A parent therefore stays checked only while
    ''' the user has not unchecked any node below it.
    ''' </summary>
    Private Sub UnCheckParentNodes(ByVal ParentNode As TreeNode)
        Try
            Dim MyNode As TreeNode = ParentNode.Parent

            Do Until MyNode Is Nothing
                MyNode.Checked = False

                MyNode = MyNode.Parent
            Loop
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Disables everything first and then re-enables from current state. OK is enabled when
    ''' GetButtonStatus finds a checked member. Move up and move down are enabled only when the
    ''' selected node has a parent and a sibling in that direction. A root node, or no selection,
    ''' leaves both off.
    ''' </summary>
    Private Sub UpdateButtonStatus()

        Try
            Me.TSCreateSet.Enabled = False
            Me.TSMoveDown.Enabled = False
            Me.TSMoveUp.Enabled = False

            Me.ButtonOk1.Enabled = False

            Me.ButtonOk1.Enabled = GetButtonStatus()

            If Not mvarSelectedNode Is Nothing AndAlso Not mvarSelectedNode.Parent Is Nothing Then
                Me.TSMoveDown.Enabled = Not mvarSelectedNode.NextNode Is Nothing
                Me.TSMoveUp.Enabled = Not mvarSelectedNode.PrevNode Is Nothing
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Collects member headers from the grid source's user data. The result holds one
    ''' QueryStaticReportMembers per header column (row axis) or per header row (column axis). Only
    ''' the axis matching ISItColumns is read, so the other axis always returns an empty list.
    ''' </summary>
    Private Function GetDimensionMembers(ByVal MyTableAxisIndex As TableAxisIndexEnum, ByVal MyIncludeMeasure As Boolean) As ArrayList

        Dim myDimMembers As New ArrayList
        Dim myPos As Integer = 0
        Dim myTop As Integer = 0
        Dim myLeft As Integer = 0
        Dim myFixedRowCount As Integer = QueryStaticTableResult.ActualFixedRowCount
        Dim myFixedColumnCunt As Integer = QueryStaticTableResult.ActualFixedColumnCount

        Dim myRowHeirarchies As QueryStaticReportHeirarchies = QueryStaticTableResult.RowHeirarchies
        Dim myColumnHeirarchies As QueryStaticReportHeirarchies = QueryStaticTableResult.ColumnHeirarchies

        Select Case MyTableAxisIndex
            Case TableAxisIndexEnum.RowAxis
                If ISItColumns = True Then Exit Select

                If Not QueryStaticTableResult.RowHeirarchies Is Nothing AndAlso _
                    QueryStaticTableResult.RowHeirarchies.Count > 0 Then
                    If Not QueryStaticTableResult.RowHeirarchies Is Nothing AndAlso _
                            QueryStaticTableResult.RowHeirarchies.Count > 0 Then

                        myPos = 0
                        ' myTop, myLeft and myPos are set here but not read afterwards in this
                        ' method.
                        If myFixedRowCount >= 1 Then
                            myTop = myFixedRowCount - 1
                        End If
                        myLeft = 0
                        ' For the row axis, each fixed header column is scanned down the data
                        ' rows. With 2 fixed rows, 2 fixed columns and RowCount 3, columns 0 to 1
                        ' are each scanned over rows 2 to 4, giving at most two collections.
                        For col As Integer = 0 To myFixedColumnCunt - 1

                            Dim myCommaSeparatedMemberUnames As New QueryStaticReportMembers
                            For row As Integer = myFixedRowCount To myFixedRowCount + QueryStaticTableResult.RowCount - 1
                                If Not mvarActiveCPSource.GridQueryControl.GetUserData(row, col) Is Nothing Then
                                    ' Only cells whose user data is exactly
                                    ' QueryStaticReportMember are taken. Other tags and empty
                                    ' cells are skipped.
                                    If mvarActiveCPSource.GridQueryControl.GetUserData(row, col).GetType Is GetType(QueryStaticReportMember) Then
                                        Dim myMember As QueryStaticReportMember = CType(mvarActiveCPSource.GridQueryControl.GetUserData(row, col), QueryStaticReportMember)
                                        If Not myMember Is Nothing Then
                                            Try
                                                ' Have no members with duplicate unique names in this collection
                                                myCommaSeparatedMemberUnames.Add(myMember, True)

                                            Catch ex As Exception

                                            End Try
                                        End If
                                    End If
                                End If

                            Next
                            ' A header column with no members adds nothing, so the list can have
                            ' fewer entries than fixed columns.
                            If myCommaSeparatedMemberUnames.Count > 0 Then
                                myDimMembers.Add(myCommaSeparatedMemberUnames)
                            End If
                        Next
                    End If
                End If
            Case TableAxisIndexEnum.ColumnAxis
                If ISItColumns = False Then Exit Select


                If Not QueryStaticTableResult.ColumnHeirarchies Is Nothing AndAlso _
                    QueryStaticTableResult.ColumnHeirarchies.Count > 0 Then
                    If Not QueryStaticTableResult.ColumnHeirarchies Is Nothing AndAlso _
                            QueryStaticTableResult.ColumnHeirarchies.Count > 0 Then

                        myPos = 0
                        If myFixedRowCount >= 1 Then
                            myTop = myFixedRowCount - 1
                        End If
                        myLeft = 0
                        ' For the column axis, each fixed header row is scanned across the data
                        ' columns, from the fixed column count to fixed count plus ColumnCount
                        ' minus one.
                        For row As Integer = 0 To myFixedRowCount - 1


                            Dim myCommaSeparatedMemberUnames As New QueryStaticReportMembers
                            For col As Integer = myFixedColumnCunt To myFixedColumnCunt + QueryStaticTableResult.ColumnCount - 1

                                If Not mvarActiveCPSource.GridQueryControl.GetUserData(row, col) Is Nothing Then
                                    If mvarActiveCPSource.GridQueryControl.GetUserData(row, col).GetType Is GetType(QueryStaticReportMember) Then
                                        Dim myMember As QueryStaticReportMember = CType(mvarActiveCPSource.GridQueryControl.GetUserData(row, col), QueryStaticReportMember)
                                        If Not myMember Is Nothing Then
                                            Try
                                                ' Have no members with duplicate unique names in this collection
                                                myCommaSeparatedMemberUnames.Add(myMember, True)

                                            Catch ex As Exception

                                            End Try

                                        End If
                                    End If
                                End If
                            Next

                            If myCommaSeparatedMemberUnames.Count > 0 Then
                                myDimMembers.Add(myCommaSeparatedMemberUnames)
                            End If
                        Next
                    End If
                End If
        End Select

        Return myDimMembers

    End Function
    ''' <summary>
    ''' Fills both trees from the grid. Because of GetDimensionMembers, only the tree for the active
    ''' axis gets a root node. Each collection becomes a hierarchy node named after the hierarchy of
    ''' its first member. A collection whose first member has no hierarchy is left out.
    ''' </summary>
    Public Sub IntialiseControlState()
        Try
            Dim myRowDimensionMembers As ArrayList = GetDimensionMembers(TableAxisIndexEnum.RowAxis, True)
            Dim myColDimensionMembers As ArrayList = GetDimensionMembers(TableAxisIndexEnum.ColumnAxis, True)

            Me.tvRowMembers.ImageList = Me.ImageList16Olap
            Me.tvColumnMembers.ImageList = Me.ImageList16Olap

            If myRowDimensionMembers.Count > 0 Then
                Dim D As IEnumerator = myRowDimensionMembers.GetEnumerator
                Me.tvRowMembers.BeginUpdate()

                ' The root node has no Tag, so mouse down never selects it and OnButtonOk1 treats
                ' only its children as hierarchy nodes.
                Dim myRootNode As New TreeNode("Row Members", 0, 0)
                Do Until D.MoveNext = False

                    If GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMembers) Is D.Current.GetType Then
                        Dim myMembers As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMembers = D.Current

                        If myMembers.Count > 0 Then
                            Dim myHeirarchy As QueryStaticReportHierarchy = myMembers(0).QueryStaticReportHierarchy
                            If Not myHeirarchy Is Nothing Then

                                Dim myHeirarchyNode As TreeNode = GetHierarchyNode(myHeirarchy)
                                If Not myHeirarchyNode Is Nothing Then
                                    myRootNode.Nodes.Add(myHeirarchyNode)

                                    InitailiseControlState(myMembers, myHeirarchy, myHeirarchyNode)
                                End If

                            End If
                        End If
                    End If
                Loop
                tvRowMembers.Nodes.Add(myRootNode)
                tvRowMembers.ExpandAll()
                tvRowMembers.EndUpdate()

                ' On load every node of the active tree is checked, so by default all members are
                ' selected. UpdateButtonStatus is not called here.
                If ISItColumns = False Then
                    myRootNode.Checked = True
                    CheckAllChildNodes(myRootNode, myRootNode.Checked)
                End If

            End If
            If myColDimensionMembers.Count > 0 Then
                Dim D As IEnumerator = myColDimensionMembers.GetEnumerator
                Me.tvColumnMembers.BeginUpdate()
                Dim myRootNode As New TreeNode("Column Members", 0, 0)
                Do Until D.MoveNext = False

                    If GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMembers) Is D.Current.GetType Then
                        Dim myMembers As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMembers = D.Current

                        If myMembers.Count > 0 Then
                            Dim myHeirarchy As QueryStaticReportHierarchy = myMembers(0).QueryStaticReportHierarchy
                            If Not myHeirarchy Is Nothing Then

                                Dim myHeirarchyNode As TreeNode = GetHierarchyNode(myHeirarchy)
                                If Not myHeirarchyNode Is Nothing Then
                                    myRootNode.Nodes.Add(myHeirarchyNode)
                                    InitailiseControlState(myMembers, myHeirarchy, myHeirarchyNode)
                                End If

                            End If
                        End If
                    End If
                Loop
                tvColumnMembers.Nodes.Add(myRootNode)
                tvColumnMembers.ExpandAll()
                tvColumnMembers.EndUpdate()

                If ISItColumns = True Then
                    myRootNode.Checked = True
                    CheckAllChildNodes(myRootNode, myRootNode.Checked)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Assigns the button images and the form icon. Any failure, such as a missing image key,
    ''' leaves the defaults in place.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk1.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel1.Image = Me.ImageList16.Images(ImageIndex.IconCancel)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Friend event handling"
    Private Sub OnTreeviewAfterCheck(ByVal MySender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvRowMembers.AfterCheck, tvColumnMembers.AfterCheck
        ' Only mouse clicks and key presses cascade. Setting Checked from code raises AfterCheck
        ' with TreeViewAction.Unknown, so the recursive changes made by CheckAllChildNodes and
        ' UnCheckParentNodes do not re-enter this handler.
        If e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard Then



            ' A user check on a hierarchy or root node checks or unchecks all members under it.
            If e.Node.Nodes.Count > 0 Then
                ' If the current node has child nodes, call the CheckAllChildsNodes method recursively
                CheckAllChildNodes(e.Node, e.Node.Checked)
            End If

            ' Unchecking a node also unchecks all of its ancestors. Checking the last unchecked
            ' child does not re-check the parent.
            If e.Node.Checked = False Then
                UnCheckParentNodes(e.Node)
            End If
            UpdateButtonStatus()
        End If

    End Sub
    ''' <summary>
    ''' Clears the selection first, so a click on blank space or on the untagged root leaves no node
    ''' selected. UpdateButtonStatus runs after the Try block in every case, so the move buttons
    ''' always follow the click.
    ''' </summary>
    Private Sub OnTreeViewColMouseDown(ByVal MySender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvColumnMembers.MouseDown
        Try
            tvColumnMembers.SelectedNode = Nothing
            mvarSelectedNode = Nothing
            Dim myNode As TreeNode = NodeHitTest(e.X, e.Y, tvColumnMembers)

            If myNode Is Nothing Then Exit Try
            If myNode.Tag Is Nothing Then Exit Try

            tvColumnMembers.SelectedNode = myNode

            mvarSelectedNode = myNode
        Catch ex As Exception

        End Try
        UpdateButtonStatus()

    End Sub

    ''' <summary>
    ''' Row-tree version of the column mouse-down handler, with the same selection rules.
    ''' </summary>
    Private Sub OnTreeViewRowMouseDown(ByVal MySender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvRowMembers.MouseDown
        Try
            tvRowMembers.SelectedNode = Nothing
            mvarSelectedNode = Nothing

            Dim myNode As TreeNode = NodeHitTest(e.X, e.Y, tvRowMembers)

            If myNode Is Nothing Then Exit Try
            If myNode.Tag Is Nothing Then Exit Try

            tvRowMembers.SelectedNode = myNode

            mvarSelectedNode = myNode
        Catch ex As Exception

        End Try
        UpdateButtonStatus()


    End Sub
    ''' <summary>
    ''' GetNodeAt matches the whole row at that height, while TreeNode.Bounds covers only the label.
    ''' Clicks on the indent, the expand glyph or the check box therefore return Nothing and do not
    ''' select.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByRef MyTreeView As TreeView) As TreeNode

        Dim myNode As TreeNode = MyTreeView.GetNodeAt(x, y)

        If Not myNode Is Nothing Then
            Dim pnt As New Point
            pnt.X = x
            pnt.Y = y

            If myNode.Bounds.Contains(pnt) = True Then
                Return myNode
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Hide keeps the form and its fields alive, so the caller can still read DialogOk, which is
    ''' now False.
    ''' </summary>
    Private Sub OnButtonCancel1(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel1.Click
        Try
            mvarDialogOk1 = False
            Hide()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shows DialogSelectColor with help enabled and ignores its result. The constructor hides and
    ''' disables ButtonHelp.
    ''' </summary>
    Private Sub OnButtonHelp(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonHelp.Click
        Try
            Me.DialogSelectColor.ShowHelp = True

            ' See if user pressed ok.
            If (Me.DialogSelectColor.ShowDialog() = DialogResult.OK) Then
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Axis flag set once in the constructor: True means the column tree, False means the row tree.
    ''' </summary>
    Private ISItColumns As Boolean = False
    ''' <summary>
    ''' One CPStrings of entry strings per row hierarchy that had checked members. OnButtonOk1 fills
    ''' it, and the caller reads it through RowArrayListSet.
    ''' </summary>
    Private RowArrayList As New System.Collections.ArrayList
    Private ColArrayList As New System.Collections.ArrayList
    ''' <summary>
    ''' Holds at most one CPStrings, which itself holds at most one hierarchy unique name: the first
    ''' column hierarchy with a checked member.
    ''' </summary>
    Private ColHunameList As New System.Collections.ArrayList
    Private RowHunameList As New System.Collections.ArrayList
    ''' <summary>
    ''' Set by OnButtonOk1 to the unique name of the last hierarchy node it visited, scanning rows
    ''' first and then columns.
    ''' </summary>
    Public Huname As String = ""
    Public Property ColArrayListSet() As System.Collections.ArrayList
        Get
            Return ColArrayList
        End Get
        Set(ByVal value As System.Collections.ArrayList)
            ColArrayList = value
        End Set
    End Property
    Public Property RowArrayListSet() As System.Collections.ArrayList
        Get
            Return RowArrayList
        End Get
        Set(ByVal value As System.Collections.ArrayList)
            RowArrayList = value
        End Set
    End Property
    Public Property ColHunameListSet() As System.Collections.ArrayList
        Get
            Return ColHunameList
        End Get
        Set(ByVal value As System.Collections.ArrayList)
            ColHunameList = value
        End Set
    End Property
    Public Property RowHunameListSet() As System.Collections.ArrayList
        Get
            Return RowHunameList
        End Get
        Set(ByVal value As System.Collections.ArrayList)
            RowHunameList = value
        End Set
    End Property
    ''' <summary>
    ''' Walks each hierarchy node under the root of each tree. Every checked member node becomes one
    ''' entry string, and each hierarchy's entries form one CPStrings that is added only if
    ''' non-empty. The fields are assigned after both trees are scanned. DialogOk becomes True and
    ''' the form hides even if the Try block fails.
    ''' </summary>
    Private Sub OnButtonOk1(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk1.Click
        Try

            Dim myRowMemberList As New ArrayList
            Dim myColMemberList As New ArrayList
            Dim myRowMemberHunameList As New ArrayList
            Dim myColMemberHunameList As New ArrayList

            Dim myColMemberHuname As New CPStrings
            Dim myRowMemberHuname As New CPStrings
            Dim myMemberCommand As New CPStrings
            Dim myRowMdxFunction As String = ""
            Dim myColMdxFunction As String = ""
            Dim FirstTime As Boolean = True
            Dim myHeirarchy As QueryStaticReportHierarchy = Nothing


            If tvRowMembers.GetNodeCount(False) > 0 Then
                Dim myRoot As TreeNode = tvRowMembers.Nodes(0)

                For Each Node As TreeNode In myRoot.Nodes
                    myMemberCommand = New GarroTix.Strings.CPStrings

                    If Not Node.Tag Is Nothing AndAlso Node.Tag.GetType Is GetType(QueryStaticReportHierarchy) Then
                        myHeirarchy = Node.Tag
                        If Node.Nodes.Count > 0 Then
                            For Each ChaildNode As TreeNode In Node.Nodes

                                If ChaildNode.Checked = True AndAlso Not ChaildNode.Tag Is Nothing Then
                                    ' FirstTime records only the first hierarchy that has a
                                    ' checked member. It is reset before the column tree is
                                    ' scanned.
                                    If FirstTime = True Then
                                        myRowMemberHuname.Add(myHeirarchy.HierarchyUniqueName)
                                        FirstTime = False
                                    End If

                                    Select Case True
                                        Case ChaildNode.Tag.GetType Is GetType(QueryStaticReportMember)
                                            ' Field order is hierarchy, member, level, caption,
                                            ' then fixed trailing fields. For hierarchy [H],
                                            ' member [H].[A], level [H].[L] and caption A, the
                                            ' entry is
                                            ' [H]||[H].[A]|<>|[H].[L]||A||0||16777215||Tahoma.
                                            myMemberCommand.Add(String.Format("{0}||{1}|<>|{3}||{2}||0||16777215||Tahoma", _
                                                                        myHeirarchy.HierarchyUniqueName, _
                                                                        CType(ChaildNode.Tag, QueryStaticReportMember).MemberUniqueName, _
                                                                        CType(ChaildNode.Tag, QueryStaticReportMember).MemberCaption, _
                                                                        CType(ChaildNode.Tag, QueryStaticReportMember).LevelUniqueName))
                                    End Select
                                End If
                            Next

                        End If
                    End If

                    ' The CPStrings is recreated for each hierarchy node, so entries never mix
                    ' across hierarchies.
                    If myMemberCommand.Count > 0 Then
                        myRowMemberList.Add(myMemberCommand)
                    End If

                Next
                If myRowMemberHuname.Count > 0 Then
                    myRowMemberHunameList.Add(myRowMemberHuname)
                End If
            End If

            FirstTime = True
            If tvColumnMembers.GetNodeCount(False) > 0 Then
                Dim myRoot As TreeNode = tvColumnMembers.Nodes(0)

                For Each Node As TreeNode In myRoot.Nodes
                    myMemberCommand = New GarroTix.Strings.CPStrings

                    If Not Node.Tag Is Nothing AndAlso Node.Tag.GetType Is GetType(QueryStaticReportHierarchy) Then
                        myHeirarchy = Node.Tag
                        If Node.Nodes.Count > 0 Then
                            For Each ChaildNode As TreeNode In Node.Nodes

                                If ChaildNode.Checked = True AndAlso Not ChaildNode.Tag Is Nothing Then
                                    If FirstTime = True Then
                                        myColMemberHuname.Add(myHeirarchy.HierarchyUniqueName)
                                        FirstTime = False
                                    End If

                                    Select Case True
                                        Case ChaildNode.Tag.GetType Is GetType(QueryStaticReportMember)
                                            myMemberCommand.Add(String.Format("{0}||{1}|<>|{3}||{2}||0||16777215||Tahoma", _
                                                                        myHeirarchy.HierarchyUniqueName, _
                                                                        CType(ChaildNode.Tag, QueryStaticReportMember).MemberUniqueName, _
                                                                        CType(ChaildNode.Tag, QueryStaticReportMember).MemberCaption, _
                                                                        CType(ChaildNode.Tag, QueryStaticReportMember).LevelUniqueName))
                                    End Select
                                End If
                            Next

                        End If

                    End If
                    If myMemberCommand.Count > 0 Then
                        myColMemberList.Add(myMemberCommand)
                    End If

                Next
                If myColMemberHuname.Count > 0 Then
                    myColMemberHunameList.Add(myColMemberHuname)
                End If
            End If
            ColArrayList = myColMemberList
            RowArrayList = myRowMemberList
            ' myHeirarchy holds the last hierarchy node seen in either tree. If no hierarchy node
            ' was visited it is Nothing, and the Try block ends here.
            Huname = myHeirarchy.HierarchyUniqueName
            ColHunameList = myColMemberHunameList
            RowHunameList = myRowMemberHunameList
        Catch ex As Exception

        End Try
        mvarDialogOk1 = True
        Hide()
        Return
    End Sub
    ''' <summary>
    ''' Joins the strings with ",|" between items and appends one trailing "|". For example,
    ''' ["a","b"] gives "a,|b|", and an empty collection gives "".
    ''' </summary>
    Private Function GetHeirarchyCommand(ByRef MyStrings As CPStrings) As String
        Dim myMdxFunction As String = ""

        For i As Integer = 0 To MyStrings.Count - 1
            If myMdxFunction <> "" Then
                myMdxFunction &= ",|"
            End If

            myMdxFunction &= MyStrings(i)
        Next

        If myMdxFunction <> "" Then
            myMdxFunction &= "|"
        End If

        Return myMdxFunction
    End Function

    Private Sub OnTSMoveDown(ByVal sender As Object, ByVal e As EventArgs) Handles TSMoveDown.Click
        MoveUpDown(False)
    End Sub
    Private Sub OnTSMoveUp(ByVal sender As Object, ByVal e As EventArgs) Handles TSMoveUp.Click
        MoveUpDown(True)

    End Sub

    ''' <summary>
    ''' Reorders the selected node among its siblings by cloning it, removing the original and
    ''' inserting the clone one place earlier or later. For example, a node at index 2 moving up is
    ''' reinserted at 1. UpdateButtonStatus enables each direction only when a sibling exists there,
    ''' which keeps the insert index in range.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        If mvarSelectedNode Is Nothing Then Return

        If mvarSelectedNode.Parent Is Nothing Then Return

        Dim myParentNode As TreeNode = mvarSelectedNode.Parent
        If myParentNode.Nodes.Count > 1 Then
            Dim myNode As Object = mvarSelectedNode.Clone
            Dim myIndex As Integer = mvarSelectedNode.Index

            mvarSelectedNode.Remove()
            If MoveUp = True Then
                myParentNode.Nodes.Insert(myIndex - 1, myNode)
            Else
                myParentNode.Nodes.Insert(myIndex + 1, myNode)
            End If

            ' The clone replaces the removed node as the selection, so later moves and button
            ' updates act on the node now in the tree.
            mvarSelectedNode = myNode
            mvarSelectedNode.TreeView.SelectedNode = mvarSelectedNode
        End If

        UpdateButtonStatus()


    End Sub

#Region "Friend Fields"
    Private mvarQueryStaticResult As QueryStaticResult
    Private mvarActiveCPSource As CubePlayerStaticReportTableSource

    ''' <summary>
    ''' Scratch result for CheckNodeSelected. It is meaningful only right after GetButtonStatus
    ''' resets it and runs the search.
    ''' </summary>
    Private mvarIsNodeChecked As Boolean
    ''' <summary>
    ''' The tagged node picked by the last mouse down, or Nothing. It is read by MoveUpDown and
    ''' UpdateButtonStatus.
    ''' </summary>
    Private mvarSelectedNode As TreeNode

#End Region

#Region "Friend Fields"
    ''' <summary>
    ''' Backing field for DialogOk. OK sets it True and Cancel sets it False.
    ''' </summary>
    Private mvarDialogOk1 As Boolean
    ''' <summary>
    ''' Returned by MdxCommand. The constructor sets it to an empty string.
    ''' </summary>
    Private mvarMdxCommand As String

#End Region


End Class
End Namespace
