Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogComputerPicker
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseTab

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
        Me.ButtonRefresh = New System.Windows.Forms.Button()
        Me.STPLocalServers = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.tvLocalServers = New System.Windows.Forms.TreeView()
        Me.STPNetworkServers = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.tvNetworkServers = New System.Windows.Forms.TreeView()
        Me.PanelBottom.SuspendLayout()
        Me.STPLocalServers.SuspendLayout()
        Me.STPNetworkServers.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.PanelText = "Enterprise Network"
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonRefresh)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 316)
        Me.PanelBottom.Controls.SetChildIndex(ButtonOk, 0)
        Me.PanelBottom.Controls.SetChildIndex(ButtonCancel, 0)
        Me.PanelBottom.Controls.SetChildIndex(ButtonHelp, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonRefresh, 0)
        '
        'TabControlMain
        '
        Me.TabControlMain.DrawSeperator = False
        Me.TabControlMain.PositionTop = True
        Me.TabControlMain.SelectedPageIndex = 1
        Me.TabControlMain.SelectedTabPage = Me.STPNetworkServers
        Me.TabControlMain.Size = New System.Drawing.Size(492, 266)
        Me.TabControlMain.SuperTabPages.Add(Me.STPLocalServers)
        Me.TabControlMain.SuperTabPages.Add(Me.STPNetworkServers)
        Me.TabControlMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Office2007
        '
        'ButtonRefresh
        '
        Me.ButtonRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonRefresh.Location = New System.Drawing.Point(92, 7)
        Me.ButtonRefresh.Name = "ButtonRefresh"
        Me.ButtonRefresh.Size = New System.Drawing.Size(88, 26)
        Me.ButtonRefresh.TabIndex = 3
        Me.ButtonRefresh.Text = "Refresh"
        Me.ButtonRefresh.UseVisualStyleBackColor = True
        '
        'STPLocalServers
        '
        Me.STPLocalServers.BackColor = System.Drawing.SystemColors.Control
        Me.STPLocalServers.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPLocalServers.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPLocalServers.Control = Nothing
        Me.STPLocalServers.Controls.Add(Me.tvLocalServers)
        Me.STPLocalServers.DrawBounds = New System.Drawing.Rectangle(3, 0, 74, 23)
        Me.STPLocalServers.Image = Nothing
        Me.STPLocalServers.ImageList = Nothing
        Me.STPLocalServers.Location = New System.Drawing.Point(0, 0)
        Me.STPLocalServers.Name = "STPLocalServers"
        Me.STPLocalServers.Selected = False
        Me.STPLocalServers.Size = New System.Drawing.Size(490, 241)
        Me.STPLocalServers.StartFocus = Nothing
        Me.STPLocalServers.TabIndex = 0
        Me.STPLocalServers.Title = "Local Servers"
        Me.STPLocalServers.ToolTip = ""
        '
        'tvLocalServers
        '
        Me.tvLocalServers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvLocalServers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvLocalServers.Location = New System.Drawing.Point(0, 0)
        Me.tvLocalServers.Name = "tvLocalServers"
        Me.tvLocalServers.Size = New System.Drawing.Size(490, 241)
        Me.tvLocalServers.TabIndex = 9
        '
        'STPNetworkServers
        '
        Me.STPNetworkServers.BackColor = System.Drawing.SystemColors.Control
        Me.STPNetworkServers.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPNetworkServers.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPNetworkServers.Control = Nothing
        Me.STPNetworkServers.Controls.Add(Me.tvNetworkServers)
        Me.STPNetworkServers.DrawBounds = New System.Drawing.Rectangle(78, 0, 90, 23)
        Me.STPNetworkServers.Image = Nothing
        Me.STPNetworkServers.ImageList = Nothing
        Me.STPNetworkServers.Location = New System.Drawing.Point(0, 0)
        Me.STPNetworkServers.Name = "STPNetworkServers"
        Me.STPNetworkServers.Selected = True
        Me.STPNetworkServers.Size = New System.Drawing.Size(490, 241)
        Me.STPNetworkServers.StartFocus = Nothing
        Me.STPNetworkServers.TabIndex = 1
        Me.STPNetworkServers.Title = "Network Servers"
        Me.STPNetworkServers.ToolTip = ""
        '
        'tvNetworkServers
        '
        Me.tvNetworkServers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvNetworkServers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvNetworkServers.Location = New System.Drawing.Point(0, 0)
        Me.tvNetworkServers.Name = "tvNetworkServers"
        Me.tvNetworkServers.Size = New System.Drawing.Size(490, 241)
        Me.tvNetworkServers.TabIndex = 9
        '
        'DialogComputerPicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 356)
        Me.Name = "DialogComputerPicker"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Server"
        Me.PanelBottom.ResumeLayout(False)
        Me.STPLocalServers.ResumeLayout(False)
        Me.STPNetworkServers.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonRefresh As System.Windows.Forms.Button
    Friend WithEvents STPLocalServers As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents STPNetworkServers As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents tvNetworkServers As System.Windows.Forms.TreeView
    Friend WithEvents tvLocalServers As System.Windows.Forms.TreeView
End Class
End Namespace
