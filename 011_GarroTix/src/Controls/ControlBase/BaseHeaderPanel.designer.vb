Namespace Controls.ControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseHeaderPanel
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
        Me.PanelControl = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'PanelControl
        '
        Me.PanelControl.Location = New System.Drawing.Point(12, 23)
        Me.PanelControl.Name = "PanelControl"
        Me.PanelControl.Size = New System.Drawing.Size(272, 248)
        Me.PanelControl.TabIndex = 1
        '
        'BaseHeaderPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelControl)
        Me.Name = "BaseHeaderPanel"
        Me.Size = New System.Drawing.Size(297, 282)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents PanelControl As System.Windows.Forms.Panel
End Class
End Namespace
