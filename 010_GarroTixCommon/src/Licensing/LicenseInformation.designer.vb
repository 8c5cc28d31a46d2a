Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseInformation
  Inherits System.Windows.Forms.Form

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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseInformation))
    Me.btnAccept = New System.Windows.Forms.Button()
    Me.ctrlLicenseInfo = New GarroTix.Common.Licensing.LicenseInfoControl()
    Me.SuspendLayout()
    '
    'btnAccept
    '
    Me.btnAccept.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnAccept.Location = New System.Drawing.Point(461, 565)
    Me.btnAccept.Name = "btnAccept"
    Me.btnAccept.Size = New System.Drawing.Size(87, 27)
    Me.btnAccept.TabIndex = 10
    Me.btnAccept.Text = "&Close"
    Me.btnAccept.UseVisualStyleBackColor = True
    '
    'ctrlLicenseInfo
    '
    Me.ctrlLicenseInfo.BackColor = System.Drawing.Color.WhiteSmoke
    Me.ctrlLicenseInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.ctrlLicenseInfo.Cursor = System.Windows.Forms.Cursors.Hand
    Me.ctrlLicenseInfo.License = Nothing
    Me.ctrlLicenseInfo.Location = New System.Drawing.Point(7, 6)
    Me.ctrlLicenseInfo.Name = "ctrlLicenseInfo"
    Me.ctrlLicenseInfo.Size = New System.Drawing.Size(541, 553)
    Me.ctrlLicenseInfo.TabIndex = 0
    '
    'LicenseInformation
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(556, 599)
    Me.ControlBox = False
    Me.Controls.Add(Me.btnAccept)
    Me.Controls.Add(Me.ctrlLicenseInfo)
    Me.DoubleBuffered = True
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "LicenseInformation"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "License information"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents ctrlLicenseInfo As GarroTix.Common.Licensing.LicenseInfoControl
  Friend WithEvents btnAccept As System.Windows.Forms.Button
End Class
End Namespace
