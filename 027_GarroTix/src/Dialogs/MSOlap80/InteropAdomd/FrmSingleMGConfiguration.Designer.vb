Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSingleMGConfiguration
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LabelMeasureCaption = New System.Windows.Forms.Label()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog()
        Me.TextBoxSelectedColor = New System.Windows.Forms.TextBox()
        Me.ButtonSelectBackColor = New System.Windows.Forms.Button()
        Me.RadioButtonBar = New System.Windows.Forms.RadioButton()
        Me.RadioButtonLine = New System.Windows.Forms.RadioButton()
        Me.RadioButtonPin = New System.Windows.Forms.RadioButton()
        Me.ChkPinRelativeSize = New System.Windows.Forms.CheckBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkMinMaxDots = New System.Windows.Forms.CheckBox()
        Me.chkExceptions = New System.Windows.Forms.CheckBox()
        Me.chkRedish = New System.Windows.Forms.CheckBox()
        Me.ChkSrafure3 = New System.Windows.Forms.CheckBox()
        Me.ChkSrafure2 = New System.Windows.Forms.CheckBox()
        Me.ChkSrafure1 = New System.Windows.Forms.CheckBox()
        Me.ChkSrafure = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.ChkBackground = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkOutline = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.chkSpread = New System.Windows.Forms.CheckBox()
        Me.chkInverted = New System.Windows.Forms.CheckBox()
        Me.chkStacked = New System.Windows.Forms.CheckBox()
        Me.ButtonMin = New System.Windows.Forms.Button()
        Me.TextBoxMin = New System.Windows.Forms.TextBox()
        Me.ButtonMax = New System.Windows.Forms.Button()
        Me.TextBoxMax = New System.Windows.Forms.TextBox()
        Me.ListPinShape = New System.Windows.Forms.ComboBox()
        Me.LabelPinShape = New System.Windows.Forms.Label()
        Me.CheckBoxMinMax = New System.Windows.Forms.CheckBox()
        Me.CheckBoxNegativePointsColor = New System.Windows.Forms.CheckBox()
        Me.ButtonNegativePointsColor = New System.Windows.Forms.Button()
        Me.TextBoxNegativeColor = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.ChkAvg = New System.Windows.Forms.CheckBox()
        Me.ChkMMValues = New System.Windows.Forms.CheckBox()
        Me.ChkXLabels = New System.Windows.Forms.CheckBox()
        Me.ChkYnumbers = New System.Windows.Forms.CheckBox()
        Me.chkYaxis = New System.Windows.Forms.CheckBox()
        Me.chkXaxis = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NumXrotation = New System.Windows.Forms.NumericUpDown()
        Me.LabelRotation = New System.Windows.Forms.Label()
        Me.NumYrotation = New System.Windows.Forms.NumericUpDown()
        Me.NumFontSizeX = New System.Windows.Forms.NumericUpDown()
        Me.LabelFontSize = New System.Windows.Forms.Label()
        Me.NumFontSize = New System.Windows.Forms.NumericUpDown()
        Me.PanelBottom.SuspendLayout()
        CType(Me.NumXrotation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumYrotation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumFontSizeX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 772, 50)
        Me.PanelTop.Size = New System.Drawing.Size(772, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.chkSpread)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 342)
        Me.PanelBottom.Size = New System.Drawing.Size(772, 40)
        Me.PanelBottom.Controls.SetChildIndex(Me.chkSpread, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonOk, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonCancel, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonHelp, 0)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(675, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(576, 7)
        '
        'LabelMeasureCaption
        '
        Me.LabelMeasureCaption.Location = New System.Drawing.Point(12, 57)
        Me.LabelMeasureCaption.Name = "LabelMeasureCaption"
        Me.LabelMeasureCaption.Size = New System.Drawing.Size(156, 16)
        Me.LabelMeasureCaption.TabIndex = 57
        Me.LabelMeasureCaption.Text = "measure.name"
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'TextBoxSelectedColor
        '
        Me.TextBoxSelectedColor.Location = New System.Drawing.Point(15, 185)
        Me.TextBoxSelectedColor.Name = "TextBoxSelectedColor"
        Me.TextBoxSelectedColor.Size = New System.Drawing.Size(140, 21)
        Me.TextBoxSelectedColor.TabIndex = 64
        Me.TextBoxSelectedColor.WordWrap = False
        '
        'ButtonSelectBackColor
        '
        Me.ButtonSelectBackColor.Location = New System.Drawing.Point(15, 152)
        Me.ButtonSelectBackColor.Name = "ButtonSelectBackColor"
        Me.ButtonSelectBackColor.Size = New System.Drawing.Size(140, 23)
        Me.ButtonSelectBackColor.TabIndex = 65
        Me.ButtonSelectBackColor.Text = "Select back color"
        Me.ButtonSelectBackColor.UseVisualStyleBackColor = True
        '
        'RadioButtonBar
        '
        Me.RadioButtonBar.AutoSize = True
        Me.RadioButtonBar.Location = New System.Drawing.Point(15, 76)
        Me.RadioButtonBar.Name = "RadioButtonBar"
        Me.RadioButtonBar.Size = New System.Drawing.Size(100, 17)
        Me.RadioButtonBar.TabIndex = 66
        Me.RadioButtonBar.TabStop = True
        Me.RadioButtonBar.Text = "RadioButtonBar"
        Me.RadioButtonBar.UseVisualStyleBackColor = True
        '
        'RadioButtonLine
        '
        Me.RadioButtonLine.AutoSize = True
        Me.RadioButtonLine.Location = New System.Drawing.Point(15, 99)
        Me.RadioButtonLine.Name = "RadioButtonLine"
        Me.RadioButtonLine.Size = New System.Drawing.Size(90, 17)
        Me.RadioButtonLine.TabIndex = 67
        Me.RadioButtonLine.TabStop = True
        Me.RadioButtonLine.Text = "RadioButton2"
        Me.RadioButtonLine.UseVisualStyleBackColor = True
        '
        'RadioButtonPin
        '
        Me.RadioButtonPin.AutoSize = True
        Me.RadioButtonPin.Location = New System.Drawing.Point(15, 122)
        Me.RadioButtonPin.Name = "RadioButtonPin"
        Me.RadioButtonPin.Size = New System.Drawing.Size(90, 17)
        Me.RadioButtonPin.TabIndex = 68
        Me.RadioButtonPin.TabStop = True
        Me.RadioButtonPin.Text = "RadioButton3"
        Me.RadioButtonPin.UseVisualStyleBackColor = True
        '
        'ChkPinRelativeSize
        '
        Me.ChkPinRelativeSize.Location = New System.Drawing.Point(190, 240)
        Me.ChkPinRelativeSize.Name = "ChkPinRelativeSize"
        Me.ChkPinRelativeSize.Size = New System.Drawing.Size(260, 37)
        Me.ChkPinRelativeSize.TabIndex = 101
        Me.ChkPinRelativeSize.Text = "Pin MG - relative size"
        Me.ChkPinRelativeSize.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label12.Location = New System.Drawing.Point(187, 232)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(256, 2)
        Me.Label12.TabIndex = 100
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label2.Location = New System.Drawing.Point(187, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(256, 2)
        Me.Label2.TabIndex = 99
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkMinMaxDots
        '
        Me.chkMinMaxDots.Location = New System.Drawing.Point(190, 73)
        Me.chkMinMaxDots.Name = "chkMinMaxDots"
        Me.chkMinMaxDots.Size = New System.Drawing.Size(257, 20)
        Me.chkMinMaxDots.TabIndex = 98
        Me.chkMinMaxDots.Text = "Min && max dots"
        Me.chkMinMaxDots.UseVisualStyleBackColor = True
        '
        'chkExceptions
        '
        Me.chkExceptions.Location = New System.Drawing.Point(190, 208)
        Me.chkExceptions.Name = "chkExceptions"
        Me.chkExceptions.Size = New System.Drawing.Size(260, 20)
        Me.chkExceptions.TabIndex = 97
        Me.chkExceptions.Text = "Show exceptions"
        Me.chkExceptions.UseVisualStyleBackColor = True
        '
        'chkRedish
        '
        Me.chkRedish.Location = New System.Drawing.Point(190, 156)
        Me.chkRedish.Name = "chkRedish"
        Me.chkRedish.Size = New System.Drawing.Size(260, 20)
        Me.chkRedish.TabIndex = 96
        Me.chkRedish.Text = "Show negative value in red (single serie only)"
        Me.chkRedish.UseVisualStyleBackColor = True
        '
        'ChkSrafure3
        '
        Me.ChkSrafure3.Location = New System.Drawing.Point(466, 116)
        Me.ChkSrafure3.Name = "ChkSrafure3"
        Me.ChkSrafure3.Size = New System.Drawing.Size(134, 20)
        Me.ChkSrafure3.TabIndex = 109
        Me.ChkSrafure3.Text = "Srafure3"
        Me.ChkSrafure3.UseVisualStyleBackColor = True
        '
        'ChkSrafure2
        '
        Me.ChkSrafure2.Location = New System.Drawing.Point(466, 95)
        Me.ChkSrafure2.Name = "ChkSrafure2"
        Me.ChkSrafure2.Size = New System.Drawing.Size(134, 20)
        Me.ChkSrafure2.TabIndex = 108
        Me.ChkSrafure2.Text = "Srafure2"
        Me.ChkSrafure2.UseVisualStyleBackColor = True
        '
        'ChkSrafure1
        '
        Me.ChkSrafure1.Location = New System.Drawing.Point(615, 115)
        Me.ChkSrafure1.Name = "ChkSrafure1"
        Me.ChkSrafure1.Size = New System.Drawing.Size(134, 20)
        Me.ChkSrafure1.TabIndex = 107
        Me.ChkSrafure1.Text = "Srafure1"
        Me.ChkSrafure1.UseVisualStyleBackColor = True
        '
        'ChkSrafure
        '
        Me.ChkSrafure.Location = New System.Drawing.Point(615, 95)
        Me.ChkSrafure.Name = "ChkSrafure"
        Me.ChkSrafure.Size = New System.Drawing.Size(134, 20)
        Me.ChkSrafure.TabIndex = 106
        Me.ChkSrafure.Text = "Srafure"
        Me.ChkSrafure.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label16.Location = New System.Drawing.Point(463, 140)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(292, 2)
        Me.Label16.TabIndex = 105
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkBackground
        '
        Me.ChkBackground.Location = New System.Drawing.Point(466, 73)
        Me.ChkBackground.Name = "ChkBackground"
        Me.ChkBackground.Size = New System.Drawing.Size(143, 20)
        Me.ChkBackground.TabIndex = 104
        Me.ChkBackground.Text = "Background white"
        Me.ChkBackground.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label5.Location = New System.Drawing.Point(463, 68)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(292, 2)
        Me.Label5.TabIndex = 103
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkOutline
        '
        Me.chkOutline.Location = New System.Drawing.Point(615, 73)
        Me.chkOutline.Name = "chkOutline"
        Me.chkOutline.Size = New System.Drawing.Size(134, 20)
        Me.chkOutline.TabIndex = 102
        Me.chkOutline.Text = "Outline"
        Me.chkOutline.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label15.Location = New System.Drawing.Point(187, 329)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(256, 2)
        Me.Label15.TabIndex = 114
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkSpread
        '
        Me.chkSpread.Enabled = False
        Me.chkSpread.Location = New System.Drawing.Point(190, 10)
        Me.chkSpread.Name = "chkSpread"
        Me.chkSpread.Size = New System.Drawing.Size(219, 20)
        Me.chkSpread.TabIndex = 112
        Me.chkSpread.Text = "Spread (100%)"
        Me.chkSpread.UseVisualStyleBackColor = True
        Me.chkSpread.Visible = False
        '
        'chkInverted
        '
        Me.chkInverted.Location = New System.Drawing.Point(615, 146)
        Me.chkInverted.Name = "chkInverted"
        Me.chkInverted.Size = New System.Drawing.Size(145, 20)
        Me.chkInverted.TabIndex = 111
        Me.chkInverted.Text = "Inverted"
        Me.chkInverted.UseVisualStyleBackColor = True
        '
        'chkStacked
        '
        Me.chkStacked.Location = New System.Drawing.Point(466, 148)
        Me.chkStacked.Name = "chkStacked"
        Me.chkStacked.Size = New System.Drawing.Size(136, 20)
        Me.chkStacked.TabIndex = 110
        Me.chkStacked.Text = "Stacked"
        Me.chkStacked.UseVisualStyleBackColor = True
        '
        'ButtonMin
        '
        Me.ButtonMin.Location = New System.Drawing.Point(309, 119)
        Me.ButtonMin.Name = "ButtonMin"
        Me.ButtonMin.Size = New System.Drawing.Size(56, 23)
        Me.ButtonMin.TabIndex = 116
        Me.ButtonMin.Text = "MIN"
        Me.ButtonMin.UseVisualStyleBackColor = True
        '
        'TextBoxMin
        '
        Me.TextBoxMin.Location = New System.Drawing.Point(371, 120)
        Me.TextBoxMin.Name = "TextBoxMin"
        Me.TextBoxMin.Size = New System.Drawing.Size(24, 21)
        Me.TextBoxMin.TabIndex = 115
        Me.TextBoxMin.WordWrap = False
        '
        'ButtonMax
        '
        Me.ButtonMax.Location = New System.Drawing.Point(309, 93)
        Me.ButtonMax.Name = "ButtonMax"
        Me.ButtonMax.Size = New System.Drawing.Size(56, 23)
        Me.ButtonMax.TabIndex = 119
        Me.ButtonMax.Text = "MAX"
        Me.ButtonMax.UseVisualStyleBackColor = True
        '
        'TextBoxMax
        '
        Me.TextBoxMax.Location = New System.Drawing.Point(371, 93)
        Me.TextBoxMax.Name = "TextBoxMax"
        Me.TextBoxMax.Size = New System.Drawing.Size(24, 21)
        Me.TextBoxMax.TabIndex = 118
        Me.TextBoxMax.WordWrap = False
        '
        'ListPinShape
        '
        Me.ListPinShape.FormattingEnabled = True
        Me.ListPinShape.Location = New System.Drawing.Point(190, 301)
        Me.ListPinShape.Name = "ListPinShape"
        Me.ListPinShape.Size = New System.Drawing.Size(127, 21)
        Me.ListPinShape.TabIndex = 120
        '
        'LabelPinShape
        '
        Me.LabelPinShape.Location = New System.Drawing.Point(187, 282)
        Me.LabelPinShape.Name = "LabelPinShape"
        Me.LabelPinShape.Size = New System.Drawing.Size(156, 16)
        Me.LabelPinShape.TabIndex = 121
        Me.LabelPinShape.Text = "pin shape"
        '
        'CheckBoxMinMax
        '
        Me.CheckBoxMinMax.Location = New System.Drawing.Point(212, 95)
        Me.CheckBoxMinMax.Name = "CheckBoxMinMax"
        Me.CheckBoxMinMax.Size = New System.Drawing.Size(76, 20)
        Me.CheckBoxMinMax.TabIndex = 122
        Me.CheckBoxMinMax.Text = "Min- max color"
        Me.CheckBoxMinMax.UseVisualStyleBackColor = True
        '
        'CheckBoxNegativePointsColor
        '
        Me.CheckBoxNegativePointsColor.Location = New System.Drawing.Point(212, 180)
        Me.CheckBoxNegativePointsColor.Name = "CheckBoxNegativePointsColor"
        Me.CheckBoxNegativePointsColor.Size = New System.Drawing.Size(76, 20)
        Me.CheckBoxNegativePointsColor.TabIndex = 125
        Me.CheckBoxNegativePointsColor.Text = "color"
        Me.CheckBoxNegativePointsColor.UseVisualStyleBackColor = True
        '
        'ButtonNegativePointsColor
        '
        Me.ButtonNegativePointsColor.Location = New System.Drawing.Point(309, 179)
        Me.ButtonNegativePointsColor.Name = "ButtonNegativePointsColor"
        Me.ButtonNegativePointsColor.Size = New System.Drawing.Size(56, 23)
        Me.ButtonNegativePointsColor.TabIndex = 124
        Me.ButtonNegativePointsColor.Text = "..."
        Me.ButtonNegativePointsColor.UseVisualStyleBackColor = True
        '
        'TextBoxNegativeColor
        '
        Me.TextBoxNegativeColor.Location = New System.Drawing.Point(371, 179)
        Me.TextBoxNegativeColor.Name = "TextBoxNegativeColor"
        Me.TextBoxNegativeColor.Size = New System.Drawing.Size(24, 21)
        Me.TextBoxNegativeColor.TabIndex = 123
        Me.TextBoxNegativeColor.WordWrap = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label1.Location = New System.Drawing.Point(463, 171)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(292, 2)
        Me.Label1.TabIndex = 126
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label19.Location = New System.Drawing.Point(460, 274)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(292, 2)
        Me.Label19.TabIndex = 133
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkAvg
        '
        Me.ChkAvg.Location = New System.Drawing.Point(615, 282)
        Me.ChkAvg.Name = "ChkAvg"
        Me.ChkAvg.Size = New System.Drawing.Size(151, 17)
        Me.ChkAvg.TabIndex = 132
        Me.ChkAvg.Text = "Avg values"
        Me.ChkAvg.UseVisualStyleBackColor = True
        '
        'ChkMMValues
        '
        Me.ChkMMValues.Location = New System.Drawing.Point(466, 280)
        Me.ChkMMValues.Name = "ChkMMValues"
        Me.ChkMMValues.Size = New System.Drawing.Size(134, 18)
        Me.ChkMMValues.TabIndex = 131
        Me.ChkMMValues.Text = "MinMax values"
        Me.ChkMMValues.UseVisualStyleBackColor = True
        '
        'ChkXLabels
        '
        Me.ChkXLabels.Location = New System.Drawing.Point(466, 198)
        Me.ChkXLabels.Name = "ChkXLabels"
        Me.ChkXLabels.Size = New System.Drawing.Size(124, 18)
        Me.ChkXLabels.TabIndex = 130
        Me.ChkXLabels.Text = "labels"
        Me.ChkXLabels.UseVisualStyleBackColor = True
        '
        'ChkYnumbers
        '
        Me.ChkYnumbers.Location = New System.Drawing.Point(615, 198)
        Me.ChkYnumbers.Name = "ChkYnumbers"
        Me.ChkYnumbers.Size = New System.Drawing.Size(124, 18)
        Me.ChkYnumbers.TabIndex = 129
        Me.ChkYnumbers.Text = "max num"
        Me.ChkYnumbers.UseVisualStyleBackColor = True
        '
        'chkYaxis
        '
        Me.chkYaxis.Location = New System.Drawing.Point(615, 180)
        Me.chkYaxis.Name = "chkYaxis"
        Me.chkYaxis.Size = New System.Drawing.Size(137, 18)
        Me.chkYaxis.TabIndex = 128
        Me.chkYaxis.Text = "Y axis"
        Me.chkYaxis.UseVisualStyleBackColor = True
        '
        'chkXaxis
        '
        Me.chkXaxis.Location = New System.Drawing.Point(466, 178)
        Me.chkXaxis.Name = "chkXaxis"
        Me.chkXaxis.Size = New System.Drawing.Size(136, 18)
        Me.chkXaxis.TabIndex = 127
        Me.chkXaxis.Text = "X axis"
        Me.chkXaxis.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label3.Location = New System.Drawing.Point(460, 302)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(292, 2)
        Me.Label3.TabIndex = 134
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label4.Location = New System.Drawing.Point(187, 151)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(256, 2)
        Me.Label4.TabIndex = 135
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NumXrotation
        '
        Me.NumXrotation.Location = New System.Drawing.Point(466, 243)
        Me.NumXrotation.Maximum = New Decimal(New Integer() {359, 0, 0, 0})
        Me.NumXrotation.Name = "NumXrotation"
        Me.NumXrotation.Size = New System.Drawing.Size(57, 21)
        Me.NumXrotation.TabIndex = 141
        '
        'LabelRotation
        '
        Me.LabelRotation.Location = New System.Drawing.Point(580, 243)
        Me.LabelRotation.Name = "LabelRotation"
        Me.LabelRotation.Size = New System.Drawing.Size(99, 20)
        Me.LabelRotation.TabIndex = 140
        Me.LabelRotation.Text = "Rotation"
        Me.LabelRotation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NumYrotation
        '
        Me.NumYrotation.Location = New System.Drawing.Point(695, 243)
        Me.NumYrotation.Maximum = New Decimal(New Integer() {359, 0, 0, 0})
        Me.NumYrotation.Name = "NumYrotation"
        Me.NumYrotation.Size = New System.Drawing.Size(57, 21)
        Me.NumYrotation.TabIndex = 139
        '
        'NumFontSizeX
        '
        Me.NumFontSizeX.Location = New System.Drawing.Point(466, 219)
        Me.NumFontSizeX.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.NumFontSizeX.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumFontSizeX.Name = "NumFontSizeX"
        Me.NumFontSizeX.Size = New System.Drawing.Size(57, 21)
        Me.NumFontSizeX.TabIndex = 138
        Me.NumFontSizeX.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'LabelFontSize
        '
        Me.LabelFontSize.Location = New System.Drawing.Point(580, 219)
        Me.LabelFontSize.Name = "LabelFontSize"
        Me.LabelFontSize.Size = New System.Drawing.Size(99, 20)
        Me.LabelFontSize.TabIndex = 137
        Me.LabelFontSize.Text = "Font size"
        Me.LabelFontSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NumFontSize
        '
        Me.NumFontSize.Location = New System.Drawing.Point(695, 219)
        Me.NumFontSize.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.NumFontSize.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumFontSize.Name = "NumFontSize"
        Me.NumFontSize.Size = New System.Drawing.Size(57, 21)
        Me.NumFontSize.TabIndex = 136
        Me.NumFontSize.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'FrmSingleMGConfiguration
        '
        Me.AcceptButton = Me.ButtonOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(772, 382)
        Me.Controls.Add(Me.NumXrotation)
        Me.Controls.Add(Me.LabelRotation)
        Me.Controls.Add(Me.NumYrotation)
        Me.Controls.Add(Me.NumFontSizeX)
        Me.Controls.Add(Me.LabelFontSize)
        Me.Controls.Add(Me.NumFontSize)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.ChkAvg)
        Me.Controls.Add(Me.ChkMMValues)
        Me.Controls.Add(Me.ChkXLabels)
        Me.Controls.Add(Me.ChkYnumbers)
        Me.Controls.Add(Me.chkYaxis)
        Me.Controls.Add(Me.chkXaxis)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CheckBoxNegativePointsColor)
        Me.Controls.Add(Me.ButtonNegativePointsColor)
        Me.Controls.Add(Me.TextBoxNegativeColor)
        Me.Controls.Add(Me.CheckBoxMinMax)
        Me.Controls.Add(Me.LabelPinShape)
        Me.Controls.Add(Me.ListPinShape)
        Me.Controls.Add(Me.ButtonMax)
        Me.Controls.Add(Me.TextBoxMax)
        Me.Controls.Add(Me.ButtonMin)
        Me.Controls.Add(Me.TextBoxMin)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.chkInverted)
        Me.Controls.Add(Me.chkStacked)
        Me.Controls.Add(Me.ChkSrafure3)
        Me.Controls.Add(Me.ChkSrafure2)
        Me.Controls.Add(Me.ChkSrafure1)
        Me.Controls.Add(Me.ChkSrafure)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.ChkBackground)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkOutline)
        Me.Controls.Add(Me.ChkPinRelativeSize)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chkMinMaxDots)
        Me.Controls.Add(Me.chkExceptions)
        Me.Controls.Add(Me.chkRedish)
        Me.Controls.Add(Me.RadioButtonPin)
        Me.Controls.Add(Me.RadioButtonLine)
        Me.Controls.Add(Me.RadioButtonBar)
        Me.Controls.Add(Me.ButtonSelectBackColor)
        Me.Controls.Add(Me.TextBoxSelectedColor)
        Me.Controls.Add(Me.LabelMeasureCaption)
        Me.Name = "FrmSingleMGConfiguration"
        Me.Text = "Select"
        Me.Controls.SetChildIndex(Me.LabelMeasureCaption, 0)
        Me.Controls.SetChildIndex(Me.TextBoxSelectedColor, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectBackColor, 0)
        Me.Controls.SetChildIndex(Me.RadioButtonBar, 0)
        Me.Controls.SetChildIndex(Me.RadioButtonLine, 0)
        Me.Controls.SetChildIndex(Me.RadioButtonPin, 0)
        Me.Controls.SetChildIndex(Me.chkRedish, 0)
        Me.Controls.SetChildIndex(Me.chkExceptions, 0)
        Me.Controls.SetChildIndex(Me.chkMinMaxDots, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.ChkPinRelativeSize, 0)
        Me.Controls.SetChildIndex(Me.chkOutline, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.ChkBackground, 0)
        Me.Controls.SetChildIndex(Me.Label16, 0)
        Me.Controls.SetChildIndex(Me.ChkSrafure, 0)
        Me.Controls.SetChildIndex(Me.ChkSrafure1, 0)
        Me.Controls.SetChildIndex(Me.ChkSrafure2, 0)
        Me.Controls.SetChildIndex(Me.ChkSrafure3, 0)
        Me.Controls.SetChildIndex(Me.chkStacked, 0)
        Me.Controls.SetChildIndex(Me.chkInverted, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.TextBoxMin, 0)
        Me.Controls.SetChildIndex(Me.ButtonMin, 0)
        Me.Controls.SetChildIndex(Me.TextBoxMax, 0)
        Me.Controls.SetChildIndex(Me.ButtonMax, 0)
        Me.Controls.SetChildIndex(Me.ListPinShape, 0)
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelPinShape, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxMinMax, 0)
        Me.Controls.SetChildIndex(Me.TextBoxNegativeColor, 0)
        Me.Controls.SetChildIndex(Me.ButtonNegativePointsColor, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxNegativePointsColor, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.chkXaxis, 0)
        Me.Controls.SetChildIndex(Me.chkYaxis, 0)
        Me.Controls.SetChildIndex(Me.ChkYnumbers, 0)
        Me.Controls.SetChildIndex(Me.ChkXLabels, 0)
        Me.Controls.SetChildIndex(Me.ChkMMValues, 0)
        Me.Controls.SetChildIndex(Me.ChkAvg, 0)
        Me.Controls.SetChildIndex(Me.Label19, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.NumFontSize, 0)
        Me.Controls.SetChildIndex(Me.LabelFontSize, 0)
        Me.Controls.SetChildIndex(Me.NumFontSizeX, 0)
        Me.Controls.SetChildIndex(Me.NumYrotation, 0)
        Me.Controls.SetChildIndex(Me.LabelRotation, 0)
        Me.Controls.SetChildIndex(Me.NumXrotation, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.NumXrotation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumYrotation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumFontSizeX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelMeasureCaption As Label
    Public WithEvents ImageList16 As ImageList
    Friend WithEvents DialogSelectColor As ColorDialog
    Friend WithEvents TextBoxSelectedColor As TextBox
    Friend WithEvents ButtonSelectBackColor As Button
    Friend WithEvents RadioButtonBar As RadioButton
    Friend WithEvents RadioButtonLine As RadioButton
    Friend WithEvents RadioButtonPin As RadioButton
    Friend WithEvents ChkPinRelativeSize As CheckBox
    Friend WithEvents Label12 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents chkMinMaxDots As CheckBox
    Friend WithEvents chkExceptions As CheckBox
    Friend WithEvents chkRedish As CheckBox
    Friend WithEvents ChkSrafure3 As CheckBox
    Friend WithEvents ChkSrafure2 As CheckBox
    Friend WithEvents ChkSrafure1 As CheckBox
    Friend WithEvents ChkSrafure As CheckBox
    Friend WithEvents Label16 As Label
    Friend WithEvents ChkBackground As CheckBox
    Friend WithEvents Label5 As Label
    Friend WithEvents chkOutline As CheckBox
    Friend WithEvents Label15 As Label
    Friend WithEvents chkSpread As CheckBox
    Friend WithEvents chkInverted As CheckBox
    Friend WithEvents chkStacked As CheckBox
    Friend WithEvents ButtonMin As Button
    Friend WithEvents TextBoxMin As TextBox
    Friend WithEvents ButtonMax As Button
    Friend WithEvents TextBoxMax As TextBox
    Friend WithEvents ListPinShape As ComboBox
    Friend WithEvents LabelPinShape As Label
    Friend WithEvents CheckBoxMinMax As CheckBox
    Friend WithEvents CheckBoxNegativePointsColor As CheckBox
    Friend WithEvents ButtonNegativePointsColor As Button
    Friend WithEvents TextBoxNegativeColor As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents ChkAvg As CheckBox
    Friend WithEvents ChkMMValues As CheckBox
    Friend WithEvents ChkXLabels As CheckBox
    Friend WithEvents ChkYnumbers As CheckBox
    Friend WithEvents chkYaxis As CheckBox
    Friend WithEvents chkXaxis As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents NumXrotation As NumericUpDown
    Friend WithEvents LabelRotation As Label
    Friend WithEvents NumYrotation As NumericUpDown
    Friend WithEvents NumFontSizeX As NumericUpDown
    Friend WithEvents LabelFontSize As Label
    Friend WithEvents NumFontSize As NumericUpDown

End Class
End Namespace
