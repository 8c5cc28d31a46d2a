Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogOrganizeGraphMeasures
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogOrganizeGraphMeasures))
        Me.ToolStripGeneral = New System.Windows.Forms.ToolStrip
        Me.TSCreateSet = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.TSCheckAll = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.TSUncheckAll = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.TSMoveUp = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.TSMoveDown = New System.Windows.Forms.ToolStripButton
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.ButtonHelp = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ListViewControl = New System.Windows.Forms.ListView
        Me.CHPropertyName = New System.Windows.Forms.ColumnHeader
        Me.ToolStripGeneral.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripGeneral
        '
        Me.ToolStripGeneral.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSCreateSet, Me.ToolStripSeparator1, Me.TSCheckAll, Me.ToolStripSeparator2, Me.TSUncheckAll, Me.ToolStripSeparator3, Me.TSMoveUp, Me.ToolStripSeparator4, Me.TSMoveDown})
        Me.ToolStripGeneral.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripGeneral.Name = "ToolStripGeneral"
        Me.ToolStripGeneral.Size = New System.Drawing.Size(497, 25)
        Me.ToolStripGeneral.TabIndex = 0
        Me.ToolStripGeneral.Text = "ToolStrip1"
        '
        'TSCreateSet
        '
        Me.TSCreateSet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TSCreateSet.Enabled = False
        Me.TSCreateSet.Image = CType(resources.GetObject("TSCreateSet.Image"), System.Drawing.Image)
        Me.TSCreateSet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSCreateSet.Name = "TSCreateSet"
        Me.TSCreateSet.Size = New System.Drawing.Size(63, 22)
        Me.TSCreateSet.Text = "Create Set"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'TSCheckAll
        '
        Me.TSCheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TSCheckAll.Enabled = False
        Me.TSCheckAll.Image = CType(resources.GetObject("TSCheckAll.Image"), System.Drawing.Image)
        Me.TSCheckAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSCheckAll.Name = "TSCheckAll"
        Me.TSCheckAll.Size = New System.Drawing.Size(54, 22)
        Me.TSCheckAll.Text = "Check All"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'TSUncheckAll
        '
        Me.TSUncheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TSUncheckAll.Enabled = False
        Me.TSUncheckAll.Image = CType(resources.GetObject("TSUncheckAll.Image"), System.Drawing.Image)
        Me.TSUncheckAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSUncheckAll.Name = "TSUncheckAll"
        Me.TSUncheckAll.Size = New System.Drawing.Size(65, 22)
        Me.TSUncheckAll.Text = "Uncheck All"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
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
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 397)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(497, 40)
        Me.PanelBottom.TabIndex = 1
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
        Me.ButtonCancel.Location = New System.Drawing.Point(397, 7)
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
        Me.ButtonOk.Location = New System.Drawing.Point(303, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 26)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Accept"
        Me.ButtonOk.UseVisualStyleBackColor = True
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
        'ListViewControl
        '
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.CheckBoxes = True
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 25)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(497, 372)
        Me.ListViewControl.TabIndex = 8
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        Me.CHPropertyName.Width = 490
        '
        'DialogOrganizeSearchMembers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(497, 437)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListViewControl)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.ToolStripGeneral)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimizeBox = False
        Me.Name = "DialogOrganizeSearchMembers"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Organize Search Members"
        Me.ToolStripGeneral.ResumeLayout(False)
        Me.ToolStripGeneral.PerformLayout()
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripGeneral As System.Windows.Forms.ToolStrip
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents TSCreateSet As System.Windows.Forms.ToolStripButton
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSCheckAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSUncheckAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSMoveUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSMoveDown As System.Windows.Forms.ToolStripButton
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader

End Class
End Namespace
