Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogExportToLocalRepository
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
        Me.txtItemSubfolder = New System.Windows.Forms.TextBox()
        Me.LabelSubfolder = New System.Windows.Forms.Label()
        Me.txtItemLocation = New System.Windows.Forms.TextBox()
        Me.LabelLocation = New System.Windows.Forms.Label()
        Me.txtItemName = New System.Windows.Forms.TextBox()
        Me.Labelname = New System.Windows.Forms.Label()
        Me.LabelItemFile = New System.Windows.Forms.Label()
        Me.ButtonSelect = New System.Windows.Forms.Button()
        Me.cboLocation = New System.Windows.Forms.ComboBox()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.PanelText = "...Local Repository"
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 238)
        '
        'txtItemSubfolder
        '
        Me.txtItemSubfolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemSubfolder.Location = New System.Drawing.Point(80, 114)
        Me.txtItemSubfolder.MaxLength = 255
        Me.txtItemSubfolder.Name = "txtItemSubfolder"
        Me.txtItemSubfolder.Size = New System.Drawing.Size(328, 21)
        Me.txtItemSubfolder.TabIndex = 68
        '
        'LabelSubfolder
        '
        Me.LabelSubfolder.AutoSize = True
        Me.LabelSubfolder.Location = New System.Drawing.Point(5, 117)
        Me.LabelSubfolder.Name = "LabelSubfolder"
        Me.LabelSubfolder.Size = New System.Drawing.Size(58, 13)
        Me.LabelSubfolder.TabIndex = 67
        Me.LabelSubfolder.Text = "Sub Folder"
        '
        'txtItemLocation
        '
        Me.txtItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemLocation.Location = New System.Drawing.Point(80, 84)
        Me.txtItemLocation.Multiline = True
        Me.txtItemLocation.Name = "txtItemLocation"
        Me.txtItemLocation.ReadOnly = True
        Me.txtItemLocation.Size = New System.Drawing.Size(407, 49)
        Me.txtItemLocation.TabIndex = 66
        Me.txtItemLocation.Visible = False
        '
        'LabelLocation
        '
        Me.LabelLocation.AutoSize = True
        Me.LabelLocation.Location = New System.Drawing.Point(5, 88)
        Me.LabelLocation.Name = "LabelLocation"
        Me.LabelLocation.Size = New System.Drawing.Size(47, 13)
        Me.LabelLocation.TabIndex = 65
        Me.LabelLocation.Text = "Location"
        '
        'txtItemName
        '
        Me.txtItemName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemName.Location = New System.Drawing.Point(80, 56)
        Me.txtItemName.MaxLength = 255
        Me.txtItemName.Name = "txtItemName"
        Me.txtItemName.Size = New System.Drawing.Size(407, 21)
        Me.txtItemName.TabIndex = 64
        '
        'Labelname
        '
        Me.Labelname.AutoSize = True
        Me.Labelname.Location = New System.Drawing.Point(5, 59)
        Me.Labelname.Name = "Labelname"
        Me.Labelname.Size = New System.Drawing.Size(34, 13)
        Me.Labelname.TabIndex = 63
        Me.Labelname.Text = "Name"
        '
        'LabelItemFile
        '
        Me.LabelItemFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemFile.BackColor = System.Drawing.Color.LightYellow
        Me.LabelItemFile.Location = New System.Drawing.Point(7, 145)
        Me.LabelItemFile.Name = "LabelItemFile"
        Me.LabelItemFile.Size = New System.Drawing.Size(480, 88)
        Me.LabelItemFile.TabIndex = 69
        '
        'ButtonSelect
        '
        Me.ButtonSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSelect.Location = New System.Drawing.Point(414, 110)
        Me.ButtonSelect.Name = "ButtonSelect"
        Me.ButtonSelect.Size = New System.Drawing.Size(73, 26)
        Me.ButtonSelect.TabIndex = 76
        Me.ButtonSelect.Text = "Select..."
        Me.ButtonSelect.UseVisualStyleBackColor = True
        '
        'cboLocation
        '
        Me.cboLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLocation.FormattingEnabled = True
        Me.cboLocation.Location = New System.Drawing.Point(80, 85)
        Me.cboLocation.Name = "cboLocation"
        Me.cboLocation.Size = New System.Drawing.Size(407, 21)
        Me.cboLocation.TabIndex = 77
        '
        'DialogExportToLocalRepository
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(492, 278)
        Me.Controls.Add(Me.cboLocation)
        Me.Controls.Add(Me.ButtonSelect)
        Me.Controls.Add(Me.LabelItemFile)
        Me.Controls.Add(Me.txtItemSubfolder)
        Me.Controls.Add(Me.LabelSubfolder)
        Me.Controls.Add(Me.txtItemLocation)
        Me.Controls.Add(Me.LabelLocation)
        Me.Controls.Add(Me.txtItemName)
        Me.Controls.Add(Me.Labelname)
        Me.Name = "DialogExportToLocalRepository"
        Me.Text = "Move"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.Labelname, 0)
        Me.Controls.SetChildIndex(Me.txtItemName, 0)
        Me.Controls.SetChildIndex(Me.LabelLocation, 0)
        Me.Controls.SetChildIndex(Me.txtItemLocation, 0)
        Me.Controls.SetChildIndex(Me.LabelSubfolder, 0)
        Me.Controls.SetChildIndex(Me.txtItemSubfolder, 0)
        Me.Controls.SetChildIndex(Me.LabelItemFile, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelect, 0)
        Me.Controls.SetChildIndex(Me.cboLocation, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Friend WithEvents txtItemSubfolder As System.Windows.Forms.TextBox
    Friend WithEvents LabelSubfolder As System.Windows.Forms.Label
    Friend WithEvents txtItemLocation As System.Windows.Forms.TextBox
    Friend WithEvents LabelLocation As System.Windows.Forms.Label
    Friend WithEvents txtItemName As System.Windows.Forms.TextBox
    Friend WithEvents Labelname As System.Windows.Forms.Label
    Friend WithEvents LabelItemFile As System.Windows.Forms.Label
    Friend WithEvents ButtonSelect As System.Windows.Forms.Button
    Friend WithEvents cboLocation As System.Windows.Forms.ComboBox
End Class
End Namespace
