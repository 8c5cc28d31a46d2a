Namespace Forms.MSOlap80.InteropAdomd
Partial Class FormFunctionExplorer
    Inherits AdomdControlBase.FormDCFunctionExplorer

    Friend WithEvents ToolButtonNewGroup As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolButtonNewFunction As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolButtonRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolButtonProperties As System.Windows.Forms.ToolStripButton
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolBandControl As System.Windows.Forms.ToolStrip
    Friend WithEvents FunctionExplorer As GarroTix.Controls.MSOlap80.InteropAdomd.FunctionExplorer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Dispose of components
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '
    'FormFunctionExplorer
    '
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormFunctionExplorer))
        Me.ToolBandControl = New System.Windows.Forms.ToolStrip()
        Me.FunctionExplorer = New GarroTix.Controls.MSOlap80.InteropAdomd.FunctionExplorer()
        Me.SuspendLayout()
        '
        'ImageList16
        '
        Me.ImageList16.ImageStream = CType(resources.GetObject("ImageList16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16.Images.SetKeyName(0, "")
        Me.ImageList16.Images.SetKeyName(1, "")
        Me.ImageList16.Images.SetKeyName(2, "")
        Me.ImageList16.Images.SetKeyName(3, "")
        Me.ImageList16.Images.SetKeyName(4, "")
        '
        'ToolBandControl
        '
        Me.ToolBandControl.Location = New System.Drawing.Point(0, 0)
        Me.ToolBandControl.Name = "ToolBandControl"
        Me.ToolBandControl.Size = New System.Drawing.Size(216, 25)
        Me.ToolBandControl.TabIndex = 4
        '
        'FunctionExplorer
        '
        Me.FunctionExplorer.BackColor = System.Drawing.SystemColors.Control
        Me.FunctionExplorer.ControlBottomOffset = 0
        Me.FunctionExplorer.ControlLeftOffset = 0
        Me.FunctionExplorer.ControlRightOffset = 0
        Me.FunctionExplorer.ControlTopOffset = 0
        Me.FunctionExplorer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FunctionExplorer.DrawBorder = True
        Me.FunctionExplorer.DrawBorderColor = System.Drawing.SystemColors.ControlDark
        Me.FunctionExplorer.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.FunctionExplorer.Location = New System.Drawing.Point(0, 25)
        Me.FunctionExplorer.Name = "FunctionExplorer"
        Me.FunctionExplorer.ShowHeaders = True
        Me.FunctionExplorer.ShowMenu = True
        Me.FunctionExplorer.ShowToolTip = True
        Me.FunctionExplorer.Size = New System.Drawing.Size(216, 413)
        Me.FunctionExplorer.TabIndex = 5
        '
        'FormFunctionExplorer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(216, 438)
        Me.Controls.Add(Me.FunctionExplorer)
        Me.Controls.Add(Me.ToolBandControl)
        Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.Float Or GarroTix.DockingManager.DockAreas.DockLeft) _
                    Or GarroTix.DockingManager.DockAreas.DockRight) _
                    Or GarroTix.DockingManager.DockAreas.DockTop) _
                    Or GarroTix.DockingManager.DockAreas.DockBottom, GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HideOnClose = True
        Me.Name = "FormFunctionExplorer"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockLeft
        Me.TabText = "FormFunctionExplorer"
        Me.Text = "FormFunctionExplorer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
