Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogOptionDockingWindows
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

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
        Me.GBCubePlayerInfo = New System.Windows.Forms.GroupBox
        Me.ChkWorkspace = New System.Windows.Forms.CheckBox
        Me.ChkRegistered = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RBWSAboveRS = New System.Windows.Forms.RadioButton
        Me.RBRSAboveWS = New System.Windows.Forms.RadioButton
        Me.RBWSBeforeRS = New System.Windows.Forms.RadioButton
        Me.RBRSBeforeWS = New System.Windows.Forms.RadioButton
        Me.PanelBottom.SuspendLayout()
        Me.GBCubePlayerInfo.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 361, 40)
        Me.PanelTop.PanelText = "Docking Windows"
        Me.PanelTop.Size = New System.Drawing.Size(361, 40)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 193)
        Me.PanelBottom.Size = New System.Drawing.Size(361, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(261, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(167, 7)
        '
        'GBCubePlayerInfo
        '
        Me.GBCubePlayerInfo.Controls.Add(Me.GroupBox1)
        Me.GBCubePlayerInfo.Controls.Add(Me.ChkWorkspace)
        Me.GBCubePlayerInfo.Controls.Add(Me.ChkRegistered)
        Me.GBCubePlayerInfo.Location = New System.Drawing.Point(7, 46)
        Me.GBCubePlayerInfo.Name = "GBCubePlayerInfo"
        Me.GBCubePlayerInfo.Size = New System.Drawing.Size(342, 141)
        Me.GBCubePlayerInfo.TabIndex = 7
        Me.GBCubePlayerInfo.TabStop = False
        Me.GBCubePlayerInfo.Text = "When Cubeplayer Starts Show..."
        '
        'ChkWorkspace
        '
        Me.ChkWorkspace.AutoSize = True
        Me.ChkWorkspace.Checked = True
        Me.ChkWorkspace.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkWorkspace.Location = New System.Drawing.Point(15, 20)
        Me.ChkWorkspace.Name = "ChkWorkspace"
        Me.ChkWorkspace.Size = New System.Drawing.Size(122, 17)
        Me.ChkWorkspace.TabIndex = 1
        Me.ChkWorkspace.Text = "Workspace Explorer"
        Me.ChkWorkspace.UseVisualStyleBackColor = True
        '
        'ChkRegistered
        '
        Me.ChkRegistered.AutoSize = True
        Me.ChkRegistered.Checked = True
        Me.ChkRegistered.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkRegistered.Location = New System.Drawing.Point(15, 43)
        Me.ChkRegistered.Name = "ChkRegistered"
        Me.ChkRegistered.Size = New System.Drawing.Size(161, 17)
        Me.ChkRegistered.TabIndex = 0
        Me.ChkRegistered.Text = "Registered Objects Explorer"
        Me.ChkRegistered.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RBRSBeforeWS)
        Me.GroupBox1.Controls.Add(Me.RBWSBeforeRS)
        Me.GroupBox1.Controls.Add(Me.RBRSAboveWS)
        Me.GroupBox1.Controls.Add(Me.RBWSAboveRS)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 66)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(330, 69)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Options"
        '
        'RBWSAboveRS
        '
        Me.RBWSAboveRS.AutoSize = True
        Me.RBWSAboveRS.Checked = True
        Me.RBWSAboveRS.Location = New System.Drawing.Point(15, 20)
        Me.RBWSAboveRS.Name = "RBWSAboveRS"
        Me.RBWSAboveRS.Size = New System.Drawing.Size(90, 17)
        Me.RBWSAboveRS.TabIndex = 0
        Me.RBWSAboveRS.TabStop = True
        Me.RBWSAboveRS.Text = "WS above RS"
        Me.RBWSAboveRS.UseVisualStyleBackColor = True
        '
        'RBRSAboveWS
        '
        Me.RBRSAboveWS.AutoSize = True
        Me.RBRSAboveWS.Location = New System.Drawing.Point(111, 20)
        Me.RBRSAboveWS.Name = "RBRSAboveWS"
        Me.RBRSAboveWS.Size = New System.Drawing.Size(90, 17)
        Me.RBRSAboveWS.TabIndex = 1
        Me.RBRSAboveWS.Text = "RS above WS"
        Me.RBRSAboveWS.UseVisualStyleBackColor = True
        '
        'RBWSBeforeRS
        '
        Me.RBWSBeforeRS.AutoSize = True
        Me.RBWSBeforeRS.Location = New System.Drawing.Point(15, 43)
        Me.RBWSBeforeRS.Name = "RBWSBeforeRS"
        Me.RBWSBeforeRS.Size = New System.Drawing.Size(92, 17)
        Me.RBWSBeforeRS.TabIndex = 2
        Me.RBWSBeforeRS.Text = "WS before RS"
        Me.RBWSBeforeRS.UseVisualStyleBackColor = True
        '
        'RBRSBeforeWS
        '
        Me.RBRSBeforeWS.AutoSize = True
        Me.RBRSBeforeWS.Location = New System.Drawing.Point(111, 43)
        Me.RBRSBeforeWS.Name = "RBRSBeforeWS"
        Me.RBRSBeforeWS.Size = New System.Drawing.Size(92, 17)
        Me.RBRSBeforeWS.TabIndex = 3
        Me.RBRSBeforeWS.Text = "RS before WS"
        Me.RBRSBeforeWS.UseVisualStyleBackColor = True
        '
        'DialogOptionDockingWindows
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(361, 233)
        Me.Controls.Add(Me.GBCubePlayerInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "DialogOptionDockingWindows"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configure "
        Me.Controls.SetChildIndex(Me.GBCubePlayerInfo, 0)
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.GBCubePlayerInfo.ResumeLayout(False)
        Me.GBCubePlayerInfo.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GBCubePlayerInfo As System.Windows.Forms.GroupBox
    Friend WithEvents ChkWorkspace As System.Windows.Forms.CheckBox
    Friend WithEvents ChkRegistered As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RBWSAboveRS As System.Windows.Forms.RadioButton
    Friend WithEvents RBRSAboveWS As System.Windows.Forms.RadioButton
    Friend WithEvents RBRSBeforeWS As System.Windows.Forms.RadioButton
    Friend WithEvents RBWSBeforeRS As System.Windows.Forms.RadioButton

End Class
End Namespace
