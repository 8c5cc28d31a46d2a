Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Namespace Controls.MSOlap80.InteropAdomd
''' <summary>
''' A class to represent a control that provides an OLAP cube server heirarchy.
''' </summary>
Public Class OlapCubeSource

#Region "Member Variables"

    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"

#End Region

#Region "Structural Constructs"

    ''' <summary>
    ''' Raised when the selected node changes, with the property that has changed and the object that the selected node represents
    ''' </summary>
    ''' <remarks>Use the changed property to check whether it includes the node of the property you are interested in</remarks>
    Public Shadows Event PropertyEvent As PropertyHandler
#End Region

#Region "Constructors and disposal"

    ''' <summary>
    ''' Create the object and initialise
    ''' </summary>
    Public Sub New()
        ' No server is set yet, so InitialiseControlState only clears the tree.
        MyBase.New()
        InitializeComponent()
        mvarServer = Nothing
        mvarExpandAllNodes = False

        InitialiseControlState()
    End Sub

    ''' <summary>
    ''' Create the object, initialise and load with a server object.
    ''' </summary>
    ''' <param name="MyServer">Olap server object</param>
    ''' <param name="MyShowHeaders">Indicates whether the hybrid header controls are shown.</param>
    ''' <param name="MyShowMenu">Flag to indicate whether the search menu is shown.</param>
    ''' <param name="MyShowTooltip">Flag to indicate whether the tooltip is shown when application requires.</param>
    Public Sub New(ByRef MyServer As Server, Optional ByVal MyShowHeaders As Boolean = True, Optional ByVal MyShowMenu As Boolean = True, Optional ByVal MyShowTooltip As Boolean = True)

        Me.New()
        Me.ShowHeaders = MyShowHeaders
        Me.ShowMenu = MyShowMenu
        Me.ShowToolTip = MyShowTooltip
        Me.Server = MyServer
    End Sub

    Private Sub InitialiseControlState()
        ' The tree is only rebuilt when it can be used. In the designer it is left alone, so no
        ' server object is touched at design time.
        If Me.IsDisposed Then Return
        If Me.DesignMode Then Return
        If Me.TreeViewControl.IsDisposed Then Return

        Dim ServerNode As TreeNode
        ' The selection is cleared before the nodes are removed. The tree is emptied even when no
        ' server is set, so a Nothing server leaves a blank tree and blank header labels stay as
        ' they were.
        Me.TreeViewControl.SelectedNode = Nothing
        Me.TreeViewControl.Nodes.Clear()
        If mvarServer Is Nothing Then Return
        SHServer.Text = mvarServer.DisplayName

        ' Redrawing is suspended while the whole server subtree is built, and resumes at
        ' EndUpdate.
        Me.TreeViewControl.BeginUpdate()
        ServerNode = New TreeNode(mvarServer.DisplayName, 2, 2)
        ServerNode.Tag = mvarServer
        Me.TreeViewControl.Nodes.Add(ServerNode)
        AddDatabases(ServerNode)
        ' With ExpandAllNodes False, only the server node is expanded here. AddDatabases has
        ' already expanded the Databases node.
        If mvarExpandAllNodes Then
            ServerNode.ExpandAll()
        Else
            ServerNode.Expand()
        End If
        ' Scrolls so the server node is in view after the rebuild.
        ServerNode.EnsureVisible()
        Me.TreeViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' No Databases node is added for a disconnected server or one with no databases, so the server
    ''' node then has no children.
    ''' </summary>
    Private Sub AddDatabases(ByVal MyServerNode As TreeNode)
        If mvarServer Is Nothing Then Return
        If mvarServer.IsConnected = False Then Return
        If mvarServer.Databases.Count <= 0 Then Return

        Dim DatabasesNode As TreeNode
        Dim DatabaseNode As TreeNode

        DatabasesNode = New TreeNode("Databases", 0, 0)
        DatabasesNode.Tag = mvarServer.Databases
        MyServerNode.Nodes.Add(DatabasesNode)
        For Each thisDatabase As Database In mvarServer.Databases
            DatabaseNode = New TreeNode(thisDatabase.Name, 3, 3)
            DatabaseNode.Tag = thisDatabase

            ' Analysis Services 90 databases hold every cube in one Cubes collection. Any other or
            ' unknown server type uses the separate standard, virtual and memory collections.
            Select Case thisDatabase.ServerType
                Case OlapServerType.MSOLAPServer_2000
                    AddCubes(thisDatabase, DatabaseNode)
                Case OlapServerType.MSOLAPServer_2005
                    AddCubes90(thisDatabase, DatabaseNode)
                Case Else
                    AddCubes(thisDatabase, DatabaseNode)
            End Select

            ' Each database node is attached only after its cube groups are built.
            DatabasesNode.Nodes.Add(DatabaseNode)
        Next
        DatabasesNode.Expand()
    End Sub

    ''' <summary>
    ''' Group nodes are created only when the first matching cube appears, so a database with no
    ''' perspectives gets no Perspectives node. Entries whose IsCube is False are skipped.
    ''' </summary>
    Private Sub AddCubes90(ByVal myDatabase As Database, ByVal myNode As TreeNode)
        If myDatabase.Cubes.Count <= 0 Then Return

        Dim StandardCubesNode As TreeNode = Nothing
        Dim CubeNode As TreeNode
        Dim PerspectivesNode As TreeNode = Nothing

        'Adomd 90 and above incorporates all cubes into one collection including perspectives and standard cubes
        'So the collection database.cubes is used rather than the two relevant collections

        For Each thisCube As Cube In myDatabase.Cubes
            If thisCube.IsCube Then
                If thisCube.IsPerspective Then
                    If PerspectivesNode Is Nothing Then
                        PerspectivesNode = New TreeNode("Perspectives", 0, 0)
                        PerspectivesNode.Tag = myDatabase.StandardCubes
                        myNode.Nodes.Add(PerspectivesNode)
                    End If
                    ' Image index 7 sets perspectives apart from cubes, which use 4.
                    CubeNode = New TreeNode(thisCube.Name, 7, 7)
                    CubeNode.Tag = thisCube
                    PerspectivesNode.Nodes.Add(CubeNode)
                Else
                    If StandardCubesNode Is Nothing Then
                        StandardCubesNode = New TreeNode("Cubes", 0, 0)
                        StandardCubesNode.Tag = myDatabase.StandardCubes
                        myNode.Nodes.Add(StandardCubesNode)
                    End If
                    CubeNode = New TreeNode(thisCube.Name, 4, 4)
                    CubeNode.Tag = thisCube
                    StandardCubesNode.Nodes.Add(CubeNode)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each group is added only when its collection is non-empty. The order is always standard,
    ''' virtual, then memory.
    ''' </summary>
    Private Sub AddCubes(ByVal myDatabase As Database, ByVal myNode As TreeNode)
        If myDatabase.StandardCubes.Count > 0 Then
            Dim StandardCubesNode As TreeNode
            Dim CubeNode As TreeNode

            StandardCubesNode = New TreeNode("Standard cubes", 0, 0)
            StandardCubesNode.Tag = myDatabase.StandardCubes
            myNode.Nodes.Add(StandardCubesNode)
            For Each thisCube As Cube In myDatabase.StandardCubes
                CubeNode = New TreeNode(thisCube.Name, 4, 4)
                CubeNode.Tag = thisCube
                StandardCubesNode.Nodes.Add(CubeNode)
            Next
        End If
        If myDatabase.VirtualCubes.Count > 0 Then
            Dim VirtualCubesNode As TreeNode
            Dim CubeNode As TreeNode

            VirtualCubesNode = New TreeNode("Virtual cubes", 0, 0)
            VirtualCubesNode.Tag = myDatabase.VirtualCubes
            myNode.Nodes.Add(VirtualCubesNode)
            For Each thisCube As Cube In myDatabase.VirtualCubes
                CubeNode = New TreeNode(thisCube.Name, 4, 4)
                CubeNode.Tag = thisCube
                VirtualCubesNode.Nodes.Add(CubeNode)
            Next
        End If
        If myDatabase.MemoryCubes.Count > 0 Then
            Dim MemoryCubesNode As TreeNode
            Dim CubeNode As TreeNode

            MemoryCubesNode = New TreeNode("Memory cubes", 0, 0)
            MemoryCubesNode.Tag = myDatabase.MemoryCubes
            myNode.Nodes.Add(MemoryCubesNode)
            For Each thisCube As Cube In myDatabase.MemoryCubes
                CubeNode = New TreeNode(thisCube.Name, 4, 4)
                CubeNode.Tag = thisCube
                MemoryCubesNode.Nodes.Add(CubeNode)
            Next
        End If
    End Sub

#End Region

#Region "Properties"

#Region "Server"

    ''' <summary>
    ''' Reference to the relavent olap server
    ''' </summary>
    ''' <value>Contains the selected server object</value>
    ''' <returns>Contains the selected server object</returns>
    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property Server() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server
        Get
            Return mvarServer
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server)
            ' Every assignment rebuilds the tree, even with the same server. The current selection
            ' and expansion state are lost.
            mvarServer = Value
            InitialiseControlState()
        End Set
    End Property
    ''' <summary>
    ''' Nothing means the tree shows no nodes.
    ''' </summary>
    Private mvarServer As Server

#End Region

#Region "ExpandAllNodes"

    ''' <summary>
    ''' Indicates whether to expand all nodes or just the top level node
    ''' </summary>
    ''' <value>True to expand all, else false.</value>
    ''' <returns>True if expanding all nodes on display, else false.</returns>
    Public Property ExpandAllNodes() As Boolean
        Get
            Return mvarExpandAllNodes
        End Get
        Set(ByVal Value As Boolean)
            ' Changing this does not rebuild the tree. It takes effect the next time Server is
            ' set.
            mvarExpandAllNodes = Value
        End Set
    End Property
    Dim mvarExpandAllNodes As Boolean

#End Region

#End Region

    ''' <summary>
    ''' No action is taken on a mouse up on the node
    ''' </summary>
    ''' <param name="sender">The treeview</param>
    ''' <param name="MyEventArgs">The event args</param>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal MyEventArgs As System.Windows.Forms.MouseEventArgs)

    End Sub


    ''' <summary>
    ''' No action is taken on a mouse move on the node
    ''' </summary>
    ''' <param name="sender">The treeview</param>
    ''' <param name="MyEventArgs">The event args</param>
    Protected Overrides Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal MyEventArgs As System.Windows.Forms.MouseEventArgs)
    End Sub


    ''' <summary>
    ''' Respond to a mouse down on the node
    ''' </summary>
    ''' <param name="sender">The treeview</param>
    ''' <param name="MyEventArgs">The event args</param>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal MyEventArgs As System.Windows.Forms.MouseEventArgs)

        Dim ActiveObject As Object
        Dim ClickedNode As TreeNode

        'Unselect the node
        TreeViewControl.SelectedNode = Nothing
        ' All three header labels are reset before the hit test, so a click away from any node
        ' never leaves names from an earlier selection.
        SHServer.Text = "(not selected)"
        SHDatabase.Text = "(not selected)"
        SHCube.Text = "(not selected)"
        'This will avoid anomalous populated values that indicate a selected object in spite of no node being selected 

        ClickedNode = NodeHitTest(MyEventArgs.X, MyEventArgs.Y)

        'Default response as no selection
        RaiseEvent PropertyEvent(Me, [Property].NoSelection, Nothing)
        ' PropertyEvent has already been raised with None. A click on empty space or on a node
        ' with no Tag leaves listeners with that, and a tagged node raises a second event naming
        ' its object.
        If ClickedNode Is Nothing Then Return 'e.g. a click outside a node
        If ClickedNode.Tag Is Nothing Then Return

        ActiveObject = ClickedNode.Tag
        ' The node is selected before the event is raised, so handlers reading SelectedNode see
        ' the clicked node.
        TreeViewControl.SelectedNode = ClickedNode

        ' The node's object type is matched by its full type name as a string, so renaming or
        ' moving any of these classes sends clicks on that node to Case Else, which reports no
        ' selection.
        Select Case ClickedNode.Tag.GetType.FullName
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Servers"
                SHServer.Text = "(not selected)"
                SHDatabase.Text = "(not selected)"
                SHCube.Text = "(not selected)"
                RaiseEvent PropertyEvent(Me, [Property].ServersSelected, ActiveObject)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server"
                SHServer.Text = CType(ClickedNode.Tag, Server).DisplayName
                SHDatabase.Text = "(not selected)"
                SHCube.Text = "(not selected)"
                RaiseEvent PropertyEvent(Me, [Property].ServerSelected, ActiveObject)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Databases"
                SHServer.Text = CType(ClickedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Databases).Server.DisplayName
                SHDatabase.Text = "(not selected)"
                SHCube.Text = "(not selected)"
                RaiseEvent PropertyEvent(Me, [Property].DatabasesSelected, ActiveObject)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database"
                SHServer.Text = CType(ClickedNode.Tag, Database).Server.DisplayName
                SHDatabase.Text = CType(ClickedNode.Tag, Database).Name
                SHCube.Text = "(not selected)"
                RaiseEvent PropertyEvent(Me, [Property].DatabaseSelected, ActiveObject)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cubes"
                SHServer.Text = CType(ClickedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cubes).Server.DisplayName
                ' Cubes.Database is converted to Database to read its Name.
                SHDatabase.Text = CType(CType(ClickedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cubes).Database, Database).Name
                SHCube.Text = "(not selected)"
                RaiseEvent PropertyEvent(Me, [Property].CubesSelected, ActiveObject)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube"
                SHServer.Text = CType(ClickedNode.Tag, Cube).Server.DisplayName
                SHDatabase.Text = CType(CType(ClickedNode.Tag, Cube).Database, Database).Name
                SHCube.Text = CType(ClickedNode.Tag, Cube).Name
                RaiseEvent PropertyEvent(Me, [Property].CubeSelected, ActiveObject)
            Case Else
                SHServer.Text = "(not selected)"
                SHDatabase.Text = "(not selected)"
                SHCube.Text = "(not selected)"
                RaiseEvent PropertyEvent(Me, [Property].NoSelection, Nothing)
        End Select
        Return

    End Sub


End Class
End Namespace
