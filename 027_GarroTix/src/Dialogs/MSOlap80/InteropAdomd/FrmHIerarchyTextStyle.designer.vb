Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmHIerarchyTextStyle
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmHIerarchyTextStyle))
        Me.ButtonSelectForeColor = New System.Windows.Forms.Button()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog()
        Me.ButtonSelectBackColor = New System.Windows.Forms.Button()
        Me.rbDown = New System.Windows.Forms.RadioButton()
        Me.rbHorizontal = New System.Windows.Forms.RadioButton()
        Me.rbUp = New System.Windows.Forms.RadioButton()
        Me.LabelMeasureCaption = New System.Windows.Forms.Label()
        Me.TextBoxSelectedColor = New System.Windows.Forms.TextBox()
        Me.C1FlexGridClassic1 = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ChkBold = New System.Windows.Forms.CheckBox()
        Me.ChkItalic1 = New System.Windows.Forms.CheckBox()
        Me.ChkUnderline = New System.Windows.Forms.CheckBox()
        Me.PanelBottom.SuspendLayout()
        CType(Me.C1FlexGridClassic1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'ButtonSelectForeColor
        '
        Me.ButtonSelectForeColor.Location = New System.Drawing.Point(214, 153)
        Me.ButtonSelectForeColor.Name = "ButtonSelectForeColor"
        Me.ButtonSelectForeColor.Size = New System.Drawing.Size(156, 23)
        Me.ButtonSelectForeColor.TabIndex = 60
        Me.ButtonSelectForeColor.Text = "Select fore color"
        Me.ButtonSelectForeColor.UseVisualStyleBackColor = True
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ButtonSelectBackColor
        '
        Me.ButtonSelectBackColor.Location = New System.Drawing.Point(214, 182)
        Me.ButtonSelectBackColor.Name = "ButtonSelectBackColor"
        Me.ButtonSelectBackColor.Size = New System.Drawing.Size(156, 23)
        Me.ButtonSelectBackColor.TabIndex = 65
        Me.ButtonSelectBackColor.Text = "Select back color"
        Me.ButtonSelectBackColor.UseVisualStyleBackColor = True
        '
        'rbDown
        '
        Me.rbDown.AutoSize = True
        Me.rbDown.Location = New System.Drawing.Point(15, 124)
        Me.rbDown.Name = "rbDown"
        Me.rbDown.Size = New System.Drawing.Size(51, 17)
        Me.rbDown.TabIndex = 72
        Me.rbDown.Text = "down"
        Me.rbDown.UseVisualStyleBackColor = True
        '
        'rbHorizontal
        '
        Me.rbHorizontal.AutoSize = True
        Me.rbHorizontal.Checked = True
        Me.rbHorizontal.Location = New System.Drawing.Point(15, 101)
        Me.rbHorizontal.Name = "rbHorizontal"
        Me.rbHorizontal.Size = New System.Drawing.Size(72, 17)
        Me.rbHorizontal.TabIndex = 71
        Me.rbHorizontal.TabStop = True
        Me.rbHorizontal.Text = "horizontal"
        Me.rbHorizontal.UseVisualStyleBackColor = True
        '
        'rbUp
        '
        Me.rbUp.AutoSize = True
        Me.rbUp.Location = New System.Drawing.Point(15, 78)
        Me.rbUp.Name = "rbUp"
        Me.rbUp.Size = New System.Drawing.Size(37, 17)
        Me.rbUp.TabIndex = 70
        Me.rbUp.Text = "up"
        Me.rbUp.UseVisualStyleBackColor = True
        '
        'LabelMeasureCaption
        '
        Me.LabelMeasureCaption.Location = New System.Drawing.Point(12, 59)
        Me.LabelMeasureCaption.Name = "LabelMeasureCaption"
        Me.LabelMeasureCaption.Size = New System.Drawing.Size(156, 16)
        Me.LabelMeasureCaption.TabIndex = 69
        Me.LabelMeasureCaption.Text = "text orientation"
        '
        'TextBoxSelectedColor
        '
        Me.TextBoxSelectedColor.Location = New System.Drawing.Point(214, 66)
        Me.TextBoxSelectedColor.Multiline = True
        Me.TextBoxSelectedColor.Name = "TextBoxSelectedColor"
        Me.TextBoxSelectedColor.Size = New System.Drawing.Size(156, 81)
        Me.TextBoxSelectedColor.TabIndex = 73
        '
        'C1FlexGridClassic1
        '
        Me.C1FlexGridClassic1.AllowAddNew = True
        Me.C1FlexGridClassic1.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.C1FlexGridClassic1.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.C1FlexGridClassic1.AutoGenerateColumns = False
        Me.C1FlexGridClassic1.ColumnInfo = "1,0,0,156,156,100,Columns:0{AllowSorting:False;AllowDragging:False;AllowEditing" & _
            ":False;Style:""DataType:System.String;TextAlign:LeftCenter;"";}" & vbTab
        Me.C1FlexGridClassic1.EditOptions = C1.Win.C1FlexGrid.EditFlags.None
        Me.C1FlexGridClassic1.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.C1FlexGridClassic1.Location = New System.Drawing.Point(214, 66)
        Me.C1FlexGridClassic1.Name = "C1FlexGridClassic1"
        Me.C1FlexGridClassic1.Rows.Count = 1
        Me.C1FlexGridClassic1.Rows.DefaultSize = 20
        Me.C1FlexGridClassic1.Rows.Fixed = 0
        Me.C1FlexGridClassic1.Rows.MaxSize = 81
        Me.C1FlexGridClassic1.Rows.MinSize = 81
        Me.C1FlexGridClassic1.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.C1FlexGridClassic1.ShowCellLabels = True
        Me.C1FlexGridClassic1.Size = New System.Drawing.Size(156, 81)
        Me.C1FlexGridClassic1.StyleInfo = resources.GetString("C1FlexGridClassic1.StyleInfo")
        Me.C1FlexGridClassic1.SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.BelowData
        Me.C1FlexGridClassic1.TabIndex = 74
        Me.C1FlexGridClassic1.Tree.Column = 1
        Me.C1FlexGridClassic1.Tree.LineColor = System.Drawing.Color.Red
        Me.C1FlexGridClassic1.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.ButtonBar
        Me.C1FlexGridClassic1.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Black
        '
        'ChkBold
        '
        Me.ChkBold.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ChkBold.Location = New System.Drawing.Point(15, 158)
        Me.ChkBold.Name = "ChkBold"
        Me.ChkBold.Size = New System.Drawing.Size(143, 20)
        Me.ChkBold.TabIndex = 105
        Me.ChkBold.Text = "Aa ... Bb"
        Me.ChkBold.UseVisualStyleBackColor = True
        '
        'ChkItalic1
        '
        Me.ChkItalic1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ChkItalic1.Location = New System.Drawing.Point(15, 177)
        Me.ChkItalic1.Name = "ChkItalic1"
        Me.ChkItalic1.Size = New System.Drawing.Size(143, 20)
        Me.ChkItalic1.TabIndex = 106
        Me.ChkItalic1.Text = "Aa ... Bb"
        Me.ChkItalic1.UseVisualStyleBackColor = True
        '
        'ChkUnderline
        '
        Me.ChkUnderline.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ChkUnderline.Location = New System.Drawing.Point(15, 196)
        Me.ChkUnderline.Name = "ChkUnderline"
        Me.ChkUnderline.Size = New System.Drawing.Size(143, 20)
        Me.ChkUnderline.TabIndex = 107
        Me.ChkUnderline.Text = "Aa ... Bb"
        Me.ChkUnderline.UseVisualStyleBackColor = True
        '
        'FrmHIerarchyTextStyle
        '
        Me.AcceptButton = Me.ButtonOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(396, 271)
        Me.Controls.Add(Me.ChkUnderline)
        Me.Controls.Add(Me.ChkItalic1)
        Me.Controls.Add(Me.ChkBold)
        Me.Controls.Add(Me.C1FlexGridClassic1)
        Me.Controls.Add(Me.TextBoxSelectedColor)
        Me.Controls.Add(Me.rbDown)
        Me.Controls.Add(Me.rbHorizontal)
        Me.Controls.Add(Me.rbUp)
        Me.Controls.Add(Me.LabelMeasureCaption)
        Me.Controls.Add(Me.ButtonSelectBackColor)
        Me.Controls.Add(Me.ButtonSelectForeColor)
        Me.Name = "FrmHIerarchyTextStyle"
        Me.Text = "Select"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectForeColor, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectBackColor, 0)
        Me.Controls.SetChildIndex(Me.LabelMeasureCaption, 0)
        Me.Controls.SetChildIndex(Me.rbUp, 0)
        Me.Controls.SetChildIndex(Me.rbHorizontal, 0)
        Me.Controls.SetChildIndex(Me.rbDown, 0)
        Me.Controls.SetChildIndex(Me.TextBoxSelectedColor, 0)
        Me.Controls.SetChildIndex(Me.C1FlexGridClassic1, 0)
        Me.Controls.SetChildIndex(Me.ChkBold, 0)
        Me.Controls.SetChildIndex(Me.ChkItalic1, 0)
        Me.Controls.SetChildIndex(Me.ChkUnderline, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.C1FlexGridClassic1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonSelectForeColor As System.Windows.Forms.Button
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents ButtonSelectBackColor As System.Windows.Forms.Button
    Friend WithEvents rbDown As System.Windows.Forms.RadioButton
    Friend WithEvents rbHorizontal As System.Windows.Forms.RadioButton
    Friend WithEvents rbUp As System.Windows.Forms.RadioButton
    Friend WithEvents LabelMeasureCaption As System.Windows.Forms.Label
    Friend WithEvents TextBoxSelectedColor As System.Windows.Forms.TextBox
    Friend WithEvents C1FlexGridClassic1 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ChkBold As System.Windows.Forms.CheckBox
    Friend WithEvents ChkItalic1 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUnderline As System.Windows.Forms.CheckBox
End Class
End Namespace
