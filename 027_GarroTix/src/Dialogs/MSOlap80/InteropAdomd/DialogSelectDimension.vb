' Designer half of a three-page selection dialog built on DialogPopupBaseNoTab.
' InitializeComponent fills a tab control with a Dimensions page, a Dimension page and a Level
' page, and adds Back and Next buttons to the inherited bottom panel. The Dimensions page holds a
' tree view and two separate radio groups: one picks rows, columns or filter, the other picks
' members or level. The private fields hold the cube, MDX text, tooltips and selection state for
' the dialog.
Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common

Namespace Dialogs.MSOlap80.InteropAdomd
Partial Public Class DialogSelectDimension
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"

    ''' <summary>
    ''' These indices must match the order the pages are added to tabMain.SuperTabPages in
    ''' InitializeComponent (Dimensions, Dimension, Level). Reordering those Add calls without
    ''' changing these values points each index at the wrong page.
    ''' </summary>
    Private Const TAB_PAGE_DIMENSIONS As Integer = 0
    Private Const TAB_PAGE_DIMENSION As Integer = 1
    Private Const TAB_PAGE_LEVEL As Integer = 2

    Private mvarHeirarchy As Heirarchy
    Private mvarLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

    Private mvarCube As Cube
    Private mvarMdxCommand As String
    Private mvarDimensions As QueryStrings
    Private mvarHeirarchies As QueryStrings

    Private mvarSelectedNode As TreeNode
    Private mvarIsNodeChecked As Boolean

    Private mvarDimensionsTooltip As Tooltips
    Private mvarMembersTooltip As Tooltips
    Private mvarLevelsTooltip As Tooltips

    Private mvarFirstPass As Boolean

    Private mvarFilterParserObjects As ParserObjects
    Private mvarWithMemberExpression As String

    Public MojMember As Microsoft.AnalysisServices.AdomdClient.Member
    Private MojLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only free the component container on an explicit Dispose; when called from the finalizer
        ' (disposing False) the image lists it owns may already be collected.
        If disposing AndAlso components IsNot Nothing Then
            ' The container owns the three image lists, because each was built with Me.components,
            ' so disposing the container also frees them.
            components.Dispose()
        End If
        ' The base form must still release its own handle and controls, so this call runs in both
        ' cases and comes last.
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
        Me.tabMain = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.tpDimensions = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.GroupBoxSelection = New System.Windows.Forms.GroupBox
        Me.RadioButtonLevel = New System.Windows.Forms.RadioButton
        Me.RadioButtonMember = New System.Windows.Forms.RadioButton
        Me.GroupBoxInclude = New System.Windows.Forms.GroupBox
        Me.RadioButtonFilter = New System.Windows.Forms.RadioButton
        Me.RadioButtonColumn = New System.Windows.Forms.RadioButton
        Me.RadioButtonRows = New System.Windows.Forms.RadioButton
        Me.TreeViewDimensions = New System.Windows.Forms.TreeView
        Me.LabelAvailable = New System.Windows.Forms.Label
        Me.tpDimension = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.TreeViewControl = New System.Windows.Forms.TreeView
        Me.tpLevel = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.TreeViewLevel = New System.Windows.Forms.TreeView
        Me.ButtonBack = New System.Windows.Forms.Button
        Me.ButtonNext = New System.Windows.Forms.Button
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.tpDimensions.SuspendLayout()
        Me.GroupBoxSelection.SuspendLayout()
        Me.GroupBoxInclude.SuspendLayout()
        Me.tpDimension.SuspendLayout()
        Me.tpLevel.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 542, 50)
        Me.PanelTop.PanelText = "This dialog lets you select the dimension/hierarchy you wish to include the grid."
        Me.PanelTop.Size = New System.Drawing.Size(542, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonNext)
        Me.PanelBottom.Controls.Add(Me.ButtonBack)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 434)
        Me.PanelBottom.Size = New System.Drawing.Size(542, 40)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonOk, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonCancel, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonHelp, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonBack, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonNext, 0)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(447, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(353, 7)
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
        Me.tabMain.DrawBorder = True
        Me.tabMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.tabMain.DrawSeperator = False
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.tabMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.tabMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.tabMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.tabMain.HideTabs = False
        Me.tabMain.ImageList = Nothing
        Me.tabMain.Location = New System.Drawing.Point(0, 50)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.PositionTop = True
        Me.tabMain.RecordFocus = True
        Me.tabMain.SelectedPageIndex = 0
        Me.tabMain.SelectedTabPage = Me.tpDimensions
        Me.tabMain.ShrinkPagesToFit = True
        Me.tabMain.Size = New System.Drawing.Size(542, 384)
        Me.tabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.TopXP
        Me.tabMain.SuperTabPages.Add(Me.tpDimensions)
        Me.tabMain.SuperTabPages.Add(Me.tpDimension)
        Me.tabMain.SuperTabPages.Add(Me.tpLevel)
        Me.tabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.tabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.tabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.tabMain.TabIndex = 7
        Me.tabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.MoveHeaderArrows
        Me.tabMain.TextAlignment = System.Drawing.StringAlignment.Center
        Me.tabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.tabMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'tpDimensions
        '
        Me.tpDimensions.BackColor = System.Drawing.SystemColors.Control
        Me.tpDimensions.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpDimensions.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpDimensions.Control = Nothing
        Me.tpDimensions.Controls.Add(Me.GroupBoxSelection)
        Me.tpDimensions.Controls.Add(Me.GroupBoxInclude)
        Me.tpDimensions.Controls.Add(Me.TreeViewDimensions)
        Me.tpDimensions.Controls.Add(Me.LabelAvailable)
        Me.tpDimensions.DrawBounds = New System.Drawing.Rectangle(3, 0, 65, 23)
        Me.tpDimensions.Image = Nothing
        Me.tpDimensions.ImageList = Nothing
        Me.tpDimensions.Location = New System.Drawing.Point(0, 0)
        Me.tpDimensions.Name = "tpDimensions"
        Me.tpDimensions.Selected = True
        Me.tpDimensions.Size = New System.Drawing.Size(540, 359)
        Me.tpDimensions.StartFocus = Nothing
        Me.tpDimensions.TabIndex = 0
        Me.tpDimensions.Title = "Dimensions"
        '
        'GroupBoxSelection
        '
        Me.GroupBoxSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxSelection.Controls.Add(Me.RadioButtonLevel)
        Me.GroupBoxSelection.Controls.Add(Me.RadioButtonMember)
        Me.GroupBoxSelection.Location = New System.Drawing.Point(274, 303)
        Me.GroupBoxSelection.Name = "GroupBoxSelection"
        Me.GroupBoxSelection.Size = New System.Drawing.Size(260, 48)
        Me.GroupBoxSelection.TabIndex = 7
        Me.GroupBoxSelection.TabStop = False
        Me.GroupBoxSelection.Text = "Selection Type"
        '
        'RadioButtonLevel
        '
        Me.RadioButtonLevel.AutoSize = True
        Me.RadioButtonLevel.Location = New System.Drawing.Point(93, 24)
        Me.RadioButtonLevel.Name = "RadioButtonLevel"
        Me.RadioButtonLevel.Size = New System.Drawing.Size(50, 17)
        Me.RadioButtonLevel.TabIndex = 2
        Me.RadioButtonLevel.Text = "Level"
        '
        'RadioButtonMember
        '
        Me.RadioButtonMember.AutoSize = True
        Me.RadioButtonMember.Checked = True
        Me.RadioButtonMember.Location = New System.Drawing.Point(7, 25)
        Me.RadioButtonMember.Name = "RadioButtonMember"
        Me.RadioButtonMember.Size = New System.Drawing.Size(68, 17)
        Me.RadioButtonMember.TabIndex = 1
        Me.RadioButtonMember.TabStop = True
        Me.RadioButtonMember.Text = "Members"
        '
        'GroupBoxInclude
        '
        Me.GroupBoxInclude.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxInclude.Controls.Add(Me.RadioButtonFilter)
        Me.GroupBoxInclude.Controls.Add(Me.RadioButtonColumn)
        Me.GroupBoxInclude.Controls.Add(Me.RadioButtonRows)
        Me.GroupBoxInclude.Location = New System.Drawing.Point(6, 303)
        Me.GroupBoxInclude.Name = "GroupBoxInclude"
        Me.GroupBoxInclude.Size = New System.Drawing.Size(256, 48)
        Me.GroupBoxInclude.TabIndex = 6
        Me.GroupBoxInclude.TabStop = False
        Me.GroupBoxInclude.Text = "Include the selected dimension/heirarchy on..."
        '
        'RadioButtonFilter
        '
        Me.RadioButtonFilter.AutoSize = True
        Me.RadioButtonFilter.Location = New System.Drawing.Point(138, 24)
        Me.RadioButtonFilter.Name = "RadioButtonFilter"
        Me.RadioButtonFilter.Size = New System.Drawing.Size(49, 17)
        Me.RadioButtonFilter.TabIndex = 2
        Me.RadioButtonFilter.Text = "Filter"
        '
        'RadioButtonColumn
        '
        Me.RadioButtonColumn.AutoSize = True
        Me.RadioButtonColumn.Location = New System.Drawing.Point(67, 24)
        Me.RadioButtonColumn.Name = "RadioButtonColumn"
        Me.RadioButtonColumn.Size = New System.Drawing.Size(65, 17)
        Me.RadioButtonColumn.TabIndex = 1
        Me.RadioButtonColumn.Text = "Columns"
        '
        'RadioButtonRows
        '
        Me.RadioButtonRows.AutoSize = True
        Me.RadioButtonRows.Checked = True
        Me.RadioButtonRows.Location = New System.Drawing.Point(7, 24)
        Me.RadioButtonRows.Name = "RadioButtonRows"
        Me.RadioButtonRows.Size = New System.Drawing.Size(51, 17)
        Me.RadioButtonRows.TabIndex = 0
        Me.RadioButtonRows.TabStop = True
        Me.RadioButtonRows.Text = "Rows"
        '
        'TreeViewDimensions
        '
        Me.TreeViewDimensions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeViewDimensions.Location = New System.Drawing.Point(6, 24)
        Me.TreeViewDimensions.Name = "TreeViewDimensions"
        Me.TreeViewDimensions.Size = New System.Drawing.Size(528, 272)
        Me.TreeViewDimensions.TabIndex = 5
        '
        'LabelAvailable
        '
        Me.LabelAvailable.Location = New System.Drawing.Point(6, 8)
        Me.LabelAvailable.Name = "LabelAvailable"
        Me.LabelAvailable.Size = New System.Drawing.Size(520, 16)
        Me.LabelAvailable.TabIndex = 4
        Me.LabelAvailable.Text = "Avialable Dimensions/Heirarchies"
        '
        'tpDimension
        '
        Me.tpDimension.BackColor = System.Drawing.SystemColors.Control
        Me.tpDimension.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpDimension.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpDimension.Control = Nothing
        Me.tpDimension.Controls.Add(Me.TreeViewControl)
        Me.tpDimension.DrawBounds = New System.Drawing.Rectangle(69, 0, 60, 23)
        Me.tpDimension.Image = Nothing
        Me.tpDimension.ImageList = Nothing
        Me.tpDimension.Location = New System.Drawing.Point(0, 0)
        Me.tpDimension.Name = "tpDimension"
        Me.tpDimension.Selected = False
        Me.tpDimension.Size = New System.Drawing.Size(540, 359)
        Me.tpDimension.StartFocus = Nothing
        Me.tpDimension.TabIndex = 1
        Me.tpDimension.Title = "Dimension"
        '
        'TreeViewControl
        '
        Me.TreeViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeViewControl.CheckBoxes = True
        Me.TreeViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewControl.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewControl.Name = "TreeViewControl"
        Me.TreeViewControl.Size = New System.Drawing.Size(540, 359)
        Me.TreeViewControl.TabIndex = 4
        '
        'tpLevel
        '
        Me.tpLevel.BackColor = System.Drawing.SystemColors.Control
        Me.tpLevel.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpLevel.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpLevel.Control = Nothing
        Me.tpLevel.Controls.Add(Me.TreeViewLevel)
        Me.tpLevel.DrawBounds = New System.Drawing.Rectangle(130, 0, 33, 23)
        Me.tpLevel.Image = Nothing
        Me.tpLevel.ImageList = Nothing
        Me.tpLevel.Location = New System.Drawing.Point(0, 0)
        Me.tpLevel.Name = "tpLevel"
        Me.tpLevel.Selected = False
        Me.tpLevel.Size = New System.Drawing.Size(540, 359)
        Me.tpLevel.StartFocus = Nothing
        Me.tpLevel.TabIndex = 2
        Me.tpLevel.Title = "Level"
        '
        'TreeViewLevel
        '
        Me.TreeViewLevel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeViewLevel.CheckBoxes = True
        Me.TreeViewLevel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewLevel.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewLevel.Name = "TreeViewLevel"
        Me.TreeViewLevel.Size = New System.Drawing.Size(540, 359)
        Me.TreeViewLevel.TabIndex = 5
        '
        'ButtonBack
        '
        Me.ButtonBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBack.Enabled = False
        Me.ButtonBack.Location = New System.Drawing.Point(145, 7)
        Me.ButtonBack.Name = "ButtonBack"
        Me.ButtonBack.Size = New System.Drawing.Size(88, 26)
        Me.ButtonBack.TabIndex = 3
        Me.ButtonBack.Text = "< Back"
        Me.ButtonBack.UseVisualStyleBackColor = True
        '
        'ButtonNext
        '
        Me.ButtonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNext.Enabled = False
        Me.ButtonNext.Location = New System.Drawing.Point(239, 7)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.Size = New System.Drawing.Size(88, 26)
        Me.ButtonNext.TabIndex = 4
        Me.ButtonNext.Text = "Next >"
        Me.ButtonNext.UseVisualStyleBackColor = True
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
        'ImageListHeader
        '
        Me.ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListHeader.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageListHeader.TransparentColor = System.Drawing.Color.Transparent
        '
        'DialogSelectDimension
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(542, 474)
        Me.Controls.Add(Me.tabMain)
        Me.MaximizeBox = True
        Me.Name = "DialogSelectDimension"
        Me.Text = "Select Dimension/Heirarchy"
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.tabMain, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.tpDimensions.ResumeLayout(False)
        Me.GroupBoxSelection.ResumeLayout(False)
        Me.GroupBoxSelection.PerformLayout()
        Me.GroupBoxInclude.ResumeLayout(False)
        Me.GroupBoxInclude.PerformLayout()
        Me.tpDimension.ResumeLayout(False)
        Me.tpLevel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' WithEvents lets Handles clauses in the other part of this class bind to these controls;
    ''' making one a plain field silently drops its handlers.
    ''' </summary>
    Friend WithEvents tabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents tpDimensions As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents tpDimension As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents tpLevel As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents GroupBoxSelection As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonLevel As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Members is checked by default. Because it sits in its own group box, this default coexists
    ''' with Rows being checked in the Include group.
    ''' </summary>
    Friend WithEvents RadioButtonMember As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxInclude As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonFilter As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonColumn As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonRows As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Anchored on all four sides, so it grows and shrinks with the form, which MaximizeBox allows
    ''' to be maximised.
    ''' </summary>
    Friend WithEvents TreeViewDimensions As System.Windows.Forms.TreeView
    Friend WithEvents LabelAvailable As System.Windows.Forms.Label
    ''' <summary>
    ''' The Dimension and Level trees both show check boxes and fill their whole page with no
    ''' border.
    ''' </summary>
    Friend WithEvents TreeViewControl As System.Windows.Forms.TreeView
    Friend WithEvents TreeViewLevel As System.Windows.Forms.TreeView
    ''' <summary>
    ''' Next and Back both start disabled, so a user cannot move between pages until something
    ''' enables them.
    ''' </summary>
    Friend WithEvents ButtonNext As System.Windows.Forms.Button
    Friend WithEvents ButtonBack As System.Windows.Forms.Button
    ''' <summary>
    ''' The two 16x16 lists use 32-bit colour and are Public. The header list uses 32x32 images at
    ''' 8-bit depth and is only Friend.
    ''' </summary>
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList

End Class
End Namespace
