Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectOption
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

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
        Me.btnA = New System.Windows.Forms.Button()
        Me.btnB = New System.Windows.Forms.Button()
        Me.LabelLocation = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 396, 50)
        Me.PanelTop.Size = New System.Drawing.Size(396, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 231)
        Me.PanelBottom.Size = New System.Drawing.Size(396, 40)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(296, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(-418, 7)
        Me.ButtonOk.Visible = False
        '
        'btnA
        '
        Me.btnA.Location = New System.Drawing.Point(15, 67)
        Me.btnA.Name = "btnA"
        Me.btnA.Size = New System.Drawing.Size(144, 115)
        Me.btnA.TabIndex = 8
        Me.btnA.UseVisualStyleBackColor = False
        '
        'btnB
        '
        Me.btnB.Location = New System.Drawing.Point(231, 67)
        Me.btnB.Name = "btnB"
        Me.btnB.Size = New System.Drawing.Size(144, 115)
        Me.btnB.TabIndex = 9
        Me.btnB.UseVisualStyleBackColor = False
        '
        'LabelLocation
        '
        Me.LabelLocation.Location = New System.Drawing.Point(12, 197)
        Me.LabelLocation.Name = "LabelLocation"
        Me.LabelLocation.Size = New System.Drawing.Size(186, 16)
        Me.LabelLocation.TabIndex = 56
        Me.LabelLocation.Text = "Location"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(228, 197)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(156, 16)
        Me.Label1.TabIndex = 57
        Me.Label1.Text = "Location"
        '
        'FrmSelectOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(396, 271)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelLocation)
        Me.Controls.Add(Me.btnB)
        Me.Controls.Add(Me.btnA)
        Me.Name = "FrmSelectOption"
        Me.Text = "Select"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.btnA, 0)
        Me.Controls.SetChildIndex(Me.btnB, 0)
        Me.Controls.SetChildIndex(Me.LabelLocation, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnA As System.Windows.Forms.Button
    Friend WithEvents btnB As System.Windows.Forms.Button
    Friend WithEvents LabelLocation As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
