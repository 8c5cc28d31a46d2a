Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogCreateLocalCube
	Inherits C1.Win.C1Ribbon.C1RibbonForm

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.txtItemName = New System.Windows.Forms.TextBox()
        Me.txtItemLocation = New System.Windows.Forms.TextBox()
        Me.LabelLocation = New System.Windows.Forms.Label()
        Me.Labelname = New System.Windows.Forms.Label()
        Me.LabelDescription = New System.Windows.Forms.Label()
        Me.txtItemDescription = New System.Windows.Forms.TextBox()
        Me.ButtonBrowse = New System.Windows.Forms.Button()
        Me.BrowserSolution = New System.Windows.Forms.FolderBrowserDialog()
        Me.TxtBoxCubeName = New System.Windows.Forms.TextBox()
        Me.LabelCubeName = New System.Windows.Forms.Label()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ChkEditLocalCubeSintax = New System.Windows.Forms.CheckBox()
        Me.ChkCreateLocalCube = New System.Windows.Forms.CheckBox()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.Transparent
        Me.PanelTop.BackColor1 = System.Drawing.Color.SteelBlue
        Me.PanelTop.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.All
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 492, 50)
        Me.PanelTop.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.PanelTop.Image = Nothing
        Me.PanelTop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelTop.ImageList = Nothing
        Me.PanelTop.ImagePositionLeft = True
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelBackgroundImage = Nothing
        Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelForeColor = System.Drawing.Color.White
        Me.PanelTop.PanelText = "Create Document"
        Me.PanelTop.Size = New System.Drawing.Size(492, 50)
        Me.PanelTop.SuperGradientColors = Nothing
        Me.PanelTop.TabIndex = 4
        Me.PanelTop.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 271)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(492, 40)
        Me.PanelBottom.TabIndex = 5
        '
        'ButtonHelp
        '
        Me.ButtonHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonHelp.Location = New System.Drawing.Point(5, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(81, 26)
        Me.ButtonHelp.TabIndex = 2
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCancel.Location = New System.Drawing.Point(392, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 26)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Enabled = False
        Me.ButtonOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOk.Location = New System.Drawing.Point(298, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 26)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Accept"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'txtItemName
        '
        Me.txtItemName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemName.Location = New System.Drawing.Point(197, 59)
        Me.txtItemName.MaxLength = 255
        Me.txtItemName.Name = "txtItemName"
        Me.txtItemName.Size = New System.Drawing.Size(284, 21)
        Me.txtItemName.TabIndex = 62
        '
        'txtItemLocation
        '
        Me.txtItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemLocation.BackColor = System.Drawing.Color.LightYellow
        Me.txtItemLocation.Location = New System.Drawing.Point(197, 91)
        Me.txtItemLocation.Name = "txtItemLocation"
        Me.txtItemLocation.ReadOnly = True
        Me.txtItemLocation.Size = New System.Drawing.Size(284, 21)
        Me.txtItemLocation.TabIndex = 61
        '
        'LabelLocation
        '
        Me.LabelLocation.Location = New System.Drawing.Point(8, 91)
        Me.LabelLocation.Name = "LabelLocation"
        Me.LabelLocation.Size = New System.Drawing.Size(180, 16)
        Me.LabelLocation.TabIndex = 60
        Me.LabelLocation.Text = "Location"
        '
        'Labelname
        '
        Me.Labelname.Location = New System.Drawing.Point(8, 62)
        Me.Labelname.Name = "Labelname"
        Me.Labelname.Size = New System.Drawing.Size(180, 16)
        Me.Labelname.TabIndex = 58
        Me.Labelname.Text = "Name"
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(7, 263)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(61, 16)
        Me.LabelDescription.TabIndex = 64
        Me.LabelDescription.Text = "Description"
        Me.LabelDescription.Visible = False
        '
        'txtItemDescription
        '
        Me.txtItemDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemDescription.Location = New System.Drawing.Point(348, 163)
        Me.txtItemDescription.Multiline = True
        Me.txtItemDescription.Name = "txtItemDescription"
        Me.txtItemDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtItemDescription.Size = New System.Drawing.Size(132, 98)
        Me.txtItemDescription.TabIndex = 63
        Me.txtItemDescription.Visible = False
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowse.Location = New System.Drawing.Point(372, 122)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(109, 27)
        Me.ButtonBrowse.TabIndex = 65
        Me.ButtonBrowse.Text = "Browse..."
        Me.ButtonBrowse.UseVisualStyleBackColor = True
        '
        'BrowserSolution
        '
        Me.BrowserSolution.Description = "Select the location where to create object."
        '
        'TxtBoxCubeName
        '
        Me.TxtBoxCubeName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtBoxCubeName.Location = New System.Drawing.Point(197, 156)
        Me.TxtBoxCubeName.MaxLength = 255
        Me.TxtBoxCubeName.Name = "TxtBoxCubeName"
        Me.TxtBoxCubeName.Size = New System.Drawing.Size(286, 21)
        Me.TxtBoxCubeName.TabIndex = 69
        '
        'LabelCubeName
        '
        Me.LabelCubeName.Location = New System.Drawing.Point(10, 159)
        Me.LabelCubeName.Name = "LabelCubeName"
        Me.LabelCubeName.Size = New System.Drawing.Size(180, 16)
        Me.LabelCubeName.TabIndex = 68
        Me.LabelCubeName.Text = "Name"
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'ChkEditLocalCubeSintax
        '
        Me.ChkEditLocalCubeSintax.Enabled = False
        Me.ChkEditLocalCubeSintax.Location = New System.Drawing.Point(13, 214)
        Me.ChkEditLocalCubeSintax.Name = "ChkEditLocalCubeSintax"
        Me.ChkEditLocalCubeSintax.Size = New System.Drawing.Size(300, 17)
        Me.ChkEditLocalCubeSintax.TabIndex = 70
        Me.ChkEditLocalCubeSintax.Text = "Edit local cube sintax"
        Me.ChkEditLocalCubeSintax.UseVisualStyleBackColor = True
        Me.ChkEditLocalCubeSintax.Visible = False
        '
        'ChkCreateLocalCube
        '
        Me.ChkCreateLocalCube.Enabled = False
        Me.ChkCreateLocalCube.Location = New System.Drawing.Point(13, 191)
        Me.ChkCreateLocalCube.Name = "ChkCreateLocalCube"
        Me.ChkCreateLocalCube.Size = New System.Drawing.Size(300, 17)
        Me.ChkCreateLocalCube.TabIndex = 71
        Me.ChkCreateLocalCube.Text = "Create local cube"
        Me.ChkCreateLocalCube.UseVisualStyleBackColor = True
        Me.ChkCreateLocalCube.Visible = False
        '
        'DialogCreateLocalCube
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(492, 311)
        Me.ControlBox = False
        Me.Controls.Add(Me.ChkCreateLocalCube)
        Me.Controls.Add(Me.ChkEditLocalCubeSintax)
        Me.Controls.Add(Me.TxtBoxCubeName)
        Me.Controls.Add(Me.LabelCubeName)
        Me.Controls.Add(Me.txtItemDescription)
        Me.Controls.Add(Me.ButtonBrowse)
        Me.Controls.Add(Me.LabelDescription)
        Me.Controls.Add(Me.txtItemName)
        Me.Controls.Add(Me.txtItemLocation)
        Me.Controls.Add(Me.LabelLocation)
        Me.Controls.Add(Me.Labelname)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogCreateLOcalCube"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create Document"
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
	Friend WithEvents PanelBottom As System.Windows.Forms.Panel
	Friend WithEvents ButtonHelp As System.Windows.Forms.Button
	Friend WithEvents ButtonCancel As System.Windows.Forms.Button
	Friend WithEvents ButtonOk As System.Windows.Forms.Button
	Friend WithEvents txtItemName As System.Windows.Forms.TextBox
	Friend WithEvents txtItemLocation As System.Windows.Forms.TextBox
	Friend WithEvents LabelLocation As System.Windows.Forms.Label
	Friend WithEvents Labelname As System.Windows.Forms.Label
	Friend WithEvents LabelDescription As System.Windows.Forms.Label
	Friend WithEvents txtItemDescription As System.Windows.Forms.TextBox
	Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
	Friend WithEvents BrowserSolution As System.Windows.Forms.FolderBrowserDialog
	Friend WithEvents TxtBoxCubeName As System.Windows.Forms.TextBox
	Friend WithEvents LabelCubeName As System.Windows.Forms.Label
	Public WithEvents ImageList16 As System.Windows.Forms.ImageList
	Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
	Friend WithEvents ChkEditLocalCubeSintax As System.Windows.Forms.CheckBox
	Friend WithEvents ChkCreateLocalCube As System.Windows.Forms.CheckBox
End Class
End Namespace
