<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSelectLinkedParameters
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogSelectLinkedParameters))
        Me.C1FlexSubstitutionList = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.GBSelectedParameter = New System.Windows.Forms.GroupBox
        Me.LabelReset = New CubesPlayer.GlassButton
        Me.LabelChange = New CubesPlayer.GlassButton
        Me.LabelMore = New CubesPlayer.GlassButton
        Me.txtCurrentValue = New System.Windows.Forms.TextBox
        Me.LabelCurrentValue = New System.Windows.Forms.Label
        Me.txtDefaultValue = New System.Windows.Forms.TextBox
        Me.LabelDefaultValue = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.LabelDescription = New System.Windows.Forms.Label
        Me.GroupBoxMore = New System.Windows.Forms.GroupBox
        Me.txtDataType = New System.Windows.Forms.TextBox
        Me.LabelParameterDataType = New System.Windows.Forms.Label
        Me.txtItemType = New System.Windows.Forms.TextBox
        Me.txtSubstitutionMode = New System.Windows.Forms.TextBox
        Me.LabelItemType = New System.Windows.Forms.Label
        Me.LabelSubstitutionMode = New System.Windows.Forms.Label
        Me.LabelParameters = New System.Windows.Forms.Label
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBSelectedParameter.SuspendLayout()
        Me.GroupBoxMore.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 555, 50)
        Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelText = "Linked Parameters"
        Me.PanelTop.Size = New System.Drawing.Size(555, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 358)
        Me.PanelBottom.Size = New System.Drawing.Size(555, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(455, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(361, 7)
        '
        'C1FlexSubstitutionList
        '
        Me.C1FlexSubstitutionList.AllowEditing = False
        Me.C1FlexSubstitutionList.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.C1FlexSubstitutionList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1FlexSubstitutionList.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.C1FlexSubstitutionList.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.C1FlexSubstitutionList.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
        Me.C1FlexSubstitutionList.Location = New System.Drawing.Point(7, 73)
        Me.C1FlexSubstitutionList.Name = "C1FlexSubstitutionList"
        Me.C1FlexSubstitutionList.Rows.Count = 0
        Me.C1FlexSubstitutionList.Rows.DefaultSize = 18
        Me.C1FlexSubstitutionList.Rows.Fixed = 0
        Me.C1FlexSubstitutionList.ShowSort = False
        Me.C1FlexSubstitutionList.Size = New System.Drawing.Size(536, 128)
        Me.C1FlexSubstitutionList.StyleInfo = resources.GetString("C1FlexSubstitutionList.StyleInfo")
        Me.C1FlexSubstitutionList.TabIndex = 25
        '
        'GBSelectedParameter
        '
        Me.GBSelectedParameter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBSelectedParameter.Controls.Add(Me.LabelReset)
        Me.GBSelectedParameter.Controls.Add(Me.LabelChange)
        Me.GBSelectedParameter.Controls.Add(Me.LabelMore)
        Me.GBSelectedParameter.Controls.Add(Me.txtCurrentValue)
        Me.GBSelectedParameter.Controls.Add(Me.LabelCurrentValue)
        Me.GBSelectedParameter.Controls.Add(Me.txtDefaultValue)
        Me.GBSelectedParameter.Controls.Add(Me.LabelDefaultValue)
        Me.GBSelectedParameter.Controls.Add(Me.txtDescription)
        Me.GBSelectedParameter.Controls.Add(Me.LabelDescription)
        Me.GBSelectedParameter.Enabled = False
        Me.GBSelectedParameter.Location = New System.Drawing.Point(7, 209)
        Me.GBSelectedParameter.Name = "GBSelectedParameter"
        Me.GBSelectedParameter.Size = New System.Drawing.Size(536, 139)
        Me.GBSelectedParameter.TabIndex = 26
        Me.GBSelectedParameter.TabStop = False
        Me.GBSelectedParameter.Text = "Properties for the currently selected parameter"
        '
        'LabelReset
        '
        Me.LabelReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelReset.CornerRadius = 3
        Me.LabelReset.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelReset.InnerBorderColor = System.Drawing.Color.Gray
        Me.LabelReset.Location = New System.Drawing.Point(439, 107)
        Me.LabelReset.Name = "LabelReset"
        Me.LabelReset.Size = New System.Drawing.Size(88, 26)
        Me.LabelReset.TabIndex = 45
        Me.LabelReset.Text = "Reset"
        '
        'LabelChange
        '
        Me.LabelChange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelChange.CornerRadius = 3
        Me.LabelChange.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelChange.InnerBorderColor = System.Drawing.Color.Gray
        Me.LabelChange.Location = New System.Drawing.Point(345, 107)
        Me.LabelChange.Name = "LabelChange"
        Me.LabelChange.Size = New System.Drawing.Size(88, 26)
        Me.LabelChange.TabIndex = 44
        Me.LabelChange.Text = "Change..."
        '
        'LabelMore
        '
        Me.LabelMore.CornerRadius = 3
        Me.LabelMore.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelMore.InnerBorderColor = System.Drawing.Color.Gray
        Me.LabelMore.Location = New System.Drawing.Point(4, 107)
        Me.LabelMore.Name = "LabelMore"
        Me.LabelMore.Size = New System.Drawing.Size(88, 26)
        Me.LabelMore.TabIndex = 43
        Me.LabelMore.Text = "More"
        '
        'txtCurrentValue
        '
        Me.txtCurrentValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCurrentValue.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtCurrentValue.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.txtCurrentValue.Location = New System.Drawing.Point(88, 82)
        Me.txtCurrentValue.Name = "txtCurrentValue"
        Me.txtCurrentValue.ReadOnly = True
        Me.txtCurrentValue.Size = New System.Drawing.Size(441, 21)
        Me.txtCurrentValue.TabIndex = 39
        '
        'LabelCurrentValue
        '
        Me.LabelCurrentValue.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.LabelCurrentValue.Location = New System.Drawing.Point(7, 82)
        Me.LabelCurrentValue.Name = "LabelCurrentValue"
        Me.LabelCurrentValue.Size = New System.Drawing.Size(79, 16)
        Me.LabelCurrentValue.TabIndex = 38
        Me.LabelCurrentValue.Text = "Current Value"
        '
        'txtDefaultValue
        '
        Me.txtDefaultValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDefaultValue.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDefaultValue.Location = New System.Drawing.Point(88, 58)
        Me.txtDefaultValue.Name = "txtDefaultValue"
        Me.txtDefaultValue.ReadOnly = True
        Me.txtDefaultValue.Size = New System.Drawing.Size(441, 21)
        Me.txtDefaultValue.TabIndex = 36
        '
        'LabelDefaultValue
        '
        Me.LabelDefaultValue.Location = New System.Drawing.Point(6, 58)
        Me.LabelDefaultValue.Name = "LabelDefaultValue"
        Me.LabelDefaultValue.Size = New System.Drawing.Size(72, 16)
        Me.LabelDefaultValue.TabIndex = 35
        Me.LabelDefaultValue.Text = "Default value"
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDescription.Location = New System.Drawing.Point(88, 18)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ReadOnly = True
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(441, 36)
        Me.txtDescription.TabIndex = 33
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(6, 22)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(72, 16)
        Me.LabelDescription.TabIndex = 32
        Me.LabelDescription.Text = "Description"
        '
        'GroupBoxMore
        '
        Me.GroupBoxMore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxMore.Controls.Add(Me.txtDataType)
        Me.GroupBoxMore.Controls.Add(Me.LabelParameterDataType)
        Me.GroupBoxMore.Controls.Add(Me.txtItemType)
        Me.GroupBoxMore.Controls.Add(Me.txtSubstitutionMode)
        Me.GroupBoxMore.Controls.Add(Me.LabelItemType)
        Me.GroupBoxMore.Controls.Add(Me.LabelSubstitutionMode)
        Me.GroupBoxMore.Location = New System.Drawing.Point(7, 353)
        Me.GroupBoxMore.Name = "GroupBoxMore"
        Me.GroupBoxMore.Size = New System.Drawing.Size(536, 96)
        Me.GroupBoxMore.TabIndex = 27
        Me.GroupBoxMore.TabStop = False
        Me.GroupBoxMore.Visible = False
        '
        'txtDataType
        '
        Me.txtDataType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDataType.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDataType.Location = New System.Drawing.Point(105, 66)
        Me.txtDataType.Name = "txtDataType"
        Me.txtDataType.ReadOnly = True
        Me.txtDataType.Size = New System.Drawing.Size(424, 21)
        Me.txtDataType.TabIndex = 55
        '
        'LabelParameterDataType
        '
        Me.LabelParameterDataType.Location = New System.Drawing.Point(7, 66)
        Me.LabelParameterDataType.Name = "LabelParameterDataType"
        Me.LabelParameterDataType.Size = New System.Drawing.Size(89, 16)
        Me.LabelParameterDataType.TabIndex = 54
        Me.LabelParameterDataType.Text = "Datatype"
        '
        'txtItemType
        '
        Me.txtItemType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemType.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtItemType.Location = New System.Drawing.Point(105, 42)
        Me.txtItemType.Name = "txtItemType"
        Me.txtItemType.ReadOnly = True
        Me.txtItemType.Size = New System.Drawing.Size(424, 21)
        Me.txtItemType.TabIndex = 53
        '
        'txtSubstitutionMode
        '
        Me.txtSubstitutionMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubstitutionMode.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtSubstitutionMode.Location = New System.Drawing.Point(105, 18)
        Me.txtSubstitutionMode.Name = "txtSubstitutionMode"
        Me.txtSubstitutionMode.ReadOnly = True
        Me.txtSubstitutionMode.Size = New System.Drawing.Size(424, 21)
        Me.txtSubstitutionMode.TabIndex = 52
        '
        'LabelItemType
        '
        Me.LabelItemType.Location = New System.Drawing.Point(7, 42)
        Me.LabelItemType.Name = "LabelItemType"
        Me.LabelItemType.Size = New System.Drawing.Size(88, 16)
        Me.LabelItemType.TabIndex = 51
        Me.LabelItemType.Text = "Item type"
        '
        'LabelSubstitutionMode
        '
        Me.LabelSubstitutionMode.Location = New System.Drawing.Point(7, 18)
        Me.LabelSubstitutionMode.Name = "LabelSubstitutionMode"
        Me.LabelSubstitutionMode.Size = New System.Drawing.Size(96, 16)
        Me.LabelSubstitutionMode.TabIndex = 50
        Me.LabelSubstitutionMode.Text = "Substitution mode"
        '
        'LabelParameters
        '
        Me.LabelParameters.Location = New System.Drawing.Point(7, 57)
        Me.LabelParameters.Name = "LabelParameters"
        Me.LabelParameters.Size = New System.Drawing.Size(120, 16)
        Me.LabelParameters.TabIndex = 24
        Me.LabelParameters.Text = "Parameters"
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
        'DialogSelectLinkedParameters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(555, 398)
        Me.Controls.Add(Me.C1FlexSubstitutionList)
        Me.Controls.Add(Me.GBSelectedParameter)
        Me.Controls.Add(Me.GroupBoxMore)
        Me.Controls.Add(Me.LabelParameters)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "DialogSelectLinkedParameters"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Linked Parameters"
        Me.Controls.SetChildIndex(Me.LabelParameters, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxMore, 0)
        Me.Controls.SetChildIndex(Me.GBSelectedParameter, 0)
        Me.Controls.SetChildIndex(Me.C1FlexSubstitutionList, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBSelectedParameter.ResumeLayout(False)
        Me.GBSelectedParameter.PerformLayout()
        Me.GroupBoxMore.ResumeLayout(False)
        Me.GroupBoxMore.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents C1FlexSubstitutionList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents GBSelectedParameter As System.Windows.Forms.GroupBox
    Friend WithEvents txtCurrentValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelCurrentValue As System.Windows.Forms.Label
    Friend WithEvents txtDefaultValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelDefaultValue As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents LabelDescription As System.Windows.Forms.Label
    Friend WithEvents GroupBoxMore As System.Windows.Forms.GroupBox
    Friend WithEvents txtDataType As System.Windows.Forms.TextBox
    Friend WithEvents LabelParameterDataType As System.Windows.Forms.Label
    Friend WithEvents txtItemType As System.Windows.Forms.TextBox
    Friend WithEvents txtSubstitutionMode As System.Windows.Forms.TextBox
    Friend WithEvents LabelItemType As System.Windows.Forms.Label
    Friend WithEvents LabelSubstitutionMode As System.Windows.Forms.Label
    Friend WithEvents LabelParameters As System.Windows.Forms.Label
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents LabelReset As CubesPlayer.GlassButton
    Friend WithEvents LabelChange As CubesPlayer.GlassButton
    Friend WithEvents LabelMore As CubesPlayer.GlassButton

End Class
