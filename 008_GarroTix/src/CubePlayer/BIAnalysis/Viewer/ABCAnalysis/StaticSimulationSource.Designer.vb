Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StaticSimulationSource
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.LabelSimulationType = New System.Windows.Forms.Label()
        Me.cboSimulation = New System.Windows.Forms.ComboBox()
        Me.ButtonReset = New System.Windows.Forms.Button()
        Me.ButtonApply = New System.Windows.Forms.Button()
        Me.GroupBoxContribution = New System.Windows.Forms.GroupBox()
        Me.txtTotalSum = New System.Windows.Forms.TextBox()
        Me.LabelContributionTotal = New System.Windows.Forms.Label()
        Me.NUDSumF = New System.Windows.Forms.NumericUpDown()
        Me.LabelSumF = New System.Windows.Forms.Label()
        Me.NUDSumE = New System.Windows.Forms.NumericUpDown()
        Me.LabelSumE = New System.Windows.Forms.Label()
        Me.NUDSumD = New System.Windows.Forms.NumericUpDown()
        Me.LabelSumD = New System.Windows.Forms.Label()
        Me.NUDSumC = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.NUDSumB = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NUDSumA = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBoxMembers = New System.Windows.Forms.GroupBox()
        Me.txtTotalMembers = New System.Windows.Forms.TextBox()
        Me.LabelMembersTotal = New System.Windows.Forms.Label()
        Me.NUDMembersF = New System.Windows.Forms.NumericUpDown()
        Me.LabelMembersF = New System.Windows.Forms.Label()
        Me.NUDMembersE = New System.Windows.Forms.NumericUpDown()
        Me.LabelMembersE = New System.Windows.Forms.Label()
        Me.NUDMembersD = New System.Windows.Forms.NumericUpDown()
        Me.LabelMembersD = New System.Windows.Forms.Label()
        Me.NUDMembersC = New System.Windows.Forms.NumericUpDown()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.NUDMembersB = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.NUDMembersA = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.PanelInfo = New GarroTix.Controls.ControlBase.SuperPanelView()
        Me.GroupBoxContribution.SuspendLayout()
        CType(Me.NUDSumF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDSumE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDSumD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDSumC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDSumB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDSumA, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxMembers.SuspendLayout()
        CType(Me.NUDMembersF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDMembersE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDMembersD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDMembersC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDMembersB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDMembersA, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelSimulationType
        '
        Me.LabelSimulationType.AutoSize = True
        Me.LabelSimulationType.Location = New System.Drawing.Point(10, 11)
        Me.LabelSimulationType.Name = "LabelSimulationType"
        Me.LabelSimulationType.Size = New System.Drawing.Size(82, 13)
        Me.LabelSimulationType.TabIndex = 0
        Me.LabelSimulationType.Text = "Simulation Type"
        '
        'cboSimulation
        '
        Me.cboSimulation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSimulation.FormattingEnabled = True
        Me.cboSimulation.Items.AddRange(New Object() {"A,B,C", "A,B,C,D", "A,B,C,D,E", "A,B,C,D,E,F"})
        Me.cboSimulation.Location = New System.Drawing.Point(11, 31)
        Me.cboSimulation.Name = "cboSimulation"
        Me.cboSimulation.Size = New System.Drawing.Size(94, 21)
        Me.cboSimulation.TabIndex = 1
        '
        'ButtonReset
        '
        Me.ButtonReset.Location = New System.Drawing.Point(3, 418)
        Me.ButtonReset.Name = "ButtonReset"
        Me.ButtonReset.Size = New System.Drawing.Size(99, 26)
        Me.ButtonReset.TabIndex = 8
        Me.ButtonReset.Text = "Reset"
        Me.ButtonReset.UseVisualStyleBackColor = True
        Me.ButtonReset.Visible = False
        '
        'ButtonApply
        '
        Me.ButtonApply.Enabled = False
        Me.ButtonApply.Location = New System.Drawing.Point(114, 31)
        Me.ButtonApply.Name = "ButtonApply"
        Me.ButtonApply.Size = New System.Drawing.Size(75, 26)
        Me.ButtonApply.TabIndex = 9
        Me.ButtonApply.Text = "Apply"
        Me.ButtonApply.UseVisualStyleBackColor = True
        '
        'GroupBoxContribution
        '
        Me.GroupBoxContribution.Controls.Add(Me.txtTotalSum)
        Me.GroupBoxContribution.Controls.Add(Me.LabelContributionTotal)
        Me.GroupBoxContribution.Controls.Add(Me.NUDSumF)
        Me.GroupBoxContribution.Controls.Add(Me.LabelSumF)
        Me.GroupBoxContribution.Controls.Add(Me.NUDSumE)
        Me.GroupBoxContribution.Controls.Add(Me.LabelSumE)
        Me.GroupBoxContribution.Controls.Add(Me.NUDSumD)
        Me.GroupBoxContribution.Controls.Add(Me.LabelSumD)
        Me.GroupBoxContribution.Controls.Add(Me.NUDSumC)
        Me.GroupBoxContribution.Controls.Add(Me.Label6)
        Me.GroupBoxContribution.Controls.Add(Me.NUDSumB)
        Me.GroupBoxContribution.Controls.Add(Me.Label4)
        Me.GroupBoxContribution.Controls.Add(Me.NUDSumA)
        Me.GroupBoxContribution.Controls.Add(Me.Label3)
        Me.GroupBoxContribution.Location = New System.Drawing.Point(85, 63)
        Me.GroupBoxContribution.Name = "GroupBoxContribution"
        Me.GroupBoxContribution.Size = New System.Drawing.Size(80, 248)
        Me.GroupBoxContribution.TabIndex = 10
        Me.GroupBoxContribution.TabStop = False
        Me.GroupBoxContribution.Text = "Contribution"
        '
        'txtTotalSum
        '
        Me.txtTotalSum.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtTotalSum.Location = New System.Drawing.Point(13, 217)
        Me.txtTotalSum.Name = "txtTotalSum"
        Me.txtTotalSum.ReadOnly = True
        Me.txtTotalSum.Size = New System.Drawing.Size(51, 21)
        Me.txtTotalSum.TabIndex = 19
        '
        'LabelContributionTotal
        '
        Me.LabelContributionTotal.AutoSize = True
        Me.LabelContributionTotal.Location = New System.Drawing.Point(12, 200)
        Me.LabelContributionTotal.Name = "LabelContributionTotal"
        Me.LabelContributionTotal.Size = New System.Drawing.Size(31, 13)
        Me.LabelContributionTotal.TabIndex = 18
        Me.LabelContributionTotal.Text = "Total"
        '
        'NUDSumF
        '
        Me.NUDSumF.Location = New System.Drawing.Point(28, 165)
        Me.NUDSumF.Maximum = New Decimal(New Integer() {80, 0, 0, 0})
        Me.NUDSumF.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDSumF.Name = "NUDSumF"
        Me.NUDSumF.Size = New System.Drawing.Size(42, 21)
        Me.NUDSumF.TabIndex = 15
        Me.NUDSumF.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDSumF.Visible = False
        '
        'LabelSumF
        '
        Me.LabelSumF.AutoSize = True
        Me.LabelSumF.Location = New System.Drawing.Point(8, 169)
        Me.LabelSumF.Name = "LabelSumF"
        Me.LabelSumF.Size = New System.Drawing.Size(13, 13)
        Me.LabelSumF.TabIndex = 14
        Me.LabelSumF.Text = "F"
        Me.LabelSumF.Visible = False
        '
        'NUDSumE
        '
        Me.NUDSumE.Location = New System.Drawing.Point(28, 136)
        Me.NUDSumE.Maximum = New Decimal(New Integer() {84, 0, 0, 0})
        Me.NUDSumE.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDSumE.Name = "NUDSumE"
        Me.NUDSumE.Size = New System.Drawing.Size(42, 21)
        Me.NUDSumE.TabIndex = 13
        Me.NUDSumE.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDSumE.Visible = False
        '
        'LabelSumE
        '
        Me.LabelSumE.AutoSize = True
        Me.LabelSumE.Location = New System.Drawing.Point(8, 140)
        Me.LabelSumE.Name = "LabelSumE"
        Me.LabelSumE.Size = New System.Drawing.Size(13, 13)
        Me.LabelSumE.TabIndex = 12
        Me.LabelSumE.Text = "E"
        Me.LabelSumE.Visible = False
        '
        'NUDSumD
        '
        Me.NUDSumD.Location = New System.Drawing.Point(28, 107)
        Me.NUDSumD.Maximum = New Decimal(New Integer() {88, 0, 0, 0})
        Me.NUDSumD.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDSumD.Name = "NUDSumD"
        Me.NUDSumD.Size = New System.Drawing.Size(42, 21)
        Me.NUDSumD.TabIndex = 11
        Me.NUDSumD.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDSumD.Visible = False
        '
        'LabelSumD
        '
        Me.LabelSumD.AutoSize = True
        Me.LabelSumD.Location = New System.Drawing.Point(8, 111)
        Me.LabelSumD.Name = "LabelSumD"
        Me.LabelSumD.Size = New System.Drawing.Size(14, 13)
        Me.LabelSumD.TabIndex = 10
        Me.LabelSumD.Text = "D"
        Me.LabelSumD.Visible = False
        '
        'NUDSumC
        '
        Me.NUDSumC.Location = New System.Drawing.Point(28, 78)
        Me.NUDSumC.Maximum = New Decimal(New Integer() {92, 0, 0, 0})
        Me.NUDSumC.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDSumC.Name = "NUDSumC"
        Me.NUDSumC.Size = New System.Drawing.Size(42, 21)
        Me.NUDSumC.TabIndex = 9
        Me.NUDSumC.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 82)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(14, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "C"
        '
        'NUDSumB
        '
        Me.NUDSumB.Location = New System.Drawing.Point(28, 49)
        Me.NUDSumB.Maximum = New Decimal(New Integer() {92, 0, 0, 0})
        Me.NUDSumB.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDSumB.Name = "NUDSumB"
        Me.NUDSumB.Size = New System.Drawing.Size(42, 21)
        Me.NUDSumB.TabIndex = 7
        Me.NUDSumB.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 53)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(13, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "B"
        '
        'NUDSumA
        '
        Me.NUDSumA.Location = New System.Drawing.Point(28, 20)
        Me.NUDSumA.Maximum = New Decimal(New Integer() {92, 0, 0, 0})
        Me.NUDSumA.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDSumA.Name = "NUDSumA"
        Me.NUDSumA.Size = New System.Drawing.Size(42, 21)
        Me.NUDSumA.TabIndex = 5
        Me.NUDSumA.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "A"
        '
        'GroupBoxMembers
        '
        Me.GroupBoxMembers.Controls.Add(Me.txtTotalMembers)
        Me.GroupBoxMembers.Controls.Add(Me.LabelMembersTotal)
        Me.GroupBoxMembers.Controls.Add(Me.NUDMembersF)
        Me.GroupBoxMembers.Controls.Add(Me.LabelMembersF)
        Me.GroupBoxMembers.Controls.Add(Me.NUDMembersE)
        Me.GroupBoxMembers.Controls.Add(Me.LabelMembersE)
        Me.GroupBoxMembers.Controls.Add(Me.NUDMembersD)
        Me.GroupBoxMembers.Controls.Add(Me.LabelMembersD)
        Me.GroupBoxMembers.Controls.Add(Me.NUDMembersC)
        Me.GroupBoxMembers.Controls.Add(Me.Label9)
        Me.GroupBoxMembers.Controls.Add(Me.NUDMembersB)
        Me.GroupBoxMembers.Controls.Add(Me.Label11)
        Me.GroupBoxMembers.Controls.Add(Me.NUDMembersA)
        Me.GroupBoxMembers.Controls.Add(Me.Label13)
        Me.GroupBoxMembers.Location = New System.Drawing.Point(7, 63)
        Me.GroupBoxMembers.Name = "GroupBoxMembers"
        Me.GroupBoxMembers.Size = New System.Drawing.Size(75, 248)
        Me.GroupBoxMembers.TabIndex = 11
        Me.GroupBoxMembers.TabStop = False
        Me.GroupBoxMembers.Text = "Members"
        '
        'txtTotalMembers
        '
        Me.txtTotalMembers.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtTotalMembers.Location = New System.Drawing.Point(11, 219)
        Me.txtTotalMembers.Name = "txtTotalMembers"
        Me.txtTotalMembers.ReadOnly = True
        Me.txtTotalMembers.Size = New System.Drawing.Size(54, 21)
        Me.txtTotalMembers.TabIndex = 17
        '
        'LabelMembersTotal
        '
        Me.LabelMembersTotal.AutoSize = True
        Me.LabelMembersTotal.Location = New System.Drawing.Point(10, 202)
        Me.LabelMembersTotal.Name = "LabelMembersTotal"
        Me.LabelMembersTotal.Size = New System.Drawing.Size(31, 13)
        Me.LabelMembersTotal.TabIndex = 16
        Me.LabelMembersTotal.Text = "Total"
        '
        'NUDMembersF
        '
        Me.NUDMembersF.Location = New System.Drawing.Point(28, 165)
        Me.NUDMembersF.Maximum = New Decimal(New Integer() {80, 0, 0, 0})
        Me.NUDMembersF.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDMembersF.Name = "NUDMembersF"
        Me.NUDMembersF.Size = New System.Drawing.Size(42, 21)
        Me.NUDMembersF.TabIndex = 15
        Me.NUDMembersF.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDMembersF.Visible = False
        '
        'LabelMembersF
        '
        Me.LabelMembersF.AutoSize = True
        Me.LabelMembersF.Location = New System.Drawing.Point(8, 169)
        Me.LabelMembersF.Name = "LabelMembersF"
        Me.LabelMembersF.Size = New System.Drawing.Size(13, 13)
        Me.LabelMembersF.TabIndex = 14
        Me.LabelMembersF.Text = "F"
        Me.LabelMembersF.Visible = False
        '
        'NUDMembersE
        '
        Me.NUDMembersE.Location = New System.Drawing.Point(28, 136)
        Me.NUDMembersE.Maximum = New Decimal(New Integer() {84, 0, 0, 0})
        Me.NUDMembersE.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDMembersE.Name = "NUDMembersE"
        Me.NUDMembersE.Size = New System.Drawing.Size(42, 21)
        Me.NUDMembersE.TabIndex = 13
        Me.NUDMembersE.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDMembersE.Visible = False
        '
        'LabelMembersE
        '
        Me.LabelMembersE.AutoSize = True
        Me.LabelMembersE.Location = New System.Drawing.Point(8, 140)
        Me.LabelMembersE.Name = "LabelMembersE"
        Me.LabelMembersE.Size = New System.Drawing.Size(13, 13)
        Me.LabelMembersE.TabIndex = 12
        Me.LabelMembersE.Text = "E"
        Me.LabelMembersE.Visible = False
        '
        'NUDMembersD
        '
        Me.NUDMembersD.Location = New System.Drawing.Point(28, 107)
        Me.NUDMembersD.Maximum = New Decimal(New Integer() {88, 0, 0, 0})
        Me.NUDMembersD.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDMembersD.Name = "NUDMembersD"
        Me.NUDMembersD.Size = New System.Drawing.Size(42, 21)
        Me.NUDMembersD.TabIndex = 11
        Me.NUDMembersD.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDMembersD.Visible = False
        '
        'LabelMembersD
        '
        Me.LabelMembersD.AutoSize = True
        Me.LabelMembersD.Location = New System.Drawing.Point(8, 111)
        Me.LabelMembersD.Name = "LabelMembersD"
        Me.LabelMembersD.Size = New System.Drawing.Size(14, 13)
        Me.LabelMembersD.TabIndex = 10
        Me.LabelMembersD.Text = "D"
        Me.LabelMembersD.Visible = False
        '
        'NUDMembersC
        '
        Me.NUDMembersC.Location = New System.Drawing.Point(28, 78)
        Me.NUDMembersC.Maximum = New Decimal(New Integer() {92, 0, 0, 0})
        Me.NUDMembersC.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDMembersC.Name = "NUDMembersC"
        Me.NUDMembersC.Size = New System.Drawing.Size(42, 21)
        Me.NUDMembersC.TabIndex = 9
        Me.NUDMembersC.Value = New Decimal(New Integer() {80, 0, 0, 0})
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 82)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(14, 13)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "C"
        '
        'NUDMembersB
        '
        Me.NUDMembersB.Location = New System.Drawing.Point(28, 49)
        Me.NUDMembersB.Maximum = New Decimal(New Integer() {92, 0, 0, 0})
        Me.NUDMembersB.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDMembersB.Name = "NUDMembersB"
        Me.NUDMembersB.Size = New System.Drawing.Size(42, 21)
        Me.NUDMembersB.TabIndex = 7
        Me.NUDMembersB.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(8, 53)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(13, 13)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "B"
        '
        'NUDMembersA
        '
        Me.NUDMembersA.Location = New System.Drawing.Point(28, 20)
        Me.NUDMembersA.Maximum = New Decimal(New Integer() {92, 0, 0, 0})
        Me.NUDMembersA.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NUDMembersA.Name = "NUDMembersA"
        Me.NUDMembersA.Size = New System.Drawing.Size(42, 21)
        Me.NUDMembersA.TabIndex = 5
        Me.NUDMembersA.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(8, 24)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(14, 13)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "A"
        '
        'PanelInfo
        '
        Me.PanelInfo.BackColor = System.Drawing.Color.Transparent
        Me.PanelInfo.BackColor1 = System.Drawing.Color.SteelBlue
        Me.PanelInfo.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelInfo.DrawBounds = New System.Drawing.Rectangle(0, 0, 160, 59)
        Me.PanelInfo.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.PanelInfo.Image = Nothing
        Me.PanelInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelInfo.ImageList = Nothing
        Me.PanelInfo.ImagePositionLeft = True
        Me.PanelInfo.Location = New System.Drawing.Point(5, 316)
        Me.PanelInfo.Name = "PanelInfo"
        Me.PanelInfo.PanelBackgroundImage = Nothing
        Me.PanelInfo.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelInfo.PanelForeColor = System.Drawing.Color.White
        Me.PanelInfo.PanelText = "The total members and also the total contribution from each segment should be 100" & _
            "%."
        Me.PanelInfo.Size = New System.Drawing.Size(160, 59)
        Me.PanelInfo.SuperGradientColors = Nothing
        Me.PanelInfo.TabIndex = 13
        Me.PanelInfo.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'SimulationSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Controls.Add(Me.PanelInfo)
        Me.Controls.Add(Me.GroupBoxMembers)
        Me.Controls.Add(Me.GroupBoxContribution)
        Me.Controls.Add(Me.ButtonApply)
        Me.Controls.Add(Me.ButtonReset)
        Me.Controls.Add(Me.cboSimulation)
        Me.Controls.Add(Me.LabelSimulationType)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "SimulationSource"
        Me.Size = New System.Drawing.Size(231, 474)
        Me.GroupBoxContribution.ResumeLayout(False)
        Me.GroupBoxContribution.PerformLayout()
        CType(Me.NUDSumF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDSumE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDSumD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDSumC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDSumB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDSumA, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxMembers.ResumeLayout(False)
        Me.GroupBoxMembers.PerformLayout()
        CType(Me.NUDMembersF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDMembersE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDMembersD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDMembersC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDMembersB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDMembersA, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelSimulationType As System.Windows.Forms.Label
    Friend WithEvents cboSimulation As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonReset As System.Windows.Forms.Button
    Friend WithEvents ButtonApply As System.Windows.Forms.Button
    Friend WithEvents GroupBoxContribution As System.Windows.Forms.GroupBox
    Friend WithEvents NUDSumB As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents NUDSumA As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NUDSumC As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents NUDSumF As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelSumF As System.Windows.Forms.Label
    Friend WithEvents NUDSumE As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelSumE As System.Windows.Forms.Label
    Friend WithEvents NUDSumD As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelSumD As System.Windows.Forms.Label
    Friend WithEvents GroupBoxMembers As System.Windows.Forms.GroupBox
    Friend WithEvents NUDMembersF As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelMembersF As System.Windows.Forms.Label
    Friend WithEvents NUDMembersE As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelMembersE As System.Windows.Forms.Label
    Friend WithEvents NUDMembersD As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelMembersD As System.Windows.Forms.Label
    Friend WithEvents NUDMembersC As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents NUDMembersB As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents NUDMembersA As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents LabelMembersTotal As System.Windows.Forms.Label
    Friend WithEvents txtTotalMembers As System.Windows.Forms.TextBox
    Friend WithEvents txtTotalSum As System.Windows.Forms.TextBox
    Friend WithEvents LabelContributionTotal As System.Windows.Forms.Label
    Friend WithEvents PanelInfo As GarroTix.Controls.ControlBase.SuperPanelView

End Class
End Namespace
