Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSuperNodeOption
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
        Me.TextBoxBorderColor = New System.Windows.Forms.TextBox
        Me.LabelMinBorderColor = New System.Windows.Forms.Label
        Me.TextBoxForeColor = New System.Windows.Forms.TextBox
        Me.TextBoxBackColor1 = New System.Windows.Forms.TextBox
        Me.TextBoxFont = New System.Windows.Forms.TextBox
        Me.LabelMinForeColor = New System.Windows.Forms.Label
        Me.LabelMinBackColor = New System.Windows.Forms.Label
        Me.LabelMinFont = New System.Windows.Forms.Label
        Me.TextBoxBackColor2 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ButtonSelectFont = New System.Windows.Forms.Button
        Me.ButtonSelectBackColor1 = New System.Windows.Forms.Button
        Me.ButtonSelectBackColor2 = New System.Windows.Forms.Button
        Me.ButtonSelectForeColor = New System.Windows.Forms.Button
        Me.ButtonSelectBorderColor = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboGradient = New System.Windows.Forms.ComboBox
        Me.DialogSelectFont = New System.Windows.Forms.FontDialog
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 409, 40)
        Me.PanelTop.Size = New System.Drawing.Size(409, 40)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 245)
        Me.PanelBottom.Size = New System.Drawing.Size(409, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(309, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(215, 7)
        '
        'TextBoxBorderColor
        '
        Me.TextBoxBorderColor.BackColor = System.Drawing.SystemColors.ControlDark
        Me.TextBoxBorderColor.Location = New System.Drawing.Point(82, 166)
        Me.TextBoxBorderColor.Name = "TextBoxBorderColor"
        Me.TextBoxBorderColor.ReadOnly = True
        Me.TextBoxBorderColor.Size = New System.Drawing.Size(210, 21)
        Me.TextBoxBorderColor.TabIndex = 95
        '
        'LabelMinBorderColor
        '
        Me.LabelMinBorderColor.Location = New System.Drawing.Point(9, 171)
        Me.LabelMinBorderColor.Name = "LabelMinBorderColor"
        Me.LabelMinBorderColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinBorderColor.TabIndex = 94
        Me.LabelMinBorderColor.Text = "BorderColor"
        Me.LabelMinBorderColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxForeColor
        '
        Me.TextBoxForeColor.BackColor = System.Drawing.SystemColors.ControlText
        Me.TextBoxForeColor.Location = New System.Drawing.Point(82, 139)
        Me.TextBoxForeColor.Name = "TextBoxForeColor"
        Me.TextBoxForeColor.ReadOnly = True
        Me.TextBoxForeColor.Size = New System.Drawing.Size(210, 21)
        Me.TextBoxForeColor.TabIndex = 89
        '
        'TextBoxBackColor1
        '
        Me.TextBoxBackColor1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBoxBackColor1.Location = New System.Drawing.Point(82, 85)
        Me.TextBoxBackColor1.Name = "TextBoxBackColor1"
        Me.TextBoxBackColor1.ReadOnly = True
        Me.TextBoxBackColor1.Size = New System.Drawing.Size(210, 21)
        Me.TextBoxBackColor1.TabIndex = 88
        '
        'TextBoxFont
        '
        Me.TextBoxFont.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TextBoxFont.Location = New System.Drawing.Point(82, 58)
        Me.TextBoxFont.Name = "TextBoxFont"
        Me.TextBoxFont.ReadOnly = True
        Me.TextBoxFont.Size = New System.Drawing.Size(210, 21)
        Me.TextBoxFont.TabIndex = 87
        Me.TextBoxFont.Text = "CubePlayer"
        '
        'LabelMinForeColor
        '
        Me.LabelMinForeColor.Location = New System.Drawing.Point(9, 144)
        Me.LabelMinForeColor.Name = "LabelMinForeColor"
        Me.LabelMinForeColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinForeColor.TabIndex = 86
        Me.LabelMinForeColor.Text = "ForeColor"
        Me.LabelMinForeColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelMinBackColor
        '
        Me.LabelMinBackColor.Location = New System.Drawing.Point(9, 90)
        Me.LabelMinBackColor.Name = "LabelMinBackColor"
        Me.LabelMinBackColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinBackColor.TabIndex = 85
        Me.LabelMinBackColor.Text = "BackColor1"
        Me.LabelMinBackColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelMinFont
        '
        Me.LabelMinFont.Location = New System.Drawing.Point(9, 63)
        Me.LabelMinFont.Name = "LabelMinFont"
        Me.LabelMinFont.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinFont.TabIndex = 84
        Me.LabelMinFont.Text = "Font"
        Me.LabelMinFont.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxBackColor2
        '
        Me.TextBoxBackColor2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBoxBackColor2.Location = New System.Drawing.Point(82, 112)
        Me.TextBoxBackColor2.Name = "TextBoxBackColor2"
        Me.TextBoxBackColor2.ReadOnly = True
        Me.TextBoxBackColor2.Size = New System.Drawing.Size(210, 21)
        Me.TextBoxBackColor2.TabIndex = 99
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 117)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 98
        Me.Label2.Text = "BackColor2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonSelectFont
        '
        Me.ButtonSelectFont.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonSelectFont.Location = New System.Drawing.Point(297, 57)
        Me.ButtonSelectFont.Name = "ButtonSelectFont"
        Me.ButtonSelectFont.Size = New System.Drawing.Size(100, 24)
        Me.ButtonSelectFont.TabIndex = 100
        Me.ButtonSelectFont.Text = "Select..."
        Me.ButtonSelectFont.UseVisualStyleBackColor = True
        '
        'ButtonSelectBackColor1
        '
        Me.ButtonSelectBackColor1.Location = New System.Drawing.Point(297, 84)
        Me.ButtonSelectBackColor1.Name = "ButtonSelectBackColor1"
        Me.ButtonSelectBackColor1.Size = New System.Drawing.Size(100, 24)
        Me.ButtonSelectBackColor1.TabIndex = 101
        Me.ButtonSelectBackColor1.Text = "Select..."
        Me.ButtonSelectBackColor1.UseVisualStyleBackColor = True
        '
        'ButtonSelectBackColor2
        '
        Me.ButtonSelectBackColor2.Location = New System.Drawing.Point(297, 111)
        Me.ButtonSelectBackColor2.Name = "ButtonSelectBackColor2"
        Me.ButtonSelectBackColor2.Size = New System.Drawing.Size(100, 24)
        Me.ButtonSelectBackColor2.TabIndex = 102
        Me.ButtonSelectBackColor2.Text = "Select..."
        Me.ButtonSelectBackColor2.UseVisualStyleBackColor = True
        '
        'ButtonSelectForeColor
        '
        Me.ButtonSelectForeColor.Location = New System.Drawing.Point(297, 137)
        Me.ButtonSelectForeColor.Name = "ButtonSelectForeColor"
        Me.ButtonSelectForeColor.Size = New System.Drawing.Size(100, 24)
        Me.ButtonSelectForeColor.TabIndex = 103
        Me.ButtonSelectForeColor.Text = "Select..."
        Me.ButtonSelectForeColor.UseVisualStyleBackColor = True
        '
        'ButtonSelectBorderColor
        '
        Me.ButtonSelectBorderColor.Location = New System.Drawing.Point(297, 164)
        Me.ButtonSelectBorderColor.Name = "ButtonSelectBorderColor"
        Me.ButtonSelectBorderColor.Size = New System.Drawing.Size(100, 24)
        Me.ButtonSelectBorderColor.TabIndex = 104
        Me.ButtonSelectBorderColor.Text = "Select..."
        Me.ButtonSelectBorderColor.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(9, 198)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 16)
        Me.Label1.TabIndex = 105
        Me.Label1.Text = "Gradient"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboGradient
        '
        Me.cboGradient.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGradient.FormattingEnabled = True
        Me.cboGradient.Location = New System.Drawing.Point(82, 194)
        Me.cboGradient.Name = "cboGradient"
        Me.cboGradient.Size = New System.Drawing.Size(207, 21)
        Me.cboGradient.TabIndex = 106
        '
        'DialogSuperNodeOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(409, 285)
        Me.Controls.Add(Me.cboGradient)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonSelectBorderColor)
        Me.Controls.Add(Me.ButtonSelectForeColor)
        Me.Controls.Add(Me.ButtonSelectBackColor2)
        Me.Controls.Add(Me.ButtonSelectBackColor1)
        Me.Controls.Add(Me.ButtonSelectFont)
        Me.Controls.Add(Me.TextBoxBackColor2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxBorderColor)
        Me.Controls.Add(Me.LabelMinBorderColor)
        Me.Controls.Add(Me.TextBoxForeColor)
        Me.Controls.Add(Me.TextBoxBackColor1)
        Me.Controls.Add(Me.TextBoxFont)
        Me.Controls.Add(Me.LabelMinForeColor)
        Me.Controls.Add(Me.LabelMinBackColor)
        Me.Controls.Add(Me.LabelMinFont)
        Me.Name = "DialogSuperNodeOption"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Options..."
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelMinFont, 0)
        Me.Controls.SetChildIndex(Me.LabelMinBackColor, 0)
        Me.Controls.SetChildIndex(Me.LabelMinForeColor, 0)
        Me.Controls.SetChildIndex(Me.TextBoxFont, 0)
        Me.Controls.SetChildIndex(Me.TextBoxBackColor1, 0)
        Me.Controls.SetChildIndex(Me.TextBoxForeColor, 0)
        Me.Controls.SetChildIndex(Me.LabelMinBorderColor, 0)
        Me.Controls.SetChildIndex(Me.TextBoxBorderColor, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.TextBoxBackColor2, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectFont, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectBackColor1, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectBackColor2, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectForeColor, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectBorderColor, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.cboGradient, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxBorderColor As System.Windows.Forms.TextBox
    Friend WithEvents LabelMinBorderColor As System.Windows.Forms.Label
    Friend WithEvents TextBoxForeColor As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxBackColor1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxFont As System.Windows.Forms.TextBox
    Friend WithEvents LabelMinForeColor As System.Windows.Forms.Label
    Friend WithEvents LabelMinBackColor As System.Windows.Forms.Label
    Friend WithEvents LabelMinFont As System.Windows.Forms.Label
    Friend WithEvents TextBoxBackColor2 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonSelectFont As System.Windows.Forms.Button
    Friend WithEvents ButtonSelectBackColor1 As System.Windows.Forms.Button
    Friend WithEvents ButtonSelectBackColor2 As System.Windows.Forms.Button
    Friend WithEvents ButtonSelectForeColor As System.Windows.Forms.Button
    Friend WithEvents ButtonSelectBorderColor As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboGradient As System.Windows.Forms.ComboBox
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
End Class
End Namespace
