Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSelectMembersWarning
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
        Me.GBIWantTo = New System.Windows.Forms.GroupBox()
        Me.ButtonComplex = New System.Windows.Forms.Button()
        Me.rbLastX = New System.Windows.Forms.RadioButton()
        Me.rbSelectAll = New System.Windows.Forms.RadioButton()
        Me.LabelWarning3 = New System.Windows.Forms.Label()
        Me.rbComplex = New System.Windows.Forms.RadioButton()
        Me.cbMaxMembers = New System.Windows.Forms.ComboBox()
        Me.rbFirstX = New System.Windows.Forms.RadioButton()
        Me.GroupBoxConditions = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LabelDoublePipe = New System.Windows.Forms.Label()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ChkMatchCase = New System.Windows.Forms.CheckBox()
        Me.ChkIncludeMemberProperty = New System.Windows.Forms.CheckBox()
        Me.tbEndsWith = New System.Windows.Forms.TextBox()
        Me.RadioButtonSearchGreaterOrEqualTo = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSearchGreaterThen = New System.Windows.Forms.RadioButton()
        Me.tbContains = New System.Windows.Forms.TextBox()
        Me.RadioButtonSearchSmallerOrEqualTo = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSearchSmallerThen = New System.Windows.Forms.RadioButton()
        Me.tbStartsWith = New System.Windows.Forms.TextBox()
        Me.RadioButtonSearchEnds = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSearchBegins = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSearchContains = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSearchEquals = New System.Windows.Forms.RadioButton()
        Me.cbSimpleMaxMembers = New System.Windows.Forms.ComboBox()
        Me.LabelMaxReturnedMembers = New System.Windows.Forms.Label()
        Me.TextBoxMemberSearchValue = New System.Windows.Forms.TextBox()
        Me.LabelValueToCompare = New System.Windows.Forms.Label()
        Me.rbSimple = New System.Windows.Forms.RadioButton()
        Me.LabelFirstXMembers = New System.Windows.Forms.Label()
        Me.LabelWarning2 = New System.Windows.Forms.Label()
        Me.LabelWarning1 = New System.Windows.Forms.Label()
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.GBIWantTo.SuspendLayout()
        Me.GroupBoxConditions.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 512, 50)
        Me.PanelTop.PanelText = "Select members"
        Me.PanelTop.Size = New System.Drawing.Size(512, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 568)
        Me.PanelBottom.Size = New System.Drawing.Size(512, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(408, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(302, 7)
        '
        'GBIWantTo
        '
        Me.GBIWantTo.Controls.Add(Me.ButtonComplex)
        Me.GBIWantTo.Controls.Add(Me.rbLastX)
        Me.GBIWantTo.Controls.Add(Me.rbSelectAll)
        Me.GBIWantTo.Controls.Add(Me.LabelWarning3)
        Me.GBIWantTo.Controls.Add(Me.rbComplex)
        Me.GBIWantTo.Controls.Add(Me.cbMaxMembers)
        Me.GBIWantTo.Controls.Add(Me.rbFirstX)
        Me.GBIWantTo.Controls.Add(Me.GroupBoxConditions)
        Me.GBIWantTo.Controls.Add(Me.rbSimple)
        Me.GBIWantTo.Controls.Add(Me.LabelFirstXMembers)
        Me.GBIWantTo.Location = New System.Drawing.Point(8, 55)
        Me.GBIWantTo.Name = "GBIWantTo"
        Me.GBIWantTo.Size = New System.Drawing.Size(494, 507)
        Me.GBIWantTo.TabIndex = 17
        Me.GBIWantTo.TabStop = False
        '
        'ButtonComplex
        '
        Me.ButtonComplex.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonComplex.BackColor = System.Drawing.Color.LemonChiffon
        Me.ButtonComplex.Location = New System.Drawing.Point(305, 477)
        Me.ButtonComplex.Name = "ButtonComplex"
        Me.ButtonComplex.Size = New System.Drawing.Size(183, 24)
        Me.ButtonComplex.TabIndex = 69
        Me.ButtonComplex.Text = "Use Complex"
        Me.ButtonComplex.UseVisualStyleBackColor = False
        '
        'rbLastX
        '
        Me.rbLastX.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbLastX.Location = New System.Drawing.Point(24, 91)
        Me.rbLastX.Name = "rbLastX"
        Me.rbLastX.Size = New System.Drawing.Size(158, 16)
        Me.rbLastX.TabIndex = 14
        Me.rbLastX.Text = "Last X members"
        '
        'rbSelectAll
        '
        Me.rbSelectAll.Checked = True
        Me.rbSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSelectAll.Location = New System.Drawing.Point(24, 18)
        Me.rbSelectAll.Name = "rbSelectAll"
        Me.rbSelectAll.Size = New System.Drawing.Size(360, 16)
        Me.rbSelectAll.TabIndex = 0
        Me.rbSelectAll.TabStop = True
        Me.rbSelectAll.Text = "Get all available members"
        '
        'LabelWarning3
        '
        Me.LabelWarning3.Location = New System.Drawing.Point(42, 38)
        Me.LabelWarning3.Name = "LabelWarning3"
        Me.LabelWarning3.Size = New System.Drawing.Size(435, 28)
        Me.LabelWarning3.TabIndex = 4
        Me.LabelWarning3.Text = "(Warning: total of  x  members will be returned back)"
        '
        'rbComplex
        '
        Me.rbComplex.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbComplex.Location = New System.Drawing.Point(24, 480)
        Me.rbComplex.Name = "rbComplex"
        Me.rbComplex.Size = New System.Drawing.Size(360, 16)
        Me.rbComplex.TabIndex = 3
        Me.rbComplex.Text = "Define complex restrictions for returned members"
        '
        'cbMaxMembers
        '
        Me.cbMaxMembers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMaxMembers.Enabled = False
        Me.cbMaxMembers.Items.AddRange(New Object() {"        500", "      1000", "      2000", "      3000", "      5000", "    10000", "    20000", "    30000", "    50000", "  100000", "Unlimited"})
        Me.cbMaxMembers.Location = New System.Drawing.Point(277, 86)
        Me.cbMaxMembers.Name = "cbMaxMembers"
        Me.cbMaxMembers.Size = New System.Drawing.Size(140, 21)
        Me.cbMaxMembers.TabIndex = 13
        '
        'rbFirstX
        '
        Me.rbFirstX.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbFirstX.Location = New System.Drawing.Point(24, 69)
        Me.rbFirstX.Name = "rbFirstX"
        Me.rbFirstX.Size = New System.Drawing.Size(158, 16)
        Me.rbFirstX.TabIndex = 5
        Me.rbFirstX.Text = "First X members"
        '
        'GroupBoxConditions
        '
        Me.GroupBoxConditions.Controls.Add(Me.Label6)
        Me.GroupBoxConditions.Controls.Add(Me.Label3)
        Me.GroupBoxConditions.Controls.Add(Me.LabelDoublePipe)
        Me.GroupBoxConditions.Controls.Add(Me.btnImport)
        Me.GroupBoxConditions.Controls.Add(Me.Label2)
        Me.GroupBoxConditions.Controls.Add(Me.Label1)
        Me.GroupBoxConditions.Controls.Add(Me.ChkMatchCase)
        Me.GroupBoxConditions.Controls.Add(Me.ChkIncludeMemberProperty)
        Me.GroupBoxConditions.Controls.Add(Me.tbEndsWith)
        Me.GroupBoxConditions.Controls.Add(Me.RadioButtonSearchGreaterOrEqualTo)
        Me.GroupBoxConditions.Controls.Add(Me.RadioButtonSearchGreaterThen)
        Me.GroupBoxConditions.Controls.Add(Me.tbContains)
        Me.GroupBoxConditions.Controls.Add(Me.RadioButtonSearchSmallerOrEqualTo)
        Me.GroupBoxConditions.Controls.Add(Me.RadioButtonSearchSmallerThen)
        Me.GroupBoxConditions.Controls.Add(Me.tbStartsWith)
        Me.GroupBoxConditions.Controls.Add(Me.RadioButtonSearchEnds)
        Me.GroupBoxConditions.Controls.Add(Me.RadioButtonSearchBegins)
        Me.GroupBoxConditions.Controls.Add(Me.RadioButtonSearchContains)
        Me.GroupBoxConditions.Controls.Add(Me.RadioButtonSearchEquals)
        Me.GroupBoxConditions.Controls.Add(Me.cbSimpleMaxMembers)
        Me.GroupBoxConditions.Controls.Add(Me.LabelMaxReturnedMembers)
        Me.GroupBoxConditions.Controls.Add(Me.TextBoxMemberSearchValue)
        Me.GroupBoxConditions.Controls.Add(Me.LabelValueToCompare)
        Me.GroupBoxConditions.Enabled = False
        Me.GroupBoxConditions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxConditions.Location = New System.Drawing.Point(24, 146)
        Me.GroupBoxConditions.Name = "GroupBoxConditions"
        Me.GroupBoxConditions.Size = New System.Drawing.Size(441, 321)
        Me.GroupBoxConditions.TabIndex = 2
        Me.GroupBoxConditions.TabStop = False
        Me.GroupBoxConditions.Text = "Return only members that..."
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label6.Location = New System.Drawing.Point(18, 68)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(414, 2)
        Me.Label6.TabIndex = 101
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(350, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 16)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "..x"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelDoublePipe
        '
        Me.LabelDoublePipe.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelDoublePipe.Location = New System.Drawing.Point(15, 215)
        Me.LabelDoublePipe.Name = "LabelDoublePipe"
        Me.LabelDoublePipe.Size = New System.Drawing.Size(416, 39)
        Me.LabelDoublePipe.TabIndex = 19
        Me.LabelDoublePipe.Text = "For logical operation OR use double pipe ||. This allows setting multiple criteri" & _
    "a For logical operation OR use double pipe ||. This allows setting multiple crit" & _
    "eria"
        Me.LabelDoublePipe.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnImport
        '
        Me.btnImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImport.Location = New System.Drawing.Point(228, 163)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(203, 24)
        Me.btnImport.TabIndex = 18
        Me.btnImport.Text = "Import"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(203, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 16)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "... x ..."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(66, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 16)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "x.."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkMatchCase
        '
        Me.ChkMatchCase.AutoSize = True
        Me.ChkMatchCase.Location = New System.Drawing.Point(18, 298)
        Me.ChkMatchCase.Name = "ChkMatchCase"
        Me.ChkMatchCase.Size = New System.Drawing.Size(80, 17)
        Me.ChkMatchCase.TabIndex = 13
        Me.ChkMatchCase.Text = "Match case"
        Me.ChkMatchCase.UseVisualStyleBackColor = True
        Me.ChkMatchCase.Visible = False
        '
        'ChkIncludeMemberProperty
        '
        Me.ChkIncludeMemberProperty.AutoSize = True
        Me.ChkIncludeMemberProperty.Location = New System.Drawing.Point(18, 274)
        Me.ChkIncludeMemberProperty.Name = "ChkIncludeMemberProperty"
        Me.ChkIncludeMemberProperty.Size = New System.Drawing.Size(154, 17)
        Me.ChkIncludeMemberProperty.TabIndex = 12
        Me.ChkIncludeMemberProperty.Text = "Include Member Properties"
        Me.ChkIncludeMemberProperty.UseVisualStyleBackColor = True
        Me.ChkIncludeMemberProperty.Visible = False
        '
        'tbEndsWith
        '
        Me.tbEndsWith.HideSelection = False
        Me.tbEndsWith.Location = New System.Drawing.Point(292, 34)
        Me.tbEndsWith.Name = "tbEndsWith"
        Me.tbEndsWith.Size = New System.Drawing.Size(139, 21)
        Me.tbEndsWith.TabIndex = 22
        Me.tbEndsWith.WordWrap = False
        '
        'RadioButtonSearchGreaterOrEqualTo
        '
        Me.RadioButtonSearchGreaterOrEqualTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButtonSearchGreaterOrEqualTo.Location = New System.Drawing.Point(228, 141)
        Me.RadioButtonSearchGreaterOrEqualTo.Name = "RadioButtonSearchGreaterOrEqualTo"
        Me.RadioButtonSearchGreaterOrEqualTo.Size = New System.Drawing.Size(156, 16)
        Me.RadioButtonSearchGreaterOrEqualTo.TabIndex = 7
        Me.RadioButtonSearchGreaterOrEqualTo.Text = "greater or equal to"
        '
        'RadioButtonSearchGreaterThen
        '
        Me.RadioButtonSearchGreaterThen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButtonSearchGreaterThen.Location = New System.Drawing.Point(228, 121)
        Me.RadioButtonSearchGreaterThen.Name = "RadioButtonSearchGreaterThen"
        Me.RadioButtonSearchGreaterThen.Size = New System.Drawing.Size(156, 16)
        Me.RadioButtonSearchGreaterThen.TabIndex = 6
        Me.RadioButtonSearchGreaterThen.Text = "greater than"
        '
        'tbContains
        '
        Me.tbContains.AcceptsTab = True
        Me.tbContains.HideSelection = False
        Me.tbContains.Location = New System.Drawing.Point(159, 34)
        Me.tbContains.Name = "tbContains"
        Me.tbContains.Size = New System.Drawing.Size(125, 21)
        Me.tbContains.TabIndex = 21
        Me.tbContains.WordWrap = False
        '
        'RadioButtonSearchSmallerOrEqualTo
        '
        Me.RadioButtonSearchSmallerOrEqualTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButtonSearchSmallerOrEqualTo.Location = New System.Drawing.Point(228, 101)
        Me.RadioButtonSearchSmallerOrEqualTo.Name = "RadioButtonSearchSmallerOrEqualTo"
        Me.RadioButtonSearchSmallerOrEqualTo.Size = New System.Drawing.Size(156, 16)
        Me.RadioButtonSearchSmallerOrEqualTo.TabIndex = 5
        Me.RadioButtonSearchSmallerOrEqualTo.Text = "are smaller or equal to"
        '
        'RadioButtonSearchSmallerThen
        '
        Me.RadioButtonSearchSmallerThen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButtonSearchSmallerThen.Location = New System.Drawing.Point(228, 81)
        Me.RadioButtonSearchSmallerThen.Name = "RadioButtonSearchSmallerThen"
        Me.RadioButtonSearchSmallerThen.Size = New System.Drawing.Size(156, 16)
        Me.RadioButtonSearchSmallerThen.TabIndex = 4
        Me.RadioButtonSearchSmallerThen.Text = "are smaller then"
        '
        'tbStartsWith
        '
        Me.tbStartsWith.AcceptsTab = True
        Me.tbStartsWith.HideSelection = False
        Me.tbStartsWith.Location = New System.Drawing.Point(18, 34)
        Me.tbStartsWith.Name = "tbStartsWith"
        Me.tbStartsWith.Size = New System.Drawing.Size(134, 21)
        Me.tbStartsWith.TabIndex = 20
        Me.tbStartsWith.WordWrap = False
        '
        'RadioButtonSearchEnds
        '
        Me.RadioButtonSearchEnds.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButtonSearchEnds.Location = New System.Drawing.Point(20, 121)
        Me.RadioButtonSearchEnds.Name = "RadioButtonSearchEnds"
        Me.RadioButtonSearchEnds.Size = New System.Drawing.Size(156, 16)
        Me.RadioButtonSearchEnds.TabIndex = 3
        Me.RadioButtonSearchEnds.Text = "end with"
        '
        'RadioButtonSearchBegins
        '
        Me.RadioButtonSearchBegins.Checked = True
        Me.RadioButtonSearchBegins.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButtonSearchBegins.Location = New System.Drawing.Point(20, 81)
        Me.RadioButtonSearchBegins.Name = "RadioButtonSearchBegins"
        Me.RadioButtonSearchBegins.Size = New System.Drawing.Size(156, 16)
        Me.RadioButtonSearchBegins.TabIndex = 2
        Me.RadioButtonSearchBegins.TabStop = True
        Me.RadioButtonSearchBegins.Text = "begin with"
        '
        'RadioButtonSearchContains
        '
        Me.RadioButtonSearchContains.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButtonSearchContains.Location = New System.Drawing.Point(20, 101)
        Me.RadioButtonSearchContains.Name = "RadioButtonSearchContains"
        Me.RadioButtonSearchContains.Size = New System.Drawing.Size(156, 16)
        Me.RadioButtonSearchContains.TabIndex = 1
        Me.RadioButtonSearchContains.Text = "contain"
        '
        'RadioButtonSearchEquals
        '
        Me.RadioButtonSearchEquals.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButtonSearchEquals.Location = New System.Drawing.Point(20, 143)
        Me.RadioButtonSearchEquals.Name = "RadioButtonSearchEquals"
        Me.RadioButtonSearchEquals.Size = New System.Drawing.Size(156, 16)
        Me.RadioButtonSearchEquals.TabIndex = 0
        Me.RadioButtonSearchEquals.Text = "are equal to"
        '
        'cbSimpleMaxMembers
        '
        Me.cbSimpleMaxMembers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSimpleMaxMembers.Items.AddRange(New Object() {"        500", "      1000", "      2000", "      3000", "      5000", "    10000", "    20000", "    30000", "    50000", "  100000", "Unlimited"})
        Me.cbSimpleMaxMembers.Location = New System.Drawing.Point(255, 275)
        Me.cbSimpleMaxMembers.Name = "cbSimpleMaxMembers"
        Me.cbSimpleMaxMembers.Size = New System.Drawing.Size(140, 21)
        Me.cbSimpleMaxMembers.TabIndex = 11
        '
        'LabelMaxReturnedMembers
        '
        Me.LabelMaxReturnedMembers.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelMaxReturnedMembers.Location = New System.Drawing.Point(206, 254)
        Me.LabelMaxReturnedMembers.Name = "LabelMaxReturnedMembers"
        Me.LabelMaxReturnedMembers.Size = New System.Drawing.Size(227, 18)
        Me.LabelMaxReturnedMembers.TabIndex = 10
        Me.LabelMaxReturnedMembers.Text = "Maximum number of returned members"
        Me.LabelMaxReturnedMembers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxMemberSearchValue
        '
        Me.TextBoxMemberSearchValue.HideSelection = False
        Me.TextBoxMemberSearchValue.Location = New System.Drawing.Point(15, 194)
        Me.TextBoxMemberSearchValue.Name = "TextBoxMemberSearchValue"
        Me.TextBoxMemberSearchValue.Size = New System.Drawing.Size(416, 21)
        Me.TextBoxMemberSearchValue.TabIndex = 9
        Me.TextBoxMemberSearchValue.WordWrap = False
        '
        'LabelValueToCompare
        '
        Me.LabelValueToCompare.AutoSize = True
        Me.LabelValueToCompare.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelValueToCompare.Location = New System.Drawing.Point(15, 169)
        Me.LabelValueToCompare.Name = "LabelValueToCompare"
        Me.LabelValueToCompare.Size = New System.Drawing.Size(144, 13)
        Me.LabelValueToCompare.TabIndex = 8
        Me.LabelValueToCompare.Text = "String value to compare with"
        Me.LabelValueToCompare.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rbSimple
        '
        Me.rbSimple.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSimple.Location = New System.Drawing.Point(24, 124)
        Me.rbSimple.Name = "rbSimple"
        Me.rbSimple.Size = New System.Drawing.Size(360, 16)
        Me.rbSimple.TabIndex = 1
        Me.rbSimple.Text = "Define simple restrictions for returned members"
        '
        'LabelFirstXMembers
        '
        Me.LabelFirstXMembers.AutoSize = True
        Me.LabelFirstXMembers.Enabled = False
        Me.LabelFirstXMembers.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelFirstXMembers.Location = New System.Drawing.Point(230, 66)
        Me.LabelFirstXMembers.Name = "LabelFirstXMembers"
        Me.LabelFirstXMembers.Size = New System.Drawing.Size(194, 13)
        Me.LabelFirstXMembers.TabIndex = 12
        Me.LabelFirstXMembers.Text = "Maximum number of returned members"
        Me.LabelFirstXMembers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelWarning2
        '
        Me.LabelWarning2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelWarning2.Location = New System.Drawing.Point(8, 96)
        Me.LabelWarning2.Name = "LabelWarning2"
        Me.LabelWarning2.Size = New System.Drawing.Size(494, 35)
        Me.LabelWarning2.TabIndex = 16
        Me.LabelWarning2.Text = "At this point, you can reduce the number of returned elements by defining addition" & _
    "al restrictions, or proceed with the original request and return all available el" & _
    "ements on this level or member."
        Me.LabelWarning2.Visible = False
        '
        'LabelWarning1
        '
        Me.LabelWarning1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelWarning1.Location = New System.Drawing.Point(8, 57)
        Me.LabelWarning1.Name = "LabelWarning1"
        Me.LabelWarning1.Size = New System.Drawing.Size(494, 32)
        Me.LabelWarning1.TabIndex = 15
        Me.LabelWarning1.Text = "Your last request may return a very large number of elements. The processing time " & _
    "could be quite significant."
        Me.LabelWarning1.Visible = False
        '
        'ImageListHeader
        '
        Me.ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListHeader.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageListHeader.TransparentColor = System.Drawing.Color.Transparent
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
        'DialogSelectMembersWarning
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(512, 608)
        Me.Controls.Add(Me.GBIWantTo)
        Me.Controls.Add(Me.LabelWarning2)
        Me.Controls.Add(Me.LabelWarning1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "DialogSelectMembersWarning"
        Me.Text = "Select members"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelWarning1, 0)
        Me.Controls.SetChildIndex(Me.LabelWarning2, 0)
        Me.Controls.SetChildIndex(Me.GBIWantTo, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.GBIWantTo.ResumeLayout(False)
        Me.GBIWantTo.PerformLayout()
        Me.GroupBoxConditions.ResumeLayout(False)
        Me.GroupBoxConditions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GBIWantTo As System.Windows.Forms.GroupBox
    Friend WithEvents LabelWarning3 As System.Windows.Forms.Label
    Friend WithEvents GroupBoxConditions As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonSearchGreaterOrEqualTo As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSearchGreaterThen As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSearchSmallerOrEqualTo As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSearchSmallerThen As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSearchEnds As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSearchBegins As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSearchContains As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSearchEquals As System.Windows.Forms.RadioButton
    Friend WithEvents cbSimpleMaxMembers As System.Windows.Forms.ComboBox
    Friend WithEvents LabelMaxReturnedMembers As System.Windows.Forms.Label
    Friend WithEvents TextBoxMemberSearchValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelValueToCompare As System.Windows.Forms.Label
    Friend WithEvents rbComplex As System.Windows.Forms.RadioButton
    Friend WithEvents rbSimple As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelectAll As System.Windows.Forms.RadioButton
    Friend WithEvents LabelWarning2 As System.Windows.Forms.Label
    Friend WithEvents LabelWarning1 As System.Windows.Forms.Label
    Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ChkIncludeMemberProperty As System.Windows.Forms.CheckBox
    Friend WithEvents rbFirstX As System.Windows.Forms.RadioButton
    Friend WithEvents cbMaxMembers As System.Windows.Forms.ComboBox
    Friend WithEvents LabelFirstXMembers As System.Windows.Forms.Label
    Friend WithEvents rbLastX As System.Windows.Forms.RadioButton
    Friend WithEvents ChkMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents ButtonComplex As System.Windows.Forms.Button
    Friend WithEvents LabelDoublePipe As System.Windows.Forms.Label
    Friend WithEvents tbEndsWith As System.Windows.Forms.TextBox
    Friend WithEvents tbContains As System.Windows.Forms.TextBox
    Friend WithEvents tbStartsWith As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
End Namespace
