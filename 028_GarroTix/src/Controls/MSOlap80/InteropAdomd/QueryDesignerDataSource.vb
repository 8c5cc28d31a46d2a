' Designer half of a user control built on BaseToolBarListView that lists query items in the
' inherited ListViewControl. InitializeComponent creates the popup menu and the two list columns,
' and Dispose tears the popup menu down before handing off to the base class. The menu items and
' toolbar buttons are declared WithEvents, so Handles clauses can bind to them.
' InitializeComponent creates none of those items, so they remain Nothing until something assigns
' them. The fields below keep per-control state: the query designer, the data type, the
' drag-and-drop flags, the format string, tuple parts and the last selected row.
Imports System.ComponentModel
Imports System.Security.Permissions

Imports GarroTix.Strings
Imports GarroTix.Forms
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.SRS
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Context menu created in InitializeComponent with components as its container. Disposing
    ''' components therefore also disposes it, after Dispose has already cleared its items.
    ''' </summary>
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip

    ''' <summary>
    ''' Added to ListViewControl first but shown second, because its DisplayIndex is 1; it is 60
    ''' pixels wide and has no caption.
    ''' </summary>
    Friend WithEvents DataHeader As System.Windows.Forms.ColumnHeader

#Region "Public Event"

#End Region

#Region "Public Property"

    ''' <summary>
    ''' Query designer this control works with; it starts as Nothing, and InitializeComponent does
    ''' not set it.
    ''' </summary>
    Private mvarQueryDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner
    Private mvarDataType As DataTypeEnum
    ''' <summary>
    ''' Two separate flags, one for whether a drag-and-drop is under way and one for whether
    ''' dragging is allowed; both start False.
    ''' </summary>
    Private mvarPerformDragDrop As Boolean
    Private mvarAllowDragDrop As Boolean
    Private mvarFormatString As String

    Private MyF As String
    Private MyPomak As String
    Private OdabraniVremenskiIndeks As Integer

#End Region

#Region "Menu SetDesigner Attributes"

#Region "Menu SetDesigner Declarations"

#Region "ToolStripMenuItem Declarations"

    ''' <summary>
    ''' Popup menu commands, declared WithEvents so that Handles clauses can attach Click handlers
    ''' once instances are assigned.
    ''' </summary>
    Friend WithEvents MenuDesignerParameter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveElements As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveToRows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveToColumns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveToFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveDimensionToRows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveDimensionToColumns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveDimensionToFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSwapAxes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveDown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMemberFunctions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuInnerFunctions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuUseAsWith As System.Windows.Forms.ToolStripMenuItem

#End Region

#Region "Private Menu Items String"

    ''' <summary>
    ''' Held as Object rather than ListViewItem, so any code that reads it must cast it to whatever
    ''' type it expects.
    ''' </summary>
    Private mvarSelectedItem As Object

    ''' <summary>
    ''' Compile-time label texts for the popup commands, grouped by the command each one names; each
    ''' literal is used exactly as written.
    ''' </summary>
    Private Const POPUP_MENU_EDIT As String = "Edit"
    Private Const POPUP_MENU_FIND As String = "Find"
    Private Const POPUP_MENU_DELETE As String = "Delete"
    '
    Private Const MOVE_ELEMENTS As String = "Move Elements"
    '
    Private Const POPUP_MENU_DESIGNER_PARAMETER As String = "Designer Parameter"
    '
    Private Const POPUP_MENU_SELECT_ALL As String = "Select all"
    Private Const POPUP_MENU_MOVE_TO_ROWS As String = "Move Item To Rows"
    Private Const POPUP_MENU_MOVE_TO_COLUMNS As String = "Move Item To Columns"
    Private Const POPUP_MENU_MOVE_TO_FILTER As String = "Move Item To Filter"
    '
    Private Const POPUP_MENU_MOVE_DIMENSION_TO_ROWS As String = "Move Dimension/Heirarchy To Rows"
    Private Const POPUP_MENU_MOVE_DIMENSION_TO_COLUMNS As String = "Move Dimension/Heirarchy To Columns"
    Private Const POPUP_MENU_MOVE_DIMENSION_TO_FILTER As String = "Move Dimension/Heirarchy To Filter"
    Private Const POPUP_MENU_SWAP_AXES As String = "Swap Axes"
    '
    Private Const POPUP_MENU_MOVE_UP As String = "Move up"
    Private Const POPUP_MENU_MOVE_DOWN As String = "Move down"
    '
    Private Const POPUP_MENU_EXTENDED_PROPERTIES As String = "Member Functions"
    Private Const POPUP_MENU_PROPERTIES As String = "Properties"

#End Region

    Friend WithEvents MenuCalculatedMeasure As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_AVERAGE As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_ACCUMULATED As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_100 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplateSimpleCalculations_200 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplateMathCalculations_299 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplateSimpleCalculations_300 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_10 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_50 As ToolStripMenuItem
    Friend WithEvents MenuMeasureSimpleCalculation As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_1 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_2 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_3 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_4 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_5 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_6 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_7 As ToolStripMenuItem
    Friend WithEvents MenuMeasureTemplate_8 As ToolStripMenuItem

#Region "Private Menu Calculate Objects String"

    Private Const POPUP_MENU_CALCULATED_MEASURE As String = "Create Calculated Measure"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_AVERAGE As String = "Average vaules"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_ACCUMULATED As String = "Accumulated values"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_10 As String = "Accumulated overall values"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_50 As String = "Aggregated overall values"
    Private Const POPUP_MENU_MEASURE_SIMPLE_CALCULATION As String = "Simple calculatio"
    ''' <summary>
    ''' Unlike the sentence-style labels around them, these two values are identifier-style strings
    ''' with underscores.
    ''' </summary>
    Private Const POPUP_MENU_MEASURE_TEMPLATE_100 As String = "Parallel_Time"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_SIMPLECALCULATIONS_200 As String = "Simple_Calculations_Designer"

#End Region

#Region " Time related"

    ''' <summary>
    ''' Eight time templates in two blocks of four: 1 to 4 are accumulated values and 5 to 8 are
    ''' averages. Each block covers year, quarter, month and week, in that order.
    ''' </summary>
    Private Const POPUP_MENU_MEASURE_TEMPLATE_1 As String = "Accumulated annual values"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_2 As String = "Accumulated quarterly values"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_3 As String = "Accumulated monthly values"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_4 As String = "Accumulated weekly values"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_5 As String = "Average annual values"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_6 As String = "Average quarterly values"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_7 As String = "Average monthly values"
    Private Const POPUP_MENU_MEASURE_TEMPLATE_8 As String = "Average weekly values"

#End Region

#End Region

#Region "Time related" ' measures that have date in dimension 2008-03-21
    ''' <summary>
    ''' Time-function commands: three period functions, relative ranges from Today to LastYear, and
    ''' a date calculation entry.
    ''' </summary>
    Friend WithEvents MenuTimeFunction As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_ParallelPeriod As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_PeriodToDate As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_LastPeriods As ToolStripMenuItem

    Friend WithEvents MenuTimeFunction_Today As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_Yesterday As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_ThisWeek As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_LastWeek As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_ThisMonth As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_LastMonth As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_ThisQuarter As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_LastQuarter As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_ThisYear As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_LastYear As ToolStripMenuItem
    Friend WithEvents MenuTimeFunction_DateCalculate As ToolStripMenuItem
    ''' <summary>
    ''' Separators are declared without WithEvents, so no Handles clause can attach to them; they
    ''' only group the commands visually.
    ''' </summary>
    Friend MenuTimeFunction_Sep As ToolStripSeparator
#End Region

    Friend MenuMemberFunction_Sep As ToolStripSeparator

    Friend MenuInnerFunction_Sep As ToolStripSeparator

#Region "Private Menu Items Aggregate Objects String"
    Friend WithEvents MenuAggregate As ToolStripMenuItem
    Friend MenuAggregate_Sep As ToolStripSeparator

#End Region

#Region "Private Menu Items Create Objects String"
    Friend WithEvents MenuCreate As ToolStripMenuItem
    Friend MenuCreate_Sep As ToolStripSeparator

    Friend WithEvents MenuCreateSet1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCopyToClipboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuReorderTuple As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPasteFromClipboard As System.Windows.Forms.ToolStripMenuItem
    Friend MenuCreateSet1_Sep As System.Windows.Forms.ToolStripSeparator

#Region "Toolbar Items"

    ''' <summary>
    ''' Toolbar drop-down buttons whose own items open submenus; ToolButtonOrganizeDimensions is a
    ''' plain menu item rather than a button.
    ''' </summary>
    Friend WithEvents ToolButtonCreateSet As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolButtonCreateTuple As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolButtonOrganize As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolButtonOrganizeDimensions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonFunctions As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolButtonDimensionFunctions As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents MenuUseGenerate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRemoveFunctions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEditFunctions As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Added to ListViewControl second but displayed first, because its DisplayIndex is 0; it is a
    ''' narrow 24-pixel column with an empty caption.
    ''' </summary>
    Friend WithEvents colFunction As System.Windows.Forms.ColumnHeader

#End Region

#Region "Tooltip by C1ToolTip1"

    ''' <summary>
    ''' Plain toolbar buttons, as opposed to the drop-down buttons declared above.
    ''' </summary>
    Friend WithEvents ToolButtonDelete As ToolStripButton
    Friend WithEvents ToolButtonMeasurePosition As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolButtonNonEmpty As System.Windows.Forms.ToolStripButton

#End Region

    ''' <summary>
    ''' Date format definitions kept for the time-related commands; InitializeComponent does not
    ''' create this object.
    ''' </summary>
    Private DateFormats As DateFormatDefinition

#End Region

#End Region

#Region "Member ( parent form properties) "

    ''' <summary>
    ''' Reference to the owning FormQueryDesignerSource; it starts as Nothing.
    ''' </summary>
    Private mvarCPParentForm As FormQueryDesignerSource
    '
    '
    '

#End Region

#Region " Public Property"

#End Region

#Region "Changed Check Box PopupMenu List"


#End Region

#Region " Manage ToolBar Disposition"
#End Region

#Region " HetroValuta "


#End Region


#Region " Time related" ' measures that have date in dimension 2008-03-21

#End Region

#Region "ClickMenuCalculId"


#End Region

#Region " MDX costruction"
#End Region

#Region "Tuple costruction"

    ''' <summary>
    ''' Two parallel string collections used while building a tuple, one holding members and one
    ''' holding hierarchies.
    ''' </summary>
    Private TupleMembers As CPStrings
    Private TupleHierarchies As CPStrings

#End Region

    ''' <summary>
    ''' Row remembered between selection changes; it is Nothing until a row has been selected.
    ''' </summary>
    Dim lastSelected As ListViewItem

    ' radi bojenja checkiranih 06.02.2009.

    <DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim MenuEnumerator As IEnumerator = Nothing
        ' The outer Try/Finally makes sure MyBase.Dispose runs even if the cleanup inside throws.
        ' The inner Catch already swallows such errors, so disposal of a half-built control cannot
        ' fail here.
        Try
            Dim MyItem As ToolStripItem
            Try
                ' Managed members are touched only when disposing is True, that is, on an explicit
                ' Dispose call and not on the finalizer path, where those objects may already be
                ' gone.
                If disposing Then
                    If Not PopupMenu Is Nothing Then
                        ' Runs only while the menu still has items, and always before the tags are
                        ' cleared and the items removed. On a second Dispose call the count is 0,
                        ' so the call is skipped.
                        If PopupMenu.Items.Count > 0 Then RemoveHandlersForMenu()
                        Try
                            ' Has its own Try so that a failure while clearing tags still lets
                            ' Clear run on the following line.
                            If PopupMenu.Items.Count > 0 Then
                                For Each MyItem In PopupMenu.Items
                                    ' Dropping each Tag releases whatever object the item carried,
                                    ' so that object no longer stays reachable through the menu.
                                    If Not MyItem.Tag Is Nothing Then MyItem.Tag = Nothing
                                Next
                            End If
                        Catch ex As Exception
                        End Try
                        ' Empties the item collection so the menu no longer references the items
                        ' before components disposes the menu itself.
                        If PopupMenu.Items.Count > 0 Then PopupMenu.Items.Clear()
                    End If
                    ' Disposes the container, which also disposes PopupMenu because it was
                    ' constructed with Me.components.
                    If Not components Is Nothing Then components.Dispose()
                End If
            Catch ex As Exception
            End Try
        Finally
            ' Always reached, whether or not disposing was True and whether or not the cleanup
            ' threw, so the inherited list view and toolbar get released.
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region " Component Designer generated code "

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DataHeader = New System.Windows.Forms.ColumnHeader()
        Me.colFunction = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'LVCommon
        '
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DataHeader, Me.colFunction})
        Me.ListViewControl.GridLines = True
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'DataHeader
        '
        Me.DataHeader.DisplayIndex = 1
        Me.DataHeader.Width = 60
        '
        'colFunction
        '
        Me.colFunction.DisplayIndex = 0
        Me.colFunction.Text = ""
        Me.colFunction.Width = 24
        '
        'QueryDesignerDataSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "QueryDesignerDataSource"
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

    ''' <summary>
    ''' Called from Dispose only when PopupMenu has at least one item, and before tags and items are
    ''' cleared.
    ''' </summary>
    Private Sub RemoveHandlersForMenu()
    End Sub

    ''' <summary>
    ''' Takes the menu item ByRef, so the routine can replace or clear the caller's variable as well
    ''' as the object it points to.
    ''' </summary>
    Private Sub RemoveHandlersForMenuItem(ByRef MyMenuItem As ToolStripMenuItem)
    End Sub

End Class
End Namespace
