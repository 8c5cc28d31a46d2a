' Shows a checkable tree of one cube's measures so the user can pick which measures a query should
' use. The tree is built once, by InitialiseControlState. Measures already in the query are
' pre-checked. Checking a measure by hand sets the same check on every other node for that
' measure. Pressing OK walks the tree and stores the results in MdxCommand and
' WithMemberExpression. Checked measures that the query doesn't yet hold also pull in the user
' measures their expressions refer to. Callers read mvarDialogOk and those properties once the
' dialog hides.
Namespace Dialogs.MSOlap80.InteropAdomd

    Partial Public Class DialogPopupAddRemoveMeasures
        Inherits Forms.FormBase.DialogPopupBaseNoTab

        ''' <summary>
        ''' Holds Measure objects with at most one entry per UniqueName. OnButtonOkClick uses it to
        ''' gather the checked measures that the query doesn't already hold.
        ''' </summary>
        Private Class InternalMeasures
            Inherits CollectionBase

            ''' <summary>
            ''' Casts the stored object back to Measure, so the list must only ever receive Measure
            ''' instances, which Add and Insert enforce by their parameter types.
            ''' </summary>
            Default Public ReadOnly Property Item(ByVal Index As Integer) _
                As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
                Get
                    Return DirectCast(List.Item(Index), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                End Get
            End Property

            ''' <summary>
            ''' Finds a measure by a linear scan of UniqueName with a case-sensitive Equals. Returns
            ''' Nothing when the list is empty or no entry matches.
            ''' </summary>
            Default Public ReadOnly Property Item(ByVal Mykey As String) _
               As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
                Get
                    If Count <= 0 Then
                        Return Nothing
                    Else
                        For MyCtr As Integer = 0 To Count - 1
                            ' Calls the Integer indexer above, so each lookup goes through the
                            ' same cast.
                            Dim CurrentMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = Me.Item(MyCtr)
                            If CurrentMeasure.UniqueName.Equals(Mykey) Then
                                Return CurrentMeasure
                            End If
                        Next
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Remove, Contains and IndexOf go through the underlying list's own equality, unlike
            ''' Add, which compares by UniqueName.
            ''' </summary>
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
            ''' Shares the UniqueName scan with the String indexer but only reports presence. Add
            ''' uses it to keep names unique.
            ''' </summary>
            Private Function CheckingExistingItem(ByVal Key As String) As Boolean

                If Count <= 0 Then
                    Return False
                Else
                    For i As Integer = 0 To Count - 1
                        Dim aEntry As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = Me.Item(i)
                        If aEntry.UniqueName.Equals(Key) Then Return True
                    Next
                    Return False
                End If

            End Function

            ''' <summary>
            ''' Appends a measure only when no entry has the same UniqueName, and returns its
            ''' position. For a name already present, the result comes from IndexOf on the passed
            ''' object instead.
            ''' </summary>
            Public Function Add(ByVal MyCategory As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Integer

                If Not CheckingExistingItem(MyCategory.UniqueName) Then
                    ' Inserting at List.Count places the item at the end. The new index is
                    ' therefore Count - 1 after the insert, e.g. 3 for a list that held 3 items.
                    Me.Insert(List.Count, MyCategory)
                    Return List.Count - 1
                Else
                    Return IndexOf(MyCategory)
                End If

            End Function

            Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                List.Insert(MyIndex, MyCategory)
            End Sub

        End Class

        ''' <summary>
        ''' Query whose measures decide the initial checks and the lookups that split query measures
        ''' from internal ones.
        ''' </summary>
        Private mvarQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        Private mvarCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        ''' <summary>
        ''' Tooltip bound to the tree's window handle. MouseMove swaps its text as the pointer moves
        ''' over measure nodes.
        ''' </summary>
        Private mvarMembersTooltip As GarroTix.Common.Tooltips
        ''' <summary>
        ''' Re-entrancy guard for OnTreeviewAfterCheck. It is True only while code itself sets
        ''' Checked on a node.
        ''' </summary>
        Private mvarFirstPass As Boolean
        ''' <summary>
        ''' Unique name of the measure whose check state is being copied. OnTreeviewAfterCheck sets
        ''' it and CheckAllMeasureNodes reads it.
        ''' </summary>
        Private mvarUniqueName As String = ""
        ''' <summary>
        ''' Built by OnButtonOkClick and read through MdxCommand after the dialog closes.
        ''' </summary>
        Private mvarMdxCommand As String = ""
        Private mvarWithMemberExpression As String = ""
        ''' <summary>
        ''' Set by AddMeasureGroups to each level it visits, so it ends up holding the last level of
        ''' the measure hierarchy. ExtractWithMeasures searches only that level.
        ''' </summary>
        Private mvarLevel As Connectors.MSOlap80.AdomdInterop.Server.Level
        ''' <summary>
        ''' Created on first use by CheckMeasureNodeSelected, so it stays Nothing until OK is
        ''' pressed with at least one qualifying measure checked.
        ''' </summary>
        Private mvarInternalMeasures As InternalMeasures

        Sub New(ByRef MyQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            mvarQueryTableResult = MyQueryTableResult
            ' Every tree-building step reads the cube from here. If the query has no selected
            ' cube, InitialiseControlState returns at once and the tree stays empty.
            mvarCube = MyQueryTableResult.SelectedCube
            ' Reading TreeViewControl.Handle creates the tree's window if it doesn't exist yet, so
            ' the tooltip can attach to it here in the constructor.
            mvarMembersTooltip = New Common.Tooltips(TreeViewControl.Handle.ToInt32, "", False)
            ' KeyPreview lets OnMeKeyDown see Enter, Escape and F1 before the focused tree does.
            Me.KeyPreview = True
            mvarLevel = Nothing

            ' If a localized resource fails to load, the exception is dropped and the designer's
            ' default texts stay in place.
            Try

                Me.Text = My.Resources.CubePlayerLocalization.DIALOG_DEFINE_DIM_MEMBERS_CAPTION

                PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_DEFINE_DIM_MEMBERS_TITLE
                ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
                ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
                ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            Catch ex As Exception
            End Try

            ' Colors are applied after the texts so the panels pick up the renderer theme straight
            ' away.
            InitColors()

        End Sub

        ''' <summary>
        ''' Picks the form's visual style and panel colors from the type of the current
        ''' ToolStripManager renderer.
        ''' </summary>
        Public Sub InitColors()

            Try

                ' Select Case on True runs only the first case whose type comparison holds. The
                ' renderer type must match exactly; subclasses fall through to Case Else.
                Dim MyTest As Boolean = True
                Select Case MyTest
                    Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer))

                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black

                    Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer))

                        ' The Dark renderer reuses the Black style and greys the panels with RGB
                        ' 142, 142, 142.
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                        PanelTop.BackColor = Drawing.Color.FromArgb(142, 142, 142)
                        PanelTop.BackColor1 = Drawing.Color.FromArgb(142, 142, 142)
                        PanelTop.BackColor2 = Drawing.Color.FromArgb(142, 142, 142)
                        PanelBottom.BackColor = Drawing.Color.FromArgb(142, 142, 142)

                    Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer))

                        ' The Light renderer pairs the Silver style with light grey panels and
                        ' dark panel text.
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                        PanelTop.BackColor = Drawing.Color.FromArgb(232, 232, 232)
                        PanelTop.BackColor1 = Drawing.Color.FromArgb(232, 232, 232)
                        PanelTop.BackColor2 = Drawing.Color.FromArgb(232, 232, 232)
                        PanelTop.PanelForeColor = Drawing.Color.FromArgb(52, 52, 52)
                        PanelBottom.BackColor = Drawing.Color.FromArgb(232, 232, 232)

                    Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer))

                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                        Me.BackColor = Color.White

                    Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer))
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver

                    Case Else
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue

                End Select

                ' The form background ends up white whichever case ran. Only the panel colors
                ' differ between themes.
                Me.BackColor = Color.White

            Catch ex As Exception
                ' Any failure, such as an unset renderer, still leaves a white background.
                Me.BackColor = Color.White

            End Try

        End Sub

        ''' <summary>
        ''' Fills the tree and sets the starting checks. The constructor doesn't call this, so the
        ''' tree stays empty until the caller runs it once.
        ''' </summary>
        Public Sub InitialiseControlState()

            If mvarCube Is Nothing Then Exit Sub
            If mvarCube.Dimensions Is Nothing Then Exit Sub
            If mvarCube.Dimensions.Count <= 0 Then Exit Sub

            ' Checkboxes must be on before nodes are added so that every node can carry a check.
            TreeViewControl.CheckBoxes = True
            TreeViewControl.ImageList = ImageList16Olap

            ' BeginUpdate and EndUpdate stop the tree repainting once per added node while the
            ' hierarchy is built.
            TreeViewControl.BeginUpdate()

            ' Only the first dimension flagged as the measure dimension is used; the Exit For
            ' below stops the scan there.
            For Each myDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension In mvarCube.Dimensions

                If myDimension.IsMeasureDimension Then

                    ' The root node's Tag holds the Dimension, which AddMeasureGroups reads back
                    ' to find the measure levels.
                    Dim myParentNode As New System.Windows.Forms.TreeNode(myDimension.Name, 10, 10)
                    myParentNode.Tag = myDimension
                    AddMeasureGroups(myParentNode)

                    ' Each measure already in the query also gets a node directly under the root,
                    ' tagged with its QueryMeasure, next to the group nodes.
                    If Not QueryTableResult Is Nothing AndAlso _
                        Not QueryTableResult.QueryMeasures Is Nothing AndAlso _
                        QueryTableResult.QueryMeasures.Count > 0 Then

                        For Each myQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            Dim myNode As New System.Windows.Forms.TreeNode(myQueryMeasure.MeasureCaption, 30, 30)
                            myNode.Tag = myQueryMeasure
                            myParentNode.Nodes.Add(myNode)
                        Next

                    End If

                    TreeViewControl.Nodes.Add(myParentNode)
                    ' The root expands only when it has children, so an empty measure dimension
                    ' shows as a single collapsed node.
                    If myParentNode.Nodes.Count > 0 Then myParentNode.Expand()
                    Exit For

                End If

            Next

            TreeViewControl.EndUpdate()

            ' Nothing is pre-checked unless the tree has nodes and the query holds at least one
            ' measure.
            Select Case True
                Case TreeViewControl.Nodes.Count <= 0 : Exit Sub
                Case QueryTableResult Is Nothing : Exit Sub
                Case QueryTableResult.QueryMeasures Is Nothing : Exit Sub
                Case QueryTableResult.QueryMeasures.Count <= 0 : Exit Sub
            End Select

            ' Top-level nodes carry the Dimension tag, so neither case below matches them. The
            ' recursion into their children does the actual checking.
            For Each myParentNode As System.Windows.Forms.TreeNode In TreeViewControl.Nodes
                If Not myParentNode.Tag Is Nothing Then
                    Select Case True
                        Case myParentNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                            myParentNode.Checked = True
                        Case myParentNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                            ' A Measure node is checked when the query's measure collection
                            ' returns an entry for its UniqueName, i.e. the measure is already
                            ' part of the query.
                            If Not QueryTableResult.QueryMeasures _
                                (DirectCast(myParentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName) Is Nothing Then myParentNode.Checked = True
                    End Select
                End If
                ' These programmatic checks raise AfterCheck with an action other than ByMouse or
                ' ByKeyboard, so they don't start the sync.
                If myParentNode.Nodes.Count > 0 Then CheckAllChildNodes(myParentNode.Nodes)
            Next

        End Sub

        ''' <summary>
        ''' Adds one child per measure group of each level of the dimension's first hierarchy.
        ''' Default groups come first, then user groups. Each group is then filled with display
        ''' folders and/or measures.
        ''' </summary>
        Private Sub AddMeasureGroups(ByVal ParentNode As System.Windows.Forms.TreeNode)

            ' The Tag is assigned to a Dimension without a cast, so this relies on late conversion
            ' and expects the node built in InitialiseControlState.
            Dim myDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = ParentNode.Tag
            If Not myDimension.IsMeasureDimension Then Exit Sub
            Dim myLevels As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Levels _
                = myDimension.Heirarchies.Item(0).Levels
            If Not myLevels Is Nothing AndAlso myLevels.Count > 0 Then

                For Each myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level In myLevels

                    ' Overwritten on every pass, so after the loop mvarLevel refers to the last
                    ' level. ExtractWithMeasures depends on that.
                    mvarLevel = myLevel
                    Dim myMeasureGroups As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroups _
                        = myLevel.DefaultMeasureGroups

                    If Not myMeasureGroups Is Nothing AndAlso myMeasureGroups.Count > 0 Then

                        For Each myMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup In myMeasureGroups

                            Dim myMeasureGroupParentNode As New System.Windows.Forms.TreeNode(myMeasureGroup.Name, 29, 29)
                            myMeasureGroupParentNode.Tag = myMeasureGroup
                            ParentNode.Nodes.Add(myMeasureGroupParentNode)

                            ' Display folders are only used for server types other than SqlServer.
                            ' A SqlServer cube always lists its measures directly under the group.
                            If Not mvarCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.SqlServer Then
                                If Not myMeasureGroup.MeasureDisplayFolders Is Nothing AndAlso _
                                    myMeasureGroup.MeasureDisplayFolders.Count > 0 Then _
                                    AddMeasureDisplayFolders(myMeasureGroupParentNode)
                                ' AddMeasures still runs after the folders are added. For Essbase
                                ' it skips foldered measures; for other server types each foldered
                                ' measure also appears directly under the group. The check sync
                                ' keeps those twin nodes in step.
                                AddMeasures(myMeasureGroupParentNode)
                            Else
                                AddMeasures(myMeasureGroupParentNode)
                            End If

                        Next

                    End If

                    ' User measure groups never get folder nodes; their measures always go
                    ' directly under the group.
                    myMeasureGroups = myLevel.UserMeasureGroups

                    If Not myMeasureGroups Is Nothing AndAlso myMeasureGroups.Count > 0 Then

                        For Each myMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup In myMeasureGroups
                            Dim myMeasureGroupParentNode As New System.Windows.Forms.TreeNode(myMeasureGroup.Name, 29, 29)
                            myMeasureGroupParentNode.Tag = myMeasureGroup
                            ParentNode.Nodes.Add(myMeasureGroupParentNode)
                            AddMeasures(myMeasureGroupParentNode)
                        Next

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Adds one node per display folder of the group, holding the group's measures whose
        ''' DisplayFolder equals the folder name.
        ''' </summary>
        Private Sub AddMeasureDisplayFolders(ByVal ParentNode As System.Windows.Forms.TreeNode)

            If ParentNode.Tag Is Nothing Then Exit Sub
            ' Only a node tagged with a CPMeasureGroup is accepted; anything else leaves the tree
            ' unchanged.
            If Not ParentNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) Then Exit Sub

            Dim mvarCpMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = ParentNode.Tag
            If mvarCpMeasureGroup.MeasureDisplayFolders Is Nothing Then Exit Sub
            If mvarCpMeasureGroup.MeasureDisplayFolders.Count <= 0 Then Exit Sub

            ' Stays empty when the group has no cube or the cube has no default measure, which
            ' turns off the Default suffix below.
            Dim MvarDefaultMeasureUniqueName As String = String.Empty
            If Not mvarCpMeasureGroup.Cube Is Nothing Then
                If Not mvarCpMeasureGroup.Cube.DefaultMeasure Is Nothing Then MvarDefaultMeasureUniqueName = mvarCpMeasureGroup.Cube.DefaultMeasure.UniqueName
            End If

            For Each myMeasureDisplayFolder As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureDisplayFolder In mvarCpMeasureGroup.MeasureDisplayFolders
                ' The folder node is added even when no measure matches it, so empty folders still
                ' show.
                Dim MyParentNode As New System.Windows.Forms.TreeNode(myMeasureDisplayFolder.Name, 0, 0)
                If Not mvarCpMeasureGroup.Measures Is Nothing AndAlso mvarCpMeasureGroup.Measures.Count > 0 Then
                    Dim myMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures = mvarCpMeasureGroup.Measures
                    For Each myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure In myMeasures
                        If Not myMeasure.DisplayFolder Is Nothing Then
                            ' Folder matching is a case-sensitive string comparison. A measure
                            ' with a Nothing DisplayFolder lands in no folder.
                            If myMeasure.DisplayFolder.Equals(myMeasureDisplayFolder.Name) Then
                                Dim myNode As System.Windows.Forms.TreeNode
                                ' Measures with a MemberExpression get image 31 and the rest get
                                ' image 30, in folders and in AddMeasures alike.
                                If myMeasure.MemberExpression = "" Then
                                    myNode = New System.Windows.Forms.TreeNode(myMeasure.MemberCaption, 30, 30)
                                Else
                                    myNode = New System.Windows.Forms.TreeNode(myMeasure.MemberCaption, 31, 31)
                                End If
                                If Not MvarDefaultMeasureUniqueName = String.Empty Then
                                    If myMeasure.UniqueName.Equals(MvarDefaultMeasureUniqueName) Then
                                        ' Only the display text changes. The Tag still holds the
                                        ' Measure, so lookups by UniqueName are unaffected by the
                                        ' suffix.
                                        myNode.Text = myNode.Text & " ( Default )"
                                    End If
                                End If
                                myNode.Tag = myMeasure
                                MyParentNode.Nodes.Add(myNode)
                            End If
                        End If
                    Next
                End If
                MyParentNode.Tag = myMeasureDisplayFolder
                ParentNode.Nodes.Add(MyParentNode)
            Next

        End Sub

        ''' <summary>
        ''' Adds a node for each measure of a group. For an Essbase cube whose group has display
        ''' folders, only the measures outside any folder are added, because
        ''' AddMeasureDisplayFolders has already placed the rest.
        ''' </summary>
        Private Sub AddMeasures(ByVal ParentNode As System.Windows.Forms.TreeNode)

            If ParentNode.Tag Is Nothing Then Exit Sub
            If Not ParentNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) Then Exit Sub

            Dim mvarCPMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = ParentNode.Tag
            Dim MvarDefaultMeasureUniqueName As String = String.Empty
            If Not mvarCPMeasureGroup.Cube Is Nothing AndAlso _
                Not mvarCPMeasureGroup.Cube.DefaultMeasure Is Nothing Then MvarDefaultMeasureUniqueName = mvarCPMeasureGroup.Cube.DefaultMeasure.UniqueName

            ' An empty or missing measure collection leaves the group node without children.
            If Not mvarCPMeasureGroup.Measures Is Nothing AndAlso mvarCPMeasureGroup.Measures.Count > 0 Then
                Dim myMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures
                ' The Essbase branch switches to MeasuresNoDisplayFolder only when the folder
                ' collection exists and is non-empty; every other case lists all measures.
                If mvarCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Essbase Then
                    If Not mvarCPMeasureGroup.MeasureDisplayFolders Is Nothing Then
                        If mvarCPMeasureGroup.MeasureDisplayFolders.Count > 0 Then
                            myMeasures = mvarCPMeasureGroup.MeasuresNoDisplayFolder
                        Else
                            myMeasures = mvarCPMeasureGroup.Measures
                        End If
                    Else
                        myMeasures = mvarCPMeasureGroup.Measures
                    End If
                Else
                    myMeasures = mvarCPMeasureGroup.Measures
                End If
                For Each myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure In myMeasures
                    Dim myNode As System.Windows.Forms.TreeNode
                    If myMeasure.MemberExpression = "" Then
                        myNode = New System.Windows.Forms.TreeNode(myMeasure.MemberCaption, 30, 30)
                    Else
                        myNode = New System.Windows.Forms.TreeNode(myMeasure.MemberCaption, 31, 31)
                    End If
                    ' The same default-measure rule as in AddMeasureDisplayFolders. For example, a
                    ' cube whose default measure is this measure shows its caption followed by " (
                    ' Default )".
                    If Not MvarDefaultMeasureUniqueName = String.Empty Then
                        If myMeasure.UniqueName.Equals(MvarDefaultMeasureUniqueName) Then _
                        myNode.Text = myNode.Text & " ( Default )"
                    End If
                    myNode.Tag = myMeasure
                    ParentNode.Nodes.Add(myNode)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Recursive helper for InitialiseControlState that applies the same pre-check rule at
        ''' every depth below the root.
        ''' </summary>
        Private Sub CheckAllChildNodes(ByVal MyNodes As System.Windows.Forms.TreeNodeCollection)

            For Each myNode As System.Windows.Forms.TreeNode In MyNodes

                If Not myNode.Tag Is Nothing Then
                    Select Case True
                        ' QueryMeasure nodes always come from the query itself, so they are
                        ' checked without a lookup.
                        Case myNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                            myNode.Checked = True
                        Case myNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                            ' Same lookup as in InitialiseControlState: a measure node is checked
                            ' when the query already holds its UniqueName.
                            If Not QueryTableResult.QueryMeasures _
                                (DirectCast(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName) Is Nothing Then myNode.Checked = True
                    End Select
                End If

                If myNode.Nodes.Count > 0 Then CheckAllChildNodes(myNode.Nodes)

            Next

        End Sub

        ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
            Get
                Return mvarCube
            End Get
        End Property

        ReadOnly Property QueryTableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
            Get
                Return mvarQueryTableResult
            End Get
        End Property

        ReadOnly Property WithMemberExpression() As String
            Get
                Return mvarWithMemberExpression
            End Get
        End Property

        ReadOnly Property MdxCommand() As String
            Get
                Return mvarMdxCommand
            End Get
        End Property

        ''' <summary>
        ''' Returns the node under the point only when the point lies inside that node's Bounds
        ''' rectangle, otherwise Nothing.
        ''' </summary>
        Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.TreeNode

            Dim aNode As System.Windows.Forms.TreeNode = TreeViewControl.GetNodeAt(x, y)

            If Not aNode Is Nothing Then
                Dim Pointer1 As New Point
                Pointer1.X = x
                Pointer1.Y = y
                Dim TreeViewNodeRectangle As Rectangle = aNode.Bounds
                ' Bounds covers the node's label, so the tooltip reacts to the text itself rather
                ' than to any point that GetNodeAt resolves.
                If TreeViewNodeRectangle.Contains(Pointer1) Then Return aNode
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Shows a measure's ShortTooltip while the pointer is over that measure's label, and
        ''' clears the text elsewhere.
        ''' </summary>
        Private Sub TreeViewControl_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove
            Dim myToolTip As String = ""
            Dim mvarSelectedNode As System.Windows.Forms.TreeNode = NodeHitTest(e.X, e.Y)
            If mvarSelectedNode Is Nothing Then
                mvarMembersTooltip.ToolTipText = String.Empty
                Exit Sub
            End If
            If mvarSelectedNode.Tag Is Nothing Then
                mvarMembersTooltip.ToolTipText = String.Empty
                Exit Sub
            End If

            Try
                ' Only Measure nodes have a tooltip. Group, folder and QueryMeasure nodes fall
                ' through and leave the text empty.
                Select Case True
                    Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                        myToolTip = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).ShortTooltip
                End Select
            Catch
                myToolTip = String.Empty
            End Try

            ' The text is only assigned when it changes, so moving within one label doesn't reset
            ' the tooltip on every mouse event.
            If Not myToolTip = mvarMembersTooltip.ToolTipText Then mvarMembersTooltip.ToolTipText = myToolTip

        End Sub

        ''' <summary>
        ''' Checking a node in code raises AfterCheck again. mvarFirstPass stops that from
        ''' re-entering the sync. Only mouse clicks and key presses start a sync, so the pre-checking done in
        ''' InitialiseControlState never triggers one.
        ''' </summary>
        Private Sub OnTreeviewAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
            Handles TreeViewControl.AfterCheck

            ' Set only around the programmatic Checked assignments below, so the nested AfterCheck
            ' they raise returns here at once.
            If mvarFirstPass Then Exit Sub

            ' Cleared on every event so a stale name from an earlier sync can't match in
            ' CheckAllMeasureNodes.
            mvarUniqueName = ""

            If e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard Then

                If e.Node Is Nothing Then Exit Sub
                If e.Node.Tag Is Nothing Then Exit Sub

                ' Only Measure nodes start a sync. Checking a QueryMeasure, group or folder node
                ' by hand changes that node alone.
                If Not e.Node.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then Exit Sub

                mvarUniqueName = DirectCast(e.Node.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName

                ' An empty unique name would match nothing useful, so the sync stops here.
                If mvarUniqueName = "" Then Exit Sub

                If TreeViewControl.GetNodeCount(False) > 0 Then

                    ' Walks the top level and hands each subtree to CheckAllMeasureNodes, so every
                    ' node for this measure, at any depth, gets e.Node's check state.
                    For Each myNode As System.Windows.Forms.TreeNode In TreeViewControl.Nodes

                        If Not myNode.Tag Is Nothing Then
                            Select Case True
                                ' A Measure node matches on UniqueName. For a measure listed both
                                ' in a folder and directly under its group, both nodes follow the
                                ' clicked one.
                                Case myNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                                    If DirectCast(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName.Equals(mvarUniqueName) Then
                                        mvarFirstPass = True
                                        myNode.Checked = e.Node.Checked
                                        mvarFirstPass = False
                                    End If
                                ' A QueryMeasure node matches when its MeasureName equals the
                                ' clicked measure's UniqueName, so the query entry and the cube
                                ' entry stay in step.
                                Case myNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                                    If DirectCast(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureName.Equals(mvarUniqueName) Then
                                        mvarFirstPass = True
                                        myNode.Checked = e.Node.Checked
                                        mvarFirstPass = False
                                    End If
                            End Select
                        End If

                        If myNode.Nodes.Count > 0 Then CheckAllMeasureNodes(myNode, e.Node.Checked)

                    Next

                End If
            End If

        End Sub

        ''' <summary>
        ''' Recursive half of the sync. It uses the same two match rules as OnTreeviewAfterCheck,
        ''' with mvarUniqueName as the key and nodeChecked as the state to copy.
        ''' </summary>
        Private Sub CheckAllMeasureNodes(ByVal MyTreeNode As System.Windows.Forms.TreeNode, ByVal nodeChecked As Boolean)
            For Each myNode As System.Windows.Forms.TreeNode In MyTreeNode.Nodes
                If Not myNode.Tag Is Nothing Then
                    Select Case True
                        Case myNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                            If DirectCast(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName.Equals(mvarUniqueName) Then
                                ' The guard must wrap each assignment. Without it, the AfterCheck
                                ' this raises could start a nested sync.
                                mvarFirstPass = True
                                myNode.Checked = nodeChecked
                                mvarFirstPass = False
                            End If
                        Case myNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                            If DirectCast(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureName.Equals(mvarUniqueName) Then
                                mvarFirstPass = True
                                myNode.Checked = nodeChecked
                                mvarFirstPass = False
                            End If
                    End Select
                End If
                ' Recursion goes through every depth (root, group, folder and measure), so every
                ' matching node at any depth is updated.
                If myNode.Nodes.Count > 0 Then CheckAllMeasureNodes(myNode, nodeChecked)
            Next
        End Sub

        ''' <summary>
        ''' Hides the dialog rather than closing it, so the owner can still read mvarDialogOk (False
        ''' here) and the properties.
        ''' </summary>
        Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)

            mvarDialogOk = False
            Me.Hide()

        End Sub

        ''' <summary>
        ''' Opens the same help topic for every culture; only hr-HR passes 1 as the last argument,
        ''' all other cultures pass 0. Help failures are swallowed.
        ''' </summary>
        Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

            Try
                If Not My.Resources.CubePlayerLocalization.Culture Is Nothing Then
                    Dim strLanguage As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                    Select Case strLanguage
                        Case "hr-HR"
                            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 230001, 1)
                            Exit Sub

                        ' A culture with an empty Name takes the same call as the fallback below.
                        Case ""
                            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 230001, 0)
                            Exit Sub

                    End Select
                End If

                Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 230001, 0)

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Builds MdxCommand from the checked query measures and from checked cube measures not yet
        ''' in the query. Those cube measures also drive WithMemberExpression. If anything throws,
        ''' the dialog stays open with mvarDialogOk unchanged.
        ''' </summary>
        Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)

            ' Each OK press starts from empty results, so a press that fails validation doesn't
            ' leave a partial result behind.
            mvarMdxCommand = ""
            mvarWithMemberExpression = ""
            ' Emptied here so measures from an earlier OK press aren't carried into this one.
            If Not mvarInternalMeasures Is Nothing Then mvarInternalMeasures.Clear()

            Try

                If TreeViewControl.GetNodeCount(False) > 0 Then

                    ' Top-level entries are joined with "||||||", while
                    ' CheckQueryMeasureNodeSelected joins nested ones with ",|".
                    For Each myNode As System.Windows.Forms.TreeNode In TreeViewControl.Nodes

                        If Not myNode.Tag Is Nothing AndAlso myNode.Checked AndAlso _
                            myNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                            If Not mvarMdxCommand = "" Then mvarMdxCommand = mvarMdxCommand & "||||||"
                            mvarMdxCommand = mvarMdxCommand & DirectCast(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureName
                        End If

                        If myNode.GetNodeCount(False) > 0 Then CheckQueryMeasureNodeSelected(myNode.Nodes)

                    Next

                    ' now check for internal measures: a checked Measure that the query lookup returns
                    ' Nothing for, at any depth (top-level nodes carry the Dimension tag).
                    CheckMeasureNodeSelected(TreeViewControl.Nodes)

                End If

                ' From here the internal measures drive both outputs. Each is added to MdxCommand,
                ' and the user measures they depend on are gathered for WithMemberExpression.
                If Not mvarInternalMeasures Is Nothing AndAlso mvarInternalMeasures.Count > 0 Then

                    ' now evaluate all dependent measures in order to extract all dependent internal measures
                    If mvarInternalMeasures.Count > 0 Then

                        ' Gathers unique names: first the checked internal measures, then the user
                        ' measures their expressions refer to.
                        Dim myStrings As New Strings.CPStrings
                        For Each myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure In mvarInternalMeasures
                            If Not mvarMdxCommand = "" Then mvarMdxCommand = mvarMdxCommand & "||||||"
                            ' Each internal measure adds its UniqueName plus a trailing "|". For
                            ' example, a checked query measure X then internal A gives
                            ' "X||||||A|".
                            mvarMdxCommand = mvarMdxCommand & myMeasure.UniqueName & "|"
                            myStrings.Add(myMeasure.UniqueName)
                        Next

                        ' Adds the unique names of the other user measures that appear inside each
                        ' selected measure's WithMemberExpression.
                        For Each myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure In mvarInternalMeasures
                            ExtractAdditionMeasures(myStrings, myMeasure)
                        Next

                        If myStrings.Count > 0 Then
                            ' The list is rebuilt from the gathered names. Only measures found in
                            ' mvarLevel's user groups with a non-empty expression come back, and
                            ' Add keeps each UniqueName once.
                            mvarInternalMeasures.Clear()
                            For myCtr As Integer = 0 To myStrings.Count - 1
                                ExtractWithMeasures(myStrings.Item(myCtr))
                            Next
                        End If

                    End If

                    ' then generate with members expression for each measure
                    If mvarInternalMeasures.Count > 0 Then
                        ' Each expression is followed by "|". For example, A whose expression
                        ' names user measure B gives "exprA|exprB|" when both have expressions.
                        For Each myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure In mvarInternalMeasures
                            If Not myMeasure.WithMemberExpression = "" Then mvarWithMemberExpression = mvarWithMemberExpression & myMeasure.WithMemberExpression & "|"
                        Next
                    End If

                End If

                ' With no query measure and no internal measure checked, the user gets a message
                ' and the dialog stays open.
                If mvarMdxCommand.Equals(String.Empty) Then
                    MessageBox.Show("At least 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' Only a non-empty MdxCommand reaches this point, so an OK result always comes
                ' with at least one entry.
                mvarDialogOk = True
                Me.Hide()

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Recursive collector for checked QueryMeasure nodes below the top level. It appends each
        ''' MeasureName to mvarMdxCommand, separated by ",|". For example, nested X and Y give
        ''' "X,|Y".
        ''' </summary>
        Private Sub CheckQueryMeasureNodeSelected(ByVal MyNodes As System.Windows.Forms.TreeNodeCollection)
            For Each myNode As System.Windows.Forms.TreeNode In MyNodes
                If Not myNode.Tag Is Nothing AndAlso myNode.Checked AndAlso _
                    myNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                    If Not mvarMdxCommand = "" Then mvarMdxCommand = mvarMdxCommand & ",|"
                    mvarMdxCommand = mvarMdxCommand & DirectCast(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureName
                End If
                If myNode.GetNodeCount(False) > 0 Then CheckQueryMeasureNodeSelected(myNode.Nodes)
            Next
        End Sub

        ''' <summary>
        ''' Recursive. A measure already in the query is reported through its QueryMeasure node, so
        ''' only measures the query lookup returns Nothing for are collected as internal measures. The
        ''' list is created on first use and emptied at the start of each OK click.
        ''' </summary>
        Private Sub CheckMeasureNodeSelected(ByVal MyNodes As System.Windows.Forms.TreeNodeCollection)
            ' Runs after the query-measure pass, so its measures are appended after the query
            ' measures in MdxCommand.
            For Each myNode As System.Windows.Forms.TreeNode In MyNodes
                If Not myNode.Tag Is Nothing AndAlso myNode.Checked AndAlso _
                    myNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                    ' A missing query measure collection counts the same as a lookup miss, so
                    ' every checked Measure node then counts as internal.
                    If QueryTableResult.QueryMeasures Is Nothing OrElse QueryTableResult.QueryMeasures(DirectCast(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName) Is Nothing Then
                        If mvarInternalMeasures Is Nothing Then mvarInternalMeasures = New InternalMeasures
                        ' A measure checked in a folder and again directly under its group is
                        ' stored once, because Add refuses a UniqueName already in the list.
                        mvarInternalMeasures.Add(DirectCast(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure))
                    End If
                End If
                If myNode.GetNodeCount(False) > 0 Then CheckMeasureNodeSelected(myNode.Nodes)
            Next
        End Sub

        ''' <summary>
        ''' Adds to MyStrings the unique name of every other user measure on the measure's level
        ''' whose unique name occurs, ignoring case, in this measure's WithMemberExpression. Any
        ''' exception ends the scan for this measure quietly.
        ''' </summary>
        Private Sub ExtractAdditionMeasures(ByRef MyStrings As Strings.CPStrings, ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
            Try
                ' ByRef lets a Nothing collection be replaced with a new one that the caller then
                ' sees.
                If MyStrings Is Nothing Then MyStrings = New Strings.CPStrings
                ' Measures without a level or user measure groups add no dependencies.
                If MyMeasure.Level Is Nothing Then Exit Sub
                If MyMeasure.Level.UserMeasureGroups Is Nothing Then Exit Sub
                If MyMeasure.Level.UserMeasureGroups.Count <= 0 Then Exit Sub
                For Each myMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup In MyMeasure.Level.UserMeasureGroups
                    If myMeasureGroup.Measures.Count > 0 Then
                        For Each myMeasureTemp As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure In myMeasureGroup.Measures
                            ' Excluding the measure's own name keeps a self-reference in its
                            ' expression from listing it twice.
                            If Not myMeasureTemp.UniqueName.Equals(MyMeasure.UniqueName) Then
                                ' Matching is a case-insensitive substring test. For example, an
                                ' expression containing "[measures].[b]" matches a measure named
                                ' "[Measures].[B]".
                                If MyMeasure.WithMemberExpression.ToUpper().Contains(myMeasureTemp.UniqueName.ToUpper) Then
                                    MyStrings.Add(myMeasureTemp.UniqueName)
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Puts back into mvarInternalMeasures the user measure with this exact unique name, but
        ''' only if it has a WithMemberExpression. Only the user groups of mvarLevel are searched.
        ''' </summary>
        Private Sub ExtractWithMeasures(ByRef MyUniqueName As String)

            Try

                ' mvarLevel stays Nothing until AddMeasureGroups has run, so without a built tree
                ' nothing is added.
                If mvarLevel Is Nothing Then Exit Sub
                If Not mvarLevel.IsMeasureLevel Then Exit Sub
                If mvarLevel.UserMeasureGroups Is Nothing Then Exit Sub
                If mvarLevel.UserMeasureGroups.Count <= 0 Then Exit Sub

                For Each myMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup In mvarLevel.UserMeasureGroups
                    If myMeasureGroup.Measures.Count > 0 Then
                        For Each myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure In myMeasureGroup.Measures
                            ' Unlike the dependency search, this match is an exact, case-sensitive
                            ' Equals on the unique name.
                            If myMeasure.UniqueName.Equals(MyUniqueName) AndAlso Not myMeasure.WithMemberExpression = "" Then
                                mvarInternalMeasures.Add(myMeasure)
                            End If
                        Next
                    End If
                Next

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Maps Enter to OK, Escape to Cancel and F1 to Help. KeyPreview set in the constructor
        ''' lets these keys arrive even while the tree has focus.
        ''' </summary>
        Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles Me.KeyDown

            Select Case True
                Case e.KeyCode = Keys.Enter
                    OnButtonOkClick(Nothing, EventArgs.Empty)

                Case e.KeyCode = Keys.Escape
                    OnButtonCancelClick(Nothing, EventArgs.Empty)

                Case e.KeyCode = Keys.F1
                    OnButtonHelpClick(Nothing, EventArgs.Empty)

                Case Else
                    Return

            End Select

        End Sub

        ''' <summary>
        ''' Sets the button images and the form icon. The constructor doesn't call it; if any image
        ''' is missing, the exception is swallowed and later assignments in the block are skipped.
        ''' </summary>
        Public Sub SetButtonIcons()
            Try
                ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
                ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
                ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)

                Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
            Catch ex As Exception
            End Try
        End Sub

    End Class

End Namespace
