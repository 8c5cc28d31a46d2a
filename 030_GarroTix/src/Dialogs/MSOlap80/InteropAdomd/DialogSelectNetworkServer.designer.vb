Namespace Dialogs.MSOlap80.InteropAdomd
Partial Class DialogSelectNetworkServer
    Inherits GarroTix.Forms.FormBase.DialogBaseNoTab

    ' Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If mvarWorkerThread Is Nothing = False AndAlso mvarWorkerThread.ThreadState = System.Threading.ThreadState.Running Then
                OnLabelNetworkStop(Nothing, System.EventArgs.Empty)
            End If
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Protected Friend WithEvents LabelNetworkStop As System.Windows.Forms.Label
    Protected Friend WithEvents LabelNetworkRefresh As System.Windows.Forms.Label
    Protected Friend WithEvents tvNetworkBrowser As System.Windows.Forms.TreeView
    Protected Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.LabelNetworkStop = New System.Windows.Forms.Label
        Me.LabelNetworkRefresh = New System.Windows.Forms.Label
        Me.tvNetworkBrowser = New System.Windows.Forms.TreeView
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Curvature = 0
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.Bevel
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 544, 50)
        Me.PanelTop.PanelText = "Select the server you would like to connect."
        Me.PanelTop.Size = New System.Drawing.Size(544, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.DrawBounds = New System.Drawing.Rectangle(0, 0, 544, 40)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 428)
        Me.PanelBottom.Size = New System.Drawing.Size(544, 40)
        '
        'cmdHelp
        '
        Me.cmdHelp.Curvature = 5
        Me.cmdHelp.Size = New System.Drawing.Size(75, 26)
        '
        'cmdOK
        '
        Me.cmdOK.Curvature = 5
        Me.cmdOK.Location = New System.Drawing.Point(380, 6)
        Me.cmdOK.Size = New System.Drawing.Size(75, 26)
        '
        'cmdCancel
        '
        Me.cmdCancel.Curvature = 5
        Me.cmdCancel.Location = New System.Drawing.Point(461, 6)
        Me.cmdCancel.Size = New System.Drawing.Size(75, 26)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LabelNetworkStop)
        Me.Panel2.Controls.Add(Me.LabelNetworkRefresh)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 396)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(544, 32)
        Me.Panel2.TabIndex = 3
        '
        'LabelNetworkStop
        '
        Me.LabelNetworkStop.AutoSize = True
        Me.LabelNetworkStop.BackColor = System.Drawing.Color.Transparent
        Me.LabelNetworkStop.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelNetworkStop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelNetworkStop.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelNetworkStop.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelNetworkStop.Location = New System.Drawing.Point(104, 8)
        Me.LabelNetworkStop.Name = "LabelNetworkStop"
        Me.LabelNetworkStop.Size = New System.Drawing.Size(57, 13)
        Me.LabelNetworkStop.TabIndex = 7
        Me.LabelNetworkStop.Text = "        Stop"
        Me.LabelNetworkStop.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelNetworkRefresh
        '
        Me.LabelNetworkRefresh.AutoSize = True
        Me.LabelNetworkRefresh.BackColor = System.Drawing.Color.Transparent
        Me.LabelNetworkRefresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelNetworkRefresh.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelNetworkRefresh.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelNetworkRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelNetworkRefresh.Location = New System.Drawing.Point(8, 8)
        Me.LabelNetworkRefresh.Name = "LabelNetworkRefresh"
        Me.LabelNetworkRefresh.Size = New System.Drawing.Size(75, 13)
        Me.LabelNetworkRefresh.TabIndex = 6
        Me.LabelNetworkRefresh.Text = "        Refresh"
        Me.LabelNetworkRefresh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tvNetworkBrowser
        '
        Me.tvNetworkBrowser.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvNetworkBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvNetworkBrowser.Location = New System.Drawing.Point(0, 50)
        Me.tvNetworkBrowser.Name = "tvNetworkBrowser"
        Me.tvNetworkBrowser.Size = New System.Drawing.Size(544, 346)
        Me.tvNetworkBrowser.TabIndex = 28
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'DialogSelectNetworkServer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(544, 468)
        Me.Controls.Add(Me.tvNetworkBrowser)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "DialogSelectNetworkServer"
        Me.Text = "Enterprise network"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Controls.SetChildIndex(Me.tvNetworkBrowser, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
