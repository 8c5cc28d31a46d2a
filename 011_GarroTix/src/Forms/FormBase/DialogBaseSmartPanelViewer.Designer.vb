Namespace Forms.FormBase
Partial Class DialogBaseSmartPanelViewer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Protected WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
    Protected WithEvents PanelBottom As GarroTix.Controls.ControlBase.SuperPanelView

    Protected Friend WithEvents cmdCancel As GarroTix.Controls.ControlBase.SuperButton
    Protected Friend WithEvents cmdOK As GarroTix.Controls.ControlBase.SuperButton
    Protected Friend WithEvents cmdHelp As GarroTix.Controls.ControlBase.SuperButton

    Protected Friend WithEvents Panel1 As GarroTix.Controls.SmartPanel.SmartPanelViewer

    '    'NOTA: El Diseñador de Windows Forms requiere el siguiente procedimiento
    '    'Puede modificarse utilizando el Diseñador de Windows Forms.
    '    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DialogBaseSmartPanelViewer))
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.PanelBottom = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.cmdCancel = New GarroTix.Controls.ControlBase.SuperButton
        Me.cmdOK = New GarroTix.Controls.ControlBase.SuperButton
        Me.cmdHelp = New GarroTix.Controls.ControlBase.SuperButton
        Me.Panel1 = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.PanelBottom.SuspendLayout()
        CType(Me.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.PanelTop.BackColor1 = System.Drawing.SystemColors.HotTrack
        Me.PanelTop.BackColor2 = System.Drawing.SystemColors.InactiveCaption
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.None
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 480, 50)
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
        Me.PanelTop.Size = New System.Drawing.Size(480, 50)
        Me.PanelTop.TabIndex = 1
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
        Me.PanelBottom.DrawBounds = New System.Drawing.Rectangle(0, 0, 480, 40)
        Me.PanelBottom.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.BackwardDiagonal
        Me.PanelBottom.Image = Nothing
        Me.PanelBottom.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelBottom.ImageIndex = 0
        Me.PanelBottom.ImageList = Nothing
        Me.PanelBottom.ImagePositionLeft = True
        Me.PanelBottom.Location = New System.Drawing.Point(0, 326)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.PanelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.PanelBottom.PanelForeColor = System.Drawing.Color.Empty
        Me.PanelBottom.PanelText = ""
        Me.PanelBottom.Size = New System.Drawing.Size(480, 40)
        Me.PanelBottom.TabIndex = 2
        Me.PanelBottom.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.Transparent
        Me.cmdCancel.BackColor1 = System.Drawing.SystemColors.Control
        Me.cmdCancel.BackColor2 = System.Drawing.SystemColors.Control
        Me.cmdCancel.BorderColor = System.Drawing.SystemColors.ControlDarkDark
        Me.cmdCancel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdCancel.ButtonEnabled = True
        Me.cmdCancel.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.None
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdCancel.ImageList = Nothing
        Me.cmdCancel.ImagePositionLeft = True
        Me.cmdCancel.Location = New System.Drawing.Point(416, 8)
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
        Me.cmdOK.BorderColor = System.Drawing.SystemColors.ControlDarkDark
        Me.cmdOK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdOK.ButtonEnabled = False
        Me.cmdOK.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.None
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdOK.ImageList = Nothing
        Me.cmdOK.ImagePositionLeft = True
        Me.cmdOK.Location = New System.Drawing.Point(344, 8)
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
        Me.cmdHelp.BorderColor = System.Drawing.SystemColors.ControlDarkDark
        Me.cmdHelp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdHelp.ButtonEnabled = True
        Me.cmdHelp.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.None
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
        'Panel1
        '
        Me.Panel1.ControlBottomOffset = 0
        Me.Panel1.ControlLeftOffset = 0
        Me.Panel1.ControlRightOffset = 0
        Me.Panel1.ControlTopOffset = 0
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.DrawBorder = False
        Me.Panel1.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.Panel1.Location = New System.Drawing.Point(0, 50)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
        Me.Panel1.PanelPercent = New Decimal(New Integer() {0, 0, 0, 0})
        Me.Panel1.Size = New System.Drawing.Size(480, 276)
        Me.Panel1.SplitterBackColor = System.Drawing.SystemColors.ControlDark
        Me.Panel1.SplitterbarSize = 4
        Me.Panel1.TabIndex = 3
        '
        'DialogBaseSmartPanelViewer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(480, 366)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.MinimizeBox = False
        Me.Name = "DialogBaseSmartPanelViewer"
        Me.Text = "Dialog"
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
