Imports GarroTix.Common
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdServer
Imports SplitButtonPopup

Namespace Controls.MSOlap80.InteropAdomd
''' <summary>
''' Panel that holds one grid view and one 2D chart view of a static report, with only one visible
''' at a time. The host must call InitialiseControlState before ExecuteQuery or SetCaption do
''' anything.
''' </summary>
Public Class CubePlayerStaticReportMultiDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization


#Region " Base Class Setup "
#Region " Properties "
#Region " Property Enums "
    Public Enum PropertyEnum
        CubePlayerLayoutDataSource
        QueryTableSource
        QueryGraphSource
        QueryHeaderClick
        QueryHeaderDoubleClick
        ' Further names that this project's files use.
        ' The report window's names for the events the panels raise as QueryGraphSource and
        ' QueryHeaderClick. QUERY_OPEN, raised by none, keeps the number it had.
        QUERY_RESULTS_GRAPH2D = QueryGraphSource
        QUERY_SELECTED = QueryHeaderClick
        QUERY_OPEN = 7
        ' The report window's name for a panel table's events, which are raised as QueryTableSource.
        QUERY_RESULTS_TABLE = QueryTableSource
    End Enum
#End Region

#End Region


#Region " Events "
    ''' <summary>
    ''' For QueryTableSource and QueryGraphSource events, MySender is the child view and
    ''' MyChildProperty is the child's own PropertyEnum value. Header events pass Me and -1.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByRef MySender As Object, ByVal MyProperty As PropertyEnum, ByVal MyChildProperty As Integer, ByRef MyData As Object)
    Public Event PropertyChanged As PropertyChangeHandler
#End Region
#End Region

#Region " Constructors "
    Public Sub New(ByRef myCaller As FormQueryStaticReportMultiSource, ByRef MyPanel As QueryStaticReportPanel)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarCaller = myCaller
        mvarPanel = MyPanel
        ' Tabs are hidden, so the view changes only through ShowGrid, ShowGraph2D or the report
        ' type, never by the user clicking a tab.
        TabMainControl.HideTabs = True
        TabMainControl.SelectedPageIndex = 0

        SHTitle.Text = mvarPanel.ItemName
        ' Any selection change from here on calls SetHeaderImage.
        mvarFirstPass = False

    End Sub
#End Region

    ''' <summary>
    ''' These must match the order in which the designer adds tpGrid and tpGraph2D to SuperTabPages.
    ''' </summary>
    Public Const TAB_PAGE_GRID As Integer = 0
    Public Const TAB_PAGE_GRAPH2D As Integer = 1
    ' The display SelectedDisplay returns: the index of the page shown.
    Public Enum CubePlayerStaticReportMultiDataSourceDisplayEnum
        GRID = TAB_PAGE_GRID
        GRAPH = TAB_PAGE_GRAPH2D
    End Enum

    ' These are the various objects we need for our form
#Region " Query Variables & Methods "
#Region " Subordinate Form Variables "


    ''' <summary>
    ''' Both stay Nothing until InitialiseControlState runs. Dispose disposes them and sets them
    ''' back to Nothing.
    ''' </summary>
    Friend WithEvents QueryTableSource As CubePlayerStaticReportTableSource
    Friend WithEvents QueryGraph2DSource As CubePlayerStaticReportGraph2DSource
#End Region

    ' These are variables not captured within the subordinate objects, but in the main form itself
#Region " Common Form Persistent Variables "
    Private mvarPanel As QueryStaticReportPanel
    Private mvarCaller As FormQueryStaticReportMultiSource
    Private mvarFirstPass As Boolean = True
#End Region

    ' Ths sets up the main form initialisation and starting persistent variables
#Region " Form Initialisation "
    Friend Overridable Sub SetHeaderImage()
    End Sub

    Friend Overridable Sub InitialiseControlState()
        ' While this flag is set, OnTabMainControlSelectionChanged ignores the tab changes made
        ' below.
        mvarFirstPass = True

        ' Create a subordinate Table Grid on our form
        QueryTableSource = New CubePlayerStaticReportTableSource
        QueryTableSource.Dock = DockStyle.Fill
        QueryTableSource.ShowHeaders = False
        QueryTableSource.ImageList16 = ImageList16
        QueryTableSource.ImageList16Olap = ImageList16Olap
        QueryTableSource.ImageList16KPI = ImageList16KPI
        QueryTableSource.ImageList32KPI = ImageList32KPI
        QueryTableSource.PreparePopupMenu()
        QueryTableSource.SelectedLanguage = SelectedLanguage
        tpGrid.Controls.Add(QueryTableSource)

        ' Create a subordinate Graph on our form
        QueryGraph2DSource = New CubePlayerStaticReportGraph2DSource
        QueryGraph2DSource.Dock = DockStyle.Fill
        QueryGraph2DSource.ShowHeaders = False
        QueryGraph2DSource.ImageList16 = ImageList16
        QueryGraph2DSource.ImageList16Olap = ImageList16Olap
        ' The graph gets only the 16 pixel lists. The KPI lists go to the grid only.
        QueryGraph2DSource.PreparePopupMenu()
        QueryGraph2DSource.SelectedLanguage = SelectedLanguage
        tpGraph2D.Controls.Add(QueryGraph2DSource)

        'set the tags for the popup source
        QueryTableSource.Tag = Me
        QueryGraph2DSource.Tag = Me

        ' need to set the correct display
        Select Case mvarPanel.QueryStaticReportType
            ' The generic report type is written back to the panel as Grid. SetCaption only
            ' handles Grid and Graph2D, so without this the title would never be built.
            Case QueryPanelTypeEnum.QueryStaticReport
                ' set it to grid
                TabMainControl.SelectedTabPage = tpGrid
                TabMainControl.SelectedPageIndex = TAB_PAGE_GRID

                mvarPanel.QueryStaticReportType = QueryPanelTypeEnum.QueryStaticReportGrid
            Case QueryPanelTypeEnum.QueryStaticReportGrid
                TabMainControl.SelectedTabPage = tpGrid
                TabMainControl.SelectedPageIndex = TAB_PAGE_GRID
            Case QueryPanelTypeEnum.QueryStaticReportGraph2D
                TabMainControl.SelectedTabPage = tpGraph2D
                TabMainControl.SelectedPageIndex = TAB_PAGE_GRAPH2D
        End Select

        'set the SHTitle
        SHTitle.Text = mvarPanel.ItemName
        ' Called directly because the first pass flag suppresses the selection changed handler.
        SetHeaderImage()
        mvarFirstPass = False
    End Sub
#End Region

    Public ReadOnly Property SelectedDisplay() As Integer
        Get
            Return TabMainControl.SelectedPageIndex
        End Get
    End Property

    ' Returns the Query Tables source
    Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerStaticReportTableSource
        Get
            Return QueryTableSource
        End Get
    End Property

    Public ReadOnly Property CubePlayerResultsGraph2DSource() As CubePlayerStaticReportGraph2DSource
        Get
            Return QueryGraph2DSource
        End Get
    End Property

    Public ReadOnly Property QueryStaticReportPanel() As QueryStaticReportPanel
        Get
            Return mvarPanel
        End Get
    End Property

    ' Sets the main heading (top level SuperHeader) Title for display purposes
    Public Sub SetCaption()
        ' Nothing can be shown until InitialiseControlState has created the children.
        If Me.CubePlayerResultsTableSource Is Nothing Then
            Exit Sub
        End If

        ' The title follows the panel's report type, not the page that is selected.
        Select Case mvarPanel.QueryStaticReportType
            Case QueryPanelTypeEnum.QueryStaticReportGrid
                SHTitle.Text = mvarPanel.ItemName
            Case QueryPanelTypeEnum.QueryStaticReportGraph2D
                ' For example, ItemName "Sales" and Caption "Revenue" give "Sales - Revenue". A
                ' filter caption "Region=East" then makes it "Sales - Revenue (Region=East)".
                SHTitle.Text = mvarPanel.ItemName & " - " & Me.CubePlayerResultsGraph2DSource.Caption
            Case Else
                Exit Sub
        End Select

        ' More checks
        If Me.CubePlayerResultsTableSource Is Nothing Then
            Exit Sub
        End If

        If Me.CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Exit Sub
        If Me.CubePlayerResultsTableSource.QueryStaticResult.IsValid = False Then Exit Sub
        ' The notes icon is refreshed for any valid result, even when there is no filter to add.
        CheckForNotes()
        ' With an empty filter the title has no parentheses.
        If Me.CubePlayerResultsTableSource.QueryStaticResult.FilterCaption = "" Then Exit Sub
        With SHTitle
            .Text = .Text & " (" & Me.CubePlayerResultsTableSource.QueryStaticResult.FilterCaption & ")"
        End With
    End Sub

    ''' <summary>
    ''' Shows the notes icon when the table style value "DoWeHaveNotes" is YES in any letter case.
    ''' Any failure, such as a missing value or image 118 not being in ImageList16, is swallowed and
    ''' leaves the header as it was.
    ''' </summary>
    Public Sub CheckForNotes()
        Try
            ' check if we have button notes displayed
            If Me.CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes").ToUpper = "YES" Then
                SHTitle.ImageList = ImageList16
                SHTitle.Image = ImageList16.Images(118)
                SHTitle.ImagePositionLeft = True
            Else
                SHTitle.ImageList = Nothing
                SHTitle.Image = Nothing
                SHTitle.ImagePositionLeft = False

            End If
        Catch ex As Exception

        End Try
    End Sub

    ' Subordinate table
    Public Overridable Sub ExecuteQuery()
        If Me.CubePlayerResultsTableSource Is Nothing Then Exit Sub

        ' need to set the correct display
        Select Case mvarPanel.QueryStaticReportType
            Case QueryPanelTypeEnum.QueryStaticReport
                ' set it to grid
                TabMainControl.SelectedTabPage = tpGrid
                TabMainControl.SelectedPageIndex = TAB_PAGE_GRID

                mvarPanel.QueryStaticReportType = QueryPanelTypeEnum.QueryStaticReportGrid
            Case QueryPanelTypeEnum.QueryStaticReportGrid
                TabMainControl.SelectedTabPage = tpGrid
                TabMainControl.SelectedPageIndex = TAB_PAGE_GRID
            Case QueryPanelTypeEnum.QueryStaticReportGraph2D
                TabMainControl.SelectedTabPage = tpGraph2D
                TabMainControl.SelectedPageIndex = TAB_PAGE_GRAPH2D
        End Select

        ' Only the table is queried here. When it raises ExecutionCompleted, the graph is built
        ' from its result.
        Me.CubePlayerResultsTableSource.ExecuteQuery(mvarPanel)
        SetCaption()
    End Sub

    Public Overridable Sub ShowGrid()
        TabMainControl.SelectedPageIndex = TAB_PAGE_GRID
        ' The title is reset first so that an early exit in SetCaption leaves the plain name and
        ' not an old graph caption.
        SHTitle.Text = mvarPanel.ItemName
        SetCaption()
    End Sub

    Public Overridable Sub ShowGraph2D()
        ' The page switches even when there is no data. The chart is built only for a result with
        ' at least one column hierarchy and a non-empty data array.
        TabMainControl.SelectedPageIndex = TAB_PAGE_GRAPH2D

        If Me.CubePlayerResultsTableSource Is Nothing Then
            Exit Sub
        End If

        If Me.CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Exit Sub
        If Me.CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If Me.CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If Me.CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If Me.CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        If QueryStaticReportPanel.QueryStaticReportType = QueryPanelTypeEnum.QueryStaticReportGraph2D Then
            If QueryStaticReportPanel IsNot Nothing Then
                ' The panel supplies the graph style settings.
                Dim myGraphSource As IQueryGraphStyle = QueryStaticReportPanel
                Me.CubePlayerResultsGraph2DSource.IQueryGraphStyle = myGraphSource
            End If
            ' The graph reads the table source's result, so the table must have executed first.
            Me.CubePlayerResultsGraph2DSource.ExecuteQuery(Me.CubePlayerResultsTableSource)
            SHTitle.Text = mvarPanel.ItemName & " - " & Me.CubePlayerResultsGraph2DSource.Caption
        End If
        SetCaption()
    End Sub

#End Region

    ' Let show that we got a Header Click on the main Cube Query 
    Protected Overridable Sub OnHeaderClick(ByRef Sender As Object, ByVal e As SuperHeaderClickEventArgs) Handles MyBase.HeaderClick
        RaiseEvent PropertyChanged(Me, PropertyEnum.QueryHeaderClick, -1, Nothing)
    End Sub

    ' Let show that we got a Header Double Click on the main Cube Query 
    Protected Overridable Sub OnHeaderDoubleClick(ByRef Sender As Object, ByVal e As SuperHeaderClickEventArgs) Handles MyBase.HeaderDoubleClick
        RaiseEvent PropertyChanged(Me, PropertyEnum.QueryHeaderDoubleClick, -1, Nothing)
    End Sub

#Region " Subordinate Object Events "
    ' Let Big Brother know the OK button has been pressed for Atached Panels
    Public Overridable Sub OnPanelChanged(ByVal MyValue As Boolean)
        ' The host gets the same notification as a header click, and MyValue is not passed on.
        RaiseEvent PropertyChanged(Me, PropertyEnum.QueryHeaderClick, -1, Nothing)
    End Sub

    'receives the events from the main grid
    Private Sub OnQueryResultsTableSource(ByRef MySender As CubePlayerStaticReportBaseSource, ByVal MyProperty As CubePlayerStaticReportBaseSource.PropertyEnum, ByRef MyData As Object) Handles QueryTableSource.PropertyChanged
        Select Case MyProperty
            Case CubePlayerStaticReportBaseSource.PropertyEnum.ExecutionCompleted
                ' The graph is built before the event is forwarded, so the host sees the chart
                ' already filled.
                If QueryStaticReportPanel.QueryStaticReportType = QueryPanelTypeEnum.QueryStaticReportGraph2D Then
                    ShowGraph2D()
                End If
        End Select

        'raises the event that the property of the layout style has been changed
        Dim RaiseEvent2 As PropertyChangeHandler = PropertyChangedEvent

        If Not RaiseEvent2 Is Nothing Then
            'if there is something to receive the event, raise it
            RaiseEvent2(MySender, PropertyEnum.QueryTableSource, MyProperty, MyData)
        End If

    End Sub


    'receives the events from the Graph 2D 
    Private Sub OnQueryResultsGraph2DSource(ByRef MySender As CubePlayerStaticReportBaseSource, ByVal MyProperty As CubePlayerStaticReportBaseSource.PropertyEnum, ByRef MyData As Object) Handles QueryGraph2DSource.PropertyChanged

        Select Case MyProperty
            Case CubePlayerStaticReportBaseSource.PropertyEnum.Graph2DMeasureChanged
                ' Setting the title first keeps the graph caption in it even when SetCaption exits
                ' early.
                SHTitle.Text = mvarPanel.ItemName & " - " & Me.CubePlayerResultsGraph2DSource.Caption
                SetCaption()
        End Select

        'raises the event that the property of the layout style has been changed
        Dim RaiseEvent2 As PropertyChangeHandler = PropertyChangedEvent

        If Not RaiseEvent2 Is Nothing Then
            'if there is something to receive the event, raise it
            RaiseEvent2(MySender, PropertyEnum.QueryGraphSource, MyProperty, MyData)
        End If

    End Sub
#End Region

#Region " Local Events and Update Methods "
    ' Resets the header image (icon) for the graph 2D etc
    Protected Overrides Sub OnTabMainControlSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If mvarFirstPass = True Then Exit Sub
        Me.SetHeaderImage()
    End Sub
#End Region

#Region " Localisation Routines "
    Public Overridable Sub ResetLocalization() Implements ILocalization.ResetLocalization
        If QueryTableSource IsNot Nothing Then
            QueryTableSource.SelectedLanguage = Me.SelectedLanguage
        End If

        If QueryGraph2DSource IsNot Nothing Then
            QueryGraph2DSource.SelectedLanguage = Me.SelectedLanguage
        End If
    End Sub

    Protected mvarSelectedLanguage As LanguageEnum = LanguageEnum.Neutral
    Public Overridable Property SelectedLanguage() As LanguageEnum Implements ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As LanguageEnum)
            ' Setting the same value does nothing, so the children are not refreshed. Setting
            ' Neutral at the start is a no-op.
            If mvarSelectedLanguage = value Then Exit Property

            mvarSelectedLanguage = value

            ' Get initialised
            If mvarCulture Is Nothing Then
                mvarCulture = Globalization.CultureInfo.CurrentCulture
            End If

            ' Any language not listed keeps the previous culture, or the current culture the first
            ' time.
            Select Case mvarSelectedLanguage
                Case LanguageEnum.Neutral
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                Case LanguageEnum.Croatian
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                Case LanguageEnum.French
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                Case LanguageEnum.German
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                Case LanguageEnum.Spanish
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
            End Select

            Me.ResetLocalization()
        End Set
    End Property
    Protected mvarCulture As Globalization.CultureInfo
#End Region


End Class
End Namespace
