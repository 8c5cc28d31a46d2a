Option Explicit On

Imports System.Runtime.InteropServices

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionsExplorer
#Region "Windows Form Designer generated code "
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView


    'Dispose overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CHName = New System.Windows.Forms.ColumnHeader
        Me.ToolTipControl = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHName})
        Me.ListViewControl.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'ToolTipControl
        '
        Me.ToolTipControl.BackColor = System.Drawing.Color.LightGoldenrodYellow
        '
        'ConnectionsExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ConnectionsExplorer"
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.ResumeLayout(False)

    End Sub
#End Region
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CHName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTipControl As System.Windows.Forms.ToolTip
    Friend WithEvents MenuConnectToWorkspace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuNewDesigner As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuNewEditor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAddNewConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveDown As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
