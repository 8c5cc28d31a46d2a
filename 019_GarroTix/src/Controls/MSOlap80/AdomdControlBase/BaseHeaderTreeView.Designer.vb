Namespace Controls.MSOlap80.AdomdControlBase

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class BaseHeaderTreeView

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If Not TreeViewControl Is Nothing Then
                        If TreeViewControl.Nodes.Count > 0 Then
                            TreeViewControl.BeginUpdate()
                            TreeViewControl.Nodes.Clear()
                            TreeViewControl.EndUpdate()
                        End If
                    End If
                    If Not mvarTooltip Is Nothing Then
                        mvarTooltip = Nothing
                    End If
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
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.TreeViewControl = New System.Windows.Forms.TreeView
            Me.SuspendLayout()
            '
            'TreeViewControl
            '
            Me.TreeViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.TreeViewControl.Location = New System.Drawing.Point(8, 28)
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
            Me.Size = New System.Drawing.Size(200, 256)
            Me.ResumeLayout(False)

        End Sub

        Public WithEvents TreeViewControl As System.Windows.Forms.TreeView

    End Class

End Namespace
