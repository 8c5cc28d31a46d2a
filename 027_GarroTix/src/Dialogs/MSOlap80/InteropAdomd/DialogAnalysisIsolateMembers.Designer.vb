Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogAnalysisIsolateMembers
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseTab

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
        Me.components = New System.ComponentModel.Container
        Me.SuperTabPage1 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.ListViewControl = New System.Windows.Forms.ListView
        Me.CHPropertyName = New System.Windows.Forms.ColumnHeader
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GBReferenceDimension = New System.Windows.Forms.GroupBox
        Me.TextBoxDimension = New System.Windows.Forms.TextBox
        Me.GBMeasure = New System.Windows.Forms.GroupBox
        Me.ButtonSelectMeasure = New System.Windows.Forms.Button
        Me.TextBoxMeasure = New System.Windows.Forms.TextBox
        Me.TSUncheckAll = New System.Windows.Forms.Button
        Me.TSCheckAll = New System.Windows.Forms.Button
        Me.SuperTabPage2 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.TreeViewControl = New System.Windows.Forms.TreeView
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.ChkFilterColumnAxis = New System.Windows.Forms.CheckBox
        Me.ButtonRemoveGroup = New System.Windows.Forms.Button
        Me.ButtonAddGroup = New System.Windows.Forms.Button
        Me.GBConnector = New System.Windows.Forms.GroupBox
        Me.RBConnectorORNOT = New System.Windows.Forms.RadioButton
        Me.RBConnectorANDNOT = New System.Windows.Forms.RadioButton
        Me.RBConnectorOR = New System.Windows.Forms.RadioButton
        Me.RBConnectorAND = New System.Windows.Forms.RadioButton
        Me.GBValue = New System.Windows.Forms.GroupBox
        Me.C1Value = New C1.Win.C1Input.C1NumericEdit
        Me.GBOperator = New System.Windows.Forms.GroupBox
        Me.RBNotEqual = New System.Windows.Forms.RadioButton
        Me.RBGreaterEqual = New System.Windows.Forms.RadioButton
        Me.RBGreater = New System.Windows.Forms.RadioButton
        Me.RBEqual = New System.Windows.Forms.RadioButton
        Me.RBLessEqual = New System.Windows.Forms.RadioButton
        Me.RBLess = New System.Windows.Forms.RadioButton
        Me.ButtonNext = New System.Windows.Forms.Button
        Me.ButtonBack = New System.Windows.Forms.Button
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList32 = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.SuperTabPage1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GBReferenceDimension.SuspendLayout()
        Me.GBMeasure.SuspendLayout()
        Me.SuperTabPage2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GBConnector.SuspendLayout()
        Me.GBValue.SuspendLayout()
        CType(Me.C1Value, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBOperator.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 592, 50)
        Me.PanelTop.PanelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelText = "Show Me"
        Me.PanelTop.Size = New System.Drawing.Size(592, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonNext)
        Me.PanelBottom.Controls.Add(Me.ButtonBack)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 426)
        Me.PanelBottom.Size = New System.Drawing.Size(592, 40)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonOk, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonCancel, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonHelp, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonBack, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonNext, 0)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(500, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(405, 7)
        '
        'TabControlMain
        '
        Me.TabControlMain.SelectedPageIndex = 1
        Me.TabControlMain.SelectedTabPage = Me.SuperTabPage2
        Me.TabControlMain.Size = New System.Drawing.Size(592, 376)
        Me.TabControlMain.SuperTabPages.Add(Me.SuperTabPage1)
        Me.TabControlMain.SuperTabPages.Add(Me.SuperTabPage2)
        '
        'SuperTabPage1
        '
        Me.SuperTabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.Control = Nothing
        Me.SuperTabPage1.Controls.Add(Me.ListViewControl)
        Me.SuperTabPage1.Controls.Add(Me.Splitter2)
        Me.SuperTabPage1.Controls.Add(Me.Panel1)
        Me.SuperTabPage1.DrawBounds = New System.Drawing.Rectangle(3, 353, 53, 19)
        Me.SuperTabPage1.Image = Nothing
        Me.SuperTabPage1.ImageList = Nothing
        Me.SuperTabPage1.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage1.Name = "SuperTabPage1"
        Me.SuperTabPage1.Selected = False
        Me.SuperTabPage1.Size = New System.Drawing.Size(592, 353)
        Me.SuperTabPage1.StartFocus = Nothing
        Me.SuperTabPage1.TabIndex = 0
        Me.SuperTabPage1.Title = "Members"
        '
        'ListViewControl
        '
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.CheckBoxes = True
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 0)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(422, 353)
        Me.ListViewControl.TabIndex = 10
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        Me.CHPropertyName.Width = 375
        '
        'Splitter2
        '
        Me.Splitter2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter2.Location = New System.Drawing.Point(422, 0)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(4, 353)
        Me.Splitter2.TabIndex = 1
        Me.Splitter2.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel1.Controls.Add(Me.GBReferenceDimension)
        Me.Panel1.Controls.Add(Me.GBMeasure)
        Me.Panel1.Controls.Add(Me.TSUncheckAll)
        Me.Panel1.Controls.Add(Me.TSCheckAll)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(426, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(166, 353)
        Me.Panel1.TabIndex = 0
        '
        'GBReferenceDimension
        '
        Me.GBReferenceDimension.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBReferenceDimension.Controls.Add(Me.TextBoxDimension)
        Me.GBReferenceDimension.Location = New System.Drawing.Point(4, 5)
        Me.GBReferenceDimension.Name = "GBReferenceDimension"
        Me.GBReferenceDimension.Size = New System.Drawing.Size(158, 47)
        Me.GBReferenceDimension.TabIndex = 3
        Me.GBReferenceDimension.TabStop = False
        Me.GBReferenceDimension.Text = "Reference Dimension"
        '
        'TextBoxDimension
        '
        Me.TextBoxDimension.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxDimension.BackColor = System.Drawing.Color.White
        Me.TextBoxDimension.Location = New System.Drawing.Point(6, 18)
        Me.TextBoxDimension.Name = "TextBoxDimension"
        Me.TextBoxDimension.ReadOnly = True
        Me.TextBoxDimension.Size = New System.Drawing.Size(147, 21)
        Me.TextBoxDimension.TabIndex = 1
        '
        'GBMeasure
        '
        Me.GBMeasure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBMeasure.Controls.Add(Me.ButtonSelectMeasure)
        Me.GBMeasure.Controls.Add(Me.TextBoxMeasure)
        Me.GBMeasure.Location = New System.Drawing.Point(4, 91)
        Me.GBMeasure.Name = "GBMeasure"
        Me.GBMeasure.Size = New System.Drawing.Size(158, 77)
        Me.GBMeasure.TabIndex = 2
        Me.GBMeasure.TabStop = False
        Me.GBMeasure.Text = "Measure"
        '
        'ButtonSelectMeasure
        '
        Me.ButtonSelectMeasure.Location = New System.Drawing.Point(75, 43)
        Me.ButtonSelectMeasure.Name = "ButtonSelectMeasure"
        Me.ButtonSelectMeasure.Size = New System.Drawing.Size(75, 26)
        Me.ButtonSelectMeasure.TabIndex = 1
        Me.ButtonSelectMeasure.Text = "Select..."
        Me.ButtonSelectMeasure.UseVisualStyleBackColor = True
        '
        'TextBoxMeasure
        '
        Me.TextBoxMeasure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxMeasure.BackColor = System.Drawing.Color.White
        Me.TextBoxMeasure.Location = New System.Drawing.Point(5, 18)
        Me.TextBoxMeasure.Name = "TextBoxMeasure"
        Me.TextBoxMeasure.ReadOnly = True
        Me.TextBoxMeasure.Size = New System.Drawing.Size(147, 21)
        Me.TextBoxMeasure.TabIndex = 0
        '
        'TSUncheckAll
        '
        Me.TSUncheckAll.Location = New System.Drawing.Point(58, 281)
        Me.TSUncheckAll.Name = "TSUncheckAll"
        Me.TSUncheckAll.Size = New System.Drawing.Size(104, 26)
        Me.TSUncheckAll.TabIndex = 1
        Me.TSUncheckAll.Text = "Uncheck All"
        Me.TSUncheckAll.UseVisualStyleBackColor = True
        '
        'TSCheckAll
        '
        Me.TSCheckAll.Location = New System.Drawing.Point(58, 249)
        Me.TSCheckAll.Name = "TSCheckAll"
        Me.TSCheckAll.Size = New System.Drawing.Size(104, 26)
        Me.TSCheckAll.TabIndex = 0
        Me.TSCheckAll.Text = "Check All"
        Me.TSCheckAll.UseVisualStyleBackColor = True
        '
        'SuperTabPage2
        '
        Me.SuperTabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.Control = Nothing
        Me.SuperTabPage2.Controls.Add(Me.TreeViewControl)
        Me.SuperTabPage2.Controls.Add(Me.Splitter1)
        Me.SuperTabPage2.Controls.Add(Me.Panel2)
        Me.SuperTabPage2.DrawBounds = New System.Drawing.Rectangle(57, 353, 55, 19)
        Me.SuperTabPage2.Image = Nothing
        Me.SuperTabPage2.ImageList = Nothing
        Me.SuperTabPage2.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage2.Name = "SuperTabPage2"
        Me.SuperTabPage2.Selected = True
        Me.SuperTabPage2.Size = New System.Drawing.Size(592, 353)
        Me.SuperTabPage2.StartFocus = Nothing
        Me.SuperTabPage2.TabIndex = 1
        Me.SuperTabPage2.Title = "Condition"
        '
        'TreeViewControl
        '
        Me.TreeViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewControl.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewControl.Name = "TreeViewControl"
        Me.TreeViewControl.Size = New System.Drawing.Size(422, 353)
        Me.TreeViewControl.TabIndex = 5
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter1.Location = New System.Drawing.Point(422, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(4, 353)
        Me.Splitter1.TabIndex = 2
        Me.Splitter1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel2.Controls.Add(Me.ChkFilterColumnAxis)
        Me.Panel2.Controls.Add(Me.ButtonRemoveGroup)
        Me.Panel2.Controls.Add(Me.ButtonAddGroup)
        Me.Panel2.Controls.Add(Me.GBConnector)
        Me.Panel2.Controls.Add(Me.GBValue)
        Me.Panel2.Controls.Add(Me.GBOperator)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(426, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(166, 353)
        Me.Panel2.TabIndex = 1
        '
        'ChkFilterColumnAxis
        '
        Me.ChkFilterColumnAxis.AutoSize = True
        Me.ChkFilterColumnAxis.Checked = True
        Me.ChkFilterColumnAxis.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkFilterColumnAxis.Location = New System.Drawing.Point(6, 231)
        Me.ChkFilterColumnAxis.Name = "ChkFilterColumnAxis"
        Me.ChkFilterColumnAxis.Size = New System.Drawing.Size(93, 17)
        Me.ChkFilterColumnAxis.TabIndex = 7
        Me.ChkFilterColumnAxis.Text = "Filter Columns"
        Me.ChkFilterColumnAxis.UseVisualStyleBackColor = True
        '
        'ButtonRemoveGroup
        '
        Me.ButtonRemoveGroup.Enabled = False
        Me.ButtonRemoveGroup.Location = New System.Drawing.Point(74, 298)
        Me.ButtonRemoveGroup.Name = "ButtonRemoveGroup"
        Me.ButtonRemoveGroup.Size = New System.Drawing.Size(86, 40)
        Me.ButtonRemoveGroup.TabIndex = 6
        Me.ButtonRemoveGroup.Text = "Remove Group"
        Me.ButtonRemoveGroup.UseVisualStyleBackColor = True
        '
        'ButtonAddGroup
        '
        Me.ButtonAddGroup.Enabled = False
        Me.ButtonAddGroup.Location = New System.Drawing.Point(74, 254)
        Me.ButtonAddGroup.Name = "ButtonAddGroup"
        Me.ButtonAddGroup.Size = New System.Drawing.Size(86, 38)
        Me.ButtonAddGroup.TabIndex = 5
        Me.ButtonAddGroup.Text = "Add Group"
        Me.ButtonAddGroup.UseVisualStyleBackColor = True
        '
        'GBConnector
        '
        Me.GBConnector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBConnector.Controls.Add(Me.RBConnectorORNOT)
        Me.GBConnector.Controls.Add(Me.RBConnectorANDNOT)
        Me.GBConnector.Controls.Add(Me.RBConnectorOR)
        Me.GBConnector.Controls.Add(Me.RBConnectorAND)
        Me.GBConnector.Location = New System.Drawing.Point(4, 1)
        Me.GBConnector.Name = "GBConnector"
        Me.GBConnector.Size = New System.Drawing.Size(158, 68)
        Me.GBConnector.TabIndex = 4
        Me.GBConnector.TabStop = False
        Me.GBConnector.Text = "Connector"
        '
        'RBConnectorORNOT
        '
        Me.RBConnectorORNOT.AutoSize = True
        Me.RBConnectorORNOT.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBConnectorORNOT.Location = New System.Drawing.Point(80, 41)
        Me.RBConnectorORNOT.Name = "RBConnectorORNOT"
        Me.RBConnectorORNOT.Size = New System.Drawing.Size(66, 17)
        Me.RBConnectorORNOT.TabIndex = 4
        Me.RBConnectorORNOT.Text = "OR NOT"
        Me.RBConnectorORNOT.UseVisualStyleBackColor = True
        '
        'RBConnectorANDNOT
        '
        Me.RBConnectorANDNOT.AutoSize = True
        Me.RBConnectorANDNOT.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBConnectorANDNOT.Location = New System.Drawing.Point(80, 18)
        Me.RBConnectorANDNOT.Name = "RBConnectorANDNOT"
        Me.RBConnectorANDNOT.Size = New System.Drawing.Size(73, 17)
        Me.RBConnectorANDNOT.TabIndex = 3
        Me.RBConnectorANDNOT.Text = "AND NOT"
        Me.RBConnectorANDNOT.UseVisualStyleBackColor = True
        '
        'RBConnectorOR
        '
        Me.RBConnectorOR.AutoSize = True
        Me.RBConnectorOR.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBConnectorOR.Location = New System.Drawing.Point(12, 41)
        Me.RBConnectorOR.Name = "RBConnectorOR"
        Me.RBConnectorOR.Size = New System.Drawing.Size(41, 17)
        Me.RBConnectorOR.TabIndex = 1
        Me.RBConnectorOR.Text = "OR"
        Me.RBConnectorOR.UseVisualStyleBackColor = True
        '
        'RBConnectorAND
        '
        Me.RBConnectorAND.AutoSize = True
        Me.RBConnectorAND.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBConnectorAND.Location = New System.Drawing.Point(12, 18)
        Me.RBConnectorAND.Name = "RBConnectorAND"
        Me.RBConnectorAND.Size = New System.Drawing.Size(48, 17)
        Me.RBConnectorAND.TabIndex = 0
        Me.RBConnectorAND.Text = "AND"
        Me.RBConnectorAND.UseVisualStyleBackColor = True
        '
        'GBValue
        '
        Me.GBValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBValue.Controls.Add(Me.C1Value)
        Me.GBValue.Location = New System.Drawing.Point(4, 179)
        Me.GBValue.Name = "GBValue"
        Me.GBValue.Size = New System.Drawing.Size(158, 46)
        Me.GBValue.TabIndex = 3
        Me.GBValue.TabStop = False
        Me.GBValue.Text = "Value"
        '
        'C1Value
        '
        Me.C1Value.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1Value.BorderColor = System.Drawing.Color.FromArgb(CType(CType(177, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.C1Value.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.C1Value.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.C1Value.Calculator.VisualStyleBaseStyle = CType(2, C1.Win.C1Input.VisualStyle)
        Me.C1Value.DataType = GetType(Double)
        Me.C1Value.FormatType = CType(6, C1.Win.C1Input.FormatTypeEnum)
        Me.C1Value.Location = New System.Drawing.Point(8, 15)
        Me.C1Value.Name = "C1Value"
        Me.C1Value.Size = New System.Drawing.Size(142, 19)
        Me.C1Value.TabIndex = 4
        Me.C1Value.Tag = Nothing
        Me.C1Value.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1Value.VisibleButtons = CType(1, C1.Win.C1Input.DropDownControlButtonFlags)
        '
        'GBOperator
        '
        Me.GBOperator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBOperator.Controls.Add(Me.RBNotEqual)
        Me.GBOperator.Controls.Add(Me.RBGreaterEqual)
        Me.GBOperator.Controls.Add(Me.RBGreater)
        Me.GBOperator.Controls.Add(Me.RBEqual)
        Me.GBOperator.Controls.Add(Me.RBLessEqual)
        Me.GBOperator.Controls.Add(Me.RBLess)
        Me.GBOperator.Location = New System.Drawing.Point(4, 73)
        Me.GBOperator.Name = "GBOperator"
        Me.GBOperator.Size = New System.Drawing.Size(158, 95)
        Me.GBOperator.TabIndex = 2
        Me.GBOperator.TabStop = False
        Me.GBOperator.Text = "Operator"
        '
        'RBNotEqual
        '
        Me.RBNotEqual.AutoSize = True
        Me.RBNotEqual.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBNotEqual.Location = New System.Drawing.Point(80, 64)
        Me.RBNotEqual.Name = "RBNotEqual"
        Me.RBNotEqual.Size = New System.Drawing.Size(43, 17)
        Me.RBNotEqual.TabIndex = 5
        Me.RBNotEqual.Text = "<>"
        Me.RBNotEqual.UseVisualStyleBackColor = True
        '
        'RBGreaterEqual
        '
        Me.RBGreaterEqual.AutoSize = True
        Me.RBGreaterEqual.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBGreaterEqual.Location = New System.Drawing.Point(80, 41)
        Me.RBGreaterEqual.Name = "RBGreaterEqual"
        Me.RBGreaterEqual.Size = New System.Drawing.Size(43, 17)
        Me.RBGreaterEqual.TabIndex = 4
        Me.RBGreaterEqual.Text = ">="
        Me.RBGreaterEqual.UseVisualStyleBackColor = True
        '
        'RBGreater
        '
        Me.RBGreater.AutoSize = True
        Me.RBGreater.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBGreater.Location = New System.Drawing.Point(80, 18)
        Me.RBGreater.Name = "RBGreater"
        Me.RBGreater.Size = New System.Drawing.Size(34, 17)
        Me.RBGreater.TabIndex = 3
        Me.RBGreater.Text = ">"
        Me.RBGreater.UseVisualStyleBackColor = True
        '
        'RBEqual
        '
        Me.RBEqual.AutoSize = True
        Me.RBEqual.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBEqual.Location = New System.Drawing.Point(12, 64)
        Me.RBEqual.Name = "RBEqual"
        Me.RBEqual.Size = New System.Drawing.Size(34, 17)
        Me.RBEqual.TabIndex = 2
        Me.RBEqual.Text = "="
        Me.RBEqual.UseVisualStyleBackColor = True
        '
        'RBLessEqual
        '
        Me.RBLessEqual.AutoSize = True
        Me.RBLessEqual.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBLessEqual.Location = New System.Drawing.Point(12, 41)
        Me.RBLessEqual.Name = "RBLessEqual"
        Me.RBLessEqual.Size = New System.Drawing.Size(43, 17)
        Me.RBLessEqual.TabIndex = 1
        Me.RBLessEqual.Text = "<="
        Me.RBLessEqual.UseVisualStyleBackColor = True
        '
        'RBLess
        '
        Me.RBLess.AutoSize = True
        Me.RBLess.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBLess.Location = New System.Drawing.Point(12, 18)
        Me.RBLess.Name = "RBLess"
        Me.RBLess.Size = New System.Drawing.Size(34, 17)
        Me.RBLess.TabIndex = 0
        Me.RBLess.Text = "<"
        Me.RBLess.UseVisualStyleBackColor = True
        '
        'ButtonNext
        '
        Me.ButtonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNext.Enabled = False
        Me.ButtonNext.Location = New System.Drawing.Point(250, 6)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.Size = New System.Drawing.Size(88, 26)
        Me.ButtonNext.TabIndex = 6
        Me.ButtonNext.Text = "Next >"
        Me.ButtonNext.UseVisualStyleBackColor = True
        '
        'ButtonBack
        '
        Me.ButtonBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBack.Enabled = False
        Me.ButtonBack.Location = New System.Drawing.Point(156, 6)
        Me.ButtonBack.Name = "ButtonBack"
        Me.ButtonBack.Size = New System.Drawing.Size(88, 26)
        Me.ButtonBack.TabIndex = 5
        Me.ButtonBack.Text = "< Back"
        Me.ButtonBack.UseVisualStyleBackColor = True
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
        'ImageList32
        '
        Me.ImageList32.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList32.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList32.TransparentColor = System.Drawing.Color.Transparent
        '
        'DialogAnalysisIsolateMembers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(592, 466)
        Me.Name = "DialogAnalysisIsolateMembers"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Analysis"
        Me.PanelBottom.ResumeLayout(False)
        Me.SuperTabPage1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GBReferenceDimension.ResumeLayout(False)
        Me.GBReferenceDimension.PerformLayout()
        Me.GBMeasure.ResumeLayout(False)
        Me.GBMeasure.PerformLayout()
        Me.SuperTabPage2.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GBConnector.ResumeLayout(False)
        Me.GBConnector.PerformLayout()
        Me.GBValue.ResumeLayout(False)
        CType(Me.C1Value, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBOperator.ResumeLayout(False)
        Me.GBOperator.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SuperTabPage1 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage2 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TSCheckAll As System.Windows.Forms.Button
    Friend WithEvents TSUncheckAll As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents GBOperator As System.Windows.Forms.GroupBox
    Friend WithEvents GBValue As System.Windows.Forms.GroupBox
    Friend WithEvents C1Value As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents ButtonNext As System.Windows.Forms.Button
    Friend WithEvents ButtonBack As System.Windows.Forms.Button
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents GBMeasure As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonSelectMeasure As System.Windows.Forms.Button
    Friend WithEvents TextBoxMeasure As System.Windows.Forms.TextBox
    Friend WithEvents GBReferenceDimension As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxDimension As System.Windows.Forms.TextBox
    Friend WithEvents RBLess As System.Windows.Forms.RadioButton
    Friend WithEvents RBNotEqual As System.Windows.Forms.RadioButton
    Friend WithEvents RBGreaterEqual As System.Windows.Forms.RadioButton
    Friend WithEvents RBGreater As System.Windows.Forms.RadioButton
    Friend WithEvents RBEqual As System.Windows.Forms.RadioButton
    Friend WithEvents RBLessEqual As System.Windows.Forms.RadioButton
    Friend WithEvents GBConnector As System.Windows.Forms.GroupBox
    Friend WithEvents RBConnectorORNOT As System.Windows.Forms.RadioButton
    Friend WithEvents RBConnectorANDNOT As System.Windows.Forms.RadioButton
    Friend WithEvents RBConnectorOR As System.Windows.Forms.RadioButton
    Friend WithEvents RBConnectorAND As System.Windows.Forms.RadioButton
    Friend WithEvents TreeViewControl As System.Windows.Forms.TreeView
    Friend WithEvents ButtonRemoveGroup As System.Windows.Forms.Button
    Friend WithEvents ButtonAddGroup As System.Windows.Forms.Button
    Private WithEvents ImageList32 As System.Windows.Forms.ImageList
    Friend WithEvents ChkFilterColumnAxis As System.Windows.Forms.CheckBox
End Class
End Namespace
