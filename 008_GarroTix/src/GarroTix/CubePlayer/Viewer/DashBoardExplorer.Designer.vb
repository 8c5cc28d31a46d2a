Imports System
Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DashBoardExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

    'UserControl overrides dispose to clean up the component list.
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
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
        '
        'TreeViewControl
        '
        Me.TreeViewControl.BackColor = System.Drawing.Color.PowderBlue
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'DashBoardExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "DashBoardExplorer"
        Me.Controls.SetChildIndex(Me.TreeViewControl, 0)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Private WithEvents MenuExecuteItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuNewDashboardGroup As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuNewDashboardPanel As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuRename As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuProperties As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuExport As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuExportToMaster As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuMoveToLR As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuEdit As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuOpenWith As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuBrowse As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
