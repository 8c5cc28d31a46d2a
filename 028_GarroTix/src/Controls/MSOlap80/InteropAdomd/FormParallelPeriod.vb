' Dialog for building a list of parallel-period definitions for a plain member, a time member or a
' range member, shown as rows of a C1FlexGrid with level, lag, option and aggregate-name columns.
' Each constructor sets the member fields, the default action and the level list, then calls
' InitialiseControls, which builds the grid header and combo lists and loads any existing
' CPParallelPeriods as rows. Grid events and the add, remove and clear labels keep the rows and
' their generated names consistent, and call CheckValues to decide whether OK is enabled. On OK,
' PrepareParallePeriods turns the grid rows into CPParallelPeriod objects in
' mvarCPParallelPeriods. The form sets mvarDialogOk and hides only if no name clash was flagged,
' and the caller then reads the CPParallelPeriods property.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports GarroTix.Controls.ControlBase
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.InteropAdomd


Namespace Controls.MSOlap80.InteropAdomd
Public Class FormParallelPeriod
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Class Varaiables"
    ''' <summary>
    ''' The member the periods are built for. It is Nothing when the dialog was opened for a range
    ''' member, and the name builders test it to choose the name pattern and the CPParallelPeriod
    ''' constructor.
    ''' </summary>
    Private mvarMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
    Private mvarMemberTime As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember
    ''' <summary>
    ''' Set only by the range-member constructor, which leaves mvarMember Nothing; the other two
    ''' constructors set this to Nothing.
    ''' </summary>
    Private mvarRangeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember
    ''' <summary>
    ''' Level whose hierarchy supplies the level combo list and the caption lookup on OK; its
    ''' caption is also the default level of a new row.
    ''' </summary>
    Private mvarLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
    ''' <summary>
    ''' Level of the time member's first period-to-date entry; when set, generated names get a
    ''' "_&lt;caption&gt;TD" suffix.
    ''' </summary>
    Private mvarPTDLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

    ''' <summary>
    ''' Grid column indexes. Column 0 is the fixed row-number column, and RowColChange also uses the
    ''' literal indexes 3 and 4 for the option and name columns.
    ''' </summary>
    Const COLUMN_NUMBER As Integer = 0
    Const COLUMN_LEVEL As Integer = 1
    Const COLUMN_LAG As Integer = 2
    Const COLUMN_OPTION As Integer = 3
    Const COLUMN_NAME As Integer = 4

    Const MAX_FILTER_CONDITIONS As Integer = 10

    Const VALUE_UNDEFINED As String = ""
    ''' <summary>
    ''' Placeholder in the name column of Single rows; BeforeEdit and StartEdit refuse edits there
    ''' while the row's option is Single.
    ''' </summary>
    Const VALUE_NOT_APPLICABLE As String = "(n/a)"

    ''' <summary>
    ''' Pipe-separated level captions assigned as the level column's ComboList, where C1FlexGrid
    ''' shows each pipe-delimited entry as a drop-down item.
    ''' </summary>
    Private mvarLevelNames As String = ""
    ''' <summary>
    ''' Pipe-separated lag choices, filled with 1 to 100 by InitialiseControls.
    ''' </summary>
    Private mvarNumbers As String = ""
    ''' <summary>
    ''' Option choices for the option column; the time and range constructors cut this to Aggregate
    ''' alone when their default action is aggregate.
    ''' </summary>
    Private mvarOptions As String = "Single|Aggregate"
    ''' <summary>
    ''' Decides whether OnButtonAddFilter starts a new row as Aggregate with a generated name or as
    ''' Single with the n/a placeholder.
    ''' </summary>
    Private mvarDefaultAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption = Server.CPParallelPeriod.CPOption.cpNone
    ''' <summary>
    ''' True when the time member has period-to-date entries, and always True for a range member.
    ''' CheckValues requires a name, and unlocks txtAggregateName, for Aggregate rows only while
    ''' this is set.
    ''' </summary>
    Private mvarIsPTDDefined As Boolean = False
    ''' <summary>
    ''' Result collection, created on first use by PrepareParallePeriods or the CPParallelPeriods
    ''' property.
    ''' </summary>
    Private mvarCPParallelPeriods As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods
    Private MCPx As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember
    ''' <summary>
    ''' Row cap: the add label is disabled once the number of data rows reaches this value.
    ''' </summary>
    Private MaxFiltersToAdd As Integer = 36
    ''' <summary>
    ''' Set by PrepareParallePeriods on an aggregate-name clash and reset at the start of each OK
    ''' click; while it is set, OK leaves the dialog open.
    ''' </summary>
    Dim IfError As Boolean = False
#End Region

#Region "Class Constructors"

    ''' <summary>
    ''' Builds the dialog for a plain member. A CPMember whose option is cpPeriodDefined makes new
    ''' rows default to Aggregate, but the option list still offers both choices, and the
    ''' period-to-date flag stays False.
    ''' </summary>
    Public Sub New(ByRef MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member, Optional ByVal MCP As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing)
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()
        '
        mvarMember = MyMember
        mvarRangeMember = Nothing
        ' MyMember must not be Nothing, since its Level is read at once.
        mvarLevel = mvarMember.Level
        '
        If Not MCP Is Nothing Then
            If MCP.CPMemberOption = Server.CPMember.CPOption.cpPeriodDefined Then
                mvarDefaultAction = Server.CPParallelPeriod.CPOption.cpAggregate
            End If
        End If
        '
        txtMember.Text = mvarMember.MemberCaption
        ' The default aggregate caption is the member caption with a PP_ prefix, so a member "Q1"
        ' gives "PP_Q1".
        txtAggregateName.Text = "PP_" & mvarMember.MemberCaption
        MCPx = MCP
        ' No collection is passed, so the grid starts with only its header and the level list
        ' covers the whole hierarchy of the member's level.
        InitialiseControls()
        'init form colors
        InitColors()

    End Sub

    ''' <summary>
    ''' Builds the dialog for a time member. It loads the member's existing parallel periods and,
    ''' when there are period-to-date entries, switches the level context to the level of the first
    ''' entry.
    ''' </summary>
    Public Sub New(ByRef MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()
        '
        mvarMember = MyMember.Member
        mvarRangeMember = Nothing
        mvarLevel = mvarMember.Level
        '
        txtMember.Text = mvarMember.MemberCaption
        txtAggregateName.Text = MyMember.DefaultAggregateCaption
        '
        mvarIsPTDDefined = (MyMember.CPPeriodsToDates.Count > 0)
        mvarPTDLevel = Nothing
        If mvarIsPTDDefined Then
            Dim MyPeriodsToToCaption As String = MyMember.Caption
            ' Only the first period-to-date entry is used, both for the name suffix and for the
            ' level context below.
            mvarPTDLevel = MyMember.CPPeriodsToDates(0).Level
            If Not mvarPTDLevel Is Nothing Then
                ' With member caption "Jan" and period-to-date level "Year", the default name
                ' becomes "PP_Jan_YearTD".
                txtAggregateName.Text = "PP_" & mvarMember.MemberCaption & "_" & mvarPTDLevel.Caption & "TD"
            End If
        End If
        '
        mvarLevelNames = ""
        ' An aggregate default action makes new rows Aggregate and also removes Single from the
        ' option list.
        If MyMember.DefaultAction = Server.CPParallelPeriod.CPOption.cpAggregate Then
            mvarDefaultAction = Server.CPParallelPeriod.CPOption.cpAggregate
            mvarOptions = "Aggregate" 'only Aggregate Option
        End If
        ' A failure in this block is swallowed. If mvarLevelNames is still empty afterwards,
        ' InitialiseControls builds the full list from whatever mvarLevel holds by then.
        Try
            If Not MyMember.CPPeriodsToDates Is Nothing AndAlso MyMember.CPPeriodsToDates.Count > 0 Then
                Dim CPPTD As Server.CPPeriodsToDate = MyMember.CPPeriodsToDates(0)
                Dim CPLevel As Server.Level = CPPTD.Level
                ' When it is set, mvarLevel becomes the period-to-date level. New rows default to it, and
                ' level lookup on OK searches its hierarchy.
                If CPLevel Is Nothing Then Exit Try
                mvarLevel = CPLevel
                ' Captions are collected in the hierarchy's Levels order up to and including the
                ' period-to-date level, then the loop stops. For example, levels Year, Quarter,
                ' Month with period-to-date level Quarter give "Year|Quarter".
                If Not mvarLevel.Heirarchy Is Nothing AndAlso Not mvarLevel.Heirarchy.Levels Is Nothing AndAlso mvarLevel.Heirarchy.Levels.Count > 0 Then
                    For n As Integer = 0 To mvarLevel.Heirarchy.Levels.Count - 1
                        If mvarLevelNames <> "" Then mvarLevelNames = mvarLevelNames & "|"
                        mvarLevelNames = mvarLevelNames & mvarLevel.Heirarchy.Levels(n).Caption
                        If mvarLevel.Heirarchy.Levels(n).Caption = mvarLevel.Caption Then Exit For
                    Next n
                End If
            End If
        Catch ex As Exception
        End Try
        ' A caption stored on the existing collection replaces the generated default, but only
        ' when periods exist and the default action is aggregate.
        If Not MyMember.CPParallelPeriods Is Nothing AndAlso MyMember.CPParallelPeriods.Count > 0 AndAlso MyMember.DefaultAction = Server.CPParallelPeriod.CPOption.cpAggregate Then
            If Not String.IsNullOrEmpty(MyMember.CPParallelPeriods.DefaultAggregateCaption) Then
                txtAggregateName.Text = MyMember.CPParallelPeriods.DefaultAggregateCaption
            End If
        End If
        ' A non-empty list is kept by InitialiseControls instead of being rebuilt from the whole
        ' hierarchy.
        InitialiseControls(MyMember.CPParallelPeriods, mvarLevelNames)
        'init form colors
        InitColors()
    End Sub

    ''' <summary>
    ''' Builds the dialog for a range member. mvarMember stays Nothing, so every name builder and
    ''' PrepareParallePeriods take their range branch.
    ''' </summary>
    Public Sub New(ByRef MyRangeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()
        '
        mvarMember = Nothing
        mvarRangeMember = MyRangeMember
        mvarLevel = mvarRangeMember.Level
        '
        txtMember.Text = mvarRangeMember.Caption
        txtAggregateName.Text = MyRangeMember.DefaultAggregateCaption
        ' Forced True, so CheckValues treats Aggregate rows as needing a name and unlocks
        ' txtAggregateName.
        mvarIsPTDDefined = True
        If MyRangeMember.DefaultAction = Server.CPParallelPeriod.CPOption.cpAggregate Then
            mvarDefaultAction = Server.CPParallelPeriod.CPOption.cpAggregate
            mvarOptions = "Aggregate" 'only Aggregate Option
        End If
        ' No level names are passed, so the combo list spans the full hierarchy of the range
        ' member's level.
        InitialiseControls(MyRangeMember.CPParallelPeriods)
        'init form colors
        InitColors()
    End Sub

#End Region

#Region "Class Fields"

    ''' <summary>
    ''' Chooses the C1 visual style and panel colours from the type of the current ToolStripManager
    ''' renderer; Select Case True runs the first Case that evaluates True.
    ''' </summary>
    Private Sub InitColors()
        Try
            Select Case True
                ' GetType Is compares exact runtime types, so a renderer that derives from one of
                ' these classes falls through to Case Else.
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                    PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                    PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            ' The form background ends up white whichever style was picked, and also when the type
            ' check throws.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try

    End Sub

#End Region

#Region "Class Methods"

    ''' <summary>
    ''' Sets localised captions, rebuilds the grid with a fixed header row and number column, and
    ''' fills the three combo lists. It then appends one row per existing parallel period and
    ''' updates the action labels and the OK state.
    ''' </summary>
    Private Sub InitialiseControls(Optional ByRef MyCPParallelPeriods As Server.CPParallelPeriods = Nothing, Optional ByRef MyLevelNames As String = "")
        ' Caption failures are swallowed, so a missing resource does not stop the grid setup
        ' below.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            LabelName.Text = My.Resources.CubePlayerLocalization.LABEL_SELECTED_MEMBER
            LabelFilterConditions.Text = My.Resources.CubePlayerLocalization.LABEL_PERIODS
            LabelFilterExpression.Text = My.Resources.CubePlayerLocalization.LABEL_AGGREGATE_NAME
            LabelAddFilter.Text = My.Resources.CubePlayerLocalization.LABEL_ADD_PERIOD
            LabelRemoveFilter.Text = My.Resources.CubePlayerLocalization.LABEL_REMOVE_PERIOD
            LabelClearAllFilters.Text = My.Resources.CubePlayerLocalization.LABEL_CLEAR_ALL_PERIODS
        Catch ex As Exception
        End Try
        '
        Try
            LabelAddFilter.Enabled = True
            LabelRemoveFilter.Enabled = False
            LabelClearAllFilters.Enabled = False
            '
            Dim CellStyleFixedRow As CellStyle = Me.C1FlexMemberFilter.Styles.Add("FixedRow")
            CellStyleFixedRow.Font = New Font(C1FlexMemberFilter.Font, FontStyle.Regular)
            CellStyleFixedRow.BackColor = Color.DarkBlue
            CellStyleFixedRow.ForeColor = Color.White
            CellStyleFixedRow.TextAlign = TextAlignEnum.CenterCenter
            '
            Dim CellStyleFixedCol As CellStyle = Me.C1FlexMemberFilter.Styles.Add("FixedCol")
            CellStyleFixedCol.Font = New Font(C1FlexMemberFilter.Font, FontStyle.Regular)
            CellStyleFixedCol.BackColor = Color.DarkBlue
            CellStyleFixedCol.ForeColor = Color.White
            CellStyleFixedCol.TextAlign = TextAlignEnum.LeftCenter
            '
            With Me.C1FlexMemberFilter
                ' Redraw stays off while the grid is reset, so intermediate layouts are not
                ' painted.
                .Redraw = False
                ' Setting the counts and fixed counts to zero before Clear drops any earlier
                ' layout. The grid then gets one fixed header row and five columns matching the
                ' COLUMN_ constants.
                .Rows.Count = 0
                .Rows.Fixed = 0
                .Cols.Count = 0
                .Cols.Fixed = 0
                .Clear()
                .Styles.Clear()
                .Styles.EmptyArea.BackColor = Color.LightSteelBlue
                .Rows.Count = 1
                .Cols.Count = 5
                .Rows.Fixed = 1
                .Cols.Fixed = 1
                '
                .Cols(COLUMN_NUMBER).Width = 30
                .Cols(COLUMN_LEVEL).Width = 150
                .Cols(COLUMN_LAG).Width = 45
                .Cols(COLUMN_OPTION).Width = 100
                .Cols(COLUMN_NAME).Width = 200
                .Rows.Item(0).Style = CellStyleFixedRow
                .Cols.Item(0).Style = CellStyleFixedCol
                .Item(0, COLUMN_NUMBER) = My.Resources.CubePlayerLocalization.ELEMENT_ITEMS
                .Item(0, 1) = My.Resources.CubePlayerLocalization.Z0027_LEVEL
                .Item(0, 2) = My.Resources.CubePlayerLocalization.Z0054_LAG
                .Item(0, 3) = My.Resources.CubePlayerLocalization.LABEL_OPTIONS
                .Item(0, 4) = My.Resources.CubePlayerLocalization.LABEL_AGGREGATE_NAME
                '
                If Not mvarLevel Is Nothing AndAlso MyLevelNames = "" Then
                    If Not mvarLevel.Heirarchy Is Nothing Then
                        If Not mvarLevel.Heirarchy.Levels Is Nothing Then
                            If mvarLevel.Heirarchy.Levels.Count > 0 Then
                                For n As Integer = 0 To mvarLevel.Heirarchy.Levels.Count - 1
                                    If mvarLevelNames <> "" Then mvarLevelNames = mvarLevelNames & "|"
                                    mvarLevelNames = mvarLevelNames & mvarLevel.Heirarchy.Levels(n).Caption
                                Next n
                            End If
                        End If
                    End If
                End If
                .Cols(COLUMN_LEVEL).ComboList = mvarLevelNames
                '
                mvarNumbers = ""
                ' Lag choices are the strings 1 to 100, giving "1|2|...|100".
                For n As Integer = 1 To 100
                    If mvarNumbers <> "" Then mvarNumbers = mvarNumbers & "|"
                    mvarNumbers = mvarNumbers & n.ToString
                Next
                .Cols(COLUMN_LAG).ComboList = mvarNumbers
                .Cols(COLUMN_OPTION).ComboList = mvarOptions
                .Refresh()
                .Redraw = True
            End With
            ' With no existing periods the grid keeps just its header, and only the add label is
            ' enabled.
            If MyCPParallelPeriods Is Nothing Then Exit Sub
            If MyCPParallelPeriods.Count <= 0 Then Exit Sub
            '
            Dim Counter As Integer
            '
            With Me.C1FlexMemberFilter
                .Redraw = False
                Dim MyCPParallelPeriod As Server.CPParallelPeriod
                For Each MyCPParallelPeriod In MyCPParallelPeriods
                    ' Each period adds one row numbered by its row index. The row starts as Single
                    ' with the n/a placeholder and switches to Aggregate with the stored Name when
                    ' the period's option is cpAggregate.
                    .Rows.Count = .Rows.Count + 1
                    Counter = .Rows.Count - 1
                    .Item(.Rows.Count - 1, COLUMN_NUMBER) = .Rows.Count - 1
                    .Item(.Rows.Count - 1, COLUMN_LEVEL) = MyCPParallelPeriod.Level.Caption
                    .Item(.Rows.Count - 1, COLUMN_LAG) = MyCPParallelPeriod.Lag
                    .Item(.Rows.Count - 1, COLUMN_OPTION) = "Single"
                    .Item(.Rows.Count - 1, COLUMN_NAME) = VALUE_NOT_APPLICABLE
                    If MyCPParallelPeriod.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.cpAggregate Then
                        .Item(.Rows.Count - 1, COLUMN_OPTION) = "Aggregate"
                        .Item(.Rows.Count - 1, COLUMN_NAME) = MyCPParallelPeriod.Name
                    End If
                Next
                .Refresh()
                .Redraw = True
            End With
            ' Counter holds the last row index, which equals the number of data rows, so loading
            ' as many periods as the cap disables adding.
            LabelAddFilter.Enabled = Counter < MaxFiltersToAdd
            LabelRemoveFilter.Enabled = True
            LabelClearAllFilters.Enabled = True
            ' The early exits above skip this call, so with no loaded periods ButtonOk keeps its
            ' previous state.
            CheckValues()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enables OK only when every data row has a level, a lag and an option. When the
    ''' period-to-date flag is set, each Aggregate row must also have a name. It also locks
    ''' txtAggregateName unless such an Aggregate row exists. A grid with no data rows counts as
    ''' valid.
    ''' </summary>
    Private Sub CheckValues()
        Dim IsValid As Boolean = True
        ' Locked first and unlocked only inside the loop, so the box is editable only while the
        ' period-to-date flag is set and at least one Aggregate row exists.
        txtAggregateName.ReadOnly = True
        If C1FlexMemberFilter.Rows.Count > 1 Then
            For n As Integer = 1 To C1FlexMemberFilter.Rows.Count - 1
                ' VB string comparison treats a Nothing cell as equal to an empty string, so an
                ' empty cell fails the check.
                IsValid = IsValid AndAlso CStr(C1FlexMemberFilter.Item(n, COLUMN_LEVEL)) <> ""
                IsValid = IsValid AndAlso CStr(C1FlexMemberFilter.Item(n, COLUMN_LAG)) <> ""
                IsValid = IsValid AndAlso CStr(C1FlexMemberFilter.Item(n, COLUMN_OPTION)) <> ""
                If CStr(C1FlexMemberFilter.Item(n, COLUMN_OPTION)) = "Aggregate" AndAlso mvarIsPTDDefined Then
                    IsValid = IsValid AndAlso CStr(C1FlexMemberFilter.Item(n, COLUMN_NAME)) <> ""
                    txtAggregateName.ReadOnly = False
                End If
            Next
        End If
        ButtonOk.Enabled = IsValid
    End Sub

    Private Sub PrepareFilterExpression()
    End Sub

    ''' <summary>
    ''' Turns each grid row into a CPParallelPeriod and adds it to mvarCPParallelPeriods. It then
    ''' sets the collection's default aggregate name from txtAggregateName when that box is
    ''' editable. If an aggregate row's name equals the box text, it clears the collection, sets
    ''' IfError and returns.
    ''' </summary>
    Private Sub PrepareParallePeriods()
        Dim LevelCaption As String = ""
        ' Lag is declared outside the loop, so a row with a non-numeric lag reuses the previous
        ' row's lag. Because it starts at 0, a first row with a non-numeric lag is skipped.
        Dim Lag As Integer = 0
        If mvarCPParallelPeriods Is Nothing Then mvarCPParallelPeriods = New Server.CPParallelPeriods
        If Me.C1FlexMemberFilter.Rows.Count > 1 Then
            For n As Integer = 1 To Me.C1FlexMemberFilter.Rows.Count - 1
                '
                Dim MemberLevel As Server.Level = Nothing
                Dim MyCPParallelPeriod As Server.CPParallelPeriod = Nothing
                '
                LevelCaption = CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LEVEL), String).Trim
                ' The level lookup is an exact, case-sensitive match against mvarLevel's
                ' hierarchy. No match leaves MemberLevel Nothing, and the row is dropped.
                If Not mvarLevel Is Nothing Then
                    If Not mvarLevel.Heirarchy Is Nothing Then
                        If Not mvarLevel.Heirarchy.Levels Is Nothing Then
                            If mvarLevel.Heirarchy.Levels.Count > 0 Then
                                For i As Integer = 0 To mvarLevel.Heirarchy.Levels.Count - 1
                                    If mvarLevel.Heirarchy.Levels.Item(i).Caption.Equals(LevelCaption) Then
                                        MemberLevel = mvarLevel.Heirarchy.Levels.Item(i)
                                        Exit For
                                    End If
                                Next i
                            End If
                        End If
                    End If
                End If
                '
                If IsNumeric(CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LAG), String).Trim) Then Lag = CInt(CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LAG), String).Trim)
                ' A row needs a matched level and a non-zero lag; other rows are skipped without
                ' any message.
                If Not MemberLevel Is Nothing AndAlso Lag <> 0 Then
                    If Not mvarMember Is Nothing Then MyCPParallelPeriod = New Server.CPParallelPeriod(mvarMember, MemberLevel, Lag, Server.CPParallelPeriod.CPOption.cpNone)
                    ' Both constructors start the period as cpNone; the row's option column
                    ' decides below whether it becomes aggregate.
                    If Not mvarRangeMember Is Nothing Then MyCPParallelPeriod = New Server.CPParallelPeriod(mvarRangeMember, MemberLevel, Lag, Server.CPParallelPeriod.CPOption.cpNone)
                    If CType(Me.C1FlexMemberFilter.Item(n, COLUMN_OPTION), String).Trim = "Aggregate" Then
                        MyCPParallelPeriod.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.cpAggregate
                        If CType(Me.C1FlexMemberFilter.Item(n, COLUMN_NAME), String).Trim <> "" Then
                            ' The comparison ignores case and surrounding spaces. For example, box
                            ' "PP_Jan" and row name " pp_jan " clash, which discards every period
                            ' added so far and keeps the dialog open.
                            If Me.txtAggregateName.Text.Trim.ToUpper = CType(Me.C1FlexMemberFilter.Item(n, COLUMN_NAME), String).Trim.ToUpper Then
                                System.Windows.Forms.MessageBox.Show("Base element has same name as one of defined periods", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                mvarCPParallelPeriods.Clear()
                                IfError = True
                                Exit Sub
                            End If
                            ' An aggregate row with a blank name keeps whatever Name the
                            ' CPParallelPeriod constructor gave it.
                            MyCPParallelPeriod.Name = CType(Me.C1FlexMemberFilter.Item(n, COLUMN_NAME), String).Trim
                        End If
                    End If
                End If
                If Not MyCPParallelPeriod Is Nothing Then mvarCPParallelPeriods.Add(MyCPParallelPeriod)
            Next n
        End If
        ' The default name is set only when periods exist, the box is editable and the box is not
        ' blank.
        If mvarCPParallelPeriods.Count > 0 AndAlso Not txtAggregateName.ReadOnly AndAlso txtAggregateName.Text.Trim <> "" Then
            If Not mvarMember Is Nothing Then
                ' With hierarchy unique name "[Time]" and box text "PP_Jan", the default name
                ' becomes "[Time].[PP_Jan]".
                mvarCPParallelPeriods.DefaultAggregateName = mvarMember.Heirarchy.UniqueName & ".[" & txtAggregateName.Text.Trim & "]"
                mvarCPParallelPeriods.DefaultAggregateCaption = txtAggregateName.Text.Trim
            End If
            If Not mvarRangeMember Is Nothing Then
                ' For a range, the hierarchy comes from the start member, and only the default
                ' name is set, not the caption.
                mvarCPParallelPeriods.DefaultAggregateName = mvarRangeMember.StartMember.Heirarchy.UniqueName & ".[" & txtAggregateName.Text.Trim & "]"
            End If
        End If
    End Sub

#End Region

#Region "Class Events"

    ''' <summary>
    ''' After an edit in the option column, copies the new option to every row and regenerates all
    ''' names, or resets them to n/a. After a level or lag edit on an Aggregate row, regenerates
    ''' that row's name. The name patterns match those in OnButtonAddFilter.
    ''' </summary>
    Private Sub C1FlexMemberFilter_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexMemberFilter.AfterEdit
        Try
            Dim Action As String = "Single"
            If e.Col = COLUMN_OPTION Then
                Action = CType(Me.C1FlexMemberFilter.Item(e.Row, e.Col), String)
                ' The option is kept the same across all rows: choosing Aggregate in one row makes
                ' every row Aggregate.
                If Me.C1FlexMemberFilter.Rows.Count > 1 Then
                    For n As Integer = 1 To Me.C1FlexMemberFilter.Rows.Count - 1
                        Me.C1FlexMemberFilter.Item(n, COLUMN_OPTION) = Action
                        If Action = "Single" Then
                            Me.C1FlexMemberFilter.Item(n, COLUMN_NAME) = VALUE_NOT_APPLICABLE
                        Else
                            If Not mvarMember Is Nothing Then
                                If IsPTDDefined Then
                                    If Not mvarPTDLevel Is Nothing Then
                                        ' Level "Month", lag "3", member "Jan" and period-to-date
                                        ' level "Year" give "PP_Month_3 Jan_YearTD", with a space
                                        ' before the member caption.
                                        Me.C1FlexMemberFilter.Item(n, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LEVEL), String).Trim & "_" & CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LAG), String) & " " & mvarMember.MemberCaption & "_" & mvarPTDLevel.Caption & "TD"
                                    Else
                                        ' Without a period-to-date level the lag goes last, as in
                                        ' "PP_Month_Jan_3".
                                        Me.C1FlexMemberFilter.Item(n, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LEVEL), String).Trim & "_" & mvarMember.MemberCaption & "_" & CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LAG), String)
                                    End If
                                Else
                                    Me.C1FlexMemberFilter.Item(n, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LEVEL), String).Trim & "_" & mvarMember.MemberCaption & "_" & CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LAG), String)
                                End If
                            End If
                            If Not mvarRangeMember Is Nothing Then
                                ' Range names carry both ends of the range, as in
                                ' "PP_Month_3_Jan_Mar" for a range from Jan to Mar.
                                Me.C1FlexMemberFilter.Item(n, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LEVEL), String).Trim & "_" & CType(Me.C1FlexMemberFilter.Item(n, COLUMN_LAG), String) & "_" & mvarRangeMember.StartMember.MemberCaption & "_" & mvarRangeMember.EndMember.MemberCaption
                            End If
                        End If
                    Next
                End If
                ' Revalidates because the name column of every row may have changed.
                Call CheckValues()
            Else
                ' This tests the grid's current column, not e.Col, and only a level or lag edit
                ' regenerates the name of an Aggregate row.
                If (Me.C1FlexMemberFilter.Col = COLUMN_LEVEL OrElse Me.C1FlexMemberFilter.Col = COLUMN_LAG) AndAlso CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_OPTION), String) = "Aggregate" Then
                    If Not mvarMember Is Nothing Then
                        If IsPTDDefined Then
                            If Not mvarPTDLevel Is Nothing Then
                                Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_LEVEL), String).Trim & "_" & CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_LAG), String) & " " & mvarMember.MemberCaption & "_" & mvarPTDLevel.Caption & "TD"
                            Else
                                Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_LEVEL), String).Trim & "_" & mvarMember.MemberCaption & "_" & CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_LAG), String)
                            End If
                        Else
                            Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_LEVEL), String).Trim & "_" & mvarMember.MemberCaption & "_" & CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_LAG), String)
                        End If
                    End If
                    If Not mvarRangeMember Is Nothing Then
                        Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_LEVEL), String).Trim & "_" & CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_LAG), String) & "_" & mvarRangeMember.StartMember.MemberCaption & "_" & mvarRangeMember.EndMember.MemberCaption
                    End If
                    Call CheckValues()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Refuses edits to the number column and to the name of a Single row. For the other columns it
    ''' reloads the combo list of the column about to be edited from the cached strings.
    ''' </summary>
    Private Sub C1FlexMemberFilter_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexMemberFilter.BeforeEdit
        Select Case e.Col
            Case COLUMN_NUMBER
                e.Cancel = True
            Case COLUMN_LEVEL
                Me.C1FlexMemberFilter.Cols(COLUMN_LEVEL).ComboList = mvarLevelNames
            Case COLUMN_LAG
                Me.C1FlexMemberFilter.Cols(COLUMN_LAG).ComboList = mvarNumbers
            Case COLUMN_OPTION
                Me.C1FlexMemberFilter.Cols(COLUMN_OPTION).ComboList = mvarOptions
            Case COLUMN_NAME
                If CType(Me.C1FlexMemberFilter.Item(e.Row, COLUMN_OPTION), String) = "Single" Then e.Cancel = True
        End Select
        '
    End Sub

    ''' <summary>
    ''' Revalidates after any cell change, so ButtonOk follows the grid contents.
    ''' </summary>
    Private Sub C1FlexMemberFilter_CellChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexMemberFilter.CellChanged
        Call PrepareFilterExpression()
        Call CheckValues()
    End Sub

    ''' <summary>
    ''' Revalidates when a drop-down list closes.
    ''' </summary>
    Private Sub C1FlexMemberFilter_ComboCloseUp(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexMemberFilter.ComboCloseUp
        e.Cancel = True
        PrepareFilterExpression()
        CheckValues()
    End Sub

    Private Sub C1FlexMemberFilter_LeaveCell(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1FlexMemberFilter.LeaveCell
        Call PrepareFilterExpression()
        Call CheckValues()
    End Sub

    ''' <summary>
    ''' Editing is allowed only on data rows. The level, lag and option columns are always editable,
    ''' and the name column only for Aggregate rows, where editing starts at once.
    ''' </summary>
    Private Sub C1FlexMemberFilter_RowColChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1FlexMemberFilter.RowColChange
        C1FlexMemberFilter.AllowEditing = False
        If C1FlexMemberFilter.Row > 0 Then
            If C1FlexMemberFilter.Col > 0 Then
                ' Commits any edit still in progress before the editing rule for the new cell is
                ' applied.
                Dim EditCell As Boolean = C1FlexMemberFilter.FinishEditing
                If C1FlexMemberFilter.Col <= 3 Then
                    C1FlexMemberFilter.AllowEditing = True
                ElseIf C1FlexMemberFilter.Col = 4 Then
                    If CType(Me.C1FlexMemberFilter.Item(Me.C1FlexMemberFilter.Row, COLUMN_OPTION), String) = "Aggregate" Then
                        C1FlexMemberFilter.AllowEditing = True
                        EditCell = C1FlexMemberFilter.StartEditing(C1FlexMemberFilter.Row, C1FlexMemberFilter.Col)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Repeats BeforeEdit's rule for the name column when editing actually starts.
    ''' </summary>
    Private Sub C1FlexMemberFilter_StartEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexMemberFilter.StartEdit
        If e.Col = COLUMN_NAME Then
            If CType(Me.C1FlexMemberFilter.Item(e.Row, COLUMN_OPTION), String) = "Single" Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Hide keeps the form and its collection alive for the caller; mvarDialogOk comes from the
    ''' base dialog.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Chooses the help language from the name of the resource culture; cultures without a matching
    ''' Case, and a missing culture, fall back to English.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            If Not My.Resources.CubePlayerLocalization.Culture Is Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.topicParallelPeriodCroatian, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                        Exit Sub
                    Case "de-DE"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.topicParallelPeriodCroatian, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.German)
                        Exit Sub
                    Case "es-ES"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.topicParallelPeriodCroatian, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Spanish)
                        Exit Sub
                    Case "fr-FR"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.topicParallelPeriodCroatian, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.French)
                        Exit Sub
                    ' The invariant culture has an empty name, which maps to English like the
                    ' default below.
                    Case ""
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.topicParallelPeriodCroatian, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Exit Sub
                End Select
            End If
            'default
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.topicParallelPeriodCroatian, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' On a name clash PrepareParallePeriods has already shown a message, so the dialog simply
    ''' stays open for correction.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        IfError = False
        PrepareParallePeriods()
        If IfError = True Then

        Else
            mvarDialogOk = True
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Appends a row with mvarLevel's caption, lag 1 and the default action. From the second row
    ''' on, it copies row 1's level and option and uses row 1's lag times the row number, capped at
    ''' 100. For example, row 1 "Month" with lag 3 gives row 2 lag 6 and row 3 lag 9, and with row 1
    ''' lag 40, row 3 gets 100.
    ''' </summary>
    Private Sub OnButtonAddFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelAddFilter.Click
        '
        Dim Counter As Integer
        With Me.C1FlexMemberFilter
            .Redraw = False
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, COLUMN_NUMBER) = .Rows.Count - 1
            Counter = .Rows.Count - 1
            ' mvarLevel must not be Nothing here, since its caption is read directly.
            .Item(Counter, COLUMN_LEVEL) = mvarLevel.Caption
            .Item(Counter, COLUMN_LAG) = "1"
            .Item(Counter, COLUMN_OPTION) = "Single"
            .Item(Counter, COLUMN_NAME) = VALUE_NOT_APPLICABLE
            If mvarDefaultAction = Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption.cpAggregate Then
                .Item(Counter, COLUMN_OPTION) = "Aggregate"
                If Not mvarMember Is Nothing Then
                    If IsPTDDefined Then
                        If Not mvarPTDLevel Is Nothing Then
                            .Item(Counter, COLUMN_NAME) = "PP_" & mvarLevel.Caption & "_" & CType(.Item(Counter, COLUMN_LAG), String) & " " & mvarMember.MemberCaption & "_" & mvarPTDLevel.Caption & "TD"
                        Else
                            .Item(Counter, COLUMN_NAME) = "PP_" & mvarLevel.Caption & "_" & mvarMember.MemberCaption & "_" & CType(.Item(Counter, COLUMN_LAG), String)
                        End If
                    Else
                        .Item(Counter, COLUMN_NAME) = "PP_" & mvarLevel.Caption & "_" & mvarMember.MemberCaption & "_" & CType(.Item(Counter, COLUMN_LAG), String)
                    End If
                End If
                If Not mvarRangeMember Is Nothing Then
                    .Item(Counter, COLUMN_NAME) = "PP_" & mvarLevel.Caption & "_" & CType(.Item(Counter, COLUMN_LAG), String) & "_" & mvarRangeMember.StartMember.MemberCaption & "_" & mvarRangeMember.EndMember.MemberCaption
                End If
            End If
            If Counter > 1 Then
                Dim MyValue As Integer = 1
                Dim MyLevel As String = mvarLevel.Caption
                MyLevel = CType(Me.C1FlexMemberFilter.Item(1, COLUMN_LEVEL), String).Trim
                ' A non-numeric lag in row 1 counts as 1.
                If IsNumeric(CType(.Item(1, COLUMN_LAG), String).Trim) Then MyValue = CInt(CType(.Item(1, COLUMN_LAG), String).Trim)
                MyValue = MyValue * Counter
                If MyValue > 100 Then MyValue = 100
                .Item(Counter, COLUMN_LEVEL) = MyLevel
                .Item(Counter, COLUMN_LAG) = MyValue.ToString
                .Item(Counter, COLUMN_OPTION) = CType(.Item(1, COLUMN_OPTION), String)
                If CType(.Item(Counter, COLUMN_OPTION), String) = "Aggregate" Then

                    If Not mvarMember Is Nothing Then
                        If IsPTDDefined Then
                            If Not mvarPTDLevel Is Nothing Then
                                .Item(Counter, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(Counter, COLUMN_LEVEL), String).Trim & "_" & CType(.Item(Counter, COLUMN_LAG), String) & " " & mvarMember.MemberCaption & "_" & mvarPTDLevel.Caption & "TD"
                            Else
                                .Item(Counter, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(Counter, COLUMN_LEVEL), String).Trim & "_" & mvarMember.MemberCaption & "_" & CType(.Item(Counter, COLUMN_LAG), String)
                            End If
                        Else
                            .Item(Counter, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(Counter, COLUMN_LEVEL), String).Trim & "_" & mvarMember.MemberCaption & "_" & CType(.Item(Counter, COLUMN_LAG), String)
                        End If
                    End If
                    If Not mvarRangeMember Is Nothing Then
                        .Item(Counter, COLUMN_NAME) = "PP_" & CType(Me.C1FlexMemberFilter.Item(Counter, COLUMN_LEVEL), String).Trim & "_" & CType(.Item(Counter, COLUMN_LAG), String) & "_" & mvarRangeMember.StartMember.MemberCaption & "_" & mvarRangeMember.EndMember.MemberCaption
                    End If
                End If
            End If
            ' Moves the selection to the new row.
            .Row = Counter
            .Refresh()
            .Redraw = True
        End With
        '
        LabelAddFilter.Enabled = Counter < MaxFiltersToAdd
        LabelRemoveFilter.Enabled = True
        LabelClearAllFilters.Enabled = True
        Call PrepareFilterExpression()
        Call CheckValues()
    End Sub

    ''' <summary>
    ''' Keeps only the header row, so CheckValues then enables OK under its rule for an empty grid.
    ''' </summary>
    Private Sub OnButtonClearAllFilters(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelClearAllFilters.Click
        '
        C1FlexMemberFilter.Rows.Count = 1
        LabelAddFilter.Enabled = True
        LabelRemoveFilter.Enabled = False
        LabelClearAllFilters.Enabled = False
        Call PrepareFilterExpression()
        Call CheckValues()
    End Sub

    ''' <summary>
    ''' Removes the selected data row, then renumbers the remaining rows 1 to n so the number column
    ''' matches the row indexes.
    ''' </summary>
    Private Sub OnButtonRemoveFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelRemoveFilter.Click
        '
        Dim n As Integer
        With Me.C1FlexMemberFilter
            If .Row > 0 Then
                .RemoveItem(.Row)
                .Refresh()
                ' If a row is still selected after the removal, the selection moves to row 1,
                ' level column.
                If .Row > 0 Then
                    .Row = 1
                    .Col = 1
                End If
            End If
            For n = 1 To .Rows.Count - 1
                .Item(n, COLUMN_NUMBER) = CType(n, String)
            Next
        End With
        ' Data rows are Rows.Count minus the header row.
        LabelAddFilter.Enabled = C1FlexMemberFilter.Rows.Count - 1 < MaxFiltersToAdd
        LabelRemoveFilter.Enabled = C1FlexMemberFilter.Rows.Count > 1
        LabelClearAllFilters.Enabled = C1FlexMemberFilter.Rows.Count > 1
        Call PrepareFilterExpression()
        Call CheckValues()
    End Sub

#Region "Extra Methods"

    ''' <summary>
    ''' Enter runs the OK handler only while ButtonOk is enabled; Escape runs the cancel handler.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If ButtonOk.Enabled Then OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

    ''' <summary>
    ''' Assigns button images from fixed indexes in ImageList16 and sets the form icon; any failure,
    ''' such as a missing index, is swallowed.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = ImageList16.Images(167)
            Me.ButtonOk.Image = ImageList16.Images(168)
            Me.ButtonCancel.Image = ImageList16.Images(169)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Class Properties"

    ''' <summary>
    ''' True for a range member, or for a time member with period-to-date entries; the name builders
    ''' use it to decide on the TD suffix.
    ''' </summary>
    Public ReadOnly Property IsPTDDefined() As Boolean
        Get
            IsPTDDefined = mvarIsPTDDefined
        End Get
    End Property

    ''' <summary>
    ''' Creates an empty collection if none exists yet, so callers always get an object. After a
    ''' successful OK it holds the periods built from the grid rows.
    ''' </summary>
    Public ReadOnly Property CPParallelPeriods() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods
        Get
            If mvarCPParallelPeriods Is Nothing Then mvarCPParallelPeriods = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods
            CPParallelPeriods = mvarCPParallelPeriods
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
