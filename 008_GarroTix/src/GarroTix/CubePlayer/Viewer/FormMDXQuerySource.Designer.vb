Imports GarroTix.Controls.ControlBase
Imports GarroTix.DockingManager
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
Partial Class FormMDXQuerySource
    Inherits DockContent

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MdxQueryEditor = New GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor()
        Me.DialogSelectFont = New System.Windows.Forms.FontDialog()
        Me.TabPagePopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCloseAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCloseAllExceptMe = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitterError = New System.Windows.Forms.Splitter()
        Me.ErrorPopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuErrorClearAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuErrorDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTab = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuTabClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTabEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTabNewWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTabZoom = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTabExportExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MeuTabInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.tabResults = New System.Windows.Forms.TabControl()
        Me.tpErrors = New System.Windows.Forms.TabPage()
        Me.PanelErrors = New System.Windows.Forms.Panel()
        Me.lvErrors = New System.Windows.Forms.ListView()
        Me.CHName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CHRow = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CHColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CHType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CloseAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.TabPagePopupMenu.SuspendLayout()
        Me.ErrorPopupMenu.SuspendLayout()
        Me.mnuTab.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.tabResults.SuspendLayout()
        Me.tpErrors.SuspendLayout()
        Me.PanelErrors.SuspendLayout()
        Me.SuspendLayout()
        '
        'MdxQueryEditor
        '
        Me.MdxQueryEditor.AllowToolTip = True
        Me.MdxQueryEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MdxQueryEditor.IsIconBarVisible = False
        Me.MdxQueryEditor.Location = New System.Drawing.Point(0, 26)
        Me.MdxQueryEditor.MdxCommand = ""
        Me.MdxQueryEditor.Name = "MdxQueryEditor"
        Me.MdxQueryEditor.ShowEOLMarkers = True
        Me.MdxQueryEditor.ShowInvalidLines = False
        Me.MdxQueryEditor.ShowSpaces = True
        Me.MdxQueryEditor.ShowTabs = True
        Me.MdxQueryEditor.ShowVRuler = True
        Me.MdxQueryEditor.Size = New System.Drawing.Size(713, 411)
        Me.MdxQueryEditor.TabIndex = 3
        '
        'TabPagePopupMenu
        '
        Me.TabPagePopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuRun, Me.ToolStripSeparator1, Me.MenuDelete, Me.ToolStripSeparator2, Me.MenuClose, Me.MenuCloseAll, Me.MenuCloseAllExceptMe})
        Me.TabPagePopupMenu.Name = "PopupMenu"
        Me.TabPagePopupMenu.Size = New System.Drawing.Size(156, 126)
        '
        'MenuRun
        '
        Me.MenuRun.Name = "MenuRun"
        Me.MenuRun.Size = New System.Drawing.Size(155, 22)
        Me.MenuRun.Text = "Run"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(152, 6)
        '
        'MenuDelete
        '
        Me.MenuDelete.Name = "MenuDelete"
        Me.MenuDelete.Size = New System.Drawing.Size(155, 22)
        Me.MenuDelete.Text = "Delete"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(152, 6)
        '
        'MenuClose
        '
        Me.MenuClose.Name = "MenuClose"
        Me.MenuClose.Size = New System.Drawing.Size(155, 22)
        Me.MenuClose.Text = "Close"
        '
        'MenuCloseAll
        '
        Me.MenuCloseAll.Name = "MenuCloseAll"
        Me.MenuCloseAll.Size = New System.Drawing.Size(155, 22)
        Me.MenuCloseAll.Text = "Close All"
        '
        'MenuCloseAllExceptMe
        '
        Me.MenuCloseAllExceptMe.Name = "MenuCloseAllExceptMe"
        Me.MenuCloseAllExceptMe.Size = New System.Drawing.Size(155, 22)
        Me.MenuCloseAllExceptMe.Text = "Close All But This"
        '
        'SplitterError
        '
        Me.SplitterError.BackColor = System.Drawing.Color.SteelBlue
        Me.SplitterError.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterError.Location = New System.Drawing.Point(0, 437)
        Me.SplitterError.Name = "SplitterError"
        Me.SplitterError.Size = New System.Drawing.Size(713, 4)
        Me.SplitterError.TabIndex = 5
        Me.SplitterError.TabStop = False
        '
        'ErrorPopupMenu
        '
        Me.ErrorPopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuErrorClearAll, Me.ToolStripSeparator3, Me.MenuErrorDelete})
        Me.ErrorPopupMenu.Name = "ErrorPopupMenu"
        Me.ErrorPopupMenu.Size = New System.Drawing.Size(114, 54)
        '
        'MenuErrorClearAll
        '
        Me.MenuErrorClearAll.Enabled = False
        Me.MenuErrorClearAll.Name = "MenuErrorClearAll"
        Me.MenuErrorClearAll.Size = New System.Drawing.Size(113, 22)
        Me.MenuErrorClearAll.Text = "Clear All"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(110, 6)
        '
        'MenuErrorDelete
        '
        Me.MenuErrorDelete.Enabled = False
        Me.MenuErrorDelete.Name = "MenuErrorDelete"
        Me.MenuErrorDelete.Size = New System.Drawing.Size(113, 22)
        Me.MenuErrorDelete.Text = "Delete"
        '
        'mnuTab
        '
        Me.mnuTab.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTabClose, Me.CloseAllToolStripMenuItem, Me.ToolStripSeparator5, Me.MenuTabEdit, Me.MenuTabNewWindow, Me.MenuTabZoom, Me.MenuTabExportExcel, Me.ToolStripSeparator4, Me.MeuTabInfo})
        Me.mnuTab.Name = "mnuTab"
        Me.mnuTab.Size = New System.Drawing.Size(153, 192)
        '
        'MenuTabClose
        '
        Me.MenuTabClose.Name = "MenuTabClose"
        Me.MenuTabClose.Size = New System.Drawing.Size(152, 22)
        Me.MenuTabClose.Text = "Close"
        '
        'MenuTabEdit
        '
        Me.MenuTabEdit.Name = "MenuTabEdit"
        Me.MenuTabEdit.Size = New System.Drawing.Size(152, 22)
        Me.MenuTabEdit.Text = "Edit"
        '
        'MenuTabNewWindow
        '
        Me.MenuTabNewWindow.Name = "MenuTabNewWindow"
        Me.MenuTabNewWindow.Size = New System.Drawing.Size(152, 22)
        Me.MenuTabNewWindow.Text = "New window"
        '
        'MenuTabZoom
        '
        Me.MenuTabZoom.Name = "MenuTabZoom"
        Me.MenuTabZoom.Size = New System.Drawing.Size(152, 22)
        Me.MenuTabZoom.Text = "Zoom"
        '
        'MenuTabExportExcel
        '
        Me.MenuTabExportExcel.Name = "MenuTabExportExcel"
        Me.MenuTabExportExcel.Size = New System.Drawing.Size(152, 22)
        Me.MenuTabExportExcel.Text = "Export to excel"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(149, 6)
        '
        'MeuTabInfo
        '
        Me.MeuTabInfo.Name = "MeuTabInfo"
        Me.MeuTabInfo.Size = New System.Drawing.Size(152, 22)
        Me.MeuTabInfo.Text = "Info"
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.Transparent
        Me.PanelTop.BackColor1 = System.Drawing.Color.SteelBlue
        Me.PanelTop.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelTop.Controls.Add(Me.ButtonCancel)
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.Rectangle
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 713, 26)
        Me.PanelTop.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.OpticalIllusion
        Me.PanelTop.Image = Nothing
        Me.PanelTop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelTop.ImageList = Nothing
        Me.PanelTop.ImagePositionLeft = True
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelBackgroundImage = Nothing
        Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.PanelTop.PanelForeColor = System.Drawing.SystemColors.HighlightText
        Me.PanelTop.PanelText = "MDX"
        Me.PanelTop.Size = New System.Drawing.Size(713, 26)
        Me.PanelTop.SuperGradientColors = Nothing
        Me.PanelTop.TabIndex = 2
        Me.PanelTop.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.ButtonCancel.Location = New System.Drawing.Point(615, 0)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(86, 24)
        Me.ButtonCancel.TabIndex = 0
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        Me.ButtonCancel.Visible = False
        '
        'tabResults
        '
        Me.tabResults.Controls.Add(Me.tpErrors)
        Me.tabResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.tabResults.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tabResults.Location = New System.Drawing.Point(0, 441)
        Me.tabResults.Name = "tabResults"
        Me.tabResults.SelectedIndex = 0
        Me.tabResults.Size = New System.Drawing.Size(713, 129)
        Me.tabResults.TabIndex = 6
        '
        'tpErrors
        '
        Me.tpErrors.Controls.Add(Me.PanelErrors)
        Me.tpErrors.Location = New System.Drawing.Point(4, 22)
        Me.tpErrors.Name = "tpErrors"
        Me.tpErrors.Padding = New System.Windows.Forms.Padding(3)
        Me.tpErrors.Size = New System.Drawing.Size(705, 103)
        Me.tpErrors.TabIndex = 0
        Me.tpErrors.Text = "Errors"
        Me.tpErrors.UseVisualStyleBackColor = True
        '
        'PanelErrors
        '
        Me.PanelErrors.BackColor = System.Drawing.SystemColors.Control
        Me.PanelErrors.Controls.Add(Me.lvErrors)
        Me.PanelErrors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelErrors.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelErrors.Location = New System.Drawing.Point(3, 3)
        Me.PanelErrors.Name = "PanelErrors"
        Me.PanelErrors.Size = New System.Drawing.Size(699, 97)
        Me.PanelErrors.TabIndex = 5
        '
        'lvErrors
        '
        Me.lvErrors.AllowDrop = True
        Me.lvErrors.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvErrors.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHName, Me.CHRow, Me.CHColumn, Me.CHType})
        Me.lvErrors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvErrors.FullRowSelect = True
        Me.lvErrors.GridLines = True
        Me.lvErrors.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvErrors.Location = New System.Drawing.Point(0, 0)
        Me.lvErrors.MultiSelect = False
        Me.lvErrors.Name = "lvErrors"
        Me.lvErrors.Size = New System.Drawing.Size(699, 97)
        Me.lvErrors.TabIndex = 16
        Me.lvErrors.UseCompatibleStateImageBehavior = False
        Me.lvErrors.View = System.Windows.Forms.View.Details
        '
        'CHName
        '
        Me.CHName.Text = "Description"
        Me.CHName.Width = 180
        '
        'CHRow
        '
        Me.CHRow.Text = "Line"
        Me.CHRow.Width = 35
        '
        'CHColumn
        '
        Me.CHColumn.Text = "Column"
        Me.CHColumn.Width = 50
        '
        'CHType
        '
        Me.CHType.Text = "Type"
        Me.CHType.Width = 70
        '
        'CloseAllToolStripMenuItem
        '
        Me.CloseAllToolStripMenuItem.Name = "CloseAllToolStripMenuItem"
        Me.CloseAllToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CloseAllToolStripMenuItem.Text = "Close all"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(149, 6)
        '
        'FormMDXQuerySource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(713, 570)
        Me.Controls.Add(Me.MdxQueryEditor)
        Me.Controls.Add(Me.SplitterError)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.tabResults)
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DockAreas = GarroTix.DockingManager.DockAreas.Document
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.KeyPreview = True
        Me.Name = "FormMDXQuerySource"
        Me.TabText = "MDX Source"
        Me.Text = "MDX Source"
        Me.TabPagePopupMenu.ResumeLayout(False)
        Me.ErrorPopupMenu.ResumeLayout(False)
        Me.mnuTab.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.tabResults.ResumeLayout(False)
        Me.tpErrors.ResumeLayout(False)
        Me.PanelErrors.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelTop As SuperPanelView
    Friend WithEvents MdxQueryEditor As MdxQueryEditor
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    Friend WithEvents TabPagePopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAllExceptMe As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRun As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents MenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SplitterError As System.Windows.Forms.Splitter
    Friend WithEvents ErrorPopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuErrorClearAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuErrorDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTab As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuTabClose As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
