Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogLoadTableStyle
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
        Me.components = New System.ComponentModel.Container()
        Me.ListViewControl = New System.Windows.Forms.ListView()
        Me.CHPropertyName = New System.Windows.Forms.ColumnHeader()
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonExport = New System.Windows.Forms.Button()
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuExportMyCatalog = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuExportMasterCatalog = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButtonDelete = New System.Windows.Forms.Button()
        Me.PanelBottom.SuspendLayout()
        Me.PopupMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 558, 50)
        Me.PanelTop.PanelText = "This dialog lets you select the predefined table style."
        Me.PanelTop.Size = New System.Drawing.Size(558, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonDelete)
        Me.PanelBottom.Controls.Add(Me.ButtonExport)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 334)
        Me.PanelBottom.Size = New System.Drawing.Size(558, 40)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonOk, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonCancel, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonHelp, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonExport, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonDelete, 0)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(458, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(364, 7)
        '
        'ListViewControl
        '
        Me.ListViewControl.BackColor = System.Drawing.Color.White
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 50)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(558, 284)
        Me.ListViewControl.TabIndex = 7
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        Me.CHPropertyName.Width = 490
        '
        'ImageListHeader
        '
        Me.ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListHeader.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageListHeader.TransparentColor = System.Drawing.Color.Transparent
        '
        'ButtonExport
        '
        Me.ButtonExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonExport.Enabled = False
        Me.ButtonExport.Location = New System.Drawing.Point(125, 7)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.Size = New System.Drawing.Size(118, 26)
        Me.ButtonExport.TabIndex = 41
        Me.ButtonExport.Text = "Export to Catalog..."
        Me.ButtonExport.UseVisualStyleBackColor = True
        '
        'PopupMenu
        '
        Me.PopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuExportMyCatalog, Me.MenuExportMasterCatalog})
        Me.PopupMenu.Name = "ContextMenuStrip1"
        Me.PopupMenu.Size = New System.Drawing.Size(171, 48)
        '
        'MenuExportMyCatalog
        '
        Me.MenuExportMyCatalog.Name = "MenuExportMyCatalog"
        Me.MenuExportMyCatalog.Size = New System.Drawing.Size(170, 22)
        Me.MenuExportMyCatalog.Text = "My Catalog..."
        '
        'MenuExportMasterCatalog
        '
        Me.MenuExportMasterCatalog.Name = "MenuExportMasterCatalog"
        Me.MenuExportMasterCatalog.Size = New System.Drawing.Size(170, 22)
        Me.MenuExportMasterCatalog.Text = "Master Catalog..."
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Enabled = False
        Me.ButtonDelete.Location = New System.Drawing.Point(248, 7)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.Size = New System.Drawing.Size(75, 26)
        Me.ButtonDelete.TabIndex = 43
        Me.ButtonDelete.Text = "Delete"
        Me.ButtonDelete.UseVisualStyleBackColor = True
        '
        'DialogLoadTableStyle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(558, 374)
        Me.Controls.Add(Me.ListViewControl)
        Me.Name = "DialogLoadTableStyle"
        Me.Text = "Select Table Style"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.PopupMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList
    Friend WithEvents ButtonExport As System.Windows.Forms.Button
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuExportMyCatalog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuExportMasterCatalog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
End Class
End Namespace
