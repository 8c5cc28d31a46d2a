Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormQueryFilterSource
    Inherits GarroTix.DockingManager.DockContent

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
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormQueryFilterSource))
		Me.ToolBandControl = New System.Windows.Forms.ToolStrip
		Me.TSButtonUser = New System.Windows.Forms.ToolStripButton
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
		Me.TSButtonServer = New System.Windows.Forms.ToolStripButton
		Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
		Me.TSButtonAll = New System.Windows.Forms.ToolStripButton
		Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
		Me.TSButtonRefresh = New System.Windows.Forms.ToolStripButton
		Me.ListViewControl = New System.Windows.Forms.ListView
		Me.CHName = New System.Windows.Forms.ColumnHeader
		Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.ToolBandControl.SuspendLayout()
		Me.SuspendLayout()
		'
		'ToolBandControl
		'
		Me.ToolBandControl.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSButtonAll, Me.ToolStripSeparator2, Me.TSButtonUser, Me.ToolStripSeparator1, Me.TSButtonServer, Me.ToolStripSeparator3, Me.TSButtonRefresh})
		Me.ToolBandControl.Location = New System.Drawing.Point(0, 0)
		Me.ToolBandControl.Name = "ToolBandControl"
		Me.ToolBandControl.Size = New System.Drawing.Size(816, 25)
		Me.ToolBandControl.TabIndex = 1
		'
		'TSButtonUser
		'
		Me.TSButtonUser.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.TSButtonUser.Image = CType(resources.GetObject("TSButtonUser.Image"), System.Drawing.Image)
		Me.TSButtonUser.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.TSButtonUser.Name = "TSButtonUser"
		Me.TSButtonUser.Size = New System.Drawing.Size(33, 22)
		Me.TSButtonUser.Text = "User"
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
		'
		'TSButtonServer
		'
		Me.TSButtonServer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.TSButtonServer.Image = CType(resources.GetObject("TSButtonServer.Image"), System.Drawing.Image)
		Me.TSButtonServer.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.TSButtonServer.Name = "TSButtonServer"
		Me.TSButtonServer.Size = New System.Drawing.Size(43, 22)
		Me.TSButtonServer.Text = "Server"
		'
		'ToolStripSeparator2
		'
		Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
		Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
		'
		'TSButtonAll
		'
		Me.TSButtonAll.Checked = True
		Me.TSButtonAll.CheckState = System.Windows.Forms.CheckState.Checked
		Me.TSButtonAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.TSButtonAll.Image = CType(resources.GetObject("TSButtonAll.Image"), System.Drawing.Image)
		Me.TSButtonAll.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.TSButtonAll.Name = "TSButtonAll"
		Me.TSButtonAll.Size = New System.Drawing.Size(23, 22)
		Me.TSButtonAll.Text = "All"
		'
		'ToolStripSeparator3
		'
		Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
		Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
		'
		'TSButtonRefresh
		'
		Me.TSButtonRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.TSButtonRefresh.Image = CType(resources.GetObject("TSButtonRefresh.Image"), System.Drawing.Image)
		Me.TSButtonRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.TSButtonRefresh.Name = "TSButtonRefresh"
		Me.TSButtonRefresh.Size = New System.Drawing.Size(23, 22)
		Me.TSButtonRefresh.Text = "Refresh"
		'
		'ListViewControl
		'
		Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHName})
		Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
		Me.ListViewControl.Location = New System.Drawing.Point(0, 25)
		Me.ListViewControl.MultiSelect = False
		Me.ListViewControl.Name = "ListViewControl"
		Me.ListViewControl.Size = New System.Drawing.Size(816, 182)
		Me.ListViewControl.TabIndex = 2
		Me.ListViewControl.UseCompatibleStateImageBehavior = False
		Me.ListViewControl.View = System.Windows.Forms.View.Details
		'
		'CHName
		'
		Me.CHName.Width = 200
		'
		'PopupMenu
		'
		Me.PopupMenu.Name = "PopupMenu"
		Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
		'
		'FormQueryFilterSource
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(816, 207)
		Me.Controls.Add(Me.ListViewControl)
		Me.Controls.Add(Me.ToolBandControl)
		Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight) _
					Or GarroTix.DockingManager.DockAreas.DockTop) _
					Or GarroTix.DockingManager.DockAreas.DockBottom), GarroTix.DockingManager.DockAreas)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
		Me.HideOnClose = True
		Me.Name = "FormQueryFilterSource"
		Me.ShowHint = GarroTix.DockingManager.DockState.DockBottom
		Me.TabText = "Filters"
		Me.Text = "Filters"
		Me.ToolBandControl.ResumeLayout(False)
		Me.ToolBandControl.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents ToolBandControl As System.Windows.Forms.ToolStrip
	Friend WithEvents TSButtonUser As System.Windows.Forms.ToolStripButton
	Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents TSButtonServer As System.Windows.Forms.ToolStripButton
	Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents TSButtonAll As System.Windows.Forms.ToolStripButton
	Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents TSButtonRefresh As System.Windows.Forms.ToolStripButton
	Friend WithEvents ListViewControl As System.Windows.Forms.ListView
	Friend WithEvents CHName As System.Windows.Forms.ColumnHeader
	Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents MenuDelete As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuAdd As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuReplace As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
