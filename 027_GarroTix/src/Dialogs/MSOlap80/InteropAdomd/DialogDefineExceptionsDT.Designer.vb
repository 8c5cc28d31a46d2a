Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Dialogs.MSOlap80.InteropAdomd
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogDefineExceptionsDT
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogDefineExceptionsDT))
        Me.LabelSelectedMeasure = New System.Windows.Forms.Label()
        Me.LabelAvailableMeasures = New System.Windows.Forms.Label()
        Me.C1FlexSubstitutionList = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.CheckBoxExcludeEmptyCells = New System.Windows.Forms.CheckBox()
        Me.GroupBoxMinimum = New System.Windows.Forms.GroupBox()
        Me.GBMaxStyle = New System.Windows.Forms.GroupBox()
        Me.LabelSelectMinimumBorderColorHeader = New System.Windows.Forms.Label()
        Me.LabelPreviewMinimumHeader = New System.Windows.Forms.Label()
        Me.TextBoxMinimumBorderColorHeader = New System.Windows.Forms.TextBox()
        Me.LabelMinBorderColor = New System.Windows.Forms.Label()
        Me.LabelSelectMinimumForeColorHeader = New System.Windows.Forms.Label()
        Me.LabelSelectMinimumBackColorHeader = New System.Windows.Forms.Label()
        Me.LabelSelectMinimumFontHeader = New System.Windows.Forms.Label()
        Me.LabelMinPreview = New System.Windows.Forms.Label()
        Me.TextBoxMinimumForeColorHeader = New System.Windows.Forms.TextBox()
        Me.TextBoxMinimumBackColorHeader = New System.Windows.Forms.TextBox()
        Me.TextBoxMinimumFontHeader = New System.Windows.Forms.TextBox()
        Me.LabelMinForeColor = New System.Windows.Forms.Label()
        Me.LabelMinBackColor = New System.Windows.Forms.Label()
        Me.LabelMinFont = New System.Windows.Forms.Label()
        Me.C1MinimumValue = New C1.Win.C1Input.C1NumericEdit()
        Me.LabelMinValue = New System.Windows.Forms.Label()
        Me.GroupBoxMaximum = New System.Windows.Forms.GroupBox()
        Me.GBMinStyle = New System.Windows.Forms.GroupBox()
        Me.LabelSelectMaximumBorderColorHeader = New System.Windows.Forms.Label()
        Me.LabelPreviewMaximumHeader = New System.Windows.Forms.Label()
        Me.TextBoxMaximumBorderColorHeader = New System.Windows.Forms.TextBox()
        Me.LabelMaxBorderColor = New System.Windows.Forms.Label()
        Me.LabelSelectMaximumForeColorHeader = New System.Windows.Forms.Label()
        Me.LabelSelectMaximumBackColorHeader = New System.Windows.Forms.Label()
        Me.LabelSelectMaximumFontHeader = New System.Windows.Forms.Label()
        Me.LabelMaxPreview = New System.Windows.Forms.Label()
        Me.TextBoxMaximumForeColorHeader = New System.Windows.Forms.TextBox()
        Me.TextBoxMaximumBackColorHeader = New System.Windows.Forms.TextBox()
        Me.TextBoxMaximumFontHeader = New System.Windows.Forms.TextBox()
        Me.LabelMaxForeColor = New System.Windows.Forms.Label()
        Me.LabelMaxBackColor = New System.Windows.Forms.Label()
        Me.LabelMaxFont = New System.Windows.Forms.Label()
        Me.C1MaximumValue = New C1.Win.C1Input.C1NumericEdit()
        Me.LabelMaxValue = New System.Windows.Forms.Label()
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog()
        Me.DialogSelectFont = New System.Windows.Forms.FontDialog()
        Me.ImageList32 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxMinimum.SuspendLayout()
        Me.GBMaxStyle.SuspendLayout()
        CType(Me.C1MinimumValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxMaximum.SuspendLayout()
        Me.GBMinStyle.SuspendLayout()
        CType(Me.C1MaximumValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 590, 67)
        Me.PanelTop.PanelText = "Exceptions are selected values in the numeric part of the grid results that are b" & _
            "elow or equal or above or equal to some predefined value."
        Me.PanelTop.Size = New System.Drawing.Size(590, 67)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 532)
        Me.PanelBottom.Size = New System.Drawing.Size(590, 40)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.TabIndex = 10
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(491, 7)
        Me.ButtonCancel.TabIndex = 6
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(389, 7)
        Me.ButtonOk.TabIndex = 5
        '
        'LabelSelectedMeasure
        '
        Me.LabelSelectedMeasure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelSelectedMeasure.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelSelectedMeasure.Location = New System.Drawing.Point(185, 296)
        Me.LabelSelectedMeasure.Name = "LabelSelectedMeasure"
        Me.LabelSelectedMeasure.Size = New System.Drawing.Size(390, 16)
        Me.LabelSelectedMeasure.TabIndex = 27
        Me.LabelSelectedMeasure.Text = "Selected Measure :"
        '
        'LabelAvailableMeasures
        '
        Me.LabelAvailableMeasures.Location = New System.Drawing.Point(5, 70)
        Me.LabelAvailableMeasures.Name = "LabelAvailableMeasures"
        Me.LabelAvailableMeasures.Size = New System.Drawing.Size(103, 16)
        Me.LabelAvailableMeasures.TabIndex = 26
        Me.LabelAvailableMeasures.Text = "Available Measures"
        '
        'C1FlexSubstitutionList
        '
        Me.C1FlexSubstitutionList.AllowEditing = False
        Me.C1FlexSubstitutionList.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.C1FlexSubstitutionList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1FlexSubstitutionList.BackColor = System.Drawing.Color.White
        Me.C1FlexSubstitutionList.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.C1FlexSubstitutionList.ColumnInfo = "0,0,0,0,0,100,Columns:"
        Me.C1FlexSubstitutionList.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
        Me.C1FlexSubstitutionList.Location = New System.Drawing.Point(4, 99)
        Me.C1FlexSubstitutionList.Name = "C1FlexSubstitutionList"
        Me.C1FlexSubstitutionList.Rows.Count = 0
        Me.C1FlexSubstitutionList.Rows.DefaultSize = 20
        Me.C1FlexSubstitutionList.Rows.Fixed = 0
        Me.C1FlexSubstitutionList.ShowSortPosition = C1.Win.C1FlexGrid.ShowSortPositionEnum.None
        Me.C1FlexSubstitutionList.Size = New System.Drawing.Size(574, 190)
        Me.C1FlexSubstitutionList.StyleInfo = resources.GetString("C1FlexSubstitutionList.StyleInfo")
        Me.C1FlexSubstitutionList.TabIndex = 0
        '
        'CheckBoxExcludeEmptyCells
        '
        Me.CheckBoxExcludeEmptyCells.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxExcludeEmptyCells.Checked = True
        Me.CheckBoxExcludeEmptyCells.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxExcludeEmptyCells.Location = New System.Drawing.Point(4, 295)
        Me.CheckBoxExcludeEmptyCells.Name = "CheckBoxExcludeEmptyCells"
        Me.CheckBoxExcludeEmptyCells.Size = New System.Drawing.Size(178, 16)
        Me.CheckBoxExcludeEmptyCells.TabIndex = 24
        Me.CheckBoxExcludeEmptyCells.Text = "Exclude Empty cells"
        '
        'GroupBoxMinimum
        '
        Me.GroupBoxMinimum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxMinimum.Controls.Add(Me.GBMaxStyle)
        Me.GroupBoxMinimum.Controls.Add(Me.C1MinimumValue)
        Me.GroupBoxMinimum.Controls.Add(Me.LabelMinValue)
        Me.GroupBoxMinimum.Location = New System.Drawing.Point(4, 320)
        Me.GroupBoxMinimum.Name = "GroupBoxMinimum"
        Me.GroupBoxMinimum.Size = New System.Drawing.Size(296, 205)
        Me.GroupBoxMinimum.TabIndex = 23
        Me.GroupBoxMinimum.TabStop = False
        Me.GroupBoxMinimum.Text = "2"
        '
        'GBMaxStyle
        '
        Me.GBMaxStyle.Controls.Add(Me.LabelSelectMinimumBorderColorHeader)
        Me.GBMaxStyle.Controls.Add(Me.LabelPreviewMinimumHeader)
        Me.GBMaxStyle.Controls.Add(Me.TextBoxMinimumBorderColorHeader)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinBorderColor)
        Me.GBMaxStyle.Controls.Add(Me.LabelSelectMinimumForeColorHeader)
        Me.GBMaxStyle.Controls.Add(Me.LabelSelectMinimumBackColorHeader)
        Me.GBMaxStyle.Controls.Add(Me.LabelSelectMinimumFontHeader)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinPreview)
        Me.GBMaxStyle.Controls.Add(Me.TextBoxMinimumForeColorHeader)
        Me.GBMaxStyle.Controls.Add(Me.TextBoxMinimumBackColorHeader)
        Me.GBMaxStyle.Controls.Add(Me.TextBoxMinimumFontHeader)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinForeColor)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinBackColor)
        Me.GBMaxStyle.Controls.Add(Me.LabelMinFont)
        Me.GBMaxStyle.Location = New System.Drawing.Point(8, 51)
        Me.GBMaxStyle.Name = "GBMaxStyle"
        Me.GBMaxStyle.Size = New System.Drawing.Size(280, 149)
        Me.GBMaxStyle.TabIndex = 4
        Me.GBMaxStyle.TabStop = False
        Me.GBMaxStyle.Text = "2"
        '
        'LabelSelectMinimumBorderColorHeader
        '
        Me.LabelSelectMinimumBorderColorHeader.AutoSize = True
        Me.LabelSelectMinimumBorderColorHeader.BackColor = System.Drawing.Color.Transparent
        Me.LabelSelectMinimumBorderColorHeader.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelSelectMinimumBorderColorHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelSelectMinimumBorderColorHeader.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelSelectMinimumBorderColorHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMinimumBorderColorHeader.Location = New System.Drawing.Point(174, 97)
        Me.LabelSelectMinimumBorderColorHeader.Name = "LabelSelectMinimumBorderColorHeader"
        Me.LabelSelectMinimumBorderColorHeader.Size = New System.Drawing.Size(51, 13)
        Me.LabelSelectMinimumBorderColorHeader.TabIndex = 8
        Me.LabelSelectMinimumBorderColorHeader.Text = "Select..."
        Me.LabelSelectMinimumBorderColorHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMinimumBorderColorHeader.Visible = False
        '
        'LabelPreviewMinimumHeader
        '
        Me.LabelPreviewMinimumHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LabelPreviewMinimumHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelPreviewMinimumHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelPreviewMinimumHeader.Location = New System.Drawing.Point(77, 124)
        Me.LabelPreviewMinimumHeader.Name = "LabelPreviewMinimumHeader"
        Me.LabelPreviewMinimumHeader.Size = New System.Drawing.Size(176, 20)
        Me.LabelPreviewMinimumHeader.TabIndex = 9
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
        Me.TextBoxMinimumBorderColorHeader.TabIndex = 7
        Me.TextBoxMinimumBorderColorHeader.TabStop = False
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
        'LabelSelectMinimumForeColorHeader
        '
        Me.LabelSelectMinimumForeColorHeader.AutoSize = True
        Me.LabelSelectMinimumForeColorHeader.BackColor = System.Drawing.Color.Transparent
        Me.LabelSelectMinimumForeColorHeader.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelSelectMinimumForeColorHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelSelectMinimumForeColorHeader.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelSelectMinimumForeColorHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMinimumForeColorHeader.Location = New System.Drawing.Point(173, 72)
        Me.LabelSelectMinimumForeColorHeader.Name = "LabelSelectMinimumForeColorHeader"
        Me.LabelSelectMinimumForeColorHeader.Size = New System.Drawing.Size(51, 13)
        Me.LabelSelectMinimumForeColorHeader.TabIndex = 6
        Me.LabelSelectMinimumForeColorHeader.Text = "Select..."
        Me.LabelSelectMinimumForeColorHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelSelectMinimumBackColorHeader
        '
        Me.LabelSelectMinimumBackColorHeader.AutoSize = True
        Me.LabelSelectMinimumBackColorHeader.BackColor = System.Drawing.Color.Transparent
        Me.LabelSelectMinimumBackColorHeader.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelSelectMinimumBackColorHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelSelectMinimumBackColorHeader.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelSelectMinimumBackColorHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMinimumBackColorHeader.Location = New System.Drawing.Point(173, 48)
        Me.LabelSelectMinimumBackColorHeader.Name = "LabelSelectMinimumBackColorHeader"
        Me.LabelSelectMinimumBackColorHeader.Size = New System.Drawing.Size(51, 13)
        Me.LabelSelectMinimumBackColorHeader.TabIndex = 3
        Me.LabelSelectMinimumBackColorHeader.Text = "Select..."
        Me.LabelSelectMinimumBackColorHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelSelectMinimumFontHeader
        '
        Me.LabelSelectMinimumFontHeader.AutoSize = True
        Me.LabelSelectMinimumFontHeader.BackColor = System.Drawing.Color.Transparent
        Me.LabelSelectMinimumFontHeader.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelSelectMinimumFontHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelSelectMinimumFontHeader.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelSelectMinimumFontHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMinimumFontHeader.Location = New System.Drawing.Point(173, 24)
        Me.LabelSelectMinimumFontHeader.Name = "LabelSelectMinimumFontHeader"
        Me.LabelSelectMinimumFontHeader.Size = New System.Drawing.Size(51, 13)
        Me.LabelSelectMinimumFontHeader.TabIndex = 2
        Me.LabelSelectMinimumFontHeader.Text = "Select..."
        Me.LabelSelectMinimumFontHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMinimumFontHeader.Visible = False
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
        Me.TextBoxMinimumForeColorHeader.TabIndex = 5
        Me.TextBoxMinimumForeColorHeader.TabStop = False
        '
        'TextBoxMinimumBackColorHeader
        '
        Me.TextBoxMinimumBackColorHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBoxMinimumBackColorHeader.Location = New System.Drawing.Point(77, 45)
        Me.TextBoxMinimumBackColorHeader.Name = "TextBoxMinimumBackColorHeader"
        Me.TextBoxMinimumBackColorHeader.ReadOnly = True
        Me.TextBoxMinimumBackColorHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMinimumBackColorHeader.TabIndex = 3
        Me.TextBoxMinimumBackColorHeader.TabStop = False
        '
        'TextBoxMinimumFontHeader
        '
        Me.TextBoxMinimumFontHeader.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TextBoxMinimumFontHeader.Location = New System.Drawing.Point(77, 19)
        Me.TextBoxMinimumFontHeader.Name = "TextBoxMinimumFontHeader"
        Me.TextBoxMinimumFontHeader.ReadOnly = True
        Me.TextBoxMinimumFontHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMinimumFontHeader.TabIndex = 1
        Me.TextBoxMinimumFontHeader.TabStop = False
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
        'C1MinimumValue
        '
        Me.C1MinimumValue.BorderColor = System.Drawing.Color.FromArgb(CType(CType(177, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.C1MinimumValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.C1MinimumValue.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.C1MinimumValue.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.C1MinimumValue.CustomFormat = "###,###,###,###,###,###,###,###,###,###.####"
        Me.C1MinimumValue.DataType = GetType(Double)
        Me.C1MinimumValue.DisplayFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,###.####"
        Me.C1MinimumValue.DisplayFormat.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.C1MinimumValue.DisplayFormat.Inherit = CType((((C1.Win.C1Input.FormatInfoInheritFlags.NullText Or C1.Win.C1Input.FormatInfoInheritFlags.EmptyAsNull) _
                    Or C1.Win.C1Input.FormatInfoInheritFlags.TrimStart) _
                    Or C1.Win.C1Input.FormatInfoInheritFlags.TrimEnd), C1.Win.C1Input.FormatInfoInheritFlags)
        Me.C1MinimumValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,###.####"
        Me.C1MinimumValue.EditFormat.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.C1MinimumValue.EditFormat.Inherit = CType((((C1.Win.C1Input.FormatInfoInheritFlags.NullText Or C1.Win.C1Input.FormatInfoInheritFlags.EmptyAsNull) _
                    Or C1.Win.C1Input.FormatInfoInheritFlags.TrimStart) _
                    Or C1.Win.C1Input.FormatInfoInheritFlags.TrimEnd), C1.Win.C1Input.FormatInfoInheritFlags)
        Me.C1MinimumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.C1MinimumValue.Location = New System.Drawing.Point(81, 21)
        Me.C1MinimumValue.Name = "C1MinimumValue"
        Me.C1MinimumValue.Size = New System.Drawing.Size(192, 19)
        Me.C1MinimumValue.TabIndex = 1
        Me.C1MinimumValue.Tag = Nothing
        Me.C1MinimumValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1MinimumValue.Value = 0R
        Me.C1MinimumValue.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.UpDown
        '
        'LabelMinValue
        '
        Me.LabelMinValue.Location = New System.Drawing.Point(8, 27)
        Me.LabelMinValue.Name = "LabelMinValue"
        Me.LabelMinValue.Size = New System.Drawing.Size(64, 16)
        Me.LabelMinValue.TabIndex = 2
        Me.LabelMinValue.Text = "Value"
        '
        'GroupBoxMaximum
        '
        Me.GroupBoxMaximum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxMaximum.Controls.Add(Me.GBMinStyle)
        Me.GroupBoxMaximum.Controls.Add(Me.C1MaximumValue)
        Me.GroupBoxMaximum.Controls.Add(Me.LabelMaxValue)
        Me.GroupBoxMaximum.Location = New System.Drawing.Point(308, 319)
        Me.GroupBoxMaximum.Name = "GroupBoxMaximum"
        Me.GroupBoxMaximum.Size = New System.Drawing.Size(280, 206)
        Me.GroupBoxMaximum.TabIndex = 22
        Me.GroupBoxMaximum.TabStop = False
        Me.GroupBoxMaximum.Text = "3"
        '
        'GBMinStyle
        '
        Me.GBMinStyle.Controls.Add(Me.LabelSelectMaximumBorderColorHeader)
        Me.GBMinStyle.Controls.Add(Me.LabelPreviewMaximumHeader)
        Me.GBMinStyle.Controls.Add(Me.TextBoxMaximumBorderColorHeader)
        Me.GBMinStyle.Controls.Add(Me.LabelMaxBorderColor)
        Me.GBMinStyle.Controls.Add(Me.LabelSelectMaximumForeColorHeader)
        Me.GBMinStyle.Controls.Add(Me.LabelSelectMaximumBackColorHeader)
        Me.GBMinStyle.Controls.Add(Me.LabelSelectMaximumFontHeader)
        Me.GBMinStyle.Controls.Add(Me.LabelMaxPreview)
        Me.GBMinStyle.Controls.Add(Me.TextBoxMaximumForeColorHeader)
        Me.GBMinStyle.Controls.Add(Me.TextBoxMaximumBackColorHeader)
        Me.GBMinStyle.Controls.Add(Me.TextBoxMaximumFontHeader)
        Me.GBMinStyle.Controls.Add(Me.LabelMaxForeColor)
        Me.GBMinStyle.Controls.Add(Me.LabelMaxBackColor)
        Me.GBMinStyle.Controls.Add(Me.LabelMaxFont)
        Me.GBMinStyle.Location = New System.Drawing.Point(8, 50)
        Me.GBMinStyle.Name = "GBMinStyle"
        Me.GBMinStyle.Size = New System.Drawing.Size(264, 150)
        Me.GBMinStyle.TabIndex = 2
        Me.GBMinStyle.TabStop = False
        Me.GBMinStyle.Text = "Style"
        '
        'LabelSelectMaximumBorderColorHeader
        '
        Me.LabelSelectMaximumBorderColorHeader.AutoSize = True
        Me.LabelSelectMaximumBorderColorHeader.BackColor = System.Drawing.Color.Transparent
        Me.LabelSelectMaximumBorderColorHeader.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelSelectMaximumBorderColorHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelSelectMaximumBorderColorHeader.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelSelectMaximumBorderColorHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMaximumBorderColorHeader.Location = New System.Drawing.Point(172, 99)
        Me.LabelSelectMaximumBorderColorHeader.Name = "LabelSelectMaximumBorderColorHeader"
        Me.LabelSelectMaximumBorderColorHeader.Size = New System.Drawing.Size(51, 13)
        Me.LabelSelectMaximumBorderColorHeader.TabIndex = 8
        Me.LabelSelectMaximumBorderColorHeader.Text = "Select..."
        Me.LabelSelectMaximumBorderColorHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMaximumBorderColorHeader.Visible = False
        '
        'LabelPreviewMaximumHeader
        '
        Me.LabelPreviewMaximumHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LabelPreviewMaximumHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelPreviewMaximumHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelPreviewMaximumHeader.Location = New System.Drawing.Point(73, 122)
        Me.LabelPreviewMaximumHeader.Name = "LabelPreviewMaximumHeader"
        Me.LabelPreviewMaximumHeader.Size = New System.Drawing.Size(180, 20)
        Me.LabelPreviewMaximumHeader.TabIndex = 9
        Me.LabelPreviewMaximumHeader.Text = "12345"
        Me.LabelPreviewMaximumHeader.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBoxMaximumBorderColorHeader
        '
        Me.TextBoxMaximumBorderColorHeader.BackColor = System.Drawing.SystemColors.ControlDark
        Me.TextBoxMaximumBorderColorHeader.Location = New System.Drawing.Point(75, 97)
        Me.TextBoxMaximumBorderColorHeader.Name = "TextBoxMaximumBorderColorHeader"
        Me.TextBoxMaximumBorderColorHeader.ReadOnly = True
        Me.TextBoxMaximumBorderColorHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMaximumBorderColorHeader.TabIndex = 7
        Me.TextBoxMaximumBorderColorHeader.TabStop = False
        '
        'LabelMaxBorderColor
        '
        Me.LabelMaxBorderColor.Location = New System.Drawing.Point(4, 97)
        Me.LabelMaxBorderColor.Name = "LabelMaxBorderColor"
        Me.LabelMaxBorderColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelMaxBorderColor.TabIndex = 78
        Me.LabelMaxBorderColor.Text = "BorderColor"
        '
        'LabelSelectMaximumForeColorHeader
        '
        Me.LabelSelectMaximumForeColorHeader.AutoSize = True
        Me.LabelSelectMaximumForeColorHeader.BackColor = System.Drawing.Color.Transparent
        Me.LabelSelectMaximumForeColorHeader.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelSelectMaximumForeColorHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelSelectMaximumForeColorHeader.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelSelectMaximumForeColorHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMaximumForeColorHeader.Location = New System.Drawing.Point(173, 72)
        Me.LabelSelectMaximumForeColorHeader.Name = "LabelSelectMaximumForeColorHeader"
        Me.LabelSelectMaximumForeColorHeader.Size = New System.Drawing.Size(51, 13)
        Me.LabelSelectMaximumForeColorHeader.TabIndex = 6
        Me.LabelSelectMaximumForeColorHeader.Text = "Select..."
        Me.LabelSelectMaximumForeColorHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelSelectMaximumBackColorHeader
        '
        Me.LabelSelectMaximumBackColorHeader.AutoSize = True
        Me.LabelSelectMaximumBackColorHeader.BackColor = System.Drawing.Color.Transparent
        Me.LabelSelectMaximumBackColorHeader.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelSelectMaximumBackColorHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelSelectMaximumBackColorHeader.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelSelectMaximumBackColorHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMaximumBackColorHeader.Location = New System.Drawing.Point(173, 48)
        Me.LabelSelectMaximumBackColorHeader.Name = "LabelSelectMaximumBackColorHeader"
        Me.LabelSelectMaximumBackColorHeader.Size = New System.Drawing.Size(51, 13)
        Me.LabelSelectMaximumBackColorHeader.TabIndex = 4
        Me.LabelSelectMaximumBackColorHeader.Text = "Select..."
        Me.LabelSelectMaximumBackColorHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelSelectMaximumFontHeader
        '
        Me.LabelSelectMaximumFontHeader.AutoSize = True
        Me.LabelSelectMaximumFontHeader.BackColor = System.Drawing.Color.Transparent
        Me.LabelSelectMaximumFontHeader.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelSelectMaximumFontHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelSelectMaximumFontHeader.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelSelectMaximumFontHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMaximumFontHeader.Location = New System.Drawing.Point(173, 24)
        Me.LabelSelectMaximumFontHeader.Name = "LabelSelectMaximumFontHeader"
        Me.LabelSelectMaximumFontHeader.Size = New System.Drawing.Size(51, 13)
        Me.LabelSelectMaximumFontHeader.TabIndex = 2
        Me.LabelSelectMaximumFontHeader.Text = "Select..."
        Me.LabelSelectMaximumFontHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSelectMaximumFontHeader.Visible = False
        '
        'LabelMaxPreview
        '
        Me.LabelMaxPreview.Location = New System.Drawing.Point(4, 125)
        Me.LabelMaxPreview.Name = "LabelMaxPreview"
        Me.LabelMaxPreview.Size = New System.Drawing.Size(64, 16)
        Me.LabelMaxPreview.TabIndex = 74
        Me.LabelMaxPreview.Text = "Preview"
        '
        'TextBoxMaximumForeColorHeader
        '
        Me.TextBoxMaximumForeColorHeader.BackColor = System.Drawing.SystemColors.ControlText
        Me.TextBoxMaximumForeColorHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TextBoxMaximumForeColorHeader.Location = New System.Drawing.Point(75, 72)
        Me.TextBoxMaximumForeColorHeader.Name = "TextBoxMaximumForeColorHeader"
        Me.TextBoxMaximumForeColorHeader.ReadOnly = True
        Me.TextBoxMaximumForeColorHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMaximumForeColorHeader.TabIndex = 5
        Me.TextBoxMaximumForeColorHeader.TabStop = False
        '
        'TextBoxMaximumBackColorHeader
        '
        Me.TextBoxMaximumBackColorHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBoxMaximumBackColorHeader.Location = New System.Drawing.Point(75, 45)
        Me.TextBoxMaximumBackColorHeader.Name = "TextBoxMaximumBackColorHeader"
        Me.TextBoxMaximumBackColorHeader.ReadOnly = True
        Me.TextBoxMaximumBackColorHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMaximumBackColorHeader.TabIndex = 3
        Me.TextBoxMaximumBackColorHeader.TabStop = False
        '
        'TextBoxMaximumFontHeader
        '
        Me.TextBoxMaximumFontHeader.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TextBoxMaximumFontHeader.Location = New System.Drawing.Point(75, 19)
        Me.TextBoxMaximumFontHeader.Name = "TextBoxMaximumFontHeader"
        Me.TextBoxMaximumFontHeader.ReadOnly = True
        Me.TextBoxMaximumFontHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMaximumFontHeader.TabIndex = 1
        Me.TextBoxMaximumFontHeader.TabStop = False
        Me.TextBoxMaximumFontHeader.Text = "CubePlayer"
        '
        'LabelMaxForeColor
        '
        Me.LabelMaxForeColor.Location = New System.Drawing.Point(5, 72)
        Me.LabelMaxForeColor.Name = "LabelMaxForeColor"
        Me.LabelMaxForeColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelMaxForeColor.TabIndex = 70
        Me.LabelMaxForeColor.Text = "ForeColor"
        '
        'LabelMaxBackColor
        '
        Me.LabelMaxBackColor.Location = New System.Drawing.Point(5, 48)
        Me.LabelMaxBackColor.Name = "LabelMaxBackColor"
        Me.LabelMaxBackColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelMaxBackColor.TabIndex = 69
        Me.LabelMaxBackColor.Text = "BackColor"
        '
        'LabelMaxFont
        '
        Me.LabelMaxFont.Location = New System.Drawing.Point(5, 24)
        Me.LabelMaxFont.Name = "LabelMaxFont"
        Me.LabelMaxFont.Size = New System.Drawing.Size(64, 16)
        Me.LabelMaxFont.TabIndex = 68
        Me.LabelMaxFont.Text = "Font"
        '
        'C1MaximumValue
        '
        Me.C1MaximumValue.BorderColor = System.Drawing.Color.FromArgb(CType(CType(177, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.C1MaximumValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.C1MaximumValue.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.C1MaximumValue.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.C1MaximumValue.CustomFormat = "###,###,###,###,###,###,###,###,###,###.####"
        Me.C1MaximumValue.DataType = GetType(Double)
        Me.C1MaximumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.C1MaximumValue.Location = New System.Drawing.Point(81, 20)
        Me.C1MaximumValue.Name = "C1MaximumValue"
        Me.C1MaximumValue.Size = New System.Drawing.Size(192, 19)
        Me.C1MaximumValue.TabIndex = 2
        Me.C1MaximumValue.Tag = Nothing
        Me.C1MaximumValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1MaximumValue.Value = 0R
        Me.C1MaximumValue.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.UpDown
        '
        'LabelMaxValue
        '
        Me.LabelMaxValue.Location = New System.Drawing.Point(8, 26)
        Me.LabelMaxValue.Name = "LabelMaxValue"
        Me.LabelMaxValue.Size = New System.Drawing.Size(64, 16)
        Me.LabelMaxValue.TabIndex = 2
        Me.LabelMaxValue.Text = "Value"
        '
        'ImageList32
        '
        Me.ImageList32.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList32.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList32.TransparentColor = System.Drawing.Color.Transparent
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
        'DialogDefineExceptionsDT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(590, 572)
        Me.Controls.Add(Me.LabelSelectedMeasure)
        Me.Controls.Add(Me.LabelAvailableMeasures)
        Me.Controls.Add(Me.C1FlexSubstitutionList)
        Me.Controls.Add(Me.CheckBoxExcludeEmptyCells)
        Me.Controls.Add(Me.GroupBoxMinimum)
        Me.Controls.Add(Me.GroupBoxMaximum)
        Me.Name = "DialogDefineExceptionsDT"
        Me.Text = "Define Exceptions"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxMaximum, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxMinimum, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxExcludeEmptyCells, 0)
        Me.Controls.SetChildIndex(Me.C1FlexSubstitutionList, 0)
        Me.Controls.SetChildIndex(Me.LabelAvailableMeasures, 0)
        Me.Controls.SetChildIndex(Me.LabelSelectedMeasure, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxMinimum.ResumeLayout(False)
        Me.GBMaxStyle.ResumeLayout(False)
        Me.GBMaxStyle.PerformLayout()
        CType(Me.C1MinimumValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxMaximum.ResumeLayout(False)
        Me.GBMinStyle.ResumeLayout(False)
        Me.GBMinStyle.PerformLayout()
        CType(Me.C1MaximumValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelSelectedMeasure As System.Windows.Forms.Label
    Friend WithEvents LabelAvailableMeasures As System.Windows.Forms.Label
    Protected Friend WithEvents C1FlexSubstitutionList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents CheckBoxExcludeEmptyCells As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxMinimum As System.Windows.Forms.GroupBox
    Friend WithEvents GBMaxStyle As System.Windows.Forms.GroupBox
    Friend WithEvents LabelSelectMinimumBorderColorHeader As System.Windows.Forms.Label
    Friend WithEvents LabelPreviewMinimumHeader As System.Windows.Forms.Label
    Friend WithEvents TextBoxMinimumBorderColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents LabelMinBorderColor As System.Windows.Forms.Label
    Friend WithEvents LabelSelectMinimumForeColorHeader As System.Windows.Forms.Label
    Friend WithEvents LabelSelectMinimumBackColorHeader As System.Windows.Forms.Label
    Friend WithEvents LabelSelectMinimumFontHeader As System.Windows.Forms.Label
    Friend WithEvents LabelMinPreview As System.Windows.Forms.Label
    Friend WithEvents TextBoxMinimumForeColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMinimumBackColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMinimumFontHeader As System.Windows.Forms.TextBox
    Friend WithEvents LabelMinForeColor As System.Windows.Forms.Label
    Friend WithEvents LabelMinBackColor As System.Windows.Forms.Label
    Friend WithEvents LabelMinFont As System.Windows.Forms.Label
    Friend WithEvents C1MinimumValue As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents LabelMinValue As System.Windows.Forms.Label
    Friend WithEvents GroupBoxMaximum As System.Windows.Forms.GroupBox
    Friend WithEvents GBMinStyle As System.Windows.Forms.GroupBox
    Friend WithEvents LabelSelectMaximumBorderColorHeader As System.Windows.Forms.Label
    Friend WithEvents LabelPreviewMaximumHeader As System.Windows.Forms.Label
    Friend WithEvents TextBoxMaximumBorderColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents LabelMaxBorderColor As System.Windows.Forms.Label
    Friend WithEvents LabelSelectMaximumForeColorHeader As System.Windows.Forms.Label
    Friend WithEvents LabelSelectMaximumBackColorHeader As System.Windows.Forms.Label
    Friend WithEvents LabelSelectMaximumFontHeader As System.Windows.Forms.Label
    Friend WithEvents LabelMaxPreview As System.Windows.Forms.Label
    Friend WithEvents TextBoxMaximumForeColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMaximumBackColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMaximumFontHeader As System.Windows.Forms.TextBox
    Friend WithEvents LabelMaxForeColor As System.Windows.Forms.Label
    Friend WithEvents LabelMaxBackColor As System.Windows.Forms.Label
    Friend WithEvents LabelMaxFont As System.Windows.Forms.Label
    Friend WithEvents C1MaximumValue As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents LabelMaxValue As System.Windows.Forms.Label
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Private WithEvents ImageList32 As System.Windows.Forms.ImageList
End Class
End Namespace
