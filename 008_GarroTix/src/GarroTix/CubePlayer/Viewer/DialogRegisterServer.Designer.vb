Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogRegisterServer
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
		Me.Label1 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.PanelBottom.SuspendLayout()
		Me.SuspendLayout()
		'
		'PanelTop
		'
		Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 553, 50)
		Me.PanelTop.PanelText = "Server"
		Me.PanelTop.Size = New System.Drawing.Size(553, 50)
		'
		'PanelBottom
		'
		Me.PanelBottom.Location = New System.Drawing.Point(0, 213)
		Me.PanelBottom.Size = New System.Drawing.Size(553, 40)
		'
		'ButtonCancel
		'
		Me.ButtonCancel.Location = New System.Drawing.Point(459, 7)
		'
		'ButtonOk
		'
		Me.ButtonOk.Location = New System.Drawing.Point(365, 7)
		'
		'txtItemName
		'
		Me.txtItemName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtItemName.Location = New System.Drawing.Point(10, 78)
		Me.txtItemName.Name = "txtItemName"
		Me.txtItemName.Size = New System.Drawing.Size(531, 21)
		Me.txtItemName.TabIndex = 73
		'
		'txtItemLocation
		'
		Me.txtItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtItemLocation.Location = New System.Drawing.Point(10, 132)
		Me.txtItemLocation.Name = "txtItemLocation"
		Me.txtItemLocation.Size = New System.Drawing.Size(531, 21)
		Me.txtItemLocation.TabIndex = 72
		'
		'LabelDescription
		'
		Me.LabelDescription.Location = New System.Drawing.Point(7, 113)
		Me.LabelDescription.Name = "LabelDescription"
		Me.LabelDescription.Size = New System.Drawing.Size(58, 16)
		Me.LabelDescription.TabIndex = 71
		Me.LabelDescription.Text = "Url"
		'
		'Labelname
		'
		Me.Labelname.Location = New System.Drawing.Point(7, 59)
		Me.Labelname.Name = "Labelname"
		Me.Labelname.Size = New System.Drawing.Size(79, 16)
		Me.Labelname.TabIndex = 70
		Me.Labelname.Text = "Display name"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(11, 164)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(301, 13)
		Me.Label1.TabIndex = 74
		Me.Label1.Text = "Reporting Services running on named Instance, Uri could be :"
		Me.Label1.Visible = False
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(11, 186)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(332, 13)
		Me.Label2.TabIndex = 75
		Me.Label2.Text = "http://localhost/ReportServer$NamedInstance/ReportService.asmx"
		Me.Label2.Visible = False
		'
		'DialogRegisterServer
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(553, 253)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.txtItemName)
		Me.Controls.Add(Me.txtItemLocation)
		Me.Controls.Add(Me.LabelDescription)
		Me.Controls.Add(Me.Labelname)
		Me.Name = "DialogRegisterServer"
		Me.Text = "Register"
		Me.Controls.SetChildIndex(Me.PanelTop, 0)
		Me.Controls.SetChildIndex(Me.PanelBottom, 0)
		Me.Controls.SetChildIndex(Me.Labelname, 0)
		Me.Controls.SetChildIndex(Me.LabelDescription, 0)
		Me.Controls.SetChildIndex(Me.txtItemLocation, 0)
		Me.Controls.SetChildIndex(Me.txtItemName, 0)
		Me.Controls.SetChildIndex(Me.Label1, 0)
		Me.Controls.SetChildIndex(Me.Label2, 0)
		Me.PanelBottom.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents txtItemName As System.Windows.Forms.TextBox
	Friend WithEvents txtItemLocation As System.Windows.Forms.TextBox
	Friend WithEvents LabelDescription As System.Windows.Forms.Label
	Friend WithEvents Labelname As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
