' Builds a server-selection dialog with five tabbed pages; only the network page does real work in
' this class, by browsing the Windows network on a background thread. Clicking the network page or
' its refresh label starts a worker thread that walks the network resources with the Win32 WNet
' enumeration functions, recursing from the root down to server level. Each found resource is
' handed back to the UI thread through Invoke, where AddTreeNode adds it to tvNetworkBrowser and
' stores an IconIndex in its Tag. Mouse clicks then read that Tag to enable the connect label only
' for servers. Icons are loaded once from embedded resources, and IconIndex must stay in step with
' the order they are loaded.
Imports System.IO
Imports System.Reflection
Imports System.Threading

Imports GarroTix.Common

Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Dialogs.MSOlap80.AdomdControlBase
Partial Public Class DialogSelectServer

#Region "Control Declarations: Protected Enum(s)"

    ''' <summary>
    ''' Each member's value is the position of an icon in ImageList16, so the order must match the
    ''' load order in PrepareIcons exactly. For example, icoServer = 7 is the eighth icon loaded,
    ''' Network.Server.ico. The same values are stored in tree node Tags to mark node kinds.
    ''' </summary>
    Protected Enum IconIndex
        icoOpenedConnections
        icoRegisteredServers
        icoNetwork
        icoInternet
        icoOthers
        icoNetorkRoot
        icoNetworkNet
        icoServer
        icoDelete
        icoServerConnected
        icoServerUnknown
        icoProperties
        icoRefresh
        icoStop
    End Enum

#End Region

#Region "Control Declarations: Protected Const(s)"

    ''' <summary>
    ''' Page positions of tabMain compared against SelectedPageIndex; they must follow the order of
    ''' the pages in the tab control.
    ''' </summary>
    Protected Const TAB_OPENED_CONNECTIONS As Integer = 0
    Protected Const TAB_REGISTERED_SERVERS As Integer = 1
    Protected Const TAB_NETWORK As Integer = 2
    Protected Const TAB_INTERNET As Integer = 3
    Protected Const TAB_OTHERS As Integer = 4

#End Region

#Region "Control Declarations: Protected Threading(s)"

    ''' <summary>
    ''' Holds the most recent enumeration thread so the stop label can abort it; replaced by each
    ''' refresh.
    ''' </summary>
    Protected mvarWorkerThread As Thread

#End Region

#Region "Control Declarations: Protected Variable(s)"

    ''' <summary>
    ''' Stays False until the constructor finishes, so tab selection events raised during
    ''' construction are ignored by OntabMainSelectionChanged.
    ''' </summary>
    Protected mvarFirstPass As Boolean = False

#End Region

#Region "Control Constructors(s)"

    ''' <summary>
    ''' InitializeComponent must run first, because the image lists, labels and tab control used
    ''' below are created there.
    ''' </summary>
    Public Sub New()
        'required
        InitializeComponent()

        Me.PrepareHeaderIcons()
        Me.PrepareIcons()

        ' Selecting page 0 here happens before mvarFirstPass is set, so it does not start any page
        ' initialisation.
        Me.tabMain.SelectedPageIndex = 0

        Me.mvarFirstPass = True
    End Sub

#End Region

#Region "Control Methods(s): Protected"

    ''' <summary>
    ''' Fills a 32x32, 32-bit image list with one embedded icon and shows it in the top panel, which
    ''' takes image 0.
    ''' </summary>
    Protected Overridable Sub PrepareHeaderIcons()
        Me.ImageListHeader.Images.Clear()
        Me.ImageListHeader.ColorDepth = ColorDepth.Depth32Bit
        Me.ImageListHeader.ImageSize = New Size(32, 32)

        Dim _Assembly As Assembly = Assembly.GetExecutingAssembly
        Dim _Icon As Icon
        Dim _IconStream As Stream

        ' The name must match the embedded manifest resource name exactly, otherwise no stream is
        ' returned and the icon cannot be built.
        _IconStream = _Assembly.GetManifestResourceStream("Select.Server.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageListHeader)
        _Icon.Dispose()

        PanelTop.Image = Me.ImageListHeader.Images(0)

    End Sub

    ''' <summary>
    ''' Loads the fourteen 16x16 icons in IconIndex order, assigns them to the tabs, tree and action
    ''' labels, and sets the labels' starting state.
    ''' </summary>
    Protected Overridable Sub PrepareIcons()
        Me.ImageList16.Images.Clear()
        Me.ImageList16.ColorDepth = ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New Size(16, 16)

        Dim _Assembly As Assembly = Assembly.GetExecutingAssembly
        Dim _Icon As Icon
        Dim _IconStream As Stream

        ' Position 0, matching icoOpenedConnections; every following load moves up one position.
        _IconStream = _Assembly.GetManifestResourceStream("Data.DataSourceView.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Network.Servers.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Network.Network.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("General.Internet.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("General.History.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Network.Root.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Network.Net.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Network.Server.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Edit.Delete.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Network.ServerConnected.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Network.ServerUnknown.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Edit.Properties.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Edit.Refresh.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        _IconStream = _Assembly.GetManifestResourceStream("Edit.Stop.ico")
        _Icon = New Icon(_IconStream)
        AlphaImagelist.AddFromImage(_Icon, Me.ImageList16)
        _Icon.Dispose()

        ' The tree shares this list, so node ImageIndex values set in AddTreeNode index into the
        ' same fourteen icons.
        Me.tabMain.ImageList = Me.ImageList16
        Me.tvNetworkBrowser.ImageList = Me.ImageList16

        Me.tpOpenedConnections.ImageIndex = IconIndex.icoOpenedConnections
        Me.tpRegisteredServers.ImageIndex = IconIndex.icoRegisteredServers
        Me.tpNetwork.ImageIndex = IconIndex.icoNetwork
        Me.tpInternet.ImageIndex = IconIndex.icoInternet
        Me.tpOthers.ImageIndex = IconIndex.icoOthers

        Me.LabelNetworkConnect.Image = Me.ImageList16.Images(IconIndex.icoServerConnected)
        Me.LabelNetworkRefresh.Image = Me.ImageList16.Images(IconIndex.icoRefresh)
        Me.LabelNetworkStop.Image = Me.ImageList16.Images(IconIndex.icoStop)
        Me.LabelOthersConnect.Image = Me.ImageList16.Images(IconIndex.icoServerConnected)

        Me.LabelOpenedDisconnect.Image = Me.ImageList16.Images(IconIndex.icoServerUnknown)
        Me.LabelOpenedRefresh.Image = Me.ImageList16.Images(IconIndex.icoRefresh)
        Me.LabelRegisteredConnect.Image = Me.ImageList16.Images(IconIndex.icoServerConnected)
        Me.LabelRegisteredDelete.Image = Me.ImageList16.Images(IconIndex.icoDelete)
        Me.LabelRegisteredRefresh.Image = Me.ImageList16.Images(IconIndex.icoRefresh)

        ' At start only the network refresh label is usable; connect, stop and the other page
        ' actions wait for a selection or a running enumeration.
        Me.LabelNetworkConnect.Enabled = False
        Me.LabelNetworkRefresh.Enabled = True
        Me.LabelNetworkStop.Enabled = False
        Me.LabelOthersConnect.Enabled = False

        Me.LabelOpenedDisconnect.Enabled = False
        Me.LabelOpenedRefresh.Enabled = False

        Me.LabelRegisteredConnect.Enabled = False
        Me.LabelRegisteredDelete.Enabled = False
        Me.LabelRegisteredRefresh.Enabled = False

    End Sub

    Protected Overridable Sub InitialiseOpenedConnections()

    End Sub

    Protected Overridable Sub InitialiseRegisteredServers()


    End Sub

    ''' <summary>
    ''' Starts a network scan by calling the refresh handler directly with no sender.
    ''' </summary>
    Protected Overridable Sub InitialiseNetwork()


        Me.OnLabelNetworkRefresh(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Empty body.
    ''' </summary>
    Protected Overridable Sub PopulateTreeOpenedConnections( _
         ByVal MyNode As System.Windows.Forms.TreeNode, _
         ByVal MyOrigin As Integer _
         )


    End Sub

    'Enumerate Network Resources to get at the Servers and their Provides
    Protected Overridable Sub EnumerateResources()
        ' Runs on the worker thread started by OnLabelNetworkRefresh. It creates the root node and
        ' then walks the network beneath it.
        Dim _Result As Object

        Dim _UpdateTreeNode As New Network.UpdateTreeNode(AddressOf AddTreeNode)
        ' Controls must be touched only on the thread that created them, so the node is added
        ' through Invoke. The returned TreeNode becomes the parent passed to EnumResources.
        _Result = Me.Invoke( _
             _UpdateTreeNode, _
             New Object() {Nothing, "RESOURCEDISPLAYTYPE_ROOT", "Enterprise Network"} _
             )

        'We Create a Root Node and then
        'Recursive function to enumerate network resources
        Threading.Thread.Sleep(60)

        '--- List Roots
        EnumResources(Nothing, _Result)

    End Sub

    'Recursive function to enumerate network resources
    Protected Overridable Sub EnumResources( _
         ByVal myObject As Object, _
         ByVal Node As Object _
         )
        ' Lists the children of one resource and adds each as a node under Node, then recurses
        ' into every child that is not a server. Servers are leaves, so their shares are never
        ' listed. Any exception, including one raised by AddTreeNode and passed back through
        ' Invoke, silently ends the listing at this level. The Finally block still frees the
        ' buffer and closes the enumeration handle.
        Dim _Return As Integer

        Dim _hEnum As IntPtr = New System.IntPtr()
        Dim _Buffer As IntPtr = IntPtr.Zero
        Try
            _Return = Network.Mprdll.WNetOpenEnum( _
                 Network.ResourceScopes.RESOURCE_GLOBALNET, _
                 Network.ResourceTypes.RESOURCETYPE_ANY, _
                 Network.ResourceUsages.RESOURCEUSAGE_ALL, _
                 myObject, _
                 _hEnum _
                 )
            ' A failed open leaves _Buffer at Zero, so Finally frees nothing; the handle is closed
            ' only if it was set.
            If (_Return <> 0) Then Exit Sub

            Dim _MemberCount As Integer
            Dim _BufferSize As Integer = 16384

            'Allocate initial buffer
            _Buffer = Runtime.InteropServices.Marshal.AllocHGlobal(_BufferSize)

            '--- Loop until enum fails or all resources are enumerated
            Do
                'Initialize members written on every loop
                _MemberCount = -1
                ' WNetEnumResource overwrites both the count and the size, so they are reset each
                ' pass. A count of -1 asks for as many entries as fit in 16384 bytes.
                _BufferSize = 16384

                _Return = Network.Mprdll.WNetEnumResource( _
                     _hEnum, _
                     _MemberCount, _
                     _Buffer, _
                     _BufferSize _
                     )

                'If nothing is retrieved, exit loop
                If (_Return <> 0) Or (_MemberCount < 1) Then Exit Do


                'Calculate offset
                Dim _Offset As Long
                ' The buffer starts with an array of NETRESOURCE structures; _Offset steps through
                ' them by the structure size.
                _Offset = _Buffer.ToInt64

                'New resource
                Dim _Resource As Network.NETRESOURCE
                Dim _Node As Object

                For Index As Integer = 0 To _MemberCount - 1
                    Dim _Ptr As IntPtr
                    _Ptr = New IntPtr(_Offset)
                    _Resource = CType(Runtime.InteropServices.Marshal.PtrToStructure( _
                         _Ptr, GetType(Network.NETRESOURCE) _
                         ), Network.NETRESOURCE)

                    ' Select Case compares whole values. An entry whose usage flags match none of
                    ' the named cases falls to Case Else, which adds and recurses just like a
                    ' container. The other named usages are skipped.
                    Select Case _Resource.dwUsage
                        Case Network.ResourceUsages.RESOURCEUSAGE_ALL

                        Case Network.ResourceUsages.RESOURCEUSAGE_ATTACHED

                        Case Network.ResourceUsages.RESOURCEUSAGE_CONNECTABLE

                        Case Network.ResourceUsages.RESOURCEUSAGE_CONTAINER

                            '--- Add the Node
                            Dim _UpdateTreeNode As New Network.UpdateTreeNode(AddressOf AddTreeNode)
                            ' The returned node becomes the parent for this resource's own
                            ' children in the recursive call.
                            _Node = Me.Invoke( _
                                 _UpdateTreeNode, _
                                 New Object() {Node, _Resource.dwDisplayType.ToString, _Resource.lpRemoteName} _
                                 )

                            'We Create a Node and then
                            'Recursive function to enumerate network resources
                            Threading.Thread.Sleep(60)

                            '--- List Servers in this Network
                            If (_Resource.dwDisplayType <> Network.ResourceDisplayTypes.RESOURCEDISPLAYTYPE_SERVER) _
                            Then EnumResources(_Resource, _Node)

                        Case Network.ResourceUsages.RESOURCEUSAGE_NOLOCALDEVICE

                        Case Network.ResourceUsages.RESOURCEUSAGE_RESERVED

                        Case Else
                            '--- Add the Node
                            Dim _UpdateTreeNode As New Network.UpdateTreeNode(AddressOf AddTreeNode)
                            _Node = Me.Invoke( _
                                 _UpdateTreeNode, _
                                 New Object() {Node, _Resource.dwDisplayType.ToString, _Resource.lpRemoteName} _
                                 )

                            ' The worker pauses 60 ms after every added node, so a scan takes at
                            ' least 60 ms per node found.
                            Threading.Thread.Sleep(60)

                            '--- List Servers in this Network
                            If (_Resource.dwDisplayType <> Network.ResourceDisplayTypes.RESOURCEDISPLAYTYPE_SERVER) _
                            Then EnumResources(_Resource, _Node)

                    End Select

                    'Calculate next offset
                    _Offset = _Offset + Runtime.InteropServices.Marshal.SizeOf(_Resource)

                Next Index
                'Continue until entire buffer is read
            Loop
        Catch ex As Exception
            'Ignore
        Finally
            'Free the block
            If (_Buffer <> IntPtr.Zero) Then Runtime.InteropServices.Marshal.FreeHGlobal(_Buffer)

            'Close handle
            If (_hEnum <> IntPtr.Zero) Then _Return = Network.Mprdll.WNetCloseEnum(_hEnum)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke. It maps a display-type name to a node position and
    ''' icon: the root goes at the top level, and networks, domains and servers go under Node. Any
    ''' other type adds nothing and returns Nothing. dwDisplayType is compared as text, so an enum's
    ''' ToString name matches the literal passed by EnumerateResources.
    ''' </summary>
    Protected Overridable Function AddTreeNode( _
         ByVal Node As Object, _
         ByVal dwDisplayType As Object, _
         ByVal lpRemoteName As Object _
         ) As Object
        Dim myNode As System.Windows.Forms.TreeNode = Nothing

        Dim _ResourceName As String
        _ResourceName = FormatResource(lpRemoteName.ToString)

        Select Case dwDisplayType.ToString
            Case "RESOURCEDISPLAYTYPE_ROOT"
                myNode = Me.tvNetworkBrowser.Nodes.Add(_ResourceName)
                myNode.ImageIndex = IconIndex.icoNetorkRoot
                myNode.SelectedImageIndex = IconIndex.icoNetorkRoot
                ' The Tag records the node kind for OntvNetworkBrowserMouseDown, which casts it
                ' back to IconIndex.
                myNode.Tag = IconIndex.icoNetorkRoot
            Case "RESOURCEDISPLAYTYPE_NETWORK"
                myNode = CType(Node, System.Windows.Forms.TreeNode).Nodes.Add(_ResourceName)
                myNode.ImageIndex = IconIndex.icoNetworkNet
                myNode.SelectedImageIndex = IconIndex.icoNetworkNet
                myNode.Tag = IconIndex.icoNetworkNet
            Case "RESOURCEDISPLAYTYPE_DOMAIN"
                myNode = CType(Node, System.Windows.Forms.TreeNode).Nodes.Add(_ResourceName)
                myNode.ImageIndex = IconIndex.icoNetwork
                myNode.SelectedImageIndex = IconIndex.icoNetwork
                myNode.Tag = IconIndex.icoNetwork
            Case "RESOURCEDISPLAYTYPE_SERVER"
                myNode = CType(Node, System.Windows.Forms.TreeNode).Nodes.Add(_ResourceName)
                myNode.ImageIndex = IconIndex.icoServer
                myNode.SelectedImageIndex = IconIndex.icoServer
                myNode.Tag = IconIndex.icoServer
            Case Else
                'Do Nothing
        End Select

        ' Expanding after every add keeps the whole tree open while the scan grows it.
        Me.tvNetworkBrowser.ExpandAll()

        If (Not myNode Is Nothing) _
        Then Return myNode _
        Else Return Nothing

    End Function

    ''' <summary>
    ''' Adds a node with no icon or Tag. The parent is a top-level node picked by index, parsed from
    ''' lpParentName. For example, "0" adds under the first root node. A non-numeric parent name
    ''' makes CInt throw.
    ''' </summary>
    Protected Overridable Sub UpdateResource( _
         ByVal dwDisplayType As String, _
         ByVal lpRemoteName As String, _
         ByVal lpParentName As String _
         )
        Dim myNode As System.Windows.Forms.TreeNode

        Dim _ResourceName As String
        _ResourceName = FormatResource(lpRemoteName)

        Select Case dwDisplayType
            Case "RESOURCEDISPLAYTYPE_ROOT"
                myNode = Me.tvNetworkBrowser.Nodes.Add(_ResourceName)
            Case "RESOURCEDISPLAYTYPE_NETWORK"
                myNode = Me.tvNetworkBrowser.Nodes.Item(CInt(lpParentName)).Nodes.Add(_ResourceName)
            Case "RESOURCEDISPLAYTYPE_DOMAIN"
                myNode = Me.tvNetworkBrowser.Nodes.Item(CInt(lpParentName)).Nodes.Add(_ResourceName)
            Case "RESOURCEDISPLAYTYPE_SERVER"
                myNode = Me.tvNetworkBrowser.Nodes.Item(CInt(lpParentName)).Nodes.Add(_ResourceName)
            Case Else
                'Do Nothing
        End Select

        Me.tvNetworkBrowser.ExpandAll()

    End Sub

    ''' <summary>
    ''' Strips every backslash and then surrounding spaces. For example, "\\SRV01 " becomes "SRV01",
    ''' and "\\srv\share" becomes "srvshare".
    ''' </summary>
    Protected Overridable Function FormatResource( _
         ByVal ResourceName As String _
         ) As String

        '--- Remove character(s) if any and Trim the name
        Dim _ResourceName As String
        _ResourceName = Replace(ResourceName, "\", "")
        Return _ResourceName.Trim

    End Function

    ''' <summary>
    ''' Only the Others page changes anything. _Enabled is never assigned, so it keeps its default
    ''' False and that page's connect label is always disabled.
    ''' </summary>
    Protected Overridable Sub UpdateButtonStatus()

        Select Case Me.tabMain.SelectedPageIndex
            Case TAB_OPENED_CONNECTIONS

            Case TAB_REGISTERED_SERVERS

            Case TAB_NETWORK

            Case TAB_INTERNET

            Case TAB_OTHERS
                Dim _Enabled As Boolean
                Me.LabelOthersConnect.Enabled = _Enabled

        End Select

    End Sub

    Protected Overrides Sub OnButtonCancelClick( _
        ByVal MySender As Object, _
        ByVal e As System.EventArgs _
        )
        ' Hide instead of Close keeps the dialog instance alive so the caller can read
        ' mvarDialogOk afterwards.
        Me.mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick( _
        ByVal MySender As Object, _
        ByVal e As System.EventArgs _
        )

    End Sub

    Protected Overrides Sub OnButtonOkClick( _
        ByVal MySender As Object, _
        ByVal e As System.EventArgs _
        )
        Me.mvarDialogOk = True
        Me.Hide()
    End Sub

    Protected Overridable Sub OnlvRegisteredServersMouseDown( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs _
        )

    End Sub

    Protected Overridable Sub OntvOpenedConnectionsMouseDown( _
         ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs _
         )

    End Sub

    ''' <summary>
    ''' Selects the node under the pointer and enables the network connect label only when that node
    ''' is tagged as a server. Clicks on empty space or on a network, domain or root node leave it
    ''' disabled.
    ''' </summary>
    Protected Overridable Sub OntvNetworkBrowserMouseDown( _
         ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs _
         ) Handles tvNetworkBrowser.MouseDown

        Try
            ' Disabled first, so every path that does not reach a server node ends with connect
            ' off.
            Me.LabelNetworkConnect.Enabled = False
            Dim _TreeView As TreeView
            _TreeView = DirectCast(sender, TreeView)

            If (_TreeView Is Nothing) = False Then
                Dim _Node As TreeNode
                _Node = Me.tvNetworkBrowser.GetNodeAt(New Point(e.X, e.Y))

                If (_Node Is Nothing) = False Then
                    Me.tvNetworkBrowser.SelectedNode = _Node
                    Select Case DirectCast(_Node.Tag, IconIndex)
                        Case IconIndex.icoNetworkNet

                        Case IconIndex.icoNetwork

                        Case IconIndex.icoNetorkRoot

                        Case IconIndex.icoServer
                            'Test that this is not a Root
                            'Test that this is clicked on the server Icon
                            Me.LabelNetworkConnect.Enabled = True
                    End Select
                End If
            End If
        Catch ex As Exception
            'Ignore
        End Try

        'restore button status
        Me.UpdateButtonStatus()

    End Sub

    ''' <summary>
    ''' Does the work for each newly shown page. Only the network page has any, and only after
    ''' construction has finished.
    ''' </summary>
    Protected Overrides Sub OntabMainSelectionChanged( _
        ByVal MySender As Object, _
        ByVal e As System.EventArgs _
        )
        If (Me.mvarFirstPass = False) Then Exit Sub

        '--- validate the sender
        If (MySender Is Nothing) Then Exit Sub
        ' The type name must match exactly, so a class derived from SuperTabStandard is rejected
        ' here.
        If (MySender.GetType.FullName <> "GarroTix.Controls.ControlBase.SuperTabStandard") Then Exit Sub

        Dim _Sender As SuperTabStandard
        _Sender = CType(MySender, SuperTabStandard)

        '--- activate the new page
        Select Case _Sender.SelectedPageIndex
            Case TAB_OPENED_CONNECTIONS

            Case TAB_REGISTERED_SERVERS

            Case TAB_NETWORK
                ' GetNodeCount(False) counts only top-level nodes. A scan therefore starts only
                ' while the tree is empty, and returning to the page keeps the earlier results.
                If (Me.tvNetworkBrowser.GetNodeCount(False) = 0) _
                Then Me.InitialiseNetwork()
                Me.tvNetworkBrowser.Select()

            Case TAB_INTERNET

            Case TAB_OTHERS

        End Select

        '--- restore button status
        Me.UpdateButtonStatus()

    End Sub

    ''' <summary>
    ''' One handler for all nine action labels. It dispatches by reference identity to the label's
    ''' own overridable method.
    ''' </summary>
    Protected Overridable Sub OnLabelClick( _
        ByVal MySender As Object, _
        ByVal e As EventArgs _
        ) Handles LabelNetworkRefresh.Click, LabelNetworkConnect.Click, LabelNetworkStop.Click, _
                  LabelOthersConnect.Click, LabelOpenedDisconnect.Click, LabelOpenedRefresh.Click, _
                  LabelRegisteredRefresh.Click, LabelRegisteredConnect.Click, LabelRegisteredDelete.Click
        ' An exact type-name check, so a subclass of Label would be ignored.
        If (MySender.GetType.FullName <> "System.Windows.Forms.Label") Then Exit Sub
        Dim _Sender As Label
        _Sender = CType(MySender, Label)

        Const _TRUE As Boolean = True

        '--- dispatch to the label's action
        If (_TRUE = (_Sender Is Me.LabelNetworkConnect)) _
        Then Me.OnLabelNetworkConnect(MySender, e) _
        Else If (_TRUE = (_Sender Is Me.LabelNetworkRefresh)) _
        Then Me.OnLabelNetworkRefresh(MySender, e) _
        Else If (_TRUE = (_Sender Is Me.LabelNetworkStop)) _
        Then Me.OnLabelNetworkStop(MySender, e) _
        Else If (_TRUE = (_Sender Is Me.LabelOthersConnect)) _
        Then Me.OnLabelOthersConnect(MySender, e) _
        Else If (_TRUE = (_Sender Is Me.LabelOpenedDisconnect)) _
        Then Me.OnLabelOpenedDisconnect(MySender, e) _
        Else If (_TRUE = (_Sender Is Me.LabelOpenedRefresh)) _
        Then Me.OnLabelOpenedRefresh(MySender, e) _
        Else If (_TRUE = (_Sender Is Me.LabelRegisteredConnect)) _
        Then Me.OnLabelRegisteredConnect(MySender, e) _
        Else If (_TRUE = (_Sender Is Me.LabelRegisteredDelete)) _
        Then Me.OnLabelRegisteredDelete(MySender, e) _
        Else If (_TRUE = (_Sender Is Me.LabelRegisteredRefresh)) _
        Then Me.OnLabelRegisteredRefresh(MySender, e)

    End Sub

    ''' <summary>
    ''' Empty body, although the mouse-down handler enables this label for server nodes.
    ''' </summary>
    Protected Overridable Sub OnLabelNetworkConnect(ByVal MySender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Clears the tree and disables OK and connect, since no node is selected anymore. It enables
    ''' stop, then starts a new worker thread running EnumerateResources.
    ''' </summary>
    Protected Overridable Sub OnLabelNetworkRefresh(ByVal MySender As Object, ByVal e As EventArgs)
        '--- Clear All
        Me.tvNetworkBrowser.Nodes.Clear()
        '--- Disable ok button
        Me.cmdOK.ButtonEnabled = False
        '--- Update Controls on the bottom Panel
        Me.LabelNetworkConnect.Enabled = False
        Me.LabelNetworkStop.Enabled = True

        '--- Start the working thread
        mvarWorkerThread = New Thread(AddressOf Me.EnumerateResources)
        'Start
        mvarWorkerThread.Start()

    End Sub

    ''' <summary>
    ''' Stop is enabled only by a refresh, so a worker has been created before this can be clicked.
    ''' Aborting raises ThreadAbortException in the worker, where EnumResources' Finally blocks
    ''' still free the buffers and close the handles.
    ''' </summary>
    Protected Overridable Sub OnLabelNetworkStop(ByVal MySender As Object, ByVal e As EventArgs)
        Try
            mvarWorkerThread.Abort()
        Catch ex As ThreadAbortException
            'Ignore
        End Try

        Me.LabelNetworkStop.Enabled = False
    End Sub

    ''' <summary>
    ''' Empty body; OnLabelClick routes the Others connect label here.
    ''' </summary>
    Protected Overridable Sub OnLabelOthersConnect(ByVal MySender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Empty body, like the remaining opened-connection and registered-server actions below; their
    ''' labels start disabled in PrepareIcons.
    ''' </summary>
    Protected Overridable Sub OnLabelOpenedDisconnect(ByVal MySender As Object, ByVal e As EventArgs)

    End Sub

    Protected Overridable Sub OnLabelOpenedRefresh(ByVal MySender As Object, ByVal e As EventArgs)

    End Sub

    Protected Overridable Sub OnLabelRegisteredConnect(ByVal MySender As Object, ByVal e As EventArgs)

    End Sub

    Protected Overridable Sub OnLabelRegisteredDelete(ByVal MySender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Empty body; the registered-server refresh label is disabled in PrepareIcons and nothing in
    ''' this class enables it.
    ''' </summary>
    Protected Overridable Sub OnLabelRegisteredRefresh(ByVal MySender As Object, ByVal e As EventArgs)

    End Sub

#End Region

End Class
End Namespace
