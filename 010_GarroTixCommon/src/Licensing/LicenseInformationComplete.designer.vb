Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseInformationComplete
	Inherits System.Windows.Forms.Form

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
    Me.LicenseInfo = New GarroTix.Common.Licensing.LicenseInfoCompleteControl()
    Me.SuspendLayout()
    '
    'LicenseInfo
    '
    Me.LicenseInfo.BackColor = System.Drawing.Color.WhiteSmoke
    Me.LicenseInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.LicenseInfo.Cursor = System.Windows.Forms.Cursors.Arrow
    Me.LicenseInfo.License = Nothing
    Me.LicenseInfo.Location = New System.Drawing.Point(0, 0)
    Me.LicenseInfo.Name = "LicenseInfo"
    Me.LicenseInfo.Size = New System.Drawing.Size(542, 648)
    Me.LicenseInfo.TabIndex = 0
    '
    'LicenseInformationComplete
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(542, 647)
    Me.Controls.Add(Me.LicenseInfo)
    Me.Name = "LicenseInformationComplete"
    Me.Text = "LicenseInformationComplete"
    Me.ResumeLayout(False)

	End Sub
	Friend WithEvents LicenseInfo As GarroTix.Common.Licensing.LicenseInfoCompleteControl
End Class
End Namespace
