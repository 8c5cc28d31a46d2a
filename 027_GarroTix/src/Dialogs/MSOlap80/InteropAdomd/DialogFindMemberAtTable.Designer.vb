Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogFindMemberAtTable
	Inherits C1.Win.C1Ribbon.C1RibbonForm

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
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogFindMemberAtTable))
		Me.txtCriteriaStartWith = New System.Windows.Forms.TextBox
		Me.lstResult = New System.Windows.Forms.ListView
		Me.btnFind = New System.Windows.Forms.Button
		Me.images = New System.Windows.Forms.ImageList(Me.components)
		Me.chkSensitive = New System.Windows.Forms.CheckBox
		Me.txtCriteriaEndsWith = New System.Windows.Forms.TextBox
		Me.txtCriteriaContains = New System.Windows.Forms.TextBox
		Me.LabelStarts = New System.Windows.Forms.Label
		Me.LabelContains = New System.Windows.Forms.Label
		Me.LabelEnds = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'txtCriteriaStartWith
		'
		Me.txtCriteriaStartWith.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtCriteriaStartWith.Location = New System.Drawing.Point(11, 33)
		Me.txtCriteriaStartWith.Name = "txtCriteriaStartWith"
		Me.txtCriteriaStartWith.Size = New System.Drawing.Size(150, 20)
		Me.txtCriteriaStartWith.TabIndex = 1
		'
		'lstResult
		'
		Me.lstResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lstResult.FullRowSelect = True
		Me.lstResult.GridLines = True
		Me.lstResult.Location = New System.Drawing.Point(12, 117)
		Me.lstResult.Name = "lstResult"
		Me.lstResult.Size = New System.Drawing.Size(460, 293)
		Me.lstResult.Sorting = System.Windows.Forms.SortOrder.Ascending
		Me.lstResult.TabIndex = 5
		Me.lstResult.UseCompatibleStateImageBehavior = False
		'
		'btnFind
		'
		Me.btnFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnFind.Location = New System.Drawing.Point(412, 76)
		Me.btnFind.Name = "btnFind"
		Me.btnFind.Size = New System.Drawing.Size(60, 26)
		Me.btnFind.TabIndex = 6
		Me.btnFind.Text = "Find"
		Me.btnFind.UseVisualStyleBackColor = True
		'
		'images
		'
		Me.images.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
		Me.images.ImageSize = New System.Drawing.Size(16, 16)
		Me.images.TransparentColor = System.Drawing.Color.Transparent
		'
		'chkSensitive
		'
		Me.chkSensitive.AutoSize = True
		Me.chkSensitive.Location = New System.Drawing.Point(319, 9)
		Me.chkSensitive.Name = "chkSensitive"
		Me.chkSensitive.Size = New System.Drawing.Size(114, 17)
		Me.chkSensitive.TabIndex = 4
		Me.chkSensitive.Text = "Case sensitive find"
		Me.chkSensitive.UseVisualStyleBackColor = True
		'
		'txtCriteriaEndsWith
		'
		Me.txtCriteriaEndsWith.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtCriteriaEndsWith.Location = New System.Drawing.Point(319, 33)
		Me.txtCriteriaEndsWith.Name = "txtCriteriaEndsWith"
		Me.txtCriteriaEndsWith.Size = New System.Drawing.Size(150, 20)
		Me.txtCriteriaEndsWith.TabIndex = 3
		'
		'txtCriteriaContains
		'
		Me.txtCriteriaContains.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtCriteriaContains.Location = New System.Drawing.Point(165, 33)
		Me.txtCriteriaContains.Name = "txtCriteriaContains"
		Me.txtCriteriaContains.Size = New System.Drawing.Size(150, 20)
		Me.txtCriteriaContains.TabIndex = 2
		'
		'LabelStarts
		'
		Me.LabelStarts.AutoSize = True
		Me.LabelStarts.Location = New System.Drawing.Point(14, 13)
		Me.LabelStarts.Name = "LabelStarts"
		Me.LabelStarts.Size = New System.Drawing.Size(26, 13)
		Me.LabelStarts.TabIndex = 114
		Me.LabelStarts.Text = "A ..."
		'
		'LabelContains
		'
		Me.LabelContains.Location = New System.Drawing.Point(168, 13)
		Me.LabelContains.Name = "LabelContains"
		Me.LabelContains.Size = New System.Drawing.Size(145, 13)
		Me.LabelContains.TabIndex = 115
		Me.LabelContains.Text = "... A ... "
		Me.LabelContains.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'LabelEnds
		'
		Me.LabelEnds.Location = New System.Drawing.Point(316, 13)
		Me.LabelEnds.Name = "LabelEnds"
		Me.LabelEnds.Size = New System.Drawing.Size(150, 13)
		Me.LabelEnds.TabIndex = 116
		Me.LabelEnds.Text = "... A"
		Me.LabelEnds.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'DialogFindMemberAtTable
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackgroundColor = System.Drawing.Color.White
		Me.ClientSize = New System.Drawing.Size(485, 422)
		Me.Controls.Add(Me.LabelEnds)
		Me.Controls.Add(Me.LabelContains)
		Me.Controls.Add(Me.LabelStarts)
		Me.Controls.Add(Me.txtCriteriaContains)
		Me.Controls.Add(Me.txtCriteriaEndsWith)
		Me.Controls.Add(Me.chkSensitive)
		Me.Controls.Add(Me.btnFind)
		Me.Controls.Add(Me.lstResult)
		Me.Controls.Add(Me.txtCriteriaStartWith)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DialogFindMemberAtTable"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Find"
		Me.VisualStyleHolder = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents txtCriteriaStartWith As System.Windows.Forms.TextBox
	Friend WithEvents lstResult As System.Windows.Forms.ListView
	Friend WithEvents btnFind As System.Windows.Forms.Button
	Friend WithEvents images As System.Windows.Forms.ImageList
	Friend WithEvents chkSensitive As System.Windows.Forms.CheckBox
	Friend WithEvents txtCriteriaEndsWith As System.Windows.Forms.TextBox
	Friend WithEvents txtCriteriaContains As System.Windows.Forms.TextBox
	Friend WithEvents LabelStarts As System.Windows.Forms.Label
	Friend WithEvents LabelContains As System.Windows.Forms.Label
	Friend WithEvents LabelEnds As System.Windows.Forms.Label
End Class
End Namespace
