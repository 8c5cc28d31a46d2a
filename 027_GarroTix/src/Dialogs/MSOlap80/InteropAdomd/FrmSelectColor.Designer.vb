Imports GarroTix.Controls
Imports GarroTix.Controls.ControlBase

Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectColor
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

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
        Me.components = New System.ComponentModel.Container()
        Me.LabelMeasureCaption = New System.Windows.Forms.Label()
        Me.ButtonSelectForeColor = New System.Windows.Forms.Button()
        Me.TextBoxCondition = New System.Windows.Forms.ComboBox()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.TextBoxConditionElement = New System.Windows.Forms.TextBox()
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog()
        Me.TextBoxSelectedColor = New System.Windows.Forms.TextBox()
        Me.ButtonSelectBackColor = New System.Windows.Forms.Button()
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
        Me.LabelMeasureCaption.Location = New System.Drawing.Point(12, 72)
        Me.LabelMeasureCaption.Name = "LabelMeasureCaption"
        Me.LabelMeasureCaption.Size = New System.Drawing.Size(156, 16)
        Me.LabelMeasureCaption.TabIndex = 57
        Me.LabelMeasureCaption.Text = "measure.name"
        '
        'ButtonSelectForeColor
        '
        Me.ButtonSelectForeColor.Location = New System.Drawing.Point(70, 182)
        Me.ButtonSelectForeColor.Name = "ButtonSelectForeColor"
        Me.ButtonSelectForeColor.Size = New System.Drawing.Size(140, 23)
        Me.ButtonSelectForeColor.TabIndex = 60
        Me.ButtonSelectForeColor.Text = "Select fore color"
        Me.ButtonSelectForeColor.UseVisualStyleBackColor = True
        '
        'TextBoxCondition
        '
        Me.TextBoxCondition.FormattingEnabled = True
        Me.TextBoxCondition.Location = New System.Drawing.Point(70, 94)
        Me.TextBoxCondition.Name = "TextBoxCondition"
        Me.TextBoxCondition.Size = New System.Drawing.Size(140, 21)
        Me.TextBoxCondition.TabIndex = 61
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'TextBoxConditionElement
        '
        Me.TextBoxConditionElement.Location = New System.Drawing.Point(230, 94)
        Me.TextBoxConditionElement.Name = "TextBoxConditionElement"
        Me.TextBoxConditionElement.Size = New System.Drawing.Size(140, 21)
        Me.TextBoxConditionElement.TabIndex = 63
        Me.TextBoxConditionElement.WordWrap = False
        '
        'TextBoxSelectedColor
        '
        Me.TextBoxSelectedColor.Location = New System.Drawing.Point(148, 141)
        Me.TextBoxSelectedColor.Name = "TextBoxSelectedColor"
        Me.TextBoxSelectedColor.Size = New System.Drawing.Size(140, 21)
        Me.TextBoxSelectedColor.TabIndex = 64
        Me.TextBoxSelectedColor.WordWrap = False
        '
        'ButtonSelectBackColor
        '
        Me.ButtonSelectBackColor.Location = New System.Drawing.Point(230, 182)
        Me.ButtonSelectBackColor.Name = "ButtonSelectBackColor"
        Me.ButtonSelectBackColor.Size = New System.Drawing.Size(140, 23)
        Me.ButtonSelectBackColor.TabIndex = 65
        Me.ButtonSelectBackColor.Text = "Select back color"
        Me.ButtonSelectBackColor.UseVisualStyleBackColor = True
        '
        'FrmSelectColor
        '
        Me.AcceptButton = Me.ButtonOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(396, 271)
        Me.Controls.Add(Me.ButtonSelectBackColor)
        Me.Controls.Add(Me.TextBoxSelectedColor)
        Me.Controls.Add(Me.TextBoxConditionElement)
        Me.Controls.Add(Me.TextBoxCondition)
        Me.Controls.Add(Me.ButtonSelectForeColor)
        Me.Controls.Add(Me.LabelMeasureCaption)
        Me.Name = "FrmSelectColor"
        Me.Text = "Select"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelMeasureCaption, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectForeColor, 0)
        Me.Controls.SetChildIndex(Me.TextBoxCondition, 0)
        Me.Controls.SetChildIndex(Me.TextBoxConditionElement, 0)
        Me.Controls.SetChildIndex(Me.TextBoxSelectedColor, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectBackColor, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelMeasureCaption As System.Windows.Forms.Label
    Friend WithEvents ButtonSelectForeColor As System.Windows.Forms.Button
    Friend WithEvents TextBoxCondition As System.Windows.Forms.ComboBox
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents TextBoxConditionElement As System.Windows.Forms.TextBox
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents TextBoxSelectedColor As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSelectBackColor As System.Windows.Forms.Button
End Class
End Namespace
