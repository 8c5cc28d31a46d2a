Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSelectMemberPropertyFilter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSelectMemberPropertyFilter))
        Me.C1FlexMemberFilter = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelFilterConditions = New System.Windows.Forms.Label
        Me.LabelFilterExpression = New System.Windows.Forms.Label
        Me.txtExpression = New System.Windows.Forms.TextBox
        Me.txtMemberProperty = New System.Windows.Forms.TextBox
        Me.LabelMemberPropertyName = New System.Windows.Forms.Label
        Me.LabelAddFilter = New System.Windows.Forms.Button
        Me.LabelRemoveFilter = New System.Windows.Forms.Button
        Me.LabelClearAllFilters = New System.Windows.Forms.Button
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonLoad = New System.Windows.Forms.Button
        Me.PanelBottom.SuspendLayout()
        CType(Me.C1FlexMemberFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 544, 58)
        Me.PanelTop.PanelText = "Member properties can be filtered according to some logical criteria. When applie" & _
            "d, a filter will restrict the returned data. You can define the filter conditions" & _
            " for this member property here."
        Me.PanelTop.Size = New System.Drawing.Size(580, 58)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 444)
        Me.PanelBottom.Size = New System.Drawing.Size(580, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(480, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(378, 7)
        '
        'C1FlexMemberFilter
        '
        Me.C1FlexMemberFilter.AllowEditing = False
        Me.C1FlexMemberFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1FlexMemberFilter.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.C1FlexMemberFilter.ColumnInfo = "0,0,0,0,0,100,Columns:"
        Me.C1FlexMemberFilter.Location = New System.Drawing.Point(6, 128)
        Me.C1FlexMemberFilter.Name = "C1FlexMemberFilter"
        Me.C1FlexMemberFilter.Rows.Count = 0
        Me.C1FlexMemberFilter.Rows.DefaultSize = 20
        Me.C1FlexMemberFilter.Rows.Fixed = 0
        Me.C1FlexMemberFilter.Size = New System.Drawing.Size(564, 136)
        Me.C1FlexMemberFilter.StyleInfo = resources.GetString("C1FlexMemberFilter.StyleInfo")
        Me.C1FlexMemberFilter.TabIndex = 54
        '
        'LabelFilterConditions
        '
        Me.LabelFilterConditions.Location = New System.Drawing.Point(6, 112)
        Me.LabelFilterConditions.Name = "LabelFilterConditions"
        Me.LabelFilterConditions.Size = New System.Drawing.Size(112, 16)
        Me.LabelFilterConditions.TabIndex = 53
        Me.LabelFilterConditions.Text = "Filter conditions"
        '
        'LabelFilterExpression
        '
        Me.LabelFilterExpression.Location = New System.Drawing.Point(6, 300)
        Me.LabelFilterExpression.Name = "LabelFilterExpression"
        Me.LabelFilterExpression.Size = New System.Drawing.Size(114, 16)
        Me.LabelFilterExpression.TabIndex = 52
        Me.LabelFilterExpression.Text = "Filter expression"
        '
        'txtExpression
        '
        Me.txtExpression.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExpression.Location = New System.Drawing.Point(6, 317)
        Me.txtExpression.Multiline = True
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtExpression.Size = New System.Drawing.Size(564, 121)
        Me.txtExpression.TabIndex = 51
        '
        'txtMemberProperty
        '
        Me.txtMemberProperty.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMemberProperty.Location = New System.Drawing.Point(6, 82)
        Me.txtMemberProperty.Name = "txtMemberProperty"
        Me.txtMemberProperty.ReadOnly = True
        Me.txtMemberProperty.Size = New System.Drawing.Size(564, 21)
        Me.txtMemberProperty.TabIndex = 50
        '
        'LabelMemberPropertyName
        '
        Me.LabelMemberPropertyName.Location = New System.Drawing.Point(6, 61)
        Me.LabelMemberPropertyName.Name = "LabelMemberPropertyName"
        Me.LabelMemberPropertyName.Size = New System.Drawing.Size(140, 16)
        Me.LabelMemberPropertyName.TabIndex = 49
        Me.LabelMemberPropertyName.Text = "Member property name"
        '
        'LabelAddFilter
        '
        Me.LabelAddFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAddFilter.Location = New System.Drawing.Point(212, 268)
        Me.LabelAddFilter.Name = "LabelAddFilter"
        Me.LabelAddFilter.Size = New System.Drawing.Size(109, 26)
        Me.LabelAddFilter.TabIndex = 55
        Me.LabelAddFilter.Text = "Add Filter"
        Me.LabelAddFilter.UseVisualStyleBackColor = True
        '
        'LabelRemoveFilter
        '
        Me.LabelRemoveFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelRemoveFilter.Enabled = False
        Me.LabelRemoveFilter.Location = New System.Drawing.Point(327, 268)
        Me.LabelRemoveFilter.Name = "LabelRemoveFilter"
        Me.LabelRemoveFilter.Size = New System.Drawing.Size(114, 26)
        Me.LabelRemoveFilter.TabIndex = 56
        Me.LabelRemoveFilter.Text = "Remove Filter"
        Me.LabelRemoveFilter.UseVisualStyleBackColor = True
        '
        'LabelClearAllFilters
        '
        Me.LabelClearAllFilters.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelClearAllFilters.Enabled = False
        Me.LabelClearAllFilters.Location = New System.Drawing.Point(447, 268)
        Me.LabelClearAllFilters.Name = "LabelClearAllFilters"
        Me.LabelClearAllFilters.Size = New System.Drawing.Size(121, 26)
        Me.LabelClearAllFilters.TabIndex = 57
        Me.LabelClearAllFilters.Text = "Clear All Filters"
        Me.LabelClearAllFilters.UseVisualStyleBackColor = True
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
        'ButtonLoad
        '
        Me.ButtonLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLoad.Location = New System.Drawing.Point(48, 268)
        Me.ButtonLoad.Name = "ButtonLoad"
        Me.ButtonLoad.Size = New System.Drawing.Size(109, 26)
        Me.ButtonLoad.TabIndex = 58
        Me.ButtonLoad.Text = "Load"
        Me.ButtonLoad.UseVisualStyleBackColor = True
        '
        'FormSelectMemberPropertyFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(580, 484)
        Me.Controls.Add(Me.ButtonLoad)
        Me.Controls.Add(Me.LabelClearAllFilters)
        Me.Controls.Add(Me.LabelRemoveFilter)
        Me.Controls.Add(Me.LabelAddFilter)
        Me.Controls.Add(Me.C1FlexMemberFilter)
        Me.Controls.Add(Me.LabelFilterConditions)
        Me.Controls.Add(Me.LabelFilterExpression)
        Me.Controls.Add(Me.txtExpression)
        Me.Controls.Add(Me.txtMemberProperty)
        Me.Controls.Add(Me.LabelMemberPropertyName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "FormSelectMemberPropertyFilter"
        Me.Text = "Member property filter conditions"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelMemberPropertyName, 0)
        Me.Controls.SetChildIndex(Me.txtMemberProperty, 0)
        Me.Controls.SetChildIndex(Me.txtExpression, 0)
        Me.Controls.SetChildIndex(Me.LabelFilterExpression, 0)
        Me.Controls.SetChildIndex(Me.LabelFilterConditions, 0)
        Me.Controls.SetChildIndex(Me.C1FlexMemberFilter, 0)
        Me.Controls.SetChildIndex(Me.LabelAddFilter, 0)
        Me.Controls.SetChildIndex(Me.LabelRemoveFilter, 0)
        Me.Controls.SetChildIndex(Me.LabelClearAllFilters, 0)
        Me.Controls.SetChildIndex(Me.ButtonLoad, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.C1FlexMemberFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents C1FlexMemberFilter As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelFilterConditions As System.Windows.Forms.Label
    Friend WithEvents LabelFilterExpression As System.Windows.Forms.Label
    Friend WithEvents txtExpression As System.Windows.Forms.TextBox
    Friend WithEvents txtMemberProperty As System.Windows.Forms.TextBox
    Friend WithEvents LabelMemberPropertyName As System.Windows.Forms.Label
    Friend WithEvents LabelAddFilter As System.Windows.Forms.Button
    Friend WithEvents LabelRemoveFilter As System.Windows.Forms.Button
    Friend WithEvents LabelClearAllFilters As System.Windows.Forms.Button
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ButtonLoad As System.Windows.Forms.Button
End Class
End Namespace
