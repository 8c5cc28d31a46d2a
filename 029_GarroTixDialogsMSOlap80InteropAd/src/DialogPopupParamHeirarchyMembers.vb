' Builds a dialog for choosing a value for an OLAP query parameter, with a Levels list and a
' checkbox Members tree on two tab pages whose headers are hidden. The constructor stores the
' passed query parameter, resets the MDX command to an empty string, attaches tooltips to the list
' and tree, and shows the Levels page. After the dialog closes, callers read the result through
' DialogOk, MdxCommand, Hierarchy and WithMembers.
Imports C1.Win.C1Input
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.CommonDefinitions.Constants
Imports GarroTix.Connectors.MSOlap80.CommonDefinitions.Enums

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DialogPopupParamHeirarchyMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer components, including both image lists created with Me.components, are
        ' released only on an explicit dispose; the base call runs in both cases.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.ButtonHelp = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.tabMain = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.STPLevels = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.ListViewControl = New System.Windows.Forms.ListView
        Me.SHLevelName = New System.Windows.Forms.ColumnHeader
        Me.STPMembers = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.TreeViewControl = New System.Windows.Forms.TreeView
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.STPLevels.SuspendLayout()
        Me.STPMembers.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.Transparent
        Me.PanelTop.BackColor1 = System.Drawing.Color.SteelBlue
        Me.PanelTop.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.All
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 342, 26)
        Me.PanelTop.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.PanelTop.Image = Nothing
        Me.PanelTop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelTop.ImageList = Nothing
        Me.PanelTop.ImagePositionLeft = True
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelBackgroundImage = Nothing
        Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.PanelTop.PanelForeColor = System.Drawing.Color.White
        Me.PanelTop.PanelText = "Predefined List"
        Me.PanelTop.Size = New System.Drawing.Size(342, 26)
        Me.PanelTop.SuperGradientColors = Nothing
        Me.PanelTop.TabIndex = 2
        Me.PanelTop.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 284)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(342, 40)
        Me.PanelBottom.TabIndex = 3
        '
        'ButtonHelp
        '
        Me.ButtonHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonHelp.Location = New System.Drawing.Point(3, 6)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(88, 26)
        Me.ButtonHelp.TabIndex = 3
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCancel.Location = New System.Drawing.Point(242, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 26)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Enabled = False
        Me.ButtonOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOk.Location = New System.Drawing.Point(148, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 26)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Accept"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'tabMain
        '
        Me.tabMain.BackColor = System.Drawing.SystemColors.Control
        Me.tabMain.BoldSelected = False
        Me.tabMain.ControlBottomOffset = 0
        Me.tabMain.ControlLeftOffset = 0
        Me.tabMain.ControlRightOffset = 0
        Me.tabMain.ControlTopOffset = 0
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.DrawBorder = False
        Me.tabMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.tabMain.DrawSeperator = False
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.tabMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.tabMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.tabMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.tabMain.HideTabs = False
        Me.tabMain.ImageList = Nothing
        Me.tabMain.Location = New System.Drawing.Point(0, 26)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.PositionTop = True
        Me.tabMain.RecordFocus = True
        Me.tabMain.SelectedPageIndex = 0
        Me.tabMain.SelectedTabPage = Me.STPLevels
        Me.tabMain.ShrinkPagesToFit = True
        Me.tabMain.Size = New System.Drawing.Size(342, 258)
        Me.tabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Office2003
        Me.tabMain.SuperTabPages.Add(Me.STPLevels)
        Me.tabMain.SuperTabPages.Add(Me.STPMembers)
        Me.tabMain.TabAreaColor = System.Drawing.Color.Cornsilk
        Me.tabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.tabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.tabMain.TabIndex = 4
        Me.tabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.OfficeXP
        Me.tabMain.TextAlignment = System.Drawing.StringAlignment.Center
        Me.tabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.tabMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'STPLevels
        '
        Me.STPLevels.BackColor = System.Drawing.SystemColors.Control
        Me.STPLevels.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPLevels.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPLevels.Control = Nothing
        Me.STPLevels.Controls.Add(Me.ListViewControl)
        Me.STPLevels.DrawBounds = New System.Drawing.Rectangle(3, 0, 39, 23)
        Me.STPLevels.Image = Nothing
        Me.STPLevels.ImageList = Nothing
        Me.STPLevels.Location = New System.Drawing.Point(0, 0)
        Me.STPLevels.Name = "STPLevels"
        Me.STPLevels.Selected = True
        Me.STPLevels.Size = New System.Drawing.Size(340, 233)
        Me.STPLevels.StartFocus = Nothing
        Me.STPLevels.TabIndex = 0
        Me.STPLevels.Title = "Levels"
        Me.STPLevels.ToolTip = ""
        '
        'ListViewControl
        '
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.SHLevelName})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 0)
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(340, 233)
        Me.ListViewControl.TabIndex = 0
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'STPMembers
        '
        Me.STPMembers.BackColor = System.Drawing.SystemColors.Control
        Me.STPMembers.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPMembers.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPMembers.Control = Nothing
        Me.STPMembers.Controls.Add(Me.TreeViewControl)
        Me.STPMembers.DrawBounds = New System.Drawing.Rectangle(43, 0, 53, 23)
        Me.STPMembers.Image = Nothing
        Me.STPMembers.ImageList = Nothing
        Me.STPMembers.Location = New System.Drawing.Point(0, 0)
        Me.STPMembers.Name = "STPMembers"
        Me.STPMembers.Selected = False
        Me.STPMembers.Size = New System.Drawing.Size(340, 233)
        Me.STPMembers.StartFocus = Nothing
        Me.STPMembers.TabIndex = 1
        Me.STPMembers.Title = "Members"
        Me.STPMembers.ToolTip = ""
        '
        'TreeViewControl
        '
        Me.TreeViewControl.CheckBoxes = True
        Me.TreeViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewControl.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewControl.Name = "TreeViewControl"
        Me.TreeViewControl.Size = New System.Drawing.Size(340, 233)
        Me.TreeViewControl.TabIndex = 3
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'DialogPopupParamHeirarchyMembers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(342, 324)
        Me.ControlBox = False
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogPopupParamHeirarchyMembers"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Query Parameter Value"
        Me.PanelBottom.ResumeLayout(False)
        Me.STPLevels.ResumeLayout(False)
        Me.STPMembers.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    ''' <summary>
    ''' Created disabled, so Accept cannot be pressed until code enables it.
    ''' </summary>
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents tabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents STPLevels As GarroTix.Controls.ControlBase.SuperTabPage
    ''' <summary>
    ''' Added second to tabMain, so it has page index 1; with headers hidden, it is shown by setting
    ''' SelectedPageIndex in code rather than by clicking a tab.
    ''' </summary>
    Friend WithEvents STPMembers As GarroTix.Controls.ControlBase.SuperTabPage
    ''' <summary>
    ''' CheckBoxes is True, so each member node shows a check box.
    ''' </summary>
    Friend WithEvents TreeViewControl As System.Windows.Forms.TreeView
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents SHLevelName As System.Windows.Forms.ColumnHeader
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button

    ''' <summary>
    ''' InitializeComponent has to run before the tooltip lines below, because they read the Handle
    ''' of ListViewControl and TreeViewControl.
    ''' </summary>
    Public Sub New(ByRef MyQueryParameter As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        'Get the passed value to class variable..
        mvarQueryParameter = MyQueryParameter

        'Set the other varible
        mvarMdxCommand = ""

        'nothing has been selected yet
        mvarSelectedItem = Nothing

        'build our tooltip on levels listview
        mvarLevelsTooltip = New Tooltips(ListViewControl.Handle.ToInt32, "", False)
        'build our tooltip on members treeview
        mvarMembersTooltip = New Tooltips(TreeViewControl.Handle.ToInt32, "", False)

        ' The form receives key events before the focused list or tree does.
        Me.KeyPreview = True

        ' The tab headers are hidden. Index 0 is the Levels page because it was added first.
        tabMain.HideTabs = True
        tabMain.SelectedPageIndex = 0

        Try
            ' Sizes the single level column to 95% of the list width, e.g. 340 * 0.95 = 323; any
            ' exception is ignored and the column keeps its default width.
            ListViewControl.Columns(0).Width = ListViewControl.Width * 0.95
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Starts as False, so DialogOk reports the dialog as not accepted until this is set.
    ''' </summary>
    Dim mvarDialogOk As Boolean
    ''' <summary>
    ''' The constructor sets this to an empty string, so MdxCommand returns "" rather than Nothing
    ''' before any selection is made.
    ''' </summary>
    Dim mvarMdxCommand As String

    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"

    ''' <summary>
    ''' Each tooltip is bound to the window handle of one control in the constructor, so it is tied
    ''' to that control instance.
    ''' </summary>
    Dim mvarLevelsTooltip As Tooltips
    Dim mvarMembersTooltip As Tooltips

    ''' <summary>
    ''' Set once by the constructor from its argument.
    ''' </summary>
    Dim mvarQueryParameter As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter

    Dim mvarIsNodeChecked As Boolean
    ''' <summary>
    ''' Cleared to Nothing in the constructor, since no level has been chosen when the dialog opens.
    ''' </summary>
    Dim mvarSelectedItem As ListViewItem

    'store the hierarchy on which this parameter is based 
    Dim mvarHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy

    'flag to reset the checked status of node the first time it is expanded
    Dim mvarFirstPass As Boolean

    Dim mvarSelectedMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

    Dim mvarWithMembers As ArrayList

    Dim mvarInternalMeasures As InternalMeasures

    ''' <summary>
    ''' Returns mvarDialogOk, which stays False unless code sets it, so callers see an unaccepted
    ''' result by default.
    ''' </summary>
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string rather than Nothing until a command is built, because the
    ''' constructor initializes it.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing until mvarHierarchy is assigned.
    ''' </summary>
    Public ReadOnly Property Hierarchy() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Get
            Return mvarHierarchy
        End Get
    End Property

    Public ReadOnly Property WithMembers() As ArrayList
        Get
            ' Created on first read, so callers never get Nothing, and every later read returns
            ' the same list, keeping whatever items were added to it.
            If mvarWithMembers Is Nothing Then
                mvarWithMembers = New ArrayList
            End If

            Return mvarWithMembers
        End Get
    End Property

End Class
