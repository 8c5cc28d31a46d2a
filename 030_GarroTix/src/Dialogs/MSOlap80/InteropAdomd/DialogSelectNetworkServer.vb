' Lets the user pick a server from the Windows network by browsing a tree built with the WNet
' enumeration API. On the first activation, and on each Refresh click, a background thread walks
' network resources depth-first. It passes each entry to the UI thread through Invoke into
' AddTreeNode, which adds a node whose Tag holds its IconIndex kind. Clicking a computer node
' enables OK, and the caller reads ServerName and DomainName after the dialog hides. Icons are
' loaded in the order IconIndex expects, and captions come from resources whose culture follows
' SelectedLanguage.
Option Strict On
Option Explicit On
Option Infer Off

Imports GarroTix.Controls.MSOlap80.AdomdControlBase.Network

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogSelectNetworkServer
    Inherits GarroTix.Forms.FormBase.DialogBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Holds the scan thread for the latest refresh; each refresh replaces it, and Stop aborts it.
    ''' </summary>
    Private mvarWorkerThread As Threading.Thread
    ''' <summary>
    ''' Load sets this True and the first Activated clears it, so the scan starts once when the form
    ''' first appears and not on every reactivation.
    ''' </summary>
    Private mvarFirstPass As Boolean


#End Region

    ''' <summary>
    ''' Because the setter ignores an unchanged value, passing English to the constructor skips the
    ''' setter's culture code, leaving mvarCulture Nothing for the constructor's own default branch.
    ''' </summary>
    Dim mvarSelectedLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English
    Dim mvarCulture As System.Globalization.CultureInfo

    Public Sub New(Optional ByVal MySelectedLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        mvarFirstPass = False

        ' Must follow InitializeComponent because it fills the designer's ImageList16 and labels;
        ' it sits outside the Try, so a missing icon resource makes the constructor throw.
        PrepareIcons()

        ' For a language other than English the setter fills mvarCulture and applies captions, so
        ' the default branch below is skipped.
        Me.SelectedLanguage = MySelectedLanguage

        ' Any failure here is swallowed, and the dialog keeps its designer texts.
        Try
            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")

                ' The SelectedLanguage setter assigns the resource culture itself when it fills
                ' mvarCulture, so only this default needs assigning here.
                My.Resources.CubePlayerLocalization.Culture = mvarCulture
            End If

            ' Runs whichever language was chosen, so an English dialog also gets its captions from
            ' resources.
            ResetLocalization()

        Catch ex As Exception
        End Try

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub OnLabelNetworkRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelNetworkRefresh.Click
        ' A scan still running is aborted first, so two workers never add to the tree at the same
        ' time.
        If mvarWorkerThread IsNot Nothing AndAlso mvarWorkerThread.IsAlive Then mvarWorkerThread.Abort()
        tvNetworkBrowser.Nodes.Clear()

        ' Clearing removes the selected node, so OK stays disabled until a computer node is
        ' clicked again.
        cmdOK.ButtonEnabled = False
        ' Stays enabled while the scan runs; the worker turns it off through DisableStop when it
        ' finishes.
        LabelNetworkStop.Enabled = True

        mvarWorkerThread = New Threading.Thread(AddressOf EnumerateResources)
        ' A background thread does not keep the process alive after the foreground threads end.
        mvarWorkerThread.IsBackground = True
        mvarWorkerThread.Start()
    End Sub

    Private Sub OnLabelNetworkStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelNetworkStop.Click
        Try
            ' The abort unwinds through every EnumResources level, and each level's Finally still
            ' frees its buffer and closes its handle.
            mvarWorkerThread.Abort()
        Catch ex As Threading.ThreadAbortException

        End Try
    End Sub

    Private Sub FormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' mvarDialogOk comes from the base dialog; it is reset on each load so only an OK click
        ' sets it.
        mvarDialogOk = False

        mvarFirstPass = True
    End Sub

    Private Sub formActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If mvarFirstPass = True Then
            mvarFirstPass = False

            ' Paints the form before the scan begins adding nodes.
            Me.Refresh()

            OnLabelNetworkRefresh(Nothing, System.EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread, so every tree change goes through Invoke.
    ''' </summary>
    Private Sub EnumerateResources()
        Dim myUpdateTreeNode As UpdateTreeNode = AddressOf AddTreeNode
        ' Invoke runs AddTreeNode on the UI thread and returns its result, here the root node,
        ' which becomes the parent for the first level; a Nothing parent is fine because the root
        ' case adds to the top-level nodes.
        Dim MyNode As Object = Me.Invoke(myUpdateTreeNode, New Object() {Nothing, "RESOURCEDISPLAYTYPE_ROOT", "Enterprise Network"})

        ' Each added node is followed by a 60 ms pause, so a network of 50 nodes takes at least 3
        ' seconds to appear.
        System.Threading.Thread.Sleep(60)

        ' Nothing as the resource asks the API to start at the top of the network.
        EnumResources(Nothing, MyNode)

        ' A form closed and disposed during the scan has no handle left to invoke on.
        Try
            ' DisableStop touches a control, so it too must run on the UI thread.
            Me.Invoke(New MethodInvoker(AddressOf DisableStop))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DisableStop()
        LabelNetworkStop.Enabled = False
    End Sub

    ''' <summary>
    ''' Recursive: myObject is Nothing at the top or a boxed NETRESOURCE of a container, and Node is
    ''' the tree node its children attach to. Each container is fully enumerated before its next
    ''' sibling.
    ''' </summary>
    Private Sub EnumResources(ByVal myObject As Object, ByVal Node As Object)
        Dim hEnum As IntPtr = IntPtr.Zero
        Dim buffer As IntPtr = IntPtr.Zero
        Try
            Dim res As Int32 = Mprdll.WNetOpenEnum(ResourceScopes.RESOURCE_GLOBALNET, ResourceTypes.RESOURCETYPE_ANY, ResourceUsages.RESOURCEUSAGE_ALL, myObject, hEnum)
            ' If the open fails, no children are added; the Finally still runs, and hEnum stays
            ' zero so nothing is closed.
            If Not res = 0 Then Exit Sub

            Dim EntriesRead As Int32
            ' One 16 KB buffer is allocated per recursion level and reused for every batch at that
            ' level.
            Dim BufferSize As Int32 = 16384
            buffer = Runtime.InteropServices.Marshal.AllocHGlobal(BufferSize)

            While True
                ' A count of -1 asks the API for as many entries as fit in the buffer.
                EntriesRead = -1
                ' The size is restored before each call because the API treats it as in and out.
                BufferSize = 16384
                res = Mprdll.WNetEnumResource(hEnum, EntriesRead, buffer, BufferSize)
                ' Any nonzero result, including the end-of-list code, or an empty batch ends this
                ' level.
                If Not res = 0 Or EntriesRead < 1 Then Exit While

                ' Entries lie back to back at the start of the buffer, and p walks them as an
                ' address.
                Dim p As Int32 = buffer.ToInt32
                Dim NETRESOURCE As New NETRESOURCE
                Dim MyUpdateTreeNode As UpdateTreeNode
                Dim MyNode As Object


                For I As Int32 = 0 To EntriesRead - 1
                    Dim pNra As IntPtr = New IntPtr(p)

                    ' Copies one entry into a managed structure, reading its strings out of the
                    ' unmanaged buffer.
                    NETRESOURCE = CType(Runtime.InteropServices.Marshal.PtrToStructure(pNra, GetType(NETRESOURCE)), NETRESOURCE)

                    ' Only containers and usage values matching no listed case create nodes;
                    ' entries with the other listed values are skipped. dwUsage is a bit mask, so
                    ' an entry flagged both connectable and container matches no single-value case
                    ' and lands in Case Else.
                    Select Case NETRESOURCE.dwUsage
                        Case ResourceUsages.RESOURCEUSAGE_ALL
                        Case ResourceUsages.RESOURCEUSAGE_ATTACHED
                        Case ResourceUsages.RESOURCEUSAGE_CONNECTABLE
                        Case ResourceUsages.RESOURCEUSAGE_CONTAINER
                            MyUpdateTreeNode = AddressOf AddTreeNode

                            ' The display type is passed as the enum member name, which is the
                            ' string AddTreeNode matches on.
                            MyNode = Me.Invoke(MyUpdateTreeNode, New Object() {Node, NETRESOURCE.dwDisplayType.ToString, NETRESOURCE.lpRemoteName})

                            System.Threading.Thread.Sleep(60)

                            ' Servers are not descended, so the tree ends at computers and shows
                            ' no shares.
                            If Not NETRESOURCE.dwDisplayType = ResourceDisplayTypes.RESOURCEDISPLAYTYPE_SERVER Then
                                EnumResources(NETRESOURCE, MyNode)
                            End If

                        Case ResourceUsages.RESOURCEUSAGE_NOLOCALDEVICE
                        Case ResourceUsages.RESOURCEUSAGE_SIBLING
                        Case Else
                            MyUpdateTreeNode = AddressOf AddTreeNode

                            MyNode = Me.Invoke(MyUpdateTreeNode, New Object() {Node, NETRESOURCE.dwDisplayType.ToString, NETRESOURCE.lpRemoteName})

                            System.Threading.Thread.Sleep(60)

                            If Not NETRESOURCE.dwDisplayType = ResourceDisplayTypes.RESOURCEDISPLAYTYPE_SERVER Then
                                EnumResources(NETRESOURCE, MyNode)
                            End If

                    End Select
                    ' Advances by the managed size of the structure, moving to the next entry in
                    ' the batch.
                    p += Runtime.InteropServices.Marshal.SizeOf(NETRESOURCE)
                Next
            End While

        Catch ex As Exception

        Finally
            ' The buffer and handle are released on every exit path, including errors and aborts.
            If Not buffer = IntPtr.Zero Then Runtime.InteropServices.Marshal.FreeHGlobal(buffer)
            If Not hEnum = IntPtr.Zero Then Mprdll.WNetCloseEnum(hEnum)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread via Invoke and returns the new node, or the parent node, as Object for
    ''' the worker to pass back in.
    ''' </summary>
    Private Function AddTreeNode(ByVal Node As Object, ByVal dwDisplayType As Object, ByVal lpRemoteName As Object) As Object
        Dim MyTreeNode As TreeNode = Nothing
        Dim myResourceName As String

        ' Backslashes are stripped, so a remote name such as \\SRV01 shows, and is returned by
        ' ServerName, as SRV01.
        myResourceName = FormatResource(lpRemoteName.ToString())

        ' Matches on the enum member name produced by ToString, so renaming a ResourceDisplayTypes
        ' member breaks this match. Unlisted types create no node, and the function returns
        ' the parent node, so their children attach to it.
        Select Case dwDisplayType.ToString
            Case "RESOURCEDISPLAYTYPE_ROOT"
                MyTreeNode = tvNetworkBrowser.Nodes.Add(myResourceName)
                MyTreeNode.ImageIndex = IconIndex.icoRoot
                MyTreeNode.SelectedImageIndex = IconIndex.icoRoot
                ' The Tag keeps the IconIndex kind, which MouseDown, ServerName and DomainName
                ' cast back to decide what a node is.
                MyTreeNode.Tag = IconIndex.icoRoot
            Case "RESOURCEDISPLAYTYPE_NETWORK"
                MyTreeNode = CType(Node, TreeNode).Nodes.Add(myResourceName)
                MyTreeNode.ImageIndex = IconIndex.icoNetwork
                MyTreeNode.SelectedImageIndex = IconIndex.icoNetwork
                MyTreeNode.Tag = IconIndex.icoNetwork
            Case "RESOURCEDISPLAYTYPE_DOMAIN"
                MyTreeNode = CType(Node, TreeNode).Nodes.Add(myResourceName)
                MyTreeNode.ImageIndex = IconIndex.icoDomain
                MyTreeNode.SelectedImageIndex = IconIndex.icoDomain
                MyTreeNode.Tag = IconIndex.icoDomain
            Case "RESOURCEDISPLAYTYPE_SERVER"
                MyTreeNode = CType(Node, TreeNode).Nodes.Add(myResourceName)
                MyTreeNode.ImageIndex = IconIndex.icoComputer
                MyTreeNode.SelectedImageIndex = IconIndex.icoComputer
                MyTreeNode.Tag = IconIndex.icoComputer
            Case Else
                MyTreeNode = CType(Node, TreeNode)
        End Select

        ' Expands the whole tree after every addition, so all levels stay open as the scan
        ' proceeds.
        tvNetworkBrowser.ExpandAll()

        If Not MyTreeNode Is Nothing Then Return MyTreeNode Else Return Nothing
    End Function

    ''' <summary>
    ''' The parent is given as the decimal index of a top-level node, so nodes attach only one level
    ''' below the top; a non-numeric parent throws when converted, and unlisted types add nothing.
    ''' </summary>
    Private Sub UpdateResource(ByVal dwDisplayType As String, ByVal lpRemoteName As String, ByVal lpParentName As String)
        lpRemoteName = FormatResource(lpRemoteName)

        Dim myTreeNode As TreeNode

        Select Case dwDisplayType
            Case "RESOURCEDISPLAYTYPE_ROOT"
                myTreeNode = tvNetworkBrowser.Nodes.Add(lpRemoteName)
            Case "RESOURCEDISPLAYTYPE_NETWORK"
                myTreeNode = tvNetworkBrowser.Nodes.Item(CInt(lpParentName)).Nodes.Add(lpRemoteName)
            Case "RESOURCEDISPLAYTYPE_DOMAIN"
                myTreeNode = tvNetworkBrowser.Nodes.Item(CInt(lpParentName)).Nodes.Add(lpRemoteName)
            Case "RESOURCEDISPLAYTYPE_SERVER"
                myTreeNode = tvNetworkBrowser.Nodes.Item(CInt(lpParentName)).Nodes.Add(lpRemoteName)
            Case Else
        End Select

        tvNetworkBrowser.ExpandAll()
    End Sub
    ''' <summary>
    ''' Every backslash is removed, not just the leading ones, then outer spaces are trimmed, so
    ''' \\SRV01\Data becomes SRV01Data.
    ''' </summary>
    Private Function FormatResource(ByVal ResourceName As String) As String
        Dim myString As String = Replace(ResourceName, "\", "")
        Return myString.Trim
    End Function

    ''' <summary>
    ''' GetNodeAt matches a whole row, and the bounds check narrows the hit to the node's label, so
    ''' a click in empty space right of a label returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Int32, ByVal y As Int32) As TreeNode
        Dim myNode As TreeNode = tvNetworkBrowser.GetNodeAt(x, y)

        If myNode Is Nothing = False Then
            Dim pos As Point = New Point
            pos.X = x
            pos.Y = y
            Dim myrectangle As Rectangle = myNode.Bounds

            If myrectangle.Contains(pos) = True Then Return myNode
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Values are positions in ImageList16 and must match the order in which PrepareIcons adds the
    ''' icons.
    ''' </summary>
    Private Enum IconIndex
        icoRoot = 0
        icoNetwork = 1
        icoDomain = 2
        icoComputer = 3
        icoProperties = 4
        icoRefresh = 5
        icoStop = 6
    End Enum

    ''' <summary>
    ''' The icons are added in exactly the order of IconIndex. A missing resource name yields no
    ''' stream, and the Icon constructor then throws.
    ''' </summary>
    Private Sub PrepareIcons()
        ImageList16.Images.Clear()
        ImageList16.ColorDepth = Windows.Forms.ColorDepth.Depth32Bit
        ImageList16.ImageSize = New System.Drawing.Size(16, 16)

        Dim MyAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim MyStream As System.IO.Stream
        Dim MyIcon As System.Drawing.Icon

        MyStream = MyAssembly.GetManifestResourceStream("Network.Root.ico")
        MyIcon = New System.Drawing.Icon(MyStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(MyIcon, ImageList16)
        MyIcon.Dispose()

        MyStream = MyAssembly.GetManifestResourceStream("Network.Net.ico")
        MyIcon = New System.Drawing.Icon(MyStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(MyIcon, ImageList16)
        MyIcon.Dispose()

        MyStream = MyAssembly.GetManifestResourceStream("Network.Network.ico")
        MyIcon = New System.Drawing.Icon(MyStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(MyIcon, ImageList16)
        MyIcon.Dispose()

        MyStream = MyAssembly.GetManifestResourceStream("Network.Server.ico")
        MyIcon = New System.Drawing.Icon(MyStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(MyIcon, ImageList16)
        MyIcon.Dispose()

        MyStream = MyAssembly.GetManifestResourceStream("Network.Properties.ico")
        MyIcon = New System.Drawing.Icon(MyStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(MyIcon, ImageList16)
        MyIcon.Dispose()

        MyStream = MyAssembly.GetManifestResourceStream("Network.Refresh.ico")
        MyIcon = New System.Drawing.Icon(MyStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(MyIcon, ImageList16)
        MyIcon.Dispose()

        MyStream = MyAssembly.GetManifestResourceStream("Network.Stop.ico")
        MyIcon = New System.Drawing.Icon(MyStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(MyIcon, ImageList16)
        MyIcon.Dispose()

        tvNetworkBrowser.ImageList = ImageList16

        ' The refresh and stop images are looked up by their IconIndex positions, which the order
        ' of adds above guarantees.
        LabelNetworkRefresh.Image = ImageList16.Images(IconIndex.icoRefresh)
        LabelNetworkStop.Image = ImageList16.Images(IconIndex.icoStop)

        LabelNetworkRefresh.Enabled = True
        ' Stop stays disabled until a scan starts.
        LabelNetworkStop.Enabled = False
    End Sub

    ''' <summary>
    ''' Every mouse button press first disables OK; only a hit on a computer node enables it again.
    ''' </summary>
    Private Sub tvNetworkBrowser_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvNetworkBrowser.MouseDown
        Try
            cmdOK.ButtonEnabled = False

            Dim MyTreeView As TreeView = CType(sender, TreeView)

            If Not MyTreeView Is Nothing Then
                Dim MyTreeNode As TreeNode = NodeHitTest(e.X, e.Y)

                If MyTreeNode Is Nothing Then Exit Sub
                If MyTreeNode.Tag Is Nothing Then Exit Sub

                tvNetworkBrowser.SelectedNode = MyTreeNode

                ' Root, network and domain nodes match empty cases and leave OK disabled.
                Select Case CType(MyTreeNode.Tag, IconIndex)
                    Case IconIndex.icoRoot
                    Case IconIndex.icoNetwork
                    Case IconIndex.icoDomain
                    Case IconIndex.icoComputer
                        cmdOK.ButtonEnabled = True
                End Select

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the selected node's text only when it is a computer node, otherwise an empty string.
    ''' </summary>
    Public ReadOnly Property ServerName() As String
        Get
            If tvNetworkBrowser.SelectedNode Is Nothing Then Return ""
            If tvNetworkBrowser.SelectedNode.Tag Is Nothing Then Return ""
            If CType(tvNetworkBrowser.SelectedNode.Tag, IconIndex) = IconIndex.icoComputer Then
                Return tvNetworkBrowser.SelectedNode.Text
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns the parent's text when the parent is a domain node, whatever the selected node is; a
    ''' top-level node has no parent and gives an empty string.
    ''' </summary>
    Public ReadOnly Property DomainName() As String
        Get
            If tvNetworkBrowser.SelectedNode Is Nothing Then Return ""
            If tvNetworkBrowser.SelectedNode.Tag Is Nothing Then Return ""
            If tvNetworkBrowser.SelectedNode.Parent Is Nothing Then Return ""
            If CType(tvNetworkBrowser.SelectedNode.Parent.Tag, IconIndex) = IconIndex.icoDomain Then
                Return tvNetworkBrowser.SelectedNode.Parent.Text
            Else
                Return ""
            End If
        End Get
    End Property
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False

        ' Hiding keeps the form and its tree alive, so the caller can still read ServerName and
        ' DomainName after ShowDialog returns.
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Help clicks do nothing in this dialog.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True

        Me.Hide()
    End Sub
    ''' <summary>
    ''' A failure while reading resources is swallowed, leaving the remaining captions as they were.
    ''' </summary>
    Public Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SERVER_CAPTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_SERVER_TITLE
            LabelNetworkRefresh.Text = My.Resources.CubePlayerLocalization.ELEMENT_REFRESH
            LabelNetworkStop.Text = My.Resources.CubePlayerLocalization.ELEMENT_STOP
            cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            cmdHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            cmdOK.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception
        End Try

    End Sub

    Public Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            ' Setting the current value again does nothing. A change assigns the culture to the
            ' resources and calls ResetLocalization.
            If Not mvarSelectedLanguage = value Then
                mvarSelectedLanguage = value

                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                ' An unlisted language falls to Case Else and keeps the previous culture.
                Select Case mvarSelectedLanguage
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")

                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")

                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.French
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")

                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.German
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")

                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Spanish
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                    Case Else
                End Select

                ' The resource culture is shared, so every reader of these resources in the
                ' process sees the new language, not just this dialog.
                My.Resources.CubePlayerLocalization.Culture = mvarCulture
                ResetLocalization()
            End If
        End Set
    End Property

End Class
End Namespace
