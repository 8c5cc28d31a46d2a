' Hosts a dockable report window that turns a static report model into a layout of panels, each
' showing one query result as a table or a 2D chart, and sends menu, printing and language
' commands to them. InitailiseControlState builds the layout top-down: AddPanelViewers makes one
' viewer per report group, AddPanels makes one panel per report panel, and AddPanelSource puts a
' data-source control into each panel and subscribes to its PropertyChanged. Later loops find
' those controls again by walking MainPanelGroup and reading each panel's Controls(0).
' mvarCurrentPanelSource holds the selected panel, and the table commands act on it alone.
Imports GarroTix.Controls.SmartPanel
Imports C1.C1Preview
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.ControlBase
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace Forms.MSOlap80.InteropAdomd
    Public Class FormQueryStaticReportMultiSource
        Inherits GarroTix.DockingManager.DockContent
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

        ''' <summary>
        ''' The report model passed to the public constructor. InitailiseControlState reads its
        ''' Direction and groups to build the layout, and FirstQueryPanel and PrintSetup read it
        ''' again later.
        ''' </summary>
        Private mvarQueryStaticReport As QueryStaticReport
        ''' <summary>
        ''' Data source of the panel currently highlighted as active. It stays Nothing until
        ''' ExecuteQuery or a QUERY_SELECTED event sets it. CubePlayerResultsTableSource, the grid
        ''' and graph menus and the table commands all act only on this panel.
        ''' </summary>
        Private mvarCurrentPanelSource As CubePlayerStaticReportMultiDataSource

        ''' <summary>
        ''' Title colors for the headers of inactive panels, applied when a panel loses selection in
        ''' OnQueryLayoutDataSource. The setters only store the value and raise nothing, so a header
        ''' already painted keeps its old colors until it is next reset.
        ''' </summary>
        Public Property TitleStartColor1 As Drawing.Color
            Set(ByVal value As Drawing.Color)
                If Not mvarTitleStartColor1.Equals(value) Then
                    mvarTitleStartColor1 = value
                End If
            End Set
            Get
                Return mvarTitleStartColor1
            End Get
        End Property
        Protected mvarTitleStartColor1 As Drawing.Color
        Public Property TitleStartColor2 As Drawing.Color
            Set(ByVal value As Drawing.Color)
                If Not mvarTitleStartColor2.Equals(value) Then
                    mvarTitleStartColor2 = value
                End If
            End Set
            Get
                Return mvarTitleStartColor2
            End Get
        End Property
        Protected mvarTitleStartColor2 As Drawing.Color
        Public Property TitleForeColor As Drawing.Color
            Set(ByVal value As Drawing.Color)
                If Not mvarTitleForeColor.Equals(value) Then
                    mvarTitleForeColor = value
                End If
            End Set
            Get
                Return mvarTitleForeColor
            End Get
        End Property
        Protected mvarTitleForeColor As Drawing.Color
        ''' <summary>
        ''' Title colors for the active panel's header, applied in ExecuteQuery and on
        ''' QUERY_SELECTED. The StartColor1 value goes to the header's BackColor2, and StartColor2
        ''' goes to BackColor1.
        ''' </summary>
        Public Property ActiveTitleStartColor1 As Drawing.Color
            Set(ByVal value As Drawing.Color)
                If Not mvarActiveTitleStartColor1.Equals(value) Then
                    mvarActiveTitleStartColor1 = value
                End If
            End Set
            Get
                Return mvarActiveTitleStartColor1
            End Get
        End Property
        Protected mvarActiveTitleStartColor1 As Drawing.Color
        Public Property ActiveTitleStartColor2 As Drawing.Color
            Set(ByVal value As Drawing.Color)
                If Not mvarActiveTitleStartColor2.Equals(value) Then
                    mvarActiveTitleStartColor2 = value
                End If
            End Set
            Get
                Return mvarActiveTitleStartColor2
            End Get
        End Property
        Protected mvarActiveTitleStartColor2 As Drawing.Color
        Public Property ActiveTitleForeColor As Drawing.Color
            Set(ByVal value As Drawing.Color)
                If Not mvarActiveTitleForeColor.Equals(value) Then
                    mvarActiveTitleForeColor = value
                End If
            End Set
            Get
                Return mvarActiveTitleForeColor
            End Get
        End Property
        Protected mvarActiveTitleForeColor As Drawing.Color

#Region "Constructor"
        ''' <summary>
        ''' Leaves the report as Nothing, so InitailiseControlState exits at once and no panels are
        ''' built for a form created this way.
        ''' </summary>
        Protected Sub New()

            InitializeComponent()
            mvarQueryStaticReport = Nothing
            mvarCurrentPanelSource = Nothing
        End Sub

        ''' <summary>
        ''' Only the reference is stored here. The panels are built later, when
        ''' InitailiseControlState runs, and that call must come after InitializeComponent has
        ''' created MainPanelGroup.
        ''' </summary>
        Public Sub New(ByRef MyQueryStaticReport As QueryStaticReport)

            InitializeComponent()
            mvarQueryStaticReport = MyQueryStaticReport
            mvarCurrentPanelSource = Nothing
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Walks the on-screen tree: the first viewer of MainPanelGroup, then that viewer's first
        ''' panel. A missing or empty level at any step yields Nothing instead of an exception.
        ''' </summary>
        Public Overridable ReadOnly Property FirstSmartPanel As SmartPanel
            Get
                If MainPanelGroup Is Nothing Then Return Nothing
                If MainPanelGroup.SmartPanelGroups Is Nothing Then Return Nothing
                If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Return Nothing
                Dim mySmartPanelViewer As SmartPanelViewer = MainPanelGroup.SmartPanelGroups(0)
                If mySmartPanelViewer Is Nothing Then Return Nothing
                If mySmartPanelViewer.SmartPanels Is Nothing Then Return Nothing
                If mySmartPanelViewer.SmartPanels.Count <= 0 Then Return Nothing
                Return mySmartPanelViewer.SmartPanels(0)
            End Get
        End Property

        ''' <summary>
        ''' Makes the same walk as FirstSmartPanel but over the report model, taking the first group
        ''' and then its first panel. PrintSetup uses this one to recognise the first panel by
        ''' ObjectID.
        ''' </summary>
        Public ReadOnly Property FirstQueryPanel As QueryStaticReportPanel
            Get
                If QueryStaticReport Is Nothing Then Return Nothing
                If QueryStaticReport.QueryStaticReportGroups Is Nothing Then Return Nothing
                If QueryStaticReport.QueryStaticReportGroups.Count <= 0 Then Return Nothing
                Dim mySmartPanelViewer As QueryStaticReportGroup = QueryStaticReport.QueryStaticReportGroups(0)
                If mySmartPanelViewer Is Nothing Then Return Nothing
                If mySmartPanelViewer.QueryStaticReportPanels Is Nothing Then Return Nothing
                If mySmartPanelViewer.QueryStaticReportPanels.Count <= 0 Then Return Nothing
                Return mySmartPanelViewer.QueryStaticReportPanels(0)
            End Get
        End Property

        Public ReadOnly Property QueryStaticReport As QueryStaticReport
            Get
                Return mvarQueryStaticReport
            End Get
        End Property

        Public ReadOnly Property CurrentPanelSource As CubePlayerStaticReportMultiDataSource
            Get
                Return mvarCurrentPanelSource
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing whenever the main group has no panel at all, even if a current panel
        ''' source is still set. Otherwise it returns the selected panel's table source, which can
        ''' itself be Nothing.
        ''' </summary>
        Public ReadOnly Property CubePlayerResultsTableSource As CubePlayerStaticReportTableSource
            Get
                If FirstSmartPanel Is Nothing Then Return Nothing
                If CurrentPanelSource Is Nothing Then Return Nothing
                If CurrentPanelSource.CubePlayerResultsTableSource Is Nothing Then Return Nothing
                Return CurrentPanelSource.CubePlayerResultsTableSource
            End Get
        End Property

        Public Overridable ReadOnly Property CubePlayerResultsGraph2DSource As CubePlayerStaticReportGraph2DSource
            Get
                If FirstSmartPanel Is Nothing Then Return Nothing
                If CurrentPanelSource Is Nothing Then Return Nothing
                If CurrentPanelSource.CubePlayerResultsGraph2DSource Is Nothing Then Return Nothing
                Return CurrentPanelSource.CubePlayerResultsGraph2DSource
            End Get
        End Property

        ''' <summary>
        ''' True only when the current table result has at least one column hierarchy, at least one
        ''' row hierarchy and a non-empty DataArray. For example, a result with columns and data but
        ''' zero row hierarchies gives False.
        ''' </summary>
        Public Overridable ReadOnly Property IsTableChangeAxesEnabled As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies.Count <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Applies the same three checks as IsTableChangeAxesEnabled. The checks are made on the
        ''' table source's result, not on the graph source.
        ''' </summary>
        Public Overridable ReadOnly Property IsGraph2DEnabled As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies.Count <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The AndAlso order matters. When IsGraph2DEnabled is True, CurrentPanelSource cannot be
        ''' Nothing, so SelectedDisplay is never read on a Nothing source.
        ''' </summary>
        Public Function IsGraphPanelPresent() As Boolean
            Return (IsGraph2DEnabled AndAlso (CurrentPanelSource.SelectedDisplay = CubePlayerStaticReportMultiDataSource.CubePlayerStaticReportMultiDataSourceDisplayEnum.GRAPH))
        End Function

        ''' <summary>
        ''' Unlike the axes and graph checks, this one does not require row hierarchies; at least
        ''' one column hierarchy and non-empty data are enough.
        ''' </summary>
        Public Overridable ReadOnly Property IsTableDisplayEnabled As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Adds one requirement to the display checks: the result must be tied to a report panel
        ''' whose IsFullViewAvailable is True.
        ''' </summary>
        Public Overridable ReadOnly Property IsTableFullDisplayEnabled As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.QueryStaticReportPanel Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.QueryStaticReportPanel.IsFullViewAvailable = False Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' This property and the two after it test the same condition as IsTableDisplayEnabled.
        ''' Because each is Overridable, a subclass can change one of them without affecting the
        ''' others.
        ''' </summary>
        Public Overridable ReadOnly Property IsTableExceptionEnabled As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property IsTableFilterEnabled As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property IsTableShowAsEnabled As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The decision rests on the first panel whose first control is a
        ''' CubePlayerStaticReportMultiDataSource. The loop returns on that panel in every branch,
        ''' so later panels are never examined. TypeOf also accepts subclasses, whereas most other
        ''' loops here compare exact types. Any exception while reading the result counts as not
        ''' printable.
        ''' </summary>
        Public Overridable ReadOnly Property IsPrintPreviewEnabled As Boolean
            Get
                If MainPanelGroup Is Nothing Then Return False
                If MainPanelGroup.SmartPanelGroups Is Nothing Then Return False
                If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Return False
                Dim panelSource As CubePlayerStaticReportMultiDataSource
                Dim mySmartPanel As SmartPanel
                Dim mySmartPanelViewer As SmartPanelViewer
                For Each mySmartPanelViewer In MainPanelGroup.SmartPanelGroups
                    If mySmartPanelViewer.SmartPanels.Count > 0 Then
                        For Each mySmartPanel In mySmartPanelViewer.SmartPanels
                            If mySmartPanel.Controls.Count > 0 Then

                                If TypeOf mySmartPanel.Controls(0) Is CubePlayerStaticReportMultiDataSource Then
                                    panelSource = mySmartPanel.Controls(0)
                                    Try
                                        ' A missing piece on that first data-source panel returns
                                        ' False at once; the loop does not move on to try the next
                                        ' panel.
                                        If panelSource.CubePlayerResultsTableSource Is Nothing Then Return False
                                        If panelSource.CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
                                        If panelSource.CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
                                        If panelSource.CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
                                        If panelSource.CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
                                        If panelSource.CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
                                        Return True
                                    Catch ex As Exception
                                        Return False
                                    End Try
                                End If
                            End If
                        Next
                    End If
                Next
                ' Reached when no panel holds a data source, for example in a layout with groups
                ' but no panels.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Print and page setup are enabled under exactly the same condition as print preview.
        ''' </summary>
        Public Overridable ReadOnly Property IsPrintEnabled As Boolean
            Get
                Return IsPrintPreviewEnabled
            End Get
        End Property

        Public Overridable ReadOnly Property IsPageSetupEnabled As Boolean
            Get
                Return IsPrintPreviewEnabled
            End Get
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Trims the name, then rejects it if it contains any of the nine characters in
        ''' IllegalCharacters, where the doubled quote stands for one quote character. "Sales/Q1"
        ''' gives False and "  Sales Q1  " gives True. A Nothing name throws on Trim.
        ''' </summary>
        Protected Overridable Function CheckItemName(ByVal MyName As String) As Boolean

            Dim ItemName As String = MyName.Trim
            Const IllegalCharacters As String = "\/:*?""<>|"

            If ItemName.IndexOfAny(IllegalCharacters.ToCharArray) = -1 Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Builds the whole panel layout. It must run once after construction and before
        ''' ExecuteQuery, printing or localization, because all of those find the panels by walking
        ''' MainPanelGroup.
        ''' </summary>
        Protected Overridable Sub InitailiseControlState()

            Dim myDirection As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection
            If mvarQueryStaticReport Is Nothing Then Exit Sub

            myDirection = mvarQueryStaticReport.Direction
            ' A direction other than the two listed leaves MainPanelGroup's current PanelDirection
            ' unchanged.
            Select Case myDirection
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.LEFT_TO_RIGHT
                    Me.MainPanelGroup.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.LeftToRight
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.TOP_TO_BOTTOM
                    Me.MainPanelGroup.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.TopToBottom
            End Select

            AddPanelViewers()

            ' arrange main panel groups
            If Not MainPanelGroup.SmartPanelGroups Is Nothing Then
                If MainPanelGroup.SmartPanelGroups.Count > 1 Then
                    MainPanelGroup.ArrangePanelGroups()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Assumes mvarQueryStaticReport is set; InitailiseControlState checks this before calling.
        ''' One viewer is created per report group, named after that group and given the main
        ''' group's splitter color.
        ''' </summary>
        Protected Overridable Sub AddPanelViewers()

            Dim smartPanelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
            Dim myQueryStaticReportGroup As QueryStaticReportGroup
            Dim myDirection As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection
            If mvarQueryStaticReport.QueryStaticReportGroups Is Nothing Then Exit Sub
            If mvarQueryStaticReport.QueryStaticReportGroups.Count <= 0 Then Exit Sub

            For Each myQueryStaticReportGroup In mvarQueryStaticReport.QueryStaticReportGroups
                smartPanelViewer = New GarroTix.Controls.SmartPanel.SmartPanelViewer
                smartPanelViewer.Name = myQueryStaticReportGroup.ItemName
                smartPanelViewer.SplitterBackColor = MainPanelGroup.SplitterBackColor

                ' Only lag values from 1 to 100 are copied. A value of 0, a negative value or 150
                ' leaves the viewer's own default in place.
                If (myQueryStaticReportGroup.Lag > 0 AndAlso myQueryStaticReportGroup.Lag <= 100) Then
                    smartPanelViewer.Lag = myQueryStaticReportGroup.Lag
                End If

                ' Viewers split the opposite way from the main group. Left-to-right groups stack
                ' their panels vertically, and top-to-bottom groups place them horizontally.
                myDirection = mvarQueryStaticReport.Direction
                Select Case myDirection
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.LEFT_TO_RIGHT
                        smartPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.TOP_TO_BOTTOM
                        smartPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
                End Select

                ' The viewer is added to the main group before its Tag is set and its panels are
                ' built. Tag must be set before AddPanels, which reads the group back from it.
                MainPanelGroup.SmartPanelGroups.Add(smartPanelViewer)
                smartPanelViewer.Tag = myQueryStaticReportGroup
                AddPanels(smartPanelViewer)

                ' arrange panels
                If Not smartPanelViewer.SmartPanels Is Nothing Then
                    If smartPanelViewer.SmartPanels.Count > 1 Then
                        smartPanelViewer.ArrangePanels()
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds a viewer's panels from the QueryStaticReportGroup held in its Tag. The type
        ''' test is exact, so a Tag holding a subclass of QueryStaticReportGroup is skipped.
        ''' Existing panels are cleared first, so calling this twice does not duplicate them.
        ''' </summary>
        Protected Overridable Sub AddPanels(ByRef MyPanelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer)

            Dim myQueryStaticReportGroup As QueryStaticReportGroup
            Dim myQueryStaticReportPanel As QueryStaticReportPanel
            Dim mySmartPanel As GarroTix.Controls.SmartPanel.SmartPanel
            If MyPanelViewer Is Nothing Then Exit Sub
            If MyPanelViewer.Tag Is Nothing Then Exit Sub
            If Not MyPanelViewer.Tag.GetType Is GetType(QueryStaticReportGroup) Then Exit Sub
            MyPanelViewer.SmartPanels.Clear()
            myQueryStaticReportGroup = MyPanelViewer.Tag
            If myQueryStaticReportGroup.QueryStaticReportPanels Is Nothing Then Exit Sub
            If myQueryStaticReportGroup.QueryStaticReportPanels.Count <= 0 Then Exit Sub

            ' Each panel receives its report panel in Tag before AddPanelSource runs, because
            ' AddPanelSource reads it from there. The same 1-to-100 lag rule as for viewers
            ' applies.
            For Each myQueryStaticReportPanel In myQueryStaticReportGroup.QueryStaticReportPanels
                mySmartPanel = New GarroTix.Controls.SmartPanel.SmartPanel
                mySmartPanel.SmartPanelViewer = MyPanelViewer
                mySmartPanel.Name = myQueryStaticReportPanel.ItemName
                mySmartPanel.Tag = myQueryStaticReportPanel
                If (myQueryStaticReportPanel.Lag > 0 AndAlso myQueryStaticReportPanel.Lag <= 100) Then
                    mySmartPanel.Lag = myQueryStaticReportPanel.Lag
                End If
                MyPanelViewer.SmartPanels.Add(mySmartPanel)
                AddPanelSource(mySmartPanel)
            Next

        End Sub

        ''' <summary>
        ''' Creates the data-source control for one panel from the QueryStaticReportPanel in its
        ''' Tag, accepting the exact type only. It passes the control this form, the four image
        ''' lists and the current language, and initialises it before the control is added to the
        ''' panel.
        ''' </summary>
        Protected Overridable Sub AddPanelSource(ByRef MySmartPanel As GarroTix.Controls.SmartPanel.SmartPanel)

            Dim myQueryStaticReportPanel As QueryStaticReportPanel
            If MySmartPanel Is Nothing Then Exit Sub
            If MySmartPanel.Tag Is Nothing Then Exit Sub
            If Not MySmartPanel.Tag.GetType Is GetType(QueryStaticReportPanel) Then Exit Sub

            myQueryStaticReportPanel = CType(MySmartPanel.Tag, QueryStaticReportPanel)
            Dim myPanelSource As CubePlayerStaticReportMultiDataSource
            myPanelSource = New CubePlayerStaticReportMultiDataSource(CType(Me, FormQueryStaticReportMultiSource), myQueryStaticReportPanel)
            myPanelSource.Dock = DockStyle.Fill
            myPanelSource.ImageList16 = Me.ImageList16
            myPanelSource.ImageList16Olap = Me.ImageList16Olap
            myPanelSource.ImageList16KPI = Me.ImageList16KPI
            myPanelSource.ImageList32KPI = Me.ImageList32KPI

            myPanelSource.SelectedLanguage = SelectedLanguage
            myPanelSource.InitialiseControlState()
            ' Every panel's PropertyChanged is routed to OnQueryLayoutDataSource; that is how
            ' selecting a panel makes it the current one.
            AddHandler myPanelSource.PropertyChanged, AddressOf OnQueryLayoutDataSource
            ' This control is what later loops look for at Controls(0). Anything placed in a panel
            ' ahead of it would hide that panel from ExecuteQuery, printing and localization.
            MySmartPanel.Controls.Add(myPanelSource)

        End Sub

        ''' <summary>
        ''' Overridable hook that does nothing in this class.
        ''' </summary>
        Protected Overridable Sub OnStatusChanged(ByVal MyStatusInfo As String)

        End Sub
#End Region

#Region "Batch Menu"

        ''' <summary>
        ''' Refresh re-runs every panel's query through ExecuteQuery.
        ''' </summary>
        Public Overridable Sub OnRefresh(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            ExecuteQuery()

        End Sub

        Public Overridable Sub OnProperties(ByVal MySender As Object, ByVal MyEvent As EventArgs)

        End Sub

        Public Overridable Sub OnFind(ByVal MySender As Object, ByVal MyEvent As EventArgs)

        End Sub

        ''' <summary>
        ''' Opens a print-preview document tab whose content comes from
        ''' GeneratePrintDocumentContents. The parent must be a MainFormBase with an active document
        ''' whose form has a Tag; if not, the method returns without doing anything.
        ''' </summary>
        Public Overridable Sub OnPrintSetup(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            Dim myReportName As String = ""
            Dim qcPrint As QueryContextPrintSource = Nothing
            Try
                If GetBaseForm.DockingPanel.ActiveDocument Is Nothing Then Exit Sub
                If GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

                qcPrint = New QueryContextPrintSource(AddressOf GeneratePrintDocumentContents)
                If Not Me.Tag Is Nothing Then
                    If Me.Tag.GetType.IsSubclassOf(GetType(BaseObject)) Then
                        myReportName = CType(Me.Tag, BaseObject).ItemName
                    End If
                End If
                ' Tab titles are capped. A 20-character report name shows its first 15 characters
                ' plus "...", 18 characters in total, while a name of 15 characters or fewer
                ' appears unchanged.
                If (myReportName.Length > 15) Then
                    qcPrint.Text = myReportName.Substring(0, System.Math.Min(15, myReportName.Length)) & "..."
                Else
                    qcPrint.Text = myReportName
                End If

                qcPrint.TabText = qcPrint.Text
                qcPrint.DockAreas = DockingManager.DockAreas.Document
                qcPrint.DockPadding.All = 2
                qcPrint.CloseButton = True
                qcPrint.HideOnClose = False
                qcPrint.DockPanel = GetBaseForm.DockingPanel
                ' The preview takes the active document's Tag and this form's PanelPane.
                ' GeneratePrintDocumentContents later sizes the panels from that pane.
                qcPrint.Tag = GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag
                qcPrint.PanelPane = Me.PanelPane
                qcPrint.DockState = DockingManager.DockState.Document
                qcPrint.Show(GetBaseForm.DockingPanel)
                qcPrint.DisplayDocument()
            Catch ex As Exception
                If Not qcPrint Is Nothing Then
                    qcPrint.Close()
                End If
                Me.Activate()
                If Not ex.InnerException Is Nothing Then
                    MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Prints straight to the printer without a preview, using the printer settings from the
        ''' document's page layout.
        ''' </summary>
        Public Overridable Sub OnPrint(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            Try
                Dim qcPrint As New QueryContextPrintDocument()

                ' The wait cursor covers only document generation. The earlier cursor is put back
                ' before Print, so the printing step runs under the form's previous cursor.
                Dim myCursor As Cursor = Me.GetBaseForm.Cursor
                Me.GetBaseForm.Cursor = Cursors.WaitCursor
                GeneratePrintDocumentContents(qcPrint)
                Me.GetBaseForm.Cursor = myCursor
                qcPrint.Print(qcPrint.PageLayout.PageSettings.ToPageSettings.PrinterSettings, True)
            Catch ex As System.ComponentModel.Win32Exception
                ' This ErrorCode gets the printer-not-found message. Every other Win32 error, and
                ' any other exception, gets the unknown-error text with the exception message
                ' appended.
                If ex.ErrorCode = -2147467259 Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_PRINTER_NOT_FOUND, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN & " " & ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Catch ex As Exception
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN & " " & ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Comment text passed to InsertQueryStaticReportInfo when object properties are printed.
        ''' It is empty in this class and can be overridden.
        ''' </summary>
        Protected Overridable Function GetComments() As String
            Return ""
        End Function

        ''' <summary>
        ''' Renders every panel into the given document. The order is document info and title page,
        ''' then optional report properties, then for each data-source panel a heading, optional
        ''' panel properties and its grid or chart. The method exits silently when there are no
        ''' groups. The main group is undocked and given a fixed size while rendering, and the
        ''' Finally block restores its Dock.
        ''' </summary>
        Private Sub GeneratePrintDocumentContents(ByVal MyPrintDocument As QueryContextPrintDocument)

            Dim myStyle As New C1.C1Preview.Style()
            If MainPanelGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            Dim myDockStyle As DockStyle = Me.MainPanelGroup.Dock
            Dim myFirstPanel As Boolean
            Dim mySmartPanel As SmartPanel
            Dim mySmartPanelViewer As SmartPanelViewer
            Dim myCubePlayerPanelSource As CubePlayerStaticReportMultiDataSource
            Try

                With MyPrintDocument
                    SetDocumentInfo(.DocumentInfo)
                    myDockStyle = Me.MainPanelGroup.Dock
                    ' With a PanelPane of 800 by 600, the group is placed at the pane's position
                    ' and sized 795 by 595. Without a pane, it takes the page's width and height
                    ' values.
                    Me.MainPanelGroup.Dock = DockStyle.None
                    If Not Me.PanelPane Is Nothing Then
                        Me.MainPanelGroup.Left = Me.PanelPane.Left
                        Me.MainPanelGroup.Top = Me.PanelPane.Top
                        Me.MainPanelGroup.Width = Me.PanelPane.Width - 5
                        Me.MainPanelGroup.Height = Me.PanelPane.Height - 5
                    Else
                        Me.MainPanelGroup.Width = CInt(.PageLayout.PageSettings.Width.Value)
                        Me.MainPanelGroup.Height = CInt(.PageLayout.PageSettings.Height.Value)
                    End If
                    If (Not (Me.Tag Is Nothing) AndAlso Me.Tag.GetType.IsSubclassOf(GetType(BaseObject))) Then
                        .ReportName = CType(Me.Tag, BaseObject).ItemName
                    End If

                    Dim myFilters As String = ""
                    ' The filter caption comes only from the current panel's result, and it is
                    ' empty when no panel is current.
                    If Not Me.CubePlayerResultsTableSource Is Nothing AndAlso Not Me.CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then
                        myFilters = Me.CubePlayerResultsTableSource.QueryStaticResult.FilterCaption
                    End If
                    .Filters = myFilters
                    .StartDoc()
                    myStyle.AssignNonInheritedFrom(MyPrintDocument.Style)
                    myStyle.Font = New System.Drawing.Font(myStyle.Font.FontFamily, 16, FontStyle.Bold)
                    ' This cast requires Tag to be a BaseObject. Otherwise it throws, the Catch
                    ' shows the error, and the Finally block ends the open document.
                    .DocumentInfo.Title = CType(Me.Tag, BaseObject).ItemName
                    .GenerateTitlePage(.DocumentInfo.Title)
                    If .PageSettingsExtended.IncludeObjectProperties Then
                        .InsertQueryStaticReportInfo(Me.Tag, True, GetComments)
                        .NewPage()
                    End If
                    ' Numbering counts every viewer and every panel, including those without a
                    ' data source, so headings follow the on-screen order. The second panel of the
                    ' first viewer is headed "1.2. " followed by its name.
                    Dim mySmartPanelIndex As Integer
                    Dim mySmartPanelViewerIndex As Integer = 1
                    For Each mySmartPanelViewer In MainPanelGroup.SmartPanelGroups
                        If mySmartPanelViewer.SmartPanels.Count > 0 Then
                            mySmartPanelIndex = 1
                            For Each mySmartPanel In mySmartPanelViewer.SmartPanels
                                If mySmartPanel.Controls.Count > 0 Then
                                    If mySmartPanel.Controls(0).GetType Is GetType(CubePlayerStaticReportMultiDataSource) Then
                                        myCubePlayerPanelSource = mySmartPanel.Controls(0)
                                    Else
                                        myCubePlayerPanelSource = Nothing
                                    End If
                                    If Not myCubePlayerPanelSource Is Nothing Then
                                        ' myFirstPanel starts as False, so the first rendered
                                        ' panel follows the title or properties page and every
                                        ' later one starts a new page. The flag is set True after
                                        ' any panel that has a control, even when nothing was
                                        ' rendered for it.
                                        If myFirstPanel Then
                                            .NewPage()
                                        End If
                                        .RenderBlockText(mySmartPanelViewerIndex.ToString & "." & mySmartPanelIndex.ToString & ". " & myCubePlayerPanelSource.QueryStaticReportPanel.ItemName, myStyle)
                                        .RenderBlockText(" ")
                                        ' A panel with no result yet gets only its heading.
                                        If Not myCubePlayerPanelSource.QueryTableSource.QueryStaticResult Is Nothing Then
                                            If .PageSettingsExtended.IncludeObjectProperties Then
                                                .InsertQueryStaticResultPanelInfo(myCubePlayerPanelSource.QueryStaticReportPanel, "")
                                                .NewPage()
                                            End If

                                            ' The document's QueryStaticResult comes from the
                                            ' current panel, not from the panel being rendered, so
                                            ' it is the same for every panel.
                                            If Not Me.CubePlayerResultsTableSource Is Nothing AndAlso Not Me.CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then
                                                .QueryStaticResult = Me.CubePlayerResultsTableSource.QueryStaticResult
                                            End If
                                            ' TABLE and NONE panels print their grid and GRAPH2D
                                            ' panels print their chart. Any other type prints only
                                            ' the heading.
                                            Select Case myCubePlayerPanelSource.QueryStaticReportPanel.QueryStaticReportType
                                                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.NONE
                                                    .InsertC1FlexGrid(myCubePlayerPanelSource.QueryTableSource.GridQueryControl)
                                                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.GRAPH2D
                                                    .InsertC1Chart2D(myCubePlayerPanelSource.CubePlayerResultsGraph2DSource.Chart2DControl)
                                            End Select
                                        End If
                                    End If
                                    myFirstPanel = True
                                End If
                                mySmartPanelIndex += 1
                            Next
                        End If
                        mySmartPanelViewerIndex += 1
                    Next
                    .EndDoc()
                End With

            Catch ex As Exception
                If Not ex.InnerException Is Nothing Then
                    MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Finally
                ' Runs on both success and failure. EndDoc is called again only if the document is
                ' still generating in start/end mode, which closes a document that an exception
                ' left open.
                Me.MainPanelGroup.Dock = myDockStyle
                If MyPrintDocument.IsGenerating And MyPrintDocument.IsStartEndDocMode Then MyPrintDocument.EndDoc()
            End Try

        End Sub

        ''' <summary>
        ''' Hides the form instead of closing it, so the panels and their results stay in memory and
        ''' the form can be shown again.
        ''' </summary>
        Public Overridable Sub OnClose(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            Hide()

        End Sub

        ' CubePlayer Table Display Menu
        Public Overridable Sub OnTableDisplaySimple(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            ' The three display-mode handlers share this guard. They act on the current panel only
            ' and do nothing when its result has no column hierarchy or no data.
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
            CubePlayerResultsTableSource.OnTableDisplaySimple(Nothing, EventArgs.Empty)

        End Sub

        Public Overridable Sub OnTableDisplayPartial(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
            CubePlayerResultsTableSource.OnTableDisplayPartial(Nothing, EventArgs.Empty)

        End Sub

        Public Overridable Sub OnTableDisplayFull(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
            CubePlayerResultsTableSource.OnTableDisplayFull(Nothing, EventArgs.Empty)

        End Sub

        ''' <summary>
        ''' Shared first step of every show-as command. It redraws the current result into the grid
        ''' with the OLAP image list, so each mode starts from the plain cellset. It returns False
        ''' without touching anything when there is no column hierarchy or no data.
        ''' </summary>
        Private Function OnTableShowAsPrepare() As Boolean

            If CubePlayerResultsTableSource Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, ImageList16Olap)
            Return True

        End Function

        Public Overridable Sub OnTableShowAsNormal(ByVal sender As Object, ByVal e As System.EventArgs)

            ' When preparation returns False, the show-as command is dropped with no message.
            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsNormal(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsNormalSubtotal(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsNormalSubTotal(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsSumsRight(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsSumsRight(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsSumsBottom(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsSumsBottom(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsSumsBoth(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsSumsBoth(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsPercentSet(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsPercentSet(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsPercentSeries(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsPercentSeries(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsMaxMin(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsMaxMin(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsDifference(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsDifference(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsDissipationInSet(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsDissipationInSet(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsSubTotal(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsSubTotals(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsAverage(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsAverage(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        Public Overridable Sub OnTableShowAsRank(ByVal sender As Object, ByVal e As System.EventArgs)

            If OnTableShowAsPrepare Then
                CubePlayerResultsTableSource.OnTableShowAsRank(Nothing, EventArgs.Empty)
            Else

            End If
        End Sub

        ''' <summary>
        ''' These three show-as modes take no arguments and do nothing in this class.
        ''' </summary>
        Public Overridable Sub OnTableShowAsABC()

        End Sub

        Public Overridable Sub OnTableShowAsDistribution()

        End Sub

        Public Overridable Sub OnTableShowAsRangeAnalysis()

        End Sub

        Public Overridable Sub OnMenuTableConnect(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub

        ''' <summary>
        ''' Runs the query of every data-source panel in layout order. When no panel is current, the
        ''' first data-source panel becomes current, so after the first run some panel is
        ''' highlighted. Panels without a report panel are skipped.
        ''' </summary>
        Public Overridable Sub ExecuteQuery()

            If MainPanelGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            Dim mySmartPanel As SmartPanel
            Dim mySmartPanelViewer As SmartPanelViewer
            Dim myPanelSource As CubePlayerStaticReportMultiDataSource
            For Each mySmartPanelViewer In MainPanelGroup.SmartPanelGroups
                If mySmartPanelViewer.SmartPanels.Count > 0 Then
                    For Each mySmartPanel In mySmartPanelViewer.SmartPanels
                        If mySmartPanel.Controls.Count > 0 Then

                            If mySmartPanel.Controls(0).GetType Is GetType(CubePlayerStaticReportMultiDataSource) Then
                                myPanelSource = mySmartPanel.Controls(0)
                                If mvarCurrentPanelSource Is Nothing Then
                                    mvarCurrentPanelSource = myPanelSource
                                End If
                                ' The current panel's header is repainted on every pass of the
                                ' loop. This also restores the active colors on a current panel
                                ' whose header was changed elsewhere.
                                If Not mvarCurrentPanelSource Is Nothing Then
                                    mvarCurrentPanelSource.SHTitle.BackColor2 = ActiveTitleStartColor1
                                    mvarCurrentPanelSource.SHTitle.BackColor1 = ActiveTitleStartColor2
                                    mvarCurrentPanelSource.SHTitle.ForeColor = ActiveTitleForeColor
                                    mvarCurrentPanelSource.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.ACTIVE
                                End If
                                If Not myPanelSource Is Nothing AndAlso _
                                    Not myPanelSource.QueryStaticReportPanel Is Nothing Then
                                    myPanelSource.ExecuteQuery()
                                End If
                            End If
                        End If
                    Next
                End If
            Next

        End Sub

        ''' <summary>
        ''' Works like OnPrintSetup, but the preview shows a picture of the whole panel layout and
        ''' the tab may float as well as dock. On failure only the message is shown.
        ''' </summary>
        Public Overridable Sub OnPrintPicture(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            Dim myReportName As String = ""
            Dim qcPrint As QueryContextPrintSource
            Try
                If GetBaseForm.DockingPanel.ActiveDocument Is Nothing Then Exit Sub
                If GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag Is Nothing Then _
                    Exit Sub

                qcPrint = New QueryContextPrintSource(AddressOf GeneratePrintDocumentContentsAsImage)

                If Not Me.Tag Is Nothing AndAlso Me.Tag.GetType.IsSubclassOf(GetType(BaseObject)) Then
                    myReportName = CType(Me.Tag, BaseObject).ItemName
                End If
                If myReportName.Length > 15 Then
                    qcPrint.Text = myReportName.Substring(0, System.Math.Min(15, myReportName.Length)) & "..."
                Else
                    qcPrint.Text = myReportName
                End If

                qcPrint.TabText = qcPrint.Text
                qcPrint.DockAreas = DockingManager.DockAreas.Float Or DockingManager.DockAreas.Document

                qcPrint.DockPadding.All = 2
                qcPrint.CloseButton = True
                qcPrint.HideOnClose = False
                qcPrint.DockPanel = GetBaseForm.DockingPanel
                qcPrint.Tag = GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag
                qcPrint.DockState = DockingManager.DockState.Document
                qcPrint.PanelPane = Me.PanelPane()
                qcPrint.Show(GetBaseForm.DockingPanel)
                qcPrint.DisplayDocument()
            Catch ex As Exception
                If Not ex.InnerException Is Nothing Then
                    MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Draws the main group into a bitmap and places it on a landscape page after a title page.
        ''' The image is best-fit, centered and keeps its aspect ratio.
        ''' </summary>
        Private Sub GeneratePrintDocumentContentsAsImage(ByVal MyPrintDocument As QueryContextPrintDocument)

            Dim myDockStyle As DockStyle
            Try
                With MyPrintDocument
                    .PageLayouts.Default.PageSettings.Landscape = True
                    SetDocumentInfo(.DocumentInfo)
                    .DefaultUnit = C1.C1Preview.UnitTypeEnum.Inch
                    .StartDoc()
                    If Not Me.Tag Is Nothing Then
                        If Me.Tag.GetType.IsSubclassOf(GetType(BaseObject)) Then
                            .DocumentInfo.Title = CType(Me.Tag, BaseObject).ItemName
                        End If
                    End If
                    .GenerateTitlePage(.DocumentInfo.Title)

                    myDockStyle = Me.MainPanelGroup.Dock
                    ' The group is undocked and sized as in GeneratePrintDocumentContents, so
                    ' DrawToBitmap captures it at the pane's size. An 800 by 600 pane gives a 795
                    ' by 595 pixel image.
                    Me.MainPanelGroup.Dock = DockStyle.None

                    If Not Me.PanelPane Is Nothing Then
                        Me.MainPanelGroup.Left = Me.PanelPane.Left
                        Me.MainPanelGroup.Top = Me.PanelPane.Top
                        Me.MainPanelGroup.Width = Me.PanelPane.Width - 5
                        Me.MainPanelGroup.Height = Me.PanelPane.Height - 5
                    Else
                        Me.MainPanelGroup.Width = CInt(.PageLayout.PageSettings.Width.Value)
                        Me.MainPanelGroup.Height = CInt(.PageLayout.PageSettings.Height.Value)
                    End If

                    Dim bitmap As System.Drawing.Bitmap
                    ' The Graphics only gives the bitmap the screen's resolution and is disposed
                    ' straight after; the drawing itself is done by DrawToBitmap.
                    Using myGraphics As System.Drawing.Graphics = Me.MainPanelGroup.CreateGraphics
                        bitmap = New System.Drawing.Bitmap(Me.MainPanelGroup.Width, Me.MainPanelGroup.Height, myGraphics)
                    End Using
                    Me.MainPanelGroup.DrawToBitmap(bitmap, New System.Drawing.Rectangle(0, 0, Me.MainPanelGroup.Width, Me.MainPanelGroup.Height))
                    Dim alignImage As New C1.C1Preview.ImageAlign
                    With alignImage
                        .BestFit = True
                        .AlignHorz = C1.C1Preview.ImageAlignHorzEnum.Center
                        .KeepAspectRatio = True
                    End With
                    .RenderBlockImage(bitmap, "100%", "100%", alignImage)
                    .EndDoc()
                End With
            Catch ex As Exception
                If Not ex.InnerException Is Nothing Then
                    MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Finally
                ' The group is docked to Fill afterwards, whether rendering succeeded or failed.
                Me.MainPanelGroup.Dock = DockStyle.Fill
            End Try
        End Sub

        ''' <summary>
        ''' Casts ParentForm. A parent of another type makes CType throw, and with no parent the
        ''' result is Nothing, so callers fail on the first member access and depend on their own
        ''' Try blocks.
        ''' </summary>
        Private Function GetBaseForm() As MainFormBase
            Return CType(Me.ParentForm, MainFormBase)
        End Function

        ''' <summary>
        ''' Fills the document metadata. The title comes from a BaseObject Tag, author and creator
        ''' from Environment.UserName, the company from the parent form, and the creation time from
        ''' the current clock.
        ''' </summary>
        Private Sub SetDocumentInfo(ByVal MyDocInfo As DocumentInfo)
            With MyDocInfo
                If Not Me.Tag Is Nothing Then
                    If Me.Tag.GetType.IsSubclassOf(GetType(BaseObject)) Then
                        .Title = CType(Me.Tag, BaseObject).ItemName
                    End If
                End If
                .Author = Environment.UserName
                .Creator = Environment.UserName
                .Comment = ""
                .Company = GetBaseForm.CompanyName
                .CreationTime = Now
            End With
        End Sub

        Public Overridable Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs)

        End Sub

        ''' <summary>
        ''' Runs exception highlighting on the current panel's table only; with no current table it
        ''' does nothing.
        ''' </summary>
        Public Overridable Sub OnTableExceptions(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            If Not CubePlayerResultsTableSource Is Nothing Then
                CubePlayerResultsTableSource.ExecuteExceptions()
            End If

        End Sub

        Public Overridable Sub OnTableFilter(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            If Not CubePlayerResultsTableSource Is Nothing Then
            End If

        End Sub

        Public Overridable Sub OnTableChangeAxes(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            If Not CubePlayerResultsTableSource Is Nothing Then
            End If

        End Sub

        Public Overridable Sub OnUpdateTabMenus()

        End Sub

        ''' <summary>
        ''' Fills a caller-supplied document with one grid or chart per panel, starting with the
        ''' first on-screen panel and giving every other panel its own page. Only TABLE and GRAPH2D
        ''' types render; unlike GeneratePrintDocumentContents, a NONE panel adds nothing here.
        ''' </summary>
        Public Overridable Sub PrintSetup(ByRef MyPrintDocument As QueryContextPrintDocument)

            Dim mySmartPanel As SmartPanel = FirstSmartPanel
            Dim myQueryStaticReportPanel As QueryStaticReportPanel = FirstQueryPanel

            If mySmartPanel Is Nothing Then Exit Sub
            If mySmartPanel.Controls Is Nothing Then Exit Sub
            If mySmartPanel.Controls.Count <= 0 Then Exit Sub
            ' get first panel
            If myQueryStaticReportPanel Is Nothing Then Exit Sub
            Dim panelSource As CubePlayerStaticReportMultiDataSource = Nothing
            Dim myDocument As QueryContextPrintDocument
            Dim mySmartPanelViewer As SmartPanelViewer
            Dim myQueryPanelType As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum
            If mySmartPanel.Controls(0).GetType() Is GetType(CubePlayerStaticReportMultiDataSource) Then
                panelSource = mySmartPanel.Controls(0)
            End If
            ' Exits before StartDoc when the first panel holds no data source, leaving the
            ' document untouched.
            If panelSource Is Nothing Then Exit Sub
            myDocument = MyPrintDocument
            myDocument.StartDoc()
            ' The title here is the report model's name, whereas the other print paths take it
            ' from the form's Tag.
            myDocument.DocumentInfo.Title = QueryStaticReport.ItemName

            myQueryPanelType = panelSource.QueryStaticReportPanel.QueryStaticReportType
            Select Case myQueryPanelType
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE
                    myDocument.InsertC1FlexGrid(panelSource.CubePlayerResultsTableSource.GridQueryControl)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.GRAPH2D
                    myDocument.InsertC1Chart2D(panelSource.CubePlayerResultsGraph2DSource.Chart2DControl)
            End Select
            For Each mySmartPanelViewer In MainPanelGroup.SmartPanelGroups
                If mySmartPanelViewer.SmartPanels.Count > 0 Then
                    For Each mySmartPanel In mySmartPanelViewer.SmartPanels
                        If mySmartPanel.Controls.Count > 0 Then
                            If TypeOf (mySmartPanel.Controls(0)) Is CubePlayerStaticReportMultiDataSource Then
                                panelSource = mySmartPanel.Controls(0)
                            End If
                            If Not panelSource Is Nothing Then
                                ' A panel whose ObjectID matches the model's first panel was
                                ' already printed before the loop, so it is skipped.
                                If Not panelSource.QueryStaticReportPanel.ObjectID.Equals( _
                                        myQueryStaticReportPanel.ObjectID) Then
                                    myDocument.NewPage()
                                    myQueryPanelType = panelSource.QueryStaticReportPanel.QueryStaticReportType
                                    Select Case myQueryPanelType
                                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE
                                            myDocument.InsertC1FlexGrid(panelSource.CubePlayerResultsTableSource.GridQueryControl)

                                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.GRAPH2D
                                            myDocument.InsertC1Chart2D(panelSource.CubePlayerResultsGraph2DSource.Chart2DControl)
                                    End Select
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            myDocument.EndDoc()
        End Sub

#End Region

#Region "Query Layout Events"
        'Handles the Query Layout Control Documents
        Protected Overridable Sub OnQueryLayoutDataSource(ByRef MySender As Object, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource.PropertyEnum, ByVal MyChildProperty As Integer, ByRef MyData As Object)

            ' Receives every PropertyChanged from the panel sources. Graph and table notifications
            ' go to the overridable hooks, with the child property converted to the base source's
            ' enum. QUERY_OPEN is ignored.
            Select Case MyProperty

                Case CubePlayerStaticReportMultiDataSource.PropertyEnum.QUERY_RESULTS_GRAPH2D
                    OnQueryGraph2DSource(CType(MySender, CubePlayerStaticReportBaseSource), MyChildProperty, MyData)

                Case CubePlayerStaticReportMultiDataSource.PropertyEnum.QUERY_SELECTED
                    ' The previous current panel gets the inactive colors back and is forgotten
                    ' before the sender is checked. A Nothing sender, or one of another type,
                    ' therefore leaves no panel current.
                    If Not mvarCurrentPanelSource Is Nothing Then
                        mvarCurrentPanelSource.SHTitle.BackColor2 = TitleStartColor1
                        mvarCurrentPanelSource.SHTitle.BackColor1 = TitleStartColor2
                        mvarCurrentPanelSource.SHTitle.ForeColor = TitleForeColor
                        mvarCurrentPanelSource.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.DEFAULT
                        mvarCurrentPanelSource = Nothing
                    End If

                    If MySender Is Nothing Then
                        Exit Sub
                    Else
                        If Not MySender.GetType Is GetType(CubePlayerStaticReportMultiDataSource) Then
                            Exit Sub
                        Else
                            ' Only an exact CubePlayerStaticReportMultiDataSource becomes current.
                            ' Its header gets the active colors, the same mapping ExecuteQuery
                            ' uses.
                            mvarCurrentPanelSource = CType(MySender, CubePlayerStaticReportMultiDataSource)
                            If Not mvarCurrentPanelSource Is Nothing Then
                                mvarCurrentPanelSource.SHTitle.BackColor2 = ActiveTitleStartColor1
                                mvarCurrentPanelSource.SHTitle.BackColor1 = ActiveTitleStartColor2
                                mvarCurrentPanelSource.SHTitle.ForeColor = ActiveTitleForeColor
                                mvarCurrentPanelSource.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.ACTIVE
                            End If
                        End If
                    End If

                Case CubePlayerStaticReportMultiDataSource.PropertyEnum.QUERY_OPEN

                Case CubePlayerStaticReportMultiDataSource.PropertyEnum.QUERY_RESULTS_TABLE
                    OnQueryResultsTableSource(CType(MySender, CubePlayerStaticReportBaseSource), MyChildProperty, MyData)

            End Select

        End Sub

        ''' <summary>
        ''' Overridable hooks for table and graph notifications; both do nothing in this class.
        ''' </summary>
        Protected Overridable Sub OnQueryResultsTableSource(ByRef MySender As CubePlayerStaticReportBaseSource, ByVal MyProperty As CubePlayerStaticReportBaseSource.PropertyEnum, ByRef MyData As Object)

        End Sub

        Protected Overridable Sub OnQueryGraph2DSource(ByRef MySender As CubePlayerStaticReportBaseSource, ByVal MyProperty As CubePlayerStaticReportBaseSource.PropertyEnum, ByRef MyData As Object)

        End Sub
#End Region

#Region "Query Panels Methods"

        ''' <summary>
        ''' Cycles the current panel's type from NONE to TABLE, TABLE to GRAPH2D and GRAPH2D to
        ''' TABLE, then shows the chart only when the new type is GRAPH2D. On a TABLE panel the
        ''' chart is shown. On a GRAPH2D panel the type becomes TABLE, but ShowGrid is not called.
        ''' </summary>
        Public Overridable Sub OnMenuGraph(ByVal sender As Object, ByVal e As System.EventArgs)

            If mvarCurrentPanelSource Is Nothing Then Exit Sub
            Select Case mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.NONE
                    mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE
                    mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.GRAPH2D
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.GRAPH2D
                    mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE
            End Select
            If mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.GRAPH2D Then
                mvarCurrentPanelSource.ShowGraph2D()
            End If
        End Sub
        ''' <summary>
        ''' Uses the same cycle as OnMenuGraph but calls ShowGrid when the new type is TABLE. From
        ''' NONE or GRAPH2D the grid is shown; from TABLE the type becomes GRAPH2D and nothing is
        ''' redrawn here.
        ''' </summary>
        Public Overridable Sub OnMenuGrid(ByVal sender As Object, ByVal e As System.EventArgs)

            If mvarCurrentPanelSource Is Nothing Then Exit Sub
            Select Case mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.NONE
                    mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE
                    mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.GRAPH2D
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.GRAPH2D
                    mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE
            End Select
            If mvarCurrentPanelSource.QueryStaticReportPanel.QueryStaticReportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.TABLE Then
                mvarCurrentPanelSource.ShowGrid()
            End If
        End Sub
#End Region

#Region "Export To"
        ''' <summary>
        ''' The three export handlers are empty in this class and can be overridden.
        ''' </summary>
        Public Overridable Sub ExportToExcel()
        End Sub

        Public Overridable Sub ExportToPDF()

        End Sub

        Public Overridable Sub ExportToHTML()

        End Sub
#End Region

#Region "Localization"
        ''' <summary>
        ''' Pushes the form's language to every panel whose first control is exactly a
        ''' CubePlayerStaticReportMultiDataSource. The SelectedLanguage setter calls this after each
        ''' change.
        ''' </summary>
        Public Overridable Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
            If MainPanelGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            Dim mySmartPanel As SmartPanel
            Dim mySmartPanelViewer As SmartPanelViewer
            Dim myPanelSource As CubePlayerStaticReportMultiDataSource
            For Each mySmartPanelViewer In MainPanelGroup.SmartPanelGroups
                If mySmartPanelViewer.SmartPanels.Count > 0 Then
                    For Each mySmartPanel In mySmartPanelViewer.SmartPanels
                        If mySmartPanel.Controls.Count > 0 Then

                            If mySmartPanel.Controls(0).GetType Is GetType(CubePlayerStaticReportMultiDataSource) Then
                                myPanelSource = mySmartPanel.Controls(0)
                                myPanelSource.SelectedLanguage = SelectedLanguage
                            End If
                        End If
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' Starts at zero, so until another language has been set, the setter ignores an assignment
        ''' of the enum member whose value is zero.
        ''' </summary>
        Protected mvarSelectedLanguage As LanguageEnum = 0
        Protected mvarCulture As System.Globalization.CultureInfo

        Public Overridable Property SelectedLanguage() As LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
            Get
                Return mvarSelectedLanguage
            End Get
            Set(ByVal vData As LanguageEnum)

                ' Assigning the current value does nothing, so ResetLocalization runs only on a
                ' real change.
                If Not mvarSelectedLanguage = vData Then
                    mvarSelectedLanguage = vData
                    ' Both of these first assignments are replaced by the Select below for the
                    ' five listed languages. Any other value keeps this initial culture or the
                    ' previous one.
                    If mvarCulture Is Nothing Then
                        mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    End If
                    Select Case mvarSelectedLanguage
                        Case LanguageEnum.ENGLISH
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                        Case LanguageEnum.CROATIAN
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                        Case LanguageEnum.FRENCH
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                        Case LanguageEnum.GERMAN
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                        Case LanguageEnum.SPANISH
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                    End Select
                    ' Existing panels pick up the new language only through this call. Panels
                    ' created later receive it in AddPanelSource.
                    ResetLocalization()
                End If

            End Set

        End Property
#End Region

    End Class

End Namespace
