Imports GarroTix.Connectors
Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogFileLocation
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'Requerido por el Diseñador de Windows Forms
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CheckBoxOpen = New System.Windows.Forms.CheckBox()
        Me.lblItemLocation = New System.Windows.Forms.Label()
        Me.txtItemLocation = New System.Windows.Forms.TextBox()
        Me.LabelLocation = New System.Windows.Forms.Label()
        Me.txtItemName = New System.Windows.Forms.TextBox()
        Me.Labelname = New System.Windows.Forms.Label()
        Me.ButtonBrowse = New System.Windows.Forms.Button()
        Me.BrowserSolution = New System.Windows.Forms.FolderBrowserDialog()
        Me.CheckBoxBorderStyle = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.CheckBoxExportToExcel2003 = New System.Windows.Forms.CheckBox()
        Me.ButtonDefaultLocation = New System.Windows.Forms.Button()
        Me.PanelBottom.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 542, 50)
        Me.PanelTop.PanelText = "This dialog lets you select the location where you want to create the Excel docum" & _
            "ent."
        Me.PanelTop.Size = New System.Drawing.Size(542, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 406)
        Me.PanelBottom.Size = New System.Drawing.Size(542, 40)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(442, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(337, 7)
        '
        'CheckBoxOpen
        '
        Me.CheckBoxOpen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxOpen.Checked = True
        Me.CheckBoxOpen.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxOpen.Location = New System.Drawing.Point(13, 378)
        Me.CheckBoxOpen.Name = "CheckBoxOpen"
        Me.CheckBoxOpen.Size = New System.Drawing.Size(522, 22)
        Me.CheckBoxOpen.TabIndex = 58
        Me.CheckBoxOpen.Text = "Open the document, if created successfully."
        '
        'lblItemLocation
        '
        Me.lblItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblItemLocation.BackColor = System.Drawing.Color.LightYellow
        Me.lblItemLocation.Location = New System.Drawing.Point(8, 316)
        Me.lblItemLocation.Name = "lblItemLocation"
        Me.lblItemLocation.Size = New System.Drawing.Size(522, 57)
        Me.lblItemLocation.TabIndex = 57
        '
        'txtItemLocation
        '
        Me.txtItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemLocation.BackColor = System.Drawing.Color.LightYellow
        Me.txtItemLocation.Location = New System.Drawing.Point(64, 91)
        Me.txtItemLocation.Name = "txtItemLocation"
        Me.txtItemLocation.ReadOnly = True
        Me.txtItemLocation.Size = New System.Drawing.Size(466, 21)
        Me.txtItemLocation.TabIndex = 56
        '
        'LabelLocation
        '
        Me.LabelLocation.Location = New System.Drawing.Point(8, 91)
        Me.LabelLocation.Name = "LabelLocation"
        Me.LabelLocation.Size = New System.Drawing.Size(56, 16)
        Me.LabelLocation.TabIndex = 55
        Me.LabelLocation.Text = "Location"
        '
        'txtItemName
        '
        Me.txtItemName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemName.Location = New System.Drawing.Point(64, 60)
        Me.txtItemName.MaxLength = 255
        Me.txtItemName.Name = "txtItemName"
        Me.txtItemName.Size = New System.Drawing.Size(466, 21)
        Me.txtItemName.TabIndex = 54
        '
        'Labelname
        '
        Me.Labelname.Location = New System.Drawing.Point(9, 63)
        Me.Labelname.Name = "Labelname"
        Me.Labelname.Size = New System.Drawing.Size(48, 16)
        Me.Labelname.TabIndex = 53
        Me.Labelname.Text = "Name"
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowse.Location = New System.Drawing.Point(399, 118)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(135, 27)
        Me.ButtonBrowse.TabIndex = 66
        Me.ButtonBrowse.Text = "Browse..."
        Me.ButtonBrowse.UseVisualStyleBackColor = True
        '
        'BrowserSolution
        '
        Me.BrowserSolution.Description = "Select the location where to create the excel file."
        '
        'CheckBoxBorderStyle
        '
        Me.CheckBoxBorderStyle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxBorderStyle.Location = New System.Drawing.Point(12, 188)
        Me.CheckBoxBorderStyle.Name = "CheckBoxBorderStyle"
        Me.CheckBoxBorderStyle.Size = New System.Drawing.Size(403, 18)
        Me.CheckBoxBorderStyle.TabIndex = 67
        Me.CheckBoxBorderStyle.Text = "Apply border styles"
        '
        'CheckBox1
        '
        Me.CheckBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox1.Location = New System.Drawing.Point(12, 212)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(400, 18)
        Me.CheckBox1.TabIndex = 68
        Me.CheckBox1.Text = "Span Rows"
        '
        'CheckBox2
        '
        Me.CheckBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox2.Location = New System.Drawing.Point(12, 236)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(381, 18)
        Me.CheckBox2.TabIndex = 69
        Me.CheckBox2.Text = "Span Columns"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(237, 16)
        Me.Label1.TabIndex = 72
        Me.Label1.Text = "Column that identifies geographic location:"
        Me.Label1.Visible = False
        '
        'ComboBox1
        '
        Me.ComboBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(9, 69)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(316, 21)
        Me.ComboBox1.TabIndex = 73
        Me.ComboBox1.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.ComboBox2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.ComboBox1)
        Me.GroupBox1.Location = New System.Drawing.Point(193, 255)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(337, 54)
        Me.GroupBox1.TabIndex = 74
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GIS"
        Me.GroupBox1.Visible = False
        '
        'ComboBox2
        '
        Me.ComboBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Items.AddRange(New Object() {"Don't export for Geographic Information Systems", "Microsoft MapPoint Windows Application", "Show in Microsoft MapPoint OnLine", "Show in Google Earth OnLine"})
        Me.ComboBox2.Location = New System.Drawing.Point(6, 22)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(316, 21)
        Me.ComboBox2.TabIndex = 73
        '
        'CheckBoxExportToExcel2003
        '
        Me.CheckBoxExportToExcel2003.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxExportToExcel2003.Location = New System.Drawing.Point(148, 164)
        Me.CheckBoxExportToExcel2003.Name = "CheckBoxExportToExcel2003"
        Me.CheckBoxExportToExcel2003.Size = New System.Drawing.Size(382, 18)
        Me.CheckBoxExportToExcel2003.TabIndex = 75
        Me.CheckBoxExportToExcel2003.Text = "Export to 2003 or earlier version"
        '
        'ButtonDefaultLocation
        '
        Me.ButtonDefaultLocation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDefaultLocation.BackColor = System.Drawing.Color.Honeydew
        Me.ButtonDefaultLocation.Location = New System.Drawing.Point(64, 118)
        Me.ButtonDefaultLocation.Name = "ButtonDefaultLocation"
        Me.ButtonDefaultLocation.Size = New System.Drawing.Size(135, 27)
        Me.ButtonDefaultLocation.TabIndex = 76
        Me.ButtonDefaultLocation.Text = "Default location"
        Me.ButtonDefaultLocation.UseVisualStyleBackColor = False
        '
        'DialogFileLocation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(542, 446)
        Me.Controls.Add(Me.ButtonDefaultLocation)
        Me.Controls.Add(Me.CheckBoxExportToExcel2003)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.CheckBoxBorderStyle)
        Me.Controls.Add(Me.ButtonBrowse)
        Me.Controls.Add(Me.CheckBoxOpen)
        Me.Controls.Add(Me.lblItemLocation)
        Me.Controls.Add(Me.txtItemLocation)
        Me.Controls.Add(Me.LabelLocation)
        Me.Controls.Add(Me.txtItemName)
        Me.Controls.Add(Me.Labelname)
        Me.Name = "DialogFileLocation"
        Me.Text = "File Location"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.Labelname, 0)
        Me.Controls.SetChildIndex(Me.txtItemName, 0)
        Me.Controls.SetChildIndex(Me.LabelLocation, 0)
        Me.Controls.SetChildIndex(Me.txtItemLocation, 0)
        Me.Controls.SetChildIndex(Me.lblItemLocation, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxOpen, 0)
        Me.Controls.SetChildIndex(Me.ButtonBrowse, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxBorderStyle, 0)
        Me.Controls.SetChildIndex(Me.CheckBox1, 0)
        Me.Controls.SetChildIndex(Me.CheckBox2, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxExportToExcel2003, 0)
        Me.Controls.SetChildIndex(Me.ButtonDefaultLocation, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckBoxOpen As System.Windows.Forms.CheckBox
    Friend WithEvents lblItemLocation As System.Windows.Forms.Label
    Friend WithEvents txtItemLocation As System.Windows.Forms.TextBox
    Friend WithEvents LabelLocation As System.Windows.Forms.Label
    Friend WithEvents txtItemName As System.Windows.Forms.TextBox
    Friend WithEvents Labelname As System.Windows.Forms.Label
    Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents BrowserSolution As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents CheckBoxBorderStyle As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxExportToExcel2003 As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonDefaultLocation As System.Windows.Forms.Button
End Class
End Namespace
