Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGrid
Imports GarroTix.Orion
Imports GarroTix.Orion.ItemEnums
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.MolapSesion
Imports System.Drawing
Imports System.Resources
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution.Interfaces
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    Public CPEdition1 As String = ""
    Public CPVersion1 As String = ""
    Public IsItFree As Boolean = False
    Private bIsItDAmode As Boolean = False
    Private bIsItDashboard As Boolean = False
    
    ''' <summary>
    ''' Caption substrings that mark the sum and average measures. Measures whose caption contains
    ''' either one are left out when the query is rebuilt from the stored base MDX.
    ''' </summary>
    Public Const SUMA_STRING As String = "Σ(x)"
    Public Const AVG_STRING As String = "Avg(x)"

    ''' <summary>
    ''' Starts True and is cleared only as the last step of the constructor, so any check of it
    ''' during construction sees True.
    ''' </summary>
    Private SkipCheck As Boolean = True

    ''' <summary>
    ''' MeasuresRow stays at -1 until GetMeasures_Members finds a measures row, so HasMeasuresRows
    ''' is false until then.
    ''' </summary>
    Public MeasureMap As New Dictionary(Of String, List(Of String))
    Public MeasuresRow As Integer = -1
    Public ReadOnly Property HasMeasuresRows As Boolean
        Get
            Return MeasuresRow > -1
        End Get
    End Property

    'List all numeric measures in a dictionary
    Public Function GetMeasures() As Dictionary(Of String, String)
        ' Keyed by MeasureName with the caption as value. Non-numeric measures are left out, and
        ' the result is empty when there is no result or no measure list. Add throws if the same
        ' MeasureName appears twice.
        Dim d As New Dictionary(Of String, String)
        If QueryTableResult IsNot Nothing AndAlso QueryTableResult.QueryMeasures IsNot Nothing Then
            For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                If Not qm.IsNumeric Then Continue For
                d.Add(qm.MeasureName, qm.MeasureCaption)
            Next
        End If
        Return d
    End Function

    Private bMergeRows As Boolean = True
    Private bMergeColumns As Boolean = True

    Private mvarISItTest As Boolean = False
    Private Property IsItTest As Boolean
        Set(value As Boolean)
            mvarISItTest = value
        End Set
        Get
            Return mvarISItTest
        End Get
    End Property

    ''' <summary>
    ''' The mode is also pushed to QueryTableResult when one exists. A result assigned later does
    ''' not get the value from this setter.
    ''' </summary>
    Public Property IsItDAmode As Boolean
        Get
            Return bIsItDAmode
        End Get
        Set(value As Boolean)
            bIsItDAmode = value
            If QueryTableResult IsNot Nothing Then
                QueryTableResult.IsItDAmode = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same as IsItDAmode: the flag reaches QueryTableResult only if one exists when the value is
    ''' set.
    ''' </summary>
    Public Property IsItDashboard As Boolean
        Get
            Return bIsItDashboard
        End Get
        Set(value As Boolean)
            bIsItDashboard = value
            If QueryTableResult IsNot Nothing Then
                QueryTableResult.IsItDashboard = value
            End If
        End Set
    End Property

#Region "Merge Rows Settings"
    ''' <summary>
    ''' -1 means no merge row has been chosen. RowToMonitorSet fills this in.
    ''' </summary>
    Private mvarRowToMergeMembers As Integer = -1
    Public Property RowToMergeMembers As Integer
        Set(value As Integer)
            mvarRowToMergeMembers = value
        End Set
        Get
            Return mvarRowToMergeMembers
        End Get
    End Property

    ''' <summary>
    ''' -1 means no monitor row has been chosen. RowToMonitorSet fills this in.
    ''' </summary>
    Private mvarRowToMonitorMembers As Integer = -1
    Public Property RowToMonitorMembers As Integer
        Set(value As Integer)
            mvarRowToMonitorMembers = value
        End Set
        Get
            Return mvarRowToMonitorMembers
        End Get
    End Property

    Private mvarMG_Use_Members As Boolean = False
    Public Property MG_Use_Members As Boolean
        Set(value As Boolean)
            mvarMG_Use_Members = value
        End Set
        Get
            Return mvarMG_Use_Members
        End Get
    End Property


    ''' <summary>
    ''' Picks the two fixed header rows used for merging: RowToMergeMembers is the lowest member row
    ''' and RowToMonitorMembers the next one above it. When nothing qualifies, both keep their
    ''' previous values, which start at -1.
    ''' </summary>
    Private Sub RowToMonitorSet()
        Dim LastMemb As String = ""
        If QueryTableResult IsNot Nothing Then
            ' Measures on axis 0 with no measure named, and any other axis position, use the
            ' bottom two fixed rows. With Rows.Fixed = 3 that gives merge row 2 and monitor row 1.
            If QueryTableResult.MeasuresAxisPosition = 0 Then
                If QueryTableResult.MeasureNotSpecified Then
                    ' With one fixed row or none there is no pair of rows, so the properties are
                    ' left unchanged.
                    If GridQueryControl.Rows.Fixed > 1 Then
                        RowToMergeMembers = GridQueryControl.Rows.Fixed - 1
                        RowToMonitorMembers = GridQueryControl.Rows.Fixed - 2
                    End If
                Else
                    ' Walks the fixed rows from the bottom up, reading the first non-fixed column.
                    ' i counts the member rows found so far.
                    Dim i As Integer = 0, j As Integer = GridQueryControl.Rows.Fixed - 1
                    Do Until j < 0
                        Dim oOB As Object = DirectCast(GridQueryControl.GetUserData(j, GridQueryControl.Cols.Fixed), Object)
                        LastMemb = Nothing
                        ' Only these four user-data types give a unique name. A row holding
                        ' anything else leaves LastMemb as Nothing and is passed over.
                        If TypeOf oOB Is Microsoft.AnalysisServices.AdomdClient.Member Then
                            LastMemb = DirectCast(oOB, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                        ElseIf TypeOf oOB Is QueryTableParserLevel Then
                            LastMemb = DirectCast(oOB, QueryTableParserLevel).UniqueName
                        ElseIf TypeOf oOB Is QueryTableParserMember Then
                            LastMemb = DirectCast(oOB, QueryTableParserMember).UniqueName
                        ElseIf TypeOf oOB Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy Then
                            LastMemb = DirectCast(oOB, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                        End If

                        If Not LastMemb Is Nothing Then
                            ' Rows whose unique name starts with the measures hierarchy name
                            ' followed by ".[" hold measures, not members, and are skipped. The
                            ' match ignores case.
                            If LastMemb.ToLower.StartsWith(measuresHUn.ToLower & ".[") Then
                                GoTo NEXT_ITEM
                            Else
                                If i = 0 Then
                                    RowToMergeMembers = j
                                    i += 1
                                ElseIf i = 1 Then
                                    RowToMonitorMembers = j
                                    ' Stops at the second member row found, so rows higher up are
                                    ' never looked at.
                                    Exit Do
                                End If
                            End If
                        End If
NEXT_ITEM:
                        j -= 1
                    Loop
                End If
            Else
                If GridQueryControl.Rows.Fixed > 1 Then
                    RowToMergeMembers = GridQueryControl.Rows.Fixed - 1
                    RowToMonitorMembers = GridQueryControl.Rows.Fixed - 2
                End If
            End If
        End If
    End Sub

#End Region

    Private bIsMaster As Boolean = False
    Private IsSenderFormMain As Boolean = False
    Private mvarFormatString As String = ""
    Private mvarPerFormsort As Boolean = True
    Private mvarMDXSearchCommandCPTS As String = ""
    Private LastSearchText As String = ""
    Private LastSearchCondition As String = ""
    Private LastSearchSimpleCondition As String = ""
    Private LastRadioButton As String = ""
    Private LastChkMatchCase As Boolean = False
    Private LastReturnedMemberNumber As String = ""
    Private LastStartsWith As String = ""
    Private LastContains As String = ""
    Private LastEndsWith As String = ""
    Private mvarIsGridFiltered As Boolean = False
    Private mvarLock As Boolean = False
    Private bColapsExpandExtraColumns As Boolean = False
    Private MouseR As Integer = 0
    Private MouseC As Integer = 0
    Private GridFixedCols As Integer = 0
    Private mvarIsPivotTable As Boolean = False
    Private mvarIsMixedTable As Boolean = False
    Private clickToExpandColapse As Boolean = False
    Private Mrow As Integer = 0
    Private Mcol As Integer = 0
    Private StartEditAgain As Boolean = False
    Public mvarRenderAdditionalCfg As New Dictionary(Of String, String)
    Public mvarRenderAdditionalCfgCompensation As New Dictionary(Of String, String)
    Private mvarTableOperationsList As New List(Of String)
    Private mvarTableOperationsBaseMDX As String = ""
    Private PivotHrows As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
    Private PivotHcolumns As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
    Private ResetTableOperationsQTR As Boolean = False
    Private CProwSetCreated As Boolean = False
    Private CPcolumnSetCreated As Boolean = False
    Private CProwSetCreatedName As String = ""
    Private CPcolumnSetCreatedName As String = ""
    Private IndexKK As Integer = -1
    Private RowArrayList As New ArrayList
    Private ColArrayList As New ArrayList
    Private WithMembersCollection As New GarroTix.Strings.CPStrings
    Public hasAvgBottom As Boolean = False
    Public hasAvgRight As Boolean = False
    Public hasSumBottom As Boolean = False
    Public hasSumRight As Boolean = False
    Private extracted_WITH_STRING As String = ""
    Private extracted_WITH_MEMBER_STRING As String = ""
    Private extracted_FORMAT_STRING As String = ""
    Private extracted_SOLVE_ORDER As String = ""
    Private extracted_WITH_RELATED_STRING As String = ""
    Private withMemberCollection As New GarroTix.Strings.CPStrings
    Private MDX_Document As New GarroTix.CP3.Expressions.MDXDocumentExpression
    Private bFirstPassAutoSizeGrid As Boolean = False
    ''' <summary>
    ''' When True, rows are not auto-sized in mini graph mode.
    ''' </summary>
    Private bAutosizeRowForceSkip As Boolean = False
    Private bAutosizeColForceSkip As Boolean = False
    Private iAutoSizeColTreshold As Integer = 150
    Private iAutoSizeRowTreshold As Integer = 1000
    Private mvarResultsTableOver As Boolean = False
    Private mvarIsItChangedView As Boolean = False
    Private isDesignerPivot As Boolean = False
    Private isDesignerMixed As Boolean = False
    Private TableOperation_Separator As String = "||\\€€\\||"
    ''' <summary>
    ''' Only when this is True are the extra sum and average rows added back to the new query and
    ''' the base MDX stored again.
    ''' </summary>
    Public TestingMod_SumAndAverage As Boolean = True

#Region "Merge Rows Filling"

    'Merge functions.
    Public Function GetMeasures_Members() As Dictionary(Of String, String)

        ' Maps the unique name of each measure member in the measures header row to its caption.
        ' Returns an empty dictionary when the grid has one fixed row or fewer, or when no
        ' measures row is found.
        Dim dic As New Dictionary(Of String, String)

        Dim LastMemb As String = ""
        ' RowToMonitorMembers must be set before it is read below, so this call has to come first.
        RowToMonitorSet()

        Dim r As Integer, c As Integer

        r = GridQueryControl.Rows.Count - 1 - QueryTableResult.SumRowCount
        ' Last data column, not counting the sum columns. With Cols.Count = 10 and SumColumnCount
        ' = 2, c = 7.
        c = GridQueryControl.Cols.Count - 1 - QueryTableResult.SumColumnCount


        If GridQueryControl.Rows.Fixed > 1 AndAlso RowToMonitorMembers > -1 Then
            Dim OK As Boolean = False
            ' Runs only once. The row in RowToMonitorMembers is treated as the measures row.
            For j As Integer = RowToMonitorMembers To RowToMonitorMembers
                ' The row only counts as the measures row if its last non-sum column holds one of
                ' the four known header types.
                Dim oOB As Object = DirectCast(GridQueryControl.GetUserData(j, GridQueryControl.Cols.Count - 1 - QueryTableResult.SumColumnCount), Object)
                Dim colMemb As String = Nothing
                If TypeOf oOB Is Microsoft.AnalysisServices.AdomdClient.Member Then
                    colMemb = DirectCast(oOB, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                ElseIf TypeOf oOB Is QueryTableParserLevel Then
                    colMemb = DirectCast(oOB, QueryTableParserLevel).UniqueName
                ElseIf TypeOf oOB Is QueryTableParserMember Then
                    colMemb = DirectCast(oOB, QueryTableParserMember).UniqueName
                ElseIf TypeOf oOB Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy Then
                    colMemb = DirectCast(oOB, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                End If
                If Not colMemb Is Nothing Then
                    ' Recorded here so that HasMeasuresRows becomes true for later callers.
                    MeasuresRow = j
                    Dim eind As Integer = c

                    Dim lastMeas As String = ""
                    Dim mh As String = ""
                    For x As Integer = FixedColumnCount To eind
                        Dim o As Object = DirectCast(GridQueryControl.GetUserData(MeasuresRow, x), Object)
                        ' Only ADOMD Member cells are added to the dictionary. Other header types
                        ' in the row are passed over.
                        If TypeOf o Is Microsoft.AnalysisServices.AdomdClient.Member Then
                            mh = DirectCast(o, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                            lastMeas = DirectCast(o, Microsoft.AnalysisServices.AdomdClient.Member).Caption
                            ' The header row repeats the same measure across neighbouring cells,
                            ' so a run of equal names, compared without case, is added once.
                            ' ContainsKey also stops a measure that shows up again later from
                            ' being added twice.
                            If mh.ToLower <> LastMemb.ToLower Then
                                LastMemb = mh
                                If dic.ContainsKey(mh) = False Then
                                    dic.Add(mh, lastMeas)
                                End If
                            End If
                        End If
                    Next
                    Exit For
                End If
            Next
        End If
        Return dic
    End Function

#End Region

    Public Sub New()
        ' This call is required by the Windows.Forms Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.GridQueryResults_MULTI.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Default
        ' Owner draw lets cells be painted by code rather than only by the grid's styles.
        Me.GridQueryControl.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        FilterBlockChange = False
        ' Must come after InitializeComponent, because it needs GridQueryControl to already exist.
        varMiniGraph = New GarroTix.MiniGraph.MiniGraphEngine(GridQueryControl)

        PreparePopupMenu()

        mvarDisplayMode = DisplayModeEnum.Tabular
        mvarResultsMode = GridResultsModeEnum.Cell

        Caption = "Table"

        ' Clears any data and styles on the results grid, then removes the highlight style so
        ' selected cells keep their own colours.
        If GridQueryResults IsNot Nothing Then
            GridHelperClass.ClearGrid(GridQueryResults)
            GridHelperClass.ClearGridStyles(GridQueryResults)

            GridQueryResults.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)

            GridQueryResults.Styles.EmptyArea.BackColor = Color.FromArgb(193, 219, 255)
        End If

        PrepareTableStyle()
        mvarIsDesignerQuery = False
        mvarIsNewWindow = False

        MyBase.mvarShowTooltip = True
        SkipCheck = False
    End Sub

    ''' <summary>
    ''' Me.New() must run first so the grids and menus exist before the result is attached. The cell
    ''' set is taken from the result, so a Nothing result throws here.
    ''' </summary>
    Sub New(ByRef MyQueryTableResult As QueryTableResult)
        Me.New()

        mvarQueryTableResult = MyQueryTableResult
        mvarCellSet = mvarQueryTableResult.CellSet
    End Sub

    ''' <summary>
    ''' Runs the base recalculation first, then places the results grid over mvarPanelRect. If there
    ''' is no results grid, only the base work is done.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)
        If GridQueryResults Is Nothing Then Exit Sub
        Dim MyP As New Point(mvarPanelRect.Left, mvarPanelRect.Top)
        Dim MYS As New Size(mvarPanelRect.Width, mvarPanelRect.Height)
        GridQueryResults.Location = MyP
        GridQueryResults.Size = MYS
    End Sub

#Region "Resizeable Table"
    Private mvarMeasuresHUn As String = ""

#End Region

#Region "Sum And Average"
    Public IsItDesigner As Boolean = False
#End Region

#Region "Tooltips"
    Private MyToolTip As Boolean = False


    Private ToolTipHierarchiesString As String = ""
#End Region

#Region "Menu - Separators"

    Private Menu_Isolate_Remove_separator As New ToolStripSeparator
    Private Menu_Before_Remove_dimension_separator As New ToolStripSeparator
    Private Menu_Before_Push_To_Filter_separator As New ToolStripSeparator
    Private Menu_Before_DrillDown_separator As New ToolStripSeparator
    Private Menu_Before_DrillUp_separator As New ToolStripSeparator
    Private Menu_Before_DrillExtended_separator As New ToolStripSeparator
    Private Menu_Before_DrillThrough_separator As New ToolStripSeparator
    Private Menu_Before_Sort_separator As New ToolStripSeparator
    Private Menu_Before_Exceptions_separator As New ToolStripSeparator
    Private Menu_Before_CreateCalculatedMeasure_separator As New ToolStripSeparator
    Private Menu_Before_Filter_separator As New ToolStripSeparator
#End Region
#Region "Drill Menu Options"
    Private myDrillOnRows As Boolean = False
    Private myDrillOnColumns As Boolean = False
    Private myDrillOnCells As Boolean = False
#End Region

#Region "Paste From Clipboard"
    Private MouseRow As Integer = 0
    Private MouseCol As Integer = 0
    Public ExternalClipboardEmpty As Boolean = False
    Private ResultTableClipboard_External As New ListView
    Private DoPasteFromClipboard As Boolean = False
    Private AbortPasteExternal As Boolean = False
    Private PasteExternalMDX As String = ""
    Private PasteExternalWithMDX As String = ""
#End Region

#Region "Adjust Column Width onDobleClick"
    Private CellForeColor As Color = Color.Black
    Private CellBackColor As Color = Color.White
#End Region

#Region "Statuses to memorize while searching"
    Public bRestrictionsFirstPass As Boolean = False
    Private mvarTestFasterMenu As Boolean = True


    Private bIsNonFormatedValue As Boolean = False
    Private bIsFormatShortNoZeros As Boolean = False
    Private bIsFormatShort As Boolean = False


    Private bIsCPNonFormatedValue As Boolean = False
    Private bIsMemberPropertyInToolTipAlways As Boolean = False
    ''' <summary>
    ''' Set from the owning editor or dashboard panel after each displayed result.
    ''' </summary>
    Public Ak As String = ""
#End Region

#Region "Blank Rows And Columns"
    Public bIsBlanksColumns As Boolean = False
    Public bIsBlanksRows As Boolean = False

#End Region

#Region "Toggle Subtotals At Top At Bottom"
    Private bIsSubTotalsAtTop As Boolean = False

#End Region

#Region "SubTotals for Grouping Column"
    Private bDoIHaveSubTGrouping As Boolean = False
    Private iSubTGroupingColumn As Integer = -1
#End Region

#Region "SubTotals for Columns Type, Label, Value"
    Private bDoIHaveSubTColumnsType As Boolean = False
    Private iSubTColumnsTypeNumber As Integer = -1
    Private SubTColTypes As New Microsoft.VisualBasic.Collection()
    Private LastCommand As String = ""

#End Region

#Region "Zoom"
    Private mvarZoomActual As Single = 1.0
    Private mvarZoomPrevious As Single = 1.0
    Public setByZoom As Boolean = False

#End Region


    Private _colResize As Integer = -1
    Private _startX As Integer = 0

#Region "Filter Text Box Property"
    Public mvarFilterDefinition As String = ""
#End Region
#Region "Filter Check"
    Private mvarFilterBlockChange As Boolean = False
#End Region

#Region "Inline Editing"
    Private FitsPass As Boolean = True
    Private DoWeEdit As Boolean = False
    Private EditingRow As Integer = -1
    Private EditingCol As Integer = -1
    Private EditorTextForUndo As String = ""
    Private EditorFirstPass As Boolean = True
    Private EditorTextAlign As C1.Win.C1FlexGrid.TextAlignEnum = TextAlignEnum.LeftCenter
    Private WriteToCell As Boolean = False
    Private DoWeCancelEdit As Boolean = False
    Private cursorPosition As Integer = 0, selectionLenght As Integer = 0
    Private editorText As String = "", selectedText As String = ""

#End Region

End Class
End Namespace
