Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class View
	Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

	'Форма переопределяет dispose для очистки списка компонентов.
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

	'Является обязательной для конструктора форм Windows Forms
	Private components As System.ComponentModel.IContainer

	'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
	'Для ее изменения используйте конструктор форм Windows Form.  
	'Не изменяйте ее в редакторе исходного кода.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.TypeLabel = New System.Windows.Forms.Label
		Me.TypeCtl = New System.Windows.Forms.ComboBox
		Me.NameLabel = New System.Windows.Forms.Label
		Me.NameCtl = New System.Windows.Forms.TextBox
		Me.PanelBottom.SuspendLayout()
		Me.SuspendLayout()
		'
		'PanelTop
		'
		Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 407, 50)
		Me.PanelTop.PanelText = "Cube View"
		Me.PanelTop.Size = New System.Drawing.Size(407, 50)
		'
		'PanelBottom
		'
		Me.PanelBottom.Location = New System.Drawing.Point(0, 566)
		Me.PanelBottom.Size = New System.Drawing.Size(407, 40)
		'
		'ButtonCancel
		'
		Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButtonCancel.Location = New System.Drawing.Point(307, 7)
		'
		'ButtonOk
		'
		Me.ButtonOk.Location = New System.Drawing.Point(213, 7)
		'
		'TypeLabel
		'
		Me.TypeLabel.AutoSize = True
		Me.TypeLabel.Location = New System.Drawing.Point(8, 64)
		Me.TypeLabel.Name = "TypeLabel"
		Me.TypeLabel.Size = New System.Drawing.Size(35, 13)
		Me.TypeLabel.TabIndex = 7
		Me.TypeLabel.Text = "Type:"
		'
		'TypeCtl
		'
		Me.TypeCtl.FormattingEnabled = True
		Me.TypeCtl.Location = New System.Drawing.Point(60, 60)
		Me.TypeCtl.Name = "TypeCtl"
		Me.TypeCtl.Size = New System.Drawing.Size(116, 21)
		Me.TypeCtl.TabIndex = 8
		'
		'NameLabel
		'
		Me.NameLabel.AutoSize = True
		Me.NameLabel.Location = New System.Drawing.Point(8, 92)
		Me.NameLabel.Name = "NameLabel"
		Me.NameLabel.Size = New System.Drawing.Size(38, 13)
		Me.NameLabel.TabIndex = 9
		Me.NameLabel.Text = "Name:"
		'
		'NameCtl
		'
		Me.NameCtl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.NameCtl.Location = New System.Drawing.Point(60, 88)
		Me.NameCtl.Name = "NameCtl"
		Me.NameCtl.Size = New System.Drawing.Size(340, 21)
		Me.NameCtl.TabIndex = 10
		'
		'View
		'
		Me.AcceptButton = Me.ButtonOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.ButtonCancel
		Me.ClientSize = New System.Drawing.Size(407, 606)
		Me.Controls.Add(Me.NameCtl)
		Me.Controls.Add(Me.NameLabel)
		Me.Controls.Add(Me.TypeCtl)
		Me.Controls.Add(Me.TypeLabel)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(0, 0)
		Me.Name = "View"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Cube View"
		Me.Controls.SetChildIndex(Me.TypeLabel, 0)
		Me.Controls.SetChildIndex(Me.TypeCtl, 0)
		Me.Controls.SetChildIndex(Me.NameLabel, 0)
		Me.Controls.SetChildIndex(Me.NameCtl, 0)
		Me.Controls.SetChildIndex(Me.PanelTop, 0)
		Me.Controls.SetChildIndex(Me.PanelBottom, 0)
		Me.PanelBottom.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents TypeLabel As System.Windows.Forms.Label
	Friend WithEvents TypeCtl As System.Windows.Forms.ComboBox
	Friend WithEvents NameLabel As System.Windows.Forms.Label
	Friend WithEvents NameCtl As System.Windows.Forms.TextBox

End Class
End Namespace
