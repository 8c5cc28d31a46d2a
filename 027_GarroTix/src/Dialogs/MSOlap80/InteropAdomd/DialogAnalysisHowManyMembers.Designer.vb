Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogAnalysisHowManyMembers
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
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.LabelthroughMeasure = New System.Windows.Forms.Label
        Me.LabelMeasure = New System.Windows.Forms.Label
        Me.LabelColumns = New System.Windows.Forms.Label
        Me.LabelOperator = New System.Windows.Forms.Label
        Me.LabelRows = New System.Windows.Forms.Label
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ChkSummary = New System.Windows.Forms.CheckBox
        Me.GBValue = New System.Windows.Forms.GroupBox
        Me.C1Value = New C1.Win.C1Input.C1NumericEdit
        Me.GBOperator = New System.Windows.Forms.GroupBox
        Me.RBNotEqual = New System.Windows.Forms.RadioButton
        Me.RBGreaterEqual = New System.Windows.Forms.RadioButton
        Me.RBGreater = New System.Windows.Forms.RadioButton
        Me.RBEqual = New System.Windows.Forms.RadioButton
        Me.RBLessEqual = New System.Windows.Forms.RadioButton
        Me.RBLess = New System.Windows.Forms.RadioButton
        Me.GBReferenceDimension = New System.Windows.Forms.GroupBox
        Me.TextBoxDimension = New System.Windows.Forms.TextBox
        Me.GBMeasure = New System.Windows.Forms.GroupBox
        Me.ButtonSelectMeasure = New System.Windows.Forms.Button
        Me.TextBoxMeasure = New System.Windows.Forms.TextBox
        Me.SuperTabPage2 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.LabelMeasure2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.LabelOperator2 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.RBCheckNonNullsOnly = New System.Windows.Forms.RadioButton
        Me.RBNullAs0 = New System.Windows.Forms.RadioButton
        Me.RBCheckNullsOnly = New System.Windows.Forms.RadioButton
        Me.RBNullasNull = New System.Windows.Forms.RadioButton
        Me.GBOperator2 = New System.Windows.Forms.GroupBox
        Me.RBNotEqual2 = New System.Windows.Forms.RadioButton
        Me.RBGreaterEqual2 = New System.Windows.Forms.RadioButton
        Me.RBGreater2 = New System.Windows.Forms.RadioButton
        Me.RBEqual2 = New System.Windows.Forms.RadioButton
        Me.RBLessEqual2 = New System.Windows.Forms.RadioButton
        Me.RBLess2 = New System.Windows.Forms.RadioButton
        Me.GBValue2 = New System.Windows.Forms.GroupBox
        Me.C1Value2 = New C1.Win.C1Input.C1NumericEdit
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.TextBoxMeasure2 = New System.Windows.Forms.TextBox
        Me.ImageList32 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonNext = New System.Windows.Forms.Button
        Me.ButtonBack = New System.Windows.Forms.Button
        Me.PanelBottom.SuspendLayout()
        Me.SuperTabPage1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GBValue.SuspendLayout()
        CType(Me.C1Value, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBOperator.SuspendLayout()
        Me.GBReferenceDimension.SuspendLayout()
        Me.GBMeasure.SuspendLayout()
        Me.SuperTabPage2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GBOperator2.SuspendLayout()
        Me.GBValue2.SuspendLayout()
        CType(Me.C1Value2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        'PanelTop
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 542, 50)
        Me.PanelTop.PanelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelText = "How Many..."
        Me.PanelTop.Size = New System.Drawing.Size(542, 50)
        'PanelBottom
        Me.PanelBottom.Controls.Add(Me.ButtonNext)
        Me.PanelBottom.Controls.Add(Me.ButtonBack)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 385)
        Me.PanelBottom.Size = New System.Drawing.Size(542, 40)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonOk, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonCancel, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonHelp, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonBack, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonNext, 0)
        'ButtonCancel
        Me.ButtonCancel.Location = New System.Drawing.Point(449, 7)
        'ButtonOk
        Me.ButtonOk.Location = New System.Drawing.Point(360, 7)
        'TabControlMain
        Me.TabControlMain.BackColor = System.Drawing.Color.White
        Me.TabControlMain.HideTabs = True
        Me.TabControlMain.SelectedPageIndex = 0
        Me.TabControlMain.SelectedTabPage = Me.SuperTabPage1
        Me.TabControlMain.Size = New System.Drawing.Size(542, 335)
        Me.TabControlMain.SuperTabPages.Add(Me.SuperTabPage1)
        Me.TabControlMain.SuperTabPages.Add(Me.SuperTabPage2)
        Me.TabControlMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        'SuperTabPage1
        Me.SuperTabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.BackColor1 = System.Drawing.Color.White
        Me.SuperTabPage1.BackColor2 = System.Drawing.Color.White
        Me.SuperTabPage1.Control = Nothing
        Me.SuperTabPage1.Controls.Add(Me.Panel2)
        Me.SuperTabPage1.Controls.Add(Me.Splitter2)
        Me.SuperTabPage1.Controls.Add(Me.Panel1)
        Me.SuperTabPage1.DrawBounds = New System.Drawing.Rectangle(3, 312, 64, 19)
        Me.SuperTabPage1.Image = Nothing
        Me.SuperTabPage1.ImageList = Nothing
        Me.SuperTabPage1.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage1.Name = "SuperTabPage1"
        Me.SuperTabPage1.Selected = True
        Me.SuperTabPage1.Size = New System.Drawing.Size(542, 335)
        Me.SuperTabPage1.StartFocus = Nothing
        Me.SuperTabPage1.TabIndex = 0
        Me.SuperTabPage1.Title = "Condition 1"
        'Panel2
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.LabelthroughMeasure)
        Me.Panel2.Controls.Add(Me.LabelMeasure)
        Me.Panel2.Controls.Add(Me.LabelColumns)
        Me.Panel2.Controls.Add(Me.LabelOperator)
        Me.Panel2.Controls.Add(Me.LabelRows)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(372, 335)
        Me.Panel2.TabIndex = 11
        'LabelthroughMeasure
        Me.LabelthroughMeasure.AutoSize = True
        Me.LabelthroughMeasure.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelthroughMeasure.Location = New System.Drawing.Point(12, 105)
        Me.LabelthroughMeasure.Name = "LabelthroughMeasure"
        Me.LabelthroughMeasure.Size = New System.Drawing.Size(128, 16)
        Me.LabelthroughMeasure.TabIndex = 5
        Me.LabelthroughMeasure.Text = "through the measure"
        'LabelMeasure
        Me.LabelMeasure.AutoSize = True
        Me.LabelMeasure.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelMeasure.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelMeasure.Location = New System.Drawing.Point(12, 132)
        Me.LabelMeasure.Name = "LabelMeasure"
        Me.LabelMeasure.Size = New System.Drawing.Size(76, 16)
        Me.LabelMeasure.TabIndex = 4
        Me.LabelMeasure.Text = "[Measure]"
        'LabelColumns
        Me.LabelColumns.AutoSize = True
        Me.LabelColumns.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelColumns.Location = New System.Drawing.Point(12, 77)
        Me.LabelColumns.Name = "LabelColumns"
        Me.LabelColumns.Size = New System.Drawing.Size(144, 16)
        Me.LabelColumns.TabIndex = 3
        Me.LabelColumns.Text = "members from columns"
        'LabelOperator
        Me.LabelOperator.AutoSize = True
        Me.LabelOperator.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelOperator.ForeColor = System.Drawing.Color.Red
        Me.LabelOperator.Location = New System.Drawing.Point(12, 48)
        Me.LabelOperator.Name = "LabelOperator"
        Me.LabelOperator.Size = New System.Drawing.Size(30, 16)
        Me.LabelOperator.TabIndex = 1
        Me.LabelOperator.Text = ">="
        'LabelRows
        Me.LabelRows.AutoSize = True
        Me.LabelRows.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelRows.Location = New System.Drawing.Point(10, 17)
        Me.LabelRows.Name = "LabelRows"
        Me.LabelRows.Size = New System.Drawing.Size(301, 16)
        Me.LabelRows.TabIndex = 0
        Me.LabelRows.Text = "How many members from rows have relations with"
        'Splitter2
        Me.Splitter2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter2.Location = New System.Drawing.Point(372, 0)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(4, 335)
        Me.Splitter2.TabIndex = 10
        Me.Splitter2.TabStop = False
        'Panel1
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel1.Controls.Add(Me.ChkSummary)
        Me.Panel1.Controls.Add(Me.GBValue)
        Me.Panel1.Controls.Add(Me.GBOperator)
        Me.Panel1.Controls.Add(Me.GBReferenceDimension)
        Me.Panel1.Controls.Add(Me.GBMeasure)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(376, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(166, 335)
        Me.Panel1.TabIndex = 9
        'ChkSummary
        Me.ChkSummary.AutoSize = True
        Me.ChkSummary.Location = New System.Drawing.Point(8, 301)
        Me.ChkSummary.Name = "ChkSummary"
        Me.ChkSummary.Size = New System.Drawing.Size(95, 17)
        Me.ChkSummary.TabIndex = 6
        Me.ChkSummary.Text = "Summary Only"
        Me.ChkSummary.UseVisualStyleBackColor = True
        'GBValue
        Me.GBValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBValue.Controls.Add(Me.C1Value)
        Me.GBValue.Location = New System.Drawing.Point(4, 240)
        Me.GBValue.Name = "GBValue"
        Me.GBValue.Size = New System.Drawing.Size(158, 46)
        Me.GBValue.TabIndex = 5
        Me.GBValue.TabStop = False
        Me.GBValue.Text = "Value"
        'C1Value
        Me.C1Value.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1Value.BorderColor = System.Drawing.Color.FromArgb(CType(CType(177, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(214, Byte), Integer))
        Me.C1Value.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.C1Value.Calculator.AccessibleName = "aaa"
        Me.C1Value.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.C1Value.Calculator.VisualStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.C1Value.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.C1Value.DataType = GetType(Integer)
        Me.C1Value.FormatType = C1.Win.C1Input.FormatTypeEnum.Numeric
        Me.C1Value.Location = New System.Drawing.Point(8, 15)
        Me.C1Value.Name = "C1Value"
        Me.C1Value.ParseInfo.FormatType = C1.Win.C1Input.FormatTypeEnum.Numeric
        Me.C1Value.ParseInfo.Inherit = CType(253, C1.Win.C1Input.ParseInfoInheritFlags)
        Me.C1Value.Size = New System.Drawing.Size(142, 19)
        Me.C1Value.TabIndex = 4
        Me.C1Value.Tag = Nothing
        Me.C1Value.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1Value.Value = 0
        Me.C1Value.VisibleButtons = CType(2, C1.Win.C1Input.DropDownControlButtonFlags)
        Me.C1Value.VisualStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.C1Value.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        'GBOperator
        Me.GBOperator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBOperator.Controls.Add(Me.RBNotEqual)
        Me.GBOperator.Controls.Add(Me.RBGreaterEqual)
        Me.GBOperator.Controls.Add(Me.RBGreater)
        Me.GBOperator.Controls.Add(Me.RBEqual)
        Me.GBOperator.Controls.Add(Me.RBLessEqual)
        Me.GBOperator.Controls.Add(Me.RBLess)
        Me.GBOperator.Location = New System.Drawing.Point(4, 55)
        Me.GBOperator.Name = "GBOperator"
        Me.GBOperator.Size = New System.Drawing.Size(158, 95)
        Me.GBOperator.TabIndex = 4
        Me.GBOperator.TabStop = False
        Me.GBOperator.Text = "Operator"
        'RBNotEqual
        Me.RBNotEqual.AutoSize = True
        Me.RBNotEqual.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBNotEqual.Location = New System.Drawing.Point(80, 64)
        Me.RBNotEqual.Name = "RBNotEqual"
        Me.RBNotEqual.Size = New System.Drawing.Size(43, 17)
        Me.RBNotEqual.TabIndex = 5
        Me.RBNotEqual.Text = "<>"
        Me.RBNotEqual.UseVisualStyleBackColor = True
        'RBGreaterEqual
        Me.RBGreaterEqual.AutoSize = True
        Me.RBGreaterEqual.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBGreaterEqual.Location = New System.Drawing.Point(80, 41)
        Me.RBGreaterEqual.Name = "RBGreaterEqual"
        Me.RBGreaterEqual.Size = New System.Drawing.Size(43, 17)
        Me.RBGreaterEqual.TabIndex = 4
        Me.RBGreaterEqual.Text = ">="
        Me.RBGreaterEqual.UseVisualStyleBackColor = True
        'RBGreater
        Me.RBGreater.AutoSize = True
        Me.RBGreater.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBGreater.Location = New System.Drawing.Point(80, 18)
        Me.RBGreater.Name = "RBGreater"
        Me.RBGreater.Size = New System.Drawing.Size(34, 17)
        Me.RBGreater.TabIndex = 3
        Me.RBGreater.Text = ">"
        Me.RBGreater.UseVisualStyleBackColor = True
        'RBEqual
        Me.RBEqual.AutoSize = True
        Me.RBEqual.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBEqual.Location = New System.Drawing.Point(12, 64)
        Me.RBEqual.Name = "RBEqual"
        Me.RBEqual.Size = New System.Drawing.Size(34, 17)
        Me.RBEqual.TabIndex = 2
        Me.RBEqual.Text = "="
        Me.RBEqual.UseVisualStyleBackColor = True
        'RBLessEqual
        Me.RBLessEqual.AutoSize = True
        Me.RBLessEqual.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBLessEqual.Location = New System.Drawing.Point(12, 41)
        Me.RBLessEqual.Name = "RBLessEqual"
        Me.RBLessEqual.Size = New System.Drawing.Size(43, 17)
        Me.RBLessEqual.TabIndex = 1
        Me.RBLessEqual.Text = "<="
        Me.RBLessEqual.UseVisualStyleBackColor = True
        'RBLess
        Me.RBLess.AutoSize = True
        Me.RBLess.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBLess.Location = New System.Drawing.Point(12, 18)
        Me.RBLess.Name = "RBLess"
        Me.RBLess.Size = New System.Drawing.Size(34, 17)
        Me.RBLess.TabIndex = 0
        Me.RBLess.Text = "<"
        Me.RBLess.UseVisualStyleBackColor = True
        'GBReferenceDimension
        Me.GBReferenceDimension.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBReferenceDimension.Controls.Add(Me.TextBoxDimension)
        Me.GBReferenceDimension.Location = New System.Drawing.Point(4, 5)
        Me.GBReferenceDimension.Name = "GBReferenceDimension"
        Me.GBReferenceDimension.Size = New System.Drawing.Size(158, 47)
        Me.GBReferenceDimension.TabIndex = 3
        Me.GBReferenceDimension.TabStop = False
        Me.GBReferenceDimension.Text = "Reference Dimension"
        'TextBoxDimension
        Me.TextBoxDimension.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxDimension.BackColor = System.Drawing.Color.White
        Me.TextBoxDimension.Location = New System.Drawing.Point(6, 18)
        Me.TextBoxDimension.Name = "TextBoxDimension"
        Me.TextBoxDimension.ReadOnly = True
        Me.TextBoxDimension.Size = New System.Drawing.Size(147, 21)
        Me.TextBoxDimension.TabIndex = 1
        'GBMeasure
        Me.GBMeasure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBMeasure.Controls.Add(Me.ButtonSelectMeasure)
        Me.GBMeasure.Controls.Add(Me.TextBoxMeasure)
        Me.GBMeasure.Location = New System.Drawing.Point(4, 157)
        Me.GBMeasure.Name = "GBMeasure"
        Me.GBMeasure.Size = New System.Drawing.Size(158, 77)
        Me.GBMeasure.TabIndex = 2
        Me.GBMeasure.TabStop = False
        Me.GBMeasure.Text = "Measure"
        'ButtonSelectMeasure
        Me.ButtonSelectMeasure.Location = New System.Drawing.Point(75, 43)
        Me.ButtonSelectMeasure.Name = "ButtonSelectMeasure"
        Me.ButtonSelectMeasure.Size = New System.Drawing.Size(75, 26)
        Me.ButtonSelectMeasure.TabIndex = 1
        Me.ButtonSelectMeasure.Text = "Select..."
        Me.ButtonSelectMeasure.UseVisualStyleBackColor = True
        'TextBoxMeasure
        Me.TextBoxMeasure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxMeasure.BackColor = System.Drawing.Color.White
        Me.TextBoxMeasure.Location = New System.Drawing.Point(5, 18)
        Me.TextBoxMeasure.Name = "TextBoxMeasure"
        Me.TextBoxMeasure.ReadOnly = True
        Me.TextBoxMeasure.Size = New System.Drawing.Size(147, 21)
        Me.TextBoxMeasure.TabIndex = 0
        'SuperTabPage2
        Me.SuperTabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.Control = Nothing
        Me.SuperTabPage2.Controls.Add(Me.Panel4)
        Me.SuperTabPage2.Controls.Add(Me.Splitter1)
        Me.SuperTabPage2.Controls.Add(Me.Panel3)
        Me.SuperTabPage2.DrawBounds = New System.Drawing.Rectangle(68, 312, 64, 19)
        Me.SuperTabPage2.Image = Nothing
        Me.SuperTabPage2.ImageList = Nothing
        Me.SuperTabPage2.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage2.Name = "SuperTabPage2"
        Me.SuperTabPage2.Selected = False
        Me.SuperTabPage2.Size = New System.Drawing.Size(542, 335)
        Me.SuperTabPage2.StartFocus = Nothing
        Me.SuperTabPage2.TabIndex = 1
        Me.SuperTabPage2.Title = "Condition 2"
        'Panel4
        Me.Panel4.BackColor = System.Drawing.Color.White
        Me.Panel4.Controls.Add(Me.LabelMeasure2)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.LabelOperator2)
        Me.Panel4.Controls.Add(Me.Label5)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(372, 335)
        Me.Panel4.TabIndex = 12
        'LabelMeasure2
        Me.LabelMeasure2.AutoSize = True
        Me.LabelMeasure2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelMeasure2.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelMeasure2.Location = New System.Drawing.Point(82, 17)
        Me.LabelMeasure2.Name = "LabelMeasure2"
        Me.LabelMeasure2.Size = New System.Drawing.Size(76, 16)
        Me.LabelMeasure2.TabIndex = 4
        Me.LabelMeasure2.Text = "[Measure]"
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 16)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "is"
        'LabelOperator2
        Me.LabelOperator2.AutoSize = True
        Me.LabelOperator2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelOperator2.ForeColor = System.Drawing.Color.Red
        Me.LabelOperator2.Location = New System.Drawing.Point(10, 82)
        Me.LabelOperator2.Name = "LabelOperator2"
        Me.LabelOperator2.Size = New System.Drawing.Size(30, 16)
        Me.LabelOperator2.TabIndex = 1
        Me.LabelOperator2.Text = ">="
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label5.Location = New System.Drawing.Point(10, 17)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "...where"
        'Splitter1
        Me.Splitter1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter1.Location = New System.Drawing.Point(372, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(4, 335)
        Me.Splitter1.TabIndex = 11
        Me.Splitter1.TabStop = False
        'Panel3
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel3.Controls.Add(Me.GroupBox5)
        Me.Panel3.Controls.Add(Me.GBOperator2)
        Me.Panel3.Controls.Add(Me.GBValue2)
        Me.Panel3.Controls.Add(Me.GroupBox4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel3.Location = New System.Drawing.Point(376, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(166, 335)
        Me.Panel3.TabIndex = 10
        'GroupBox5
        Me.GroupBox5.Controls.Add(Me.RBCheckNonNullsOnly)
        Me.GroupBox5.Controls.Add(Me.RBNullAs0)
        Me.GroupBox5.Controls.Add(Me.RBCheckNullsOnly)
        Me.GroupBox5.Controls.Add(Me.RBNullasNull)
        Me.GroupBox5.Location = New System.Drawing.Point(6, 194)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(158, 121)
        Me.GroupBox5.TabIndex = 6
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Options"
        'RBCheckNonNullsOnly
        Me.RBCheckNonNullsOnly.AutoSize = True
        Me.RBCheckNonNullsOnly.Checked = True
        Me.RBCheckNonNullsOnly.Location = New System.Drawing.Point(10, 19)
        Me.RBCheckNonNullsOnly.Name = "RBCheckNonNullsOnly"
        Me.RBCheckNonNullsOnly.Size = New System.Drawing.Size(141, 17)
        Me.RBCheckNonNullsOnly.TabIndex = 3
        Me.RBCheckNonNullsOnly.TabStop = True
        Me.RBCheckNonNullsOnly.Text = "Check NON NULLs only"
        Me.RBCheckNonNullsOnly.UseVisualStyleBackColor = True
        'RBNullAs0
        Me.RBNullAs0.AutoSize = True
        Me.RBNullAs0.Location = New System.Drawing.Point(10, 67)
        Me.RBNullAs0.Name = "RBNullAs0"
        Me.RBNullAs0.Size = New System.Drawing.Size(76, 17)
        Me.RBNullAs0.TabIndex = 1
        Me.RBNullAs0.Text = "NULL as 0"
        Me.RBNullAs0.UseVisualStyleBackColor = True
        'RBCheckNullsOnly
        Me.RBCheckNullsOnly.AutoSize = True
        Me.RBCheckNullsOnly.Location = New System.Drawing.Point(10, 43)
        Me.RBCheckNullsOnly.Name = "RBCheckNullsOnly"
        Me.RBCheckNullsOnly.Size = New System.Drawing.Size(114, 17)
        Me.RBCheckNullsOnly.TabIndex = 0
        Me.RBCheckNullsOnly.Text = "Check NULLs only"
        Me.RBCheckNullsOnly.UseVisualStyleBackColor = True
        'RBNullasNull
        Me.RBNullasNull.AutoSize = True
        Me.RBNullasNull.Location = New System.Drawing.Point(10, 91)
        Me.RBNullasNull.Name = "RBNullasNull"
        Me.RBNullasNull.Size = New System.Drawing.Size(98, 17)
        Me.RBNullasNull.TabIndex = 2
        Me.RBNullasNull.Text = "NULL as NULL"
        Me.RBNullasNull.UseVisualStyleBackColor = True
        'GBOperator2
        Me.GBOperator2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBOperator2.Controls.Add(Me.RBNotEqual2)
        Me.GBOperator2.Controls.Add(Me.RBGreaterEqual2)
        Me.GBOperator2.Controls.Add(Me.RBGreater2)
        Me.GBOperator2.Controls.Add(Me.RBEqual2)
        Me.GBOperator2.Controls.Add(Me.RBLessEqual2)
        Me.GBOperator2.Controls.Add(Me.RBLess2)
        Me.GBOperator2.Enabled = False
        Me.GBOperator2.Location = New System.Drawing.Point(4, 54)
        Me.GBOperator2.Name = "GBOperator2"
        Me.GBOperator2.Size = New System.Drawing.Size(158, 85)
        Me.GBOperator2.TabIndex = 4
        Me.GBOperator2.TabStop = False
        Me.GBOperator2.Text = "Operator"
        'RBNotEqual2
        Me.RBNotEqual2.AutoSize = True
        Me.RBNotEqual2.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBNotEqual2.Location = New System.Drawing.Point(80, 64)
        Me.RBNotEqual2.Name = "RBNotEqual2"
        Me.RBNotEqual2.Size = New System.Drawing.Size(43, 17)
        Me.RBNotEqual2.TabIndex = 5
        Me.RBNotEqual2.Text = "<>"
        Me.RBNotEqual2.UseVisualStyleBackColor = True
        'RBGreaterEqual2
        Me.RBGreaterEqual2.AutoSize = True
        Me.RBGreaterEqual2.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBGreaterEqual2.Location = New System.Drawing.Point(80, 41)
        Me.RBGreaterEqual2.Name = "RBGreaterEqual2"
        Me.RBGreaterEqual2.Size = New System.Drawing.Size(43, 17)
        Me.RBGreaterEqual2.TabIndex = 4
        Me.RBGreaterEqual2.Text = ">="
        Me.RBGreaterEqual2.UseVisualStyleBackColor = True
        'RBGreater2
        Me.RBGreater2.AutoSize = True
        Me.RBGreater2.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBGreater2.Location = New System.Drawing.Point(80, 18)
        Me.RBGreater2.Name = "RBGreater2"
        Me.RBGreater2.Size = New System.Drawing.Size(34, 17)
        Me.RBGreater2.TabIndex = 3
        Me.RBGreater2.Text = ">"
        Me.RBGreater2.UseVisualStyleBackColor = True
        'RBEqual2
        Me.RBEqual2.AutoSize = True
        Me.RBEqual2.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBEqual2.Location = New System.Drawing.Point(12, 64)
        Me.RBEqual2.Name = "RBEqual2"
        Me.RBEqual2.Size = New System.Drawing.Size(34, 17)
        Me.RBEqual2.TabIndex = 2
        Me.RBEqual2.Text = "="
        Me.RBEqual2.UseVisualStyleBackColor = True
        'RBLessEqual2
        Me.RBLessEqual2.AutoSize = True
        Me.RBLessEqual2.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBLessEqual2.Location = New System.Drawing.Point(12, 41)
        Me.RBLessEqual2.Name = "RBLessEqual2"
        Me.RBLessEqual2.Size = New System.Drawing.Size(43, 17)
        Me.RBLessEqual2.TabIndex = 1
        Me.RBLessEqual2.Text = "<="
        Me.RBLessEqual2.UseVisualStyleBackColor = True
        'RBLess2
        Me.RBLess2.AutoSize = True
        Me.RBLess2.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.RBLess2.Location = New System.Drawing.Point(12, 18)
        Me.RBLess2.Name = "RBLess2"
        Me.RBLess2.Size = New System.Drawing.Size(34, 17)
        Me.RBLess2.TabIndex = 0
        Me.RBLess2.Text = "<"
        Me.RBLess2.UseVisualStyleBackColor = True
        'GBValue2
        Me.GBValue2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBValue2.Controls.Add(Me.C1Value2)
        Me.GBValue2.Enabled = False
        Me.GBValue2.Location = New System.Drawing.Point(4, 142)
        Me.GBValue2.Name = "GBValue2"
        Me.GBValue2.Size = New System.Drawing.Size(158, 46)
        Me.GBValue2.TabIndex = 5
        Me.GBValue2.TabStop = False
        Me.GBValue2.Text = "Value"
        'C1Value2
        Me.C1Value2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1Value2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(177, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.C1Value2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.C1Value2.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.C1Value2.Calculator.VisualStyle = C1.Win.C1Input.VisualStyle.Office2003Blue
        Me.C1Value2.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2003Blue
        Me.C1Value2.DataType = GetType(Double)
        Me.C1Value2.DisplayFormat.FormatType = C1.Win.C1Input.FormatTypeEnum.StandardNumber
        Me.C1Value2.DisplayFormat.Inherit = CType(220, C1.Win.C1Input.FormatInfoInheritFlags)
        Me.C1Value2.EditFormat.FormatType = C1.Win.C1Input.FormatTypeEnum.StandardNumber
        Me.C1Value2.EditFormat.Inherit = CType(220, C1.Win.C1Input.FormatInfoInheritFlags)
        Me.C1Value2.FormatType = C1.Win.C1Input.FormatTypeEnum.Numeric
        Me.C1Value2.Location = New System.Drawing.Point(8, 15)
        Me.C1Value2.Name = "C1Value2"
        Me.C1Value2.ParseInfo.FormatType = C1.Win.C1Input.FormatTypeEnum.Numeric
        Me.C1Value2.ParseInfo.Inherit = CType(253, C1.Win.C1Input.ParseInfoInheritFlags)
        Me.C1Value2.Size = New System.Drawing.Size(142, 19)
        Me.C1Value2.TabIndex = 4
        Me.C1Value2.Tag = Nothing
        Me.C1Value2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1Value2.Value = 0.0R
        Me.C1Value2.VisibleButtons = CType(1, C1.Win.C1Input.DropDownControlButtonFlags)
        'GroupBox4
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.TextBoxMeasure2)
        Me.GroupBox4.Location = New System.Drawing.Point(4, 5)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(158, 45)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Measure"
        'TextBoxMeasure2
        Me.TextBoxMeasure2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxMeasure2.BackColor = System.Drawing.Color.White
        Me.TextBoxMeasure2.Location = New System.Drawing.Point(5, 18)
        Me.TextBoxMeasure2.Name = "TextBoxMeasure2"
        Me.TextBoxMeasure2.ReadOnly = True
        Me.TextBoxMeasure2.Size = New System.Drawing.Size(147, 21)
        Me.TextBoxMeasure2.TabIndex = 0
        'ImageList32
        Me.ImageList32.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList32.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList32.TransparentColor = System.Drawing.Color.Transparent
        'ImageList16
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        'ImageList16Olap
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        'ButtonNext
        Me.ButtonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNext.Enabled = False
        Me.ButtonNext.Location = New System.Drawing.Point(237, 7)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.Size = New System.Drawing.Size(88, 26)
        Me.ButtonNext.TabIndex = 8
        Me.ButtonNext.Text = "Next >"
        Me.ButtonNext.UseVisualStyleBackColor = True
        'ButtonBack
        Me.ButtonBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBack.Enabled = False
        Me.ButtonBack.Location = New System.Drawing.Point(143, 7)
        Me.ButtonBack.Name = "ButtonBack"
        Me.ButtonBack.Size = New System.Drawing.Size(88, 26)
        Me.ButtonBack.TabIndex = 7
        Me.ButtonBack.Text = "< Back"
        Me.ButtonBack.UseVisualStyleBackColor = True
        'DialogAnalysisHowManyMembers
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(542, 425)
        Me.Name = "DialogAnalysisHowManyMembers"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Analysis"
        Me.PanelBottom.ResumeLayout(False)
        Me.SuperTabPage1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GBValue.ResumeLayout(False)
        CType(Me.C1Value, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBOperator.ResumeLayout(False)
        Me.GBOperator.PerformLayout()
        Me.GBReferenceDimension.ResumeLayout(False)
        Me.GBReferenceDimension.PerformLayout()
        Me.GBMeasure.ResumeLayout(False)
        Me.GBMeasure.PerformLayout()
        Me.SuperTabPage2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GBOperator2.ResumeLayout(False)
        Me.GBOperator2.PerformLayout()
        Me.GBValue2.ResumeLayout(False)
        CType(Me.C1Value2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SuperTabPage1 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage2 As GarroTix.Controls.ControlBase.SuperTabPage
    Private WithEvents ImageList32 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ButtonNext As System.Windows.Forms.Button
    Friend WithEvents ButtonBack As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents GBValue2 As System.Windows.Forms.GroupBox
    Friend WithEvents C1Value2 As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents GBOperator2 As System.Windows.Forms.GroupBox
    Friend WithEvents RBNotEqual2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBGreaterEqual2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBGreater2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBEqual2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBLessEqual2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBLess2 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxMeasure2 As System.Windows.Forms.TextBox
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ChkSummary As System.Windows.Forms.CheckBox
    Friend WithEvents GBValue As System.Windows.Forms.GroupBox
    Friend WithEvents C1Value As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents GBOperator As System.Windows.Forms.GroupBox
    Friend WithEvents RBNotEqual As System.Windows.Forms.RadioButton
    Friend WithEvents RBGreaterEqual As System.Windows.Forms.RadioButton
    Friend WithEvents RBGreater As System.Windows.Forms.RadioButton
    Friend WithEvents RBEqual As System.Windows.Forms.RadioButton
    Friend WithEvents RBLessEqual As System.Windows.Forms.RadioButton
    Friend WithEvents RBLess As System.Windows.Forms.RadioButton
    Friend WithEvents GBReferenceDimension As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxDimension As System.Windows.Forms.TextBox
    Friend WithEvents GBMeasure As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonSelectMeasure As System.Windows.Forms.Button
    Friend WithEvents TextBoxMeasure As System.Windows.Forms.TextBox
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelthroughMeasure As System.Windows.Forms.Label
    Friend WithEvents LabelMeasure As System.Windows.Forms.Label
    Friend WithEvents LabelColumns As System.Windows.Forms.Label
    Friend WithEvents LabelOperator As System.Windows.Forms.Label
    Friend WithEvents LabelRows As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents LabelMeasure2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LabelOperator2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents RBCheckNullsOnly As System.Windows.Forms.RadioButton
    Friend WithEvents RBNullAs0 As System.Windows.Forms.RadioButton
    Friend WithEvents RBNullasNull As System.Windows.Forms.RadioButton
    Friend WithEvents RBCheckNonNullsOnly As System.Windows.Forms.RadioButton
End Class
End Namespace
