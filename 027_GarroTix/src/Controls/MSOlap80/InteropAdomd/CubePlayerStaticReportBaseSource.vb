' Builds the base grid control for a static OLAP report and fills its QueryStaticResult with
' display, formatting, subtotal, range and graph settings. SetTableExtendedTableProperties first
' copies client-wide options from the parent form's Tag, then lets the key/value table style
' behind IQueryTableStyle override them, and then calls SetTableExtendedTableProperties_Initialize
' and SetTableExtendedProperties_SetRanges in that order. The column-width helpers save widths
' back into the same table style, so later rebuilds can apply them again. The grid and the
' display, parse and render steps are empty overridables that a subclass must supply. Most methods
' expect QueryStaticResult, IQueryTableStyle and GridQueryControl to be non-Nothing; otherwise
' they report the failure in a message box.
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd.MainForm
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Constants
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common
Imports C1.Win.C1FlexGrid
Imports GarroTix.Forms.ControlBase
Imports GarroTix.Controls.ControlBase
Imports GarroTix.MiniGraph
Imports System.Globalization


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportBaseSource
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryStaticResult
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' The values of QueryStaticResult.MeasureAxisPosition: the axis that holds the measures.
    ''' </summary>
    Public Enum MEasureAxisEnum
        OneMeasureOnCol = 0
        OneMeasureOnRow = 1
    End Enum

#Region " Interface Events "
    ''' <summary>
    ''' Kinds of notification passed to OnPropertyChanged and PropertyChangeHandler.
    ''' QueryGraph2DAllMember has the same numeric value as Graph2DMeasureChanged, so code that
    ''' switches on the value cannot tell them apart. A Select Case that names both in separate
    ''' branches only ever runs the first of those branches.
    ''' </summary>
    Public Enum PropertyEnum
        AnalysisQuery
        ExecutingQuery
        PreparingGridInfo
        DisplayingCellset
        PreparingDataArray
        PreparingGraphData
        ErrorQuery
        ExecutionCompleted
        ExecutionInCompleted
        Graph2DMeasureChanged
        ResultsModeChanging
        ResultsModeChanged
        Connect
        SortStarted
        SortCompleted
        StatusInfo
        CellInfo

        HeaderClick
        HeaderDoubleClick
        ' Further names that this project's files use.
        QueryErrors
        GridMode1
        ParseCellSet
        ResultsMode
        StaticResultsModeTable
        CubesGridRefreshed
        Graph2DDataChanged
        MiniGraphDependency
        DisplayMode
        GridResultsMode
        GridControl
        ZoomActual
        DisplayNuance
        PC_Error
        PC_Cursor
        PC_DefaultCursor
        StatusInformation
        WaitForm
        ConnectionChanged
        ' The graph's measure menus raise this once a measure is chosen.
        QueryGraph2DAllMember = Graph2DMeasureChanged
    End Enum
    ''' <summary>
    ''' The sender and the data are passed ByRef. When the caller passes a variable, a handler that
    ''' assigns a new object to MyData replaces the caller's variable.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByRef MySender As CubePlayerStaticReportBaseSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
#End Region

#Region " Constants "
    Protected Const MENU_SEPERATOR As String = "-"
#End Region

#Region " Instance Variables "
    ''' <summary>
    ''' Backing flags for ShowHeaders, ShowToolTip and ShowMenu. The constructor sets all three to
    ''' True.
    ''' </summary>
    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean

    ''' <summary>
    ''' Chooses which DisplayCellset override runs in DisplayCellSet and
    ''' SetTableExtendedProperties_DisplayCellSet. In this class only the constructor sets it, to
    ''' PartialMember. DisplayMode is read-only, so a subclass changes the mode through this field.
    ''' </summary>
    Protected mvarDisplayMode As DisplayModeEnum
    ''' <summary>
    ''' Backing field of the public mvarResultsMode property. The constructor sets it to NoMember
    ''' through that property.
    ''' </summary>
    Protected mmvarResultsMode As GridResultsModeEnum

    ''' <summary>
    ''' The one result object that every settings method writes into. Both QueryStaticResult and
    ''' TableResult expose this same reference, so assigning TableResult changes what every other
    ''' method works on.
    ''' </summary>
    Protected mvarQueryStaticResult As QueryStaticResult

    Protected mvarIQueryBaseObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject
    ''' <summary>
    ''' Key/value store behind IQueryTableStyle. Settings are read with GetValue(Of T)(key) and
    ''' written back with SetValue(key, value), and the stored keys must match the spellings used
    ''' here exactly.
    ''' </summary>
    Protected mvarIQueryTableStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle

    Protected mvarIQueryDisplayMode As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryDisplayMode

    Protected mvarTooltip As GarroTix.Common.Tooltips

#Region " Menu Properties "
    ''' <summary>
    ''' Declared WithEvents so that its Click event reaches OnMenuRefresh, which is empty in this
    ''' class.
    ''' </summary>
    Protected WithEvents MenuRefresh As ToolStripMenuItem
#End Region

#End Region

#Region " Styles "
    ''' <summary>
    ''' In this class only ClearTableStyles touches these cell styles. It clears each one and
    ''' releases the reference.
    ''' </summary>
    Protected mvarQueryTableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle

    Protected mvarQueryTableColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle

    Protected mvarQueryTableExtraRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryTableExtraColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle

    Protected mvarQueryTableDataStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryTableEmptyAreaStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQuerySumsRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQuerySumsBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQuerySumsRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSetRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSetBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSetRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSeriesRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSeriesBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSeriesRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryMaxStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryMinStyle As C1.Win.C1FlexGrid.CellStyle

    Protected mvarQueryAverageRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryAverageBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryAverageRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryRankRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryRankBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryRankRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryDifferenceRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryDifferenceBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryDifferenceRightBottomStyle As C1.Win.C1FlexGrid.CellStyle

    Protected mvarQuerySubTotalStyle As C1.Win.C1FlexGrid.CellStyle

    Protected mvarQueryTableRowHeaderLength As Integer
    Protected mvarQueryTableColumnHeaderLength As Integer

#End Region

    ''' <summary>
    ''' Walks every table cell style in turn, calls Clear on it and sets the field to Nothing.
    ''' Styles that are already Nothing are skipped, so a second call does nothing. All steps share
    ''' one Try, so an exception from any Clear ends the walk quietly and leaves the later styles in
    ''' place.
    ''' </summary>
    Protected Overridable Sub ClearTableStyles()

        Try
            If Not Me.mvarQueryTableRowHeaderStyle Is Nothing Then
                Me.mvarQueryTableRowHeaderStyle.Clear()
                Me.mvarQueryTableRowHeaderStyle = Nothing
            End If

            If Not Me.mvarQueryTableColumnHeaderStyle Is Nothing Then
                Me.mvarQueryTableColumnHeaderStyle.Clear()
                Me.mvarQueryTableColumnHeaderStyle = Nothing
            End If

            If Not Me.mvarQueryTableExtraRowHeaderStyle Is Nothing Then
                Me.mvarQueryTableExtraRowHeaderStyle.Clear()
                Me.mvarQueryTableExtraRowHeaderStyle = Nothing
            End If

            If Not Me.mvarQueryTableExtraColumnHeaderStyle Is Nothing Then
                Me.mvarQueryTableExtraColumnHeaderStyle.Clear()
                Me.mvarQueryTableExtraColumnHeaderStyle = Nothing
            End If

            If Not Me.mvarQueryTableDataStyle Is Nothing Then
                Me.mvarQueryTableDataStyle.Clear()
                Me.mvarQueryTableDataStyle = Nothing
            End If

            If Not Me.mvarQueryTableEmptyAreaStyle Is Nothing Then
                Me.mvarQueryTableEmptyAreaStyle.Clear()
                Me.mvarQueryTableEmptyAreaStyle = Nothing
            End If

            If Not Me.mvarQuerySumsRightStyle Is Nothing Then
                Me.mvarQuerySumsRightStyle.Clear()
                Me.mvarQuerySumsRightStyle = Nothing
            End If

            If Not Me.mvarQuerySumsBottomStyle Is Nothing Then
                Me.mvarQuerySumsBottomStyle.Clear()
                Me.mvarQuerySumsBottomStyle = Nothing
            End If

            If Not Me.mvarQuerySumsRightBottomStyle Is Nothing Then
                Me.mvarQuerySumsRightBottomStyle.Clear()
                Me.mvarQuerySumsRightBottomStyle = Nothing
            End If

            If Not Me.mvarQueryPercentInSetRightStyle Is Nothing Then
                Me.mvarQueryPercentInSetRightStyle.Clear()
                Me.mvarQueryPercentInSetRightStyle = Nothing
            End If

            If Not Me.mvarQueryPercentInSetBottomStyle Is Nothing Then
                Me.mvarQueryPercentInSetBottomStyle.Clear()
                Me.mvarQueryPercentInSetBottomStyle = Nothing
            End If

            If Not Me.mvarQueryPercentInSetRightBottomStyle Is Nothing Then
                Me.mvarQueryPercentInSetRightBottomStyle.Clear()
                Me.mvarQueryPercentInSetRightBottomStyle = Nothing
            End If

            If Not Me.mvarQueryPercentInSeriesRightStyle Is Nothing Then
                Me.mvarQueryPercentInSeriesRightStyle.Clear()
                Me.mvarQueryPercentInSeriesRightStyle = Nothing
            End If

            If Not Me.mvarQueryPercentInSeriesBottomStyle Is Nothing Then
                Me.mvarQueryPercentInSeriesBottomStyle.Clear()
                Me.mvarQueryPercentInSeriesBottomStyle = Nothing
            End If

            If Not Me.mvarQueryPercentInSeriesRightBottomStyle Is Nothing Then
                Me.mvarQueryPercentInSeriesRightBottomStyle.Clear()
                Me.mvarQueryPercentInSeriesRightBottomStyle = Nothing
            End If

            If Not Me.mvarQueryMaxStyle Is Nothing Then
                Me.mvarQueryMaxStyle.Clear()
                Me.mvarQueryMaxStyle = Nothing
            End If

            If Not Me.mvarQueryMinStyle Is Nothing Then
                Me.mvarQueryMinStyle.Clear()
                Me.mvarQueryMinStyle = Nothing
            End If


            If Not Me.mvarQueryAverageRightStyle Is Nothing Then
                Me.mvarQueryAverageRightStyle.Clear()
                Me.mvarQueryAverageRightStyle = Nothing
            End If

            If Not Me.mvarQueryAverageBottomStyle Is Nothing Then
                Me.mvarQueryAverageBottomStyle.Clear()
                Me.mvarQueryAverageBottomStyle = Nothing
            End If

            If Not Me.mvarQueryAverageRightBottomStyle Is Nothing Then
                Me.mvarQueryAverageRightBottomStyle.Clear()
                Me.mvarQueryAverageRightBottomStyle = Nothing
            End If

            If Not Me.mvarQueryRankRightStyle Is Nothing Then
                Me.mvarQueryRankRightStyle.Clear()
                Me.mvarQueryRankRightStyle = Nothing
            End If

            If Not Me.mvarQueryRankBottomStyle Is Nothing Then
                Me.mvarQueryRankBottomStyle.Clear()
                Me.mvarQueryRankBottomStyle = Nothing
            End If

            If Not Me.mvarQueryRankRightBottomStyle Is Nothing Then
                Me.mvarQueryRankRightBottomStyle.Clear()
                Me.mvarQueryRankRightBottomStyle = Nothing
            End If

            If Not Me.mvarQueryDifferenceRightStyle Is Nothing Then
                Me.mvarQueryDifferenceRightStyle.Clear()
                Me.mvarQueryDifferenceRightStyle = Nothing
            End If

            If Not Me.mvarQueryDifferenceBottomStyle Is Nothing Then
                Me.mvarQueryDifferenceBottomStyle.Clear()
                Me.mvarQueryDifferenceBottomStyle = Nothing
            End If

            If Not Me.mvarQueryDifferenceRightBottomStyle Is Nothing Then
                Me.mvarQueryDifferenceRightBottomStyle.Clear()
                Me.mvarQueryDifferenceRightBottomStyle = Nothing
            End If

            If Not Me.mvarQuerySubTotalStyle Is Nothing Then
                Me.mvarQuerySubTotalStyle.Clear()
                Me.mvarQuerySubTotalStyle = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Public wrapper around mmvarResultsMode with no extra logic. The constructor assigns through
    ''' it.
    ''' </summary>
    Public Property mvarResultsMode() As GridResultsModeEnum
        Get
            Return mmvarResultsMode
        End Get
        Set(ByVal value As GridResultsModeEnum)
            mmvarResultsMode = value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must run first because it creates designer parts such as SHTitle, which
    ''' Caption reads. The defaults after it turn headers, tooltip and menu on, select the
    ''' PartialMember display and select the NoMember results mode.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        Me.mvarShowHeaders = True
        Me.mvarShowTooltip = True
        Me.mvarShowMenu = True
        Me.mvarDisplayMode = DisplayModeEnum.PartialMember
        Me.mvarResultsMode = GridResultsModeEnum.NoMember

    End Sub

    ''' <summary>
    ''' Extra render settings that SetTableExtendedTableProperties_Initialize replaces with the
    ''' style's RenderAdditionalCfgCompensation dictionary on each call.
    ''' </summary>
    Public mvarRenderAdditionalCfgCompensation As New Dictionary(Of String, String)
    ''' <summary>
    ''' The getter creates an empty dictionary when the field is Nothing, so readers never get
    ''' Nothing. The setter stores Value as given, even Nothing, and the next get then replaces it
    ''' with a new empty dictionary.
    ''' </summary>
    Public Property RenderAdditionalCfgCompensation() As Dictionary(Of String, String)
        Get
            If Me.mvarRenderAdditionalCfgCompensation Is Nothing Then
                Me.mvarRenderAdditionalCfgCompensation = New Dictionary(Of String, String)
            End If
            Return Me.mvarRenderAdditionalCfgCompensation
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            If Me.mvarRenderAdditionalCfgCompensation Is Nothing Then
                Me.mvarRenderAdditionalCfgCompensation = New Dictionary(Of String, String)
            End If
            Me.mvarRenderAdditionalCfgCompensation = Value
        End Set
    End Property

#Region " Properties "

    ''' <summary>
    ''' Recalculate(True) runs only when the value actually changes, so assigning the current value
    ''' costs nothing.
    ''' </summary>
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return Me.mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            If Not Me.mvarShowHeaders = Value Then
                Me.mvarShowHeaders = Value
                Me.Recalculate(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the flag only and triggers no redraw. Code that builds the popup menu is expected to
    ''' read it.
    ''' </summary>
    Public Overridable Property ShowMenu() As Boolean
        Get
            Return Me.mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarShowMenu = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter first copies the tooltip setting from the top-level form. That happens only when
    ''' the form's immediate base type is exactly MainFormBase, so a form that derives from
    ''' MainFormBase through another class is not matched and the local value is returned. The
    ''' copied value stays in the field, and any exception falls through to returning the stored
    ''' value.
    ''' </summary>
    Public Overridable Property ShowToolTip() As Boolean
        Get
            Try
                If Not Me.TopLevelControl Is Nothing AndAlso Me.TopLevelControl.GetType().BaseType Is GetType(GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase) Then
                    Me.mvarShowTooltip = DirectCast(Me.TopLevelControl, GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase).ShowToolTip
                End If
                Return Me.mvarShowTooltip
            Catch ex As Exception
            End Try
            Return Me.mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarShowTooltip = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the text of the SHTitle header label directly; no separate field holds the
    ''' caption.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return Me.SHTitle.Text
        End Get
        Set(ByVal Value As String)
            Me.SHTitle.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of mvarDisplayMode. The value is PartialMember unless a subclass changes the
    ''' field.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayMode() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum
        Get
            Return Me.mvarDisplayMode
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Empty here and marked Shadows against the base member. A subclass provides the actual query
    ''' execution.
    ''' </summary>
    Public Overridable Shadows Sub ExecuteQuery(ByRef MyItem As QueryStaticReportPanel)
    End Sub

    ''' <summary>
    ''' Empty here; a subclass builds the popup menu.
    ''' </summary>
    Friend Overridable Sub PreparePopupMenu()

    End Sub

    ''' <summary>
    ''' Empty here; a subclass parses the query of the given panel.
    ''' </summary>
    Protected Overridable Sub ParseQuery(ByRef MyItem As QueryStaticReportPanel)
        ' Do nothing, parse the query
    End Sub

    ''' <summary>
    ''' Applies all extended table properties first and then switches the grid to owner drawing, so
    ''' the settings are in place before cells are painted. In this method FullMember also calls
    ''' DisplayCellsetPartial, while SetTableExtendedProperties_DisplayCellSet calls
    ''' DisplayCellsetFull for that mode.
    ''' </summary>
    Protected Overridable Sub DisplayCellSet()

        ' Extended properties
        Me.SetTableExtendedTableProperties()
        ' In OwnerDraw mode C1FlexGrid raises its OwnerDrawCell event for each cell it paints.
        Me.GridQueryControl.DrawMode = DrawModeEnum.OwnerDraw

        ' Display the query according to display mode
        Select Case Me.mvarDisplayMode
            Case DisplayModeEnum.MembersOnly
                Me.DisplayCellsetSimple()

            Case DisplayModeEnum.PartialMember
                Me.DisplayCellsetPartial()

            Case DisplayModeEnum.FullMember
                Me.DisplayCellsetPartial()
        End Select

    End Sub

    ''' <summary>
    ''' Public form of DisplayCellSet with the same sequence, except that FullMember calls
    ''' DisplayCellsetFull.
    ''' </summary>
    Public Sub SetTableExtendedProperties_DisplayCellSet()

        ' Extended properties
        Me.SetTableExtendedTableProperties()
        Me.GridQueryControl.DrawMode = DrawModeEnum.OwnerDraw

        ' Display the query according to display mode
        Select Case Me.mvarDisplayMode
            Case DisplayModeEnum.MembersOnly
                Me.DisplayCellsetSimple()

            Case DisplayModeEnum.PartialMember
                Me.DisplayCellsetPartial()

            Case DisplayModeEnum.FullMember
                Me.DisplayCellsetFull()
        End Select

    End Sub

#Region " Extended Table Properties Setting "

    ''' <summary>
    ''' These flag properties only store a value. SetTableExtendedTableProperties is what copies the
    ''' flags into QueryStaticResult.
    ''' </summary>
    Public Property IsNonFormatedValue() As Boolean
        Get
            Return bIsNonFormatedValue
        End Get
        Set(ByVal Value As Boolean)
            Me.bIsNonFormatedValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the client-level non-formatted-value flag. SetTableExtendedTableProperties falls back
    ''' to it when the table style gives no explicit TRUE or FALSE.
    ''' </summary>
    Public Property IsCPNonFormatedValue() As Boolean
        Get
            Return bIsCPNonFormatedValue
        End Get
        Set(ByVal Value As Boolean)
            Me.bIsCPNonFormatedValue = Value
        End Set
    End Property

    Public Property IsFormatShortNoZeros() As Boolean
        Get
            Return Me.bIsFormatShortNoZeros
        End Get
        Set(ByVal Value As Boolean)
            Me.bIsFormatShortNoZeros = Value
        End Set
    End Property
    Public Property IsFormatShort() As Boolean
        Get
            Return Me.bIsFormatShort
        End Get
        Set(ByVal Value As Boolean)
            Me.bIsFormatShort = Value
        End Set
    End Property

    ''' <summary>
    ''' When a MiniGraph engine is set and Active, SetTableExtendedTableProperties_Initialize skips
    ''' loading row and column colours, and SetTableExtendedTableProperties_SetFixColumnWidth skips
    ''' QueryStaticResult.SetColumnsWidth.
    ''' </summary>
    Public Property MiniGraph() As GarroTix.MiniGraph.MiniGraphEngine
        Get
            Return Me.varMiniGraph
        End Get
        Set(ByVal Value As GarroTix.MiniGraph.MiniGraphEngine)
            Me.varMiniGraph = Value
        End Set
    End Property

#Region " DataMembers "

    ''' <summary>
    ''' Combines settings from two levels into QueryStaticResult and into this control's flags.
    ''' Client settings come from the parent form's Tag object, then table-style values override
    ''' some of them. Initialize and SetRanges follow, and after them the blanks, hierarchy-name,
    ''' subtotal, autosize and subtotal-grouping overrides. Because of this order a table-style
    ''' value always wins over the matching client value. Any exception not caught locally ends the
    ''' method with an error box, and every later step is skipped.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties()
        Dim defaultColThreshold As Integer
        Dim defaultRowThreshold As Integer
        Dim clientShortHierarchyName As Boolean
        Dim strHN As String = ""

        clientShortHierarchyName = False
        ' Fallback autosize thresholds, used only when reading the style's threshold values
        ' throws. They match the initial values of iAutoSizeColTreshold and iAutoSizeRowTreshold.
        defaultColThreshold = 150
        defaultRowThreshold = 1000

        Try
            Dim sNewReplacementString As String
            Dim strCPEV As String
            Dim bPom As Boolean

            Dim MyQSRP As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel
            Dim MyQSR As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport
            Dim MyQD As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner
            Dim MyQDB As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard

            strCPEV = ""
            ' Four Tag types are recognised, and each branch copies the same client options. If
            ' ParentForm is Nothing, this line throws, the outer Catch shows the error box, and
            ' nothing else in the method is applied.
            If TypeOf Me.ParentForm.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel Then

                MyQSRP = CType(Me.ParentForm.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel)

                ' The client value is also copied into CPUseNonFormatedValues1. When a later call
                ' finds an unrecognised Tag, the Else branch reuses this remembered value.
                Me.IsCPNonFormatedValue = MyQSRP.Client.SetIsCubePlayerUseNonFormatedValue
                strCPEV = MyQSRP.Client.CPEditionVersion
                Me.CPUseNonFormatedValues1 = Me.IsCPNonFormatedValue

                If Me.QueryStaticResult IsNot Nothing Then
                    ' The client's forced line-break string becomes the replacement string for
                    ' both columns and rows. A non-empty sNewStringBlanks in the table style later
                    ' replaces both.
                    Me.QueryStaticResult.ReplacementStringColumnSet = MyQSRP.Client.SetCubePlayerStringForcedLineBreak
                    Me.QueryStaticResult.ReplacementStringRowSet = MyQSRP.Client.SetCubePlayerStringForcedLineBreak
                    Me.QueryStaticResult.bIsShortHierarchyName = MyQSRP.Client.SetIsCubePlayerHeirarchyShortNameValue
                    ' Kept in a local so that the hierarchy-name setting can be restored to the
                    ' client value when the table style does not override it.
                    clientShortHierarchyName = Me.QueryStaticResult.bIsShortHierarchyName
                    Me.QueryStaticResult.bIsBlanksRow = MyQSRP.Client.SetIsCubePlayerUseDoubleBlanksValue
                    Me.QueryStaticResult.bIsBlanksColumns = MyQSRP.Client.SetIsCubePlayerUseDoubleBlanksValue
                    ' The client option sets bIsSubtotalAtTableTop. A SubTotalsSelected value of
                    ' TRUE in the table style later replaces it.
                    Me.QueryStaticResult.bIsSubtotalAtTableTop = MyQSRP.Client.SetCubePlayerUseX5
                End If


            ElseIf TypeOf Me.ParentForm.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport Then

                MyQSR = CType(Me.ParentForm.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport)

                Me.IsCPNonFormatedValue = MyQSR.Client.SetIsCubePlayerUseNonFormatedValue
                Me.CPUseNonFormatedValues1 = Me.IsCPNonFormatedValue
                strCPEV = MyQSR.Client.CPEditionVersion

                If Me.QueryStaticResult IsNot Nothing Then
                    Me.QueryStaticResult.ReplacementStringColumnSet = MyQSR.Client.SetCubePlayerStringForcedLineBreak
                    Me.QueryStaticResult.ReplacementStringRowSet = MyQSR.Client.SetCubePlayerStringForcedLineBreak
                    Me.QueryStaticResult.bIsShortHierarchyName = MyQSR.Client.SetIsCubePlayerHeirarchyShortNameValue
                    clientShortHierarchyName = Me.QueryStaticResult.bIsShortHierarchyName
                    Me.QueryStaticResult.bIsBlanksRow = MyQSR.Client.SetIsCubePlayerUseDoubleBlanksValue
                    Me.QueryStaticResult.bIsBlanksColumns = MyQSR.Client.SetIsCubePlayerUseDoubleBlanksValue
                    Me.QueryStaticResult.bIsSubtotalAtTableTop = MyQSR.Client.SetCubePlayerUseX5
                End If



            ElseIf TypeOf Me.ParentForm.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner Then

                MyQD = CType(Me.ParentForm.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)

                Me.IsCPNonFormatedValue = MyQD.Client.SetIsCubePlayerUseNonFormatedValue
                Me.CPUseNonFormatedValues1 = Me.IsCPNonFormatedValue

                If Me.QueryStaticResult IsNot Nothing Then
                    Me.QueryStaticResult.ReplacementStringColumnSet = MyQD.Client.SetCubePlayerStringForcedLineBreak
                    Me.QueryStaticResult.ReplacementStringRowSet = MyQD.Client.SetCubePlayerStringForcedLineBreak
                    Me.QueryStaticResult.bIsShortHierarchyName = MyQD.Client.SetIsCubePlayerHeirarchyShortNameValue
                    clientShortHierarchyName = Me.QueryStaticResult.bIsShortHierarchyName
                    Me.QueryStaticResult.bIsBlanksRow = MyQD.Client.SetIsCubePlayerUseDoubleBlanksValue
                    Me.QueryStaticResult.bIsBlanksColumns = MyQD.Client.SetIsCubePlayerUseDoubleBlanksValue
                    Me.QueryStaticResult.bIsSubtotalAtTableTop = MyQD.Client.SetCubePlayerUseX5
                End If


            ElseIf TypeOf Me.ParentForm.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard Then

                MyQDB = CType(Me.ParentForm.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)

                Me.IsCPNonFormatedValue = MyQDB.Client.SetIsCubePlayerUseNonFormatedValue
                Me.CPUseNonFormatedValues1 = Me.IsCPNonFormatedValue

                If Me.QueryStaticResult IsNot Nothing Then
                    Me.QueryStaticResult.ReplacementStringColumnSet = MyQDB.Client.SetCubePlayerStringForcedLineBreak
                    Me.QueryStaticResult.ReplacementStringRowSet = MyQDB.Client.SetCubePlayerStringForcedLineBreak
                    Me.QueryStaticResult.bIsShortHierarchyName = MyQDB.Client.SetIsCubePlayerHeirarchyShortNameValue
                    clientShortHierarchyName = Me.QueryStaticResult.bIsShortHierarchyName
                    Me.QueryStaticResult.bIsBlanksRow = MyQDB.Client.SetIsCubePlayerUseDoubleBlanksValue
                    Me.QueryStaticResult.bIsBlanksColumns = MyQDB.Client.SetIsCubePlayerUseDoubleBlanksValue
                    Me.QueryStaticResult.bIsSubtotalAtTableTop = MyQDB.Client.SetCubePlayerUseX5
                End If

            Else
                ' Unrecognised Tag, including Nothing: keep the client flag remembered from an
                ' earlier call, which is False if no client was ever seen.
                Me.IsCPNonFormatedValue = Me.CPUseNonFormatedValues1
            End If

            ' Only the QueryStaticReportPanel and QueryStaticReport branches set strCPEV. For
            ' QueryDesigner, QueryDashBoard or an unknown Tag it stays "", so this block runs for
            ' them. The block is skipped while QueryStaticResult is Nothing.
            If (strCPEV <> "2.0") AndAlso Me.QueryStaticResult IsNot Nothing Then
                Me.QueryStaticResult.DoWeHaveTrends = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveTrends")
                If String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("ForecastType")) Then
                    Me.QueryStaticResult.ForecastType = ""
                Else
                    Me.QueryStaticResult.ForecastType = Me.IQueryTableStyle.GetValue(Of String)("ForecastType")
                End If


                Dim iFP1 As Decimal
                Try
                    ' Read as Decimal and converted with Convert.ToInt32, which rounds halves to
                    ' even: 2.5 gives 2 and 3.5 gives 4. If the read or the conversion throws,
                    ' ForecastPeriods keeps its previous value and the method goes on.
                    iFP1 = Me.IQueryTableStyle.GetValue(Of Decimal)("ForecastPeriods")
                    Me.QueryStaticResult.ForecastPeriods = Convert.ToInt32(iFP1)

                Catch ex As Exception
                End Try
                Me.QueryStaticResult.DoWeHaveAverage = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAverage")
                Me.QueryStaticResult.DoWeHaveMax = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMax")
                Me.QueryStaticResult.DoWeHaveMin = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMin")
                Me.QueryStaticResult.IfStacked = Me.IQueryTableStyle.GetValue(Of Boolean)("IfStacked")
                Me.QueryStaticResult.DoWeHavePairs = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                Me.QueryStaticResult.PairsM1UN = Me.IQueryTableStyle.GetValue(Of String)("PairsM1UN")
                Me.QueryStaticResult.PairsM2UN = Me.IQueryTableStyle.GetValue(Of String)("PairsM2UN")

                Me.QueryStaticResult.PairsM1Format = Me.IQueryTableStyle.GetValue(Of String)("PairsM1Format")
                Me.QueryStaticResult.PairsM2Format = Me.IQueryTableStyle.GetValue(Of String)("PairsM2Format")


                Me.QueryStaticResult.DoWeFrozenColumns = Me.IQueryTableStyle.GetValue(Of Boolean)("bDoWeHaveFrozenRows")
                Me.QueryStaticResult.NumberOfFrozenColumns = Me.IQueryTableStyle.GetValue(Of Integer)("iFrozenRowNumber")
            End If
            ' When bIsOverrideCPSettings is True, the short-format flags and the non-formatted
            ' flag come from the table style; otherwise the client decides. The keys bIsFormaShort
            ' and sIsNonFormatedValuet are read exactly as spelled here, so renaming them would
            ' stop existing styles from being read.
            If Me.IQueryTableStyle.GetValue(Of Boolean)("bIsOverrideCPSettings") = True Then
                Me.bIsFormatShort = Me.IQueryTableStyle.GetValue(Of Boolean)("bIsFormaShort")
                Me.bIsFormatShortNoZeros = Me.IQueryTableStyle.GetValue(Of Boolean)("bIsFormatShortNoZeros")
                strHN = Me.IQueryTableStyle.GetValue(Of String)("sIsNonFormatedValuet")


                ' Three-state string: exactly "TRUE" or exactly "FALSE", compared
                ' case-sensitively. Any other text, including "true", an empty string or Nothing,
                ' falls back to the client value.
                If strHN = "TRUE" Then
                    Me.bIsNonFormatedValue = True

                ElseIf strHN = "FALSE" Then
                    Me.bIsNonFormatedValue = False
                Else
                    Me.bIsNonFormatedValue = Me.IsCPNonFormatedValue
                End If
                If Not Me.QueryStaticResult Is Nothing Then
                    Me.QueryStaticResult.IsNonFormatedValue = Me.bIsNonFormatedValue
                    Me.QueryStaticResult.IsFormatShortNoZeros = Me.bIsFormatShortNoZeros
                    Me.QueryStaticResult.IsFormatShort = Me.bIsFormatShort
                End If
            Else
                ' Without an override both short formats are off and the non-formatted flag
                ' follows the client value, both on the control and on QueryStaticResult.
                Me.bIsFormatShort = False
                Me.bIsFormatShortNoZeros = False
                Me.bIsNonFormatedValue = Me.IsCPNonFormatedValue
                If Not Me.QueryStaticResult Is Nothing Then
                    Me.QueryStaticResult.IsFormatShortNoZeros = False
                    Me.QueryStaticResult.IsFormatShort = False
                    Me.QueryStaticResult.IsNonFormatedValue = Me.IsCPNonFormatedValue
                End If
            End If

            ' VB string comparison treats Nothing as equal to "", so a missing or empty value
            ' leaves the client line-break string in place. Any other text replaces both the
            ' column and the row replacement strings.
            sNewReplacementString = Me.IQueryTableStyle.GetValue(Of String)("sNewStringBlanks")
            If Not (sNewReplacementString = "") AndAlso Me.QueryStaticResult IsNot Nothing Then
                Me.QueryStaticResult.ReplacementStringColumnSet = sNewReplacementString
                Me.QueryStaticResult.ReplacementStringRowSet = sNewReplacementString
            End If



            Try
                ' Stores IsSubTotalsAtTop as it was before the subtotal decision later in this
                ' method. The stored value therefore comes from the previous call, or is False on
                ' the first call. A failing SetValue is ignored.
                Me.IQueryTableStyle.SetValue("CubePlayer_SubTotalsAtTop", Me.IsSubTotalsAtTop)
            Catch ex As Exception
            End Try

            ' Initialize must run before SetRanges, and both run before the overrides below. Both
            ' dereference QueryStaticResult without checking it; when it is Nothing each one shows
            ' its own error box and returns, and the block below is skipped.
            Me.SetTableExtendedTableProperties_Initialize()

            Me.SetTableExtendedProperties_SetRanges()

            If Not Me.QueryStaticResult Is Nothing Then
                Dim bPom1 As Boolean

                bPom1 = Me.IQueryTableStyle.GetValue(Of Boolean)("bOverrideBlanks")

                ' Blank-row and blank-column settings come from the style only when
                ' bOverrideBlanks is True; otherwise the client values set earlier stay.
                If bPom1 = True Then
                    Me.QueryStaticResult.bIsBlanksRow = Me.IQueryTableStyle.GetValue(Of Boolean)("bIsBlanksRows")
                    Me.QueryStaticResult.bIsBlanksColumns = Me.IQueryTableStyle.GetValue(Of Boolean)("bIsBlanksColumns")
                End If


                ' Without the override, the hierarchy-name flag goes back to the client value
                ' remembered above. With no recognised Tag, that remembered value is False.
                bPom1 = Me.IQueryTableStyle.GetValue(Of Boolean)("bOverrideHierarchyName")
                If bPom1 = True Then
                    Me.QueryStaticResult.bIsShortHierarchyName = Me.IQueryTableStyle.GetValue(Of Boolean)("bIsShortHierarchyName")
                Else
                    Me.QueryStaticResult.bIsShortHierarchyName = clientShortHierarchyName
                End If

                ' Placement is decided only when SubTotalsSelected is exactly "TRUE": a value of
                ' exactly "TOP" puts subtotals at the top, and anything else puts them at the
                ' bottom. When it is not selected, the client-derived value on QueryStaticResult
                ' and IsSubTotalsAtTop are both left unchanged.
                bPom = (Me.IQueryTableStyle.GetValue(Of String)("SubTotalsSelected") = "TRUE")

                If bPom Then

                    If (Me.IQueryTableStyle.GetValue(Of String)("SubTotalsAtTheTopString") = "TOP") Then
                        Me.QueryStaticResult.bIsSubtotalAtTableTop = True
                        Me.IsSubTotalsAtTop = True
                    Else
                        Me.QueryStaticResult.bIsSubtotalAtTableTop = False
                        Me.IsSubTotalsAtTop = False
                    End If

                End If
                bPom = Me.IQueryTableStyle.GetValue(Of Boolean)("bDoWeHaveTreshold")

                ' Custom thresholds apply only when bDoWeHaveTreshold is True. If either read
                ' throws, both thresholds go back to the defaults of 150 columns and 1000 rows, on
                ' the control and on QueryStaticResult alike.
                If bPom Then
                    Try
                        Me.AutoSizeColTreshold = Me.IQueryTableStyle.GetValue(Of Integer)("iAutosizeColsTreshold")
                        Me.AutoSizeRowTreshold = Me.IQueryTableStyle.GetValue(Of Integer)("iAutosizeRowsTreshold")

                        Me.QueryStaticResult.AutoSizeColTreshold = Me.AutoSizeColTreshold
                        Me.QueryStaticResult.AutoSizeRowTreshold = Me.AutoSizeRowTreshold


                    Catch ex As Exception
                        Me.AutoSizeColTreshold = defaultColThreshold
                        Me.AutoSizeRowTreshold = defaultRowThreshold

                        Me.QueryStaticResult.AutoSizeColTreshold = Me.AutoSizeColTreshold
                        Me.QueryStaticResult.AutoSizeRowTreshold = Me.AutoSizeRowTreshold


                    End Try
                End If

                ' The skip flags are mirrored on this control and on QueryStaticResult, and each
                ' call resets them to the style's value. A missing value therefore clears an
                ' earlier skip.
                bPom = Me.IQueryTableStyle.GetValue(Of Boolean)("bSkipColsAutosize")
                If bPom Then
                    Me.bAutosizeColForceSkip = True
                    Me.QueryStaticResult.bAutosizeColForceSkip = True
                Else
                    Me.bAutosizeColForceSkip = False
                    Me.QueryStaticResult.bAutosizeColForceSkip = False
                End If

                bPom = Me.IQueryTableStyle.GetValue(Of Boolean)("bSkipRowsAutosize")
                If bPom Then
                    Me.bAutosizeRowForceSkip = True
                    Me.QueryStaticResult.bAutosizeRowForceSkip = True
                Else
                    Me.bAutosizeRowForceSkip = False
                    Me.QueryStaticResult.bAutosizeRowForceSkip = False
                End If

                ' Has its own Catch, so a failure here shows a separate SubtotalsGrouping error
                ' box instead of the general one.
                Try
                    Me.QueryStaticResult.DoIHaveSubtotalsGrouping = Me.IQueryTableStyle.GetValue(Of Boolean)("bDoIHaveSubtotalsGrouping")
                    Me.QueryStaticResult.SubtotalsGroupingColumn = Me.IQueryTableStyle.GetValue(Of Integer)("iSubtotalsGroupingColumn")
                    Me.QueryStaticResult.SubtotalsGroupingColumnString = Me.IQueryTableStyle.GetValue(Of String)("sSubtotalsGroupingColumnString")

                    ' Normalised to "" so that later string operations on the grouping column
                    ' string never see Nothing.
                    If Me.QueryStaticResult.SubtotalsGroupingColumnString Is Nothing Then
                        Me.QueryStaticResult.SubtotalsGroupingColumnString = ""
                    End If

                    Me.QueryStaticResult.DoIHaveSubtotalsColumnsType = Me.IQueryTableStyle.GetValue(Of Boolean)("bDoIHaveSubtotalsColumnsType")
                    Me.QueryStaticResult.SubtotalsColumnsTypeNumber = Me.IQueryTableStyle.GetValue(Of Integer)("iSubtotalsColumnsTypeNumber")

                    ' Format: pieces separated by "|_|_|", each piece being "key|€|€|value". For
                    ' "A|€|€|1|_|_|B|€|€|2|_|_|A|€|€|3", the pieces for A and B are added, and the
                    ' second A piece is skipped because A is already present. Pieces that are
                    ' empty or do not split into exactly two parts are ignored.
                    Dim strColArr As String = Me.IQueryTableStyle.GetValue(Of String)("sSubTotalsColTypes")

                    If (Not String.IsNullOrEmpty(strColArr)) Then
                        Dim arrSubt As String()

                        arrSubt = Split(strColArr, "|_|_|")

                        If arrSubt.Length > 0 Then

                            For Each subt1 As String In arrSubt
                                If (Not String.IsNullOrEmpty(subt1)) Then

                                    Dim tmparrSubt As String()

                                    tmparrSubt = Split(subt1, "|€|€|")
                                    If tmparrSubt.Length = 2 Then
                                        If Not Me.QueryStaticResult.SubTotalsColTypes.Contains(tmparrSubt(0)) Then
                                            ' The whole piece is passed as the first argument and
                                            ' its key part as the second. The collection is never
                                            ' cleared here, so entries from earlier calls stay and
                                            ' block new pieces with the same key.
                                            Me.QueryStaticResult.SubTotalsColTypes.Add(subt1, tmparrSubt(0), Nothing, Nothing)
                                        End If
                                    End If

                                End If
                            Next

                        End If
                    End If

                Catch ex As Exception
                    MessageBox.Show("SetExtendedTableProperties - CPTS " & vbCrLf & "SubtotalsGrouping", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If

        Catch ex As Exception
            MessageBox.Show("SetExtendedTableProperties - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Sets one column's width and saves it in the table style. "FIX" handles a header column,
    ''' keyed by hierarchy unique name; "NUMBER" handles a data column, keyed by corrected column
    ''' index. Any other Type value changes nothing except the Redraw handling.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_SetColumnWidth(ByVal Type As String, ByVal HierarchyUN As String, ByVal ColumnIndex As Integer, _
                                                         ByVal ColumnWidth As Integer, Optional ByVal DoIhaeToRedraw As Boolean = True)
        Dim oQSRH As QueryStaticReportHierarchy
        Try

            ' Redraw is turned back on only when DoIhaeToRedraw is True, so a caller that passes
            ' False must restore it. After an exception it stays False.
            Me.GridQueryControl.Redraw = False

            If Type = "FIX" Then

                ' Scans the fixed header rows of this column. Each cell whose user data is exactly
                ' QueryStaticReportHierarchy, checked with GetType(), replaces HierarchyUN, so the
                ' lowest such row wins. If no such cell is found, the name passed in is used.
                For i As Integer = 0 To Me.QueryStaticResult.FixedRowCount - 1
                    If Not Me.GridQueryControl.GetUserData(i, ColumnIndex) Is Nothing AndAlso _
                       Me.GridQueryControl.GetUserData(i, ColumnIndex).GetType() Is GetType(QueryStaticReportHierarchy) Then
                        oQSRH = CType(Me.GridQueryControl.GetUserData(i, ColumnIndex), QueryStaticReportHierarchy)
                        HierarchyUN = oQSRH.HierarchyUniqueName
                    End If
                Next

                ' Without a hierarchy name nothing is saved or resized; the Redraw step at the end
                ' still runs.
                If Not String.IsNullOrEmpty(HierarchyUN) Then
                    Me.IQueryTableStyle.SetValue("colum_width_" & HierarchyUN, ColumnWidth)

                    ' Width codes: -1 hides the column by setting width 0, 0 sets -1, which
                    ' C1FlexGrid treats as the default width, and a positive number sets that many
                    ' pixels. A value below -1 changes nothing on screen but is still saved.
                    ' SetTableExtendedTableProperties_SetFixColumnWidth later reads the saved
                    ' value, hides on -1, applies positive values and leaves 0 untouched.
                    If ColumnWidth = -1 Then
                        Me.GridQueryControl.Cols(ColumnIndex).Width = 0
                    ElseIf ColumnWidth = 0 Then
                        Me.GridQueryControl.Cols(ColumnIndex).Width = -1
                    Else
                        If ColumnWidth > 0 Then
                            Me.GridQueryControl.Cols(ColumnIndex).Width = ColumnWidth
                        End If
                    End If
                End If


            ElseIf Type = "NUMBER" Then
                ' The key is the grid column minus GridColumnNumberCorrection; for column 7 with a
                ' correction of 2 the key is 5. Any existing key is removed first, so Add cannot
                ' throw on a duplicate. The whole dictionary is then saved under
                ' ColumnWidthCollection, and the width is applied as given, so 0 here gives a
                ' zero-width column.
                If Me.QueryStaticResult.ColumnWidthCollection.Count > 0 Then
                    If Me.QueryStaticResult.ColumnWidthCollection.ContainsKey(ColumnIndex - Me.QueryStaticResult.GridColumnNumberCorrection) Then
                        Me.QueryStaticResult.ColumnWidthCollection.Remove(ColumnIndex - Me.QueryStaticResult.GridColumnNumberCorrection)
                    End If
                End If

                Me.QueryStaticResult.ColumnWidthCollection.Add(ColumnIndex - Me.QueryStaticResult.GridColumnNumberCorrection, ColumnWidth)
                Me.IQueryTableStyle.SetValue("ColumnWidthCollection", Me.QueryStaticResult.ColumnWidthCollection)
                Me.GridQueryControl.Cols(ColumnIndex).Width = ColumnWidth

            End If

            If DoIhaeToRedraw Then

                Me.GridQueryControl.Redraw = True
            End If


        Catch ex As Exception
            MessageBox.Show("SetExtendedTableProperties_Width - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private mvarIsDisplayAvailable As Boolean
    ''' <summary>
    ''' Last non-formatted flag taken from a recognised client. It serves as the fallback when the
    ''' parent form's Tag is not recognised.
    ''' </summary>
    Public CPUseNonFormatedValues1 As Boolean
    Public Ak As String = ""
    Public bIsBlanksColumns As Boolean = False
    Public bIsBlanksRows As Boolean = False

    Public varMiniGraph As GarroTix.MiniGraph.MiniGraphEngine
    ''' <summary>
    ''' Backing fields for the subtotal position, autosize skip flags and autosize thresholds. The
    ''' threshold defaults of 150 and 1000 match the fallbacks in SetTableExtendedTableProperties.
    ''' </summary>
    Private bIsSubTotalsAtTop As Boolean = False
    Private bAutosizeRowForceSkip As Boolean = False
    Private bAutosizeColForceSkip As Boolean = False
    Private iAutoSizeColTreshold As Integer = 150
    Private iAutoSizeRowTreshold As Integer = 1000

    Public Property IsSubTotalsAtTop() As Boolean
        Get
            Return Me.bIsSubTotalsAtTop
        End Get
        Set(ByVal Value As Boolean)
            Me.bIsSubTotalsAtTop = Value
        End Set
    End Property

    Public Property AutoSizeColTreshold() As Integer
        Get
            Return Me.iAutoSizeColTreshold
        End Get
        Set(ByVal Value As Integer)
            Me.iAutoSizeColTreshold = Value
        End Set
    End Property
    Public Property AutoSizeRowTreshold() As Integer
        Get
            Return Me.iAutoSizeRowTreshold
        End Get
        Set(ByVal Value As Integer)
            Me.iAutoSizeRowTreshold = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets the four range lists and the range filter, including RangeDirection, which the
    ''' disabled branch of SetRanges leaves as read. It calls Clear without checking for Nothing, so
    ''' it needs all four lists to exist.
    ''' </summary>
    Private Sub SetTableExtendedProperties_ClearRanges()
        Me.QueryStaticResult.RangeBackColor.Clear()
        Me.QueryStaticResult.RangeForeColor.Clear()
        Me.QueryStaticResult.RangeMaximum.Clear()
        Me.QueryStaticResult.RangeMinimum.Clear()

        Me.QueryStaticResult.DoIHaveRanges = False
        Me.QueryStaticResult.RangeMeasure = ""
        Me.QueryStaticResult.RangeNumber = 0
        Me.QueryStaticResult.RangeDirection = False
    End Sub
    Private bIsNonFormatedValue As Boolean = False
    Private bIsFormatShortNoZeros As Boolean = False
    Private bIsFormatShort As Boolean = False
    Private bIsCPNonFormatedValue As Boolean = False


#End Region

    ''' <summary>
    ''' Rebuilds the value-range colouring from the table style. The enable flag and the filter are
    ''' read first, then each measure's ranges are gathered when ranges are enabled. A failure shows
    ''' an error box; an invalid count makes CInt throw after DoIHaveRanges is already set, which
    ''' leaves the earlier range lists in place.
    ''' </summary>
    Private Sub SetTableExtendedProperties_SetRanges()
        Try
            Dim iNumberOfRanges As Integer = 0

            ' Ranges
            Dim bRangeMax As New System.Collections.Generic.List(Of Double)
            Dim bRangeMin As New System.Collections.Generic.List(Of Double)
            Dim bRangeBack As New System.Collections.Generic.List(Of System.Drawing.Color)
            Dim bRangeFore As New System.Collections.Generic.List(Of System.Drawing.Color)

            ' The enable flag and the filter values are read in every call. When ranges are
            ' disabled, the Else branch resets RangeMeasure and RangeNumber but keeps
            ' RangeDirection as read.
            Me.QueryStaticResult.DoIHaveRanges = Me.IQueryTableStyle.GetValue(Of Boolean)("range_do_I_have_ranges_")

            ' Filters for the ranges
            Me.QueryStaticResult.RangeMeasure = Me.IQueryTableStyle.GetValue(Of String)("range_measure_")
            Me.QueryStaticResult.RangeNumber = Me.IQueryTableStyle.GetValue(Of Integer)("range_number_")
            Me.QueryStaticResult.RangeDirection = Me.IQueryTableStyle.GetValue(Of Boolean)("range_measure_direction_")

            Dim bRanges As Boolean = Me.QueryStaticResult.DoIHaveRanges

            If bRanges Then
                'Get All Measures
                For Each oQM As QueryMeasure In Me.QueryStaticResult.QueryMeasures

                    ' A range description must split on "||" into exactly three parts, and the
                    ' middle part is the number of ranges. For a measure named Sales with
                    ' description "x||2||y", ranges 0 and 1 are read from keys such as
                    ' range_Sales_0_back_ and range_Sales_1_high_.
                    Dim sDescription As String = Me.IQueryTableStyle.GetValue(Of String)("range_" & oQM.MeasureName & "_description_")

                    If Not String.IsNullOrEmpty(sDescription) Then
                        Dim arrDescription As String() = Split(sDescription, "||")
                        ' Count || in description string
                        ' if equal to 2 then we have range info
                        If arrDescription.Length = 3 Then
                            ' get range count
                            iNumberOfRanges = CInt(arrDescription(1))

                            ' Ranges from every measure are appended to the same four lists in
                            ' measure order with no marker between measures. For measure A with 2
                            ' ranges and measure B with 3, each list holds five entries: indexes 0
                            ' and 1 from A and 2 to 4 from B. Index i in all four lists describes
                            ' one band.
                            For i As Integer = 0 To iNumberOfRanges - 1
                                ' add all ranges
                                bRangeBack.Add(Me.IQueryTableStyle.GetValue(Of System.Drawing.Color)("range_" & oQM.MeasureName & "_" & i.ToString() & "_back_"))
                                bRangeFore.Add(Me.IQueryTableStyle.GetValue(Of System.Drawing.Color)("range_" & oQM.MeasureName & "_" & i.ToString() & "_fore_"))
                                bRangeMin.Add(Me.IQueryTableStyle.GetValue(Of Double)("range_" & oQM.MeasureName & "_" & i.ToString() & "_low_"))
                                bRangeMax.Add(Me.IQueryTableStyle.GetValue(Of Double)("range_" & oQM.MeasureName & "_" & i.ToString() & "_high_"))
                            Next

                        End If
                    End If

                Next ' next measure


                ' The new lists replace the old ones rather than being merged, so bands from an
                ' earlier call do not survive.
                Me.QueryStaticResult.RangeBackColor = bRangeBack
                Me.QueryStaticResult.RangeForeColor = bRangeFore

                Me.QueryStaticResult.RangeMaximum = bRangeMax
                Me.QueryStaticResult.RangeMinimum = bRangeMin
            Else
                If Not Me.QueryStaticResult.RangeBackColor Is Nothing Then
                    Me.QueryStaticResult.RangeBackColor.Clear()
                End If

                If Not Me.QueryStaticResult.RangeForeColor Is Nothing Then
                    Me.QueryStaticResult.RangeForeColor.Clear()
                End If

                If Not Me.QueryStaticResult.RangeMaximum Is Nothing Then
                    Me.QueryStaticResult.RangeMaximum.Clear()
                End If

                If Not Me.QueryStaticResult.RangeMinimum Is Nothing Then
                    Me.QueryStaticResult.RangeMinimum.Clear()
                End If

                Me.QueryStaticResult.DoIHaveRanges = False
                Me.QueryStaticResult.RangeMeasure = ""
                Me.QueryStaticResult.RangeNumber = 0
            End If

        Catch ex As Exception
            MessageBox.Show("Set Table Extended Properties - Set ranges", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public mvarRenderAdditionalCfg As New Dictionary(Of String, String)
    ''' <summary>
    ''' The getter creates an empty dictionary when the field is Nothing. Initialize replaces the
    ''' dictionary only when the style's DoWeHaveAddMGconfig flag is True, so otherwise the previous
    ''' configuration remains.
    ''' </summary>
    Public Property RenderAdditionalCfg() As Dictionary(Of String, String)
        Get
            If Me.mvarRenderAdditionalCfg Is Nothing Then
                Me.mvarRenderAdditionalCfg = New Dictionary(Of String, String)
            End If
            Return Me.mvarRenderAdditionalCfg
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            Me.mvarRenderAdditionalCfg = Value
        End Set
    End Property

    ''' <summary>
    ''' Private zoom state kept in step with QueryStaticResult's zoom. Initialize resets both to 1
    ''' before applying stored values.
    ''' </summary>
    Private mvarZoomActual As Single = 1
    Private mvarZoomPrevious As Single = 1
    Private Property ZoomActual() As Single
        Get
            Return Me.mvarZoomActual

        End Get
        Set(ByVal value As Single)
            Me.mvarZoomActual = value
        End Set
    End Property
    Private Property ZoomPrevious() As Single
        Get
            Return Me.mvarZoomPrevious
        End Get
        Set(ByVal value As Single)
            Me.mvarZoomPrevious = value
        End Set
    End Property
    ''' <summary>
    ''' Copies the table style's layout, colour, graph, merge, format and permission settings into
    ''' QueryStaticResult. Most settings are overwritten on every call. For dictionary settings, the
    ''' empty dictionary created when the current one is Nothing is then replaced by whatever
    ''' GetValue returns. An exception ends the method with an error box, and every setting after
    ''' the failing one keeps its old value.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_Initialize()
        Try


            ' Row and column colours are loaded only when there is no MiniGraph engine or it is
            ' inactive. While a MiniGraph is active, the colour settings from earlier calls stay.
            If (Me.MiniGraph Is Nothing) Then
                Me.QueryStaticResult.DoIHaveRowColors = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveRowColors")
                Me.QueryStaticResult.RowColorsHierarchySet = Me.IQueryTableStyle.GetValue(Of String)("HunameColors")
                Me.QueryStaticResult.RowColorsMembersSet = Me.IQueryTableStyle.GetValue(Of String)("RowColors")

                Me.QueryStaticResult.DoIHaveColumnColors = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveColumnColors")
                Me.QueryStaticResult.ColumnColorsHierarchySet = Me.IQueryTableStyle.GetValue(Of String)("HunameColumnColors")
                Me.QueryStaticResult.ColumnColorsMembersSet = Me.IQueryTableStyle.GetValue(Of String)("ColumnColors")

            ElseIf Not Me.MiniGraph Is Nothing AndAlso Not Me.MiniGraph.Active Then
                Me.QueryStaticResult.DoIHaveRowColors = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveRowColors")
                Me.QueryStaticResult.RowColorsHierarchySet = Me.IQueryTableStyle.GetValue(Of String)("HunameColors")
                Me.QueryStaticResult.RowColorsMembersSet = Me.IQueryTableStyle.GetValue(Of String)("RowColors")

                Me.QueryStaticResult.DoIHaveColumnColors = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveColumnColors")
                Me.QueryStaticResult.ColumnColorsHierarchySet = Me.IQueryTableStyle.GetValue(Of String)("HunameColumnColors")
                Me.QueryStaticResult.ColumnColorsMembersSet = Me.IQueryTableStyle.GetValue(Of String)("ColumnColors")
            End If


            ' The user-group name is always read, but the hierarchy and the group collection are
            ' read only when DoIHaveUserGroups is True. Otherwise their earlier values remain.
            Me.QueryStaticResult.DoIHaveUserGroups = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveUserGroups")
            Me.QueryStaticResult.UserGroupsName = Me.IQueryTableStyle.GetValue(Of String)("UserGroupsName")
            If Me.QueryStaticResult.DoIHaveUserGroups Then
                Me.QueryStaticResult.UserGroupsHierarchy = Me.IQueryTableStyle.GetValue(Of String)("UserGroupsHierarchy")
                If Me.QueryStaticResult.UserGroupsCollection Is Nothing Then
                    Me.QueryStaticResult.UserGroupsCollection = New Dictionary(Of String, String)
                End If
                Me.QueryStaticResult.UserGroupsCollection = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("UserGroupsCollection")
            End If

            Me.QueryStaticResult.DoIhaveNewColumnsOrder = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIhaveNewColumnsOrder")
            If Me.QueryStaticResult.DoIhaveNewColumnsOrder Then
                If Me.QueryStaticResult.ColumnCollection Is Nothing Then
                    Me.QueryStaticResult.ColumnCollection = New Dictionary(Of String, String)
                End If

                Me.QueryStaticResult.ColumnCollection = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("ColumnCollection")
            End If

            If Me.QueryStaticResult.ColumnWidthCollection Is Nothing Then
                Me.QueryStaticResult.ColumnWidthCollection = New Dictionary(Of Integer, Integer)
            End If

            Me.QueryStaticResult.ColumnWidthCollection = Me.IQueryTableStyle.GetValue(Of Dictionary(Of Integer, Integer))("ColumnWidthCollection")

            If Me.QueryStaticResult.RowHeightCollection Is Nothing Then
                Me.QueryStaticResult.RowHeightCollection = New Dictionary(Of Integer, Integer)
            End If

            Me.QueryStaticResult.RowHeightCollection = Me.IQueryTableStyle.GetValue(Of Dictionary(Of Integer, Integer))("HeaderRowHightCollection")

            If Me.QueryStaticResult.HierarchyChangedCaptions Is Nothing Then
                Me.QueryStaticResult.HierarchyChangedCaptions = New Dictionary(Of String, String)
            End If

            Me.QueryStaticResult.HierarchyChangedCaptions = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("HierarchyChangedCaption")
            Me.QueryStaticResult.DoIHierarchyChangedCaption = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHierarchyChangedCaption")
            Me.QueryStaticResult.DoIHaveSwapedAxes = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveSwapedAxes")

            Me.QueryStaticResult.ColumnWrap = Me.IQueryTableStyle.GetValue(Of String)("colum_wrap_")
            Me.QueryStaticResult.RowWrap = Me.IQueryTableStyle.GetValue(Of String)("row_wrap_")
            Me.QueryStaticResult.DoWeHaveHierarchyStyleCollection = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWehaveHierarchyStyleCollection")
            If Me.QueryStaticResult.DoWeHaveHierarchyStyleCollection Then
                Me.QueryStaticResult.HierarchyStyleCollection = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("HierarchyStyleCollection")
            End If

            Me.QueryStaticResult.DoWehaveExcelSheetHasToreplaceSaveData = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveExcelSheetHasToreplaceSaveData")
            If Me.QueryStaticResult.DoWehaveExcelSheetHasToreplaceSaveData Then
                Me.QueryStaticResult.ExcelSheetNameToReplace = Me.IQueryTableStyle.GetValue(Of String)("ExcelSheetNameToReplace")
                Me.QueryStaticResult.ExcelFilePathToLoad = Me.IQueryTableStyle.GetValue(Of String)("ExcelFilePathToLoad")
                Me.QueryStaticResult.ExcelFileNameToReplace = Me.IQueryTableStyle.GetValue(Of String)("ExcelFileNameToReplace")
            End If

            ' The graph's excluded-series list is replaced only when the style returns a
            ' non-Nothing value, so a missing entry keeps the current list.
            If Not Me.IQueryTableStyle.GetValue(Of Dictionary(Of Integer, String))("GraphExcludedSeriesList") Is Nothing Then
                Me.QueryStaticResult.GraphExcludedSeriesList = Me.IQueryTableStyle.GetValue(Of Dictionary(Of Integer, String))("GraphExcludedSeriesList")
            End If

            If Me.QueryStaticResult.ColumnHierarchyWidthCollection Is Nothing Then
                Me.QueryStaticResult.ColumnHierarchyWidthCollection = New Dictionary(Of String, Integer)
            End If

            Me.QueryStaticResult.ColumnHierarchyWidthCollection = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, Integer))("ColumnHierarchyWidthCollection")
            If Me.RenderAdditionalCfgCompensation Is Nothing Then
                Me.RenderAdditionalCfgCompensation = New Dictionary(Of String, String)
            End If
            ' Assigned through the RenderAdditionalCfgCompensation property, whose getter later
            ' replaces Nothing with an empty dictionary.
            Me.RenderAdditionalCfgCompensation = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("RenderAdditionalCfgCompensation")


            Me.QueryStaticResult.DoIHaveInsertedCols = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveInsertedCols")

            Me.QueryStaticResult.InsertedColsNumber = Me.IQueryTableStyle.GetValue(Of Integer)("InsertedColsNumber")

            Me.QueryStaticResult.DoIHaveInsertedRows = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveInsertedRows")

            Me.QueryStaticResult.InsertedRowsNumber = Me.IQueryTableStyle.GetValue(Of Integer)("InsertedRowsNumber")


            If Me.QueryStaticResult.InsertedColsList Is Nothing Then
                Me.QueryStaticResult.InsertedColsList = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.InsertedColsList = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("InsertedColsList")

            If Me.QueryStaticResult.InsertedRowsList Is Nothing Then
                Me.QueryStaticResult.InsertedRowsList = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.InsertedRowsList = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("InsertedRowsList")


            If Me.QueryStaticResult.InsertedCellsContent Is Nothing Then
                Me.QueryStaticResult.InsertedCellsContent = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.InsertedCellsContent = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("InsertedCellsContent")


            If Me.QueryStaticResult.InsertedCellsFormat Is Nothing Then
                Me.QueryStaticResult.InsertedCellsFormat = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.InsertedCellsFormat = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("InsertedCellsFormat")

            If Me.QueryStaticResult.CellsFormat Is Nothing Then
                Me.QueryStaticResult.CellsFormat = New Dictionary(Of String, String)
            End If

            Me.QueryStaticResult.CellsFormat = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("CellsFormat")
            Me.QueryStaticResult.DoIHaveRowNumbers = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveRowNumbers")
            Me.QueryStaticResult.RowNumbersType = Me.IQueryTableStyle.GetValue(Of String)("RowNumbersType")

            Me.QueryStaticResult.DoWeHaveHidenColsList = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveHidenColsList")
            Me.QueryStaticResult.DoWeHaveHidenRowsList = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveHidenRowsList")
            If Me.QueryStaticResult.HidenColsList Is Nothing Then
                Me.QueryStaticResult.HidenColsList = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.HidenColsList = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("HidenColsList")
            If Me.QueryStaticResult.HidenRowsList Is Nothing Then
                Me.QueryStaticResult.HidenRowsList = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.HidenRowsList = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("HidenRowsList")


            Me.QueryStaticResult.MG_ManualRowsColumnToMergeCollection = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, Integer))("MG_ManualRowsColumnToMergeCollection")

            Me.QueryStaticResult.DoIHaveInsertedCols = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveInsertedCols")

            Me.QueryStaticResult.InsertedColsNumber = Me.IQueryTableStyle.GetValue(Of Integer)("InsertedColsNumber")

            Me.QueryStaticResult.DoIHaveInsertedRows = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveInsertedRows")

            Me.QueryStaticResult.InsertedRowsNumber = Me.IQueryTableStyle.GetValue(Of Integer)("InsertedRowsNumber")


            If Me.QueryStaticResult.InsertedColsList Is Nothing Then
                Me.QueryStaticResult.InsertedColsList = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.InsertedColsList = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("InsertedColsList")

            If Me.QueryStaticResult.InsertedRowsList Is Nothing Then
                Me.QueryStaticResult.InsertedRowsList = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.InsertedRowsList = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("InsertedRowsList")


            If Me.QueryStaticResult.InsertedCellsContent Is Nothing Then
                Me.QueryStaticResult.InsertedCellsContent = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.InsertedCellsContent = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("InsertedCellsContent")

            If Me.QueryStaticResult.InsertedCellsFormat Is Nothing Then
                Me.QueryStaticResult.InsertedCellsFormat = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.InsertedCellsFormat = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("InsertedCellsFormat")

            If Me.QueryStaticResult.CellsFormat Is Nothing Then
                Me.QueryStaticResult.CellsFormat = New Dictionary(Of String, String)
            End If
            Me.QueryStaticResult.CellsFormat = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("CellsFormat")


            ' Image-based style settings for the table and for the graph: a flag, a Bitmap and an
            ' image name for each, read from the style.
            Me.QueryStaticResult.IsItStilSaSlikom_Tablica = Me.IQueryTableStyle.GetValue(Of Boolean)("IsItStilSaSlikom_Tablica")
            Me.QueryStaticResult.StilSaSlikom_Slika_Tablica = Me.IQueryTableStyle.GetValue(Of Bitmap)("StilSaSlikom_Slika_Tablica")
            Me.QueryStaticResult.StilSaSlikom_NazivSlike_Tablica = Me.IQueryTableStyle.GetValue(Of String)("StilSaSlikom_NazivSlike_Tablica")

            Me.QueryStaticResult.IsItStilSaSlikom_Graf = Me.IQueryTableStyle.GetValue(Of Boolean)("IsItStilSaSlikom_Graf")
            Me.QueryStaticResult.StilSaSlikom_Slika_Graf = Me.IQueryTableStyle.GetValue(Of Bitmap)("StilSaSlikom_Slika_Graf")
            Me.QueryStaticResult.StilSaSlikom_NazivSlike_Graf = Me.IQueryTableStyle.GetValue(Of String)("StilSaSlikom_NazivSlike_Graf")

            Me.QueryStaticResult.DoIHaveColNumbers = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveColNumbers")
            Me.QueryStaticResult.ColNumbersType = Me.IQueryTableStyle.GetValue(Of String)("ColNumbersType")

            Me.QueryStaticResult.DoWeHaveRowheight = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveRowhight")
            Me.QueryStaticResult.RowHeight = Me.IQueryTableStyle.GetValue(Of Integer)("RowHeight")

            Me.QueryStaticResult.GraphColorSchema = Me.IQueryTableStyle.GetValue(Of Dictionary(Of Integer, System.Drawing.Color))("GraphColorSchema")
            Me.QueryStaticResult.GraphColorSchemaName = Me.IQueryTableStyle.GetValue(Of String)("GraphColorSchemaName")
            Me.QueryStaticResult.GraphColorSchemaUserDefined = Me.IQueryTableStyle.GetValue(Of Boolean)("GraphColorSchemaUserDefined")

            Me.QueryStaticResult.ScatterGraph = Me.IQueryTableStyle.GetValue(Of Boolean)("ScatterGraph")

            Me.QueryStaticResult.DoIHaveMergedRowsMode = Me.IQueryTableStyle.GetValue(Of Boolean)("DoIHaveMergedRowsMode")

            Me.QueryStaticResult.DoWeHave_Reference_Line_Graph_Low = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_Low")
            Me.QueryStaticResult.Reference_Line_Graph_Value_Low = Me.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Low")

            Me.QueryStaticResult.DoWeHave_Reference_Line_Graph_Mid = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_Mid")
            Me.QueryStaticResult.Reference_Line_Graph_Value_Mid_Low = Me.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Mid_Low")
            Me.QueryStaticResult.Reference_Line_Graph_Value_Mid_High = Me.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Mid_High")

            Me.QueryStaticResult.DoWeHave_Reference_Line_Graph_High = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_High")
            Me.QueryStaticResult.Reference_Line_Graph_Value_High = Me.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_High")

            Me.QueryStaticResult.Pareto = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePareto")

            Me.QueryStaticResult.MeasureAsLabel = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMeasureAsLabel")
            Me.QueryStaticResult.DoWeHaveMeasureAsLabelFormat = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMeasureAsLabelFormat")
            Me.QueryStaticResult.MeasureAsLabelFormat = Me.IQueryTableStyle.GetValue(Of String)("MeasureAsLabelFormat")

            Me.QueryStaticResult.bDoWeHaveBars = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveBars")
            Me.QueryStaticResult.IsItReplaceNULLwithZeros = Me.IQueryTableStyle.GetValue(Of Boolean)("IsItReplaceNULLwithZeros")
            Me.QueryStaticResult.DoWeHaveY_StartFor_Graph = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveY_StartFor_Graph")
            Me.QueryStaticResult.Y_Start_For_Graph = Me.IQueryTableStyle.GetValue(Of Double)("Y_Start_For_Graph")
            Me.QueryStaticResult.DoNotSortMeasuresMiniGraph = Me.IQueryTableStyle.GetValue(Of Boolean)("bDoNotSortMeasuresMiniGraph")
            Me.QueryStaticResult.MeasurePairSeparatePoints = Me.IQueryTableStyle.GetValue(Of Boolean)("MeasurePairSeparatePoints")
            Me.QueryStaticResult.StDev = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveStDev")
            Dim DoWeHave3DsplitterPosition As Boolean
            DoWeHave3DsplitterPosition = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave3DsplitterPosition")
            ' The 3D splitter position is read only when its flag is set; when the flag is off,
            ' Graph3DSplitterPosition keeps its previous value.
            If DoWeHave3DsplitterPosition Then
                Me.QueryStaticResult.DoWeHave3DsplitterPosition = True
                Me.QueryStaticResult.Graph3DSplitterPosition = Me.IQueryTableStyle.GetValue(Of Integer)("Splitter3DPositionPercent")

            Else
                Me.QueryStaticResult.DoWeHave3DsplitterPosition = False
            End If

            Me.QueryStaticResult.WatterFalls = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveWatterFalls")
            Me.QueryStaticResult.Graph3D = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveGraph3D")

            Me.QueryStaticResult.doWeHaveLabelsAngle = Me.IQueryTableStyle.GetValue(Of Boolean)("doWeHaveGraphLabelRotation")
            Me.QueryStaticResult.Labels_angle = Me.IQueryTableStyle.GetValue(Of Integer)("Graph_label_rotation")

            Me.QueryStaticResult.doWeHaveLineThickness = Me.IQueryTableStyle.GetValue(Of Boolean)("doWeHaveLineThickness")
            ' Without the override flags, line thickness is fixed at 2 and point size at 5,
            ' whatever is stored for them.
            If Not Me.QueryStaticResult.doWeHaveLineThickness Then
                Me.QueryStaticResult.LineThickness = 2
            Else
                Me.QueryStaticResult.LineThickness = Me.IQueryTableStyle.GetValue(Of Integer)("Graph_line_thickness")
            End If

            Me.QueryStaticResult.doWeHavePointSize = Me.IQueryTableStyle.GetValue(Of Boolean)("doWeHavePointSize")
            If Not Me.QueryStaticResult.doWeHavePointSize Then
                Me.QueryStaticResult.PointSize = 5
            Else
                Me.QueryStaticResult.PointSize = Me.IQueryTableStyle.GetValue(Of Integer)("Graph_point_size")
            End If

            Me.QueryStaticResult.ColapsExpandExtraColumns = Me.IQueryTableStyle.GetValue(Of Boolean)("ColapsExpandExtraColumns")
            ' The ColapsExpandExtraColumns setter writes the value into the table style and into
            ' QueryStaticResult as well, so this line also saves the value just read back into the
            ' style.
            Me.ColapsExpandExtraColumns = Me.QueryStaticResult.ColapsExpandExtraColumns

            Dim bDoWeHaveAddMGconfig As Boolean = Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAddMGconfig")
            If bDoWeHaveAddMGconfig Then
                Me.RenderAdditionalCfg = Me.IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("AddMGconfig")
            End If
            ' Zoom starts at 1 on every call, and the stored values are applied only when the
            ' stored ZoomActual is above 0. In that case ZoomPrevious is taken as stored, whatever
            ' its value; for example, a stored 1.5 and 1 give an actual zoom of 1.5 and a previous
            ' zoom of 1.
            Me.QueryStaticResult.ZoomActual = 1
            Me.QueryStaticResult.ZoomPrevious = 1
            Me.ZoomActual = 1
            Me.ZoomPrevious = 1
            Dim oZoomActual As Single = Me.IQueryTableStyle.GetValue(Of Single)("ZoomActual")
            If oZoomActual > 0 Then
                Me.QueryStaticResult.ZoomActual = Me.IQueryTableStyle.GetValue(Of Single)("ZoomActual")
                Me.QueryStaticResult.ZoomPrevious = Me.IQueryTableStyle.GetValue(Of Single)("ZoomPrevious")
                Me.ZoomActual = Me.IQueryTableStyle.GetValue(Of Single)("ZoomActual")
                Me.ZoomPrevious = Me.IQueryTableStyle.GetValue(Of Single)("ZoomPrevious")
            End If
            '------------ Merge rows setting ----------------------
            If Me.IQueryTableStyle.GetValue(Of String)("MergeRows") = "FALSE" Then
                Me.QueryStaticResult.bMergeRows = False
            Else
                Me.QueryStaticResult.bMergeRows = True
            End If

            '------------ Merge columns setting ----------------------
            If Me.IQueryTableStyle.GetValue(Of String)("MergeColumns") = "FALSE" Then
                Me.QueryStaticResult.bMergeColumns = False
            Else
                Me.QueryStaticResult.bMergeColumns = True
            End If


            Dim qms As QueryMeasure
            For Each qms In Me.QueryStaticResult.QueryMeasures

                ' A measure uses a user format only when its DoWeHaveMeasureFormat_ key is
                ' non-empty and not "NO". The format then comes from the MeasureFormat_ key and is
                ' copied into FormatStringToUse; the off branch leaves FormatStringToUse as it
                ' was.
                If _
                    String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("DoWeHaveMeasureFormat_" & qms.MeasureName)) _
                    Or Me.IQueryTableStyle.GetValue(Of String)("DoWeHaveMeasureFormat_" & qms.MeasureName) = "NO" Then
                    qms.UseFormatStringUser = False
                Else
                    qms.FormatStringUser = Me.IQueryTableStyle.GetValue(Of String)("MeasureFormat_" & qms.MeasureName)
                    qms.FormatStringToUse = qms.FormatStringUser

                    qms.UseFormatStringUser = True
                End If
            Next

            Dim iPom3 As Integer

            ' Restrictions apply only when sDoWeHaveRestrictions is exactly "1", and then each
            ' action permission is read from the style. Any other value turns every permission on
            ' and clears the restrictions flag.
            If Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("sDoWeHaveRestrictions")) AndAlso Me.IQueryTableStyle.GetValue(Of String)("sDoWeHaveRestrictions") = "1" Then
                iPom3 = 1
            Else
                iPom3 = 0
            End If
            If iPom3 <> 0 Then
                Me.QueryStaticResult.bDoWeHaveRestrictions_QTR = True
                Me.QueryStaticResult.bAddDimension_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bAddDimension")
                Me.QueryStaticResult.bRemoveDimension_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bRemoveDimension")
                Me.QueryStaticResult.bRemove_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bRemove")
                Me.QueryStaticResult.bIsolate_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bIsolate")

                Me.QueryStaticResult.bDrillDown_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bDrillDown")
                Me.QueryStaticResult.bDrillUp_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bDrillUp")
                Me.QueryStaticResult.bPushToFilter_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bPushToFilter")
                Me.QueryStaticResult.bMoveToAxis_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bMoveToAxis")
                Me.QueryStaticResult.bPushAndReplace_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bPushAndReplace")
                Me.QueryStaticResult.bReplaceDimension_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bReplaceDimension")
                Me.QueryStaticResult.bFilter_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bFilter")
                Me.QueryStaticResult.bDrillThrough_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bDrillThrough")
                Me.QueryStaticResult.bOrganizeMembers_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bOrganizeMembers")
                Me.QueryStaticResult.bCreateMeasure_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bCreateMeasure")
                Me.QueryStaticResult.bAddRemoveMembers_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bAddRemoveMembers")
                Me.QueryStaticResult.bAddFunction_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bAddFunction")
                Me.QueryStaticResult.bShowMe_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bShowMe")
                Me.QueryStaticResult.bHowMany_QTR = Me.IQueryTableStyle.GetValue(Of Boolean)("bHowMany")
            Else
                Me.QueryStaticResult.bDoWeHaveRestrictions_QTR = False
                Me.QueryStaticResult.bAddDimension_QTR = True
                Me.QueryStaticResult.bRemoveDimension_QTR = True
                Me.QueryStaticResult.bRemove_QTR = True
                Me.QueryStaticResult.bIsolate_QTR = True
                Me.QueryStaticResult.bDrillDown_QTR = True
                Me.QueryStaticResult.bDrillUp_QTR = True
                Me.QueryStaticResult.bPushToFilter_QTR = True
                Me.QueryStaticResult.bMoveToAxis_QTR = True
                Me.QueryStaticResult.bPushAndReplace_QTR = True
                Me.QueryStaticResult.bReplaceDimension_QTR = True
                Me.QueryStaticResult.bFilter_QTR = True
                Me.QueryStaticResult.bDrillThrough_QTR = True
                Me.QueryStaticResult.bOrganizeMembers_QTR = True
                Me.QueryStaticResult.bCreateMeasure_QTR = True
                Me.QueryStaticResult.bAddRemoveMembers_QTR = True
                Me.QueryStaticResult.bAddFunction_QTR = True
                Me.QueryStaticResult.bShowMe_QTR = True
                Me.QueryStaticResult.bHowMany_QTR = True
            End If

        Catch ex As Exception
            MessageBox.Show("SetTableExtendedTableProperties_Initialize - Static", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    Private bColapsExpandExtraColumns As Boolean = False
    ''' <summary>
    ''' The setter keeps three copies equal: the local flag, the table style entry and
    ''' QueryStaticResult. Setting it therefore needs both IQueryTableStyle and QueryStaticResult to
    ''' be non-Nothing.
    ''' </summary>
    Public Property ColapsExpandExtraColumns() As Boolean
        Get
            Return Me.bColapsExpandExtraColumns
        End Get
        Set(ByVal Value As Boolean)
            Me.bColapsExpandExtraColumns = Value
            Me.IQueryTableStyle.SetValue("ColapsExpandExtraColumns", Value)
            Me.QueryStaticResult.ColapsExpandExtraColumns = Value
        End Set
    End Property

    ''' <summary>
    ''' Applies saved header-column widths from the table style, then the data-column widths and
    ''' header row heights held by QueryStaticResult. BeginUpdate always runs, but EndUpdate runs
    ''' only when DoIhaveToRedrawGrid is True, so a caller that passes False must call EndUpdate
    ''' itself. After an exception EndUpdate is not called.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_SetFixColumnWidth(Optional ByVal DoIhaveToRedrawGrid As Boolean = True)
        Try
            Me.GridQueryControl.BeginUpdate()
            Dim iWith As Integer = 0
            Dim oQSRH As QueryStaticReportHierarchy

            For i As Integer = 0 To Me.QueryStaticResult.FixedColumnCount - 1
                Dim strH As String
                If Me.QueryStaticResult.FixedRowCount > 0 Then
                    ' Only the last fixed grid row is examined, and only when QueryStaticResult
                    ' reports at least one fixed row. Its user data is either a
                    ' QueryStaticReportHierarchy, whose unique name is the key, or a string.
                    If (TypeOf Me.GridQueryControl.GetUserData(Me.GridQueryControl.Rows.Fixed - 1, i) Is QueryStaticReportHierarchy) Then
                        oQSRH = CType(Me.GridQueryControl.GetUserData(Me.GridQueryControl.Rows.Fixed - 1, i), QueryStaticReportHierarchy)

                        iWith = Me.IQueryTableStyle.GetValue(Of Integer)("colum_width_" & oQSRH.HierarchyUniqueName)

                        ' A saved -1 hides the column and a positive value sets its width. A value
                        ' of 0, or no saved value, leaves the current width as it is.
                        If iWith = -1 Then
                            Me.GridQueryControl.Cols(i).Width = 0
                        Else
                            If iWith > 0 Then
                                Me.GridQueryControl.Cols(i).Width = iWith
                            End If
                        End If

                    ElseIf (TypeOf Me.GridQueryControl.GetUserData(Me.GridQueryControl.Rows.Fixed - 1, i) Is String) Then

                        ' String user data must contain "||||" and split into at least three
                        ' parts, with a non-empty third part; otherwise the column is skipped. For
                        ' "x||||y||||[Date].[Year]" the width is read from
                        ' colum_width_[Date].[Year].
                        strH = CStr(Me.GridQueryControl.GetUserData(Me.GridQueryControl.Rows.Fixed - 1, i))
                        If (String.IsNullOrEmpty(strH)) Then
                            Continue For

                        End If
                        If Not strH.Contains("||||") Then
                            Continue For
                        End If

                        Dim strH2 As String()

                        strH2 = Split(strH, "||||")
                        If strH2.Length < 3 Then Continue For

                        If String.IsNullOrEmpty(strH2(2)) Then
                            Continue For
                        End If

                        strH = strH2(2)

                        iWith = Me.IQueryTableStyle.GetValue(Of Integer)("colum_width_" & strH)

                        If iWith = -1 Then
                            Me.GridQueryControl.Cols(i).Width = 0
                        Else
                            If iWith > 0 Then
                                Me.GridQueryControl.Cols(i).Width = iWith
                            End If
                        End If
                    End If


                End If

            Next

            ' Data-column widths are skipped while an active MiniGraph is present. Header row
            ' heights are always applied.
            If Me.MiniGraph Is Nothing OrElse Not Me.MiniGraph.Active Then
                Me.QueryStaticResult.SetColumnsWidth(Me.GridQueryControl, True)
            End If

            Me.QueryStaticResult.SetHeaderRowHeight(Me.GridQueryControl, True)

            If DoIhaveToRedrawGrid Then
                Me.GridQueryControl.EndUpdate()
            End If

        Catch ex As Exception
            MessageBox.Show("SetExtendedTableProperties_Width - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Paints whole data rows blue when the first column's user data is an AdomdClient Member whose
    ''' UniqueName equals one fixed unique name. For each data cell of such a row, a named style is
    ''' created from the cell's current style, or an existing one is reused; for row 4, column 2 the
    ''' name is New_Row_Member_Style12_4. A style that already exists keeps its earlier properties
    ''' apart from the new BackColor.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_SetRowColors_CPTS()

        Try
            Me.GridQueryControl.BeginUpdate()
            Dim oCS_prev1 As CellStyle
            Dim oCS1 As CellStyle


            oCS_prev1 = Nothing
            oCS1 = Nothing


            For iRow As Integer = Me.GridQueryControl.Rows.Fixed To Me.GridQueryControl.Rows.Count - 1

                If (TypeOf Me.GridQueryControl.GetUserData(iRow, 0) Is Microsoft.AnalysisServices.AdomdClient.Member) Then
                    If CType(Me.GridQueryControl.GetUserData(iRow, 0), Member).UniqueName = "[Customer].[hCountry].[Country].&[Canada]" Then
                        For iColPom As Integer = Me.GridQueryControl.Cols.Fixed To Me.GridQueryControl.Cols.Count - 1

                            oCS1 = Me.GridQueryControl.GetCellStyle(iRow, iColPom)

                            ' A Nothing result from Styles(name) is taken to mean the style does
                            ' not exist yet.
                            If (Not Me.GridQueryControl.Styles("New_Row_Member_Style1" & iColPom.ToString() & "_" & iRow.ToString()) Is Nothing) Then

                                oCS_prev1 = Me.GridQueryControl.Styles("New_Row_Member_Style1" & iColPom.ToString() & "_" & iRow.ToString())

                            Else
                                oCS_prev1 = Me.GridQueryControl.Styles.Add("New_Row_Member_Style1" & iColPom.ToString() & "_" & iRow.ToString(), oCS1)

                            End If
                            oCS_prev1.BackColor = System.Drawing.Color.Blue
                            Me.GridQueryControl.SetCellStyle(iRow, iColPom, oCS_prev1)
                        Next


                    End If
                End If
            Next
            Me.GridQueryControl.EndUpdate()

        Catch ex As Exception
            MessageBox.Show("SetExtendedTableProperties_Width - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Reapplies the results-mode rendering and then the saved column widths, reading the display
    ''' and results mode from QueryStaticResult. The call is skipped while the subtotal view is
    ''' shown, or was the previous view. KPI image lists are passed only for small tables that are
    ''' not in MembersOnly mode.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_Apply_On_CPTS()
        Dim bUseCPisNormal As Boolean
        Dim currDisplayMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum
        Dim currResultsMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum
        currDisplayMode = Me.QueryStaticResult.DisplayMode
        currResultsMode = Me.QueryStaticResult.ResultsMode

        bUseCPisNormal = False

        ' More than 250 rows or columns, or MembersOnly mode, selects the plain rendering without
        ' KPI images. For example, 300 rows and 10 columns selects it, while 200 rows and 200
        ' columns in PartialMember mode keeps the images.
        If (Me.QueryStaticResult.RowCount > 250 OrElse Me.QueryStaticResult.ColumnCount > 250) OrElse currDisplayMode = DisplayModeEnum.MembersOnly Then
            bUseCPisNormal = True
        End If

        If bUseCPisNormal = True Then
            ' VB's Or evaluates both flags. Either flag being True skips the rebuild and the width
            ' reapplication.
            If Not (Me.QueryStaticResult.IsNormalPlusSubTotalView = True Or Me.QueryStaticResult.IsNormalPlusSubTotalView_PreviousView) Then
                Me.QueryStaticResult.SetTableResultsMode_TableExtended(Me.GridQueryControl, currResultsMode, Nothing, Nothing)
                ' Widths are reapplied after the mode rebuild, so the saved header widths survive
                ' the new layout.
                Me.SetTableExtendedTableProperties_SetFixColumnWidth()
            End If
        Else
            If Not (Me.QueryStaticResult.IsNormalPlusSubTotalView = True Or Me.QueryStaticResult.IsNormalPlusSubTotalView_PreviousView) Then
                Me.QueryStaticResult.SetTableResultsMode_TableExtended(Me.GridQueryControl, currResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
                Me.SetTableExtendedTableProperties_SetFixColumnWidth()
            End If

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Empty here; subclasses fill the grid for the MembersOnly mode.
    ''' </summary>
    Friend Overridable Sub DisplayCellsetSimple()

    End Sub

    ''' <summary>
    ''' Empty here; subclasses fill the grid for the partial-member mode. DisplayCellSet also calls
    ''' this for FullMember.
    ''' </summary>
    Friend Overridable Sub DisplayCellsetPartial()

    End Sub

    ''' <summary>
    ''' Empty here; only SetTableExtendedProperties_DisplayCellSet calls it, for the FullMember
    ''' mode.
    ''' </summary>
    Friend Overridable Sub DisplayCellsetFull()

    End Sub

#Region " Parsing & Rendering "

    Protected Overridable Sub ParseTableStyle()
    End Sub

    ''' <summary>
    ''' Returns False in this class, so a caller sees every style string as not parsed unless a
    ''' subclass overrides this.
    ''' </summary>
    Protected Overridable Function ParseTableStyleString(ByVal MyParseString As String) As Boolean
        Return False
    End Function

    Protected Overridable Sub PrepareTableStyle()
    End Sub

#End Region

#Region " Event "

    ''' <summary>
    ''' Central point for all PropertyEnum notifications, including header clicks. It does nothing
    ''' here, so nothing is reported until a subclass overrides it.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
    End Sub

#End Region

    ''' <summary>
    ''' Forwards a header click only when the header exists and has a popup menu, passing the header
    ''' object as the data. Clicks on headers without a menu are dropped.
    ''' </summary>
    Private Sub OnHeaderClick(ByRef Sender As Object, ByVal e As GarroTix.Controls.ControlBase.SuperHeaderClickEventArgs) Handles MyBase.HeaderClick
        If e.Header Is Nothing Then
            Return
        End If

        If e.Header.PopupMenu Is Nothing Then
            Return
        End If

        Me.OnPropertyChanged(PropertyEnum.HeaderClick, e.Header)
    End Sub

    ''' <summary>
    ''' Same rules as a single click, reported as HeaderDoubleClick.
    ''' </summary>
    Private Sub OnHeaderDoubleClick(ByRef Sender As Object, ByVal e As GarroTix.Controls.ControlBase.SuperHeaderClickEventArgs) Handles MyBase.HeaderDoubleClick
        If e.Header Is Nothing Then
            Return
        End If

        If e.Header.PopupMenu Is Nothing Then
            Return
        End If


        Me.OnPropertyChanged(PropertyEnum.HeaderDoubleClick, e.Header)
    End Sub

    ''' <summary>
    ''' Returns Nothing in this class and shadows the base member. Every method here that touches
    ''' the grid depends on a subclass override; without it, each such call throws inside its Try
    ''' and shows that method's error box.
    ''' </summary>
    Public Overridable Shadows ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' The table style read and written by every settings method here. It also serves the
    ''' IQueryStaticResult interface.
    ''' </summary>
    Public Overridable ReadOnly Property IQueryTableStyle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryStaticResult.IQueryTableStyle
        Get
            Return Me.mvarIQueryTableStyle
        End Get
    End Property

    Public Overridable ReadOnly Property QueryStaticResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStaticResult Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryStaticResult.QueryStaticResult
        Get
            Return Me.mvarQueryStaticResult
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the same field as QueryStaticResult. The setter casts with CType, so an
    ''' ITableResult that is not a QueryStaticResult throws InvalidCastException, while Nothing is
    ''' stored as Nothing.
    ''' </summary>
    Public Overridable Property TableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryStaticResult.TableResult
        Get
            Return Me.mvarQueryStaticResult
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult)
            Me.mvarQueryStaticResult = CType(value, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStaticResult)
        End Set
    End Property

    ''' <summary>
    ''' Handles MenuRefresh.Click and does nothing here.
    ''' </summary>
    Public Overridable Sub OnMenuRefresh(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRefresh.Click
    End Sub

    ''' <summary>
    ''' Required by ILocalization; empty in this class.
    ''' </summary>
    Public Overridable Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
    End Sub

#Region " Instance Variables "

    ''' <summary>
    ''' The language starts as Default, and the culture stays Nothing until something assigns it.
    ''' </summary>
    Protected mvarSelectedLanguage As LanguageEnum = LanguageEnum.Default
    Protected mvarCulture As CultureInfo
#End Region

    ''' <summary>
    ''' Stores the language only. ResetLocalization is not called, so a new language has no visible
    ''' effect until a subclass acts on it.
    ''' </summary>
    Public Overridable Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return Me.mvarSelectedLanguage
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            Me.mvarSelectedLanguage = Value
        End Set
    End Property

End Class
End Namespace
