Namespace Controls.MSOlap80.AdomdControlBase
Partial Class BaseHeaderPanel
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Friend WithEvents PanelControl As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelControl = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'PanelControl
        '
        Me.PanelControl.Location = New System.Drawing.Point(8, 32)
        Me.PanelControl.Name = "PanelControl"
        Me.PanelControl.Size = New System.Drawing.Size(272, 248)
        Me.PanelControl.TabIndex = 0
        '
        'BaseHeaderPanel
        '
        Me.Controls.Add(Me.PanelControl)
        Me.Name = "BaseHeaderPanel"
        Me.Size = New System.Drawing.Size(288, 296)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
