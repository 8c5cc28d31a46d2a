<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogPopupParamListView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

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

    Friend WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents C1DateEditTime As C1.Win.C1Input.C1DateEdit
    Friend WithEvents C1DateEditMonth As C1.Win.C1Input.C1DateEdit
    Friend WithEvents C1NumericEditLong As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents C1NumericEditDouble As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents cmbLogicalOperatorValue As System.Windows.Forms.ComboBox
    Friend WithEvents chkBooleanValue As System.Windows.Forms.CheckBox
    Friend WithEvents txtStringValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelNewValue As System.Windows.Forms.Label
    Friend WithEvents txtOldValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelOldValue As System.Windows.Forms.Label
    Friend WithEvents LabelCreateGUID As System.Windows.Forms.Label
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents GroupBoxCulture As System.Windows.Forms.GroupBox
    Friend WithEvents cmbCultureInfo As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.ButtonHelp = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.C1DateEditTime = New C1.Win.C1Input.C1DateEdit
        Me.C1DateEditMonth = New C1.Win.C1Input.C1DateEdit
        Me.C1NumericEditLong = New C1.Win.C1Input.C1NumericEdit
        Me.C1NumericEditDouble = New C1.Win.C1Input.C1NumericEdit
        Me.cmbLogicalOperatorValue = New System.Windows.Forms.ComboBox
        Me.chkBooleanValue = New System.Windows.Forms.CheckBox
        Me.txtStringValue = New System.Windows.Forms.TextBox
        Me.LabelNewValue = New System.Windows.Forms.Label
        Me.txtOldValue = New System.Windows.Forms.TextBox
        Me.LabelOldValue = New System.Windows.Forms.Label
        Me.LabelCreateGUID = New System.Windows.Forms.Label
        Me.GroupBoxCulture = New System.Windows.Forms.GroupBox
        Me.cmbCultureInfo = New System.Windows.Forms.ComboBox
        Me.PanelBottom.SuspendLayout()
        CType(Me.C1DateEditTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1DateEditMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1NumericEditLong, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1NumericEditDouble, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxCulture.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.Transparent
        Me.PanelTop.BackColor1 = System.Drawing.Color.SteelBlue
        Me.PanelTop.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.None
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 420, 26)
        Me.PanelTop.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.PanelTop.Image = Nothing
        Me.PanelTop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelTop.ImageList = Nothing
        Me.PanelTop.ImagePositionLeft = True
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelBackgroundImage = Nothing
        Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.PanelTop.PanelForeColor = System.Drawing.Color.White
        Me.PanelTop.PanelText = "Predefined List"
        Me.PanelTop.Size = New System.Drawing.Size(420, 26)
        Me.PanelTop.SuperGradientColors = Nothing
        Me.PanelTop.TabIndex = 4
        Me.PanelTop.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 329)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(420, 40)
        Me.PanelBottom.TabIndex = 5
        '
        'ButtonHelp
        '
        Me.ButtonHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonHelp.Location = New System.Drawing.Point(3, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(88, 26)
        Me.ButtonHelp.TabIndex = 3
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCancel.Location = New System.Drawing.Point(320, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 26)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Enabled = False
        Me.ButtonOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOk.Location = New System.Drawing.Point(226, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 26)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Accept"
        Me.ButtonOk.UseVisualStyleBackColor = True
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
        'C1DateEditTime
        '
        Me.C1DateEditTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1DateEditTime.FormatType = CType(19, C1.Win.C1Input.FormatTypeEnum)
        Me.C1DateEditTime.Location = New System.Drawing.Point(71, 187)
        Me.C1DateEditTime.Name = "C1DateEditTime"
        Me.C1DateEditTime.Size = New System.Drawing.Size(337, 21)
        Me.C1DateEditTime.TabIndex = 58
        Me.C1DateEditTime.Tag = Nothing
        Me.C1DateEditTime.Visible = False
        '
        'C1DateEditMonth
        '
        Me.C1DateEditMonth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1DateEditMonth.Calendar.TitleBackColor = System.Drawing.SystemColors.AppWorkspace
        Me.C1DateEditMonth.FormatType = CType(18, C1.Win.C1Input.FormatTypeEnum)
        Me.C1DateEditMonth.Location = New System.Drawing.Point(71, 163)
        Me.C1DateEditMonth.Name = "C1DateEditMonth"
        Me.C1DateEditMonth.Size = New System.Drawing.Size(337, 21)
        Me.C1DateEditMonth.TabIndex = 57
        Me.C1DateEditMonth.Tag = Nothing
        Me.C1DateEditMonth.Visible = False
        '
        'C1NumericEditLong
        '
        Me.C1NumericEditLong.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1NumericEditLong.DataType = GetType(Integer)
        Me.C1NumericEditLong.FormatType = CType(6, C1.Win.C1Input.FormatTypeEnum)
        Me.C1NumericEditLong.Location = New System.Drawing.Point(71, 135)
        Me.C1NumericEditLong.Name = "C1NumericEditLong"
        Me.C1NumericEditLong.NumericInputKeys = CType(184, C1.Win.C1Input.NumericInputKeyFlags)
        Me.C1NumericEditLong.ParseInfo.NumberStyle = CType(479, C1.Win.C1Input.NumberStyleFlags)
        Me.C1NumericEditLong.Size = New System.Drawing.Size(337, 21)
        Me.C1NumericEditLong.TabIndex = 56
        Me.C1NumericEditLong.Tag = Nothing
        Me.C1NumericEditLong.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1NumericEditLong.Visible = False
        '
        'C1NumericEditDouble
        '
        Me.C1NumericEditDouble.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1NumericEditDouble.DataType = GetType(Double)
        Me.C1NumericEditDouble.FormatType = CType(6, C1.Win.C1Input.FormatTypeEnum)
        Me.C1NumericEditDouble.Location = New System.Drawing.Point(71, 107)
        Me.C1NumericEditDouble.Name = "C1NumericEditDouble"
        Me.C1NumericEditDouble.Size = New System.Drawing.Size(337, 21)
        Me.C1NumericEditDouble.TabIndex = 55
        Me.C1NumericEditDouble.Tag = Nothing
        Me.C1NumericEditDouble.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1NumericEditDouble.Visible = False
        '
        'cmbLogicalOperatorValue
        '
        Me.cmbLogicalOperatorValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbLogicalOperatorValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLogicalOperatorValue.Location = New System.Drawing.Point(71, 82)
        Me.cmbLogicalOperatorValue.Name = "cmbLogicalOperatorValue"
        Me.cmbLogicalOperatorValue.Size = New System.Drawing.Size(337, 21)
        Me.cmbLogicalOperatorValue.TabIndex = 54
        Me.cmbLogicalOperatorValue.Visible = False
        '
        'chkBooleanValue
        '
        Me.chkBooleanValue.AutoSize = True
        Me.chkBooleanValue.Location = New System.Drawing.Point(71, 214)
        Me.chkBooleanValue.Name = "chkBooleanValue"
        Me.chkBooleanValue.Size = New System.Drawing.Size(15, 14)
        Me.chkBooleanValue.TabIndex = 53
        Me.chkBooleanValue.Visible = False
        '
        'txtStringValue
        '
        Me.txtStringValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStringValue.Location = New System.Drawing.Point(71, 59)
        Me.txtStringValue.Name = "txtStringValue"
        Me.txtStringValue.Size = New System.Drawing.Size(337, 21)
        Me.txtStringValue.TabIndex = 52
        Me.txtStringValue.Visible = False
        '
        'LabelNewValue
        '
        Me.LabelNewValue.AutoSize = True
        Me.LabelNewValue.Location = New System.Drawing.Point(5, 63)
        Me.LabelNewValue.Name = "LabelNewValue"
        Me.LabelNewValue.Size = New System.Drawing.Size(57, 13)
        Me.LabelNewValue.TabIndex = 51
        Me.LabelNewValue.Text = "New Value"
        '
        'txtOldValue
        '
        Me.txtOldValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOldValue.Location = New System.Drawing.Point(71, 35)
        Me.txtOldValue.Name = "txtOldValue"
        Me.txtOldValue.Size = New System.Drawing.Size(337, 21)
        Me.txtOldValue.TabIndex = 50
        '
        'LabelOldValue
        '
        Me.LabelOldValue.AutoSize = True
        Me.LabelOldValue.Location = New System.Drawing.Point(5, 37)
        Me.LabelOldValue.Name = "LabelOldValue"
        Me.LabelOldValue.Size = New System.Drawing.Size(52, 13)
        Me.LabelOldValue.TabIndex = 49
        Me.LabelOldValue.Text = "Old Value"
        '
        'LabelCreateGUID
        '
        Me.LabelCreateGUID.AutoSize = True
        Me.LabelCreateGUID.BackColor = System.Drawing.Color.Transparent
        Me.LabelCreateGUID.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelCreateGUID.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelCreateGUID.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelCreateGUID.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelCreateGUID.Location = New System.Drawing.Point(68, 240)
        Me.LabelCreateGUID.Name = "LabelCreateGUID"
        Me.LabelCreateGUID.Size = New System.Drawing.Size(101, 13)
        Me.LabelCreateGUID.TabIndex = 59
        Me.LabelCreateGUID.Text = "        Create GUID"
        Me.LabelCreateGUID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelCreateGUID.Visible = False
        '
        'GroupBoxCulture
        '
        Me.GroupBoxCulture.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxCulture.Controls.Add(Me.cmbCultureInfo)
        Me.GroupBoxCulture.Location = New System.Drawing.Point(72, 253)
        Me.GroupBoxCulture.Name = "GroupBoxCulture"
        Me.GroupBoxCulture.Size = New System.Drawing.Size(335, 60)
        Me.GroupBoxCulture.TabIndex = 60
        Me.GroupBoxCulture.TabStop = False
        Me.GroupBoxCulture.Text = "Culture"
        Me.GroupBoxCulture.Visible = False
        '
        'cmbCultureInfo
        '
        Me.cmbCultureInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCultureInfo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCultureInfo.FormattingEnabled = True
        Me.cmbCultureInfo.Location = New System.Drawing.Point(8, 24)
        Me.cmbCultureInfo.Name = "cmbCultureInfo"
        Me.cmbCultureInfo.Size = New System.Drawing.Size(316, 21)
        Me.cmbCultureInfo.TabIndex = 0
        '
        'DialogPopupParamListView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(420, 369)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBoxCulture)
        Me.Controls.Add(Me.LabelCreateGUID)
        Me.Controls.Add(Me.C1DateEditTime)
        Me.Controls.Add(Me.C1DateEditMonth)
        Me.Controls.Add(Me.C1NumericEditLong)
        Me.Controls.Add(Me.C1NumericEditDouble)
        Me.Controls.Add(Me.cmbLogicalOperatorValue)
        Me.Controls.Add(Me.chkBooleanValue)
        Me.Controls.Add(Me.txtStringValue)
        Me.Controls.Add(Me.LabelNewValue)
        Me.Controls.Add(Me.txtOldValue)
        Me.Controls.Add(Me.LabelOldValue)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "DialogPopupParamListView"
        Me.Text = "Query Parameter Value"
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.C1DateEditTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1DateEditMonth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1NumericEditLong, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1NumericEditDouble, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxCulture.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
