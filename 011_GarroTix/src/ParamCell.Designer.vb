<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParamCell
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ComboBoxParamValue = New System.Windows.Forms.ComboBox()
        Me.TextBoxParamValue = New System.Windows.Forms.TextBox()
        Me.ButtonParamName = New CubesPlayer.GlassButton()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ComboBoxParamValue, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxParamValue, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonParamName, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(530, 43)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'ComboBoxParamValue
        '
        Me.ComboBoxParamValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxParamValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxParamValue.FormattingEnabled = True
        Me.ComboBoxParamValue.Location = New System.Drawing.Point(103, 11)
        Me.ComboBoxParamValue.Name = "ComboBoxParamValue"
        Me.ComboBoxParamValue.Size = New System.Drawing.Size(424, 21)
        Me.ComboBoxParamValue.TabIndex = 1
        Me.ComboBoxParamValue.Visible = False
        '
        'TextBoxParamValue
        '
        Me.TextBoxParamValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxParamValue.BackColor = System.Drawing.Color.White
        Me.TextBoxParamValue.Location = New System.Drawing.Point(3, 46)
        Me.TextBoxParamValue.Name = "TextBoxParamValue"
        Me.TextBoxParamValue.ReadOnly = True
        Me.TextBoxParamValue.Size = New System.Drawing.Size(94, 20)
        Me.TextBoxParamValue.TabIndex = 1
        '
        'ButtonParamName
        '
        Me.ButtonParamName.AutoSize = True
        Me.ButtonParamName.BackColor = System.Drawing.Color.White
        Me.ButtonParamName.CornerRadius = 1
        Me.ButtonParamName.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonParamName.ForeColor = System.Drawing.Color.Black
        Me.ButtonParamName.GlowColor = System.Drawing.Color.Transparent
        Me.ButtonParamName.Location = New System.Drawing.Point(3, 3)
        Me.ButtonParamName.Name = "ButtonParamName"
        Me.ButtonParamName.Size = New System.Drawing.Size(93, 28)
        Me.ButtonParamName.TabIndex = 2
        Me.ButtonParamName.Text = "pname"
        '
        'ParamCell
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ParamCell"
        Me.Size = New System.Drawing.Size(530, 43)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TextBoxParamValue As System.Windows.Forms.TextBox
    Friend WithEvents ComboBoxParamValue As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonParamName As CubesPlayer.GlassButton

End Class
