Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectFormat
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
        Me.components = New System.ComponentModel.Container()
        Me.LabelMeasureCaption = New System.Windows.Forms.Label()
        Me.ButtonResetToDefault = New System.Windows.Forms.Button()
        Me.TextBoxFormatString = New System.Windows.Forms.ComboBox()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.LabelMeasure = New System.Windows.Forms.Label()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 396, 50)
        Me.PanelTop.Size = New System.Drawing.Size(396, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 231)
        Me.PanelBottom.Size = New System.Drawing.Size(396, 40)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(299, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(200, 7)
        '
        'LabelMeasureCaption
        '
        Me.LabelMeasureCaption.Location = New System.Drawing.Point(67, 97)
        Me.LabelMeasureCaption.Name = "LabelMeasureCaption"
        Me.LabelMeasureCaption.Size = New System.Drawing.Size(156, 16)
        Me.LabelMeasureCaption.TabIndex = 57
        Me.LabelMeasureCaption.Text = "measure.name"
        '
        'ButtonResetToDefault
        '
        Me.ButtonResetToDefault.Location = New System.Drawing.Point(70, 190)
        Me.ButtonResetToDefault.Name = "ButtonResetToDefault"
        Me.ButtonResetToDefault.Size = New System.Drawing.Size(197, 23)
        Me.ButtonResetToDefault.TabIndex = 60
        Me.ButtonResetToDefault.Text = "Reset to default"
        Me.ButtonResetToDefault.UseVisualStyleBackColor = True
        '
        'TextBoxFormatString
        '
        Me.TextBoxFormatString.FormattingEnabled = True
        Me.TextBoxFormatString.Location = New System.Drawing.Point(70, 142)
        Me.TextBoxFormatString.Name = "TextBoxFormatString"
        Me.TextBoxFormatString.Size = New System.Drawing.Size(197, 21)
        Me.TextBoxFormatString.TabIndex = 61
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'LabelMeasure
        '
        Me.LabelMeasure.Location = New System.Drawing.Point(12, 67)
        Me.LabelMeasure.Name = "LabelMeasure"
        Me.LabelMeasure.Size = New System.Drawing.Size(186, 16)
        Me.LabelMeasure.TabIndex = 62
        Me.LabelMeasure.Text = "Measure"
        '
        'FrmSelectFormat
        '
        Me.AcceptButton = Me.ButtonOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(396, 271)
        Me.Controls.Add(Me.LabelMeasure)
        Me.Controls.Add(Me.TextBoxFormatString)
        Me.Controls.Add(Me.ButtonResetToDefault)
        Me.Controls.Add(Me.LabelMeasureCaption)
        Me.Name = "FrmSelectFormat"
        Me.Text = "Select"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelMeasureCaption, 0)
        Me.Controls.SetChildIndex(Me.ButtonResetToDefault, 0)
        Me.Controls.SetChildIndex(Me.TextBoxFormatString, 0)
        Me.Controls.SetChildIndex(Me.LabelMeasure, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelMeasureCaption As System.Windows.Forms.Label
    Friend WithEvents ButtonResetToDefault As System.Windows.Forms.Button
    Friend WithEvents TextBoxFormatString As System.Windows.Forms.ComboBox
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents LabelMeasure As System.Windows.Forms.Label
End Class
End Namespace
