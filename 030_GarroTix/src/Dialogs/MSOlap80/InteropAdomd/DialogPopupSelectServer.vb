' Browses the Windows network on a worker thread and lets the user pick a computer as the server.
' On first activation the form translates its texts and calls the refresh handler. That handler
' clears the tree and starts a thread running EnumerateResources, which walks the network
' recursively with WNetOpenEnum and WNetEnumResource. Each node is added on the UI thread through
' Invoke calls to AddTreeNode. Every added node's Tag holds an IconIndex, which the mouse handler
' and the ServerName and DomainName properties read. OK, Cancel, Enter and Escape abort the
' worker, set DialogOk and hide the form, so the caller reads the selection afterwards.
Imports GarroTix.Common.AlphaImagelist
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogPopupSelectServer

    'Enumerate resource thread  
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' The one tracked enumeration thread; OnButtonStop aborts it and sets it to Nothing before any
    ''' new thread is stored here.
    ''' </summary>
    Private mvarWorkerThread As Threading.Thread
    ''' <summary>
    ''' True only after OnButtonOk runs (OK button, Enter or double-click); FormLoad and Cancel set
    ''' it back to False.
    ''' </summary>
    Private mvarDialogOk As Boolean
    ''' <summary>
    ''' The optional localization object only chooses the culture of the shared resource class; the
    ''' translated strings themselves are read later, in OnMeActivated.
    ''' </summary>
    Public Sub New(Optional ByRef MyILocalization As GarroTix.Connectors.MSOlap80.Constants.ILocalization = Nothing)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        mvarFirstPass = False
        ' PrepareIcons runs before the Try, so a failure loading an embedded icon escapes the
        ' constructor, while errors inside the Try below are swallowed.
        PrepareIcons()
        Try


            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
            If Not (MyILocalization Is Nothing) Then
                Dim MyCurrentCulture As System.Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
                ' English and any language not listed in the Select keep this value.
                Dim MyCulture As System.Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("")
                Select Case MyILocalization.SelectedLanguage
                    Case LanguageEnum.English
                        MyCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        MyCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        MyCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        MyCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        MyCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
                ' The Culture property of the generated resource class is shared, so this choice
                ' applies to every later lookup through CubePlayerLocalization, not only to this
                ' dialog.
                My.Resources.CubePlayerLocalization.Culture = MyCulture
            End If
        Catch ex As Exception
        End Try


    End Sub
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
#Region "Public Properties"
    ''' <summary>
    ''' Returns the selected node's text only when its Tag is icoComputer; a selected domain,
    ''' network or root node gives an empty string, which the double-click handler treats as no
    ''' server chosen.
    ''' </summary>
    Public ReadOnly Property ServerName() As String
        Get
            If TreeViewControl.SelectedNode Is Nothing Then Return ""
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Return ""
            If CType(TreeViewControl.SelectedNode.Tag, IconIndex) = IconIndex.icoComputer Then Return TreeViewControl.SelectedNode.Text
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Reads the parent of the selected node, so for a server listed under a domain node it returns
    ''' the domain text, and for a node at the top of the tree it returns an empty string.
    ''' </summary>
    Public ReadOnly Property DomainName() As String
        Get
            If TreeViewControl.SelectedNode Is Nothing Then Return ""
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Return ""
            If TreeViewControl.SelectedNode.Parent Is Nothing Then Return ""
            If CType(TreeViewControl.SelectedNode.Parent.Tag, IconIndex) = IconIndex.icoDomain _
            Then Return TreeViewControl.SelectedNode.Parent.Text
            Return ""
        End Get
    End Property
#End Region
#Region "Icons"
    'Standard
    Private Enum IconIndex
        ''' <summary>
        ''' The values 0 to 6 double as indexes into ImageList16, so this order must match the order
        ''' in which PrepareIcons adds the icons.
        ''' </summary>
        icoRoot
        icoNetwork
        icoDomain
        icoComputer
        icoProperties
        icoRefresh
        icoStop
    End Enum
    'Standard
    Private Sub PrepareIcons()
        ' Clearing first makes the first icon added take index 0, keeping the list aligned with
        ' IconIndex.
        ImageList16.Images.Clear()
        ImageList16.ColorDepth = ColorDepth.Depth32Bit
        ImageList16.ImageSize = New Size(16, 16)
        Dim MyAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim IconAssembly As Drawing.Icon
        'root
        Dim IconStream As System.IO.Stream = MyAssembly.GetManifestResourceStream("Network.Root.ico")
        IconAssembly = New Drawing.Icon(IconStream)
        AddFromImage(IconAssembly, ImageList16)
        IconAssembly.Dispose()
        'net
        IconStream = MyAssembly.GetManifestResourceStream("Network.Net.ico")
        IconAssembly = New Drawing.Icon(IconStream)
        AddFromImage(IconAssembly, ImageList16)
        IconAssembly.Dispose()
        'domain
        IconStream = MyAssembly.GetManifestResourceStream("Network.Network.ico")
        IconAssembly = New Drawing.Icon(IconStream)
        AddFromImage(IconAssembly, ImageList16)
        IconAssembly.Dispose()
        'computer
        IconStream = MyAssembly.GetManifestResourceStream("Network.Server.ico")
        IconAssembly = New Drawing.Icon(IconStream)
        AddFromImage(IconAssembly, ImageList16)
        IconAssembly.Dispose()

        'Bottom row small
        'Properties
        IconStream = MyAssembly.GetManifestResourceStream("Network.Properties.ico")
        IconAssembly = New Drawing.Icon(IconStream)
        AddFromImage(IconAssembly, ImageList16)
        IconAssembly.Dispose()
        'Refresh
        IconStream = MyAssembly.GetManifestResourceStream("Network.Refresh.ico")
        IconAssembly = New Drawing.Icon(IconStream)
        AddFromImage(IconAssembly, ImageList16)
        IconAssembly.Dispose()
        'Stop
        IconStream = MyAssembly.GetManifestResourceStream("Network.Stop.ico")
        IconAssembly = New Drawing.Icon(IconStream)
        AddFromImage(IconAssembly, ImageList16)
        IconAssembly.Dispose()

        ' The tree shares this list, so a node's ImageIndex set from IconIndex picks the matching
        ' icon.
        TreeViewControl.ImageList = ImageList16
        'Trigger thread stuff
        ButtonRefresh.Enabled = True
        ' Stop starts disabled; OnButtonRefresh enables it when a worker thread is started.
        ButtonStop.Enabled = False
    End Sub
#End Region
#Region "Enumerate Resource Muscle"
    'Standard
    Private Sub EnumerateResources()
        'Enumerate network.
        Dim MyDelegateCall1 As New GarroTix.Controls.MSOlap80.AdomdControlBase.Network.UpdateTreeNode(AddressOf AddTreeNode)
        'Invoke the adding of a node from this thread into the calling thread 
        'deals with Cross-thread operation not valid
        'fix the cross-threading call just add delegate of NetworkResource class 
        'and make Data class BeginInvoke() in context of the thread that actually
        'created the handle for that control. 
        'http://support.microsoft.com/kb/306772/en-us
        Dim CurrentTree As Object = Me.Invoke(MyDelegateCall1, New Object() {Nothing, "RESOURCEDISPLAYTYPE_ROOT", "Enterprise Network"})
        ' Invoke blocks until AddTreeNode has run on the UI thread and returns the new root node,
        ' which becomes the parent for the whole enumeration; the 60 ms pauses here and after each
        ' later insertion space out calls to the UI thread.
        Threading.Thread.Sleep(60)
        'Start enumeration
        EnumResources(Nothing, CurrentTree)
    End Sub

#Region "Standard"
    ''' <summary>
    ''' Depth-first walk: myObject Nothing opens the top of the global network, otherwise it is the
    ''' NETRESOURCE of a container; every accepted entry is added under Node and, unless it is a
    ''' server, enumerated recursively with its own node as parent, so servers are leaves.
    ''' </summary>
    Private Sub EnumResources(ByVal myObject As Object, ByVal Node As Object)
        Dim MyRemoteReturnCode As Integer, i As Integer, PreviousNode As Object
        Dim hEnum As IntPtr = IntPtr.Zero
        Dim MyCount As Integer, MyBufferSize As Integer
        Dim MyNetResource As GarroTix.Controls.MSOlap80.AdomdControlBase.Network.NETRESOURCE
        Try
            MyRemoteReturnCode = GarroTix.Controls.MSOlap80.AdomdControlBase.Network.Mprdll.WNetOpenEnum( _
            GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceScopes.RESOURCE_GLOBALNET, _
            GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceTypes.RESOURCETYPE_ANY, _
            GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceUsages.RESOURCEUSAGE_ALL, _
            myObject, hEnum)
            ' A container that cannot be opened ends this level silently, leaving its already
            ' added node without children.
            If MyRemoteReturnCode <> GarroTix.Controls.MSOlap80.AdomdControlBase.Network.Errors.NO_ERROR Then
                Exit Sub
            End If
            ' One 16384-byte buffer is allocated per recursion level and reused for every batch
            ' read at that level.
            MyBufferSize = 16384
            Dim MyStructPtr As System.IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(MyBufferSize)
            While 1 = 1
                ' A count of -1 asks WNetEnumResource for as many entries as fit; the size is
                ' reset each pass because the call takes it by reference.
                MyCount = -1
                MyBufferSize = 16384
                MyRemoteReturnCode = GarroTix.Controls.MSOlap80.AdomdControlBase.Network.Mprdll.WNetEnumResource(hEnum, MyCount, MyStructPtr, MyBufferSize)
                ' Any non-zero return, including the end-of-list code, or an empty batch ends this
                ' level.
                If MyRemoteReturnCode <> GarroTix.Controls.MSOlap80.AdomdControlBase.Network.Errors.NO_ERROR Or MyCount < 1 Then Exit While
                ' The returned entries lie back to back from the start of the buffer, so each is
                ' found by adding the structure size to this running address.
                Dim iptr As Integer = MyStructPtr.ToInt32
                For i = 0 To MyCount - 1
                    Dim pResourceEntry As New System.IntPtr(iptr)
                    MyNetResource = Runtime.InteropServices.Marshal.PtrToStructure(pResourceEntry, GetType(GarroTix.Controls.MSOlap80.AdomdControlBase.Network.NETRESOURCE))
                    ' Usage values equal to ALL, ATTACHED, CONNECTABLE, NOLOCALDEVICE or SIBLING
                    ' hit empty cases and are skipped, while CONTAINER and any other value, such
                    ' as combined flags, are added and descended into.
                    Select Case MyNetResource.dwUsage
                        Case GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceUsages.RESOURCEUSAGE_ALL
                        Case GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceUsages.RESOURCEUSAGE_ATTACHED
                        Case GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceUsages.RESOURCEUSAGE_CONNECTABLE
                        Case GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceUsages.RESOURCEUSAGE_CONTAINER
                            'Add new node
                            Dim MyDelegateCall1 As New GarroTix.Controls.MSOlap80.AdomdControlBase.Network.UpdateTreeNode(AddressOf AddTreeNode)
                            ' Because Invoke is synchronous, the node it returns already exists in
                            ' the tree and can be passed as the parent for the recursive call
                            ' below.
                            PreviousNode = Me.Invoke(MyDelegateCall1, New Object() {Node, MyNetResource.dwDisplayType.ToString, MyNetResource.lpRemoteName})
                            Threading.Thread.Sleep(60)
                            ' Servers are not descended into, so shares and other resources below
                            ' a computer never appear in the tree.
                            If MyNetResource.dwDisplayType <> GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceDisplayTypes.RESOURCEDISPLAYTYPE_SERVER Then
                                EnumResources(MyNetResource, PreviousNode)
                            End If
                        Case GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceUsages.RESOURCEUSAGE_NOLOCALDEVICE
                        Case GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceUsages.RESOURCEUSAGE_SIBLING
                        Case Else
                            Dim MyDelegateCall1 As New GarroTix.Controls.MSOlap80.AdomdControlBase.Network.UpdateTreeNode(AddressOf AddTreeNode)
                            PreviousNode = Me.Invoke(MyDelegateCall1, New Object() {Node, MyNetResource.dwDisplayType.ToString, MyNetResource.lpRemoteName})
                            Threading.Thread.Sleep(60)
                            If MyNetResource.dwDisplayType <> GarroTix.Controls.MSOlap80.AdomdControlBase.Network.ResourceDisplayTypes.RESOURCEDISPLAYTYPE_SERVER Then
                                EnumResources(MyNetResource, PreviousNode)
                            End If
                    End Select
                    'keep track offset into the buffer
                    iptr = iptr + System.Runtime.InteropServices.Marshal.SizeOf(MyNetResource)
                Next i
            End While
            ' The buffer is released and the enumeration handle closed once every batch at this
            ' level has been read.
            System.Runtime.InteropServices.Marshal.FreeHGlobal(MyStructPtr)
            'Close buffer
            MyRemoteReturnCode = GarroTix.Controls.MSOlap80.AdomdControlBase.Network.Mprdll.WNetCloseEnum(hEnum)
        Catch Ex As Exception

        End Try
    End Sub
#End Region
    'Standard
    Private Function AddTreeNode(ByVal Node As Object, ByVal dwDisplayType As Object, ByVal lpRemoteName As Object) As Object
        ' Runs on the UI thread through Invoke; the display type is matched by its enumeration
        ' name as text, and types other than the four listed add nothing and return Nothing.
        Dim MyAddedNode As TreeNode
        ' Backslashes are removed, so a remote name such as \\HOST appears as HOST, and that text
        ' is what ServerName later returns.
        Dim MyRoot As String = FormatResource(lpRemoteName.ToString)
        MyAddedNode = Nothing
        Select Case dwDisplayType.ToString
            Case "RESOURCEDISPLAYTYPE_ROOT"
                MyAddedNode = TreeViewControl.Nodes.Add(MyRoot)
                MyAddedNode.ImageIndex = IconIndex.icoRoot
                MyAddedNode.SelectedImageIndex = IconIndex.icoRoot
                ' The Tag keeps the node kind as an IconIndex so later code can tell servers and
                ' domains apart without parsing the text.
                MyAddedNode.Tag = IconIndex.icoRoot

            Case "RESOURCEDISPLAYTYPE_NETWORK"
                MyAddedNode = CType(Node, TreeNode).Nodes.Add(MyRoot)
                MyAddedNode.ImageIndex = IconIndex.icoNetwork
                MyAddedNode.SelectedImageIndex = IconIndex.icoNetwork
                MyAddedNode.Tag = IconIndex.icoNetwork

            Case "RESOURCEDISPLAYTYPE_DOMAIN"
                MyAddedNode = CType(Node, TreeNode).Nodes.Add(MyRoot)
                MyAddedNode.ImageIndex = IconIndex.icoDomain
                MyAddedNode.SelectedImageIndex = IconIndex.icoDomain
                MyAddedNode.Tag = IconIndex.icoDomain

            Case "RESOURCEDISPLAYTYPE_SERVER"
                MyAddedNode = CType(Node, TreeNode).Nodes.Add(MyRoot)
                MyAddedNode.ImageIndex = IconIndex.icoComputer
                MyAddedNode.SelectedImageIndex = IconIndex.icoComputer
                MyAddedNode.Tag = IconIndex.icoComputer
        End Select
        'now expand all tree.
        TreeViewControl.ExpandAll()
        ' ExpandAll after every insertion keeps the whole tree open while it grows.
        Return MyAddedNode
    End Function
    'Standard ok
    Private Sub UpdateResource(ByVal dwDisplayType As String, ByVal lpRemoteName As String, ByVal lpParentName As String)
        ' The parent is found by converting lpParentName to an index into the top-level nodes, so
        ' only children of root-level nodes can be addressed this way.
        lpRemoteName = FormatResource(lpRemoteName)
        Select Case dwDisplayType
            Case "RESOURCEDISPLAYTYPE_ROOT"
                TreeViewControl.Nodes.Add(lpRemoteName)
            Case "RESOURCEDISPLAYTYPE_NETWORK"
                TreeViewControl.Nodes(CInt(lpParentName)).Nodes.Add(lpRemoteName)
            Case "RESOURCEDISPLAYTYPE_DOMAIN"
                TreeViewControl.Nodes(CInt(lpParentName)).Nodes.Add(lpRemoteName)
            Case "RESOURCEDISPLAYTYPE_SERVER"
                TreeViewControl.Nodes(CInt(lpParentName)).Nodes.Add(lpRemoteName)
        End Select
        'expand all tree.
        TreeViewControl.ExpandAll()
    End Sub
    ''' <summary>
    ''' Replace starting at position 1 with count -1 removes every backslash before trimming, so "
    ''' \\HOST " becomes "HOST".
    ''' </summary>
    Private Function FormatResource(ByVal ResourceName As String) As String
        Dim MyData As String = Nothing
        MyData = Replace(ResourceName, "\", "", 1, -1)
        Return MyData.Trim
    End Function
    ''' <summary>
    ''' A point that GetNodeAt maps to a node but that lies outside the node's own Bounds rectangle
    ''' returns Nothing, so only clicks on a label count as hits.
    ''' </summary>
    Private Function NodeHitTest( _
    ByVal x As Integer, _
    ByVal y As Integer) As TreeNode
        'Standard.
        Dim MyNode As TreeNode = TreeViewControl.GetNodeAt(x, y), pt As Point
        If Not (MyNode Is Nothing) Then
            pt = New Point
            pt.X = x
            pt.Y = y
            Dim MyRect As Rectangle = MyNode.Bounds
            If MyRect.Contains(pt) Then
                Return MyNode
            End If
        End If
        Return Nothing
    End Function
#End Region
    'Standard
    Public Sub InitialiseControlState()
    End Sub
    'Standard ok
    Private Sub TreeViewControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewControl.DoubleClick
        ' Double-click accepts only when a computer node is selected, using the same test as
        ' ServerName.
        If ServerName = "" Then Exit Sub
        OnButtonOk(Nothing, EventArgs.Empty)
    End Sub
    'Standard.
    Private Sub tvNetworkBrowser_MouseDown( _
    ByVal sender As Object, _
    ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown
        ' OK is disabled on every press and re-enabled only when the press lands on a computer
        ' node's label; root, network and domain nodes are just selected.
        Try
            ButtonOk.Enabled = False
            Dim tvNetworkBrowser As TreeView = CType(sender, TreeView)
            If Not (tvNetworkBrowser Is Nothing) Then
                Dim MyCurrentNode As TreeNode = _
                NodeHitTest(e.X, e.Y)
                If MyCurrentNode Is Nothing Then Exit Sub
                If MyCurrentNode.Tag Is Nothing Then Exit Sub
                'Select the node
                TreeViewControl.SelectedNode = MyCurrentNode
                Select Case CType(MyCurrentNode.Tag, IconIndex)
                    Case IconIndex.icoRoot
                    Case IconIndex.icoNetwork
                    Case IconIndex.icoDomain
                    Case IconIndex.icoComputer
                        ButtonOk.Enabled = True
                    Case Else
                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub
    'Standard ok
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' The worker is aborted before the form hides; DialogOk True tells the caller to read
        ' ServerName and DomainName.
        Try
            OnButtonStop(Nothing, EventArgs.Empty)
            mvarDialogOk = True
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub
    'Standard
    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Cancel also aborts any running enumeration before hiding, leaving DialogOk False.
        Try
            OnButtonStop(Nothing, EventArgs.Empty)
            mvarDialogOk = False
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub
    'Standard.
    Private Sub OnButtonStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonStop.Click
        Try
            ' Abort raises ThreadAbortException on the worker thread, not here; clearing the field
            ' lets OnButtonRefresh store a fresh thread.
            If Not (mvarWorkerThread Is Nothing) Then
                If mvarWorkerThread.IsAlive Then
                    mvarWorkerThread.Abort()
                End If
                mvarWorkerThread = Nothing
            End If
        Catch ex As Threading.ThreadAbortException
        End Try
    End Sub
    Private Sub OnButtonRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRefresh.Click
        ' The running worker is aborted before a new one starts, so only one thread adds nodes to
        ' the cleared tree at a time.
        TreeViewControl.Nodes.Clear()
        ButtonOk.Enabled = False
        ButtonStop.Enabled = True
        OnButtonStop(Nothing, EventArgs.Empty)
        mvarWorkerThread = New Threading.Thread(AddressOf EnumerateResources)
        mvarWorkerThread.Start()
    End Sub
    'Standard.
    Private Sub FormLoad(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load
        ' Load runs once per form handle, so hiding and showing the dialog again does not reset
        ' the first-pass flag or start a new enumeration.
        mvarDialogOk = False
        mvarFirstPass = True
    End Sub
    'Standard.
    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Activated
        ' Activated fires on every activation, so this flag limits translation and the automatic
        ' first refresh to one pass.
        If mvarFirstPass Then
            Try
                'Translate text
                Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SERVER_CAPTION
                PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_SERVER_TITLE
                ButtonRefresh.Text = My.Resources.CubePlayerLocalization.ELEMENT_REFRESH
                ButtonStop.Text = My.Resources.CubePlayerLocalization.ELEMENT_STOP
                ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
                ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
                'Translate images
                ButtonOk.Image = ImageList16.Images(168)
                ButtonCancel.Image = ImageList16.Images(169)
                ButtonRefresh.Image = ImageList16.Images(29)
            Catch ex As Exception
            End Try
            ' KeyPreview and the initial refresh sit outside the Try, so they still run if
            ' translating a text or image throws.
            Me.KeyPreview = True
            'Set before invoking control state
            mvarFirstPass = False
            ' Repainting first shows the translated form before the worker thread begins adding
            ' nodes.
            Me.Refresh()
            OnButtonRefresh(Nothing, EventArgs.Empty)
        End If
    End Sub
    'Standardise keyboard behaviour.
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyDown
        ' Enter calls the OK handler directly, without the ServerName check that double-click
        ' makes, so DialogOk can be True while ServerName is empty.
        If e.KeyCode = Keys.Enter Then
            OnButtonOk(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            OnButtonCancel(Nothing, EventArgs.Empty)
        End If
    End Sub
End Class
End Namespace
