Namespace Forms.FormBase
Partial Class DialogBaseNoTab
    Inherits System.Windows.Forms.Form

    'UserForm overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
    Protected WithEvents PanelBottom As GarroTix.Controls.ControlBase.SuperPanelView
    Protected Friend WithEvents cmdHelp As GarroTix.Controls.ControlBase.SuperButton
    Protected Friend WithEvents cmdOK As GarroTix.Controls.ControlBase.SuperButton
    Protected Friend WithEvents cmdCancel As GarroTix.Controls.ControlBase.SuperButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DialogBaseNoTab))
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.PanelBottom = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.cmdCancel = New GarroTix.Controls.ControlBase.SuperButton
        Me.cmdOK = New GarroTix.Controls.ControlBase.SuperButton
        Me.cmdHelp = New GarroTix.Controls.ControlBase.SuperButton
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.PanelTop.BackColor1 = System.Drawing.SystemColors.HotTrack
        Me.PanelTop.BackColor2 = System.Drawing.SystemColors.InactiveCaption
        Me.PanelTop.Curvature = 30
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 448, 50)
        Me.PanelTop.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.ForwardDiagonal
        Me.PanelTop.Image = Nothing
        Me.PanelTop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelTop.ImageList = Nothing
        Me.PanelTop.ImagePositionLeft = True
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.PanelTop.PanelForeColor = System.Drawing.SystemColors.HighlightText
        Me.PanelTop.PanelText = ""
        Me.PanelTop.Size = New System.Drawing.Size(448, 50)
        Me.PanelTop.TabIndex = 0
        Me.PanelTop.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.Transparent
        Me.PanelBottom.BackColor1 = System.Drawing.SystemColors.InactiveCaption
        Me.PanelBottom.BackColor2 = System.Drawing.SystemColors.InactiveCaptionText
        Me.PanelBottom.Controls.Add(Me.cmdCancel)
        Me.PanelBottom.Controls.Add(Me.cmdOK)
        Me.PanelBottom.Controls.Add(Me.cmdHelp)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.DrawBounds = New System.Drawing.Rectangle(0, 0, 448, 40)
        Me.PanelBottom.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.BackwardDiagonal
        Me.PanelBottom.Image = Nothing
        Me.PanelBottom.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelBottom.ImageIndex = 0
        Me.PanelBottom.ImageList = Nothing
        Me.PanelBottom.ImagePositionLeft = True
        Me.PanelBottom.Location = New System.Drawing.Point(0, 294)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.PanelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.PanelBottom.PanelForeColor = System.Drawing.Color.Empty
        Me.PanelBottom.PanelText = ""
        Me.PanelBottom.Size = New System.Drawing.Size(448, 40)
        Me.PanelBottom.TabIndex = 1
        Me.PanelBottom.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.Transparent
        Me.cmdCancel.BackColor1 = System.Drawing.SystemColors.Control
        Me.cmdCancel.BackColor2 = System.Drawing.SystemColors.Control
        Me.cmdCancel.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.cmdCancel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdCancel.BorderWidth = 0
        Me.cmdCancel.ButtonEnabled = True
        Me.cmdCancel.Curvature = 10
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdCancel.ImageList = Nothing
        Me.cmdCancel.ImagePositionLeft = True
        Me.cmdCancel.Location = New System.Drawing.Point(376, 8)
        Me.cmdCancel.MouseTextColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(56, 26)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextActiveColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdCancel.TextInActiveColor = System.Drawing.SystemColors.GrayText
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.Transparent
        Me.cmdOK.BackColor1 = System.Drawing.SystemColors.Control
        Me.cmdOK.BackColor2 = System.Drawing.SystemColors.Control
        Me.cmdOK.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.cmdOK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdOK.BorderWidth = 0
        Me.cmdOK.ButtonEnabled = False
        Me.cmdOK.Curvature = 10
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdOK.ImageList = Nothing
        Me.cmdOK.ImagePositionLeft = True
        Me.cmdOK.Location = New System.Drawing.Point(306, 8)
        Me.cmdOK.MouseTextColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(56, 26)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&Accept"
        Me.cmdOK.TextActiveColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdOK.TextInActiveColor = System.Drawing.SystemColors.GrayText
        '
        'cmdHelp
        '
        Me.cmdHelp.BackColor = System.Drawing.Color.Transparent
        Me.cmdHelp.BackColor1 = System.Drawing.SystemColors.Control
        Me.cmdHelp.BackColor2 = System.Drawing.SystemColors.Control
        Me.cmdHelp.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.cmdHelp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdHelp.BorderWidth = 0
        Me.cmdHelp.ButtonEnabled = True
        Me.cmdHelp.Curvature = 10
        Me.cmdHelp.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdHelp.ImageList = Nothing
        Me.cmdHelp.ImagePositionLeft = True
        Me.cmdHelp.Location = New System.Drawing.Point(8, 6)
        Me.cmdHelp.MouseTextColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(56, 26)
        Me.cmdHelp.TabIndex = 0
        Me.cmdHelp.Text = "&Help"
        Me.cmdHelp.TextActiveColor = System.Drawing.SystemColors.ControlText
        Me.cmdHelp.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdHelp.TextInActiveColor = System.Drawing.SystemColors.GrayText
        '
        'DialogBaseNoTab
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(448, 334)
        Me.ControlBox = False
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogBaseNoTab"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DialogBaseNoTab"
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
