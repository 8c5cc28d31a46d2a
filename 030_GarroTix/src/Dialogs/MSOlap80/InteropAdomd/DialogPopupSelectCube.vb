' Lets the user pick a cube on an OLAP server by walking a tree from the server, through its
' databases, to their cubes, and hands the choice back through the read-only DialogOk, Server and
' Cube properties. The caller constructs the form with a server, then calls
' InitialiseControlState, which builds only the server and database levels. Cube nodes are loaded
' into a database node on demand, when that database is accepted with OK, Enter or a double-click.
' The two click handlers keep mvarSelectedNode and the OK button in step, and the other handlers
' read that field. Accepting a cube stores it and hides the form, so the caller can read the
' result afterwards.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Common

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogPopupSelectCube

    ''' <summary>
    ''' Server whose databases fill the tree; the Server property returns it as given.
    ''' </summary>
    Private mvarServer As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server
    ''' <summary>
    ''' The result: set only when a cube node is accepted in ButtonOk_Click, cleared by Cancel.
    ''' </summary>
    Private mvarCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
    Private mvarMembersTooltip As Common.Tooltips

    ''' <summary>
    ''' Node chosen by the last click. MouseDown and NodeMouseClick reset it to Nothing before
    ''' setting it, so a click on empty space leaves it Nothing and the OK and double-click handlers
    ''' then do nothing.
    ''' </summary>
    Private mvarSelectedNode As TreeNode
    ''' <summary>
    ''' Stays False until a cube is accepted, and Cancel sets it back to False, so callers should
    ''' check it before reading Cube.
    ''' </summary>
    Private mvarDialogOk As Boolean

    ''' <summary>
    ''' Only stores the server and localizes the texts; the tree stays empty until
    ''' InitialiseControlState runs. KeyPreview is turned on here so OnMeKeyDown sees Enter and
    ''' Escape before the focused control does.
    ''' </summary>
    Public Sub New(ByRef MyServer As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server, Optional ByRef MyILocalization As Constants.ILocalization = Nothing)

        ' This call is required by the designer.
        InitializeComponent()

        mvarServer = MyServer
        mvarCube = Nothing
        mvarSelectedNode = Nothing
        ' Reading TreeViewControl.Handle creates the tree's window handle if it does not exist
        ' yet, so the tooltip is tied to a real handle from construction on.
        mvarMembersTooltip = New Common.Tooltips(TreeViewControl.Handle.ToInt32, "", False)
        'Add any initialization after the InitializeComponent() call.
        Me.KeyPreview = True

        'localization
        Try
            'set language
            If MyILocalization IsNot Nothing Then
                'Language selection
                '[en hr fr de es]
                'default - en
                Dim myCultureInfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
                ' Starts from the same value the English case uses, so a language with no Case
                ' below keeps it.
                myCultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("")
                'get from object
                Select Case MyILocalization.SelectedLanguage
                    Case Constants.LanguageEnum.English
                        myCultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case Constants.LanguageEnum.Croatian
                        myCultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Constants.LanguageEnum.French
                        myCultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Constants.LanguageEnum.German
                        myCultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case Constants.LanguageEnum.Spanish
                        myCultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                    Case Else
                        'en - default
                End Select
                ' The Culture property of the resource class applies to every later lookup through
                ' that class, not just to this dialog.
                My.Resources.CubePlayerLocalization.Culture = myCultureInfo

            End If
            ' Runs with or without a localization object; without one, lookups use whatever
            ' culture the resource class already holds.
            Me.Text = My.Resources.CubePlayerLocalization.Z0002_DB_AND_CUBE_SELECT
            'main buttons
            Me.PanelTop.PanelText = ""
            ' Builds a four-line instruction, each line indented further than the one before: pick
            ' a database, press OK, pick a cube, press OK.
            Me.LabelDatabaseName.Text = My.Resources.CubePlayerLocalization.Z0002_SELECT_DATABASE + " ..." + vbCrLf + _
                "   ..." + My.Resources.CubePlayerLocalization.Z0002_SELECT_BUTTON_OK + " ..." + vbCrLf + _
                "         ..." + My.Resources.CubePlayerLocalization.Z0002_SELECT_CUBE + " ..." + vbCrLf + _
                "               ..." + My.Resources.CubePlayerLocalization.Z0002_SELECT_BUTTON_OK + "."
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds only the server and database levels of the tree. Cubes are added per database later,
    ''' by ButtonOk_Click or a double-click. Does nothing when no server was given.
    ''' </summary>
    Public Sub InitialiseControlState()
        If mvarServer Is Nothing Then Exit Sub

        ' A failing image or icon lookup is ignored so that the tree is still built.
        Try
            Me.Cursor = Cursors.WaitCursor

            'icons 
            Me.ButtonOk.Image = Me.ImageList16.Images(168)
            ' These indexes point into ImageList16, while the tree's node images come from
            ' ImageList16Olap.
            Me.ButtonCancel.Image = Me.ImageList16.Images(169)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try

        'add database nodes
        Me.TreeViewControl.ImageList = Me.ImageList16Olap
        ' Without an image list the tree stays empty and the colors below are not applied.
        If Me.TreeViewControl.ImageList Is Nothing Then Exit Sub

        ' Clearing first lets a second call rebuild the tree from scratch instead of adding a
        ' second server node.
        Me.TreeViewControl.SelectedNode = Nothing
        Me.TreeViewControl.Nodes.Clear()
        ' BeginUpdate suspends redrawing until EndUpdate below, so adding many database nodes
        ' repaints only once.
        Me.TreeViewControl.BeginUpdate()

        Dim myServerNode As TreeNode
        ' The server object goes in Tag, and every selectable node keeps its OLAP object in Tag
        ' the same way, which is what the click and OK handlers test by type.
        myServerNode = New TreeNode(mvarServer.DisplayName, 63, 63)
        myServerNode.Tag = mvarServer
        Me.TreeViewControl.Nodes.Add(myServerNode)
        Me.Cursor = Cursors.WaitCursor
        Me.AddDatabases(myServerNode)
        myServerNode.Expand()
        myServerNode.EnsureVisible()
        Me.Cursor = Cursors.WaitCursor
        Me.TreeViewControl.EndUpdate()
        Me.Cursor = Cursors.Default

        ' Colors are set last, after the tree is filled.
        Me.InitColors()
    End Sub

    ''' <summary>
    ''' Picks the form's visual style and panel colors from the type name of the current
    ''' ToolStripManager renderer, matching on the end of that name.
    ''' </summary>
    Private Sub InitColors()
        Try

            Dim needsRecolor As Boolean = True

            ' needsRecolor is always True, so each comparison just tests whether the renderer's
            ' type name ends with the given text, and the first match wins. Example: a type name
            ' ending in "Dark.Office2007Renderer" fails this test and takes the next branch.
            If needsRecolor = (ToolStripManager.Renderer.GetType().ToString().EndsWith("Black.Office2007Renderer")) Then
                ' C1RibbonColorTable property will be ignored for Black: 
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf needsRecolor = (ToolStripManager.Renderer.GetType().ToString().EndsWith("Dark.Office2007Renderer")) Then
                ' The dark theme uses the Black style but paints both panels mid-grey and makes
                ' the label text white.
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                Me.LabelDatabaseName.ForeColor = Color.White
                Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
            ElseIf needsRecolor = (ToolStripManager.Renderer.GetType().ToString().EndsWith("Light.Office2007Renderer")) Then
                ' The light theme uses the Silver style, pale grey panels and dark text on the top
                ' panel.
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
            ElseIf needsRecolor = (ToolStripManager.Renderer.GetType().ToString().EndsWith("Blaue.Office2007Renderer")) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                Me.BackColor = Color.White
            ElseIf needsRecolor = (ToolStripManager.Renderer.GetType().ToString().EndsWith("Silver.Office2007Renderer")) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End If
            ' Runs after every branch, so the form background is white whatever the theme.
            Me.BackColor = Color.White
        Catch ex As Exception
            ' The background is white even when reading the renderer fails.
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Adds one "Databases" group node under the server node, with one child per database and no
    ''' cubes yet. Nothing is added when the server is disconnected or has no databases.
    ''' </summary>
    Private Sub AddDatabases(ByVal MyServerNode As TreeNode)

        Dim myDatabase As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database
        Dim myRequestedDatabases As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database
        myRequestedDatabases = mvarServer.Databases("daj_misve_baze_koje_imash_123456_alinekocke")

        If mvarServer Is Nothing Then Exit Sub
        If Not mvarServer.IsConnected Then Exit Sub
        If mvarServer.Databases.Count <= 0 Then Exit Sub
        Dim myDatabases As TreeNode

        Me.Cursor = Cursors.WaitCursor

        myDatabases = New TreeNode("Databases", 0, 0)
        myDatabases.Tag = mvarServer.Databases
        MyServerNode.Nodes.Add(myDatabases)

        Me.Cursor = Cursors.WaitCursor

        Dim myTreeNode As TreeNode

        ' Database nodes follow the order in which the collection enumerates them.
        For Each myDatabase In mvarServer.Databases
            myTreeNode = New TreeNode(myDatabase.Name, 4, 4)
            myTreeNode.Tag = myDatabase
            'add cubes
            myDatabases.Nodes.Add(myTreeNode)
            Me.Cursor = Cursors.WaitCursor
        Next
        Me.Cursor = Cursors.WaitCursor
        Me.Cursor = Cursors.Default
        myDatabases.Expand()
    End Sub
    ''' <summary>
    ''' Builds the same "Databases" group as AddDatabases but fills each database node with its
    ''' cubes at once, picking the loader by the database's server type.
    ''' </summary>
    Private Sub AddDatabasesWithCubes(ByVal MyServerNode As TreeNode)

        Dim myDatabase As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database

        If mvarServer Is Nothing Then Exit Sub
        If Not mvarServer.IsConnected Then Exit Sub
        If mvarServer.Databases.Count <= 0 Then Exit Sub
        Dim myDatabases As TreeNode

        myDatabases = New TreeNode("Databases", 0, 0)
        myDatabases.Tag = mvarServer.Databases
        MyServerNode.Nodes.Add(myDatabases)

        Me.Cursor = Cursors.WaitCursor

        Dim myTreeNode As TreeNode

        For Each myDatabase In mvarServer.Databases
            myTreeNode = New TreeNode(myDatabase.Name, 4, 4)
            myTreeNode.Tag = myDatabase
            'add cubes
            Select Case myDatabase.ServerType
                Case Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2000
                    AddCubes(myDatabase, myTreeNode)
                Case Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2005
                    AddCubes90(myDatabase, myTreeNode)
                ' Any server type other than the two above falls back to the 2000-style loader.
                Case Else
                    AddCubes(myDatabase, myTreeNode)
            End Select
            ' The cube nodes are attached before the database node is added to the tree.
            myDatabases.Nodes.Add(myTreeNode)
        Next
        Me.Cursor = Cursors.Default
        myDatabases.Expand()
    End Sub

    ''' <summary>
    ''' Loader for MSOLAPServer_2005 databases. It walks Cubes once, skips entries whose IsCube is
    ''' False, and sorts the rest into a "Perspectives" group (IsPerspective) and a "Cubes" group.
    ''' </summary>
    Private Sub AddCubes90(ByVal myDatabase As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database, ByVal myNode As TreeNode)

        Dim myRequestedCubes As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        myRequestedCubes = myDatabase.Cubes("daj_misve_kocke_koje_imash_12345")
        Dim myCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube

        ' An empty Cubes collection adds nothing, so the database node keeps no children.
        If myDatabase.Cubes.Count > 0 Then
            Dim myCubes As TreeNode = Nothing
            Dim myTreeNode As TreeNode
            Dim myPerspectives As TreeNode = Nothing

            For Each myCube In myDatabase.Cubes
                'get virtual and others
                If myCube.IsCube = True Then
                    'on the level of database
                    If myCube.IsPerspective Then
                        ' Each group node is created when its first member turns up. A group
                        ' therefore appears only if it has a child, and whichever group's first
                        ' member comes first is added first. Example: for Sales (plain) followed
                        ' by SalesView (perspective), "Cubes" sits above "Perspectives".
                        If myPerspectives Is Nothing Then
                            myPerspectives = New TreeNode("Perspectives", 0, 0)
                            ' The perspective group is tagged with StandardCubes, the same as the
                            ' cube group below.
                            myPerspectives.Tag = myDatabase.StandardCubes
                            myNode.Nodes.Add(myPerspectives)
                        End If
                        ' Perspectives get image 45 and plain cubes image 5, so the two kinds look
                        ' different while both stay tagged as Cube.
                        myTreeNode = New TreeNode(myCube.Name, 45, 45)
                        myTreeNode.Tag = myCube
                        myPerspectives.Nodes.Add(myTreeNode)
                    Else
                        If myCubes Is Nothing Then
                            myCubes = New TreeNode("Cubes", 0, 0)
                            myCubes.Tag = myDatabase.StandardCubes
                            myNode.Nodes.Add(myCubes)
                        End If
                        myTreeNode = New TreeNode(myCube.Name, 5, 5)
                        myTreeNode.Tag = myCube
                        myCubes.Nodes.Add(myTreeNode)
                    End If
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Loader for MSOLAPServer_2000 and any unrecognized server type. It adds up to three groups in
    ''' a fixed order (standard, virtual, memory), each only when its collection has at least one
    ''' cube, with one node per cube tagged with that Cube.
    ''' </summary>
    Private Sub AddCubes(ByVal myDatabase As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database, ByVal myNode As TreeNode)

        Dim myRequestedCubes As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        myRequestedCubes = myDatabase.Cubes("daj_misve_kocke_koje_imash_12345")
        Dim myCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube

        'SYSTEM_CUBES
        If myDatabase.StandardCubes.Count > 0 Then
            Dim myCubes As TreeNode
            ' The group node is tagged with the whole collection, while each child is tagged with
            ' its own Cube.
            myCubes = New TreeNode("Standard cubes", 0, 0)
            myCubes.Tag = myDatabase.StandardCubes
            myNode.Nodes.Add(myCubes)
            Dim myTreeNode As TreeNode
            For Each myCube In myDatabase.StandardCubes
                myTreeNode = New TreeNode(myCube.Name, 5, 5)
                myTreeNode.Tag = myCube
                myCubes.Nodes.Add(myTreeNode)
            Next
        End If
        'VIRT_KOCKA
        If myDatabase.VirtualCubes.Count > 0 Then
            Dim myCubes As TreeNode
            ' Virtual cubes use the same image as standard cubes; only the group label tells them
            ' apart.
            myCubes = New TreeNode("Virtual cubes", 0, 0)
            myCubes.Tag = myDatabase.VirtualCubes
            myNode.Nodes.Add(myCubes)
            Dim myTreeNode As TreeNode
            For Each myCube In myDatabase.VirtualCubes
                myTreeNode = New TreeNode(myCube.Name, 5, 5)
                myTreeNode.Tag = myCube
                myCubes.Nodes.Add(myTreeNode)
            Next
        End If
        'MEM_KOCKA
        If myDatabase.MemoryCubes.Count > 0 Then
            Dim myCubes As TreeNode
            ' Memory cubes are listed last, after the standard and virtual groups.
            myCubes = New TreeNode("Memory cubes", 0, 0)
            myCubes.Tag = myDatabase.MemoryCubes
            myNode.Nodes.Add(myCubes)
            Dim myTreeNode As TreeNode
            For Each myCube In myDatabase.MemoryCubes
                myTreeNode = New TreeNode(myCube.Name, 5, 5)
                myTreeNode.Tag = myCube
                myCubes.Nodes.Add(myTreeNode)
            Next
        End If
    End Sub


    ''' <summary>
    ''' True only after a cube was accepted; read it once the dialog has been hidden.
    ''' </summary>
    ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
    ReadOnly Property Server() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server
        Get
            Return mvarServer
        End Get
    End Property
    ''' <summary>
    ''' The accepted cube, or Nothing after Cancel or when no cube was accepted.
    ''' </summary>
    ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            Return mvarCube
        End Get
    End Property

#Region " Handlers "
    ''' <summary>
    ''' Returns the node only when the point lies inside that node's Bounds, the label rectangle, so
    ''' a point on the node's row but outside its label gives Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode

        Dim myNode As TreeNode = TreeViewControl.GetNodeAt(x, y)
        If Not myNode Is Nothing Then
            Dim pt As Point
            pt = Nothing
            pt.X = x
            pt.Y = y
            Dim rec As Rectangle = myNode.Bounds
            If rec.Contains(pt) Then
                Return myNode
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' A double-click accepts through ButtonOk_Click: a cube node closes the dialog with that cube,
    ''' and a database node loads its cubes.
    ''' </summary>
    Private Sub TreeViewControl_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewControl.DoubleClick
        'double click
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag.GetType() IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) _
            AndAlso mvarSelectedNode.Tag.GetType() IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database) Then Exit Sub
        ' Only a cube or a database gets past the guard above.
        Me.ButtonOk.Enabled = True
        ' OK is enabled first because the MouseDown of the second click leaves it disabled for a
        ' database node; ButtonOk_Click itself does not check Enabled.
        ButtonOk_Click(Nothing, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Clears the selection and disables OK on every press, then selects the node only when the
    ''' press lands on its label and the node has a Tag. Here OK is enabled for cubes only.
    ''' </summary>
    Private Sub TreeViewControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown
        Me.ButtonOk.Enabled = False
        mvarSelectedNode = Nothing
        TreeViewControl.SelectedNode = Nothing
        Dim myOlapObject As Object

        Dim myNode As TreeNode = NodeHitTest(e.X, e.Y)
        If myNode Is Nothing Then Exit Sub
        If myNode.Tag Is Nothing Then Exit Sub
        myOlapObject = myNode.Tag
        TreeViewControl.SelectedNode = myNode
        mvarSelectedNode = myNode
        '1. enable for cubes
        Me.ButtonOk.Enabled = mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube)
    End Sub

    ''' <summary>
    ''' Hides instead of closing, so the caller can still read DialogOk (now False) and Cube (now
    ''' Nothing).
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        Try
            mvarCube = Nothing
            mvarDialogOk = False
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This has two roles. For a Database node it loads that database's cubes under the node and
    ''' expands it, and the dialog stays open. Only for a Cube node does it store the result, set
    ''' DialogOk and hide the form. An exception restores the cursor and is shown in a message box;
    ''' the dialog stays open in whatever state it reached.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        Try
            Dim myDatabase As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database = Nothing

            If mvarSelectedNode Is Nothing Then Exit Sub
            If mvarSelectedNode.Tag Is Nothing Then Exit Sub
            'database
            If mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database) Then
                ' Clearing the old children first makes reloading repeatable, so opening the same
                ' database twice rebuilds its cube nodes instead of doubling them.
                If Not mvarSelectedNode.Nodes Is Nothing AndAlso mvarSelectedNode.Nodes.Count > 0 Then
                    Me.Cursor = Cursors.WaitCursor
                    mvarSelectedNode.Nodes.Clear()
                End If
                Dim myDatabases As TreeNode
                Me.Cursor = Cursors.WaitCursor
                myDatabase = mvarSelectedNode.Tag
                myDatabases = New TreeNode(myDatabase.Name, 4, 4)
                myDatabases.Tag = myDatabase

                ' Same server-type dispatch as AddDatabasesWithCubes; unknown types go through
                ' AddCubes.
                Select Case myDatabase.ServerType
                    Case Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2000
                        Me.Cursor = Cursors.WaitCursor
                        AddCubes(myDatabase, mvarSelectedNode)
                    Case Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2005
                        Me.Cursor = Cursors.WaitCursor
                        AddCubes90(myDatabase, mvarSelectedNode)
                    Case Else
                        Me.Cursor = Cursors.WaitCursor
                        AddCubes(myDatabase, mvarSelectedNode)
                End Select

                ' The raw cube count decides the outcome: with cubes the node expands, and with
                ' none a notice is shown. Example: a 2005 database whose only entries have IsCube
                ' False gets no child nodes, yet its count is above zero, so it expands silently.
                If Not myDatabase Is Nothing AndAlso Not myDatabase.Cubes Is Nothing AndAlso myDatabase.Cubes.Count > 0 Then
                    Me.Cursor = Cursors.WaitCursor
                    mvarSelectedNode.Expand()
                    Me.Cursor = Cursors.Default
                ElseIf Not myDatabase Is Nothing AndAlso Not myDatabase.Cubes Is Nothing AndAlso myDatabase.Cubes.Count = 0 Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0003_NO_CUBES, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    mvarSelectedNode.Expand()
                End If
                Me.Cursor = Cursors.Default
                ' Returns before the cube branch, so accepting a database never sets DialogOk or
                ' hides the form.
                Exit Sub
            End If
            'cube
            If Not mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) Then Exit Sub
            ' Tag is typed Object; the type check just above ensures it holds a Cube.
            mvarCube = mvarSelectedNode.Tag

            mvarDialogOk = True
            ' Hide keeps the form and its fields alive for the caller to read.
            Me.Hide()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Enter calls ButtonOk_Click directly whatever the button's Enabled state, and that method's
    ''' own checks on the selected node decide what happens; Escape cancels.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Enter Then
            'execute
            ButtonOk_Click(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            ButtonCancel_Click(Nothing, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Takes the node from the event instead of NodeHitTest and, unlike MouseDown, enables OK for
    ''' database nodes as well as cubes. It is raised after MouseDown for the same click, so a click
    ''' on a database label ends with OK enabled.
    ''' </summary>
    Private Sub TreeViewControl_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeViewControl.NodeMouseClick
        Me.ButtonOk.Enabled = False
        mvarSelectedNode = Nothing
        TreeViewControl.SelectedNode = Nothing
        If e.Node Is Nothing Then Exit Sub
        If e.Node.Tag Is Nothing Then Exit Sub
        TreeViewControl.SelectedNode = e.Node
        mvarSelectedNode = e.Node
        '1. enable for cubes
        Me.ButtonOk.Enabled = mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) _
            Or mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database)
    End Sub
#End Region

    Private Sub PanelTop_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelTop.Paint

    End Sub

    ''' <summary>
    ''' Loads cubes into a double-clicked database node the same way as the database branch of
    ''' ButtonOk_Click, and never accepts a cube. It acts on mvarSelectedNode, which the click
    ''' handlers set before this event.
    ''' </summary>
    Private Sub TreeViewControl_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeViewControl.NodeMouseDoubleClick
        Try
            Dim myDatabase As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database = Nothing

            If mvarSelectedNode Is Nothing Then Exit Sub
            If mvarSelectedNode.Tag Is Nothing Then Exit Sub
            'database
            If Not TypeOf mvarSelectedNode.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database Then Exit Sub

            ' Clearing first means a repeated double-click rebuilds the children instead of
            ' duplicating them.
            If Not mvarSelectedNode.Nodes Is Nothing AndAlso mvarSelectedNode.Nodes.Count > 0 Then
                'reuse
                mvarSelectedNode.Nodes.Clear()
            End If
            Dim myDatabases As TreeNode
            myDatabase = mvarSelectedNode.Tag
            myDatabases = New TreeNode(myDatabase.Name, 4, 4)
            myDatabases.Tag = myDatabase
            Me.Cursor = Cursors.WaitCursor
            Dim myCubes As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = myDatabase.Cubes("daj_misve_kocke_koje_imash_12345")
            Me.Cursor = Cursors.WaitCursor

            Select Case myDatabase.ServerType
                Case Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2000
                    Me.Cursor = Cursors.WaitCursor
                    AddCubes(myDatabase, mvarSelectedNode)
                Case Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2005
                    Me.Cursor = Cursors.WaitCursor
                    AddCubes90(myDatabase, mvarSelectedNode)
                Case Else
                    Me.Cursor = Cursors.WaitCursor
                    AddCubes(myDatabase, mvarSelectedNode)
            End Select
            ' The cursor is restored before the count check, so the no-cubes notice appears with
            ' the normal cursor.
            Me.Cursor = Cursors.Default
            If Not myDatabase Is Nothing AndAlso Not myDatabase.Cubes Is Nothing AndAlso myDatabase.Cubes.Count > 0 Then
                Me.Cursor = Cursors.WaitCursor
                mvarSelectedNode.Expand()
                Me.Cursor = Cursors.Default
            ElseIf Not myDatabase Is Nothing AndAlso Not myDatabase.Cubes Is Nothing AndAlso myDatabase.Cubes.Count = 0 Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0003_NO_CUBES, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                mvarSelectedNode.Expand()
            End If
        Catch ex As Exception
            ' On a failure the cursor is restored and the message is shown, and the node keeps
            ' whatever children were added before the error.
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
End Namespace
