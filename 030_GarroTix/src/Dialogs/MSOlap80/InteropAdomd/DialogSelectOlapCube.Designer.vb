Namespace Dialogs.MSOlap80.InteropAdomd

Partial Class DialogSelectOlapCube
    Inherits GarroTix.Forms.FormBase.DialogBaseNoTab

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Deregister the event
            RemoveHandler mvarCubeSource.PropertyEvent, AddressOf OnCubeSourcePropertyChanged

            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents mvarCubeSource As GarroTix.Controls.MSOlap80.InteropAdomd.OlapCubeSource
    Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.mvarCubeSource = New GarroTix.Controls.MSOlap80.InteropAdomd.OlapCubeSource
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Curvature = 0
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.None
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 494, 50)
        Me.PanelTop.ImagePositionLeft = False
        Me.PanelTop.PanelText = "This dialog lets you select the cube for the connected olap server."
        Me.PanelTop.Size = New System.Drawing.Size(494, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.DrawBounds = New System.Drawing.Rectangle(0, 0, 494, 40)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 428)
        Me.PanelBottom.Size = New System.Drawing.Size(494, 40)
        '
        'cmdHelp
        '
        Me.cmdHelp.Curvature = 5
        Me.cmdHelp.Size = New System.Drawing.Size(75, 26)
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Curvature = 5
        Me.cmdOK.Location = New System.Drawing.Point(334, 6)
        Me.cmdOK.Size = New System.Drawing.Size(75, 26)
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Curvature = 5
        Me.cmdCancel.Location = New System.Drawing.Point(415, 6)
        Me.cmdCancel.Size = New System.Drawing.Size(75, 26)
        '
        'ImageListHeader
        '
        Me.ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListHeader.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageListHeader.TransparentColor = System.Drawing.Color.Transparent
        '
        'mvarCubeSource
        '
        Me.mvarCubeSource.BackColor = System.Drawing.SystemColors.Control
        Me.mvarCubeSource.ControlBottomOffset = 0
        Me.mvarCubeSource.ControlLeftOffset = 0
        Me.mvarCubeSource.ControlRightOffset = 0
        Me.mvarCubeSource.ControlTopOffset = 0
        Me.mvarCubeSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mvarCubeSource.DrawBorder = True
        Me.mvarCubeSource.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.mvarCubeSource.ExpandAllNodes = False
        Me.mvarCubeSource.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.mvarCubeSource.Location = New System.Drawing.Point(0, 50)
        Me.mvarCubeSource.Name = "mvarCubeSource"
        Me.mvarCubeSource.Server = Nothing
        Me.mvarCubeSource.ShowHeaders = True
        Me.mvarCubeSource.ShowMenu = True
        Me.mvarCubeSource.ShowToolTip = True
        Me.mvarCubeSource.Size = New System.Drawing.Size(494, 378)
        Me.mvarCubeSource.TabIndex = 2
        '
        'DialogSelectOlapCube
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(494, 468)
        Me.Controls.Add(Me.mvarCubeSource)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.MinimizeBox = True
        Me.Name = "DialogSelectOlapCube"
        Me.Text = "Select cube"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.mvarCubeSource, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
