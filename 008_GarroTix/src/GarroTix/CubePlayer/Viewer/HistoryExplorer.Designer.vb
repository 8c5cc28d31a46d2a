Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class HistoryExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CHName = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'ListViewControl
        '
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHName})
        Me.ListViewControl.MultiSelect = False
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'CHName
        '
        Me.CHName.Text = "Name"
        '
        'HistoryExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "HistoryExplorer"
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CHName As System.Windows.Forms.ColumnHeader
End Class
End Namespace
