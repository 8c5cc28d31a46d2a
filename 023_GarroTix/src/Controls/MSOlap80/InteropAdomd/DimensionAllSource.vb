' A Windows Forms pane that shows an ADOMD interop cube as a tree: a root node for the selected
' cube view with its dimensions beneath it, plus optional KPI nodes arranged by KPI group and
' parent/child KPI links. The constructors store the cube and its selected cube view, and wire the
' cube-view-changed delegate so that invoking it rebuilds the tree through AddCubeView.
' InitialiseControlState fills the header labels and builds the tree in one call.
' InitialiseControlState_Korak1 and InitialiseControlState_Korak2 split that same work into two
' calls, which must run in that order. The KPI search methods walk the tree recursively and cache
' their match in a field.
Imports System.ComponentModel
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DimensionAllSource
    Inherits DimensionSource
    Implements Constants.ILocalization

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base control is disposed even if disposing the designer
        ' container throws.
        Try
            ' The designer container is released only on an explicit Dispose (disposing True), not
            ' when called from finalization.
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    End Sub

#End Region

#Region "Variables, Declarations, Constructor"
    Dim mvarMDXsearch As String = ""
    Dim mvarLastSearchString As String = ""
    Dim mvarLastRadioButton As String = ""
    Dim mvarLastChkMatchCase As Boolean = False
    Dim mvarLastReturnedMemberNumber As String = ""
    Dim mvarLastStartsWith As String = ""
    Dim mvarLastContains As String = ""
    Dim mvarLastEndsWith As String = ""
    Public LastFolderLoadFromExcelDialogFind As String = ""
    Public LastFileLoadFromExcelDialogFind As String = ""
    Public LastExcelLoadFromExcelDialogFind As String = "2007"

    Private LastSelectedTextBox As Integer = 1

    Public StartNewSearch As Boolean = False
    Private mvarToolTipIndent As Integer = 0
    Protected mvarSelectedLanguage As Constants.LanguageEnum = 0
    Protected mvarCulture As System.Globalization.CultureInfo

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        mvarDisplayMode = DisplayModeEnum.All
        mvarDisplayDepth = DimensionSource.DisplayDepthEnum.Dimensions
        mvarCube = Nothing
        mvarMeasureLevel = Nothing
        ' Reading TreeViewControl.Handle forces the tree's window handle to be created, so the
        ' tooltip can attach to it inside the constructor.
        mvarTooltip = New Common.Tooltips(TreeViewControl.Handle.ToInt32, "", True, 1000, True, Color.SteelBlue, Color.White)

        ' By default the CubeViewChanged delegate points back at this control, so invoking it
        ' rebuilds this tree; assigning the property replaces that behaviour.
        mvarCubeViewChanged = New OnCubeViewChangedHandler(AddressOf OnCubeViewChanged)

    End Sub
    Public Sub New _
        (ByRef MyCube As AdomdInterop.Server.Cube, _
        Optional ByVal MyDisplayMode As DisplayModeEnum = DisplayModeEnum.All, _
        Optional ByVal MyDisplayDepth As DisplayDepthEnum = DisplayDepthEnum.Dimensions, _
        Optional ByVal MyShowHeaders As Boolean = True, _
        Optional ByVal MyShowMenu As Boolean = True, _
        Optional ByVal MyShowTooltip As Boolean = True, _
        Optional ByVal MyIncludeHierarchyCache As Boolean = False, _
        Optional ByVal MyIncludeHierarchyMemberDefinitions As Boolean = False, _
        Optional ByVal MyIncludeHierarchySetDefinitions As Boolean = False)

        ' Chaining to the parameterless constructor runs designer setup and the defaults first;
        ' the optional arguments then overwrite those defaults.
        Me.New()

        mvarDisplayMode = MyDisplayMode
        mvarDisplayDepth = MyDisplayDepth
        ShowHeaders = MyShowHeaders
        ShowMenu = MyShowMenu
        ShowToolTip = MyShowTooltip
        IncludeHierarchyCache = MyIncludeHierarchyCache
        IncludeHierarchyCache = True
        IncludeHierarchyMemberDefinitions = MyIncludeHierarchyMemberDefinitions
        IncludeHierarchySetDefinitions = MyIncludeHierarchySetDefinitions

        mvarCube = MyCube
        ' MyCube is dereferenced here, so passing Nothing throws a NullReferenceException during
        ' construction.
        mvarSelectedCubeView = MyCube.CubeViews.SelectedCubeView

    End Sub

#End Region

    Public Sub InitialiseControlState_Korak1()
        ' The disposal and design-mode checks come before any access to the tree, so nothing
        ' touches a destroyed control or runs in the designer.
        If Me.IsDisposed Then Exit Sub
        If Me.DesignMode Then Exit Sub
        If Me.TreeViewControl.IsDisposed Then Exit Sub
        Me.TreeViewControl.SelectedNode = Nothing
        Me.TreeViewControl.Nodes.Clear()
        ' The tree is already cleared at this point, so a missing or disconnected cube leaves an
        ' empty tree and the header labels unchanged.
        If mvarCube Is Nothing Then Exit Sub
        If mvarCube.Database.IsConnected = False Then Exit Sub
        Me.TreeViewControl.ImageList = ImageList16Olap

        Me.SHServer.Text = mvarCube.Server.DisplayName
        Me.SHDatabase.Text = mvarCube.Database.Name
        Me.SHCube.Text = mvarCube.Name
        ' Header images come from fixed ImageList16Olap positions; index 5 is the same image
        ' AddCubeView uses for a cube-type root node.
        Me.SHServer.Image = Me.ImageList16Olap.Images(3)
        Me.SHDatabase.Image = Me.ImageList16Olap.Images(4)
        Me.SHCube.Image = Me.ImageList16Olap.Images(5)
    End Sub

    ''' <summary>
    ''' Has none of the guards of the first step, so mvarSelectedCubeView must already be set; a
    ''' Nothing view throws when AddCubeView reads its Name.
    ''' </summary>
    Public Sub InitialiseControlState_Korak2()
        AddCubeView(Me.mvarSelectedCubeView)
    End Sub

    ''' <summary>
    ''' Initializes the pane control
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Sub InitialiseControlState()
        ' Runs the same checks and header setup as InitialiseControlState_Korak1, then builds the
        ' tree in the same call.
        If Me.IsDisposed Then Exit Sub
        If Me.DesignMode Then Exit Sub
        If Me.TreeViewControl.IsDisposed Then Exit Sub
        Me.TreeViewControl.SelectedNode = Nothing
        Me.TreeViewControl.Nodes.Clear()
        If mvarCube Is Nothing Then Exit Sub
        If mvarCube.Database.IsConnected = False Then Exit Sub
        Me.TreeViewControl.ImageList = ImageList16Olap

        Me.SHServer.Text = mvarCube.Server.DisplayName
        Me.SHDatabase.Text = mvarCube.Database.Name
        Me.SHCube.Text = mvarCube.Name
        Me.SHServer.Image = Me.ImageList16Olap.Images(3)
        Me.SHDatabase.Image = Me.ImageList16Olap.Images(4)
        Me.SHCube.Image = Me.ImageList16Olap.Images(5)

        AddCubeView(Me.mvarSelectedCubeView)
    End Sub

#Region "Properties"

    Private mvarAllowDrag As Boolean
    Private mvarAllowMouseDown As Boolean
    Private mvarAllowExpand As Boolean
    Private mvarParentKPINode As TreeNode
    Private mvarKPINode As TreeNode

    Private mvarSelectedCubeView As AdomdInterop.Server.CubeView
    ''' <summary>
    ''' Setting this only stores the view; the tree changes only when AddCubeView or
    ''' InitialiseControlState runs again.
    ''' </summary>
    Property SelectedCubeView() As AdomdInterop.Server.CubeView
        Get
            Return mvarSelectedCubeView
        End Get
        Set(ByVal value As AdomdInterop.Server.CubeView)
            mvarSelectedCubeView = value
        End Set
    End Property

    Private mvarUseDimensionMeasureCompatibility As Boolean
    Property UseDimensionMeasureCompatibility() As Boolean
        Get
            Return mvarUseDimensionMeasureCompatibility
        End Get
        Set(ByVal value As Boolean)
            mvarUseDimensionMeasureCompatibility = value
        End Set
    End Property

    Protected mvarCube As AdomdInterop.Server.Cube
    Protected mvarMeasureLevel As AdomdInterop.Server.Level

#End Region

#Region "Event Definitions"
    ''' <summary>
    ''' Cube View Changed event
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Delegate Sub OnCubeViewChangedHandler(ByVal e As CubeViewChangedEventArgs)
    ''' <summary>
    ''' Cube View Changed event
    ''' </summary>
    ''' <remarks></remarks>
    Private mvarCubeViewChanged As OnCubeViewChangedHandler
    ''' <summary>
    ''' Cube View Changed event
    ''' </summary>
    ''' <value>The OnCubeViewChanged event handler</value>
    ''' <returns>The OnCubeViewChanged event handler</returns>
    Public Property CubeViewChanged() As OnCubeViewChangedHandler
        Get
            Return mvarCubeViewChanged
        End Get
        Set(ByVal value As OnCubeViewChangedHandler)
            mvarCubeViewChanged = value
        End Set
    End Property
#End Region

#Region "Methods - Cube View Changed"
    ''' <summary>
    ''' Cube View Changed method
    ''' </summary>
    ''' <param name="e">A CubeViewChangedEventArgs data type containing the information passed to the event.</param>
    ''' <remarks>This method handles the CubeViewChanged event.</remarks>
    Public Sub OnCubeViewChanged(ByVal e As CubeViewChangedEventArgs)
        ' AddCubeView also stores e.CubeView as the selected view, so later reinitialisation shows
        ' the same view.
        AddCubeView(e.CubeView)
    End Sub
#End Region

#Region "Methods - Add KPIs"
    ''' <summary>
    ''' Adds a "KPIs" folder node (image 10, tagged with the KPI collection) under MyNode, then the
    ''' KPI groups, then the ungrouped top-level KPIs. Any exception is swallowed, so a failure
    ''' leaves whatever nodes were already added.
    ''' </summary>
    Protected Sub AddKPIs(ByVal MyNode As TreeNode)
        Try
            If mvarCube Is Nothing Then Exit Sub
            If mvarCube.KPIs Is Nothing Then Exit Sub
            ' With no KPIs, no folder node is added at all.
            If mvarCube.KPIs.Count <= 0 Then Exit Sub

            Dim KPIsNode As New TreeNode("KPIs", 10, 10)
            KPIsNode.Tag = mvarCube.KPIs
            MyNode.Nodes.Add(KPIsNode)

            If Not (mvarCube.KPIGroups Is Nothing) AndAlso (mvarCube.KPIGroups.Count > 0) Then
                AddKPIGroup(KPIsNode, mvarCube.KPIGroups)
            End If

            If Not (mvarCube.UngroupedKPIs Is Nothing) AndAlso (mvarCube.UngroupedKPIs.Count > 0) Then
                For Each MyItem As AdomdInterop.Server.KPI In mvarCube.UngroupedKPIs
                    ' KPIs that have a parent are skipped here because they appear beneath their
                    ' parent when AddKPI recurses.
                    If MyItem.ParentKPI Is Nothing Then
                        AddKPI(KPIsNode, MyItem)
                    End If
                Next
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Recursively adds the child KPIs of MyItem. For example, if A has child B and B has child C,
    ''' AddKPI(A) calls this method, which adds B through AddKPIParent and recurses on B, which then
    ''' adds C and stops.
    ''' </summary>
    Protected Sub AddKPIs(ByVal MyNode As TreeNode, ByRef MyItem As AdomdInterop.Server.KPI)
        Try
            If Not (MyItem.ChildKPIs Is Nothing) Then
                If MyItem.ChildKPIs.Count > 0 Then
                    For Each ChildKPI As AdomdInterop.Server.KPI In MyItem.ChildKPIs
                        Dim ChildNode As TreeNode = AddKPIParent(MyNode, ChildKPI)
                        If Not (ChildKPI.ChildKPIs Is Nothing) Then
                            If ChildKPI.ChildKPIs.Count > 0 Then
                                AddKPIs(ChildNode, ChildKPI)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "Methods - Add KPI Groups"
    ''' <summary>
    ''' Each group becomes a node (image 0, tagged with the group). Its top-level KPIs are added
    ''' first, and then its subgroups are nested beneath it by recursion.
    ''' </summary>
    Protected Sub AddKPIGroup(ByVal MyNode As TreeNode, ByRef MyKPIGroups As AdomdInterop.Server.KPIGroups)
        Try
            If Not (MyKPIGroups Is Nothing) Then
                If MyKPIGroups.Count > 0 Then
                    For Each MyKPIGroup As AdomdInterop.Server.KPIGroup In MyKPIGroups
                        Dim KPIGroupNode As New TreeNode(MyKPIGroup.Name, 0, 0)
                        KPIGroupNode.Tag = MyKPIGroup
                        MyNode.Nodes.Add(KPIGroupNode)
                        ' Kpis and KpiSubGroups are read without a Nothing check; if either is
                        ' Nothing, the Catch below ends the loop and the remaining groups at this
                        ' level are not added.
                        If MyKPIGroup.Kpis.Count > 0 Then
                            For Each MyKPI As AdomdInterop.Server.KPI In MyKPIGroup.Kpis
                                If MyKPI.ParentKPI Is Nothing Then
                                    AddKPI(KPIGroupNode, MyKPI)
                                End If
                            Next
                        End If

                        If MyKPIGroup.KpiSubGroups.Count > 0 Then
                            AddKPIGroup(KPIGroupNode, MyKPIGroup.KpiSubGroups)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Methods - Add KPI Methods"
    ''' <summary>
    ''' Same as AddKPI except that it does not descend into children; AddKPIs does the recursion
    ''' itself when it uses this method.
    ''' </summary>
    Protected Function AddKPIParent(ByVal MyNode As TreeNode, ByRef MyKPI As AdomdInterop.Server.KPI) As TreeNode

        Try
            If MyKPI Is Nothing Then
                Return Nothing
            End If
            Dim ChildNode As New TreeNode(MyKPI.DisplayName, 37, 37)
            ChildNode.Tag = MyKPI
            MyNode.Nodes.Add(ChildNode)
            Return ChildNode
        Catch ex As Exception
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Adds the KPI node (image 37, tagged with the KPI) and then its whole child subtree through
    ''' AddKPIs. It returns Nothing for a Nothing KPI or on any exception.
    ''' </summary>
    Protected Function AddKPI(ByVal MyNode As TreeNode, ByRef MyKPI As AdomdInterop.Server.KPI) As TreeNode

        Try
            If MyKPI Is Nothing Then
                Return Nothing
            End If
            Dim ChildNode As New TreeNode(MyKPI.DisplayName, 37, 37)
            ChildNode.Tag = MyKPI
            MyNode.Nodes.Add(ChildNode)

            AddKPIs(ChildNode, MyKPI)

            Return ChildNode
        Catch ex As Exception
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Depth-first search for a node tagged with a KPI whose name matches MyItem, ignoring case.
    ''' The match is stored in mvarKPINode. The search does nothing while that field is set, so it
    ''' must be Nothing before a new search. Outer loops keep running after a deeper match, so a
    ''' later same-named node at a shallower level replaces it.
    ''' </summary>
    Protected Sub FindKPI(ByRef MyItem As AdomdInterop.Server.KPI, Optional ByVal MyNodes As TreeNodeCollection = Nothing)
        Dim tNode As TreeNode = Nothing
        If Not (mvarKPINode Is Nothing) Then Exit Sub
        If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
        For Each tNode In MyNodes
            If Not (tNode.Tag Is Nothing) Then
                ' The exact-type comparison means that a tag of a type derived from KPI is not
                ' matched.
                If tNode.Tag.GetType Is GetType(AdomdInterop.Server.KPI) Then
                    Dim tmpKPI As AdomdInterop.Server.KPI = tNode.Tag
                    ' ToUpper uses the current culture for the case-insensitive comparison.
                    If MyItem.Name.ToUpper.Equals(tmpKPI.Name.ToUpper) Then
                        mvarKPINode = tNode
                        Exit Sub
                    End If
                End If
            End If
            If tNode.Nodes.Count > 0 Then FindKPI(MyItem, tNode.Nodes)
        Next
    End Sub
    ''' <summary>
    ''' Like FindKPI, but it looks for the node of MyItem's parent KPI and stores it in
    ''' mvarParentKPINode. When MyItem has no parent, nothing matches and the field stays Nothing.
    ''' </summary>
    Protected Sub FindParentKPI(ByRef MyItem As AdomdInterop.Server.KPI, Optional ByVal MyNodes As TreeNodeCollection = Nothing)
        Dim tNode As TreeNode = Nothing
        If Not (mvarParentKPINode Is Nothing) Then Exit Sub
        If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
        For Each tNode In MyNodes
            If Not (tNode.Tag Is Nothing) Then
                If tNode.Tag.GetType Is GetType(AdomdInterop.Server.KPI) Then
                    Dim tmpKPI As AdomdInterop.Server.KPI = tNode.Tag
                    If Not (MyItem.ParentKPI Is Nothing) Then
                        If MyItem.ParentKPI.Name.ToUpper.Equals(tmpKPI.Name.ToUpper) Then
                            mvarParentKPINode = tNode
                            Exit Sub
                        End If
                    End If
                End If
            End If
            If tNode.Nodes.Count > 0 Then FindParentKPI(MyItem, tNode.Nodes)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the whole tree for CubeView inside BeginUpdate/EndUpdate, so it repaints once
    ''' rather than once per added node. The root image depends on the view type: 5 for a cube, 29
    ''' for a measure group, otherwise 32. Only dimensions are added here; KPIs are not.
    ''' </summary>
    Public Sub AddCubeView(ByVal CubeView As AdomdInterop.Server.CubeView)

        mvarSelectedCubeView = CubeView

        Me.TreeViewControl.BeginUpdate()
        Me.TreeViewControl.Nodes.Clear()

        Dim tmpNode As New Controls.MSOlap80.AdomdControlBase.VisibilitySupportedNode(mvarSelectedCubeView.Name)

        If mvarSelectedCubeView.Type = AdomdInterop.Server.CubeView.CubeViewTypeEnum.Cube Then
            tmpNode.ImageIndex = 5
            tmpNode.SelectedImageIndex = 5
        ElseIf mvarSelectedCubeView.Type = AdomdInterop.Server.CubeView.CubeViewTypeEnum.MeasureGroup Then
            tmpNode.ImageIndex = 29
            tmpNode.SelectedImageIndex = 29
        Else
            tmpNode.ImageIndex = 32
            tmpNode.SelectedImageIndex = 32
        End If
        ' The root node is tagged with the Cube property rather than with the cube view whose name
        ' it shows.
        tmpNode.Tag = Me.Cube

        Me.TreeViewControl.Nodes.Add(tmpNode)

        AddDimensions(tmpNode)
        ' Only the root is expanded, so dimension nodes start collapsed.
        tmpNode.Expand()

        Me.TreeViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Passes through to TreeView.Sorted; it returns False when there is no tree. Setting it to
    ''' True also re-sorts the nodes already in the tree.
    ''' </summary>
    Public Property SortTreeView() As Boolean
        Get
            If Not (Me.TreeViewControl Is Nothing) Then
                Return Me.TreeViewControl.Sorted
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not (Me.TreeViewControl Is Nothing) Then
                Me.TreeViewControl.Sorted = value
            End If
        End Set
    End Property

End Class
End Namespace
