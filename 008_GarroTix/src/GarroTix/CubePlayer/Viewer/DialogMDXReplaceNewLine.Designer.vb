Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogMDXReplaceNewLine
   Inherits C1.Win.C1Ribbon.C1RibbonForm

   'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
   <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing AndAlso components IsNot Nothing Then
         components.Dispose()
      End If
      MyBase.Dispose(disposing)
   End Sub

   'Wird vom Windows Form-Designer benötigt.
   Private components As System.ComponentModel.IContainer

   'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
   'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
   'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
   <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
      Me.cmdOk = New System.Windows.Forms.Button
      Me.cmdCancel = New System.Windows.Forms.Button
      Me.GroupBox1 = New System.Windows.Forms.GroupBox
      Me.RadioButtonVBLF = New System.Windows.Forms.RadioButton
      Me.RadioButtonVBCRLF = New System.Windows.Forms.RadioButton
      Me.RadioButtonFreeEntry = New System.Windows.Forms.RadioButton
      Me.TextBoxTextToInsert = New System.Windows.Forms.TextBox
      Me.Label2 = New System.Windows.Forms.Label
      Me.Label3 = New System.Windows.Forms.Label
      Me.Label1 = New System.Windows.Forms.Label
      Me.txtLineEnd = New System.Windows.Forms.TextBox
      Me.txtLineStart = New System.Windows.Forms.TextBox
      Me.GroupBox1.SuspendLayout()
      Me.SuspendLayout()
      '
      'cmdOk
      '
      Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdOk.Enabled = False
      Me.cmdOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
      Me.cmdOk.Location = New System.Drawing.Point(225, 206)
      Me.cmdOk.Name = "cmdOk"
      Me.cmdOk.Size = New System.Drawing.Size(88, 26)
      Me.cmdOk.TabIndex = 2
      Me.cmdOk.Text = "Accept"
      Me.cmdOk.UseVisualStyleBackColor = True
      '
      'cmdCancel
      '
      Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
      Me.cmdCancel.Location = New System.Drawing.Point(319, 206)
      Me.cmdCancel.Name = "cmdCancel"
      Me.cmdCancel.Size = New System.Drawing.Size(88, 26)
      Me.cmdCancel.TabIndex = 3
      Me.cmdCancel.Text = "Cancel"
      Me.cmdCancel.UseVisualStyleBackColor = True
      '
      'GroupBox1
      '
      Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                  Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
      Me.GroupBox1.BackColor = System.Drawing.Color.White
      Me.GroupBox1.Controls.Add(Me.RadioButtonVBLF)
      Me.GroupBox1.Controls.Add(Me.RadioButtonVBCRLF)
      Me.GroupBox1.Controls.Add(Me.RadioButtonFreeEntry)
      Me.GroupBox1.Controls.Add(Me.TextBoxTextToInsert)
      Me.GroupBox1.Controls.Add(Me.Label2)
      Me.GroupBox1.Controls.Add(Me.Label3)
      Me.GroupBox1.Controls.Add(Me.Label1)
      Me.GroupBox1.Controls.Add(Me.txtLineEnd)
      Me.GroupBox1.Controls.Add(Me.txtLineStart)
      Me.GroupBox1.Location = New System.Drawing.Point(6, 4)
      Me.GroupBox1.Name = "GroupBox1"
      Me.GroupBox1.Size = New System.Drawing.Size(401, 190)
      Me.GroupBox1.TabIndex = 4
      Me.GroupBox1.TabStop = False
      '
      'RadioButtonVBLF
      '
      Me.RadioButtonVBLF.Checked = True
      Me.RadioButtonVBLF.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.RadioButtonVBLF.Location = New System.Drawing.Point(123, 140)
      Me.RadioButtonVBLF.Name = "RadioButtonVBLF"
      Me.RadioButtonVBLF.Size = New System.Drawing.Size(256, 16)
      Me.RadioButtonVBLF.TabIndex = 21
      Me.RadioButtonVBLF.TabStop = True
      Me.RadioButtonVBLF.Text = "begin with"
      '
      'RadioButtonVBCRLF
      '
      Me.RadioButtonVBCRLF.Checked = True
      Me.RadioButtonVBCRLF.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.RadioButtonVBCRLF.Location = New System.Drawing.Point(123, 118)
      Me.RadioButtonVBCRLF.Name = "RadioButtonVBCRLF"
      Me.RadioButtonVBCRLF.Size = New System.Drawing.Size(256, 16)
      Me.RadioButtonVBCRLF.TabIndex = 20
      Me.RadioButtonVBCRLF.TabStop = True
      Me.RadioButtonVBCRLF.Text = "begin with"
      '
      'RadioButtonFreeEntry
      '
      Me.RadioButtonFreeEntry.Checked = True
      Me.RadioButtonFreeEntry.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.RadioButtonFreeEntry.Location = New System.Drawing.Point(123, 96)
      Me.RadioButtonFreeEntry.Name = "RadioButtonFreeEntry"
      Me.RadioButtonFreeEntry.Size = New System.Drawing.Size(256, 16)
      Me.RadioButtonFreeEntry.TabIndex = 19
      Me.RadioButtonFreeEntry.TabStop = True
      Me.RadioButtonFreeEntry.Text = "begin with"
      '
      'TextBoxTextToInsert
      '
      Me.TextBoxTextToInsert.BackColor = System.Drawing.Color.FloralWhite
      Me.TextBoxTextToInsert.Location = New System.Drawing.Point(123, 54)
      Me.TextBoxTextToInsert.Name = "TextBoxTextToInsert"
      Me.TextBoxTextToInsert.Size = New System.Drawing.Size(140, 21)
      Me.TextBoxTextToInsert.TabIndex = 18
      '
      'Label2
      '
      Me.Label2.AutoSize = True
      Me.Label2.Location = New System.Drawing.Point(17, 17)
      Me.Label2.Name = "Label2"
      Me.Label2.Size = New System.Drawing.Size(290, 13)
      Me.Label2.TabIndex = 17
      Me.Label2.Text = "Insert New Line between left and right group of characters"
      '
      'Label3
      '
      Me.Label3.AutoSize = True
      Me.Label3.Location = New System.Drawing.Point(292, 62)
      Me.Label3.Name = "Label3"
      Me.Label3.Size = New System.Drawing.Size(15, 13)
      Me.Label3.TabIndex = 16
      Me.Label3.Text = "+"
      '
      'Label1
      '
      Me.Label1.AutoSize = True
      Me.Label1.Location = New System.Drawing.Point(77, 62)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(15, 13)
      Me.Label1.TabIndex = 14
      Me.Label1.Text = "+"
      '
      'txtLineEnd
      '
      Me.txtLineEnd.BackColor = System.Drawing.Color.AntiqueWhite
      Me.txtLineEnd.Location = New System.Drawing.Point(322, 54)
      Me.txtLineEnd.Name = "txtLineEnd"
      Me.txtLineEnd.Size = New System.Drawing.Size(44, 21)
      Me.txtLineEnd.TabIndex = 12
      Me.txtLineEnd.Text = ",["
      '
      'txtLineStart
      '
      Me.txtLineStart.BackColor = System.Drawing.Color.LightGoldenrodYellow
      Me.txtLineStart.Location = New System.Drawing.Point(20, 54)
      Me.txtLineStart.Name = "txtLineStart"
      Me.txtLineStart.Size = New System.Drawing.Size(42, 21)
      Me.txtLineStart.TabIndex = 11
      Me.txtLineStart.Text = "]"
      '
      'DialogMDXReplaceNewLine
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.BackColor = System.Drawing.Color.White
      Me.ClientSize = New System.Drawing.Size(418, 239)
      Me.ControlBox = False
      Me.Controls.Add(Me.GroupBox1)
      Me.Controls.Add(Me.cmdCancel)
      Me.Controls.Add(Me.cmdOk)
      Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
      Me.Name = "DialogMDXReplaceNewLine"
      Me.ShowInTaskbar = False
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "Format"
      Me.GroupBox1.ResumeLayout(False)
      Me.GroupBox1.PerformLayout()
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents cmdOk As System.Windows.Forms.Button
   Friend WithEvents cmdCancel As System.Windows.Forms.Button
   Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
   Friend WithEvents txtLineStart As System.Windows.Forms.TextBox
   Friend WithEvents txtLineEnd As System.Windows.Forms.TextBox
   Friend WithEvents Label2 As System.Windows.Forms.Label
   Friend WithEvents Label3 As System.Windows.Forms.Label
   Friend WithEvents Label1 As System.Windows.Forms.Label
   Friend WithEvents TextBoxTextToInsert As System.Windows.Forms.TextBox
   Friend WithEvents RadioButtonVBLF As System.Windows.Forms.RadioButton
   Friend WithEvents RadioButtonVBCRLF As System.Windows.Forms.RadioButton
   Friend WithEvents RadioButtonFreeEntry As System.Windows.Forms.RadioButton
End Class
End Namespace
