Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogRangeGroup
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
        Me.components = New System.ComponentModel.Container
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.C1MinimumValue = New C1.Win.C1Input.C1NumericEdit
        Me.LabelMinValue = New System.Windows.Forms.Label
        Me.C1MaximumValue = New C1.Win.C1Input.C1NumericEdit
        Me.LabelMaxValue = New System.Windows.Forms.Label
        Me.GBMaxStyle = New System.Windows.Forms.GroupBox
        Me.ButtonSelectBorderColor = New System.Windows.Forms.Label
        Me.LabelPreviewMinimumHeader = New System.Windows.Forms.Label
        Me.TextBoxMinimumBorderColorHeader = New System.Windows.Forms.TextBox
        Me.LabelMinBorderColor = New System.Windows.Forms.Label
        Me.ButtonSelectForeColor = New System.Windows.Forms.Label
        Me.ButtonSelectBackColor = New System.Windows.Forms.Label
        Me.ButtonSelectFont = New System.Windows.Forms.Label
        Me.LabelMinPreview = New System.Windows.Forms.Label
        Me.TextBoxMinimumForeColorHeader = New System.Windows.Forms.TextBox
        Me.TextBoxMinimumBackColorHeader = New System.Windows.Forms.TextBox
        Me.TextBoxMinimumFontHeader = New System.Windows.Forms.TextBox
        Me.LabelMinForeColor = New System.Windows.Forms.Label
        Me.LabelMinBackColor = New System.Windows.Forms.Label
        Me.LabelMinFont = New System.Windows.Forms.Label
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog
        Me.DialogSelectFont = New System.Windows.Forms.FontDialog
        Me.PanelBottom.SuspendLayout()
        CType(Me.C1MinimumValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1MaximumValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBMaxStyle.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 367, 30)
        Me.PanelTop.PanelText = "Range Group"
        Me.PanelTop.Size = New System.Drawing.Size(367, 30)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 263)
        Me.PanelBottom.Size = New System.Drawing.Size(367, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(144, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(50, 7)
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
        'C1MinimumValue
        '
        Me.C1MinimumValue.DataType = GetType(Double)
        Me.C1MinimumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.StandardNumber
        Me.C1MinimumValue.Location = New System.Drawing.Point(83, 41)
        Me.C1MinimumValue.Name = "C1MinimumValue"
        Me.C1MinimumValue.Size = New System.Drawing.Size(192, 21)
        Me.C1MinimumValue.TabIndex = 42
        Me.C1MinimumValue.Tag = Nothing
        Me.C1MinimumValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1MinimumValue.Value = 0
        Me.C1MinimumValue.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'LabelMinValue
        '
        Me.LabelMinValue.AutoSize = True
        Me.LabelMinValue.Location = New System.Drawing.Point(17, 45)
        Me.LabelMinValue.Name = "LabelMinValue"
        Me.LabelMinValue.Size = New System.Drawing.Size(31, 13)
        Me.LabelMinValue.TabIndex = 41
        Me.LabelMinValue.Text = "From"
        '
        'C1MaximumValue
        '
        Me.C1MaximumValue.DataType = GetType(Double)
        Me.C1MaximumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.StandardNumber
        Me.C1MaximumValue.Location = New System.Drawing.Point(83, 68)
        Me.C1MaximumValue.Name = "C1MaximumValue"
        Me.C1MaximumValue.Size = New System.Drawing.Size(192, 21)
        Me.C1MaximumValue.TabIndex = 44
        Me.C1MaximumValue.Tag = Nothing
        Me.C1MaximumValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1MaximumValue.Value = 0
        Me.C1MaximumValue.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'LabelMaxValue
        '
        Me.LabelMaxValue.AutoSize = True
        Me.LabelMaxValue.Location = New System.Drawing.Point(17, 72)
        Me.LabelMaxValue.Name = "LabelMaxValue"
        Me.LabelMaxValue.Size = New System.Drawing.Size(19, 13)
        Me.LabelMaxValue.TabIndex = 43
        Me.LabelMaxValue.Text = "To"
        '
        'GBMaxStyle
        '
        Me.GBMaxStyle.Controls.Add(Me.ButtonSelectBorderColor)
        Me.GBMaxStyle.Controls.Add(Me.LabelPreviewMinimumHeader)
        Me.GBMaxStyle.Controls.Add(Me.TextBoxMinimumBorderColorHeader)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinBorderColor)
        Me.GBMaxStyle.Controls.Add(Me.ButtonSelectForeColor)
        Me.GBMaxStyle.Controls.Add(Me.ButtonSelectBackColor)
        Me.GBMaxStyle.Controls.Add(Me.ButtonSelectFont)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinPreview)
        Me.GBMaxStyle.Controls.Add(Me.TextBoxMinimumForeColorHeader)
        Me.GBMaxStyle.Controls.Add(Me.TextBoxMinimumBackColorHeader)
        Me.GBMaxStyle.Controls.Add(Me.TextBoxMinimumFontHeader)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinForeColor)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinBackColor)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinFont)
        Me.GBMaxStyle.Location = New System.Drawing.Point(13, 95)
        Me.GBMaxStyle.Name = "GBMaxStyle"
        Me.GBMaxStyle.Size = New System.Drawing.Size(280, 149)
        Me.GBMaxStyle.TabIndex = 45
        Me.GBMaxStyle.TabStop = False
        Me.GBMaxStyle.Text = "Style"
        '
        'ButtonSelectBorderColor
        '
        Me.ButtonSelectBorderColor.AutoSize = True
        Me.ButtonSelectBorderColor.BackColor = System.Drawing.Color.Transparent
        Me.ButtonSelectBorderColor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonSelectBorderColor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ButtonSelectBorderColor.ForeColor = System.Drawing.Color.Black
        Me.ButtonSelectBorderColor.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonSelectBorderColor.Location = New System.Drawing.Point(174, 97)
        Me.ButtonSelectBorderColor.Name = "ButtonSelectBorderColor"
        Me.ButtonSelectBorderColor.Size = New System.Drawing.Size(51, 13)
        Me.ButtonSelectBorderColor.TabIndex = 83
        Me.ButtonSelectBorderColor.Text = "Select..."
        Me.ButtonSelectBorderColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelPreviewMinimumHeader
        '
        Me.LabelPreviewMinimumHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LabelPreviewMinimumHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelPreviewMinimumHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelPreviewMinimumHeader.Location = New System.Drawing.Point(77, 124)
        Me.LabelPreviewMinimumHeader.Name = "LabelPreviewMinimumHeader"
        Me.LabelPreviewMinimumHeader.Size = New System.Drawing.Size(176, 20)
        Me.LabelPreviewMinimumHeader.TabIndex = 82
        Me.LabelPreviewMinimumHeader.Text = "12345"
        Me.LabelPreviewMinimumHeader.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBoxMinimumBorderColorHeader
        '
        Me.TextBoxMinimumBorderColorHeader.BackColor = System.Drawing.SystemColors.ControlDark
        Me.TextBoxMinimumBorderColorHeader.Location = New System.Drawing.Point(77, 97)
        Me.TextBoxMinimumBorderColorHeader.Name = "TextBoxMinimumBorderColorHeader"
        Me.TextBoxMinimumBorderColorHeader.ReadOnly = True
        Me.TextBoxMinimumBorderColorHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMinimumBorderColorHeader.TabIndex = 79
        '
        'LabelMinBorderColor
        '
        Me.LabelMinBorderColor.Location = New System.Drawing.Point(4, 97)
        Me.LabelMinBorderColor.Name = "LabelMinBorderColor"
        Me.LabelMinBorderColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinBorderColor.TabIndex = 78
        Me.LabelMinBorderColor.Text = "BorderColor"
        Me.LabelMinBorderColor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonSelectForeColor
        '
        Me.ButtonSelectForeColor.AutoSize = True
        Me.ButtonSelectForeColor.BackColor = System.Drawing.Color.Transparent
        Me.ButtonSelectForeColor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonSelectForeColor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ButtonSelectForeColor.ForeColor = System.Drawing.Color.Black
        Me.ButtonSelectForeColor.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonSelectForeColor.Location = New System.Drawing.Point(173, 72)
        Me.ButtonSelectForeColor.Name = "ButtonSelectForeColor"
        Me.ButtonSelectForeColor.Size = New System.Drawing.Size(51, 13)
        Me.ButtonSelectForeColor.TabIndex = 77
        Me.ButtonSelectForeColor.Text = "Select..."
        Me.ButtonSelectForeColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonSelectBackColor
        '
        Me.ButtonSelectBackColor.AutoSize = True
        Me.ButtonSelectBackColor.BackColor = System.Drawing.Color.Transparent
        Me.ButtonSelectBackColor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonSelectBackColor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ButtonSelectBackColor.ForeColor = System.Drawing.Color.Black
        Me.ButtonSelectBackColor.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonSelectBackColor.Location = New System.Drawing.Point(173, 48)
        Me.ButtonSelectBackColor.Name = "ButtonSelectBackColor"
        Me.ButtonSelectBackColor.Size = New System.Drawing.Size(51, 13)
        Me.ButtonSelectBackColor.TabIndex = 76
        Me.ButtonSelectBackColor.Text = "Select..."
        Me.ButtonSelectBackColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonSelectFont
        '
        Me.ButtonSelectFont.AutoSize = True
        Me.ButtonSelectFont.BackColor = System.Drawing.Color.Transparent
        Me.ButtonSelectFont.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonSelectFont.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ButtonSelectFont.ForeColor = System.Drawing.Color.Black
        Me.ButtonSelectFont.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonSelectFont.Location = New System.Drawing.Point(173, 24)
        Me.ButtonSelectFont.Name = "ButtonSelectFont"
        Me.ButtonSelectFont.Size = New System.Drawing.Size(51, 13)
        Me.ButtonSelectFont.TabIndex = 75
        Me.ButtonSelectFont.Text = "Select..."
        Me.ButtonSelectFont.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelMinPreview
        '
        Me.LabelMinPreview.Location = New System.Drawing.Point(4, 127)
        Me.LabelMinPreview.Name = "LabelMinPreview"
        Me.LabelMinPreview.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinPreview.TabIndex = 74
        Me.LabelMinPreview.Text = "Preview"
        '
        'TextBoxMinimumForeColorHeader
        '
        Me.TextBoxMinimumForeColorHeader.BackColor = System.Drawing.SystemColors.ControlText
        Me.TextBoxMinimumForeColorHeader.Location = New System.Drawing.Point(77, 72)
        Me.TextBoxMinimumForeColorHeader.Name = "TextBoxMinimumForeColorHeader"
        Me.TextBoxMinimumForeColorHeader.ReadOnly = True
        Me.TextBoxMinimumForeColorHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMinimumForeColorHeader.TabIndex = 73
        '
        'TextBoxMinimumBackColorHeader
        '
        Me.TextBoxMinimumBackColorHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBoxMinimumBackColorHeader.Location = New System.Drawing.Point(77, 45)
        Me.TextBoxMinimumBackColorHeader.Name = "TextBoxMinimumBackColorHeader"
        Me.TextBoxMinimumBackColorHeader.ReadOnly = True
        Me.TextBoxMinimumBackColorHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMinimumBackColorHeader.TabIndex = 72
        '
        'TextBoxMinimumFontHeader
        '
        Me.TextBoxMinimumFontHeader.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TextBoxMinimumFontHeader.Location = New System.Drawing.Point(77, 19)
        Me.TextBoxMinimumFontHeader.Name = "TextBoxMinimumFontHeader"
        Me.TextBoxMinimumFontHeader.ReadOnly = True
        Me.TextBoxMinimumFontHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMinimumFontHeader.TabIndex = 71
        Me.TextBoxMinimumFontHeader.Text = "CubePlayer"
        '
        'LabelMinForeColor
        '
        Me.LabelMinForeColor.Location = New System.Drawing.Point(5, 72)
        Me.LabelMinForeColor.Name = "LabelMinForeColor"
        Me.LabelMinForeColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinForeColor.TabIndex = 70
        Me.LabelMinForeColor.Text = "ForeColor"
        '
        'LabelMinBackColor
        '
        Me.LabelMinBackColor.Location = New System.Drawing.Point(5, 48)
        Me.LabelMinBackColor.Name = "LabelMinBackColor"
        Me.LabelMinBackColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinBackColor.TabIndex = 69
        Me.LabelMinBackColor.Text = "BackColor"
        '
        'LabelMinFont
        '
        Me.LabelMinFont.Location = New System.Drawing.Point(5, 24)
        Me.LabelMinFont.Name = "LabelMinFont"
        Me.LabelMinFont.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinFont.TabIndex = 68
        Me.LabelMinFont.Text = "Font"
        '
        'DialogSelectColor
        '
        '
        'DialogSelectFont
        '
        '
        'DialogRangeGroup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(367, 303)
        Me.Controls.Add(Me.GBMaxStyle)
        Me.Controls.Add(Me.C1MaximumValue)
        Me.Controls.Add(Me.LabelMaxValue)
        Me.Controls.Add(Me.C1MinimumValue)
        Me.Controls.Add(Me.LabelMinValue)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "DialogRangeGroup"
        Me.Text = "Range Group"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelMinValue, 0)
        Me.Controls.SetChildIndex(Me.C1MinimumValue, 0)
        Me.Controls.SetChildIndex(Me.LabelMaxValue, 0)
        Me.Controls.SetChildIndex(Me.C1MaximumValue, 0)
        Me.Controls.SetChildIndex(Me.GBMaxStyle, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.C1MinimumValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1MaximumValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBMaxStyle.ResumeLayout(False)
        Me.GBMaxStyle.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents C1MinimumValue As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents LabelMinValue As System.Windows.Forms.Label
    Friend WithEvents C1MaximumValue As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents LabelMaxValue As System.Windows.Forms.Label
    Friend WithEvents GBMaxStyle As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonSelectBorderColor As System.Windows.Forms.Label
    Friend WithEvents LabelPreviewMinimumHeader As System.Windows.Forms.Label
    Friend WithEvents TextBoxMinimumBorderColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents LabelMinBorderColor As System.Windows.Forms.Label
    Friend WithEvents ButtonSelectForeColor As System.Windows.Forms.Label
    Friend WithEvents ButtonSelectBackColor As System.Windows.Forms.Label
    Friend WithEvents ButtonSelectFont As System.Windows.Forms.Label
    Friend WithEvents LabelMinPreview As System.Windows.Forms.Label
    Friend WithEvents TextBoxMinimumForeColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMinimumBackColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMinimumFontHeader As System.Windows.Forms.TextBox
    Friend WithEvents LabelMinForeColor As System.Windows.Forms.Label
    Friend WithEvents LabelMinBackColor As System.Windows.Forms.Label
    Friend WithEvents LabelMinFont As System.Windows.Forms.Label
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog

End Class
End Namespace
