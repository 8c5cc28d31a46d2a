Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogFolder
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
		Me.txtItemLocation = New System.Windows.Forms.TextBox
		Me.LabelDescription = New System.Windows.Forms.Label
		Me.Labelname = New System.Windows.Forms.Label
		Me.PanelBottom.SuspendLayout()
		Me.SuspendLayout()
		'
		'PanelTop
		'
		Me.PanelTop.PanelText = "Please enter a folder name and optional description."
		'
		'PanelBottom
		'
		Me.PanelBottom.Location = New System.Drawing.Point(0, 209)
		'
		'txtItemName
		'
		Me.txtItemName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtItemName.Location = New System.Drawing.Point(10, 78)
		Me.txtItemName.Name = "txtItemName"
		Me.txtItemName.Size = New System.Drawing.Size(470, 21)
		Me.txtItemName.TabIndex = 77
		'
		'txtItemLocation
		'
		Me.txtItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtItemLocation.Location = New System.Drawing.Point(10, 132)
		Me.txtItemLocation.Multiline = True
		Me.txtItemLocation.Name = "txtItemLocation"
		Me.txtItemLocation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtItemLocation.Size = New System.Drawing.Size(470, 61)
		Me.txtItemLocation.TabIndex = 76
		'
		'LabelDescription
		'
		Me.LabelDescription.AutoSize = True
		Me.LabelDescription.Location = New System.Drawing.Point(7, 113)
		Me.LabelDescription.Name = "LabelDescription"
		Me.LabelDescription.Size = New System.Drawing.Size(109, 13)
		Me.LabelDescription.TabIndex = 75
		Me.LabelDescription.Text = "Description (optional)"
		'
		'Labelname
		'
		Me.Labelname.AutoSize = True
		Me.Labelname.Location = New System.Drawing.Point(7, 59)
		Me.Labelname.Name = "Labelname"
		Me.Labelname.Size = New System.Drawing.Size(66, 13)
		Me.Labelname.TabIndex = 74
		Me.Labelname.Text = "Folder name"
		'
		'DialogFolder
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(492, 249)
		Me.Controls.Add(Me.txtItemName)
		Me.Controls.Add(Me.txtItemLocation)
		Me.Controls.Add(Me.LabelDescription)
		Me.Controls.Add(Me.Labelname)
		Me.Name = "DialogFolder"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Create"
		Me.Controls.SetChildIndex(Me.PanelTop, 0)
		Me.Controls.SetChildIndex(Me.PanelBottom, 0)
		Me.Controls.SetChildIndex(Me.Labelname, 0)
		Me.Controls.SetChildIndex(Me.LabelDescription, 0)
		Me.Controls.SetChildIndex(Me.txtItemLocation, 0)
		Me.Controls.SetChildIndex(Me.txtItemName, 0)
		Me.PanelBottom.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents txtItemName As System.Windows.Forms.TextBox
	Friend WithEvents txtItemLocation As System.Windows.Forms.TextBox
	Friend WithEvents LabelDescription As System.Windows.Forms.Label
	Friend WithEvents Labelname As System.Windows.Forms.Label
End Class
End Namespace
