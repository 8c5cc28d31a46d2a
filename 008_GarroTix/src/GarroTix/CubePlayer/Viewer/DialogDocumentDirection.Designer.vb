Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogDocumentDirection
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
        Me.GroupBoxSelect = New System.Windows.Forms.GroupBox()
        Me.lblHorizontal = New System.Windows.Forms.Label()
        Me.lblVertical = New System.Windows.Forms.Label()
        Me.btnHorizontalno = New System.Windows.Forms.Button()
        Me.btnVertikalno = New System.Windows.Forms.Button()
        Me.RbHorizontal = New System.Windows.Forms.RadioButton()
        Me.RBVertical = New System.Windows.Forms.RadioButton()
        Me.PanelBottom.SuspendLayout()
        Me.GroupBoxSelect.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 407, 30)
        Me.PanelTop.PanelText = "Document Direction"
        Me.PanelTop.Size = New System.Drawing.Size(407, 30)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 215)
        Me.PanelBottom.Size = New System.Drawing.Size(407, 40)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Location = New System.Drawing.Point(12, 7)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(307, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(-157, 7)
        Me.ButtonOk.Visible = False
        '
        'GroupBoxSelect
        '
        Me.GroupBoxSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxSelect.BackColor = System.Drawing.Color.White
        Me.GroupBoxSelect.Controls.Add(Me.lblHorizontal)
        Me.GroupBoxSelect.Controls.Add(Me.lblVertical)
        Me.GroupBoxSelect.Controls.Add(Me.btnHorizontalno)
        Me.GroupBoxSelect.Controls.Add(Me.btnVertikalno)
        Me.GroupBoxSelect.Controls.Add(Me.RbHorizontal)
        Me.GroupBoxSelect.Controls.Add(Me.RBVertical)
        Me.GroupBoxSelect.Location = New System.Drawing.Point(12, 36)
        Me.GroupBoxSelect.Name = "GroupBoxSelect"
        Me.GroupBoxSelect.Size = New System.Drawing.Size(383, 173)
        Me.GroupBoxSelect.TabIndex = 7
        Me.GroupBoxSelect.TabStop = False
        Me.GroupBoxSelect.Text = "Select the direction of the multi document"
        '
        'lblHorizontal
        '
        Me.lblHorizontal.Location = New System.Drawing.Point(219, 144)
        Me.lblHorizontal.Name = "lblHorizontal"
        Me.lblHorizontal.Size = New System.Drawing.Size(144, 23)
        Me.lblHorizontal.TabIndex = 5
        Me.lblHorizontal.Text = "Horizontal"
        Me.lblHorizontal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblVertical
        '
        Me.lblVertical.Location = New System.Drawing.Point(22, 147)
        Me.lblVertical.Name = "lblVertical"
        Me.lblVertical.Size = New System.Drawing.Size(144, 23)
        Me.lblVertical.TabIndex = 4
        Me.lblVertical.Text = "Vetical"
        Me.lblVertical.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnHorizontalno
        '
        Me.btnHorizontalno.Image = Global.My.Resources.Resources.Horizontalno
        Me.btnHorizontalno.Location = New System.Drawing.Point(219, 30)
        Me.btnHorizontalno.Name = "btnHorizontalno"
        Me.btnHorizontalno.Size = New System.Drawing.Size(144, 115)
        Me.btnHorizontalno.TabIndex = 3
        Me.btnHorizontalno.UseVisualStyleBackColor = False
        '
        'btnVertikalno
        '
        Me.btnVertikalno.Image = Global.My.Resources.Resources.Vertikalno
        Me.btnVertikalno.Location = New System.Drawing.Point(22, 30)
        Me.btnVertikalno.Name = "btnVertikalno"
        Me.btnVertikalno.Size = New System.Drawing.Size(144, 115)
        Me.btnVertikalno.TabIndex = 2
        Me.btnVertikalno.UseVisualStyleBackColor = False
        '
        'RbHorizontal
        '
        Me.RbHorizontal.Location = New System.Drawing.Point(219, 151)
        Me.RbHorizontal.Name = "RbHorizontal"
        Me.RbHorizontal.Size = New System.Drawing.Size(144, 16)
        Me.RbHorizontal.TabIndex = 1
        Me.RbHorizontal.Text = "Horizontal"
        Me.RbHorizontal.Visible = False
        '
        'RBVertical
        '
        Me.RBVertical.Checked = True
        Me.RBVertical.Location = New System.Drawing.Point(22, 151)
        Me.RBVertical.Name = "RBVertical"
        Me.RBVertical.Size = New System.Drawing.Size(144, 16)
        Me.RBVertical.TabIndex = 0
        Me.RBVertical.TabStop = True
        Me.RBVertical.Text = "Vertical"
        Me.RBVertical.Visible = False
        '
        'DialogDocumentDirection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(407, 255)
        Me.Controls.Add(Me.GroupBoxSelect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "DialogDocumentDirection"
        Me.Text = "Document Direction"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxSelect, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.GroupBoxSelect.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxSelect As System.Windows.Forms.GroupBox
    Friend WithEvents RbHorizontal As System.Windows.Forms.RadioButton
    Friend WithEvents RBVertical As System.Windows.Forms.RadioButton
    Friend WithEvents btnHorizontalno As System.Windows.Forms.Button
    Friend WithEvents btnVertikalno As System.Windows.Forms.Button
    Friend WithEvents lblHorizontal As System.Windows.Forms.Label
    Friend WithEvents lblVertical As System.Windows.Forms.Label

End Class
End Namespace
