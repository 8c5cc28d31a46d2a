Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogOrganizeAllDimensionMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogOrganizeAllDimensionMembers))
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.ButtonHelp = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ToolStripGeneral = New System.Windows.Forms.ToolStrip
        Me.TSCreateSet = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.TSMoveUp = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.TSMoveDown = New System.Windows.Forms.ToolStripButton
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.MainPanelViewer = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPRows = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.tvRowMembers = New System.Windows.Forms.TreeView
        Me.SPColumns = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.tvColumnMembers = New System.Windows.Forms.TreeView
        Me.PanelBottom.SuspendLayout()
        Me.ToolStripGeneral.SuspendLayout()
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanelViewer.SuspendLayout()
        Me.SPRows.SuspendLayout()
        Me.SPColumns.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 426)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(542, 40)
        Me.PanelBottom.TabIndex = 2
        '
        'ButtonHelp
        '
        Me.ButtonHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonHelp.Location = New System.Drawing.Point(3, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(88, 26)
        Me.ButtonHelp.TabIndex = 2
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCancel.Location = New System.Drawing.Point(442, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 26)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOk.Location = New System.Drawing.Point(348, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 26)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Accept"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'ToolStripGeneral
        '
        Me.ToolStripGeneral.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSCreateSet, Me.ToolStripSeparator1, Me.TSMoveUp, Me.ToolStripSeparator4, Me.TSMoveDown})
        Me.ToolStripGeneral.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripGeneral.Name = "ToolStripGeneral"
        Me.ToolStripGeneral.Size = New System.Drawing.Size(542, 25)
        Me.ToolStripGeneral.TabIndex = 3
        Me.ToolStripGeneral.Text = "ToolStrip1"
        '
        'TSCreateSet
        '
        Me.TSCreateSet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TSCreateSet.Enabled = False
        Me.TSCreateSet.Image = CType(resources.GetObject("TSCreateSet.Image"), System.Drawing.Image)
        Me.TSCreateSet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSCreateSet.Name = "TSCreateSet"
        Me.TSCreateSet.Size = New System.Drawing.Size(72, 22)
        Me.TSCreateSet.Text = "Create Set"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'TSMoveUp
        '
        Me.TSMoveUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TSMoveUp.Enabled = False
        Me.TSMoveUp.Image = CType(resources.GetObject("TSMoveUp.Image"), System.Drawing.Image)
        Me.TSMoveUp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSMoveUp.Name = "TSMoveUp"
        Me.TSMoveUp.Size = New System.Drawing.Size(53, 22)
        Me.TSMoveUp.Text = "Move Up"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'TSMoveDown
        '
        Me.TSMoveDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TSMoveDown.Enabled = False
        Me.TSMoveDown.Image = CType(resources.GetObject("TSMoveDown.Image"), System.Drawing.Image)
        Me.TSMoveDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSMoveDown.Name = "TSMoveDown"
        Me.TSMoveDown.Size = New System.Drawing.Size(67, 22)
        Me.TSMoveDown.Text = "Move Down"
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
        'MainPanelViewer
        '
        Me.MainPanelViewer.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MainPanelViewer.ControlBottomOffset = 0
        Me.MainPanelViewer.ControlLeftOffset = 0
        Me.MainPanelViewer.ControlRightOffset = 0
        Me.MainPanelViewer.ControlTopOffset = 0
        Me.MainPanelViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanelViewer.DrawBorder = False
        Me.MainPanelViewer.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanelViewer.Lag = 0
        Me.MainPanelViewer.Location = New System.Drawing.Point(0, 25)
        Me.MainPanelViewer.Name = "MainPanelViewer"
        Me.MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
        Me.MainPanelViewer.PanelPercent = New Decimal(New Integer() {0, 0, 0, 0})
        Me.MainPanelViewer.Size = New System.Drawing.Size(542, 401)
        Me.MainPanelViewer.SmartPanels.Add(Me.SPRows)
        Me.MainPanelViewer.SmartPanels.Add(Me.SPColumns)
        Me.MainPanelViewer.SplitterBackColor = System.Drawing.SystemColors.Highlight
        Me.MainPanelViewer.SplitterbarSize = 4
        Me.MainPanelViewer.TabIndex = 4
        '
        'SPRows
        '
        Me.SPRows.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPRows.Controls.Add(Me.tvRowMembers)
        Me.SPRows.Lag = 0
        Me.SPRows.Location = New System.Drawing.Point(1, 1)
        Me.SPRows.Name = "SPRows"
        Me.SPRows.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPRows.Size = New System.Drawing.Size(268, 399)
        Me.SPRows.SmartPanelViewer = Me.MainPanelViewer
        Me.SPRows.TabIndex = 0
        '
        'tvRowMembers
        '
        Me.tvRowMembers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvRowMembers.CheckBoxes = True
        Me.tvRowMembers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvRowMembers.Location = New System.Drawing.Point(0, 0)
        Me.tvRowMembers.Name = "tvRowMembers"
        Me.tvRowMembers.Size = New System.Drawing.Size(268, 399)
        Me.tvRowMembers.TabIndex = 3
        '
        'SPColumns
        '
        Me.SPColumns.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPColumns.Controls.Add(Me.tvColumnMembers)
        Me.SPColumns.Lag = 0
        Me.SPColumns.Location = New System.Drawing.Point(273, 1)
        Me.SPColumns.Name = "SPColumns"
        Me.SPColumns.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPColumns.Size = New System.Drawing.Size(268, 399)
        Me.SPColumns.SmartPanelViewer = Me.MainPanelViewer
        Me.SPColumns.TabIndex = 2
        '
        'tvColumnMembers
        '
        Me.tvColumnMembers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvColumnMembers.CheckBoxes = True
        Me.tvColumnMembers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvColumnMembers.Location = New System.Drawing.Point(0, 0)
        Me.tvColumnMembers.Name = "tvColumnMembers"
        Me.tvColumnMembers.Size = New System.Drawing.Size(268, 399)
        Me.tvColumnMembers.TabIndex = 2
        '
        'DialogOrganizeAllDimensionMembers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(542, 466)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainPanelViewer)
        Me.Controls.Add(Me.ToolStripGeneral)
        Me.Controls.Add(Me.PanelBottom)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimizeBox = False
        Me.Name = "DialogOrganizeAllDimensionMembers"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Organize All Dimensions and Members"
        Me.PanelBottom.ResumeLayout(False)
        Me.ToolStripGeneral.ResumeLayout(False)
        Me.ToolStripGeneral.PerformLayout()
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanelViewer.ResumeLayout(False)
        Me.SPRows.ResumeLayout(False)
        Me.SPColumns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ToolStripGeneral As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSMoveUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSMoveDown As System.Windows.Forms.ToolStripButton
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents MainPanelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPRows As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPColumns As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents tvRowMembers As System.Windows.Forms.TreeView
    Friend WithEvents tvColumnMembers As System.Windows.Forms.TreeView
    Friend WithEvents TSCreateSet As System.Windows.Forms.ToolStripDropDownButton
End Class
End Namespace
