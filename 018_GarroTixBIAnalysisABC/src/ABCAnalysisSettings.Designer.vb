<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ABCAnalysisSettings
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderPanel

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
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
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.ButtonApply = New System.Windows.Forms.Button
        Me.NUDMaxMembers = New System.Windows.Forms.NumericUpDown
        Me.NUDChildren = New System.Windows.Forms.NumericUpDown
        Me.LabelMaxMembers = New System.Windows.Forms.Label
        Me.LabelChildMembers = New System.Windows.Forms.Label
        Me.PanelControl.SuspendLayout()
        CType(Me.NUDMaxMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDChildren, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl
        '
        Me.PanelControl.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PanelControl.Controls.Add(Me.ButtonApply)
        Me.PanelControl.Controls.Add(Me.NUDMaxMembers)
        Me.PanelControl.Controls.Add(Me.NUDChildren)
        Me.PanelControl.Controls.Add(Me.LabelMaxMembers)
        Me.PanelControl.Controls.Add(Me.LabelChildMembers)
        Me.PanelControl.Location = New System.Drawing.Point(1, 25)
        Me.PanelControl.Size = New System.Drawing.Size(390, 192)
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.AliceBlue
        Me.SHTitle.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 334, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.ShowBusy = False
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Elegant
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Settings"
        Me.SHTitle.ToolTip = ""
        '
        'ButtonApply
        '
        Me.ButtonApply.Enabled = False
        Me.ButtonApply.Location = New System.Drawing.Point(145, 68)
        Me.ButtonApply.Name = "ButtonApply"
        Me.ButtonApply.Size = New System.Drawing.Size(92, 28)
        Me.ButtonApply.TabIndex = 9
        Me.ButtonApply.Text = "Apply"
        Me.ButtonApply.UseVisualStyleBackColor = True
        '
        'NUDMaxMembers
        '
        Me.NUDMaxMembers.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.NUDMaxMembers.Location = New System.Drawing.Point(148, 39)
        Me.NUDMaxMembers.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NUDMaxMembers.Minimum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.NUDMaxMembers.Name = "NUDMaxMembers"
        Me.NUDMaxMembers.Size = New System.Drawing.Size(80, 23)
        Me.NUDMaxMembers.TabIndex = 8
        Me.NUDMaxMembers.Value = New Decimal(New Integer() {500, 0, 0, 0})
        '
        'NUDChildren
        '
        Me.NUDChildren.Location = New System.Drawing.Point(149, 9)
        Me.NUDChildren.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.NUDChildren.Name = "NUDChildren"
        Me.NUDChildren.Size = New System.Drawing.Size(79, 23)
        Me.NUDChildren.TabIndex = 7
        Me.NUDChildren.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'LabelMaxMembers
        '
        Me.LabelMaxMembers.AutoSize = True
        Me.LabelMaxMembers.Location = New System.Drawing.Point(9, 43)
        Me.LabelMaxMembers.Name = "LabelMaxMembers"
        Me.LabelMaxMembers.Size = New System.Drawing.Size(114, 15)
        Me.LabelMaxMembers.TabIndex = 6
        Me.LabelMaxMembers.Text = "Maximum members"
        '
        'LabelChildMembers
        '
        Me.LabelChildMembers.AutoSize = True
        Me.LabelChildMembers.Location = New System.Drawing.Point(9, 14)
        Me.LabelChildMembers.Name = "LabelChildMembers"
        Me.LabelChildMembers.Size = New System.Drawing.Size(88, 15)
        Me.LabelChildMembers.TabIndex = 5
        Me.LabelChildMembers.Text = "Child members"
        '
        'ABCAnalysisSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ABCAnalysisSettings"
        Me.Size = New System.Drawing.Size(336, 189)
        Me.SuperHeaders.Add(Me.SHTitle)
        Me.PanelControl.ResumeLayout(False)
        Me.PanelControl.PerformLayout()
        CType(Me.NUDMaxMembers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDChildren, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents ButtonApply As System.Windows.Forms.Button
    Friend WithEvents NUDMaxMembers As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUDChildren As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelMaxMembers As System.Windows.Forms.Label
    Friend WithEvents LabelChildMembers As System.Windows.Forms.Label

End Class
