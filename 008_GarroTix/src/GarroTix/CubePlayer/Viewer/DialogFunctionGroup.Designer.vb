Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogFunctionGroup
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
        Me.txtItemName = New System.Windows.Forms.TextBox
        Me.Labelname = New System.Windows.Forms.Label
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 428, 30)
        Me.PanelTop.PanelText = "Group"
        Me.PanelTop.Size = New System.Drawing.Size(428, 30)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 111)
        Me.PanelBottom.Size = New System.Drawing.Size(428, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(328, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(234, 7)
        '
        'txtItemName
        '
        Me.txtItemName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemName.Location = New System.Drawing.Point(66, 46)
        Me.txtItemName.Name = "txtItemName"
        Me.txtItemName.Size = New System.Drawing.Size(350, 21)
        Me.txtItemName.TabIndex = 62
        '
        'Labelname
        '
        Me.Labelname.Location = New System.Drawing.Point(5, 49)
        Me.Labelname.Name = "Labelname"
        Me.Labelname.Size = New System.Drawing.Size(48, 16)
        Me.Labelname.TabIndex = 61
        Me.Labelname.Text = "Name"
        '
        'DialogFunctionGroup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(428, 151)
        Me.Controls.Add(Me.txtItemName)
        Me.Controls.Add(Me.Labelname)
        Me.Name = "DialogFunctionGroup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Functions"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.Labelname, 0)
        Me.Controls.SetChildIndex(Me.txtItemName, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtItemName As System.Windows.Forms.TextBox
    Friend WithEvents Labelname As System.Windows.Forms.Label
End Class
End Namespace
