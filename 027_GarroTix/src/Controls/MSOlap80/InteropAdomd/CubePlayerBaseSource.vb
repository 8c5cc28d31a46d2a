' Base for an OLAP cube result control with a title header: it holds the current MDX command, cell
' set, cube, display mode, query histories, server parameters and tooltip settings, and builds the
' popup menu entries for drilling, filtering, isolating and organizing members. Nearly every
' query, parse, display and menu action is an empty Overridable hook for derived controls to fill
' in. The base itself only stores property values, creates menu items and their images, picks a
' display routine from the display mode, strips menu Click handlers and forwards header clicks.
' Notifications go through OnPropertyChanged as a PropertyEnum value plus optional data.
' PreparePopupMenu must run before PreparePopupMenuImages, because the latter sets images on the
' items the former creates.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80
Imports System.Globalization
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.ControlBase.ControlBaseGlobals
Imports GarroTix.Common

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerBaseSource
    Inherits SuperHeaderControl
    Implements Constants.ILocalization

    ''' <summary>
    ''' Notification kinds passed to OnPropertyChanged. A member without an initializer takes the
    ''' previous member's value plus one, so AnalysisQuery is 0 and HeaderClick 18. Many later names
    ''' are set equal to earlier ones, so one number can carry several names: a Select Case cannot
    ''' tell those names apart, and ToString on a shared value may return any of them.
    ''' </summary>
    Public Enum PropertyEnum As Integer
        AnalysisQuery
        ExecutingQuery
        PreparingGridInfo
        DisplayingCellset
        PreparingDataArray
        PreparingGraphData
        ErrorPreparingGraphData
        ErrorPreparingDataArray
        ExecutionCompleted
        ExecutionInCompleted
        InternalQuery
        InternalQuery1
        ErrorQuery
        DisplayModeChanged
        ResultsModeChanging
        ResultsModeChanged
        Graph2DMeasureChanged
        CreateNewDocument
        HeaderClick
        Properties
        TableInfo
        Graph2DInfo
        StatusInfo
        CellInfo
        PageSetup
        PrintPrint
        ExportPDF
        ExportExcel
        SortStarted
        SortCompleted
        CopySpecial
        ExceptionsHigh
        ExceptionsMiddle
        ExceptionsLow
        ExceptionsAll
        Exceptions
        CubeChanged
        ExecuteExternally
        ExecuteExternallyExceptions
        ExecuteSwapAxis
        RunAction
        PasteMember
        PasteMemberComplete
        PasteMemberRow
        PasteMemberColumn
        PasteMemberFilter
        Graph2DTypeChanged
        ClearGraph
        CancelQuery
        CancellingQuery
        AsyncQueryExecutionCompleted
        ExceptionsNewAdded
        InternalQuery2
        DrillThrough
        HeaderDoubleClick
        ' Further names that this project's files use.
        RelationalColumns
        ExecuteBegin
        ExecuteEnd
        ExecuteSuccess
        ExecuteError
        ExecuteCancel
        CBPClear
        CBPRefresh
        ''' <summary>
        ''' CBPRefresh is 62, so the explicit 64 leaves 63 unnamed; counting resumes with
        ''' CBPEndGetData at 65 and runs up to ReleasedQueryMode at 114.
        ''' </summary>
        CBPStartGetData = 64
        CBPEndGetData
        Notes
        Caption
        Grid_ItemChanged
        Grid_SortGrid
        Grid_LoadLayout
        Grid_SaveLayout
        GraphStyle
        GraphQueryExecuting
        GraphQueryExecuted
        All
        CP_PROP_IS_NORMALPLUSSUBTOTAL_VIEW
        CP_PROP_QUERY_RESULTS_MODE
        GraphType
        ObavestiStatusniBar
        BeforeCancelQuery
        ExecuteQueryCancel
        ExecuteQuery
        QueryChanged
        ErrorInformation
        QueryStopped
        ecpQueryHistory
        ChangeAxe
        QueryStatisticsNewResults
        QueryStatisticsError
        QueryStatisticsNoResults
        OpenActionAction
        ADMS_EVENT_SORT_START
        ADMS_EVENT_SORT_END
        Designer_Exceptions
        Designer
        CheckedCellset
        BeginUpdate
        Exception
        EndUpdate_Intermediate
        Clear_GridPainting_Status
        AddToQueryHistory
        ResetAndHideCompareTo
        ExecuteQueryScalar
        SaveGridLayout
        ExecuteQueryHistory
        MenuPasteMember
        VPGridClear
        QueryTableResult
        PrepareMeasureStyle
        Repaint
        CurrentDisplayMode
        PrepareDataComboZoom
        VPGridResize
        ReleasedQueryMode
        ' Isolate All with one band only: that band's own command, whose editor the windows open.
        IsolateMax = ExceptionMdx
        IsolateMiddle = IsolateMiddleExceptionCommand
        IsolateMin = IsolateMinExceptionCommand
        IsolateAll = 118
        Copy
        QueryTableResultsMode
        NormalPlusSubTotalChange
        ''' <summary>
        ''' Inserting a member anywhere between IsolateAll and here moves ExceptionMdx and the two
        ''' commands after it, and with them every name set equal to them, such as IsolateMax,
        ''' CreateExceptionHi and ShortcutActionDrill.
        ''' </summary>
        ExceptionMdx
        IsolateMinExceptionCommand
        IsolateMiddleExceptionCommand
        ExceptionColor
        None
        GoBackExec
        InternalQuerySelect
        GoBackAdd
        PropertyMiniGraphCalculatingValues
        ProgressStatusMessage
        ' Names the application's result and designer windows answer.
        ' Those of the table's exceptions, Run action, title header and selection statistics are the
        ' names it raises, by value; the member after each keeps its own number.
        AfterBeginQueryGraph2DSource
        ''' <summary>
        ''' AfterBeginQueryGraph2DSource follows ProgressStatusMessage (131) as 132, so this is 133;
        ''' the run continues to BeginSorting at 145.
        ''' </summary>
        AfterCancelQueryGraph2DResults
        AfterCancelQueryGraph2DSource
        AfterCancelQueryResultsTable
        AfterCancelQueryTableResults
        AfterCancelQueryTableSource
        AfterEndPrepareGraph2DArray
        AfterEndQueryResultsTable
        BeforeBeginPrepareDataArray
        BeforeBeginPrepareGraph2DArray
        BeforeBeginPrepareGridInfo
        BeforeBeginQueryResultsTable
        BeginExecute
        BeginSorting
        ''' <summary>
        ''' These four take the values of IsolateAll, ExceptionMdx, IsolateMinExceptionCommand and
        ''' IsolateMiddleExceptionCommand (118, 122, 123, 124), so they match the Isolate and
        ''' ShortcutAction names that hold the same numbers.
        ''' </summary>
        CreateExceptionDashboard = IsolateAll
        CreateExceptionHi = ExceptionMdx
        CreateExceptionLo = IsolateMinExceptionCommand
        CreateExceptionMiMa = IsolateMiddleExceptionCommand
        ''' <summary>
        ''' It needs an explicit number because an alias does not advance the count: without 150 it
        ''' would follow CreateExceptionMiMa (124) as 125, the value of ExceptionColor. This leaves
        ''' 146 to 149 unnamed.
        ''' </summary>
        CreateMeasureQueryEditor = 150
        CreateSetQueryEditor
        CubePlayerSortingOnColumnFinished
        CubePlayerSortingOnColumnStarted
        EndEvaluation
        EndSorting
        InitialiseHeaderPopup = HeaderClick
        OnAction = OpenActionAction
        ''' <summary>
        ''' The same reasoning applies here: after OnAction, which is OpenActionAction's 91, this
        ''' would have been 92, the value of ADMS_EVENT_SORT_START. 156 and 157 stay unnamed.
        ''' </summary>
        OnCellValueChanged = 158
        OnDisplayAtWorkspaceExplorerFinished
        OnDisplayAtWorkspaceExplorerStart
        OnExecuteQueryCancel = 163
        OnExecuteQueryCancelled
        OnExecuteQueryCancelling
        OnExecuteQueryFinished
        OnExecuteQueryStartingOnServer
        OnFillTreeGridHierarchiesByLevelFinished
        OnGetCellValue = CellInfo
        ''' <summary>
        ''' Without 171 this would follow OnGetCellValue (CellInfo, 23) as 24, the value of
        ''' PageSetup. OnExecuteQueryCancel above is fixed at 163 for the same reason.
        ''' </summary>
        OnHistoryAddedRemoveRedo = 171
        OnHistoryAddedStarting
        OnPrepareDataArrayFinished
        OnPrepareGraphDataFinished
        OnPrepareGridInfoFinished
        OnSetPanelStatus
        OnSortingOnColumnCanceled
        OnSortingOnColumnFinished
        OnSortingOnColumnStarted
        OnSortingOnColumnsCanceled
        OnSortingOnColumnsFinished
        OnSortingOnColumnsStarted
        OnStatusbarSetCellValues = CellInfo
        ''' <summary>
        ''' OnStatusbarSetCellValues is CellInfo's 23, the same as OnGetCellValue, so without 184
        ''' this would be 24. 183 stays unnamed.
        ''' </summary>
        RefreshQueryDimensionListProperty = 184
        ''' <summary>
        ''' The ShortcutAction names interleave aliases (122, 123, 124, 91, 118, 18 for
        ''' ShortcutMenu) with fixed numbers 187, 189, 191 and 194, so each fixed one avoids the
        ''' value the preceding alias would otherwise pass on.
        ''' </summary>
        ShortcutActionDrill = ExceptionMdx
        ShortcutActionEditException = 187
        ShortcutActionLow = IsolateMinExceptionCommand
        ShortcutActionMax = 189
        ShortcutActionMiddle = IsolateMiddleExceptionCommand
        ShortcutActionMin = 191
        ShortcutActionNavigationType = OpenActionAction
        ShortcutActionShowAll = IsolateAll
        ShortcutActionSummary = 194
        ShortcutMenu = HeaderClick
        ' The names the result and designer windows take for the events the table raises: the start of
        ' a run, the result shown (once a display), its error and the result handed on.
        OnExecuteQueryStart = ExecuteQuery
        BeforeBeginQueryTableSource = ExecuteQuery
        OnExecuteQueryFinishedOnServer = CurrentDisplayMode
        AfterBeginQueryTableSource = CurrentDisplayMode
        OnExecuteQueryFinishedWithError = ErrorQuery
        AfterBeginQueryResultsTable = ErrorQuery
        ReportToProgressBar = QueryTableResult
        OnSetPanelProgress = QueryTableResult
        ' The entry a shown result adds to the query's history.
        OnHistoryAdded = GoBackExec
        ' A results mode the table has just changed to: the windows show which one is on.
        OnFillTreeGridHierarchiesByLevelStarting = CP_PROP_QUERY_RESULTS_MODE
        ''' <summary>
        ''' This and OnFillTreeGridHierarchiesByLevelStarting are both 77, the value of
        ''' CP_PROP_QUERY_RESULTS_MODE; OnHistoryAdded above is GoBackExec's 127.
        ''' </summary>
        TableSourceCheckingModeChanged = CP_PROP_QUERY_RESULTS_MODE
        ' A drill-through chosen on a cell: the windows run the action.
        OnDrillThrough = DrillThrough
        ''' <summary>
        ''' Both drill-through names are 53; Rebind below is Repaint's 110 and Graph2D is
        ''' Graph2DMeasureChanged's 16.
        ''' </summary>
        ShortcutActionDrillThrough = DrillThrough
        ' The grid just filled with a new result: a dashboard's graph panel draws its graph from it.
        Rebind = Repaint
        ' The graph's measure menus raise this once a measure is chosen.
        Graph2D = Graph2DMeasureChanged
    End Enum

    ''' <summary>
    ''' Its shape matches OnPropertyChanged's pair of property and data, plus the sending control.
    ''' Both sender and data are ByRef, so a handler can replace the object the caller holds.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

#Region "Variables"
#Region "Public Declarations"

    Protected mvarShowHeaders As Boolean
    ''' <summary>
    ''' This is a cached flag: ShowToolTip's getter overwrites it from the hosting main form when
    ''' one is found.
    ''' </summary>
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean

    Protected mvarQueryInternalBase As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory
    Protected mvarMdxCommand As String
    Protected mvarCurrentCube As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
    Protected mvarDefaultQueryMeasure As QueryContext.QueryMeasure
    ''' <summary>
    ''' This holds the last cell set given to the CellSet property. The setter never stores Nothing,
    ''' so once set it cannot be cleared through that property.
    ''' </summary>
    Protected mvarCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
    ''' <summary>
    ''' This chooses which DisplayCellset routine DisplayCellSet calls.
    ''' </summary>
    Protected mvarDisplayMode As QueryContext.DisplayModeEnum
    ''' <summary>
    ''' It starts at 0 and is exposed read-only through QueryExecutionTime, so only derived code can
    ''' change it.
    ''' </summary>
    Protected mvarQueryExecutionTime As Double

    Protected mvarIQueryStatistics As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryStatistics
    Protected mvarIQueryDisplayMode As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryDisplayMode
    Protected mvarQueryHistories As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories
    Protected mvarServerParameters As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Parameters
    Protected mvarTooltip As GarroTix.Common.Tooltips
    ''' <summary>
    ''' These fields are WithEvents, so assigning a new item to one moves any Handles clause in this
    ''' class onto the new item and off the old one.
    ''' </summary>
    Protected Friend WithEvents menuInternalDrillDownMember As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuInternalDrillDownLevel As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuInternalDrillDownSet As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuInternalDrillUpMember As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuInternalDrillUpSet As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillDownCell As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillDownSet As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillDownLevel As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillDownLevelExtended As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillDownMember As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillDownMemberExtended As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillUpCell As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillUpSet As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillUpMember As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDrillThrough As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuRunAction As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDiscardEmptyRows As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuDiscardEmptyColumns As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuAllowDistinctMembers As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuMeasuresInColumns As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuMeasuresInRows As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuFilter As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuIsolate As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuCopySpecial As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuCreateMeasure As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuTableChangeAxis As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuAddRemoveMembers As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuOrganizeMembers As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuOrganize As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuMemberProperties As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuOrganizeDimensions As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuCopyAndPaste As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuAddDimension As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuAddLevel As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuTableFilters As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuAddFilter As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuRemoveFilter As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuReplaceFilter As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents menuPushToFilter As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' It is private, so derived classes reach it only through AllowCopySpecial.
    ''' </summary>
    Private mvarAllowCopySpecial As Boolean

#End Region
#End Region


    Public Sub New()
        MyBase.New()
        ' The language is set before InitializeComponent, so anything that reads SelectedLanguage
        ' during component setup already sees English.
        mvarSelectedLanguage = Constants.LanguageEnum.UseEnglish
        'This call is required by the Component Designer.
        InitializeComponent()
        ' With Table_B, DisplayCellSet uses DisplayCellsetPartial until the mode is changed.
        mvarDisplayMode = DisplayModeEnum.Table_B
        mvarQueryExecutionTime = 0


    End Sub

    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal MyValue As Boolean)
            ' Only a real change calls Recalculate(True); assigning the current value does
            ' nothing.
            If mvarShowHeaders <> MyValue Then
                mvarShowHeaders = MyValue
                Recalculate(True)
            End If
        End Set
    End Property

    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal MyValue As Boolean)
            mvarShowMenu = MyValue
        End Set
    End Property

    Public Overridable Property ShowToolTip() As Boolean
        Get
            Dim mfrm As GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
            If Not Me.TopLevelControl Is Nothing Then
                ' BaseType Is GetType(MainFormBase) matches only a form whose direct base class is
                ' MainFormBase. A plain MainFormBase, or a form derived from it through another
                ' class, keeps the stored value.
                If Me.TopLevelControl.GetType.BaseType Is GetType(GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase) Then
                    mfrm = DirectCast(Me.TopLevelControl, GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase)
                    ' The form's setting overwrites the field, so a value assigned through the
                    ' setter lasts only until the next read under such a form.
                    mvarShowTooltip = mfrm.ShowToolTip
                End If
            End If
            Return mvarShowTooltip
        End Get
        Set(ByVal MyValue As Boolean)
            mvarShowTooltip = MyValue
        End Set
    End Property


    Overridable ReadOnly Property SuperHeader() As SuperHeader
        Get
            Return SHTitle
        End Get
    End Property

    ''' <summary>
    ''' The text is kept only on the title header, so it reflects any change made to SHTitle
    ''' directly.
    ''' </summary>
    Overridable Property Caption() As String
        Get
            Return SHTitle.Text
        End Get
        Set(ByVal MyValue As String)
            SHTitle.Text = MyValue
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Overridable Property DisplayMode() As DisplayModeEnum
        Get
            Return mvarDisplayMode
        End Get
        Set(ByVal MyValue As DisplayModeEnum)
            ' This only stores the mode; nothing is redrawn until DisplayCellSet runs, and that
            ' reads mvarDisplayMode at the moment it runs.
            If mvarDisplayMode <> MyValue Then
                mvarDisplayMode = MyValue
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Overridable Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
        Set(ByVal MyValue As String)
            mvarMdxCommand = MyValue
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Overridable Property CellSet(Optional ByVal IsInternalQuery As Boolean = False, Optional ByVal MyQueryMeasures As QueryContext.QueryMeasures = Nothing, Optional ByVal MyExecutionTime As Double = -1) As Microsoft.AnalysisServices.AdomdClient.CellSet
        Get
            Return mvarCellSet
        End Get
        Set(ByVal myValue As Microsoft.AnalysisServices.AdomdClient.CellSet)
            ' A Nothing value is ignored and the previous cell set is kept.
            If myValue Is Nothing Then Exit Property
            mvarCellSet = myValue
        End Set
    End Property

    Overridable Property AllowCopySpecial() As Boolean
        Get
            Return mvarAllowCopySpecial
        End Get
        Set(ByVal MyValue As Boolean)
            mvarAllowCopySpecial = MyValue
        End Set
    End Property

    Overridable ReadOnly Property ServerParameters() As Parameters
        Get
            ' The object is created on first read, so every later read returns the same Parameters
            ' instance unless derived code replaces the field.
            If mvarServerParameters Is Nothing Then
                mvarServerParameters = New Parameters
            End If
            Return mvarServerParameters
        End Get
    End Property

    Overridable ReadOnly Property QueryExecutionTime() As Double
        Get
            Return mvarQueryExecutionTime
        End Get
    End Property
    ''' <summary>
    ''' The public ExecuteQuery overloads are keyed by query source (designer, editor, history,
    ''' dashboard panel, parameter), with an optional cell set, asynchronous query object,
    ''' parameters or MDX text. Every body here is empty, so a call does nothing unless a derived
    ''' control overrides the matching overload.
    ''' </summary>
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryDesigner)


    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryEditor)


    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryEditor, ByRef MyCellSet As CellSet)


    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryEditor, ByRef MyCellSet As CellSet, ByRef MyCPAsynQuery As CPAsynQuery)


    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryEditor, ByRef MyCellSet As CellSet, ByRef MyAdomdParameters As Parameters)


    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryHistory)


    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryDashBoardPanel)


    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryDashBoardPanel, ByVal MyMdxcommand As String)


    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryParameter)

    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryDesigner, ByVal MyMdxcommand As String)


    End Sub
    Overridable Sub ExecuteQuery(ByRef MyMdxItem As QueryEditor, ByVal MyMdxcommand As String)


    End Sub
    Overridable Sub AddDimension(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Friend Overridable Sub OnRefresh()


    End Sub
    Overridable Sub OnReExecute(Optional ByVal MyMdxCommand As String = "")


    End Sub

    ''' <summary>
    ''' These protected variants take a cell set, parameters or query measures directly instead of a
    ''' query source; they are empty in the base.
    ''' </summary>
    Protected Overridable Sub ExecuteQuery()


    End Sub
    Protected Overridable Sub ExecuteQuery(ByRef MyCellSet As CellSet, Optional ByRef MyCPAsynQuery As CPAsynQuery = Nothing)


    End Sub

    Protected Overridable Sub ExecuteQuery(ByRef MyCellSet As CellSet, ByRef MyAdomdParameters As Parameters)


    End Sub

    Protected Overridable Sub ExecuteQuery(ByRef MyQueryMeasures As QueryContext.QueryMeasures)


    End Sub

    ''' <summary>
    ''' Each ParseQuery overload has the same argument list as one of the ExecuteQuery overloads;
    ''' all of them are empty here.
    ''' </summary>
    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryDesigner, ByVal MyMdxcommand As String)


    End Sub

    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryEditor, ByVal MyMdxcommand As String)


    End Sub

    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryDesigner)


    End Sub


    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryEditor, ByRef MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet)


    End Sub
    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryEditor, ByRef MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet, ByRef MyAdomdParameters As Parameters)


    End Sub
    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryEditor)


    End Sub

    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryHistory)


    End Sub


    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryParameter)


    End Sub

    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryDashBoardPanel)


    End Sub

    Protected Overridable Sub ParseQuery(ByRef MyMdxItem As QueryDashBoardPanel, ByVal MyMdxcommand As String)


    End Sub

    Friend Overridable Sub PreparePopupMenuImages()
        Try
            ' Both image lists must exist and hold at least one image; otherwise the method
            ' returns and no menu item gets an image.
            If ImageList16Olap Is Nothing Then Exit Sub
            If ImageList16Olap.Images.Count <= 0 Then Exit Sub
            If ImageList16 Is Nothing Then Exit Sub
            If ImageList16.Images.Count <= 0 Then Exit Sub
            ' These are fixed positions in ImageList16. A list shorter than the largest index used
            ' (191) throws, and the catch ends the method with the images set so far kept. The
            ' menu fields must already hold items from PreparePopupMenu, or the first assignment
            ' fails the same way.
            menuFilter.Image = ImageList16.Images(51)
            menuIsolate.Image = ImageList16.Images(162)
            menuCopySpecial.Image = ImageList16.Images(24)
            menuCreateMeasure.Image = ImageList16.Images(144)
            menuPushToFilter.Image = ImageList16.Images(11)
            menuAddRemoveMembers.Image = ImageList16.Images(126)
            menuAddDimension.Image = ImageList16.Images(125)
            menuOrganizeMembers.Image = ImageList16.Images(191)
            'ImageList16Olap - images for add and remove filter
            menuAddFilter.Image = ImageList16Olap.Images(58)
            menuRemoveFilter.Image = ImageList16Olap.Images(59)
        Catch ex As Exception

        End Try
    End Sub

    Friend Overridable Sub PreparePopupMenu()
        ' Any exception ends construction silently. Fields not yet reached keep their previous
        ' items, or Nothing on the first call.
        Try


            ' Every call builds new items. Because the fields are WithEvents, items such as
            ' menuInternalDrillUpMember and menuDrillDownCell get their Click handlers from
            ' Handles clauses immediately. menuInternalDrillDownMember and the drill-down set and
            ' level items have no Handles clause in this class, so they need handlers added
            ' elsewhere.
            menuInternalDrillDownMember = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_DOWN_MEMBER)
            menuInternalDrillDownLevel = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_DOWN_LEVEL)
            menuInternalDrillDownSet = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_DOWN_SET)
            menuInternalDrillUpMember = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_UP_MEMBER)
            menuInternalDrillUpSet = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_UP_SET)

            menuDrillDownCell = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_CELL)
            menuDrillDownSet = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_SET)
            menuDrillDownLevel = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_LEVEL)
            menuDrillDownLevelExtended = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_LEVEL_EXTENDED)
            menuDrillDownMember = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MEMBER)
            menuDrillDownMemberExtended = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MEMBER_EXTENDED)
            menuDrillUpCell = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_CELL)
            menuDrillUpSet = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_SET)
            menuDrillUpMember = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MEMBER)
            ' These captions are literal English text, so they stay the same whatever culture the
            ' resource strings above resolve for.
            menuAllowDistinctMembers = New ToolStripMenuItem("Allow distinct members")
            menuDiscardEmptyRows = New ToolStripMenuItem("Discard empty rows")
            menuDiscardEmptyColumns = New ToolStripMenuItem("Discard empty columns")
            menuMeasuresInColumns = New ToolStripMenuItem("Measures in columns")
            menuMeasuresInRows = New ToolStripMenuItem("Measures in rows")

            menuFilter = New ToolStripMenuItem("Remove")
            menuIsolate = New ToolStripMenuItem("Isolate")
            menuCopySpecial = New ToolStripMenuItem("Copy Member")
            menuCreateMeasure = New ToolStripMenuItem("Create calculated measure...")
            menuPushToFilter = New ToolStripMenuItem("PushToFilter...")
            menuAddRemoveMembers = New ToolStripMenuItem("Add/Remove Members")
            menuAddDimension = New ToolStripMenuItem("Add Cube Dimensions")
            menuTableFilters = New ToolStripMenuItem("Filters")
            menuAddFilter = New ToolStripMenuItem("Add Filter")
            menuRemoveFilter = New ToolStripMenuItem("Remove Filter")
            menuReplaceFilter = New ToolStripMenuItem("Replace Filter")
            menuOrganizeMembers = New ToolStripMenuItem("Organize Members...")
            menuOrganize = New ToolStripMenuItem("Organize")
            menuCopyAndPaste = New ToolStripMenuItem("Copy And Paste")
            menuOrganizeDimensions = New ToolStripMenuItem("Organize Dimensions")
            menuMemberProperties = New ToolStripMenuItem("Menu Properties General")
            menuAddLevel = New ToolStripMenuItem("Add Level")

            ' These three are created but hidden, so they appear only if other code sets Visible.
            menuAddLevel.Visible = False
            menuDrillDownLevelExtended.Visible = False
            menuDrillDownMemberExtended.Visible = False
            ' The literal caption set above is replaced here by the resource string.
            menuPushToFilter.Text = My.Resources.CubePlayerLocalization.Z0006_PUSH_TO_FILTER

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This is empty in the base; MyCheckExceptionsDefined defaults to False.
    ''' </summary>
    Protected Overridable Sub ExecuteInternalQuery(ByVal MyMdxCommand As String, Optional ByVal MyCheckExceptionsDefined As Boolean = False)

    End Sub

    Protected Overridable Sub ExecuteHistoryQuery(ByVal MyMdxCommand As String)

    End Sub

    ''' <summary>
    ''' It returns False here; a derived control that can reach a server overrides it.
    ''' </summary>
    Protected Overridable Function IsConnected() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' An override builds the actual connection string.
    ''' </summary>
    Protected Overridable Function SetCurrentDatabaseConnectString() As String
        Return ""
    End Function


    Protected Overridable Sub DisplayCellSet(Optional ByVal IsInternalQuery As Boolean = False)
        ' A mode value other than the three listed falls through every Case and nothing is
        ' displayed. DisplayCellsetFast is never chosen here, and every branch leaves
        ' IsHistoryQuery at False.
        Select Case mvarDisplayMode
            Case DisplayModeEnum.Table_A
                DisplayCellsetSimple(IsInternalQuery)
            Case DisplayModeEnum.Table_B
                DisplayCellsetPartial(IsInternalQuery)
            Case DisplayModeEnum.Table_C
                DisplayCellsetFull(IsInternalQuery)
        End Select
    End Sub

    Protected Overridable Sub DisplayCellsetFast(Optional ByVal IsInternalQuery As Boolean = False, Optional ByVal IsHistoryQuery As Boolean = False)


    End Sub
    Protected Overridable Sub DisplayCellsetSimple(Optional ByVal IsInternalQuery As Boolean = False, Optional ByVal IsHistoryQuery As Boolean = False)


    End Sub

    Protected Overridable Sub DisplayCellsetPartial(Optional ByVal IsInternalQuery As Boolean = False, Optional ByVal IsHistoryQuery As Boolean = False)


    End Sub

    Protected Overridable Sub DisplayCellsetFull(Optional ByVal IsInternalQuery As Boolean = False, Optional ByVal IsHistoryQuery As Boolean = False)


    End Sub


#Region "Menu HandleEvents "
    ''' <summary>
    ''' Every handler in this region is empty. Those with a Handles clause run when their WithEvents
    ''' item is clicked; the others run only once code attaches them.
    ''' </summary>
    Protected Overridable Sub OnMenuInternalDrillDownMember(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Protected Overridable Sub OnMenuInternalDrillDownLevel(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Protected Overridable Sub OnMenuInternalDrillDownSet(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub
    ''' <summary>
    ''' Because it is bound by Handles, this runs for whichever item menuInternalDrillUpMember holds
    ''' at the time of the click.
    ''' </summary>
    Protected Overridable Sub OnMenuInternalDrillUpMember(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuInternalDrillUpMember.Click


    End Sub
    Protected Overridable Sub OnMenuInternalDrillUpSet(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuInternalDrillUpSet.Click


    End Sub
    Protected Overridable Sub DrillDownOnCell(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDrillDownCell.Click


    End Sub
    Protected Overridable Sub DrillUpOnCell(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDrillUpCell.Click


    End Sub
    Protected Overridable Sub DrillDownSetMenuClicked(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillDownLevelMenuClicked(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillDownLevelExtendedMenuClicked(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillDownMemberMenuClicked(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Protected Overridable Sub DrillDownSetMoreOptions(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillDownLevelMoreOptions(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillDownLevelExtendedMoreOptions(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillDownMemberMoreOptions(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillDownMemberExtendedMoreOptions(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillDownMemberExtendedMenuClicked(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillUpSetMenuClicked(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Protected Overridable Sub DrillUpMemberMenuClicked(ByVal sender As Object, ByVal e As EventArgs)


    End Sub
    Protected Overridable Sub DrillUpSetMoreOptions(ByVal sender As Object, ByVal e As EventArgs)


    End Sub

    Protected Overridable Sub DrillUpMemberMoreOptions(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    Protected Overridable Sub OnFilterMember(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub
    Protected Overridable Sub OnIsolateMember(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub
    Protected Overridable Sub OnCopySpecial(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub
    Protected Overridable Sub OnMenuCreateMeasure(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Public Overridable Sub OnFilterMemberMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub
    Public Overridable Sub OnIsolateMemberMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

#End Region
    ''' <summary>
    ''' Every notification in this class ends here, and the base does nothing with it, so an
    ''' override must handle each PropertyEnum value it needs. MyData is ByRef, so an override can
    ''' replace the caller's object; it may also be Nothing.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As PropertyEnum, ByRef MyData As Object)


    End Sub

    ''' <summary>
    ''' A notification without data: the callers that pass only the property.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal MyProperty As PropertyEnum)
        OnPropertyChanged(MyProperty, Nothing)
    End Sub

    Overridable Sub OnMenuTableChangeAxis(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuTableChangeAxis.Click


    End Sub

    Overridable Sub OnMenuAddRemoveMembers(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAddRemoveMembers.Click


    End Sub
    Overridable Sub OnMenuOrganizeMembers(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuOrganizeMembers.Click


    End Sub
    ''' <summary>
    ''' These overloads share the Click handler's name but are selected by argument type: a parser
    ''' member, an ADOMD member or a hierarchy. All are empty here.
    ''' </summary>
    Overridable Sub OnMenuOrganizeMembers(ByRef MyMember As QueryContext.QueryTableParserMember)


    End Sub
    Overridable Sub OnMenuOrganizeMembers(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member)


    End Sub
    Overridable Sub OnMenuOrganizeMembers(ByRef MyHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)

    End Sub
    Overridable Sub OnMenuAllowDistinctMembers(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAllowDistinctMembers.Click


    End Sub
    Overridable Sub OnMenuDiscardEmptyColumns(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDiscardEmptyColumns.Click


    End Sub
    Overridable Sub OnMenuDiscardEmptyRows(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDiscardEmptyRows.Click


    End Sub


    Overridable Sub OnMenuMeasuresInColumns(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuMeasuresInColumns.Click


    End Sub
    Overridable Sub OnMenuMeasuresInRows(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuMeasuresInRows.Click


    End Sub

    Overridable Sub OnMenuPushToFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuPushToFilter.Click


    End Sub


    Private Sub RemoveHandlersForMenu()
        Try
            If Me.PopupMenu Is Nothing Then Exit Sub
            If Me.PopupMenu.Items.Count > 0 Then
                Dim item As ToolStripItem
                For Each item In PopupMenu.Items
                    ' GetType Is compares exact types, so subclasses of ToolStripMenuItem and
                    ' separators are skipped. A top-level item with no drop-down entries is
                    ' skipped too and keeps its handlers.
                    If item.GetType Is GetType(ToolStripMenuItem) Then
                        If CType(item, ToolStripMenuItem).DropDownItems.Count > 0 Then

                            RemoveHandlersForMenuItem(CType(item, ToolStripMenuItem))
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Child entries are handled before their parent, depth first, so the Click handlers below
    ''' are removed from every entry of the submenu.
    ''' </summary>
    Private Sub RemoveHandlersForMenuItem(ByRef MyMenuItem As ToolStripMenuItem)
        Try

            Dim item As ToolStripItem
            ' The recursion reaches nested submenus at any depth. The loop only reads
            ' DropDownItems, so removing handlers does not disturb the enumeration.
            For Each item In MyMenuItem.DropDownItems
                If item.GetType Is GetType(ToolStripMenuItem) Then
                    RemoveHandlersForMenuItem(CType(item, ToolStripMenuItem))
                End If
            Next

            ' RemoveHandler for a handler that was never attached does nothing, so the same list
            ' can be applied to every entry. Handlers not named here, such as DrillDownOnCell or
            ' OnMenuPushToFilter bound by Handles, stay attached.
            RemoveHandler MyMenuItem.Click, AddressOf OnMenuMeasuresInRows
            RemoveHandler MyMenuItem.Click, AddressOf OnMenuInternalDrillDownMember
            RemoveHandler MyMenuItem.Click, AddressOf OnMenuInternalDrillDownLevel
            RemoveHandler MyMenuItem.Click, AddressOf OnMenuInternalDrillDownSet
            RemoveHandler MyMenuItem.Click, AddressOf DrillDownSetMenuClicked
            RemoveHandler MyMenuItem.Click, AddressOf DrillDownLevelMenuClicked
            RemoveHandler MyMenuItem.Click, AddressOf DrillDownLevelExtendedMenuClicked
            RemoveHandler MyMenuItem.Click, AddressOf DrillDownMemberMenuClicked
            RemoveHandler MyMenuItem.Click, AddressOf DrillDownMemberExtendedMenuClicked
            RemoveHandler MyMenuItem.Click, AddressOf DrillUpSetMenuClicked
            RemoveHandler MyMenuItem.Click, AddressOf DrillUpMemberMenuClicked
            RemoveHandler MyMenuItem.Click, AddressOf OnFilterMember
            RemoveHandler MyMenuItem.Click, AddressOf OnIsolateMember
            RemoveHandler MyMenuItem.Click, AddressOf OnCopySpecial
            RemoveHandler MyMenuItem.Click, AddressOf OnMenuCreateMeasure

        Catch ex As Exception

        End Try


    End Sub

    Private Sub OnHeaderClick(ByRef Sender As Object, ByVal e As GarroTix.Controls.ControlBase.SuperHeaderClickEventArgs) Handles MyBase.HeaderClick
        ' A click on a header without a popup menu is dropped before any notification, so
        ' overrides never receive such a header.
        If e.Header Is Nothing Then Exit Sub
        If e.Header.PopupMenu Is Nothing Then Exit Sub

        ' HeaderClick is 18, the same value as InitialiseHeaderPopup and ShortcutMenu, so an
        ' override testing for any of the three names receives this header as MyData.
        OnPropertyChanged(PropertyEnum.HeaderClick, e.Header)
    End Sub


    Private Sub OnHeaderDoubleClick(ByRef Sender As Object, ByVal e As GarroTix.Controls.ControlBase.SuperHeaderClickEventArgs) Handles MyBase.HeaderDoubleClick
        If e.Header Is Nothing Then Exit Sub
        ' A double-click also requires the header to have a popup menu; HeaderDoubleClick (54)
        ' shares its value with no other name.
        If e.Header.PopupMenu Is Nothing Then Exit Sub

        OnPropertyChanged(PropertyEnum.HeaderDoubleClick, e.Header)
    End Sub


    ''' <summary>
    ''' This handles the base control's BusyClick and is empty, so such a click does nothing unless
    ''' a derived control overrides it.
    ''' </summary>
    Protected Friend Overridable Sub OnBusyClick(ByRef Sender As Object, ByVal e As GarroTix.Controls.ControlBase.SuperHeaderClickEventArgs) Handles MyBase.BusyClick

    End Sub


#Region "ILocalization Implementation"
    ''' <summary>
    ''' It starts as UseEnglish from the constructor and changes only through SelectedLanguage.
    ''' </summary>
    Protected mvarSelectedLanguage As Constants.LanguageEnum
    Protected mvarCulture As CultureInfo

    ''' <summary>
    ''' It is empty in the base, so resetting localization has no effect unless a derived control
    ''' overrides it.
    ''' </summary>
    Public Overridable Sub ResetLocalization() Implements Constants.ILocalization.ResetLocalization

    End Sub
    ''' <summary>
    ''' The setter only stores the value. It neither calls ResetLocalization nor relabels menu items
    ''' already built.
    ''' </summary>
    Public Overridable Property SelectedLanguage() As Constants.LanguageEnum Implements Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As Constants.LanguageEnum)
            mvarSelectedLanguage = value
        End Set
    End Property

#End Region



End Class

End Namespace
