Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormQueryTableSubtotals1
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryTableSubtotals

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
        Me.TabPagePopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuClose = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuCloseAll = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuCloseAllExceptMe = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPagePopupMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'PopupMenu
        '
        Me.TabPagePopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuClose, Me.MenuCloseAll, Me.MenuCloseAllExceptMe})
        Me.TabPagePopupMenu.Name = "PopupMenu"
        Me.TabPagePopupMenu.Size = New System.Drawing.Size(167, 92)
        '
        'MenuClose
        '
        Me.MenuClose.Name = "MenuClose"
        Me.MenuClose.Size = New System.Drawing.Size(166, 22)
        Me.MenuClose.Text = "Close"
        '
        'MenuCloseAll
        '
        Me.MenuCloseAll.Name = "MenuCloseAll"
        Me.MenuCloseAll.Size = New System.Drawing.Size(166, 22)
        Me.MenuCloseAll.Text = "Close All"
        '
        'MenuCloseAllExceptMe
        '
        Me.MenuCloseAllExceptMe.Name = "MenuCloseAllExceptMe"
        Me.MenuCloseAllExceptMe.Size = New System.Drawing.Size(166, 22)
        Me.MenuCloseAllExceptMe.Text = "Close All But This"
        '
        'FormQueryTableSubtotals1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(644, 536)
        Me.Name = "FormQueryTableSubtotals1"
        Me.Controls.SetChildIndex(Me.MainPanelViewer, 0)
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPagePopupMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabPagePopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAllExceptMe As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
