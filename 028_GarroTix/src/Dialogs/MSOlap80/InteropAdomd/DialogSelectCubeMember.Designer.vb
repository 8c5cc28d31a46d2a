Namespace Dialogs.MSOlap80.InteropAdomd
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class DialogSelectCubeMember

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.STPStandard = New GarroTix.Controls.ControlBase.SuperTabPage
            Me.STPTime = New GarroTix.Controls.ControlBase.SuperTabPage
            Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
            Me.PanelBottom.SuspendLayout()
            Me.SuspendLayout()
            '
            'PanelTop
            '
            Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 490, 50)
            Me.PanelTop.PanelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
            Me.PanelTop.PanelText = "...Member"
            Me.PanelTop.Size = New System.Drawing.Size(490, 50)
            '
            'PanelBottom
            '
            Me.PanelBottom.Location = New System.Drawing.Point(0, 376)
            Me.PanelBottom.Size = New System.Drawing.Size(490, 40)
            '
            'ButtonCancel
            '
            Me.ButtonCancel.Location = New System.Drawing.Point(388, 7)
            '
            'ButtonOk
            '
            Me.ButtonOk.Location = New System.Drawing.Point(294, 7)
            '
            'TabControlMain
            '
            Me.TabControlMain.DrawSeperator = False
            Me.TabControlMain.SelectedPageIndex = 0
            Me.TabControlMain.SelectedTabPage = Me.STPStandard
            Me.TabControlMain.Size = New System.Drawing.Size(490, 326)
            Me.TabControlMain.SuperTabPages.Add(Me.STPStandard)
            Me.TabControlMain.SuperTabPages.Add(Me.STPTime)
            Me.TabControlMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Flat
            '
            'STPStandard
            '
            Me.STPStandard.BackColor = System.Drawing.SystemColors.Control
            Me.STPStandard.BackColor1 = System.Drawing.SystemColors.Control
            Me.STPStandard.BackColor2 = System.Drawing.SystemColors.Control
            Me.STPStandard.Control = Nothing
            Me.STPStandard.DrawBounds = New System.Drawing.Rectangle(3, 303, 53, 23)
            Me.STPStandard.Image = Nothing
            Me.STPStandard.ImageList = Nothing
            Me.STPStandard.Location = New System.Drawing.Point(0, 0)
            Me.STPStandard.Name = "STPStandard"
            Me.STPStandard.Selected = True
            Me.STPStandard.Size = New System.Drawing.Size(488, 301)
            Me.STPStandard.StartFocus = Nothing
            Me.STPStandard.TabIndex = 0
            Me.STPStandard.Title = "Standard"
            Me.STPStandard.ToolTip = ""
            '
            'STPTime
            '
            Me.STPTime.BackColor = System.Drawing.SystemColors.Control
            Me.STPTime.BackColor1 = System.Drawing.SystemColors.Control
            Me.STPTime.BackColor2 = System.Drawing.SystemColors.Control
            Me.STPTime.Control = Nothing
            Me.STPTime.DrawBounds = New System.Drawing.Rectangle(57, 303, 32, 23)
            Me.STPTime.Image = Nothing
            Me.STPTime.ImageList = Nothing
            Me.STPTime.Location = New System.Drawing.Point(0, 0)
            Me.STPTime.Name = "STPTime"
            Me.STPTime.Selected = False
            Me.STPTime.Size = New System.Drawing.Size(488, 301)
            Me.STPTime.StartFocus = Nothing
            Me.STPTime.TabIndex = 1
            Me.STPTime.Title = "Time"
            Me.STPTime.ToolTip = ""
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
            'DialogSelectCubeMember
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(490, 416)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
            Me.Name = "DialogSelectCubeMember"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Select..."
            Me.PanelBottom.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents STPStandard As GarroTix.Controls.ControlBase.SuperTabPage
        Friend WithEvents STPTime As GarroTix.Controls.ControlBase.SuperTabPage
        Public WithEvents ImageList16 As System.Windows.Forms.ImageList
        Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    End Class
End Namespace
