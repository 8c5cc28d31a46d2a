' Lets the user pick an Analysis Services instance from two tree views: one for instances on this
' machine and one for instances found on the network. Both trees get their data from GetServices,
' which reads a computer's service list, keeps only running default or named instances and reports
' them as "(default)" or the instance name. The tree builders turn that data into nodes such as
' "HOST" or "HOST\INSTANCE". The network tree loads lazily: entries other than the user's own
' domain carry a placeholder child, which the BeforeExpand handler replaces with real computers.
' Trees are first filled on the first Activated event, then per tab on a tab change or Refresh,
' and OK/Cancel set mvarDialogOk and hide the form.
Imports System.ServiceProcess
Imports GarroTix.Common.Network

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogComputerPicker

#Region "Data"

    ''' <summary>
    ''' Text of the placeholder child given to unloaded network nodes so the tree shows an expand
    ''' glyph; the expand handlers spot a node still awaiting its lazy load by a single child with
    ''' exactly this text.
    ''' </summary>
    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"
    ''' <summary>
    ''' Service name of a default Analysis Services instance; GetServices compares it
    ''' case-insensitively and reports a match as "(default)".
    ''' </summary>
    Private Const PRIMARY_SERVICE_NAME As String = "MSSQLServerOLAPService"
    Private Const SECONDARY_SERVICE_NAME As String = "MSOLAP"

    ''' <summary>
    ''' True from Load until the first Activated event runs its one-time setup; the constructor
    ''' starts it False.
    ''' </summary>
    Private mvarFirstPass As Boolean

#End Region

    '***************************************************
    '* Constructor
    '***************************************************
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        mvarFirstPass = False
        ' Setting the first tab here, before OnMeActivated attaches the SelectionChanged handler,
        ' does not trigger any population.
        TabControlMain.SelectedPageIndex = 0
    End Sub

#Region "Locals"

    ''' <summary>
    ''' Rebuilds tvLocalServers as one "Analysis Services" root holding a node per running instance
    ''' on this machine, e.g. services "(default)" and "SALES" on host PC1 give children "PC1" and
    ''' "PC1\SALES"; with no instances the root is left empty.
    ''' </summary>
    Private Sub PopulateLocalServers()

        Dim MyNodeTemp As TreeNode
        Dim MySubNode As TreeNode
        Dim MyiCtr As Integer
        Dim MyServices As New GarroTix.Strings.CPStrings

        Try
            tvLocalServers.Nodes.Clear()

            ' BeginUpdate suppresses repainting while nodes are added; the matching EndUpdate is
            ' reached only if nothing in between throws.
            tvLocalServers.BeginUpdate()

            MyServices.Clear()

            MyServices = GetServices(System.Environment.MachineName)

            MyNodeTemp = New TreeNode("Analysis Services")

            ' The one-item and many-item branches build identical nodes; a count of zero falls
            ' through and adds no children.
            Select Case MyServices.Count
                Case 1
                    If MyServices.Item(0) <> "(default)" Then
                        MySubNode = New TreeNode(System.Environment.MachineName & "\" & MyServices.Item(0))
                        MyNodeTemp.Nodes.Add(MySubNode)
                    Else
                        MySubNode = New TreeNode(System.Environment.MachineName)
                        MyNodeTemp.Nodes.Add(MySubNode)
                    End If
                Case Is > 1
                    For MyiCtr = 0 To MyServices.Count - 1 Step 1
                        If MyServices.Item(MyiCtr) <> "(default)" Then
                            MySubNode = New TreeNode(System.Environment.MachineName & "\" & MyServices.Item(MyiCtr))
                            MyNodeTemp.Nodes.Add(MySubNode)
                        Else
                            MySubNode = New TreeNode(System.Environment.MachineName)
                            MyNodeTemp.Nodes.Add(MySubNode)
                        End If
                    Next
            End Select

            tvLocalServers.Nodes.Add(MyNodeTemp)

            tvLocalServers.ExpandAll()

            tvLocalServers.EndUpdate()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds tvNetworkServers under an "Analysis Services" root with one child per entry of a
    ''' default CompEnum. Only the entry whose name matches the user's domain is filled at once;
    ''' every other entry gets a DUMMY_NODE_CAPTION child, which OnTreeViewBeforeExpand later
    ''' replaces with that entry's computers.
    ''' </summary>
    Private Sub PopulateNetworkDomains()

        Dim MyiCtr As Integer
        Dim MyDomainName As String = System.Environment.UserDomainName
        Dim MyComputerName As String
        Dim MySubNode As TreeNode
        Dim MyNodeTemp As TreeNode
        Dim MyNetwork As CubesPlayer.ComputerPicker.CompEnum
        Dim MyDummyNode As TreeNode
        Dim MyComp As CubesPlayer.ComputerPicker.CompEnum.NetworkComputers

        Try
            MyComputerName = ""

            MyNetwork = New CubesPlayer.ComputerPicker.CompEnum

            tvNetworkServers.Nodes.Clear()

            tvNetworkServers.BeginUpdate()

            MyNodeTemp = New TreeNode("Analysis Services")

            If Not MyNetwork Is Nothing AndAlso MyNetwork.Length > 0 Then
                For MyiCtr = 0 To MyNetwork.Length - 1 Step 1
                    MyComp = MyNetwork.Item(MyiCtr)
                    MyComputerName = MyComp.Name
                    MySubNode = New TreeNode(MyComputerName)

                    ' ToUpper on both sides makes the match case-insensitive, e.g. "corp" equals
                    ' "CORP".
                    If MyComputerName.ToUpper.Equals(MyDomainName.ToUpper) Then
                        PopulateNetworkServers(MyComputerName, MySubNode)
                    Else
                        MyDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
                        MySubNode.Nodes.Add(MyDummyNode)
                    End If

                    MyNodeTemp.Nodes.Add(MySubNode)
                Next
            End If

            ' Only the root is expanded here; the user's domain node was already expanded by
            ' PopulateNetworkServers.
            MyNodeTemp.Expand()

            tvNetworkServers.Nodes.Add(MyNodeTemp)

            tvNetworkServers.EndUpdate()
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Network"

    ''' <summary>
    ''' Adds under MyRootNode one node per running instance on each computer that CompEnum lists for
    ''' the given domain name, in the same "HOST" / "HOST\INSTANCE" form as the local tree.
    ''' Computers with no running instance get no node, and a failure stops the loop but keeps nodes
    ''' already added.
    ''' </summary>
    Private Sub PopulateNetworkServers(ByVal MyDomainName As String, ByVal MyRootNode As TreeNode)

        Dim MyiCtr As Integer
        Dim MyiCtr2 As Integer
        Dim MyNetwork As CubesPlayer.ComputerPicker.CompEnum
        Dim MyComputerName As String
        Dim MySubNode As TreeNode
        Dim MyServices As New GarroTix.Strings.CPStrings

        Try
            MyNetwork = New CubesPlayer.ComputerPicker.CompEnum(CubesPlayer.ComputerPicker.CompEnum.ServerType.DomainServerType, MyDomainName)

            If Not MyNetwork Is Nothing AndAlso MyNetwork.Length > 0 Then
                For MyiCtr = 0 To MyNetwork.Length - 1 Step 1
                    MyComputerName = MyNetwork.Item(MyiCtr).Name
                    MyServices.Clear()
                    MyServices = GetServices(MyComputerName)

                    Select Case MyServices.Count

                        Case 1
                            If MyServices.Item(0) <> "(default)" Then
                                MySubNode = New TreeNode(MyComputerName & "\" & MyServices.Item(0))
                                MyRootNode.Nodes.Add(MySubNode)
                            Else
                                MySubNode = New TreeNode(MyComputerName)
                                MyRootNode.Nodes.Add(MySubNode)
                            End If

                        Case Is > 1
                            For MyiCtr2 = 0 To MyServices.Count - 1 Step 1
                                If MyServices.Item(MyiCtr2) <> "(default)" Then
                                    MySubNode = New TreeNode(MyComputerName & "\" & MyServices.Item(MyiCtr2))
                                    MyRootNode.Nodes.Add(MySubNode)
                                Else
                                    MySubNode = New TreeNode(MyComputerName)
                                    MyRootNode.Nodes.Add(MySubNode)
                                End If
                            Next
                    End Select
                Next
            End If
        Catch ex As Exception
        End Try

        ' Outside the Try so the root is expanded even when enumeration fails partway.
        MyRootNode.Expand()
    End Sub

    ''' <summary>
    ''' LastIndexOf gives -1 when there is no backslash, so Substring(0) returns the whole name:
    ''' "PC1" stays "PC1" and "CORP\PC1" gives "PC1". Only a last backslash at index 0, as in
    ''' "\PC1", yields "".
    ''' </summary>
    Private Function GetServerName(ByVal QualifiedName As String) As String

        Dim MyFirstBackslash As Integer

        MyFirstBackslash = QualifiedName.LastIndexOf("\")
        If MyFirstBackslash <> 0 Then
            Return (QualifiedName.Substring(MyFirstBackslash + 1))
        Else
            Return ("")
        End If

    End Function

    ''' <summary>
    ''' Returns the text after the last delimiter, e.g. "MSOLAP$SALES" with "$" gives "SALES"; with
    ''' no delimiter, or one only at position 0, it returns "", which GetServices treats as no
    ''' instance.
    ''' </summary>
    Private Shared Function GetInstanceName(ByVal ServiceName As String, ByVal InstanceDelimiter As String) As String
        Dim MyFirstClassName As Integer

        'Format of the ServiceName is MSOLAP$Instance
        '"$" is the InstanceDelimiter
        MyFirstClassName = ServiceName.LastIndexOf(InstanceDelimiter)
        If MyFirstClassName > 0 Then
            Return (ServiceName.Substring(MyFirstClassName + 1))
        Else
            Return ("") ' the default instance name
        End If
    End Function

    ''' <summary>
    ''' Returns the node under the point only when the point lies inside that node's own Bounds (its
    ''' label area), not merely on its row, so a click in the indentation left of a label gives
    ''' Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByRef MyTreeView As TreeView) As TreeNode

        Dim MyNode As TreeNode
        Dim MyRect As Rectangle
        Dim MyPoint As System.Drawing.Point

        MyNode = MyTreeView.GetNodeAt(x, y)

        If Not MyNode Is Nothing Then
            MyPoint = New System.Drawing.Point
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
    ''' Alternative layout for tvNetworkServers: domain entries go directly at the top level with no
    ''' "Analysis Services" root. The user's own domain is filled through PopulateComputerList and
    ''' the rest get a placeholder child. Expanding one of those later goes through
    ''' OnTreeViewBeforeExpand, which fills it with PopulateNetworkServers' flat "HOST\INSTANCE"
    ''' nodes.
    ''' </summary>
    Private Sub PopulateDomainList()

        Dim MyDomainName As String = System.Environment.UserDomainName
        Dim MyComputerName As String
        Dim MySubNode As TreeNode
        Dim MyNetwork As CubesPlayer.ComputerPicker.CompEnum
        Dim MyDummyNode As TreeNode
        Dim MyiCtr As Integer

        Try
            MyComputerName = ""

            MyNetwork = New CubesPlayer.ComputerPicker.CompEnum

            tvNetworkServers.Nodes.Clear()

            tvNetworkServers.BeginUpdate()

            If Not MyNetwork Is Nothing AndAlso MyNetwork.Length > 0 Then
                For MyiCtr = 0 To MyNetwork.Length - 1 Step 1
                    MyComputerName = MyNetwork.Item(MyiCtr).Name
                    MySubNode = New TreeNode(MyComputerName)

                    If MyComputerName.ToUpper.Equals(MyDomainName.ToUpper) Then
                        PopulateComputerList(MyComputerName, MySubNode)
                    Else
                        MyDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
                        MySubNode.Nodes.Add(MyDummyNode)
                    End If

                    tvNetworkServers.Nodes.Add(MySubNode)
                Next
            End If

            tvNetworkServers.EndUpdate()

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Adds a node per computer in the domain, with instance names grouped under an "Instances"
    ''' child rather than joined into the node text. A computer whose only instance is the default
    ''' gets a bare node; with several instances, the default one is listed by the literal text
    ''' "(default)". Computers with no running instance are not added.
    ''' </summary>
    Private Sub PopulateComputerList(ByVal MyDomainName As String, ByVal MyNode As TreeNode)

        Dim MyiCtr As Integer
        Dim MyInstanceCtr As Integer
        Dim MyNetwork As CubesPlayer.ComputerPicker.CompEnum
        Dim MyComputerName As String
        Dim MyInstanceNode As TreeNode
        Dim MyComputerNode As TreeNode
        Dim MySubNode As TreeNode
        Dim MyServices As New GarroTix.Strings.CPStrings

        Try
            MyNetwork = New CubesPlayer.ComputerPicker.CompEnum(CubesPlayer.ComputerPicker.CompEnum.ServerType.DomainServerType, MyDomainName)

            If Not MyNetwork Is Nothing Then
                If MyNetwork.Length > 0 Then
                    For MyiCtr = 0 To MyNetwork.Length - 1 Step 1
                        MyComputerName = MyNetwork.Item(MyiCtr).Name
                        MySubNode = New TreeNode(MyComputerName)
                        MyServices.Clear()
                        MyServices = GetServices(MyComputerName)

                        Select Case MyServices.Count

                            Case 1
                                MyNode.Nodes.Add(MySubNode)
                                If MyServices.Item(0) <> "(default)" Then
                                    MyComputerNode = New TreeNode("Instances")
                                    MyInstanceNode = New TreeNode(MyServices.Item(0))
                                    MyComputerNode.Nodes.Add(MyInstanceNode)
                                    MySubNode.Nodes.Add(MyComputerNode)
                                    MySubNode.Expand()
                                End If

                            Case Is > 1
                                MyNode.Nodes.Add(MySubNode)
                                MyComputerNode = New TreeNode("Instances")
                                MySubNode.Nodes.Add(MyComputerNode)
                                For MyInstanceCtr = 0 To MyServices.Count - 1 Step 1
                                    MyInstanceNode = New TreeNode(MyServices.Item(MyInstanceCtr))
                                    MyComputerNode.Nodes.Add(MyInstanceNode)
                                Next
                                MySubNode.Expand()
                        End Select
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        MyNode.Expand()

    End Sub

#End Region

#Region "Common"

    ''' <summary>
    ''' Returns the running Analysis Services instances on a computer: "(default)" for
    ''' MSSQLServerOLAPService and the suffix of each "MSOLAP$name" service. Stopped services and
    ''' names matching neither pattern are skipped, and a failure returns whatever was gathered so
    ''' far, possibly an empty list.
    ''' </summary>
    Private Function GetServices(ByVal MyComputerName As String) As GarroTix.Strings.CPStrings

        Dim MyServices As New GarroTix.Strings.CPStrings
        Dim MyiCtr As Integer
        Dim MyControllers As ServiceController()
        Dim MyInstance As String

        'Sends the computer name to the controller and gets the services for this computer
        Try
            ' The name goes through GetServerName first, so "CORP\PC1" is queried as "PC1".
            MyControllers = NTServiceController.GetServiceList(GetServerName(MyComputerName))

            If MyControllers Is Nothing Then
                Return MyServices
            End If

            If MyControllers.Length <= 0 Then
                Return MyServices
            End If

            For MyiCtr = MyControllers.GetLowerBound(0) To MyControllers.GetUpperBound(0)
                Try
                MyInstance = ""
                ' Names are upper-cased only for these tests, so the prefix check is
                ' case-insensitive, while GetInstanceName reads the original name and keeps the
                ' instance's own casing.
                If MyControllers(MyiCtr).ServiceName.ToUpper().Equals(PRIMARY_SERVICE_NAME.ToUpper()) = True Then
                    MyInstance = "(default)"

                ElseIf MyControllers(MyiCtr).ServiceName.ToUpper().StartsWith("MSOLAP$", StringComparison.Ordinal) = True Then
                    MyInstance = GetInstanceName(MyControllers(MyiCtr).ServiceName, "$")

                End If
                ' An empty MyInstance means the service matched neither pattern, or was "MSOLAP$"
                ' with nothing after it.
                If Not MyInstance = "" _
                            AndAlso MyControllers(MyiCtr).Status = System.ServiceProcess.ServiceControllerStatus.Running Then
                    MyServices.Add(MyInstance)
                End If
                Catch ex As Exception
                Finally
                ' Closing in Finally releases each controller even when reading its name or status
                ' throws.
                MyControllers(MyiCtr).Close()
                End Try
            Next

        Catch ex As Exception
        End Try

        Return MyServices

    End Function

    ''' <summary>
    ''' Lazy loading for the network tree: only a node whose sole child is the placeholder is
    ''' loaded, and its text is used as the domain name. The "Analysis Services" root and
    ''' already-loaded nodes fail this test, and a domain that yields no computers ends with no
    ''' children, so it is not queried again.
    ''' </summary>
    Private Sub OnTreeViewBeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) _
    Handles tvNetworkServers.BeforeExpand

        Dim MyNode As TreeNode = e.Node

        If MyNode Is Nothing Then
            Exit Sub
        End If

        If MyNode.GetNodeCount(False) <> 1 _
            OrElse MyNode.Nodes(0).Text <> DUMMY_NODE_CAPTION _
        Then
            Exit Sub
        End If

        MyNode.Nodes.Clear()

        PopulateNetworkServers(MyNode.Text, MyNode)

    End Sub

    ''' <summary>
    ''' After expansion, a node still holding only the placeholder is collapsed again so the
    ''' placeholder text does not stay visible.
    ''' </summary>
    Private Sub OnTreeViewAfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
    Handles tvNetworkServers.AfterExpand

        Dim MyNode As TreeNode = e.Node
        MyNode = e.Node

        If MyNode Is Nothing Then
            Exit Sub
        End If

        If MyNode.GetNodeCount(False) = 1 _
        AndAlso MyNode.Nodes(0).Text = DUMMY_NODE_CAPTION _
        Then
            MyNode.Collapse()
        End If

    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Cancel records a negative result and hides the form rather than closing it, so the instance
    ''' and its trees stay available.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' OK records a positive result; nothing here checks that a node is selected.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Rebuilds only the tree on the current tab: page 0 is local and page 1 is network, and other
    ''' indices do nothing. OK is disabled first, and nothing in this handler enables it again.
    ''' </summary>
    Private Sub OnButtonRefresh(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRefresh.Click

        ButtonOk.Enabled = False
        Try
            Select Case TabControlMain.SelectedPageIndex
                Case 0
                    tvLocalServers.Nodes.Clear()
                    PopulateLocalServers()
                Case 1
                    tvNetworkServers.Nodes.Clear()
                    PopulateNetworkDomains()
            End Select
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Stuff"

    ''' <summary>
    ''' Load resets the result and arms the one-time setup in OnMeActivated.
    ''' </summary>
    Private Sub OnMeLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mvarDialogOk = False
        mvarFirstPass = True
    End Sub

    ''' <summary>
    ''' Runs once, on the first activation after Load. Clearing the flag before the slow work stops
    ''' a re-activation from attaching SelectionChanged a second time. Me.Refresh repaints the form
    ''' before the enumeration in OnButtonRefresh runs synchronously on the UI thread.
    ''' </summary>
    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        'Special processing to get events firing the first time through
        If mvarFirstPass Then
            Try
                AddHandler TabControlMain.SelectionChanged, AddressOf OnTabSelectionChanged
                mvarFirstPass = False
                Me.Refresh()
                OnButtonRefresh(Nothing, System.EventArgs.Empty)
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Fills a tab's tree only while it has no top-level nodes, so returning to a tab keeps its
    ''' earlier results; only the Refresh button forces a reload.
    ''' </summary>
    Private Sub OnTabSelectionChanged(ByVal Mysender As Object, ByVal e As System.EventArgs)

        Try
            Select Case TabControlMain.SelectedPageIndex
                Case 0
                    If tvLocalServers.GetNodeCount(False) = 0 Then
                        PopulateLocalServers()
                    End If
                Case 1
                    If tvNetworkServers.GetNodeCount(False) = 0 Then
                        PopulateNetworkDomains()
                    End If
            End Select
        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
End Namespace
