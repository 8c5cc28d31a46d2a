Namespace Connectors.MSOlap80.AdomdInterop.QueryDesigner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MeasuresForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
        Me.MeasuresNamesTree = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'MeasuresNamesTree
        '
        Me.MeasuresNamesTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MeasuresNamesTree.Location = New System.Drawing.Point(0, 0)
        Me.MeasuresNamesTree.Name = "MeasuresNamesTree"
        Me.MeasuresNamesTree.Size = New System.Drawing.Size(445, 450)
        Me.MeasuresNamesTree.TabIndex = 0
        '
        'MeasuresForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(445, 450)
        Me.Controls.Add(Me.MeasuresNamesTree)
        Me.Name = "MeasuresForm"
        Me.Text = "Measures"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents MeasuresNamesTree As System.Windows.Forms.TreeView
End Class
End Namespace
