Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogMeasureCalculateSimple
	Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

	'UserControl overrides dispose to clean up the component list.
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
		Me.components = New System.ComponentModel.Container
		Me.LabelMeasure1 = New System.Windows.Forms.Label
		Me.TextBoxM1 = New System.Windows.Forms.TextBox
		Me.LabelRelation = New System.Windows.Forms.Label
		Me.CboOperator = New System.Windows.Forms.ComboBox
		Me.TextBoxM2 = New System.Windows.Forms.TextBox
		Me.LabelMeasure2 = New System.Windows.Forms.Label
		Me.ButtonSelectM1 = New System.Windows.Forms.Button
		Me.ButtonSelectM2 = New System.Windows.Forms.Button
		Me.TextBoxName = New System.Windows.Forms.TextBox
		Me.LabelMeasureName = New System.Windows.Forms.Label
		Me.NUDSolveOrder = New System.Windows.Forms.NumericUpDown
		Me.LabelSolveOrder = New System.Windows.Forms.Label
		Me.LabelFormatString = New System.Windows.Forms.Label
		Me.cboFormatString = New System.Windows.Forms.ComboBox
		Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
		Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
		Me.LabelOperationFormula = New System.Windows.Forms.Label
		Me.LabelOperationFormula2 = New System.Windows.Forms.Label
		Me.NumericUpDownHigh = New C1.Win.C1Input.C1NumericEdit
		Me.NumericUpDownLow = New C1.Win.C1Input.C1NumericEdit
		Me.TextBoxMathExpression = New System.Windows.Forms.TextBox
		Me.ButtonTestExpression = New System.Windows.Forms.Button
		Me.Label1 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.PanelBottom.SuspendLayout()
		CType(Me.NUDSolveOrder, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.NumericUpDownHigh, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.NumericUpDownLow, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'PanelTop
		'
		Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 560, 50)
		Me.PanelTop.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
		Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
		Me.PanelTop.PanelText = "Simple Calculation"
		Me.PanelTop.Size = New System.Drawing.Size(560, 50)
		'
		'PanelBottom
		'
		Me.PanelBottom.Location = New System.Drawing.Point(0, 377)
		Me.PanelBottom.Size = New System.Drawing.Size(560, 40)
		'
		'ButtonCancel
		'
		Me.ButtonCancel.Location = New System.Drawing.Point(461, 7)
		'
		'ButtonOk
		'
		Me.ButtonOk.Location = New System.Drawing.Point(367, 7)
		'
		'LabelMeasure1
		'
		Me.LabelMeasure1.AutoSize = True
		Me.LabelMeasure1.Location = New System.Drawing.Point(9, 118)
		Me.LabelMeasure1.Name = "LabelMeasure1"
		Me.LabelMeasure1.Size = New System.Drawing.Size(57, 13)
		Me.LabelMeasure1.TabIndex = 7
		Me.LabelMeasure1.Text = "Measure 1"
		'
		'TextBoxM1
		'
		Me.TextBoxM1.BackColor = System.Drawing.Color.LemonChiffon
		Me.TextBoxM1.Location = New System.Drawing.Point(62, 138)
		Me.TextBoxM1.Name = "TextBoxM1"
		Me.TextBoxM1.ReadOnly = True
		Me.TextBoxM1.Size = New System.Drawing.Size(392, 21)
		Me.TextBoxM1.TabIndex = 8
		'
		'LabelRelation
		'
		Me.LabelRelation.AutoSize = True
		Me.LabelRelation.Location = New System.Drawing.Point(9, 185)
		Me.LabelRelation.Name = "LabelRelation"
		Me.LabelRelation.Size = New System.Drawing.Size(46, 13)
		Me.LabelRelation.TabIndex = 9
		Me.LabelRelation.Text = "Relation"
		'
		'CboOperator
		'
		Me.CboOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CboOperator.FormattingEnabled = True
		Me.CboOperator.Items.AddRange(New Object() {"Sum", "Difference", "Difference In Percent", "Ratio", "Markup", "Product"})
		Me.CboOperator.Location = New System.Drawing.Point(9, 205)
		Me.CboOperator.Name = "CboOperator"
		Me.CboOperator.Size = New System.Drawing.Size(146, 21)
		Me.CboOperator.TabIndex = 10
		'
		'TextBoxM2
		'
		Me.TextBoxM2.BackColor = System.Drawing.Color.LemonChiffon
		Me.TextBoxM2.Location = New System.Drawing.Point(62, 261)
		Me.TextBoxM2.Name = "TextBoxM2"
		Me.TextBoxM2.ReadOnly = True
		Me.TextBoxM2.Size = New System.Drawing.Size(392, 21)
		Me.TextBoxM2.TabIndex = 12
		'
		'LabelMeasure2
		'
		Me.LabelMeasure2.AutoSize = True
		Me.LabelMeasure2.Location = New System.Drawing.Point(9, 244)
		Me.LabelMeasure2.Name = "LabelMeasure2"
		Me.LabelMeasure2.Size = New System.Drawing.Size(57, 13)
		Me.LabelMeasure2.TabIndex = 11
		Me.LabelMeasure2.Text = "Measure 2"
		'
		'ButtonSelectM1
		'
		Me.ButtonSelectM1.Location = New System.Drawing.Point(471, 135)
		Me.ButtonSelectM1.Name = "ButtonSelectM1"
		Me.ButtonSelectM1.Size = New System.Drawing.Size(78, 26)
		Me.ButtonSelectM1.TabIndex = 13
		Me.ButtonSelectM1.Text = "Select..."
		Me.ButtonSelectM1.UseVisualStyleBackColor = True
		'
		'ButtonSelectM2
		'
		Me.ButtonSelectM2.Location = New System.Drawing.Point(471, 261)
		Me.ButtonSelectM2.Name = "ButtonSelectM2"
		Me.ButtonSelectM2.Size = New System.Drawing.Size(78, 26)
		Me.ButtonSelectM2.TabIndex = 14
		Me.ButtonSelectM2.Text = "Select..."
		Me.ButtonSelectM2.UseVisualStyleBackColor = True
		'
		'TextBoxName
		'
		Me.TextBoxName.BackColor = System.Drawing.Color.Khaki
		Me.TextBoxName.Location = New System.Drawing.Point(9, 83)
		Me.TextBoxName.Name = "TextBoxName"
		Me.TextBoxName.Size = New System.Drawing.Size(539, 21)
		Me.TextBoxName.TabIndex = 16
		'
		'LabelMeasureName
		'
		Me.LabelMeasureName.AutoSize = True
		Me.LabelMeasureName.Location = New System.Drawing.Point(8, 63)
		Me.LabelMeasureName.Name = "LabelMeasureName"
		Me.LabelMeasureName.Size = New System.Drawing.Size(78, 13)
		Me.LabelMeasureName.TabIndex = 15
		Me.LabelMeasureName.Text = "Measure Name"
		'
		'NUDSolveOrder
		'
		Me.NUDSolveOrder.Location = New System.Drawing.Point(320, 317)
		Me.NUDSolveOrder.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
		Me.NUDSolveOrder.Name = "NUDSolveOrder"
		Me.NUDSolveOrder.Size = New System.Drawing.Size(61, 21)
		Me.NUDSolveOrder.TabIndex = 20
		'
		'LabelSolveOrder
		'
		Me.LabelSolveOrder.AutoSize = True
		Me.LabelSolveOrder.Location = New System.Drawing.Point(317, 297)
		Me.LabelSolveOrder.Name = "LabelSolveOrder"
		Me.LabelSolveOrder.Size = New System.Drawing.Size(64, 13)
		Me.LabelSolveOrder.TabIndex = 19
		Me.LabelSolveOrder.Text = "Solve Order"
		'
		'LabelFormatString
		'
		Me.LabelFormatString.AutoSize = True
		Me.LabelFormatString.Location = New System.Drawing.Point(9, 296)
		Me.LabelFormatString.Name = "LabelFormatString"
		Me.LabelFormatString.Size = New System.Drawing.Size(72, 13)
		Me.LabelFormatString.TabIndex = 18
		Me.LabelFormatString.Text = "Format String"
		'
		'cboFormatString
		'
		Me.cboFormatString.FormattingEnabled = True
		Me.cboFormatString.Items.AddRange(New Object() {"Format String - write your own or select from list", "0", "#,0", "#,#0.0", "#,#0.00", "#", "#,#", "#,#.0", "#,#.00", "Standard", "Percent", "Currency", "Short Date", "Short Time"})
		Me.cboFormatString.Location = New System.Drawing.Point(9, 316)
		Me.cboFormatString.MaxLength = 200
		Me.cboFormatString.Name = "cboFormatString"
		Me.cboFormatString.Size = New System.Drawing.Size(292, 21)
		Me.cboFormatString.TabIndex = 17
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
		'LabelOperationFormula
		'
		Me.LabelOperationFormula.AutoSize = True
		Me.LabelOperationFormula.Location = New System.Drawing.Point(181, 208)
		Me.LabelOperationFormula.Name = "LabelOperationFormula"
		Me.LabelOperationFormula.Size = New System.Drawing.Size(57, 13)
		Me.LabelOperationFormula.TabIndex = 21
		Me.LabelOperationFormula.Text = "Measure 1"
		'
		'LabelOperationFormula2
		'
		Me.LabelOperationFormula2.AutoSize = True
		Me.LabelOperationFormula2.Location = New System.Drawing.Point(244, 265)
		Me.LabelOperationFormula2.Name = "LabelOperationFormula2"
		Me.LabelOperationFormula2.Size = New System.Drawing.Size(57, 13)
		Me.LabelOperationFormula2.TabIndex = 24
		Me.LabelOperationFormula2.Text = "Measure 1"
		'
		'NumericUpDownHigh
		'
		Me.NumericUpDownHigh.BorderColor = System.Drawing.Color.FromArgb(CType(CType(177, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(198, Byte), Integer))
		Me.NumericUpDownHigh.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.NumericUpDownHigh.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.NumericUpDownHigh.Calculator.VisualStyle = C1.Win.C1Input.VisualStyle.Office2003
		Me.NumericUpDownHigh.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2003
		Me.NumericUpDownHigh.CustomFormat = "###,###,###,###,###,###,###,###,###,###.####"
		Me.NumericUpDownHigh.DataType = GetType(Double)
		Me.NumericUpDownHigh.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
		Me.NumericUpDownHigh.Location = New System.Drawing.Point(356, 262)
		Me.NumericUpDownHigh.Name = "NumericUpDownHigh"
		Me.NumericUpDownHigh.Size = New System.Drawing.Size(192, 19)
		Me.NumericUpDownHigh.TabIndex = 25
		Me.NumericUpDownHigh.Tag = Nothing
		Me.NumericUpDownHigh.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.NumericUpDownHigh.Value = CType(0, Double)
		Me.NumericUpDownHigh.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.None
		'
		'NumericUpDownLow
		'
		Me.NumericUpDownLow.BorderColor = System.Drawing.Color.FromArgb(CType(CType(177, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(198, Byte), Integer))
		Me.NumericUpDownLow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.NumericUpDownLow.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.NumericUpDownLow.Calculator.VisualStyle = C1.Win.C1Input.VisualStyle.Office2003
		Me.NumericUpDownLow.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2003
		Me.NumericUpDownLow.CustomFormat = "###,###,###,###,###,###,###,###,###,###.####"
		Me.NumericUpDownLow.DataType = GetType(Double)
		Me.NumericUpDownLow.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
		Me.NumericUpDownLow.Location = New System.Drawing.Point(9, 262)
		Me.NumericUpDownLow.Name = "NumericUpDownLow"
		Me.NumericUpDownLow.Size = New System.Drawing.Size(192, 19)
		Me.NumericUpDownLow.TabIndex = 26
		Me.NumericUpDownLow.Tag = Nothing
		Me.NumericUpDownLow.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.NumericUpDownLow.Value = CType(0, Double)
		Me.NumericUpDownLow.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.None
		'
		'TextBoxMathExpression
		'
		Me.TextBoxMathExpression.BackColor = System.Drawing.Color.Khaki
		Me.TextBoxMathExpression.Location = New System.Drawing.Point(184, 168)
		Me.TextBoxMathExpression.Multiline = True
		Me.TextBoxMathExpression.Name = "TextBoxMathExpression"
		Me.TextBoxMathExpression.Size = New System.Drawing.Size(364, 58)
		Me.TextBoxMathExpression.TabIndex = 27
		Me.TextBoxMathExpression.Visible = False
		'
		'ButtonTestExpression
		'
		Me.ButtonTestExpression.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ButtonTestExpression.Enabled = False
		Me.ButtonTestExpression.Location = New System.Drawing.Point(184, 229)
		Me.ButtonTestExpression.Name = "ButtonTestExpression"
		Me.ButtonTestExpression.Size = New System.Drawing.Size(364, 26)
		Me.ButtonTestExpression.TabIndex = 28
		Me.ButtonTestExpression.Text = "Test expression"
		Me.ButtonTestExpression.UseVisualStyleBackColor = False
		Me.ButtonTestExpression.Visible = False
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
		Me.Label1.Location = New System.Drawing.Point(6, 139)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(56, 19)
		Me.Label1.TabIndex = 29
		Me.Label1.Text = "M1 = "
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
		Me.Label2.Location = New System.Drawing.Point(6, 262)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(56, 19)
		Me.Label2.TabIndex = 30
		Me.Label2.Text = "M2 = "
		'
		'DialogMeasureCalculateSimple
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(560, 417)
		Me.Controls.Add(Me.NumericUpDownLow)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.ButtonTestExpression)
		Me.Controls.Add(Me.TextBoxMathExpression)
		Me.Controls.Add(Me.NumericUpDownHigh)
		Me.Controls.Add(Me.LabelOperationFormula2)
		Me.Controls.Add(Me.LabelOperationFormula)
		Me.Controls.Add(Me.NUDSolveOrder)
		Me.Controls.Add(Me.LabelSolveOrder)
		Me.Controls.Add(Me.LabelFormatString)
		Me.Controls.Add(Me.cboFormatString)
		Me.Controls.Add(Me.TextBoxName)
		Me.Controls.Add(Me.LabelMeasureName)
		Me.Controls.Add(Me.ButtonSelectM2)
		Me.Controls.Add(Me.ButtonSelectM1)
		Me.Controls.Add(Me.TextBoxM2)
		Me.Controls.Add(Me.LabelMeasure2)
		Me.Controls.Add(Me.CboOperator)
		Me.Controls.Add(Me.LabelRelation)
		Me.Controls.Add(Me.TextBoxM1)
		Me.Controls.Add(Me.LabelMeasure1)
		Me.Name = "DialogMeasureCalculateSimple"
		Me.Text = "Create Measure"
		Me.Controls.SetChildIndex(Me.LabelMeasure1, 0)
		Me.Controls.SetChildIndex(Me.TextBoxM1, 0)
		Me.Controls.SetChildIndex(Me.LabelRelation, 0)
		Me.Controls.SetChildIndex(Me.CboOperator, 0)
		Me.Controls.SetChildIndex(Me.PanelTop, 0)
		Me.Controls.SetChildIndex(Me.PanelBottom, 0)
		Me.Controls.SetChildIndex(Me.LabelMeasure2, 0)
		Me.Controls.SetChildIndex(Me.TextBoxM2, 0)
		Me.Controls.SetChildIndex(Me.ButtonSelectM1, 0)
		Me.Controls.SetChildIndex(Me.ButtonSelectM2, 0)
		Me.Controls.SetChildIndex(Me.LabelMeasureName, 0)
		Me.Controls.SetChildIndex(Me.TextBoxName, 0)
		Me.Controls.SetChildIndex(Me.cboFormatString, 0)
		Me.Controls.SetChildIndex(Me.LabelFormatString, 0)
		Me.Controls.SetChildIndex(Me.LabelSolveOrder, 0)
		Me.Controls.SetChildIndex(Me.NUDSolveOrder, 0)
		Me.Controls.SetChildIndex(Me.LabelOperationFormula, 0)
		Me.Controls.SetChildIndex(Me.LabelOperationFormula2, 0)
		Me.Controls.SetChildIndex(Me.NumericUpDownHigh, 0)
		Me.Controls.SetChildIndex(Me.TextBoxMathExpression, 0)
		Me.Controls.SetChildIndex(Me.ButtonTestExpression, 0)
		Me.Controls.SetChildIndex(Me.Label1, 0)
		Me.Controls.SetChildIndex(Me.Label2, 0)
		Me.Controls.SetChildIndex(Me.NumericUpDownLow, 0)
		Me.PanelBottom.ResumeLayout(False)
		CType(Me.NUDSolveOrder, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.NumericUpDownHigh, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.NumericUpDownLow, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents LabelMeasure1 As System.Windows.Forms.Label
	Friend WithEvents TextBoxM1 As System.Windows.Forms.TextBox
	Friend WithEvents LabelRelation As System.Windows.Forms.Label
	Friend WithEvents CboOperator As System.Windows.Forms.ComboBox
	Friend WithEvents TextBoxM2 As System.Windows.Forms.TextBox
	Friend WithEvents LabelMeasure2 As System.Windows.Forms.Label
	Friend WithEvents ButtonSelectM1 As System.Windows.Forms.Button
	Friend WithEvents ButtonSelectM2 As System.Windows.Forms.Button
	Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
	Friend WithEvents LabelMeasureName As System.Windows.Forms.Label
	Friend WithEvents NUDSolveOrder As System.Windows.Forms.NumericUpDown
	Friend WithEvents LabelSolveOrder As System.Windows.Forms.Label
	Friend WithEvents LabelFormatString As System.Windows.Forms.Label
	Friend WithEvents cboFormatString As System.Windows.Forms.ComboBox
	Public WithEvents ImageList16 As System.Windows.Forms.ImageList
	Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
	Friend WithEvents LabelOperationFormula As System.Windows.Forms.Label
	Friend WithEvents LabelOperationFormula2 As System.Windows.Forms.Label
	Friend WithEvents NumericUpDownHigh As C1.Win.C1Input.C1NumericEdit
	Friend WithEvents NumericUpDownLow As C1.Win.C1Input.C1NumericEdit
	Friend WithEvents TextBoxMathExpression As System.Windows.Forms.TextBox
	Friend WithEvents ButtonTestExpression As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
End Namespace
