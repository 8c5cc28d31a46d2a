Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FrmMiniGraphConfiguration

    ''' <summary>
    ''' Creates the dialog's controls (the Designer part of the class was not in the sources). Panel2
    ''' holds only the trend check boxes (chk + TrendLineTypeEnum name) and their colours, since
    ''' SetConfiguration and ShowConfiguration walk its check boxes as trends; Panel1 holds the
    ''' preview, which BlockAll leaves enabled. The colour combos list the names IndexOfColor knows,
    ''' in its order.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.LabelMGType = New System.Windows.Forms.Label
        Me.cmbType = New System.Windows.Forms.ComboBox
        Me.LblGraphType = New System.Windows.Forms.Label
        Me.btnSettings = New System.Windows.Forms.Button
        Me.btnSchema = New System.Windows.Forms.Button
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnConfigurationLoad = New System.Windows.Forms.Button
        Me.btnConfigurationSave = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.picPreview = New System.Windows.Forms.PictureBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.LabelWidth = New System.Windows.Forms.Label
        Me.numWidth = New System.Windows.Forms.NumericUpDown
        Me.chkWidthAuto = New System.Windows.Forms.CheckBox
        Me.LabelHight = New System.Windows.Forms.Label
        Me.NumenumHight = New System.Windows.Forms.NumericUpDown
        Me.chkHightAuto = New System.Windows.Forms.CheckBox
        Me.numHight = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkMaxY = New System.Windows.Forms.CheckBox
        Me.chkMergeRows = New System.Windows.Forms.CheckBox
        Me.chkMergeColumns = New System.Windows.Forms.CheckBox
        Me.chkInverted = New System.Windows.Forms.CheckBox
        Me.chkStacked = New System.Windows.Forms.CheckBox
        Me.chkGrayscale = New System.Windows.Forms.CheckBox
        Me.chkExceptions = New System.Windows.Forms.CheckBox
        Me.chkRedish = New System.Windows.Forms.CheckBox
        Me.chkSpread = New System.Windows.Forms.CheckBox
        Me.chkMinMaxDots = New System.Windows.Forms.CheckBox
        Me.ChkBackground = New System.Windows.Forms.CheckBox
        Me.chkOutline = New System.Windows.Forms.CheckBox
        Me.chKLegend = New System.Windows.Forms.CheckBox
        Me.chkXaxis = New System.Windows.Forms.CheckBox
        Me.chkYaxis = New System.Windows.Forms.CheckBox
        Me.ChkYnumbers = New System.Windows.Forms.CheckBox
        Me.ChkXLabels = New System.Windows.Forms.CheckBox
        Me.ChkPinRelativeSize = New System.Windows.Forms.CheckBox
        Me.ChkSrafure = New System.Windows.Forms.CheckBox
        Me.ChkSrafure1 = New System.Windows.Forms.CheckBox
        Me.ChkSrafure2 = New System.Windows.Forms.CheckBox
        Me.ChkSrafure3 = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.LabelOverlap = New System.Windows.Forms.Label
        Me.NumOverlap = New System.Windows.Forms.NumericUpDown
        Me.Label9 = New System.Windows.Forms.Label
        Me.NumBarWidthPixel = New System.Windows.Forms.NumericUpDown
        Me.LabelBarSize = New System.Windows.Forms.Label
        Me.NumBarSize = New System.Windows.Forms.NumericUpDown
        Me.LabelFontSize = New System.Windows.Forms.Label
        Me.NumFontSize = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.NumFontSizeX = New System.Windows.Forms.NumericUpDown
        Me.LabelRotation = New System.Windows.Forms.Label
        Me.NumXrotation = New System.Windows.Forms.NumericUpDown
        Me.Label7 = New System.Windows.Forms.Label
        Me.NumYrotation = New System.Windows.Forms.NumericUpDown
        Me.Label_Legend_Width = New System.Windows.Forms.Label
        Me.NumLegendWidth = New System.Windows.Forms.NumericUpDown
        Me.Label_Legend_Font_Size = New System.Windows.Forms.Label
        Me.NumLegendFontSize = New System.Windows.Forms.NumericUpDown
        Me.LablFontSizeNumerSize = New System.Windows.Forms.Label
        Me.numFontSizeNumbersValues = New System.Windows.Forms.NumericUpDown
        Me.LabelNumeric = New System.Windows.Forms.Label
        Me.CheckBoxNumeric_First = New System.Windows.Forms.CheckBox
        Me.CheckBoxNumeric_Sum = New System.Windows.Forms.CheckBox
        Me.CheckBoxNumeric_Last = New System.Windows.Forms.CheckBox
        Me.ChkMMValues = New System.Windows.Forms.CheckBox
        Me.ChkFirstLast = New System.Windows.Forms.CheckBox
        Me.ChkAvg = New System.Windows.Forms.CheckBox
        Me.ChkNumericValuesShortFormat = New System.Windows.Forms.CheckBox
        Me.LabelDataBar = New System.Windows.Forms.Label
        Me.ChkDataBarNumericNKM = New System.Windows.Forms.CheckBox
        Me.ChkNMKNoDecimal = New System.Windows.Forms.CheckBox
        Me.CheckBoxDataBarPercentAndValue = New System.Windows.Forms.CheckBox
        Me.ChkSingleSerieColor = New System.Windows.Forms.CheckBox
        Me.LabelSingleSeriesColor = New System.Windows.Forms.Label
        Me.ComboSingleSerieColor = New System.Windows.Forms.ComboBox
        Me.LabelPin = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.chkMinimum = New System.Windows.Forms.CheckBox
        Me.LabelMinimumColor = New System.Windows.Forms.Label
        Me.ComboMinimumColor = New System.Windows.Forms.ComboBox
        Me.chkMaximum = New System.Windows.Forms.CheckBox
        Me.LabelMaximumColor = New System.Windows.Forms.Label
        Me.ComboMaksimumColor = New System.Windows.Forms.ComboBox
        Me.chkAverage = New System.Windows.Forms.CheckBox
        Me.LabelAverageColor = New System.Windows.Forms.Label
        Me.ComboAverageColor = New System.Windows.Forms.ComboBox
        Me.chkPolynom = New System.Windows.Forms.CheckBox
        Me.chkExponent = New System.Windows.Forms.CheckBox
        Me.chkLogarithmic = New System.Windows.Forms.CheckBox
        Me.chkPower = New System.Windows.Forms.CheckBox
        Me.chkFourier = New System.Windows.Forms.CheckBox
        Me.chkMovingAverage = New System.Windows.Forms.CheckBox
        Me.LabelForecast = New System.Windows.Forms.Label
        Me.NumForecast = New System.Windows.Forms.NumericUpDown
        Me.LabelForecastColor = New System.Windows.Forms.Label
        Me.ComboTrendColor = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.ButtonAddDefaultMGforMeasure = New System.Windows.Forms.Button
        Me.ButtonRemoveMGforMeasure = New System.Windows.Forms.Button
        Me.ButtonHelp = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelMGType
        '
        Me.LabelMGType.Location = New System.Drawing.Point(12, 15)
        Me.LabelMGType.Size = New System.Drawing.Size(75, 17)
        Me.LabelMGType.Name = "LabelMGType"
        Me.LabelMGType.Text = "MG Type :"
        Me.LabelMGType.AutoSize = False
        '
        'cmbType
        '
        Me.cmbType.Location = New System.Drawing.Point(90, 12)
        Me.cmbType.Size = New System.Drawing.Size(170, 21)
        Me.cmbType.Name = "cmbType"
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'LblGraphType
        '
        Me.LblGraphType.Location = New System.Drawing.Point(270, 15)
        Me.LblGraphType.Size = New System.Drawing.Size(160, 17)
        Me.LblGraphType.Name = "LblGraphType"
        Me.LblGraphType.Text = ""
        Me.LblGraphType.AutoSize = False
        '
        'btnSettings
        '
        Me.btnSettings.Location = New System.Drawing.Point(440, 10)
        Me.btnSettings.Size = New System.Drawing.Size(80, 24)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Text = "Settings"
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'btnSchema
        '
        Me.btnSchema.Location = New System.Drawing.Point(525, 10)
        Me.btnSchema.Size = New System.Drawing.Size(80, 24)
        Me.btnSchema.Name = "btnSchema"
        Me.btnSchema.Text = "Schema"
        Me.btnSchema.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(610, 10)
        Me.btnReset.Size = New System.Drawing.Size(80, 24)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnConfigurationLoad
        '
        Me.btnConfigurationLoad.Location = New System.Drawing.Point(440, 38)
        Me.btnConfigurationLoad.Size = New System.Drawing.Size(120, 24)
        Me.btnConfigurationLoad.Name = "btnConfigurationLoad"
        Me.btnConfigurationLoad.Text = "Load config"
        Me.btnConfigurationLoad.UseVisualStyleBackColor = True
        '
        'btnConfigurationSave
        '
        Me.btnConfigurationSave.Location = New System.Drawing.Point(565, 38)
        Me.btnConfigurationSave.Size = New System.Drawing.Size(125, 24)
        Me.btnConfigurationSave.Name = "btnConfigurationSave"
        Me.btnConfigurationSave.Text = "Save config"
        Me.btnConfigurationSave.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(440, 70)
        Me.Panel1.Size = New System.Drawing.Size(330, 120)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'picPreview
        '
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPreview.BackColor = System.Drawing.Color.White
        Me.picPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.Panel1.Controls.Add(Me.picPreview)
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(440, 195)
        Me.Button1.Size = New System.Drawing.Size(90, 24)
        Me.Button1.Name = "Button1"
        Me.Button1.Text = "Preview"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 45)
        Me.Label1.Size = New System.Drawing.Size(200, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Size"
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label1.AutoSize = False
        '
        'LabelWidth
        '
        Me.LabelWidth.Location = New System.Drawing.Point(12, 67)
        Me.LabelWidth.Size = New System.Drawing.Size(60, 17)
        Me.LabelWidth.Name = "LabelWidth"
        Me.LabelWidth.Text = "Width"
        Me.LabelWidth.AutoSize = False
        '
        'numWidth
        '
        Me.numWidth.Location = New System.Drawing.Point(75, 65)
        Me.numWidth.Size = New System.Drawing.Size(70, 20)
        Me.numWidth.Name = "numWidth"
        Me.numWidth.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        '
        'chkWidthAuto
        '
        Me.chkWidthAuto.Location = New System.Drawing.Point(150, 65)
        Me.chkWidthAuto.Size = New System.Drawing.Size(100, 20)
        Me.chkWidthAuto.Name = "chkWidthAuto"
        Me.chkWidthAuto.Text = "Automatic"
        Me.chkWidthAuto.UseVisualStyleBackColor = True
        '
        'LabelHight
        '
        Me.LabelHight.Location = New System.Drawing.Point(12, 91)
        Me.LabelHight.Size = New System.Drawing.Size(60, 17)
        Me.LabelHight.Name = "LabelHight"
        Me.LabelHight.Text = "Height"
        Me.LabelHight.AutoSize = False
        '
        'NumenumHight
        '
        Me.NumenumHight.Location = New System.Drawing.Point(75, 89)
        Me.NumenumHight.Size = New System.Drawing.Size(70, 20)
        Me.NumenumHight.Name = "NumenumHight"
        Me.NumenumHight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        '
        'chkHightAuto
        '
        Me.chkHightAuto.Location = New System.Drawing.Point(150, 89)
        Me.chkHightAuto.Size = New System.Drawing.Size(100, 20)
        Me.chkHightAuto.Name = "chkHightAuto"
        Me.chkHightAuto.Text = "Automatic"
        Me.chkHightAuto.UseVisualStyleBackColor = True
        '
        'numHight
        '
        Me.numHight.Location = New System.Drawing.Point(255, 89)
        Me.numHight.Size = New System.Drawing.Size(60, 20)
        Me.numHight.Name = "numHight"
        Me.numHight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numHight.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 115)
        Me.Label2.Size = New System.Drawing.Size(200, 17)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Options"
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.AutoSize = False
        '
        'chkMaxY
        '
        Me.chkMaxY.Location = New System.Drawing.Point(12, 135)
        Me.chkMaxY.Size = New System.Drawing.Size(135, 20)
        Me.chkMaxY.Name = "chkMaxY"
        Me.chkMaxY.Text = "Max Y"
        Me.chkMaxY.UseVisualStyleBackColor = True
        '
        'chkMergeRows
        '
        Me.chkMergeRows.Location = New System.Drawing.Point(152, 135)
        Me.chkMergeRows.Size = New System.Drawing.Size(135, 20)
        Me.chkMergeRows.Name = "chkMergeRows"
        Me.chkMergeRows.Text = "Merge rows"
        Me.chkMergeRows.UseVisualStyleBackColor = True
        '
        'chkMergeColumns
        '
        Me.chkMergeColumns.Location = New System.Drawing.Point(292, 135)
        Me.chkMergeColumns.Size = New System.Drawing.Size(135, 20)
        Me.chkMergeColumns.Name = "chkMergeColumns"
        Me.chkMergeColumns.Text = "Merge columns"
        Me.chkMergeColumns.UseVisualStyleBackColor = True
        '
        'chkInverted
        '
        Me.chkInverted.Location = New System.Drawing.Point(12, 157)
        Me.chkInverted.Size = New System.Drawing.Size(135, 20)
        Me.chkInverted.Name = "chkInverted"
        Me.chkInverted.Text = "Inverted"
        Me.chkInverted.UseVisualStyleBackColor = True
        '
        'chkStacked
        '
        Me.chkStacked.Location = New System.Drawing.Point(152, 157)
        Me.chkStacked.Size = New System.Drawing.Size(135, 20)
        Me.chkStacked.Name = "chkStacked"
        Me.chkStacked.Text = "Stacked"
        Me.chkStacked.UseVisualStyleBackColor = True
        '
        'chkGrayscale
        '
        Me.chkGrayscale.Location = New System.Drawing.Point(292, 157)
        Me.chkGrayscale.Size = New System.Drawing.Size(135, 20)
        Me.chkGrayscale.Name = "chkGrayscale"
        Me.chkGrayscale.Text = "Grayscale"
        Me.chkGrayscale.UseVisualStyleBackColor = True
        '
        'chkExceptions
        '
        Me.chkExceptions.Location = New System.Drawing.Point(12, 179)
        Me.chkExceptions.Size = New System.Drawing.Size(135, 20)
        Me.chkExceptions.Name = "chkExceptions"
        Me.chkExceptions.Text = "Exceptions"
        Me.chkExceptions.UseVisualStyleBackColor = True
        '
        'chkRedish
        '
        Me.chkRedish.Location = New System.Drawing.Point(152, 179)
        Me.chkRedish.Size = New System.Drawing.Size(135, 20)
        Me.chkRedish.Name = "chkRedish"
        Me.chkRedish.Text = "Redish"
        Me.chkRedish.UseVisualStyleBackColor = True
        '
        'chkSpread
        '
        Me.chkSpread.Location = New System.Drawing.Point(292, 179)
        Me.chkSpread.Size = New System.Drawing.Size(135, 20)
        Me.chkSpread.Name = "chkSpread"
        Me.chkSpread.Text = "Area spread"
        Me.chkSpread.UseVisualStyleBackColor = True
        '
        'chkMinMaxDots
        '
        Me.chkMinMaxDots.Location = New System.Drawing.Point(12, 201)
        Me.chkMinMaxDots.Size = New System.Drawing.Size(135, 20)
        Me.chkMinMaxDots.Name = "chkMinMaxDots"
        Me.chkMinMaxDots.Text = "Min/max dots"
        Me.chkMinMaxDots.UseVisualStyleBackColor = True
        '
        'ChkBackground
        '
        Me.ChkBackground.Location = New System.Drawing.Point(152, 201)
        Me.ChkBackground.Size = New System.Drawing.Size(135, 20)
        Me.ChkBackground.Name = "ChkBackground"
        Me.ChkBackground.Text = "Background"
        Me.ChkBackground.UseVisualStyleBackColor = True
        '
        'chkOutline
        '
        Me.chkOutline.Location = New System.Drawing.Point(292, 201)
        Me.chkOutline.Size = New System.Drawing.Size(135, 20)
        Me.chkOutline.Name = "chkOutline"
        Me.chkOutline.Text = "Outline"
        Me.chkOutline.UseVisualStyleBackColor = True
        '
        'chKLegend
        '
        Me.chKLegend.Location = New System.Drawing.Point(12, 223)
        Me.chKLegend.Size = New System.Drawing.Size(135, 20)
        Me.chKLegend.Name = "chKLegend"
        Me.chKLegend.Text = "Show legend"
        Me.chKLegend.UseVisualStyleBackColor = True
        '
        'chkXaxis
        '
        Me.chkXaxis.Location = New System.Drawing.Point(152, 223)
        Me.chkXaxis.Size = New System.Drawing.Size(135, 20)
        Me.chkXaxis.Name = "chkXaxis"
        Me.chkXaxis.Text = "Show X axis"
        Me.chkXaxis.UseVisualStyleBackColor = True
        '
        'chkYaxis
        '
        Me.chkYaxis.Location = New System.Drawing.Point(292, 223)
        Me.chkYaxis.Size = New System.Drawing.Size(135, 20)
        Me.chkYaxis.Name = "chkYaxis"
        Me.chkYaxis.Text = "Show Y axis"
        Me.chkYaxis.UseVisualStyleBackColor = True
        '
        'ChkYnumbers
        '
        Me.ChkYnumbers.Location = New System.Drawing.Point(12, 245)
        Me.ChkYnumbers.Size = New System.Drawing.Size(135, 20)
        Me.ChkYnumbers.Name = "ChkYnumbers"
        Me.ChkYnumbers.Text = "Y numbers"
        Me.ChkYnumbers.UseVisualStyleBackColor = True
        '
        'ChkXLabels
        '
        Me.ChkXLabels.Location = New System.Drawing.Point(152, 245)
        Me.ChkXLabels.Size = New System.Drawing.Size(135, 20)
        Me.ChkXLabels.Name = "ChkXLabels"
        Me.ChkXLabels.Text = "X labels"
        Me.ChkXLabels.UseVisualStyleBackColor = True
        '
        'ChkPinRelativeSize
        '
        Me.ChkPinRelativeSize.Location = New System.Drawing.Point(292, 245)
        Me.ChkPinRelativeSize.Size = New System.Drawing.Size(135, 20)
        Me.ChkPinRelativeSize.Name = "ChkPinRelativeSize"
        Me.ChkPinRelativeSize.Text = "Pin relative value"
        Me.ChkPinRelativeSize.UseVisualStyleBackColor = True
        '
        'ChkSrafure
        '
        Me.ChkSrafure.Location = New System.Drawing.Point(12, 267)
        Me.ChkSrafure.Size = New System.Drawing.Size(135, 20)
        Me.ChkSrafure.Name = "ChkSrafure"
        Me.ChkSrafure.Text = "Forward diagonal"
        Me.ChkSrafure.UseVisualStyleBackColor = True
        '
        'ChkSrafure1
        '
        Me.ChkSrafure1.Location = New System.Drawing.Point(152, 267)
        Me.ChkSrafure1.Size = New System.Drawing.Size(135, 20)
        Me.ChkSrafure1.Name = "ChkSrafure1"
        Me.ChkSrafure1.Text = "Backward diagonal"
        Me.ChkSrafure1.UseVisualStyleBackColor = True
        '
        'ChkSrafure2
        '
        Me.ChkSrafure2.Location = New System.Drawing.Point(292, 267)
        Me.ChkSrafure2.Size = New System.Drawing.Size(135, 20)
        Me.ChkSrafure2.Name = "ChkSrafure2"
        Me.ChkSrafure2.Text = "Horizontal"
        Me.ChkSrafure2.UseVisualStyleBackColor = True
        '
        'ChkSrafure3
        '
        Me.ChkSrafure3.Location = New System.Drawing.Point(12, 289)
        Me.ChkSrafure3.Size = New System.Drawing.Size(135, 20)
        Me.ChkSrafure3.Name = "ChkSrafure3"
        Me.ChkSrafure3.Text = "Vertical"
        Me.ChkSrafure3.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 317)
        Me.Label4.Size = New System.Drawing.Size(200, 17)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Bars and fonts"
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label4.AutoSize = False
        '
        'LabelOverlap
        '
        Me.LabelOverlap.Location = New System.Drawing.Point(12, 341)
        Me.LabelOverlap.Size = New System.Drawing.Size(120, 17)
        Me.LabelOverlap.Name = "LabelOverlap"
        Me.LabelOverlap.Text = "Bar will cover"
        Me.LabelOverlap.AutoSize = False
        '
        'NumOverlap
        '
        Me.NumOverlap.Location = New System.Drawing.Point(137, 339)
        Me.NumOverlap.Size = New System.Drawing.Size(60, 20)
        Me.NumOverlap.Name = "NumOverlap"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(227, 341)
        Me.Label9.Size = New System.Drawing.Size(120, 17)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Percentage of"
        Me.Label9.AutoSize = False
        '
        'NumBarWidthPixel
        '
        Me.NumBarWidthPixel.Location = New System.Drawing.Point(352, 339)
        Me.NumBarWidthPixel.Size = New System.Drawing.Size(60, 20)
        Me.NumBarWidthPixel.Name = "NumBarWidthPixel"
        Me.NumBarWidthPixel.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        '
        'LabelBarSize
        '
        Me.LabelBarSize.Location = New System.Drawing.Point(12, 365)
        Me.LabelBarSize.Size = New System.Drawing.Size(120, 17)
        Me.LabelBarSize.Name = "LabelBarSize"
        Me.LabelBarSize.Text = "Single bar size"
        Me.LabelBarSize.AutoSize = False
        '
        'NumBarSize
        '
        Me.NumBarSize.Location = New System.Drawing.Point(137, 363)
        Me.NumBarSize.Size = New System.Drawing.Size(60, 20)
        Me.NumBarSize.Name = "NumBarSize"
        Me.NumBarSize.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        '
        'LabelFontSize
        '
        Me.LabelFontSize.Location = New System.Drawing.Point(227, 365)
        Me.LabelFontSize.Size = New System.Drawing.Size(120, 17)
        Me.LabelFontSize.Name = "LabelFontSize"
        Me.LabelFontSize.Text = "Font size"
        Me.LabelFontSize.AutoSize = False
        '
        'NumFontSize
        '
        Me.NumFontSize.Location = New System.Drawing.Point(352, 363)
        Me.NumFontSize.Size = New System.Drawing.Size(60, 20)
        Me.NumFontSize.Name = "NumFontSize"
        Me.NumFontSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 389)
        Me.Label5.Size = New System.Drawing.Size(120, 17)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "X font size"
        Me.Label5.AutoSize = False
        '
        'NumFontSizeX
        '
        Me.NumFontSizeX.Location = New System.Drawing.Point(137, 387)
        Me.NumFontSizeX.Size = New System.Drawing.Size(60, 20)
        Me.NumFontSizeX.Name = "NumFontSizeX"
        Me.NumFontSizeX.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LabelRotation
        '
        Me.LabelRotation.Location = New System.Drawing.Point(227, 389)
        Me.LabelRotation.Size = New System.Drawing.Size(120, 17)
        Me.LabelRotation.Name = "LabelRotation"
        Me.LabelRotation.Text = "Rotation X"
        Me.LabelRotation.AutoSize = False
        '
        'NumXrotation
        '
        Me.NumXrotation.Location = New System.Drawing.Point(352, 387)
        Me.NumXrotation.Size = New System.Drawing.Size(60, 20)
        Me.NumXrotation.Name = "NumXrotation"
        Me.NumXrotation.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.NumXrotation.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(12, 413)
        Me.Label7.Size = New System.Drawing.Size(120, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Rotation Y"
        Me.Label7.AutoSize = False
        '
        'NumYrotation
        '
        Me.NumYrotation.Location = New System.Drawing.Point(137, 411)
        Me.NumYrotation.Size = New System.Drawing.Size(60, 20)
        Me.NumYrotation.Name = "NumYrotation"
        Me.NumYrotation.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.NumYrotation.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        '
        'Label_Legend_Width
        '
        Me.Label_Legend_Width.Location = New System.Drawing.Point(227, 413)
        Me.Label_Legend_Width.Size = New System.Drawing.Size(120, 17)
        Me.Label_Legend_Width.Name = "Label_Legend_Width"
        Me.Label_Legend_Width.Text = "Legend width"
        Me.Label_Legend_Width.AutoSize = False
        '
        'NumLegendWidth
        '
        Me.NumLegendWidth.Location = New System.Drawing.Point(352, 411)
        Me.NumLegendWidth.Size = New System.Drawing.Size(60, 20)
        Me.NumLegendWidth.Name = "NumLegendWidth"
        Me.NumLegendWidth.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.NumLegendWidth.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        '
        'Label_Legend_Font_Size
        '
        Me.Label_Legend_Font_Size.Location = New System.Drawing.Point(12, 437)
        Me.Label_Legend_Font_Size.Size = New System.Drawing.Size(120, 17)
        Me.Label_Legend_Font_Size.Name = "Label_Legend_Font_Size"
        Me.Label_Legend_Font_Size.Text = "Legend font size"
        Me.Label_Legend_Font_Size.AutoSize = False
        '
        'NumLegendFontSize
        '
        Me.NumLegendFontSize.Location = New System.Drawing.Point(137, 435)
        Me.NumLegendFontSize.Size = New System.Drawing.Size(60, 20)
        Me.NumLegendFontSize.Name = "NumLegendFontSize"
        Me.NumLegendFontSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LablFontSizeNumerSize
        '
        Me.LablFontSizeNumerSize.Location = New System.Drawing.Point(227, 437)
        Me.LablFontSizeNumerSize.Size = New System.Drawing.Size(120, 17)
        Me.LablFontSizeNumerSize.Name = "LablFontSizeNumerSize"
        Me.LablFontSizeNumerSize.Text = "Numbers font size"
        Me.LablFontSizeNumerSize.AutoSize = False
        '
        'numFontSizeNumbersValues
        '
        Me.numFontSizeNumbersValues.Location = New System.Drawing.Point(352, 435)
        Me.numFontSizeNumbersValues.Size = New System.Drawing.Size(60, 20)
        Me.numFontSizeNumbersValues.Name = "numFontSizeNumbersValues"
        Me.numFontSizeNumbersValues.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LabelNumeric
        '
        Me.LabelNumeric.Location = New System.Drawing.Point(12, 463)
        Me.LabelNumeric.Size = New System.Drawing.Size(90, 17)
        Me.LabelNumeric.Name = "LabelNumeric"
        Me.LabelNumeric.Text = "Numeric"
        Me.LabelNumeric.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelNumeric.AutoSize = False
        '
        'CheckBoxNumeric_First
        '
        Me.CheckBoxNumeric_First.Location = New System.Drawing.Point(105, 461)
        Me.CheckBoxNumeric_First.Size = New System.Drawing.Size(80, 20)
        Me.CheckBoxNumeric_First.Name = "CheckBoxNumeric_First"
        Me.CheckBoxNumeric_First.Text = "First"
        Me.CheckBoxNumeric_First.UseVisualStyleBackColor = True
        '
        'CheckBoxNumeric_Sum
        '
        Me.CheckBoxNumeric_Sum.Location = New System.Drawing.Point(187, 461)
        Me.CheckBoxNumeric_Sum.Size = New System.Drawing.Size(80, 20)
        Me.CheckBoxNumeric_Sum.Name = "CheckBoxNumeric_Sum"
        Me.CheckBoxNumeric_Sum.Text = "Sum"
        Me.CheckBoxNumeric_Sum.UseVisualStyleBackColor = True
        '
        'CheckBoxNumeric_Last
        '
        Me.CheckBoxNumeric_Last.Location = New System.Drawing.Point(269, 461)
        Me.CheckBoxNumeric_Last.Size = New System.Drawing.Size(80, 20)
        Me.CheckBoxNumeric_Last.Name = "CheckBoxNumeric_Last"
        Me.CheckBoxNumeric_Last.Text = "Last"
        Me.CheckBoxNumeric_Last.UseVisualStyleBackColor = True
        '
        'ChkMMValues
        '
        Me.ChkMMValues.Location = New System.Drawing.Point(351, 461)
        Me.ChkMMValues.Size = New System.Drawing.Size(80, 20)
        Me.ChkMMValues.Name = "ChkMMValues"
        Me.ChkMMValues.Text = "Min/Max"
        Me.ChkMMValues.UseVisualStyleBackColor = True
        '
        'ChkFirstLast
        '
        Me.ChkFirstLast.Location = New System.Drawing.Point(105, 483)
        Me.ChkFirstLast.Size = New System.Drawing.Size(80, 20)
        Me.ChkFirstLast.Name = "ChkFirstLast"
        Me.ChkFirstLast.Text = "First/Last"
        Me.ChkFirstLast.UseVisualStyleBackColor = True
        '
        'ChkAvg
        '
        Me.ChkAvg.Location = New System.Drawing.Point(187, 483)
        Me.ChkAvg.Size = New System.Drawing.Size(80, 20)
        Me.ChkAvg.Name = "ChkAvg"
        Me.ChkAvg.Text = "Avg"
        Me.ChkAvg.UseVisualStyleBackColor = True
        '
        'ChkNumericValuesShortFormat
        '
        Me.ChkNumericValuesShortFormat.Location = New System.Drawing.Point(269, 483)
        Me.ChkNumericValuesShortFormat.Size = New System.Drawing.Size(80, 20)
        Me.ChkNumericValuesShortFormat.Name = "ChkNumericValuesShortFormat"
        Me.ChkNumericValuesShortFormat.Text = "Short format"
        Me.ChkNumericValuesShortFormat.UseVisualStyleBackColor = True
        '
        'LabelDataBar
        '
        Me.LabelDataBar.Location = New System.Drawing.Point(12, 509)
        Me.LabelDataBar.Size = New System.Drawing.Size(90, 17)
        Me.LabelDataBar.Name = "LabelDataBar"
        Me.LabelDataBar.Text = "Data bar"
        Me.LabelDataBar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelDataBar.AutoSize = False
        '
        'ChkDataBarNumericNKM
        '
        Me.ChkDataBarNumericNKM.Location = New System.Drawing.Point(105, 507)
        Me.ChkDataBarNumericNKM.Size = New System.Drawing.Size(100, 20)
        Me.ChkDataBarNumericNKM.Name = "ChkDataBarNumericNKM"
        Me.ChkDataBarNumericNKM.Text = "N/K/M"
        Me.ChkDataBarNumericNKM.UseVisualStyleBackColor = True
        '
        'ChkNMKNoDecimal
        '
        Me.ChkNMKNoDecimal.Location = New System.Drawing.Point(210, 507)
        Me.ChkNMKNoDecimal.Size = New System.Drawing.Size(100, 20)
        Me.ChkNMKNoDecimal.Name = "ChkNMKNoDecimal"
        Me.ChkNMKNoDecimal.Text = "No decimals"
        Me.ChkNMKNoDecimal.UseVisualStyleBackColor = True
        '
        'CheckBoxDataBarPercentAndValue
        '
        Me.CheckBoxDataBarPercentAndValue.Location = New System.Drawing.Point(315, 507)
        Me.CheckBoxDataBarPercentAndValue.Size = New System.Drawing.Size(150, 20)
        Me.CheckBoxDataBarPercentAndValue.Name = "CheckBoxDataBarPercentAndValue"
        Me.CheckBoxDataBarPercentAndValue.Text = "Value and percent"
        Me.CheckBoxDataBarPercentAndValue.UseVisualStyleBackColor = True
        '
        'ChkSingleSerieColor
        '
        Me.ChkSingleSerieColor.Location = New System.Drawing.Point(12, 531)
        Me.ChkSingleSerieColor.Size = New System.Drawing.Size(120, 20)
        Me.ChkSingleSerieColor.Name = "ChkSingleSerieColor"
        Me.ChkSingleSerieColor.Text = "Single serie color"
        Me.ChkSingleSerieColor.UseVisualStyleBackColor = True
        '
        'LabelSingleSeriesColor
        '
        Me.LabelSingleSeriesColor.Location = New System.Drawing.Point(135, 533)
        Me.LabelSingleSeriesColor.Size = New System.Drawing.Size(40, 17)
        Me.LabelSingleSeriesColor.Name = "LabelSingleSeriesColor"
        Me.LabelSingleSeriesColor.Text = "Color"
        Me.LabelSingleSeriesColor.AutoSize = False
        '
        'ComboSingleSerieColor
        '
        Me.ComboSingleSerieColor.Location = New System.Drawing.Point(180, 530)
        Me.ComboSingleSerieColor.Size = New System.Drawing.Size(130, 21)
        Me.ComboSingleSerieColor.Name = "ComboSingleSerieColor"
        Me.ComboSingleSerieColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSingleSerieColor.Items.AddRange(New Object() {"Red", "Blue", "Yellow", "Black", "Brown", "Green", "White", "Gray", "Misty Rose", "Dark Red", "Light Blue", "Dark Blue", "Light Green", "Dark Green", "Light Gray", "Dark Gray", "Light Yellow", "Orange", "Goldenrod", "Dark Goldenrod", "Pale Goldenrod", "Coral", "Light Coral", "Indian Red", "Salmon", "Light Salmon", "Dark Salmon", "Steel Blue", "Light Steel Blue", "Khaki"})
        '
        'LabelPin
        '
        Me.LabelPin.Location = New System.Drawing.Point(320, 533)
        Me.LabelPin.Size = New System.Drawing.Size(140, 17)
        Me.LabelPin.Name = "LabelPin"
        Me.LabelPin.Text = ""
        Me.LabelPin.AutoSize = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(440, 228)
        Me.Label3.Size = New System.Drawing.Size(200, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Trends"
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label3.AutoSize = False
        '
        'Panel2
        '
        Me.Panel2.Location = New System.Drawing.Point(440, 248)
        Me.Panel2.Size = New System.Drawing.Size(330, 250)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'chkMinimum
        '
        Me.chkMinimum.Location = New System.Drawing.Point(8, 8)
        Me.chkMinimum.Size = New System.Drawing.Size(100, 20)
        Me.chkMinimum.Name = "chkMinimum"
        Me.chkMinimum.Text = "Min:"
        Me.chkMinimum.UseVisualStyleBackColor = True
        Me.Panel2.Controls.Add(Me.chkMinimum)
        '
        'LabelMinimumColor
        '
        Me.LabelMinimumColor.Location = New System.Drawing.Point(110, 10)
        Me.LabelMinimumColor.Size = New System.Drawing.Size(50, 17)
        Me.LabelMinimumColor.Name = "LabelMinimumColor"
        Me.LabelMinimumColor.Text = "Color"
        Me.LabelMinimumColor.AutoSize = False
        Me.Panel2.Controls.Add(Me.LabelMinimumColor)
        '
        'ComboMinimumColor
        '
        Me.ComboMinimumColor.Location = New System.Drawing.Point(165, 7)
        Me.ComboMinimumColor.Size = New System.Drawing.Size(150, 21)
        Me.ComboMinimumColor.Name = "ComboMinimumColor"
        Me.ComboMinimumColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboMinimumColor.Items.AddRange(New Object() {"Red", "Blue", "Yellow", "Black", "Brown", "Green", "White", "Gray", "Misty Rose", "Dark Red", "Light Blue", "Dark Blue", "Light Green", "Dark Green", "Light Gray", "Dark Gray", "Light Yellow", "Orange", "Goldenrod", "Dark Goldenrod", "Pale Goldenrod", "Coral", "Light Coral", "Indian Red", "Salmon", "Light Salmon", "Dark Salmon", "Steel Blue", "Light Steel Blue", "Khaki"})
        Me.Panel2.Controls.Add(Me.ComboMinimumColor)
        '
        'chkMaximum
        '
        Me.chkMaximum.Location = New System.Drawing.Point(8, 34)
        Me.chkMaximum.Size = New System.Drawing.Size(100, 20)
        Me.chkMaximum.Name = "chkMaximum"
        Me.chkMaximum.Text = "Max:"
        Me.chkMaximum.UseVisualStyleBackColor = True
        Me.Panel2.Controls.Add(Me.chkMaximum)
        '
        'LabelMaximumColor
        '
        Me.LabelMaximumColor.Location = New System.Drawing.Point(110, 36)
        Me.LabelMaximumColor.Size = New System.Drawing.Size(50, 17)
        Me.LabelMaximumColor.Name = "LabelMaximumColor"
        Me.LabelMaximumColor.Text = "Color"
        Me.LabelMaximumColor.AutoSize = False
        Me.Panel2.Controls.Add(Me.LabelMaximumColor)
        '
        'ComboMaksimumColor
        '
        Me.ComboMaksimumColor.Location = New System.Drawing.Point(165, 33)
        Me.ComboMaksimumColor.Size = New System.Drawing.Size(150, 21)
        Me.ComboMaksimumColor.Name = "ComboMaksimumColor"
        Me.ComboMaksimumColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboMaksimumColor.Items.AddRange(New Object() {"Red", "Blue", "Yellow", "Black", "Brown", "Green", "White", "Gray", "Misty Rose", "Dark Red", "Light Blue", "Dark Blue", "Light Green", "Dark Green", "Light Gray", "Dark Gray", "Light Yellow", "Orange", "Goldenrod", "Dark Goldenrod", "Pale Goldenrod", "Coral", "Light Coral", "Indian Red", "Salmon", "Light Salmon", "Dark Salmon", "Steel Blue", "Light Steel Blue", "Khaki"})
        Me.Panel2.Controls.Add(Me.ComboMaksimumColor)
        '
        'chkAverage
        '
        Me.chkAverage.Location = New System.Drawing.Point(8, 60)
        Me.chkAverage.Size = New System.Drawing.Size(100, 20)
        Me.chkAverage.Name = "chkAverage"
        Me.chkAverage.Text = "Average"
        Me.chkAverage.UseVisualStyleBackColor = True
        Me.Panel2.Controls.Add(Me.chkAverage)
        '
        'LabelAverageColor
        '
        Me.LabelAverageColor.Location = New System.Drawing.Point(110, 62)
        Me.LabelAverageColor.Size = New System.Drawing.Size(50, 17)
        Me.LabelAverageColor.Name = "LabelAverageColor"
        Me.LabelAverageColor.Text = "Color"
        Me.LabelAverageColor.AutoSize = False
        Me.Panel2.Controls.Add(Me.LabelAverageColor)
        '
        'ComboAverageColor
        '
        Me.ComboAverageColor.Location = New System.Drawing.Point(165, 59)
        Me.ComboAverageColor.Size = New System.Drawing.Size(150, 21)
        Me.ComboAverageColor.Name = "ComboAverageColor"
        Me.ComboAverageColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboAverageColor.Items.AddRange(New Object() {"Red", "Blue", "Yellow", "Black", "Brown", "Green", "White", "Gray", "Misty Rose", "Dark Red", "Light Blue", "Dark Blue", "Light Green", "Dark Green", "Light Gray", "Dark Gray", "Light Yellow", "Orange", "Goldenrod", "Dark Goldenrod", "Pale Goldenrod", "Coral", "Light Coral", "Indian Red", "Salmon", "Light Salmon", "Dark Salmon", "Steel Blue", "Light Steel Blue", "Khaki"})
        Me.Panel2.Controls.Add(Me.ComboAverageColor)
        '
        'chkPolynom
        '
        Me.chkPolynom.Location = New System.Drawing.Point(8, 90)
        Me.chkPolynom.Size = New System.Drawing.Size(145, 20)
        Me.chkPolynom.Name = "chkPolynom"
        Me.chkPolynom.Text = "Polynom"
        Me.chkPolynom.UseVisualStyleBackColor = True
        Me.Panel2.Controls.Add(Me.chkPolynom)
        '
        'chkExponent
        '
        Me.chkExponent.Location = New System.Drawing.Point(158, 90)
        Me.chkExponent.Size = New System.Drawing.Size(145, 20)
        Me.chkExponent.Name = "chkExponent"
        Me.chkExponent.Text = "Exponent"
        Me.chkExponent.UseVisualStyleBackColor = True
        Me.Panel2.Controls.Add(Me.chkExponent)
        '
        'chkLogarithmic
        '
        Me.chkLogarithmic.Location = New System.Drawing.Point(8, 112)
        Me.chkLogarithmic.Size = New System.Drawing.Size(145, 20)
        Me.chkLogarithmic.Name = "chkLogarithmic"
        Me.chkLogarithmic.Text = "Logarithmic"
        Me.chkLogarithmic.UseVisualStyleBackColor = True
        Me.Panel2.Controls.Add(Me.chkLogarithmic)
        '
        'chkPower
        '
        Me.chkPower.Location = New System.Drawing.Point(158, 112)
        Me.chkPower.Size = New System.Drawing.Size(145, 20)
        Me.chkPower.Name = "chkPower"
        Me.chkPower.Text = "Power"
        Me.chkPower.UseVisualStyleBackColor = True
        Me.Panel2.Controls.Add(Me.chkPower)
        '
        'chkFourier
        '
        Me.chkFourier.Location = New System.Drawing.Point(8, 134)
        Me.chkFourier.Size = New System.Drawing.Size(145, 20)
        Me.chkFourier.Name = "chkFourier"
        Me.chkFourier.Text = "Fourier"
        Me.chkFourier.UseVisualStyleBackColor = True
        Me.Panel2.Controls.Add(Me.chkFourier)
        '
        'chkMovingAverage
        '
        Me.chkMovingAverage.Location = New System.Drawing.Point(158, 134)
        Me.chkMovingAverage.Size = New System.Drawing.Size(145, 20)
        Me.chkMovingAverage.Name = "chkMovingAverage"
        Me.chkMovingAverage.Text = "Moving average"
        Me.chkMovingAverage.UseVisualStyleBackColor = True
        Me.Panel2.Controls.Add(Me.chkMovingAverage)
        '
        'LabelForecast
        '
        Me.LabelForecast.Location = New System.Drawing.Point(8, 160)
        Me.LabelForecast.Size = New System.Drawing.Size(100, 17)
        Me.LabelForecast.Name = "LabelForecast"
        Me.LabelForecast.Text = "Forecast:"
        Me.LabelForecast.AutoSize = False
        Me.Panel2.Controls.Add(Me.LabelForecast)
        '
        'NumForecast
        '
        Me.NumForecast.Location = New System.Drawing.Point(110, 158)
        Me.NumForecast.Size = New System.Drawing.Size(60, 20)
        Me.NumForecast.Name = "NumForecast"
        Me.Panel2.Controls.Add(Me.NumForecast)
        '
        'LabelForecastColor
        '
        Me.LabelForecastColor.Location = New System.Drawing.Point(8, 186)
        Me.LabelForecastColor.Size = New System.Drawing.Size(100, 17)
        Me.LabelForecastColor.Name = "LabelForecastColor"
        Me.LabelForecastColor.Text = "Trend color"
        Me.LabelForecastColor.AutoSize = False
        Me.Panel2.Controls.Add(Me.LabelForecastColor)
        '
        'ComboTrendColor
        '
        Me.ComboTrendColor.Location = New System.Drawing.Point(110, 183)
        Me.ComboTrendColor.Size = New System.Drawing.Size(150, 21)
        Me.ComboTrendColor.Name = "ComboTrendColor"
        Me.ComboTrendColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTrendColor.Items.AddRange(New Object() {"Red", "Blue", "Yellow", "Black", "Brown", "Green", "White", "Gray", "Misty Rose", "Dark Red", "Light Blue", "Dark Blue", "Light Green", "Dark Green", "Light Gray", "Dark Gray", "Light Yellow", "Orange", "Goldenrod", "Dark Goldenrod", "Pale Goldenrod", "Coral", "Light Coral", "Indian Red", "Salmon", "Light Salmon", "Dark Salmon", "Steel Blue", "Light Steel Blue", "Khaki"})
        Me.Panel2.Controls.Add(Me.ComboTrendColor)
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.Size = New System.Drawing.Size(0, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = ""
        Me.Label6.Visible = False
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(0, 0)
        Me.Label8.Size = New System.Drawing.Size(0, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = ""
        Me.Label8.Visible = False
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(0, 0)
        Me.Label10.Size = New System.Drawing.Size(0, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = ""
        Me.Label10.Visible = False
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(0, 0)
        Me.Label11.Size = New System.Drawing.Size(0, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = ""
        Me.Label11.Visible = False
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(0, 0)
        Me.Label12.Size = New System.Drawing.Size(0, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = ""
        Me.Label12.Visible = False
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(0, 0)
        Me.Label13.Size = New System.Drawing.Size(0, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = ""
        Me.Label13.Visible = False
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(0, 0)
        Me.Label14.Size = New System.Drawing.Size(0, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = ""
        Me.Label14.Visible = False
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(0, 0)
        Me.Label15.Size = New System.Drawing.Size(0, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = ""
        Me.Label15.Visible = False
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(0, 0)
        Me.Label16.Size = New System.Drawing.Size(0, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = ""
        Me.Label16.Visible = False
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(0, 0)
        Me.Label17.Size = New System.Drawing.Size(0, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = ""
        Me.Label17.Visible = False
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(0, 0)
        Me.Label18.Size = New System.Drawing.Size(0, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Text = ""
        Me.Label18.Visible = False
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(0, 0)
        Me.Label19.Size = New System.Drawing.Size(0, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Text = ""
        Me.Label19.Visible = False
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(0, 0)
        Me.Label20.Size = New System.Drawing.Size(0, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Text = ""
        Me.Label20.Visible = False
        '
        'ButtonAddDefaultMGforMeasure
        '
        Me.ButtonAddDefaultMGforMeasure.Location = New System.Drawing.Point(12, 560)
        Me.ButtonAddDefaultMGforMeasure.Size = New System.Drawing.Size(150, 26)
        Me.ButtonAddDefaultMGforMeasure.Name = "ButtonAddDefaultMGforMeasure"
        Me.ButtonAddDefaultMGforMeasure.Text = "Set as default"
        Me.ButtonAddDefaultMGforMeasure.UseVisualStyleBackColor = True
        '
        'ButtonRemoveMGforMeasure
        '
        Me.ButtonRemoveMGforMeasure.Location = New System.Drawing.Point(167, 560)
        Me.ButtonRemoveMGforMeasure.Size = New System.Drawing.Size(150, 26)
        Me.ButtonRemoveMGforMeasure.Name = "ButtonRemoveMGforMeasure"
        Me.ButtonRemoveMGforMeasure.Text = "Remove default"
        Me.ButtonRemoveMGforMeasure.UseVisualStyleBackColor = True
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Location = New System.Drawing.Point(440, 560)
        Me.ButtonHelp.Size = New System.Drawing.Size(100, 26)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(560, 560)
        Me.btnOk.Size = New System.Drawing.Size(100, 26)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(670, 560)
        Me.btnCancel.Size = New System.Drawing.Size(100, 26)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ImageList16, ImageList16Olap
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        '
        'FrmMiniGraphConfiguration
        '
        Me.AcceptButton = Me.btnOk
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(782, 598)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.ButtonHelp)
        Me.Controls.Add(Me.ButtonRemoveMGforMeasure)
        Me.Controls.Add(Me.ButtonAddDefaultMGforMeasure)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LabelPin)
        Me.Controls.Add(Me.ComboSingleSerieColor)
        Me.Controls.Add(Me.LabelSingleSeriesColor)
        Me.Controls.Add(Me.ChkSingleSerieColor)
        Me.Controls.Add(Me.CheckBoxDataBarPercentAndValue)
        Me.Controls.Add(Me.ChkNMKNoDecimal)
        Me.Controls.Add(Me.ChkDataBarNumericNKM)
        Me.Controls.Add(Me.LabelDataBar)
        Me.Controls.Add(Me.ChkNumericValuesShortFormat)
        Me.Controls.Add(Me.ChkAvg)
        Me.Controls.Add(Me.ChkFirstLast)
        Me.Controls.Add(Me.ChkMMValues)
        Me.Controls.Add(Me.CheckBoxNumeric_Last)
        Me.Controls.Add(Me.CheckBoxNumeric_Sum)
        Me.Controls.Add(Me.CheckBoxNumeric_First)
        Me.Controls.Add(Me.LabelNumeric)
        Me.Controls.Add(Me.numFontSizeNumbersValues)
        Me.Controls.Add(Me.LablFontSizeNumerSize)
        Me.Controls.Add(Me.NumLegendFontSize)
        Me.Controls.Add(Me.Label_Legend_Font_Size)
        Me.Controls.Add(Me.NumLegendWidth)
        Me.Controls.Add(Me.Label_Legend_Width)
        Me.Controls.Add(Me.NumYrotation)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.NumXrotation)
        Me.Controls.Add(Me.LabelRotation)
        Me.Controls.Add(Me.NumFontSizeX)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.NumFontSize)
        Me.Controls.Add(Me.LabelFontSize)
        Me.Controls.Add(Me.NumBarSize)
        Me.Controls.Add(Me.LabelBarSize)
        Me.Controls.Add(Me.NumBarWidthPixel)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.NumOverlap)
        Me.Controls.Add(Me.LabelOverlap)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ChkSrafure3)
        Me.Controls.Add(Me.ChkSrafure2)
        Me.Controls.Add(Me.ChkSrafure1)
        Me.Controls.Add(Me.ChkSrafure)
        Me.Controls.Add(Me.ChkPinRelativeSize)
        Me.Controls.Add(Me.ChkXLabels)
        Me.Controls.Add(Me.ChkYnumbers)
        Me.Controls.Add(Me.chkYaxis)
        Me.Controls.Add(Me.chkXaxis)
        Me.Controls.Add(Me.chKLegend)
        Me.Controls.Add(Me.chkOutline)
        Me.Controls.Add(Me.ChkBackground)
        Me.Controls.Add(Me.chkMinMaxDots)
        Me.Controls.Add(Me.chkSpread)
        Me.Controls.Add(Me.chkRedish)
        Me.Controls.Add(Me.chkExceptions)
        Me.Controls.Add(Me.chkGrayscale)
        Me.Controls.Add(Me.chkStacked)
        Me.Controls.Add(Me.chkInverted)
        Me.Controls.Add(Me.chkMergeColumns)
        Me.Controls.Add(Me.chkMergeRows)
        Me.Controls.Add(Me.chkMaxY)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numHight)
        Me.Controls.Add(Me.chkHightAuto)
        Me.Controls.Add(Me.NumenumHight)
        Me.Controls.Add(Me.LabelHight)
        Me.Controls.Add(Me.chkWidthAuto)
        Me.Controls.Add(Me.numWidth)
        Me.Controls.Add(Me.LabelWidth)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnConfigurationSave)
        Me.Controls.Add(Me.btnConfigurationLoad)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnSchema)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.LblGraphType)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.LabelMGType)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMiniGraphConfiguration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MiniGraph"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
End Namespace
