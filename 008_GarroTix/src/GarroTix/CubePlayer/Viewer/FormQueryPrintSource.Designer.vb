Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormQueryPrintSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource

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
        Me.PageSetupDialog = New System.Windows.Forms.PageSetupDialog()
        CType(Me.PreviewControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PreviewControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrintPreviewControl
        '
        Me.PreviewControl.PreviewOutlineView.LineColor = System.Drawing.Color.Black
        Me.PreviewControl.PreviewOutlineView.Size = New System.Drawing.Size(165, 493)
        Me.PreviewControl.PreviewPane.Document = Nothing
        Me.PreviewControl.PreviewTextSearchPanel.Location = New System.Drawing.Point(492, 0)
        Me.PreviewControl.PreviewTextSearchPanel.Size = New System.Drawing.Size(200, 519)
        Me.PreviewControl.PreviewThumbnailView.Size = New System.Drawing.Size(165, 502)
        Me.PreviewControl.Size = New System.Drawing.Size(637, 575)
        DirectCast(Me.PreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Dock = System.Windows.Forms.DockStyle.None
        DirectCast(Me.PreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PreviewControl.ToolBars.File.Open, Me.PreviewControl.ToolBars.File.Save, Me.PreviewControl.ToolBars.File.PageSetup, Me.PreviewControl.ToolBars.File.Print, Me.PreviewControl.ToolBars.File.Reflow})
        DirectCast(Me.PreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Location = New System.Drawing.Point(3, 0)
        DirectCast(Me.PreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Name = "fileStrip"
        DirectCast(Me.PreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Size = New System.Drawing.Size(134, 25)
        DirectCast(Me.PreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.TabIndex = 0
        '
        'FormQueryPrintSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(637, 575)
        Me.Name = "FormQueryPrintSource"
        Me.Text = "CubePlayer"
        CType(Me.PreviewControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PreviewControl.ResumeLayout(False)
        Me.PreviewControl.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PageSetupDialog As System.Windows.Forms.PageSetupDialog
End Class
End Namespace
