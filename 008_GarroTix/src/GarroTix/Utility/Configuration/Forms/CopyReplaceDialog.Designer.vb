Namespace GarroTix.Utility.Configuration.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CopyReplaceDialog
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.CancelCtl = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.DoThisForAllCtl = New System.Windows.Forms.CheckBox
        Me.ReplaceCtl = New GarroTix.Utility.Configuration.Controls.CopyReplaceItem
        Me.DontCopyCtl = New GarroTix.Utility.Configuration.Controls.CopyReplaceItem
        Me.KeepBothFilesCtl = New GarroTix.Utility.Configuration.Controls.CopyReplaceItem
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Navy
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(404, 20)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "There is already item with the same name in this location"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Click the item you want to keep"
        '
        'CancelCtl
        '
        Me.CancelCtl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelCtl.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelCtl.Location = New System.Drawing.Point(355, 407)
        Me.CancelCtl.Name = "CancelCtl"
        Me.CancelCtl.Size = New System.Drawing.Size(73, 23)
        Me.CancelCtl.TabIndex = 5
        Me.CancelCtl.Text = "Cancel"
        Me.CancelCtl.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label3.Location = New System.Drawing.Point(0, 396)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(440, 42)
        Me.Label3.TabIndex = 6
        '
        'DoThisForAllCtl
        '
        Me.DoThisForAllCtl.AutoSize = True
        Me.DoThisForAllCtl.BackColor = System.Drawing.SystemColors.Control
        Me.DoThisForAllCtl.Location = New System.Drawing.Point(12, 408)
        Me.DoThisForAllCtl.Name = "DoThisForAllCtl"
        Me.DoThisForAllCtl.Size = New System.Drawing.Size(166, 17)
        Me.DoThisForAllCtl.TabIndex = 7
        Me.DoThisForAllCtl.Text = "Do this for the next n conflicts"
        Me.DoThisForAllCtl.UseVisualStyleBackColor = False
        Me.DoThisForAllCtl.Visible = False
        '
        'ReplaceCtl
        '
        Me.ReplaceCtl.ItemImage = Nothing
        Me.ReplaceCtl.Line1 = "Type:"
        Me.ReplaceCtl.Line2 = "Name:"
        Me.ReplaceCtl.Location = New System.Drawing.Point(12, 64)
        Me.ReplaceCtl.Name = "ReplaceCtl"
        Me.ReplaceCtl.Size = New System.Drawing.Size(416, 96)
        Me.ReplaceCtl.SubTitle = "Replace the item in the destination with the item you are coping:"
        Me.ReplaceCtl.TabIndex = 8
        Me.ReplaceCtl.Title = "Copy and Replace"
        '
        'DontCopyCtl
        '
        Me.DontCopyCtl.ItemImage = Nothing
        Me.DontCopyCtl.Line1 = "Type:"
        Me.DontCopyCtl.Line2 = "Name:"
        Me.DontCopyCtl.Location = New System.Drawing.Point(12, 171)
        Me.DontCopyCtl.Name = "DontCopyCtl"
        Me.DontCopyCtl.Size = New System.Drawing.Size(416, 96)
        Me.DontCopyCtl.SubTitle = "No items will be changed. Leave this item in the destination folder:"
        Me.DontCopyCtl.TabIndex = 9
        Me.DontCopyCtl.Text = "DontCopyCtl"
        Me.DontCopyCtl.Title = "Don't Copy"
        '
        'KeepBothFilesCtl
        '
        Me.KeepBothFilesCtl.ItemImage = Nothing
        Me.KeepBothFilesCtl.Line1 = "Type:"
        Me.KeepBothFilesCtl.Line2 = "Name:"
        Me.KeepBothFilesCtl.Location = New System.Drawing.Point(12, 280)
        Me.KeepBothFilesCtl.Name = "KeepBothFilesCtl"
        Me.KeepBothFilesCtl.Size = New System.Drawing.Size(416, 96)
        Me.KeepBothFilesCtl.SubTitle = "The item you are copying will be renamed {0}"
        Me.KeepBothFilesCtl.TabIndex = 10
        Me.KeepBothFilesCtl.Text = "KeepBothFilesCtl"
        Me.KeepBothFilesCtl.Title = "Copy, but keep both items"
        '
        'CopyReplaceDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.CancelCtl
        Me.ClientSize = New System.Drawing.Size(440, 438)
        Me.Controls.Add(Me.KeepBothFilesCtl)
        Me.Controls.Add(Me.DontCopyCtl)
        Me.Controls.Add(Me.ReplaceCtl)
        Me.Controls.Add(Me.DoThisForAllCtl)
        Me.Controls.Add(Me.CancelCtl)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CopyReplaceDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Copy Item"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ReplaceCtl As GarroTix.Utility.Configuration.Controls.CopyReplaceItem
    Friend WithEvents DontCopyCtl As GarroTix.Utility.Configuration.Controls.CopyReplaceItem
    Friend WithEvents KeepBothFilesCtl As GarroTix.Utility.Configuration.Controls.CopyReplaceItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CancelCtl As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DoThisForAllCtl As System.Windows.Forms.CheckBox
End Class
End Namespace
