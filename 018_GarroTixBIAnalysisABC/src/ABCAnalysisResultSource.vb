' Hosts an ABC analysis in a docking window: a tree-and-chart control, tabbed dimension browsers,
' member, measure and filter data sources, a settings object, a simulation panel, two graphs and,
' on demand, a split-off panel of three grids. Items chosen in a browser are passed to the
' matching data source. An add, remove or clear event there copies the three sources' parser
' objects into the shared ABCAnalysisParameter and reruns the tree's analysis once members and
' measures are both present. The tree's events then drive the rest: its DataArray and
' ABCAnalysisSummary refill the grids and graphs, and ParentSum and RunningSum are copied into the
' simulation object before the found and expected grids are built. A constructor must supply the
' parameter before InitialiseControls builds the children, SplitWindowVertically creates the grid
' panel lazily, and RemoveSplit only detaches it.
Imports GarroTix.DockingManager
Imports System.Drawing.Drawing2D
Imports GarroTix.Controls.ControlBase
Imports SmartPanel = GarroTix.Controls.SmartPanel
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.Constants
Imports System.Globalization

Partial Public Class ABCAnalysisResultSource
    Inherits DockContent
    Implements Constants.ILocalization

    ''' <summary>
    ''' Shared analysis state handed to every child built in InitialiseControls. It carries the
    ''' cube, the ItemBody text the tree parses, the measure whose FormatString sets MeasureFormat,
    ''' and the member, filter and measure parser objects that OnDataProperty writes. Only the
    ''' parameterised constructor sets it; while it is Nothing, InitialiseControls builds nothing.
    ''' </summary>
    Protected mvarABCAnalysisParameter As ABCAnalysisParameter
    ''' <summary>
    ''' Declared WithEvents so that OnABCAnalysisControl and the two SuperNode mouse handlers
    ''' receive its events. Its DataArray and ABCAnalysisSummary are the source data for every grid
    ''' and graph on this form.
    ''' </summary>
    Protected WithEvents mvarABCAnalysisTree As ABCAnalysisControl
    ''' <summary>
    ''' Panel inside MainPanelViewer that holds the tree control; it is added once in
    ''' InitialiseControls and never removed here.
    ''' </summary>
    Protected ABCControlPanel As SmartPanel.SmartPanel
    ''' <summary>
    ''' Created on the first call to SplitWindowVertically and then reused, so it is Nothing until
    ''' the table view is first opened. IsABCTablePanelPresent and RemoveSplit find it by its Name
    ''' "ABCTablePanel", so that name must not change.
    ''' </summary>
    Protected ABCTablePanel As SmartPanel.SmartPanel
    ''' <summary>
    ''' Nested viewer placed inside ABCTablePanel. It splits opposite to MainPanelViewer so that the
    ''' three grids sit side by side across the split.
    ''' </summary>
    Protected mvarTablePanelViewer As SmartPanel.SmartPanelViewer
    ''' <summary>
    ''' The actual, found and expected panels each hold one grid inside the nested viewer.
    ''' </summary>
    Protected ABCTableActualPanel As SmartPanel.SmartPanel
    Protected ABCTableFoundPanel As SmartPanel.SmartPanel
    Protected ABCTableExpectedPanel As SmartPanel.SmartPanel
    ''' <summary>
    ''' All three dimension browsers share OnDimensionProperty as their handler and receive the same
    ''' parameter. They differ only in the display mode passed to their constructor: standard, time
    ''' or measures.
    ''' </summary>
    Protected WithEvents mvarStandardDimensionSource As ABCAnalysisDimensionControl
    Protected WithEvents mvarTimeDimensionSource As ABCAnalysisDimensionControl
    Protected WithEvents mvarMeasureDimensionSource As ABCAnalysisDimensionControl
    ''' <summary>
    ''' All three data sources share OnDataProperty. Their parser objects are what the analysis runs
    ''' on: members and measures are required, and filters are optional.
    ''' </summary>
    Protected WithEvents mvarMemberDataSource As ABCAnalysisDataSource
    Protected WithEvents mvarMeasureDataSource As ABCAnalysisDataSource
    Protected WithEvents mvarFilterDataSource As ABCAnalysisDataSource
    Protected WithEvents mvarABCAnalysisSettings As ABCAnalysisSettings
    ''' <summary>
    ''' The three table sources are created only in SplitWindowVertically. Until the table view is
    ''' first opened these fields and their properties return Nothing, which is why every handler
    ''' checks them before use.
    ''' </summary>
    Protected WithEvents mvarABCAnalysisTableSource As ABCAnalysisTableSource
    Protected WithEvents mvarABCAnalysisTableExpectedSource As ABCAnalysisTableExpectedSource
    Protected WithEvents mvarABCAnalysisTableFoundSource As ABCAnalysisTableFoundSource
    ''' <summary>
    ''' Both graphs are cleared on slice and move events from the tree and rebuilt on OnMoveChart.
    ''' The Pareto graph is rebuilt only when the tree has at least two super levels.
    ''' </summary>
    Protected WithEvents mvarABCAnalysisGraph2DSourceSegments As ABCAnalysisGraph2DSourceSegments
    Protected WithEvents mvarABCAnalysisGraph2DSourcePareto As ABCAnalysisGraph2DSourcePareto
    ''' <summary>
    ''' Its inner ABCAnalysisSimulation object must receive ParentSum and RunningSum from the tree's
    ''' summary before the found and expected grids are prepared from it. Its Run event repeats that
    ''' preparation.
    ''' </summary>
    Protected WithEvents mvarABCAnalysisSimulation As ABCAnalysisSimulationSource
    ''' <summary>
    ''' The four pages are created in InitialiseControls and added to the tab control in the order
    ''' Simulation, Measures, Time dimensions, Standard dimensions. Page index 0 is therefore
    ''' Simulation and index 3 is Standard dimensions.
    ''' </summary>
    Protected mvarPageStandardDimensions As SuperTabPage
    Protected mvarPageTimeDimensions As SuperTabPage
    Protected mvarPageMeasures As SuperTabPage
    Protected mvarPageSimulation As SuperTabPage
    Protected WithEvents mvarTabDimensionBrowser As SuperTabStandard

    ''' <summary>
    ''' Recomputed from the measure's FormatString at the start of every tree event. It is copied
    ''' into the grids and the simulation only when the table panel is opened, so a later format
    ''' change reaches them on the next opening.
    ''' </summary>
    Private MeasureFormat As String = ""
    'Smart pop up menu
    Protected mvarMouseNode As ABCAnalysisNode
    'Language
    Protected mvarSelectedLanguage As Constants.LanguageEnum = Constants.LanguageEnum.English
    ''' <summary>
    ''' Culture assigned to the localisation resource class. It is created lazily by
    ''' ResetLocalization or the SelectedLanguage setter and replaced whenever the language changes.
    ''' </summary>
    Protected mvarCulture As CultureInfo

    ''' <summary>
    ''' Wraps one hierarchy so that the right-click menu can group a node's descendant levels under
    ''' one entry per hierarchy. The UniqueName is the grouping key, and HeirarchyName is the menu
    ''' text.
    ''' </summary>
    Private Class ABCAnalysisDescendantHeirarchy
        Private mvarHeirarchy As Heirarchy

        ''' <summary>
        ''' Stores the reference it is given; the wrapper reads the hierarchy's names live rather
        ''' than copying them.
        ''' </summary>
        Public Sub New(ByRef MyHierarchy As Heirarchy)
            mvarHeirarchy = MyHierarchy
        End Sub

        Public ReadOnly Property Heirarchy() As Heirarchy
            Get
                Return mvarHeirarchy
            End Get
        End Property

        ''' <summary>
        ''' Key used both for de-duplication in the collection below and for matching levels to
        ''' their menu entry. It reads UniqueName directly, so the wrapped hierarchy must not be
        ''' Nothing when this is used.
        ''' </summary>
        Public ReadOnly Property HierarchyUniqueName() As String
            Get
                Return mvarHeirarchy.UniqueName
            End Get
        End Property

        ''' <summary>
        ''' Display text for the menu. When Name equals UniqueName, the Caption is used, or the
        ''' bracket-stripped Name if the Caption is empty. Otherwise the bracket-stripped UniqueName
        ''' is used. Examples: Name and UniqueName "[Product]" with Caption "Products" gives
        ''' "Products", and with an empty Caption gives "Product". Name "Category" with UniqueName
        ''' "[Product].[Category]" gives "Product.Category".
        ''' </summary>
        Friend ReadOnly Property HeirarchyName() As String
            Get
                Dim _result As String = String.Empty

                ' A wrapper around Nothing yields an empty caption rather than failing.
                If mvarHeirarchy Is Nothing Then Return _result

                ' String.Equals is ordinal and case-sensitive, so "[product]" and "[Product]" take
                ' the UniqueName branch.
                If mvarHeirarchy.Name.Equals(mvarHeirarchy.UniqueName) = True Then
                    If Not mvarHeirarchy.Caption.Equals("") Then
                        _result = mvarHeirarchy.Caption
                    Else
                        _result = Replace(mvarHeirarchy.Name, "[", "")
                        _result = Replace(_result, "]", "")
                    End If
                Else
                    _result = Replace(mvarHeirarchy.UniqueName, "[", "")
                    _result = Replace(_result, "]", "")
                End If

                Return _result
            End Get
        End Property
    End Class

    ''' <summary>
    ''' List of hierarchy wrappers that holds at most one entry per HierarchyUniqueName. Enumeration
    ''' order is insertion order, which sets the order of the category entries in the popup menu.
    ''' </summary>
    Private Class ABCAnalysisDescendantHeirarchies
        Inherits CollectionBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Duplicates are dropped. When the unique name is already present, nothing is inserted and
        ''' IndexOf looks up the passed object; the class does not override Equals, so a fresh
        ''' wrapper is not found and the result is -1. For a new entry, the returned index is its
        ''' position at the end of the list.
        ''' </summary>
        Public Function Add(ByVal MyCategory As ABCAnalysisDescendantHeirarchy) As Integer
            'First validation
            If CheckingExistingItem(MyCategory.HierarchyUniqueName) = False Then
                ' Inserting at List.Count appends, so the returned Count - 1 is the new item's
                ' index.
                Me.Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                Return IndexOf(MyCategory)
            End If
        End Function

        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ABCAnalysisDescendantHeirarchy)
            List.Insert(MyIndex, MyCategory)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As ABCAnalysisDescendantHeirarchy
            Get
                Return List(Index)
            End Get
        End Property

        ''' <summary>
        ''' Linear search by unique name that returns the first match, or Nothing for an empty list
        ''' or a missing key.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Mykey As String) As ABCAnalysisDescendantHeirarchy
            Get
                If Count <= 0 Then Return Nothing

                For Index As Integer = 0 To Count - 1
                    Dim _result As ABCAnalysisDescendantHeirarchy = Item(Index)

                    If _result.HierarchyUniqueName.Equals(Mykey) = True Then Return _result
                Next

                Return Nothing
            End Get
        End Property

        Public Sub Remove(ByVal Category As ABCAnalysisDescendantHeirarchy)
            List.Remove(Category)
        End Sub

        Public Function Contains(ByVal Category As ABCAnalysisDescendantHeirarchy) As Boolean
            Return (List.Contains(Category))
        End Function

        Public Function IndexOf(ByVal Category As ABCAnalysisDescendantHeirarchy) As Integer
            Return List.IndexOf(Category)
        End Function

        ''' <summary>
        ''' Linear scan that Add calls for every insertion. The comparison is the same ordinal
        ''' HierarchyUniqueName equality used by the string indexer.
        ''' </summary>
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean
            If Count <= 0 Then Return False

            For Index As Integer = 0 To Count - 1
                Dim existingItem As ABCAnalysisDescendantHeirarchy = Item(Index)

                If existingItem.HierarchyUniqueName.Equals(Key) = True Then Return True
            Next

            Return False
        End Function
    End Class

    ''' <summary>
    ''' Leaves the analysis parameter Nothing, so a later InitialiseControls returns without
    ''' building any child control.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Stores the caller's parameter but builds no child controls; InitialiseControls must be
    ''' called afterwards for the tree, browsers, data sources and tabs to exist.
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mvarABCAnalysisParameter = MyABCAnalysisParameter
    End Sub

#Region "Private Members"
    ''' <summary>
    ''' Builds the children in a fixed order: tree, three dimension browsers, three data sources,
    ''' settings, simulation, two graphs, then the tab control and its pages. It finishes by running
    ''' OnDataProperty so the analysis starts from whatever the data sources already hold. It needs
    ''' a parameter with a cube; without one it returns and every child field stays Nothing.
    ''' </summary>
    Protected Overridable Sub InitialiseControls()
        If mvarABCAnalysisParameter Is Nothing Then Return

        If mvarABCAnalysisParameter.Cube Is Nothing Then Return

        ABCControlPanel = New SmartPanel.SmartPanel
        ABCControlPanel.SmartPanelViewer = MainPanelViewer
        ABCControlPanel.Name = "ABCControlPanel"
        MainPanelViewer.SmartPanels.Add(ABCControlPanel)
        mvarABCAnalysisTree = New ABCAnalysisControl
        mvarABCAnalysisTree.BackColor1 = System.Drawing.SystemColors.InactiveCaption
        mvarABCAnalysisTree.BackColor2 = System.Drawing.SystemColors.InactiveCaptionText
        mvarABCAnalysisTree.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        mvarABCAnalysisTree.Dock = System.Windows.Forms.DockStyle.Fill
        mvarABCAnalysisTree.ABCNodeSize = NodeSizeEnum.Medium
        ' The tree is loaded from the parameter's ItemBody text only when that text is non-empty;
        ' otherwise it starts blank.
        If mvarABCAnalysisParameter.ItemBody <> "" Then
            mvarABCAnalysisTree.ParseString(mvarABCAnalysisParameter.ItemBody)
        End If
        ' The image lists are set before PrepareToolbar and ResetLocalization, so the toolbar is
        ' prepared with the lists already in place.
        mvarABCAnalysisTree.ImageList16 = ImageList16
        mvarABCAnalysisTree.ImageList16Olap = ImageList16Olap
        mvarABCAnalysisTree.PrepareToolbar()
        mvarABCAnalysisTree.ResetLocalization()

        ABCControlPanel.Controls.Add(mvarABCAnalysisTree)

        ' Each browser is configured in the same sequence: image lists, InitialiseControlState,
        ' PreparePopupMenu, language, then ResetLocalization. The trailing six flags are identical
        ' for all three browsers; only the display mode differs.
        mvarStandardDimensionSource = New ABCAnalysisDimensionControl(mvarABCAnalysisParameter, DimensionSource.DisplayModeEnum.Standard, DimensionSource.DisplayDepthEnum.StandardDepth, True, True, True, False, False, False)
        mvarStandardDimensionSource.ImageList16 = ImageList16
        mvarStandardDimensionSource.ImageList16Olap = ImageList16Olap
        mvarStandardDimensionSource.InitialiseControlState()
        mvarStandardDimensionSource.PreparePopupMenu()
        ' The language comes from this form's SelectedLanguage, so the browsers start in the
        ' form's current language rather than their own default.
        mvarStandardDimensionSource.SelectedLanguage = SelectedLanguage
        mvarStandardDimensionSource.ResetLocalization()

        mvarTimeDimensionSource = New ABCAnalysisDimensionControl(mvarABCAnalysisParameter, DimensionSource.DisplayModeEnum.Time, DimensionSource.DisplayDepthEnum.StandardDepth, True, True, True, False, False, False)
        mvarTimeDimensionSource.ImageList16 = ImageList16
        mvarTimeDimensionSource.ImageList16Olap = ImageList16Olap
        mvarTimeDimensionSource.InitialiseControlState()
        mvarTimeDimensionSource.PreparePopupMenu()
        mvarTimeDimensionSource.SelectedLanguage = SelectedLanguage
        mvarTimeDimensionSource.ResetLocalization()

        mvarMeasureDimensionSource = New ABCAnalysisDimensionControl(mvarABCAnalysisParameter, DimensionSource.DisplayModeEnum.Measures, DimensionSource.DisplayDepthEnum.StandardDepth, True, True, True, False, False, False)
        mvarMeasureDimensionSource.ImageList16 = ImageList16
        mvarMeasureDimensionSource.ImageList16Olap = ImageList16Olap
        mvarMeasureDimensionSource.InitialiseControlState()
        mvarMeasureDimensionSource.PreparePopupMenu()
        mvarMeasureDimensionSource.SelectedLanguage = SelectedLanguage
        mvarMeasureDimensionSource.ResetLocalization()

        ' Unlike the browsers, each data source also calls PrepareParserObjects. OnDataProperty
        ' later reads those objects through GetParserObjects, so they must exist before the first
        ' data event.
        mvarMemberDataSource = New ABCAnalysisDataSource(mvarABCAnalysisParameter, DataTypeEnum.MemberData)
        mvarMemberDataSource.ImageList16 = ImageList16
        mvarMemberDataSource.ImageList16Olap = ImageList16Olap
        mvarMemberDataSource.InitialiseControlState()
        mvarMemberDataSource.PreparePopupMenu()
        mvarMemberDataSource.PrepareParserObjects()
        mvarMemberDataSource.ResetLocalization()

        mvarMeasureDataSource = New ABCAnalysisDataSource(mvarABCAnalysisParameter, DataTypeEnum.MeasureData)
        mvarMeasureDataSource.ImageList16 = ImageList16
        mvarMeasureDataSource.ImageList16Olap = ImageList16Olap
        mvarMeasureDataSource.InitialiseControlState()
        mvarMeasureDataSource.PreparePopupMenu()
        mvarMeasureDataSource.PrepareParserObjects()
        mvarMeasureDataSource.ResetLocalization()

        mvarFilterDataSource = New ABCAnalysisDataSource(mvarABCAnalysisParameter, DataTypeEnum.FilterData)
        mvarFilterDataSource.ImageList16 = ImageList16
        mvarFilterDataSource.ImageList16Olap = ImageList16Olap
        mvarFilterDataSource.InitialiseControlState()
        mvarFilterDataSource.PreparePopupMenu()
        mvarFilterDataSource.PrepareParserObjects()
        mvarFilterDataSource.ResetLocalization()

        mvarABCAnalysisSettings = New ABCAnalysisSettings(mvarABCAnalysisParameter)
        mvarABCAnalysisSettings.ResetLocalization()

        mvarABCAnalysisSimulation = New ABCAnalysisSimulationSource(mvarABCAnalysisParameter)
        mvarABCAnalysisSimulation.Dock = DockStyle.Fill
        mvarABCAnalysisSimulation.ResetLocalization()

        ' The graphs take no parameter. They receive their data later through PrepareGraph, called
        ' from OnMoveChart.
        mvarABCAnalysisGraph2DSourceSegments = New ABCAnalysisGraph2DSourceSegments
        mvarABCAnalysisGraph2DSourceSegments.Dock = DockStyle.Fill
        mvarABCAnalysisGraph2DSourceSegments.ResetLocalization()

        mvarABCAnalysisGraph2DSourcePareto = New ABCAnalysisGraph2DSourcePareto
        mvarABCAnalysisGraph2DSourcePareto.Dock = DockStyle.Fill
        mvarABCAnalysisGraph2DSourcePareto.ResetLocalization()

        mvarStandardDimensionSource.Dock = DockStyle.Fill
        mvarTimeDimensionSource.Dock = DockStyle.Fill
        mvarMeasureDimensionSource.Dock = DockStyle.Fill
        mvarMemberDataSource.Dock = DockStyle.Fill
        mvarMeasureDataSource.Dock = DockStyle.Fill
        mvarFilterDataSource.Dock = DockStyle.Fill

        mvarStandardDimensionSource.ShowHeaders = False
        mvarTimeDimensionSource.ShowHeaders = False
        mvarMeasureDimensionSource.ShowHeaders = False
        mvarMemberDataSource.ShowHeaders = False
        mvarMeasureDataSource.ShowHeaders = False
        mvarFilterDataSource.ShowHeaders = False

        mvarTabDimensionBrowser = New SuperTabStandard
        mvarTabDimensionBrowser.BoldSelected = True
        mvarTabDimensionBrowser.TabLook = SuperTabStandard.TabLookEnum.Cube
        mvarTabDimensionBrowser.TextAlignment = StringAlignment.Near
        mvarTabDimensionBrowser.TextColor = Color.Black
        mvarTabDimensionBrowser.TextInactiveColor = Color.Black
        mvarTabDimensionBrowser.HeaderStartColor = Color.AliceBlue
        mvarTabDimensionBrowser.HeaderEndColor = Color.LightSteelBlue
        mvarTabDimensionBrowser.HeaderForeColor = Color.Black
        mvarTabDimensionBrowser.DrawBorder = True
        mvarTabDimensionBrowser.DrawBorderColor = SystemColors.ControlDark
        mvarTabDimensionBrowser.Dock = DockStyle.Fill


        ' With four pages, Count - 1 is 3, so the selection lands on Standard dimensions. The same
        ' assignment is made again after the pages are filled below.
        mvarPageSimulation = New SuperTabPage
        mvarPageMeasures = New SuperTabPage
        mvarPageTimeDimensions = New SuperTabPage
        mvarPageStandardDimensions = New SuperTabPage
        ' Titles and tooltips are fixed English text; ResetLocalization does not touch them, so
        ' they stay the same after a language change.
        mvarPageSimulation.Title = "Simulation"
        mvarPageMeasures.Title = "Measures"
        mvarPageTimeDimensions.Title = "Time dimensions"
        mvarPageStandardDimensions.Title = "Standard dimensions"
        mvarPageSimulation.ToolTip = "Simulation"
        mvarPageMeasures.ToolTip = "Measures"
        mvarPageTimeDimensions.ToolTip = "Time dimensions"
        mvarPageStandardDimensions.ToolTip = "Standard dimensions"
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageSimulation)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageMeasures)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageTimeDimensions)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageStandardDimensions)
        If mvarTabDimensionBrowser.SuperTabPages.Count > 0 Then mvarTabDimensionBrowser.SelectedPageIndex = mvarTabDimensionBrowser.SuperTabPages.Count - 1

        ' Each browser and the simulation panel are placed in its page. The member, measure and
        ' filter data sources are not placed in any page here.
        mvarPageSimulation.Controls.Add(mvarABCAnalysisSimulation)
        mvarPageStandardDimensions.Controls.Add(mvarStandardDimensionSource)
        mvarPageTimeDimensions.Controls.Add(mvarTimeDimensionSource)
        mvarPageMeasures.Controls.Add(mvarMeasureDimensionSource)
        If mvarTabDimensionBrowser.SuperTabPages.Count > 0 Then mvarTabDimensionBrowser.SelectedPageIndex = mvarTabDimensionBrowser.SuperTabPages.Count - 1

        ' Simulates an add on the member source so that the current parser objects are pushed into
        ' the parameter. The analysis then runs immediately whenever members and measures are
        ' already present.
        OnDataProperty(MemberDataSource, ABCAnalysisDataSource.PropertyEnum.OnAdd, Nothing)
        Try
            ' If that first analysis produced super levels, the Simulation page (index 0) is
            ' selected instead of Standard dimensions. Any exception in the check is swallowed,
            ' which leaves the earlier selection in place.
            If ABCAnalysisTree.SuperLevels.Count > 0 Then mvarTabDimensionBrowser.SelectedPageIndex = 0
        Catch _er As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the grid panel, its nested viewer and its three grids only the first time, then adds
    ''' ABCTablePanel to MainPanelViewer on every call. Callers check IsABCTablePanelPresent first
    ''' so that the panel is not added twice. Reusing the same objects keeps the grids alive between
    ''' toggles.
    ''' </summary>
    Friend Overridable Sub SplitWindowVertically()
        If ABCTablePanel Is Nothing Then
            ABCTablePanel = New SmartPanel.SmartPanel
            ABCTablePanel.SmartPanelViewer = MainPanelViewer
            ABCTablePanel.Name = "ABCTablePanel"

            mvarTablePanelViewer = New SmartPanel.SmartPanelViewer
            mvarTablePanelViewer.Name = "MemberSimulation"
            mvarTablePanelViewer.SplitterBackColor = MainPanelViewer.SplitterBackColor

            ' The nested direction is the opposite of the main viewer's: vertical becomes
            ' horizontal and horizontal becomes vertical. Any other direction leaves the nested
            ' viewer at its default.
            Select Case MainPanelViewer.PanelDirection
                Case SmartPanel.SmartPanelViewer.PanelDirectionEnum.ncVertical
                    mvarTablePanelViewer.PanelDirection = SmartPanel.SmartPanelViewer.PanelDirectionEnum.ncHorizontal
                Case SmartPanel.SmartPanelViewer.PanelDirectionEnum.ncHorizontal
                    mvarTablePanelViewer.PanelDirection = SmartPanel.SmartPanelViewer.PanelDirectionEnum.ncVertical
            End Select
            mvarTablePanelViewer.Dock = DockStyle.Fill

            ABCTableActualPanel = New SmartPanel.SmartPanel
            ABCTableActualPanel.SmartPanelViewer = mvarTablePanelViewer
            ABCTableActualPanel.Name = "ABCTableActualPanel"

            ABCTableFoundPanel = New SmartPanel.SmartPanel
            ABCTableFoundPanel.SmartPanelViewer = mvarTablePanelViewer
            ABCTableFoundPanel.Name = "ABCTableFoundPanel"

            ABCTableExpectedPanel = New SmartPanel.SmartPanel
            ABCTableExpectedPanel.SmartPanelViewer = mvarTablePanelViewer
            ABCTableExpectedPanel.Name = "ABCTableExpectedPanel"

            ' Panels are added in the order actual, expected, found, which sets their order in the
            ' nested viewer regardless of the order in which they were created.
            mvarTablePanelViewer.SmartPanels.Add(ABCTableActualPanel)
            mvarTablePanelViewer.SmartPanels.Add(ABCTableExpectedPanel)
            mvarTablePanelViewer.SmartPanels.Add(ABCTableFoundPanel)

            mvarABCAnalysisTableSource = New ABCAnalysisTableSource
            mvarABCAnalysisTableSource.Dock = DockStyle.Fill
            mvarABCAnalysisTableSource.ShowHeaders = True

            mvarABCAnalysisTableExpectedSource = New ABCAnalysisTableExpectedSource
            mvarABCAnalysisTableExpectedSource.ResetLocalization()
            mvarABCAnalysisTableExpectedSource.Dock = DockStyle.Fill
            mvarABCAnalysisTableExpectedSource.ShowHeaders = True

            mvarABCAnalysisTableFoundSource = New ABCAnalysisTableFoundSource
            mvarABCAnalysisTableFoundSource.ResetLocalization()
            mvarABCAnalysisTableFoundSource.Dock = DockStyle.Fill
            mvarABCAnalysisTableFoundSource.ShowHeaders = True

            ABCTablePanel.Controls.Add(mvarTablePanelViewer)

            ABCTableActualPanel.Controls.Add(mvarABCAnalysisTableSource)
            ABCTableExpectedPanel.Controls.Add(mvarABCAnalysisTableExpectedSource)
            ABCTableFoundPanel.Controls.Add(mvarABCAnalysisTableFoundSource)
        End If

        ' Placed outside the creation block, so a second call after RemoveSplit re-attaches the
        ' existing panel with its grids intact.
        MainPanelViewer.SmartPanels.Add(ABCTablePanel)

    End Sub

    ''' <summary>
    ''' Detaches ABCTablePanel only when a panel with that name is present in MainPanelViewer. The
    ''' panel and its grids are kept, so SplitWindowVertically can re-attach them. An exception from
    ''' Remove is swallowed.
    ''' </summary>
    Friend Overridable Sub RemoveSplit()
        Dim _result As Boolean

        If MainPanelViewer.SmartPanels.Count > 0 Then
            For Each _panel As SmartPanel.SmartPanel In MainPanelViewer.SmartPanels
                If _panel.Name.Equals("ABCTablePanel") = True Then _result = True
            Next
        End If

        If _result = True Then
            Try
                MainPanelViewer.SmartPanels.Remove(ABCTablePanel)
            Catch _er As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reports whether a panel named "ABCTablePanel" is attached to MainPanelViewer. It returns
    ''' False when the viewer or its panel list is Nothing or empty, so it can be called before the
    ''' split has ever been created.
    ''' </summary>
    Public Overridable Function IsABCTablePanelPresent() As Boolean
        If MainPanelViewer Is Nothing Then Return False
        If MainPanelViewer.SmartPanels Is Nothing Then Return False
        If MainPanelViewer.SmartPanels.Count <= 0 Then Return False

        For Each _panel As SmartPanel.SmartPanel In MainPanelViewer.SmartPanels
            If _panel.Name.Equals("ABCTablePanel") = True Then Return True
        Next

        'not found
        Return False
    End Function

#End Region

#Region "Printing commands"
    ''' <summary>
    ''' The printing, page setup and close entry points do nothing here and are left for derived
    ''' forms to override. OnPrintABCAnalysisControl is also reached from the tree's OnPrint event.
    ''' </summary>
    Public Overridable Sub OnPrintPicture(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs)
    End Sub

    Public Overridable Sub OnPrintABCAnalysisControl(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs)
    End Sub

    Public Overridable Sub OnPrintSetup(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs)
    End Sub

    Public Overridable Sub OnPrintDocument(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs)
    End Sub
    Public Overridable Sub OnPageSetup(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs)
    End Sub
    Public Overridable Sub OnClose(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs)
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Exposes the simulation panel created in InitialiseControls; it is Nothing before that method
    ''' has run with a valid parameter.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisSimulation() As ABCAnalysisSimulationSource
        Get
            Return mvarABCAnalysisSimulation
        End Get
    End Property

    ''' <summary>
    ''' This and the other table and graph accessors return the fields as they stand. The three
    ''' table sources stay Nothing until SplitWindowVertically first runs.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisTableFoundSource() As ABCAnalysisTableFoundSource
        Get
            Return mvarABCAnalysisTableFoundSource
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisTableExpectedSource() As ABCAnalysisTableExpectedSource
        Get
            Return mvarABCAnalysisTableExpectedSource
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisGraph2DSourceSegments() As ABCAnalysisGraph2DSourceSegments
        Get
            Return mvarABCAnalysisGraph2DSourceSegments
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisGraph2DSourcePareto() As ABCAnalysisGraph2DSourcePareto
        Get
            Return mvarABCAnalysisGraph2DSourcePareto
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisTableSource() As ABCAnalysisTableSource
        Get
            Return mvarABCAnalysisTableSource
        End Get
    End Property

    Public ReadOnly Property TabDimensionBrowser() As SuperTabStandard
        Get
            Return mvarTabDimensionBrowser
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            Return mvarABCAnalysisParameter
        End Get
    End Property
#End Region

#Region "Properties"
    Public ReadOnly Property ABCAnalysisTree() As ABCAnalysisControl
        Get
            Return mvarABCAnalysisTree
        End Get
    End Property

    Public ReadOnly Property StandardDimensionSource() As ABCAnalysisDimensionControl
        Get
            Return mvarStandardDimensionSource
        End Get
    End Property

    Public ReadOnly Property TimeDimensionSource() As ABCAnalysisDimensionControl
        Get
            Return mvarTimeDimensionSource
        End Get
    End Property

    Public ReadOnly Property MeasureDimensionSource() As ABCAnalysisDimensionControl
        Get
            Return mvarMeasureDimensionSource
        End Get
    End Property

    Public ReadOnly Property MemberDataSource() As ABCAnalysisDataSource
        Get
            Return mvarMemberDataSource
        End Get
    End Property

    Public ReadOnly Property MeasureDataSource() As ABCAnalysisDataSource
        Get
            Return mvarMeasureDataSource
        End Get
    End Property

    Public ReadOnly Property FilterDataSource() As ABCAnalysisDataSource
        Get
            Return mvarFilterDataSource
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisSettings() As ABCAnalysisSettings
        Get
            Return mvarABCAnalysisSettings
        End Get
    End Property

    ''' <summary>
    ''' False before InitialiseControls has created the tree; afterwards the answer comes from the
    ''' tree itself.
    ''' </summary>
    Public ReadOnly Property IsPrintEnabled() As Boolean
        Get
            If ABCAnalysisTree Is Nothing Then Return False

            Return ABCAnalysisTree.IsPrintEnabled
        End Get
    End Property

    ''' <summary>
    ''' Central reaction to tree events. It first derives MeasureFormat from the measure's
    ''' FormatString, compared without regard to case: "Currency" becomes "c", "Standard" becomes
    ''' "#,##0.00", and any other value, for example "0.0%", is passed through unchanged. This
    ''' requires the parameter's ABCAnalysisMeasure and its Measure to be set for every event,
    ''' including print and connect events.
    ''' </summary>
    Protected Overridable Sub OnABCAnalysisControl(ByVal MySender As ABCAnalysisControl, ByVal MyProperty As ABCAnalysisProperty, ByRef MyData As Object) Handles mvarABCAnalysisTree.PropertyChanged
        If ABCAnalysisParameter.ABCAnalysisMeasure.Measure.FormatString.ToUpper = "CURRENCY" Then
            MeasureFormat = "c"
        Else
            If ABCAnalysisParameter.ABCAnalysisMeasure.Measure.FormatString.ToUpper = "STANDARD" Then
                MeasureFormat = "#,##0.00"
            Else
                MeasureFormat = ABCAnalysisParameter.ABCAnalysisMeasure.Measure.FormatString
            End If
        End If

        ' Slicing and moving events clear both graphs, so old results are not shown while the
        ' tree's data changes. The graphs are refilled on the next OnMoveChart.
        Select Case MyProperty
            Case ABCAnalysisProperty.OnSliceRows
                ABCAnalysisGraph2DSourceSegments.ClearGraph()
                ABCAnalysisGraph2DSourcePareto.ClearGraph()
            Case ABCAnalysisProperty.OnSliceReset
                ABCAnalysisGraph2DSourceSegments.ClearGraph()
                ABCAnalysisGraph2DSourcePareto.ClearGraph()
            Case ABCAnalysisProperty.OnSliceColumns
                ABCAnalysisGraph2DSourceSegments.ClearGraph()
                ABCAnalysisGraph2DSourcePareto.ClearGraph()
            Case ABCAnalysisProperty.OnMoveLeft
                ABCAnalysisGraph2DSourceSegments.ClearGraph()
                ABCAnalysisGraph2DSourcePareto.ClearGraph()
            Case ABCAnalysisProperty.OnMoveDown
                ABCAnalysisGraph2DSourceSegments.ClearGraph()
                ABCAnalysisGraph2DSourcePareto.ClearGraph()
            ' Disables the connect button first; it is re-enabled only after all three grids have
            ' been filled with a summary present. With the table panel shown, a non-empty
            ' DataArray refreshes the grids and an empty one closes the panel. A missing grid or
            ' simulation object ends the whole handler, which also skips the graph update below.
            Case ABCAnalysisProperty.OnMoveChart
                MySender.ToolButtonConnect.Enabled = False
                If IsABCTablePanelPresent() = True Then
                    If ABCAnalysisTableSource Is Nothing = True Then Exit Sub
                    If ABCAnalysisTableFoundSource Is Nothing = True Then Exit Sub
                    If ABCAnalysisTableExpectedSource Is Nothing = True Then Exit Sub
                    If ABCAnalysisSimulation Is Nothing = True Then Exit Sub

                    'Add OnChart preparations
                    If MySender.DataArray.Length > 0 Then
                        ABCAnalysisTableSource.PrepareGrid(MySender.DataArray, MySender.ABCAnalysisSummary)

                        If Not MySender.ABCAnalysisSummary Is Nothing = True Then
                            ' The sums must be copied into the simulation object before the found
                            ' and expected grids are prepared, because those two grids are built
                            ' from that object.
                            ABCAnalysisSimulation.ABCAnalysisSimulation.ParentSum = MySender.ABCAnalysisSummary.ParentSum
                            ABCAnalysisSimulation.ABCAnalysisSimulation.RunningSum = MySender.ABCAnalysisSummary.RunningSum
                            ABCAnalysisTableFoundSource.PrepareGrid(MySender.DataArray, ABCAnalysisSimulation.ABCAnalysisSimulation)
                            ABCAnalysisTableExpectedSource.PrepareGrid(MySender.DataArray, ABCAnalysisSimulation.ABCAnalysisSimulation)

                            MySender.ToolButtonConnect.Enabled = True
                        End If
                    Else
                        RemoveSplit()
                    End If
                End If

                ' The Pareto graph is built from the last super level and needs at least two
                ' levels. With three levels it uses index 2; with one level the handler exits here
                ' after the segments graph has been built.
                If MySender.DataArray.Length > 0 Then
                    If ABCAnalysisGraph2DSourceSegments Is Nothing = False Then
                        ABCAnalysisGraph2DSourceSegments.PrepareGraph(MySender.DataArray, MySender.ABCAnalysisSummary)
                    End If

                    If ABCAnalysisGraph2DSourcePareto Is Nothing = False Then
                        If MySender.SuperLevels Is Nothing = True Then Exit Sub
                        If MySender.SuperLevels.Count <= 1 Then Exit Sub

                        ABCAnalysisGraph2DSourcePareto.PrepareGraph(MySender.SuperLevels(MySender.SuperLevels.Count - 1), MySender.ABCAnalysisSummary)
                    End If
                End If
            ' Acts as a toggle. When the table panel is absent, it is built, the current
            ' MeasureFormat is pushed to the grids and simulation, and the grids are filled. When
            ' the panel is present, it is removed and the handler exits.
            Case ABCAnalysisProperty.OnViewAsTable
                MySender.ToolButtonConnect.Enabled = False

                If IsABCTablePanelPresent() = False Then
                    SplitWindowVertically()

                    If ABCAnalysisTableSource Is Nothing = True Then Exit Sub
                    If ABCAnalysisTableFoundSource Is Nothing = True Then Exit Sub
                    If ABCAnalysisTableExpectedSource Is Nothing = True Then Exit Sub
                    If ABCAnalysisSimulation Is Nothing = True Then Exit Sub

                    ' The format is set before PrepareGrid, so the grids render values with the
                    ' measure's current format.
                    ABCAnalysisTableExpectedSource.MeasureFormat = MeasureFormat
                    ABCAnalysisSimulation.MeasureFormat = MeasureFormat
                    ABCAnalysisTableFoundSource.MeasureFormat = MeasureFormat
                    ABCAnalysisTableSource.MeasureFormat = MeasureFormat

                    ABCAnalysisTableSource.PrepareGrid(MySender.DataArray, MySender.ABCAnalysisSummary)

                    If Not MySender.ABCAnalysisSummary Is Nothing = True Then
                        ABCAnalysisSimulation.ABCAnalysisSimulation.ParentSum = MySender.ABCAnalysisSummary.ParentSum
                        ABCAnalysisSimulation.ABCAnalysisSimulation.RunningSum = MySender.ABCAnalysisSummary.RunningSum
                        ABCAnalysisTableFoundSource.PrepareGrid(MySender.DataArray, ABCAnalysisSimulation.ABCAnalysisSimulation)
                        ABCAnalysisTableExpectedSource.PrepareGrid(MySender.DataArray, ABCAnalysisSimulation.ABCAnalysisSimulation)
                        MySender.ToolButtonConnect.Enabled = True
                    End If
                Else
                    RemoveSplit()
                    Exit Sub
                End If
                ' Mirrors whether the table panel is now attached, normally True on this path.
                MySender.ToolButtonSegements.Checked = IsABCTablePanelPresent
            ' Chart type and chart font events need no work on this form.
            Case ABCAnalysisProperty.OnViewBarChart
            Case ABCAnalysisProperty.OnViewLineChart
            Case ABCAnalysisProperty.OnChangeChartFont
            Case ABCAnalysisProperty.OnToggleChartFont
            ' Attaching or importing a cube replaces the data, so the table panel is closed and
            ' connecting stays disabled until grids are rebuilt from new data.
            Case ABCAnalysisProperty.OnAttachCube
                MySender.ToolButtonConnect.Enabled = False
                If IsABCTablePanelPresent() = True Then
                    RemoveSplit()
                End If
            Case ABCAnalysisProperty.OnImportCube
                MySender.ToolButtonConnect.Enabled = False
                If IsABCTablePanelPresent() = True Then
                    RemoveSplit()
                End If
            Case ABCAnalysisProperty.OnPrint
                Me.OnPrintABCAnalysisControl(Nothing, EventArgs.Empty)
            ' The connect and dashboard events are forwarded to overridable hooks that do nothing
            ' at this level.
            Case ABCAnalysisProperty.OnConnecteABC
                OnConnectABC()
            Case ABCAnalysisProperty.OnConnecteABCExpected
                OnConnectABCExpected()
            Case ABCAnalysisProperty.OnConnecteABCFound
                OnConnectABCFound()
            Case ABCAnalysisProperty.OnConnectABCAsDashboard
                OnConnectABCAsDashboard()
            Case ABCAnalysisProperty.OnConnectABCExpectedAsDashboard
                OnConnectABCExpectedAsDashboard()
            Case ABCAnalysisProperty.OnConnectABCFoundAsDashboard
                OnConnectABCFoundAsDashboard()
        End Select
    End Sub

    ''' <summary>
    ''' Empty hook for derived forms; it is reached through the tree's OnConnecteABC event. The five
    ''' hooks below follow the same pattern for the expected, found and dashboard variants.
    ''' </summary>
    Protected Overridable Sub OnConnectABC()

    End Sub

    Protected Overridable Sub OnConnectABCFound()

    End Sub

    Protected Overridable Sub OnConnectABCExpected()

    End Sub

    Protected Overridable Sub OnConnectABCAsDashboard()

    End Sub

    Protected Overridable Sub OnConnectABCFoundAsDashboard()

    End Sub

    Protected Overridable Sub OnConnectABCExpectedAsDashboard()

    End Sub

    ''' <summary>
    ''' Export entry point with no behaviour here; derived forms supply it.
    ''' </summary>
    Public Overridable Sub ExportToExcel()

    End Sub

    ''' <summary>
    ''' On add, remove or clear in any data source, the tree's analysis is first executed with
    ''' Nothing. Parser objects from all three sources are then copied into the parameter, and the
    ''' analysis is rerun with the parameter only when members and measures are both non-empty;
    ''' filters may be empty. For example, two members and no measures stops after the Nothing call.
    ''' </summary>
    Protected Overridable Sub OnDataProperty(ByVal MySender As ABCAnalysisDataSource, ByVal MyProperty As ABCAnalysisDataSource.PropertyEnum, ByRef MyData As Object) Handles mvarMemberDataSource.PropertyChanged, mvarMeasureDataSource.PropertyChanged, mvarFilterDataSource.PropertyChanged
        Select Case MyProperty
            Case ABCAnalysisDataSource.PropertyEnum.OnAdd, ABCAnalysisDataSource.PropertyEnum.OnRemove, ABCAnalysisDataSource.PropertyEnum.OnClear
                ABCAnalysisTree.ExecuteAnalyis(Nothing)
                Dim _parser As AdomdInterop.Parser.ParserObjects = MemberDataSource.GetParserObjects
                Dim _FilterParser As AdomdInterop.Parser.ParserObjects = FilterDataSource.GetParserObjects
                Dim _MeasureParser As AdomdInterop.Parser.ParserObjects = MeasureDataSource.GetParserObjects

                ' Although this copy is guarded, the checks below read the parameter unguarded, so
                ' this handler expects a parameter to be present.
                If mvarABCAnalysisParameter Is Nothing = False Then
                    mvarABCAnalysisParameter.AddMemberMembers(_parser)
                    mvarABCAnalysisParameter.AddFilterMembers(_FilterParser)
                    mvarABCAnalysisParameter.AddMeasureMembers(_MeasureParser)
                End If

                If mvarABCAnalysisParameter.MemberParserObjects Is Nothing Then Return
                If mvarABCAnalysisParameter.MemberParserObjects.Count <= 0 Then Return

                If mvarABCAnalysisParameter.MeasureParserObjects Is Nothing Then Return
                If mvarABCAnalysisParameter.MeasureParserObjects.Count <= 0 Then Return

                ABCAnalysisTree.ExecuteAnalyis(mvarABCAnalysisParameter)

            ' Coverage, label, segment, display and capture changes need no reaction here.
            Case ABCAnalysisDataSource.PropertyEnum.MinimumCoverageChange, ABCAnalysisDataSource.PropertyEnum.ShowLabelChange

            Case ABCAnalysisDataSource.PropertyEnum.AddSegmentsChange

            Case ABCAnalysisDataSource.PropertyEnum.DisplayWhenChange

            Case ABCAnalysisDataSource.PropertyEnum.AutoCaptureChange
        End Select
    End Sub

    ''' <summary>
    ''' Routes browser events. A selection change updates menus and drag-drop permissions. Added
    ''' filter, measure and member events pass the item in MyData to the matching data source's
    ''' DropItemOnListView, which in turn raises that source's events handled by OnDataProperty.
    ''' </summary>
    Protected Overridable Sub OnDimensionProperty(ByVal MySender As ABCAnalysisDimensionControl, ByVal MyProperty As ABCAnalysisDimensionControl.PropertyEnum, ByRef MyData As Object) Handles mvarStandardDimensionSource.PropertyChanged, mvarTimeDimensionSource.PropertyChanged, mvarMeasureDimensionSource.PropertyChanged
        Select Case MyProperty
            Case ABCAnalysisDimensionControl.PropertyEnum.SelectedItemChanged
                OnDimensionSourceItemSelected(MySender, MyData)
            Case ABCAnalysisDimensionControl.PropertyEnum.AddedFilter
                FilterDataSource.DropItemOnListView(MyData, True)
            Case ABCAnalysisDimensionControl.PropertyEnum.AddedMeasure
                MeasureDataSource.DropItemOnListView(MyData, True)
            Case ABCAnalysisDimensionControl.PropertyEnum.AddedMember
                MemberDataSource.DropItemOnListView(MyData, True)
            Case ABCAnalysisDimensionControl.PropertyEnum.IsAllowDragDropFilter
            Case ABCAnalysisDimensionControl.PropertyEnum.IsAllowDragDropMember
            Case ABCAnalysisDimensionControl.PropertyEnum.IsAllowDragDropMeasure
            Case ABCAnalysisDimensionControl.PropertyEnum.DisplayModeChange
            Case ABCAnalysisDimensionControl.PropertyEnum.DepthModeChange
        End Select
    End Sub

    ''' <summary>
    ''' Recomputes what the selected browser item may be added to. Everything is first reset and
    ''' disabled. A Measure goes to SelectedItem. A Member already in the member source leaves
    ''' everything disabled. A Member in the filter source cannot be filtered again, and cannot be a
    ''' member either if it also matches there by ObjectID and UniqueName. Otherwise both actions
    ''' are enabled.
    ''' </summary>
    Protected Overridable Sub OnDimensionSourceItemSelected(ByVal MySender As ABCAnalysisDimensionControl, ByRef MyData As Object)
        Dim _isItemMember As Boolean = False
        Dim _isAllowFilter As Boolean = False
        Dim _isAllowMember As Boolean = False

        MySender.ResetPopupMenu()
        Dim _selectedItem As Member = Nothing

        Try
            ' Each clear command is enabled only while its data source holds at least one item.
            MySender.menuClearMember.Enabled = MemberDataSource.DataItems.Count > 0
            MySender.menuClearFilter.Enabled = FilterDataSource.DataItems.Count > 0
            MySender.menuClearMeasure.Enabled = MeasureDataSource.DataItems.Count > 0

            MemberDataSource.AllowDragDrop = False
            MeasureDataSource.AllowDragDrop = False
            FilterDataSource.AllowDragDrop = False

            ' Starts from disabled member and filter actions, so an early exit below leaves
            ' nothing addable.
            SetMemberFilterMenu(MySender, False, False, MyData)

            ' Resets the measure action for every selection, so a previous measure's permission
            ' does not carry over to a member.
            SelectedItem(MySender, Nothing)

            If MyData Is Nothing Then Return

            Dim _myObjectType As Boolean = True
            ' The type test is exact: a subclass of Member or Measure takes neither branch and
            ' exits with everything disabled. Comparing with the True flag simply tests each
            ' Boolean.
            If _myObjectType = (MyData.GetType Is GetType(Member)) Then
                _selectedItem = CType(MyData, Member)
            ElseIf _myObjectType = (MyData.GetType Is GetType(Measure)) Then
                Dim _selectedMeasure As Measure = CType(MyData, Measure)
                SelectedItem(MySender, _selectedMeasure)

                Exit Sub
            Else
                Exit Sub
            End If
        Catch _er As Exception

        End Try

        ' Reached only for a Member, or when the block above threw before assigning it, in which
        ' case the Nothing check below exits.
        _isAllowFilter = True
        _isAllowMember = True

        If _selectedItem Is Nothing = True Then Exit Sub

        _isItemMember = MemberDataSource.IsItemPresent(_selectedItem)

        If _isItemMember = True Then Exit Sub

        _isItemMember = FilterDataSource.IsItemPresent(_selectedItem)

        If _isItemMember = True Then
            _isAllowFilter = False
            ' This second lookup, by ObjectID and UniqueName, decides whether the member action is
            ' also blocked. The first lookup only decided the filter action.
            _isItemMember = FilterDataSource.IsItemPresent(_selectedItem.ObjectID, _selectedItem.UniqueName)
            If _isItemMember = True Then _isAllowMember = False
        End If

        SetMemberFilterMenu(MySender, _isAllowMember, _isAllowFilter, MyData)
    End Sub

    ''' <summary>
    ''' Keeps the menu commands and drag-drop targets in step, so a right-click add and a drop are
    ''' allowed or refused together. The item is stored in both menu Tags so that the menu commands
    ''' act on it.
    ''' </summary>
    Protected Overridable Sub SetMemberFilterMenu(ByVal MySender As ABCAnalysisDimensionControl, ByVal MyAllowMember As Boolean, ByVal MyAllowFilter As Boolean, ByRef MyData As Object)
        MySender.menuOlapAddToMember.Enabled = MyAllowMember
        MySender.menuOlapAddToFilter.Enabled = MyAllowFilter

        MemberDataSource.AllowDragDrop = MyAllowMember
        FilterDataSource.AllowDragDrop = MyAllowFilter

        MySender.menuOlapAddToMember.Tag = MyData
        MySender.menuOlapAddToFilter.Tag = MyData
    End Sub

    ''' <summary>
    ''' Enables the add-to-measures command and measure drag-drop only for a Measure not yet in the
    ''' measure source. Nothing or a duplicate leaves both disabled and the Tag cleared.
    ''' </summary>
    Protected Overridable Sub SelectedItem(ByVal MySender As ABCAnalysisDimensionControl, ByRef MyMeasure As Measure)
        Dim _isItemMeasure As Boolean = False

        MySender.menuOlapAddToMeasures.Enabled = False
        MySender.menuOlapAddToMeasures.Tag = Nothing

        MeasureDataSource.AllowDragDrop = False

        If MyMeasure Is Nothing Then Exit Sub

        _isItemMeasure = MeasureDataSource.IsItemPresent(MyMeasure)

        If _isItemMeasure = True Then Exit Sub

        MySender.menuOlapAddToMeasures.Enabled = True
        MySender.menuOlapAddToMeasures.Tag = MyMeasure
        MeasureDataSource.AllowDragDrop = True
    End Sub

    ''' <summary>
    ''' A left click on a node whose level has descendant levels drills down with an empty level
    ''' name. Other buttons, and nodes without descendants, are ignored.
    ''' </summary>
    Private Sub mvarABCAnalysisTree_SuperNodeMouseDown(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs) Handles mvarABCAnalysisTree.SuperNodeMouseDown
        If e.SuperNode Is Nothing Then Exit Sub

        If e.SuperNode.ABCAnalysisLevel Is Nothing Then Exit Sub

        If e.SuperNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels Is Nothing Then Exit Sub

        If e.SuperNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels.Count <= 0 Then Exit Sub

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

        ABCAnalysisTree.ExecuteSelectedNode(e.SuperNode, "")
    End Sub

    ''' <summary>
    ''' The remembered node is cleared on every mouse-up, so a menu click can only act on a node set
    ''' by the latest right-click. For a right-click on a node with descendant levels, the popup is
    ''' rebuilt as one entry per hierarchy, each with a sub-item per level. For example, levels
    ''' Product.Category, Product.Subcategory and Store.City give a Product entry with two items and
    ''' a Store entry with one.
    ''' </summary>
    Private Sub mvarABCAnalysisTree_SuperNodeMouseUp(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs) Handles mvarABCAnalysisTree.SuperNodeMouseUp
        mvarMouseNode = Nothing

        If e.SuperNode Is Nothing Then Exit Sub

        If e.SuperNode.ABCAnalysisLevel Is Nothing Then Exit Sub

        If e.SuperNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels Is Nothing Then Exit Sub

        If e.SuperNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels.Count <= 0 Then Exit Sub

        Select Case e.Button
            Case Windows.Forms.MouseButtons.Right
                'takes place the right mouse menu
                ABCAnalysisTree.PopupMenu.Items.Clear()

                ' Collects the distinct hierarchies of the descendant levels; a repeated unique
                ' name is ignored by Add.
                Dim _Categories As New ABCAnalysisDescendantHeirarchies

                Try
                    For Each _sl As ABCAnalysisDescendantLevel In e.SuperNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels
                        Dim _h As Heirarchy = _sl.Level.Heirarchy
                        Dim _c As New ABCAnalysisDescendantHeirarchy(_h)
                        _Categories.Add(_c)
                    Next

                    If _Categories.Count > 0 Then
                        For Each _cat As ABCAnalysisDescendantHeirarchy In _Categories
                            Dim _categoryItem As New ToolStripMenuItem(_cat.HeirarchyName)
                            Dim _imageItem As OlapIcons16 = OlapIcons16.Category
                            _categoryItem.Image = ImageList16Olap.Images(_imageItem)
                            _categoryItem.Tag = _cat

                            ' The descendant levels are scanned again for each hierarchy, so each
                            ' level lands under the entry whose unique name matches its own.
                            For Each _sl As ABCAnalysisDescendantLevel In e.SuperNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels
                                If _sl.HeirarchyUniqueName.Equals(_cat.HierarchyUniqueName) = True Then
                                    Dim _LevelItem As New ToolStripMenuItem(_sl.Caption)

                                    ' Depths 0 to 15 map to their own icon. Any other depth, such
                                    ' as 16, 20 or a negative value, uses Level16.
                                    Select Case _sl.Level.Depth
                                        Case 0
                                            _imageItem = OlapIcons16.Level00
                                        Case 1
                                            _imageItem = OlapIcons16.Level01
                                        Case 2
                                            _imageItem = OlapIcons16.Level02
                                        Case 3
                                            _imageItem = OlapIcons16.Level03
                                        Case 4
                                            _imageItem = OlapIcons16.Level04
                                        Case 5
                                            _imageItem = OlapIcons16.Level05
                                        Case 6
                                            _imageItem = OlapIcons16.Level06
                                        Case 7
                                            _imageItem = OlapIcons16.Level07
                                        Case 8
                                            _imageItem = OlapIcons16.Level08
                                        Case 9
                                            _imageItem = OlapIcons16.Level09
                                        Case 10
                                            _imageItem = OlapIcons16.Level10
                                        Case 11
                                            _imageItem = OlapIcons16.Level11
                                        Case 12
                                            _imageItem = OlapIcons16.Level12
                                        Case 13
                                            _imageItem = OlapIcons16.Level13
                                        Case 14
                                            _imageItem = OlapIcons16.Level14
                                        Case 15
                                            _imageItem = OlapIcons16.Level15
                                        Case Else
                                            _imageItem = OlapIcons16.Level16
                                    End Select

                                    _LevelItem.Image = ImageList16Olap.Images(_imageItem)
                                    _LevelItem.Tag = _sl

                                    ' The menu items are recreated on each right-click after
                                    ' Items.Clear, so the handler is attached to fresh items each
                                    ' time.
                                    AddHandler _LevelItem.Click, AddressOf OnMenuClicked

                                    _categoryItem.DropDownItems.Add(_LevelItem)
                                End If
                            Next

                            ABCAnalysisTree.PopupMenu.Items.Add(_categoryItem)
                        Next
                    End If

                Catch ex As Exception

                End Try
                ' If an exception or empty data left no entries, no menu is shown and the
                ' remembered node stays Nothing.
                If ABCAnalysisTree.PopupMenu.Items.Count <= 0 Then Exit Sub

                ' The node is remembered before the menu opens, because OnMenuClicked reads it
                ' when a level is chosen.
                mvarMouseNode = e.SuperNode
                Dim _position As New Point(e.X, e.Y)
                ' The click coordinates are converted through the tree's container control into
                ' screen coordinates for the popup.
                ABCAnalysisTree.PopupMenu.Show(ABCAnalysisTree.AbcAnalysisContainerControl.PointToScreen(_position))

            Case Windows.Forms.MouseButtons.Left
                'take no action here

        End Select
    End Sub

    ''' <summary>
    ''' Drills the remembered node into the chosen level. A temporary set of drilldown members is
    ''' built, ExecuteSelectedNode runs with it, and then the node's original members and Tag are
    ''' restored from clones taken beforehand. The menu item must be a ToolStripMenuItem whose Tag
    ''' is exactly an ABCAnalysisDescendantLevel; anything else is ignored.
    ''' </summary>
    Protected Overridable Sub OnMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _newMember As String = String.Empty

        If sender Is Nothing Then Exit Sub

        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

        Dim _item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If _item Is Nothing Then Exit Sub

        If _item.Tag Is Nothing Then Exit Sub
        If _item.Tag.GetType IsNot GetType(ABCAnalysisDescendantLevel) Then Exit Sub

        Dim _level As ABCAnalysisDescendantLevel = CType(_item.Tag, ABCAnalysisDescendantLevel)


        If mvarMouseNode Is Nothing Then Exit Sub

        If mvarMouseNode.ABCAnalysisLevel Is Nothing Then Exit Sub

        If mvarMouseNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels Is Nothing Then Exit Sub

        If mvarMouseNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels.Count <= 0 Then Exit Sub

        Dim _newDrilldownMembers = New ABCAnalysisMembers(ABCAnalysisParameter)

        Select Case mvarMouseNode.NodeType
            Case NodeTypeEnum.Member
                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers Is Nothing Then Exit Select
                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count <= 0 Then Exit Select

                'add members here

                Dim _selectedMember As ABCAnalysisMember = CType(mvarMouseNode.Tag, ABCAnalysisMember).Clone
                ' Clones of the current members and Tag are kept so the node can be put back
                ' exactly after the drill.
                Dim _newSelectedMember As New ABCAnalysisMembers(ABCAnalysisParameter)

                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                    For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                        _newSelectedMember.Add(_member.Clone)
                    Next
                End If


                ' If the node's own member is on a different hierarchy than the chosen level, it
                ' joins the temporary set and the Tag temporarily becomes the clone of the
                ' drilldown member on the chosen hierarchy. Example: Tag on [Product], level on
                ' [Store], and members on [Store] and [Promo] give the set Product and Promo, with
                ' the Store member as Tag.
                If CType(mvarMouseNode.Tag, ABCAnalysisMember).HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = False Then
                    _newDrilldownMembers.Add(CType(mvarMouseNode.Tag, ABCAnalysisMember).Clone)

                    If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                        For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                            If _member.HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = True Then
                                mvarMouseNode.Tag = _member.Clone
                                Exit For
                            End If
                        Next
                    End If
                End If


                ' Every drilldown member not on the chosen hierarchy is added, so the drill keeps
                ' all other hierarchies fixed while it expands the chosen one.
                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                    For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                        If _member.HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = False Then
                            _newDrilldownMembers.Add(_member.Clone)
                        End If
                    Next
                End If


                ' The temporary members are in place only for the ExecuteSelectedNode call below
                ' and are swapped back immediately after it.
                mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers = _newDrilldownMembers

                ABCAnalysisTree.ExecuteSelectedNode(mvarMouseNode, _level.Level.UniqueName)

                mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers = _newSelectedMember
                mvarMouseNode.Tag = _selectedMember

            ' Same swap as for member nodes, but it requires a parent node tagged with an
            ' ABCAnalysisMember (exact type). It also avoids adding a second member for a
            ' hierarchy that the temporary set already covers.
            Case NodeTypeEnum.DrilldownLevel
                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers Is Nothing Then Exit Select
                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count <= 0 Then Exit Select
                If mvarMouseNode.ParentNode Is Nothing Then Exit Select
                If mvarMouseNode.ParentNode.Tag Is Nothing Then Exit Select
                If mvarMouseNode.ParentNode.Tag.GetType IsNot GetType(ABCAnalysisMember) Then Exit Select

                'add members here
                Dim _container As ABCAnalysisMember = CType(mvarMouseNode.Tag, ABCAnalysisMember).Clone
                ' Clones of the current members and Tag are kept so the node can be restored after
                ' the drill.
                Dim _updateContainer As New ABCAnalysisMembers(ABCAnalysisParameter)

                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                    For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                        _updateContainer.Add(_member.Clone)
                    Next
                End If


                If CType(mvarMouseNode.Tag, ABCAnalysisMember).HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = False Then
                    _newDrilldownMembers.Add(CType(mvarMouseNode.Tag, ABCAnalysisMember).Clone)

                    Dim _isHeirarchyFound As Boolean = False
                    If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                        For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                            If _member.HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = True Then
                                mvarMouseNode.Tag = _member.Clone
                                _isHeirarchyFound = True
                                Exit For
                            End If
                        Next
                    End If

                End If


                ' Example: if the node's own member on [Store] was added first, a drilldown member
                ' on [Store] is skipped here, leaving one member per hierarchy.
                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                    For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                        If _member.HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = False Then
                            'check for similar heirarchy member
                            If _newDrilldownMembers.CheckHierarchyExists(_member.HeirarchyUniqueName) = False Then
                                _newDrilldownMembers.Add(_member.Clone)
                            End If
                        End If
                    Next
                End If


                mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers = _newDrilldownMembers

                ABCAnalysisTree.ExecuteSelectedNode(mvarMouseNode, _level.Level.UniqueName)

                ' Restores the members and Tag from the clones taken before the drill.
                mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers = _updateContainer
                mvarMouseNode.Tag = _container

            ' Hierarchy nodes produce no drill from this menu.
            Case NodeTypeEnum.Heirarchy

        End Select


    End Sub

    ''' <summary>
    ''' Applies the same selection rules as OnMenuClicked but does not restore afterwards: the
    ''' swapped drilldown members and Tag stay on the node. ExecuteSelectedNode runs once after the
    ''' Select for member and drilldown-level nodes.
    ''' </summary>
    Private Sub OnMenuClicked1(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _newMember As String = String.Empty

        If sender Is Nothing Then Exit Sub

        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

        Dim _item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If _item Is Nothing Then Exit Sub

        If _item.Tag Is Nothing Then Exit Sub

        If _item.Tag.GetType IsNot GetType(ABCAnalysisDescendantLevel) Then Exit Sub

        Dim _level As ABCAnalysisDescendantLevel = CType(_item.Tag, ABCAnalysisDescendantLevel)


        If mvarMouseNode Is Nothing Then Exit Sub

        If mvarMouseNode.ABCAnalysisLevel Is Nothing Then Exit Sub

        If mvarMouseNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels Is Nothing Then Exit Sub

        If mvarMouseNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels.Count <= 0 Then Exit Sub

        Dim _newDrilldownMembers = New ABCAnalysisMembers(ABCAnalysisParameter)

        Select Case mvarMouseNode.NodeType
            Case NodeTypeEnum.Member
                ' These guards use Exit Sub rather than Exit Select, so a failed check also skips
                ' the ExecuteSelectedNode call at the end.
                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers Is Nothing Then Exit Sub

                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count <= 0 Then Exit Sub

                'add members here
                If CType(mvarMouseNode.Tag, ABCAnalysisMember).HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = False Then
                    _newDrilldownMembers.Add(CType(mvarMouseNode.Tag, ABCAnalysisMember).Clone)

                    If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                        For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                            If _member.HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = True Then
                                mvarMouseNode.Tag = _member.Clone
                                Exit For
                            End If
                        Next
                    End If
                End If


                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                    For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                        If _member.HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = False Then
                            _newDrilldownMembers.Add(_member.Clone)
                        End If
                    Next
                End If


                mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers = _newDrilldownMembers

            Case NodeTypeEnum.DrilldownLevel

                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers Is Nothing Then Exit Sub

                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count <= 0 Then Exit Sub

                If mvarMouseNode.ParentNode Is Nothing Then Exit Sub

                If mvarMouseNode.ParentNode.Tag Is Nothing Then Exit Sub

                If mvarMouseNode.ParentNode.Tag.GetType IsNot GetType(ABCAnalysisMember) Then Exit Sub

                'add members here
                If CType(mvarMouseNode.Tag, ABCAnalysisMember).HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = False Then
                    _newDrilldownMembers.Add(CType(mvarMouseNode.Tag, ABCAnalysisMember).Clone)

                    If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                        For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                            If _member.HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = True Then
                                mvarMouseNode.Tag = _member.Clone
                                Exit For
                            End If
                        Next
                    End If

                End If


                If mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                    For Each _member As ABCAnalysisMember In mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers
                        If _member.HeirarchyUniqueName.Equals(_level.HeirarchyUniqueName) = False Then

                            'check for similar heirarchy member
                            If _newDrilldownMembers.CheckHierarchyExists(_member.HeirarchyUniqueName) = False Then
                                _newDrilldownMembers.Add(_member.Clone)
                            End If
                        End If
                    Next
                End If


                mvarMouseNode.ABCAnalysisLevel.ABCDrilldownMembers = _newDrilldownMembers

            ' Hierarchy nodes leave before the final ExecuteSelectedNode.
            Case NodeTypeEnum.Heirarchy
                Exit Sub

        End Select

        ABCAnalysisTree.ExecuteSelectedNode(mvarMouseNode, _level.Level.UniqueName)

    End Sub

    ''' <summary>
    ''' Run refreshes the found and expected grids from the tree's current data with freshly copied
    ''' sums. It acts only while the table panel is shown and the tree has a summary and a non-empty
    ''' DataArray; the actual grid is left as it is. Refresh needs no work here.
    ''' </summary>
    Private Sub OnABCAnalysisSimulation(ByVal MySender As ABCAnalysisSimulationSource, ByVal MyProperty As ABCAnalysisSimulationSource.PropertyEnum, ByRef MyData As Object) Handles mvarABCAnalysisSimulation.PropertyChanged
        Select Case MyProperty
            Case GarroTix.BIAnalysis.ABC.ABCAnalysisSimulationSource.PropertyEnum.Run
                If IsABCTablePanelPresent() = True Then
                    If ABCAnalysisTree Is Nothing Then Exit Sub

                    If ABCAnalysisTableSource Is Nothing = True Then Exit Sub
                    If ABCAnalysisTableFoundSource Is Nothing = True Then Exit Sub
                    If ABCAnalysisTableExpectedSource Is Nothing = True Then Exit Sub
                    If ABCAnalysisSimulation Is Nothing = True Then Exit Sub

                    If ABCAnalysisTree.DataArray Is Nothing = True Then Exit Sub
                    If ABCAnalysisTree.ABCAnalysisSummary Is Nothing = True Then Exit Sub

                    'Add OnChart preparations
                    If ABCAnalysisTree.DataArray.Length > 0 Then
                        If Not ABCAnalysisTree.ABCAnalysisSummary Is Nothing = True Then
                            ABCAnalysisSimulation.ABCAnalysisSimulation.ParentSum = ABCAnalysisTree.ABCAnalysisSummary.ParentSum
                            ABCAnalysisSimulation.ABCAnalysisSimulation.RunningSum = ABCAnalysisTree.ABCAnalysisSummary.RunningSum
                            ABCAnalysisTableFoundSource.PrepareGrid(ABCAnalysisTree.DataArray, ABCAnalysisSimulation.ABCAnalysisSimulation)
                            ABCAnalysisTableExpectedSource.PrepareGrid(ABCAnalysisTree.DataArray, ABCAnalysisSimulation.ABCAnalysisSimulation)
                        End If
                    End If
                End If
            Case GarroTix.BIAnalysis.ABC.ABCAnalysisSimulationSource.PropertyEnum.Refresh

        End Select
    End Sub


    ''' <summary>
    ''' Saving is passed to the parameter's client, which must be set whenever a parameter is
    ''' present.
    ''' </summary>
    Public Overridable Sub OnSave(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs)
        ' The analysis is kept in its client's document (the registered ABC analyses file).
        If mvarABCAnalysisParameter IsNot Nothing Then mvarABCAnalysisParameter.ABCAnalysisClient.SaveDocument()
    End Sub
#End Region

#Region "Localization"
    ''' <summary>
    ''' Ensures a culture exists, applies it to the resource class, passes the form's language to
    ''' the three browsers and resets every child that exists. The null checks make it callable
    ''' before InitialiseControls. An exception in any child is swallowed, and the children after it
    ''' are not reset.
    ''' </summary>
    Public Overridable Sub ResetLocalization() Implements Constants.ILocalization.ResetLocalization
        Try
            If mvarCulture Is Nothing Then
                mvarCulture = CultureInfo.CurrentCulture
                mvarCulture = CultureInfo.CreateSpecificCulture("")
            End If
            ' Culture is a Shared property of the generated resource class, so this changes
            ' resource lookups for every form that uses CubePlayerLocalization.
            My.Resources.CubePlayerLocalization.Culture = mvarCulture

            If mvarStandardDimensionSource Is Nothing = False Then
                mvarStandardDimensionSource.SelectedLanguage = SelectedLanguage
                mvarStandardDimensionSource.ResetLocalization()
            End If

            If mvarTimeDimensionSource Is Nothing = False Then
                mvarTimeDimensionSource.SelectedLanguage = SelectedLanguage
                mvarTimeDimensionSource.ResetLocalization()
            End If

            If mvarMeasureDimensionSource Is Nothing = False Then
                mvarMeasureDimensionSource.SelectedLanguage = SelectedLanguage
                mvarMeasureDimensionSource.ResetLocalization()
            End If

            If mvarABCAnalysisTree Is Nothing = False Then mvarABCAnalysisTree.ResetLocalization()

            If mvarABCAnalysisSimulation Is Nothing = False Then mvarABCAnalysisSimulation.ResetLocalization()

            If mvarMemberDataSource Is Nothing = False Then mvarMemberDataSource.ResetLocalization()
            If mvarMeasureDataSource Is Nothing = False Then mvarMeasureDataSource.ResetLocalization()
            If mvarFilterDataSource Is Nothing = False Then mvarFilterDataSource.ResetLocalization()

            If mvarABCAnalysisSettings Is Nothing = False Then mvarABCAnalysisSettings.ResetLocalization()
            If mvarABCAnalysisTableSource Is Nothing = False Then mvarABCAnalysisTableSource.ResetLocalization()
            If mvarABCAnalysisTableExpectedSource Is Nothing = False Then mvarABCAnalysisTableExpectedSource.ResetLocalization()
            If mvarABCAnalysisTableFoundSource Is Nothing = False Then mvarABCAnalysisTableFoundSource.ResetLocalization()
            If mvarABCAnalysisGraph2DSourceSegments Is Nothing = False Then mvarABCAnalysisGraph2DSourceSegments.ResetLocalization()
            If mvarABCAnalysisGraph2DSourcePareto Is Nothing = False Then mvarABCAnalysisGraph2DSourcePareto.ResetLocalization()

            If mvarABCAnalysisSimulation Is Nothing = False Then mvarABCAnalysisSimulation.ResetLocalization()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Setting the current value again does nothing, so ResetLocalization is not rerun. A new value
    ''' picks a specific culture, for example "fr-FR" for French and "hr-HR" for Croatian; a
    ''' language outside the five cases keeps the previous culture. ResetLocalization then applies
    ''' the culture to all children.
    ''' </summary>
    Public Overridable Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            If Not mvarSelectedLanguage = value Then
                mvarSelectedLanguage = value
                If mvarCulture Is Nothing Then
                    mvarCulture = CultureInfo.CurrentCulture
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                End If
                Select Case mvarSelectedLanguage
                    Case Constants.LanguageEnum.English
                        mvarCulture = CultureInfo.CreateSpecificCulture("")
                    Case Constants.LanguageEnum.Croatian
                        mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Constants.LanguageEnum.French
                        mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Constants.LanguageEnum.German
                        mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                    Case Constants.LanguageEnum.Spanish
                        mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
                End Select
                ResetLocalization()
            End If
        End Set
    End Property


#End Region
End Class
