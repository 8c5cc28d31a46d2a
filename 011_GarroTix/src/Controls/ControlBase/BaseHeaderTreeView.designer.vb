Namespace Controls.ControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseHeaderTreeView
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TreeViewControl = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        '
        'TreeViewControl
        '
        Me.TreeViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeViewControl.Location = New System.Drawing.Point(12, 18)
        Me.TreeViewControl.Name = "TreeViewControl"
        Me.TreeViewControl.Size = New System.Drawing.Size(184, 200)
        Me.TreeViewControl.TabIndex = 1
        '
        'BaseHeaderTreeView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TreeViewControl)
        Me.Name = "BaseHeaderTreeView"
        Me.Size = New System.Drawing.Size(213, 233)
        Me.ResumeLayout(False)

    End Sub
    Protected WithEvents TreeViewControl As System.Windows.Forms.TreeView
End Class
End Namespace
