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
        CType(Me.PrintPreviewControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PrintPreviewControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrintPreviewControl
        '
        Me.PrintPreviewControl.PreviewOutlineView.LineColor = System.Drawing.Color.Black
        Me.PrintPreviewControl.PreviewOutlineView.Size = New System.Drawing.Size(165, 493)
        Me.PrintPreviewControl.PreviewPane.Document = Nothing
        Me.PrintPreviewControl.PreviewTextSearchPanel.Location = New System.Drawing.Point(492, 0)
        Me.PrintPreviewControl.PreviewTextSearchPanel.Size = New System.Drawing.Size(200, 519)
        Me.PrintPreviewControl.PreviewThumbnailView.Size = New System.Drawing.Size(165, 502)
        Me.PrintPreviewControl.Size = New System.Drawing.Size(637, 575)
        DirectCast(Me.PrintPreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Dock = System.Windows.Forms.DockStyle.None
        DirectCast(Me.PrintPreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrintPreviewControl.ToolBars.File.Open, Me.PrintPreviewControl.ToolBars.File.Save, Me.PrintPreviewControl.ToolBars.File.PageSetup, Me.PrintPreviewControl.ToolBars.File.Print, Me.PrintPreviewControl.ToolBars.File.Reflow})
        DirectCast(Me.PrintPreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Location = New System.Drawing.Point(3, 0)
        DirectCast(Me.PrintPreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Name = "fileStrip"
        DirectCast(Me.PrintPreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.Size = New System.Drawing.Size(134, 25)
        DirectCast(Me.PrintPreviewControl.ToolBars.File, C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBar).ToolStrip.TabIndex = 0
        '
        'FormQueryPrintSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(637, 575)
        Me.Name = "FormQueryPrintSource"
        Me.Text = "CubePlayer"
        CType(Me.PrintPreviewControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PrintPreviewControl.ResumeLayout(False)
        Me.PrintPreviewControl.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PageSetupDialog As System.Windows.Forms.PageSetupDialog
End Class
End Namespace
