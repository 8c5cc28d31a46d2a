' Lays out a dialog for choosing one of ten set functions (TopCount through Filter), a measure, a
' list of members and a numeric value, and declares fields for the parser, cube, measures and
' query state. InitializeComponent creates every control, places it in a 479 by 418 client area
' and adds it between SuspendLayout and ResumeLayout, so layout runs once at the end. The grid and
' numeric box sit between BeginInit and EndInit, so their settings take effect together. Several
' inputs start hidden, so at first only the function list, value box, member grid and its buttons
' show.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormOlapFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Measure Token formated for definitions
    ''' </summary>
    Private Const TOKEN_MEASURES_IN_BRACKETS As String = "[Measures]"
    ''' <summary>
    ''' Point token used in definitions
    ''' </summary>
    Private Const TOKEN_POINT_DELIMITER As String = "."
    ''' <summary>
    ''' Opening bracket token used in definitions
    ''' </summary>
    Private Const TOKEN_OPENING_BRACKET As String = "["
    ''' <summary>
    ''' Closing bracket token used in definitions
    ''' </summary>
    Private Const TOKEN_CLOSING_BRACKET As String = "]"
    ''' <summary>
    ''' Parser Function Instance
    ''' </summary>
    Private mvarParserFunction As ParserFunction
    ''' <summary>
    ''' First run switch
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' Instance of current measures on cube
    ''' </summary>
    Private mvarQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasures
    ''' <summary>
    ''' Currently selected cube
    ''' </summary>
    Private mvarCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
    ''' <summary>
    ''' WITH expression of the function
    ''' </summary>
    Private mvarWithExpression As String
    ''' <summary>
    ''' Hierarchy on which is our measure.
    ''' </summary>
    Private mvarHierarchy As String
    Private DoWeHaveGenerate As Boolean
    Private SourceIs As String
    ''' <summary>
    ''' Public, so code outside the form can set or read this measure directly.
    ''' </summary>
    Public MojMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

    Private FunctionDDLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

    Private mvarQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned parts are released only on an explicit Dispose, not from the finalizer.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base is disposed last in both paths, after any owned parts have been released.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormOlapFunctionSelector))
        Me.ComboBoxFunction = New System.Windows.Forms.ComboBox()
        Me.txtValue = New C1.Win.C1Input.C1NumericEdit()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.checkHierarchy = New System.Windows.Forms.CheckBox()
        Me.LabelValue = New System.Windows.Forms.Label()
        Me.checkDescending = New System.Windows.Forms.CheckBox()
        Me.checkAscending = New System.Windows.Forms.CheckBox()
        Me.cmbCondition = New System.Windows.Forms.ComboBox()
        Me.LabelCondition = New System.Windows.Forms.Label()
        Me.LabelMeasure = New System.Windows.Forms.Label()
        Me.LabelApply = New System.Windows.Forms.Label()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonSelectMeasure = New System.Windows.Forms.Button()
        Me.TextBoxMeasure = New System.Windows.Forms.TextBox()
        Me.GridMembers = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LabelMembers = New System.Windows.Forms.Label()
        Me.ButtonAddMembers = New System.Windows.Forms.Button()
        Me.ButtonRemoveMembers = New System.Windows.Forms.Button()
        Me.ButtonAddFromClipboard = New System.Windows.Forms.Button()
        Me.PanelBottom.SuspendLayout()
        CType(Me.txtValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 479, 50)
        Me.PanelTop.PanelText = "This dialog lets you apply external function on the whole data set on a single ax" & _
    "is (rows or columns)"
        Me.PanelTop.Size = New System.Drawing.Size(479, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 378)
        Me.PanelBottom.Size = New System.Drawing.Size(479, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(383, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(289, 7)
        '
        'ComboBoxFunction
        '
        Me.ComboBoxFunction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFunction.Items.AddRange(New Object() {"TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum", "Head", "Tail", "Order", "Filter"})
        Me.ComboBoxFunction.Location = New System.Drawing.Point(11, 76)
        Me.ComboBoxFunction.Name = "ComboBoxFunction"
        Me.ComboBoxFunction.Size = New System.Drawing.Size(460, 21)
        Me.ComboBoxFunction.TabIndex = 64
        '
        'txtValue
        '
        Me.txtValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtValue.BorderColor = System.Drawing.Color.FromArgb(CType(CType(177, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtValue.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtValue.Calculator.VisualStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.txtValue.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.txtValue.DataType = GetType(Double)
        Me.txtValue.FormatType = C1.Win.C1Input.FormatTypeEnum.GeneralNumber
        Me.txtValue.Location = New System.Drawing.Point(11, 340)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(366, 19)
        Me.txtValue.TabIndex = 63
        Me.txtValue.Tag = Nothing
        Me.txtValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtValue.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(248, 316)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(129, 21)
        Me.txtName.TabIndex = 61
        Me.txtName.Visible = False
        '
        'LabelName
        '
        Me.LabelName.Location = New System.Drawing.Point(209, 316)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(48, 16)
        Me.LabelName.TabIndex = 60
        Me.LabelName.Text = "Name"
        Me.LabelName.Visible = False
        '
        'checkHierarchy
        '
        Me.checkHierarchy.Location = New System.Drawing.Point(11, 340)
        Me.checkHierarchy.Name = "checkHierarchy"
        Me.checkHierarchy.Size = New System.Drawing.Size(136, 16)
        Me.checkHierarchy.TabIndex = 58
        Me.checkHierarchy.Text = "Hierarchycal"
        Me.checkHierarchy.Visible = False
        '
        'LabelValue
        '
        Me.LabelValue.Location = New System.Drawing.Point(11, 316)
        Me.LabelValue.Name = "LabelValue"
        Me.LabelValue.Size = New System.Drawing.Size(80, 16)
        Me.LabelValue.TabIndex = 57
        Me.LabelValue.Text = "with value..."
        '
        'checkDescending
        '
        Me.checkDescending.AutoSize = True
        Me.checkDescending.Checked = True
        Me.checkDescending.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkDescending.Location = New System.Drawing.Point(177, 292)
        Me.checkDescending.Name = "checkDescending"
        Me.checkDescending.Size = New System.Drawing.Size(52, 17)
        Me.checkDescending.TabIndex = 56
        Me.checkDescending.Text = "DESC"
        Me.checkDescending.Visible = False
        '
        'checkAscending
        '
        Me.checkAscending.AutoSize = True
        Me.checkAscending.Location = New System.Drawing.Point(11, 292)
        Me.checkAscending.Name = "checkAscending"
        Me.checkAscending.Size = New System.Drawing.Size(46, 17)
        Me.checkAscending.TabIndex = 55
        Me.checkAscending.Text = "ASC"
        Me.checkAscending.Visible = False
        '
        'cmbCondition
        '
        Me.cmbCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCondition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCondition.Location = New System.Drawing.Point(11, 289)
        Me.cmbCondition.Name = "cmbCondition"
        Me.cmbCondition.Size = New System.Drawing.Size(366, 21)
        Me.cmbCondition.TabIndex = 54
        Me.cmbCondition.Visible = False
        '
        'LabelCondition
        '
        Me.LabelCondition.Location = New System.Drawing.Point(11, 267)
        Me.LabelCondition.Name = "LabelCondition"
        Me.LabelCondition.Size = New System.Drawing.Size(80, 16)
        Me.LabelCondition.TabIndex = 53
        Me.LabelCondition.Text = "condition..."
        '
        'LabelMeasure
        '
        Me.LabelMeasure.Location = New System.Drawing.Point(11, 101)
        Me.LabelMeasure.Name = "LabelMeasure"
        Me.LabelMeasure.Size = New System.Drawing.Size(80, 16)
        Me.LabelMeasure.TabIndex = 51
        Me.LabelMeasure.Text = "On measure..."
        '
        'LabelApply
        '
        Me.LabelApply.Location = New System.Drawing.Point(11, 57)
        Me.LabelApply.Name = "LabelApply"
        Me.LabelApply.Size = New System.Drawing.Size(136, 16)
        Me.LabelApply.TabIndex = 50
        Me.LabelApply.Text = "Apply this function"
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
        'ButtonSelectMeasure
        '
        Me.ButtonSelectMeasure.Location = New System.Drawing.Point(389, 124)
        Me.ButtonSelectMeasure.Name = "ButtonSelectMeasure"
        Me.ButtonSelectMeasure.Size = New System.Drawing.Size(82, 23)
        Me.ButtonSelectMeasure.TabIndex = 65
        Me.ButtonSelectMeasure.Text = "Select..."
        Me.ButtonSelectMeasure.UseVisualStyleBackColor = True
        Me.ButtonSelectMeasure.Visible = False
        '
        'TextBoxMeasure
        '
        Me.TextBoxMeasure.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.TextBoxMeasure.Location = New System.Drawing.Point(11, 124)
        Me.TextBoxMeasure.Name = "TextBoxMeasure"
        Me.TextBoxMeasure.ReadOnly = True
        Me.TextBoxMeasure.Size = New System.Drawing.Size(366, 21)
        Me.TextBoxMeasure.TabIndex = 66
        Me.TextBoxMeasure.Visible = False
        '
        'GridMembers
        '
        Me.GridMembers.AllowEditing = False
        Me.GridMembers.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridMembers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridMembers.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.GridMembers.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridMembers.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.GridMembers.Location = New System.Drawing.Point(11, 172)
        Me.GridMembers.Name = "GridMembers"
        Me.GridMembers.Rows.Count = 0
        Me.GridMembers.Rows.DefaultSize = 20
        Me.GridMembers.Rows.Fixed = 0
        Me.GridMembers.Size = New System.Drawing.Size(366, 90)
        Me.GridMembers.StyleInfo = resources.GetString("GridMembers.StyleInfo")
        Me.GridMembers.TabIndex = 68
        '
        'LabelMembers
        '
        Me.LabelMembers.AutoSize = True
        Me.LabelMembers.Location = New System.Drawing.Point(13, 154)
        Me.LabelMembers.Name = "LabelMembers"
        Me.LabelMembers.Size = New System.Drawing.Size(83, 13)
        Me.LabelMembers.TabIndex = 67
        Me.LabelMembers.Text = "and members..."
        '
        'ButtonAddMembers
        '
        Me.ButtonAddMembers.Location = New System.Drawing.Point(389, 172)
        Me.ButtonAddMembers.Name = "ButtonAddMembers"
        Me.ButtonAddMembers.Size = New System.Drawing.Size(82, 27)
        Me.ButtonAddMembers.TabIndex = 69
        Me.ButtonAddMembers.Text = "Add"
        Me.ButtonAddMembers.UseVisualStyleBackColor = True
        '
        'ButtonRemoveMembers
        '
        Me.ButtonRemoveMembers.Enabled = False
        Me.ButtonRemoveMembers.ForeColor = System.Drawing.Color.Red
        Me.ButtonRemoveMembers.Location = New System.Drawing.Point(389, 232)
        Me.ButtonRemoveMembers.Name = "ButtonRemoveMembers"
        Me.ButtonRemoveMembers.Size = New System.Drawing.Size(82, 24)
        Me.ButtonRemoveMembers.TabIndex = 70
        Me.ButtonRemoveMembers.Text = "Remove"
        Me.ButtonRemoveMembers.UseVisualStyleBackColor = True
        '
        'ButtonAddFromClipboard
        '
        Me.ButtonAddFromClipboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddFromClipboard.Location = New System.Drawing.Point(389, 202)
        Me.ButtonAddFromClipboard.Name = "ButtonAddFromClipboard"
        Me.ButtonAddFromClipboard.Size = New System.Drawing.Size(82, 25)
        Me.ButtonAddFromClipboard.TabIndex = 91
        Me.ButtonAddFromClipboard.Text = "Paste"
        Me.ButtonAddFromClipboard.UseVisualStyleBackColor = True
        '
        'FormOlapFunctionSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(479, 418)
        Me.Controls.Add(Me.ButtonAddFromClipboard)
        Me.Controls.Add(Me.ButtonRemoveMembers)
        Me.Controls.Add(Me.ButtonAddMembers)
        Me.Controls.Add(Me.GridMembers)
        Me.Controls.Add(Me.LabelMembers)
        Me.Controls.Add(Me.TextBoxMeasure)
        Me.Controls.Add(Me.ButtonSelectMeasure)
        Me.Controls.Add(Me.ComboBoxFunction)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.checkHierarchy)
        Me.Controls.Add(Me.LabelValue)
        Me.Controls.Add(Me.checkDescending)
        Me.Controls.Add(Me.checkAscending)
        Me.Controls.Add(Me.cmbCondition)
        Me.Controls.Add(Me.LabelCondition)
        Me.Controls.Add(Me.LabelMeasure)
        Me.Controls.Add(Me.LabelApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "FormOlapFunctionSelector"
        Me.Text = "Set Function Selector"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelApply, 0)
        Me.Controls.SetChildIndex(Me.LabelMeasure, 0)
        Me.Controls.SetChildIndex(Me.LabelCondition, 0)
        Me.Controls.SetChildIndex(Me.cmbCondition, 0)
        Me.Controls.SetChildIndex(Me.checkAscending, 0)
        Me.Controls.SetChildIndex(Me.checkDescending, 0)
        Me.Controls.SetChildIndex(Me.LabelValue, 0)
        Me.Controls.SetChildIndex(Me.checkHierarchy, 0)
        Me.Controls.SetChildIndex(Me.LabelName, 0)
        Me.Controls.SetChildIndex(Me.txtName, 0)
        Me.Controls.SetChildIndex(Me.txtValue, 0)
        Me.Controls.SetChildIndex(Me.ComboBoxFunction, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectMeasure, 0)
        Me.Controls.SetChildIndex(Me.TextBoxMeasure, 0)
        Me.Controls.SetChildIndex(Me.LabelMembers, 0)
        Me.Controls.SetChildIndex(Me.GridMembers, 0)
        Me.Controls.SetChildIndex(Me.ButtonAddMembers, 0)
        Me.Controls.SetChildIndex(Me.ButtonRemoveMembers, 0)
        Me.Controls.SetChildIndex(Me.ButtonAddFromClipboard, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.txtValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridMembers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Drop-down list over ten fixed names, so its text is one of them or empty.
    ''' </summary>
    Friend WithEvents ComboBoxFunction As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Typed as Double with a general number format, so its value reads as a Double.
    ''' </summary>
    Friend WithEvents txtValue As C1.Win.C1Input.C1NumericEdit
    ''' <summary>
    ''' Starts hidden, on the same row (y 316) as LabelValue, which stays visible.
    ''' </summary>
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    ''' <summary>
    ''' Sits at the same location as txtValue (11, 340) and starts hidden, so the two overlap if
    ''' both are shown.
    ''' </summary>
    Friend WithEvents checkHierarchy As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Visible from the start at y 316, right above txtValue at y 340.
    ''' </summary>
    Friend WithEvents LabelValue As System.Windows.Forms.Label
    ''' <summary>
    ''' Starts checked while hidden, so it already reads as checked before it is shown.
    ''' </summary>
    Friend WithEvents checkDescending As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Starts unchecked and hidden while checkDescending starts checked. The two are separate
    ''' checkboxes, so nothing here keeps only one of them checked.
    ''' </summary>
    Friend WithEvents checkAscending As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Has no items here and starts hidden; nothing can be selected until items are added.
    ''' </summary>
    Friend WithEvents cmbCondition As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Stays visible even though cmbCondition, below it, starts hidden.
    ''' </summary>
    Friend WithEvents LabelCondition As System.Windows.Forms.Label
    Friend WithEvents LabelMeasure As System.Windows.Forms.Label
    Friend WithEvents LabelApply As System.Windows.Forms.Label
    ''' <summary>
    ''' Both image lists belong to components and are released through it.
    ''' </summary>
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Starts hidden, like TextBoxMeasure. That box is also read-only, so its text can change only
    ''' from code.
    ''' </summary>
    Friend WithEvents ButtonSelectMeasure As System.Windows.Forms.Button
    Friend WithEvents TextBoxMeasure As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Starts with no rows and no fixed header row, with editing and sorting off, so rows come only
    ''' from code and keep the order they were added in.
    ''' </summary>
    Protected Friend WithEvents GridMembers As C1FlexGrid
    Friend WithEvents LabelMembers As System.Windows.Forms.Label
    Friend WithEvents ButtonAddMembers As System.Windows.Forms.Button
    ''' <summary>
    ''' Starts disabled while the grid starts with no rows.
    ''' </summary>
    Friend WithEvents ButtonRemoveMembers As System.Windows.Forms.Button
    ''' <summary>
    ''' Anchored top and right, unlike Add and Remove, which keep the default top-left anchor. When
    ''' the form is resized, Paste follows the right edge while they stay where they are.
    ''' </summary>
    Friend WithEvents ButtonAddFromClipboard As System.Windows.Forms.Button
End Class

End Namespace
