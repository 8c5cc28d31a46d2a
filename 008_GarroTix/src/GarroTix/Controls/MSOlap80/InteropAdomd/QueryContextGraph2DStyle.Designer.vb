Namespace GarroTix.Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QueryContextGraph2DStyle
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabPanelStyle = New CubesPlayer.RibbonStyle.TabPanel
        Me.NUDBorderWidth = New System.Windows.Forms.NumericUpDown
        Me.Label7 = New System.Windows.Forms.Label
        Me.CboBorderStyle = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.CboRotation = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.CboVertical = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.CboHorizontal = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ButtonBorderColor = New System.Windows.Forms.Button
        Me.TBBorderColor = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.CboHatch = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ButtonLegendForeColor = New System.Windows.Forms.Button
        Me.TBForecolor = New System.Windows.Forms.TextBox
        Me.LabelForeColor = New System.Windows.Forms.Label
        Me.ButtonLegendFont = New System.Windows.Forms.Button
        Me.TBFont = New System.Windows.Forms.TextBox
        Me.LabelFont = New System.Windows.Forms.Label
        Me.CboGradient = New System.Windows.Forms.ComboBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.ButtonLegendBackColor2 = New System.Windows.Forms.Button
        Me.ButtonLegendBackcolor1 = New System.Windows.Forms.Button
        Me.TBBackColor2 = New System.Windows.Forms.TextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.TBBackColor1 = New System.Windows.Forms.TextBox
        Me.Label31 = New System.Windows.Forms.Label
        Me.DialogSelectFont = New System.Windows.Forms.FontDialog
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog
        Me.TabPanelStyle.SuspendLayout()
        CType(Me.NUDBorderWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabPanelStyle
        '
        Me.TabPanelStyle.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelStyle.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelStyle.Caption = "Style"
        Me.TabPanelStyle.Controls.Add(Me.NUDBorderWidth)
        Me.TabPanelStyle.Controls.Add(Me.Label7)
        Me.TabPanelStyle.Controls.Add(Me.CboBorderStyle)
        Me.TabPanelStyle.Controls.Add(Me.Label6)
        Me.TabPanelStyle.Controls.Add(Me.CboRotation)
        Me.TabPanelStyle.Controls.Add(Me.Label5)
        Me.TabPanelStyle.Controls.Add(Me.CboVertical)
        Me.TabPanelStyle.Controls.Add(Me.Label4)
        Me.TabPanelStyle.Controls.Add(Me.CboHorizontal)
        Me.TabPanelStyle.Controls.Add(Me.Label3)
        Me.TabPanelStyle.Controls.Add(Me.ButtonBorderColor)
        Me.TabPanelStyle.Controls.Add(Me.TBBorderColor)
        Me.TabPanelStyle.Controls.Add(Me.Label2)
        Me.TabPanelStyle.Controls.Add(Me.CboHatch)
        Me.TabPanelStyle.Controls.Add(Me.Label1)
        Me.TabPanelStyle.Controls.Add(Me.ButtonLegendForeColor)
        Me.TabPanelStyle.Controls.Add(Me.TBForecolor)
        Me.TabPanelStyle.Controls.Add(Me.LabelForeColor)
        Me.TabPanelStyle.Controls.Add(Me.ButtonLegendFont)
        Me.TabPanelStyle.Controls.Add(Me.TBFont)
        Me.TabPanelStyle.Controls.Add(Me.LabelFont)
        Me.TabPanelStyle.Controls.Add(Me.CboGradient)
        Me.TabPanelStyle.Controls.Add(Me.Label29)
        Me.TabPanelStyle.Controls.Add(Me.ButtonLegendBackColor2)
        Me.TabPanelStyle.Controls.Add(Me.ButtonLegendBackcolor1)
        Me.TabPanelStyle.Controls.Add(Me.TBBackColor2)
        Me.TabPanelStyle.Controls.Add(Me.Label30)
        Me.TabPanelStyle.Controls.Add(Me.TBBackColor1)
        Me.TabPanelStyle.Controls.Add(Me.Label31)
        Me.TabPanelStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPanelStyle.Location = New System.Drawing.Point(0, 0)
        Me.TabPanelStyle.Name = "TabPanelStyle"
        Me.TabPanelStyle.Opacity = 255
        Me.TabPanelStyle.Size = New System.Drawing.Size(513, 170)
        Me.TabPanelStyle.Speed = 1
        Me.TabPanelStyle.TabIndex = 29
        '
        'NUDBorderWidth
        '
        Me.NUDBorderWidth.Location = New System.Drawing.Point(80, 125)
        Me.NUDBorderWidth.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NUDBorderWidth.Name = "NUDBorderWidth"
        Me.NUDBorderWidth.Size = New System.Drawing.Size(50, 21)
        Me.NUDBorderWidth.TabIndex = 97
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(10, 129)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 13)
        Me.Label7.TabIndex = 96
        Me.Label7.Text = "BorderWidth"
        '
        'CboBorderStyle
        '
        Me.CboBorderStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboBorderStyle.Location = New System.Drawing.Point(327, 123)
        Me.CboBorderStyle.Name = "CboBorderStyle"
        Me.CboBorderStyle.Size = New System.Drawing.Size(177, 21)
        Me.CboBorderStyle.TabIndex = 95
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(263, 126)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(63, 13)
        Me.Label6.TabIndex = 94
        Me.Label6.Text = "BorderStyle"
        '
        'CboRotation
        '
        Me.CboRotation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboRotation.Location = New System.Drawing.Point(327, 100)
        Me.CboRotation.Name = "CboRotation"
        Me.CboRotation.Size = New System.Drawing.Size(177, 21)
        Me.CboRotation.TabIndex = 93
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(263, 103)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 13)
        Me.Label5.TabIndex = 92
        Me.Label5.Text = "Rotation"
        '
        'CboVertical
        '
        Me.CboVertical.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboVertical.Location = New System.Drawing.Point(327, 77)
        Me.CboVertical.Name = "CboVertical"
        Me.CboVertical.Size = New System.Drawing.Size(177, 21)
        Me.CboVertical.TabIndex = 91
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(263, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(42, 13)
        Me.Label4.TabIndex = 90
        Me.Label4.Text = "Vertical"
        '
        'CboHorizontal
        '
        Me.CboHorizontal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboHorizontal.Location = New System.Drawing.Point(327, 54)
        Me.CboHorizontal.Name = "CboHorizontal"
        Me.CboHorizontal.Size = New System.Drawing.Size(177, 21)
        Me.CboHorizontal.TabIndex = 89
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(263, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 88
        Me.Label3.Text = "Horizontal"
        '
        'ButtonBorderColor
        '
        Me.ButtonBorderColor.Location = New System.Drawing.Point(176, 101)
        Me.ButtonBorderColor.Name = "ButtonBorderColor"
        Me.ButtonBorderColor.Size = New System.Drawing.Size(82, 24)
        Me.ButtonBorderColor.TabIndex = 87
        Me.ButtonBorderColor.Text = "Select..."
        Me.ButtonBorderColor.UseVisualStyleBackColor = True
        '
        'TBBorderColor
        '
        Me.TBBorderColor.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TBBorderColor.Location = New System.Drawing.Point(80, 101)
        Me.TBBorderColor.Name = "TBBorderColor"
        Me.TBBorderColor.ReadOnly = True
        Me.TBBorderColor.Size = New System.Drawing.Size(88, 21)
        Me.TBBorderColor.TabIndex = 86
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(10, 106)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 85
        Me.Label2.Text = "BorderColor"
        '
        'CboHatch
        '
        Me.CboHatch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboHatch.Location = New System.Drawing.Point(327, 31)
        Me.CboHatch.Name = "CboHatch"
        Me.CboHatch.Size = New System.Drawing.Size(177, 21)
        Me.CboHatch.TabIndex = 78
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(263, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 77
        Me.Label1.Text = "Hatch"
        '
        'ButtonLegendForeColor
        '
        Me.ButtonLegendForeColor.Location = New System.Drawing.Point(176, 77)
        Me.ButtonLegendForeColor.Name = "ButtonLegendForeColor"
        Me.ButtonLegendForeColor.Size = New System.Drawing.Size(82, 24)
        Me.ButtonLegendForeColor.TabIndex = 76
        Me.ButtonLegendForeColor.Text = "Select..."
        Me.ButtonLegendForeColor.UseVisualStyleBackColor = True
        '
        'TBForecolor
        '
        Me.TBForecolor.BackColor = System.Drawing.SystemColors.WindowText
        Me.TBForecolor.Location = New System.Drawing.Point(80, 77)
        Me.TBForecolor.Name = "TBForecolor"
        Me.TBForecolor.ReadOnly = True
        Me.TBForecolor.Size = New System.Drawing.Size(88, 21)
        Me.TBForecolor.TabIndex = 75
        '
        'LabelForeColor
        '
        Me.LabelForeColor.BackColor = System.Drawing.Color.Transparent
        Me.LabelForeColor.Location = New System.Drawing.Point(10, 82)
        Me.LabelForeColor.Name = "LabelForeColor"
        Me.LabelForeColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelForeColor.TabIndex = 74
        Me.LabelForeColor.Text = "ForeColor"
        '
        'ButtonLegendFont
        '
        Me.ButtonLegendFont.Location = New System.Drawing.Point(176, 53)
        Me.ButtonLegendFont.Name = "ButtonLegendFont"
        Me.ButtonLegendFont.Size = New System.Drawing.Size(82, 24)
        Me.ButtonLegendFont.TabIndex = 73
        Me.ButtonLegendFont.Text = "Select..."
        Me.ButtonLegendFont.UseVisualStyleBackColor = True
        '
        'TBFont
        '
        Me.TBFont.BackColor = System.Drawing.Color.White
        Me.TBFont.Location = New System.Drawing.Point(80, 53)
        Me.TBFont.Name = "TBFont"
        Me.TBFont.ReadOnly = True
        Me.TBFont.Size = New System.Drawing.Size(88, 21)
        Me.TBFont.TabIndex = 72
        Me.TBFont.Text = "CubePlayer"
        '
        'LabelFont
        '
        Me.LabelFont.AutoSize = True
        Me.LabelFont.BackColor = System.Drawing.Color.Transparent
        Me.LabelFont.Location = New System.Drawing.Point(10, 59)
        Me.LabelFont.Name = "LabelFont"
        Me.LabelFont.Size = New System.Drawing.Size(29, 13)
        Me.LabelFont.TabIndex = 71
        Me.LabelFont.Text = "Font"
        '
        'CboGradient
        '
        Me.CboGradient.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboGradient.Location = New System.Drawing.Point(327, 8)
        Me.CboGradient.Name = "CboGradient"
        Me.CboGradient.Size = New System.Drawing.Size(177, 21)
        Me.CboGradient.TabIndex = 70
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.BackColor = System.Drawing.Color.Transparent
        Me.Label29.Location = New System.Drawing.Point(263, 11)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(48, 13)
        Me.Label29.TabIndex = 69
        Me.Label29.Text = "Gradient"
        '
        'ButtonLegendBackColor2
        '
        Me.ButtonLegendBackColor2.Location = New System.Drawing.Point(176, 29)
        Me.ButtonLegendBackColor2.Name = "ButtonLegendBackColor2"
        Me.ButtonLegendBackColor2.Size = New System.Drawing.Size(82, 24)
        Me.ButtonLegendBackColor2.TabIndex = 68
        Me.ButtonLegendBackColor2.Text = "Select..."
        Me.ButtonLegendBackColor2.UseVisualStyleBackColor = True
        '
        'ButtonLegendBackcolor1
        '
        Me.ButtonLegendBackcolor1.Location = New System.Drawing.Point(176, 5)
        Me.ButtonLegendBackcolor1.Name = "ButtonLegendBackcolor1"
        Me.ButtonLegendBackcolor1.Size = New System.Drawing.Size(82, 24)
        Me.ButtonLegendBackcolor1.TabIndex = 67
        Me.ButtonLegendBackcolor1.Text = "Select..."
        Me.ButtonLegendBackcolor1.UseVisualStyleBackColor = True
        '
        'TBBackColor2
        '
        Me.TBBackColor2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TBBackColor2.Location = New System.Drawing.Point(80, 31)
        Me.TBBackColor2.Name = "TBBackColor2"
        Me.TBBackColor2.ReadOnly = True
        Me.TBBackColor2.Size = New System.Drawing.Size(88, 21)
        Me.TBBackColor2.TabIndex = 66
        '
        'Label30
        '
        Me.Label30.BackColor = System.Drawing.Color.Transparent
        Me.Label30.Location = New System.Drawing.Point(10, 35)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(64, 16)
        Me.Label30.TabIndex = 65
        Me.Label30.Text = "BackColor 2"
        '
        'TBBackColor1
        '
        Me.TBBackColor1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TBBackColor1.Location = New System.Drawing.Point(80, 8)
        Me.TBBackColor1.Name = "TBBackColor1"
        Me.TBBackColor1.ReadOnly = True
        Me.TBBackColor1.Size = New System.Drawing.Size(88, 21)
        Me.TBBackColor1.TabIndex = 63
        '
        'Label31
        '
        Me.Label31.BackColor = System.Drawing.Color.Transparent
        Me.Label31.Location = New System.Drawing.Point(10, 12)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(64, 16)
        Me.Label31.TabIndex = 62
        Me.Label31.Text = "BackColor 1"
        '
        'QueryContextGraph2DStyle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabPanelStyle)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "QueryContextGraph2DStyle"
        Me.Size = New System.Drawing.Size(513, 170)
        Me.TabPanelStyle.ResumeLayout(False)
        Me.TabPanelStyle.PerformLayout()
        CType(Me.NUDBorderWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabPanelStyle As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents ButtonLegendForeColor As System.Windows.Forms.Button
    Friend WithEvents TBForecolor As System.Windows.Forms.TextBox
    Friend WithEvents LabelForeColor As System.Windows.Forms.Label
    Friend WithEvents ButtonLegendFont As System.Windows.Forms.Button
    Friend WithEvents TBFont As System.Windows.Forms.TextBox
    Friend WithEvents LabelFont As System.Windows.Forms.Label
    Friend WithEvents CboGradient As System.Windows.Forms.ComboBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents ButtonLegendBackColor2 As System.Windows.Forms.Button
    Friend WithEvents ButtonLegendBackcolor1 As System.Windows.Forms.Button
    Friend WithEvents TBBackColor2 As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents TBBackColor1 As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents CboHatch As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonBorderColor As System.Windows.Forms.Button
    Friend WithEvents TBBorderColor As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CboHorizontal As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CboVertical As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CboRotation As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CboBorderStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents NUDBorderWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label

End Class
End Namespace
