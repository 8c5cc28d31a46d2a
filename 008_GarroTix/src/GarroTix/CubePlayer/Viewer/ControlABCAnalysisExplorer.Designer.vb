Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlABCAnalysisExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

    'System.ComponentModel.IContainer requiered by Windows Forms designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'Can be modified using the Windows Form Designer. 
    'Do not modify using the code editor.
    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        PopupMenu = New System.Windows.Forms.ContextMenuStrip(components)
        Me.SuspendLayout()
        '
        'PopupMenu
        '
        PopupMenu.Name = "PopupMenu"
        PopupMenu.Size = New System.Drawing.Size(153, 26)
        '
        'ControlABCAnalysisExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ControlABCAnalysisExplorer"
        Me.Controls.SetChildIndex(Me.TreeViewControl, 0)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuNewGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuNewAnalysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuExecute As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
