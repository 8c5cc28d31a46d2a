Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSelectSingleQuery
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
        Me.TreeviewControl = New System.Windows.Forms.TreeView
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.PanelText = "...Single object from the tree"
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 334)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'TreeviewControl
        '
        Me.TreeviewControl.BackColor = System.Drawing.Color.White
        Me.TreeviewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeviewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeviewControl.Location = New System.Drawing.Point(0, 50)
        Me.TreeviewControl.Name = "TreeviewControl"
        Me.TreeviewControl.Size = New System.Drawing.Size(492, 284)
        Me.TreeviewControl.TabIndex = 7
        '
        'DialogSelectSingleQuery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 374)
        Me.Controls.Add(Me.TreeviewControl)
        Me.Name = "DialogSelectSingleQuery"
        Me.Text = "Select Object"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.TreeviewControl, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TreeviewControl As System.Windows.Forms.TreeView
End Class
End Namespace
