Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormParallelPeriod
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormParallelPeriod))
        Me.txtMember = New System.Windows.Forms.TextBox
        Me.LabelName = New System.Windows.Forms.Label
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.LabelClearAllFilters = New System.Windows.Forms.Button
        Me.LabelRemoveFilter = New System.Windows.Forms.Button
        Me.LabelAddFilter = New System.Windows.Forms.Button
        Me.C1FlexMemberFilter = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelFilterConditions = New System.Windows.Forms.Label
        Me.LabelFilterExpression = New System.Windows.Forms.Label
        Me.txtAggregateName = New System.Windows.Forms.TextBox
        Me.PanelBottom.SuspendLayout()
        CType(Me.C1FlexMemberFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 546, 50)
        Me.PanelTop.PanelText = "ParallelPeriod"
        Me.PanelTop.Size = New System.Drawing.Size(546, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 373)
        Me.PanelBottom.Size = New System.Drawing.Size(546, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(448, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(344, 7)
        '
        'txtMember
        '
        Me.txtMember.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMember.BackColor = System.Drawing.Color.Honeydew
        Me.txtMember.Location = New System.Drawing.Point(5, 76)
        Me.txtMember.Name = "txtMember"
        Me.txtMember.ReadOnly = True
        Me.txtMember.Size = New System.Drawing.Size(396, 21)
        Me.txtMember.TabIndex = 63
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.Location = New System.Drawing.Point(5, 57)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(89, 13)
        Me.LabelName.TabIndex = 62
        Me.LabelName.Text = "Selected Member"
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
        'LabelClearAllFilters
        '
        Me.LabelClearAllFilters.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelClearAllFilters.Enabled = False
        Me.LabelClearAllFilters.FlatAppearance.MouseOverBackColor = System.Drawing.Color.PapayaWhip
        Me.LabelClearAllFilters.Location = New System.Drawing.Point(407, 334)
        Me.LabelClearAllFilters.Name = "LabelClearAllFilters"
        Me.LabelClearAllFilters.Size = New System.Drawing.Size(129, 26)
        Me.LabelClearAllFilters.TabIndex = 68
        Me.LabelClearAllFilters.Text = "Clear All Periods"
        Me.LabelClearAllFilters.UseVisualStyleBackColor = True
        '
        'LabelRemoveFilter
        '
        Me.LabelRemoveFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelRemoveFilter.Enabled = False
        Me.LabelRemoveFilter.Location = New System.Drawing.Point(279, 334)
        Me.LabelRemoveFilter.Name = "LabelRemoveFilter"
        Me.LabelRemoveFilter.Size = New System.Drawing.Size(122, 26)
        Me.LabelRemoveFilter.TabIndex = 67
        Me.LabelRemoveFilter.Text = "Remove Period"
        Me.LabelRemoveFilter.UseVisualStyleBackColor = True
        '
        'LabelAddFilter
        '
        Me.LabelAddFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAddFilter.Location = New System.Drawing.Point(7, 334)
        Me.LabelAddFilter.Name = "LabelAddFilter"
        Me.LabelAddFilter.Size = New System.Drawing.Size(117, 26)
        Me.LabelAddFilter.TabIndex = 66
        Me.LabelAddFilter.Text = "Add Period"
        Me.LabelAddFilter.UseVisualStyleBackColor = True
        '
        'C1FlexMemberFilter
        '
        Me.C1FlexMemberFilter.AllowEditing = False
        Me.C1FlexMemberFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1FlexMemberFilter.BackColor = System.Drawing.Color.White
        Me.C1FlexMemberFilter.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.C1FlexMemberFilter.ColumnInfo = "0,0,0,0,0,100,Columns:"
        Me.C1FlexMemberFilter.Location = New System.Drawing.Point(7, 178)
        Me.C1FlexMemberFilter.Name = "C1FlexMemberFilter"
        Me.C1FlexMemberFilter.Rows.Count = 0
        Me.C1FlexMemberFilter.Rows.DefaultSize = 20
        Me.C1FlexMemberFilter.Rows.Fixed = 0
        Me.C1FlexMemberFilter.Size = New System.Drawing.Size(528, 150)
        Me.C1FlexMemberFilter.StyleInfo = resources.GetString("C1FlexMemberFilter.StyleInfo")
        Me.C1FlexMemberFilter.TabIndex = 65
        '
        'LabelFilterConditions
        '
        Me.LabelFilterConditions.AutoSize = True
        Me.LabelFilterConditions.Location = New System.Drawing.Point(5, 152)
        Me.LabelFilterConditions.Name = "LabelFilterConditions"
        Me.LabelFilterConditions.Size = New System.Drawing.Size(42, 13)
        Me.LabelFilterConditions.TabIndex = 64
        Me.LabelFilterConditions.Text = "Periods"
        '
        'LabelFilterExpression
        '
        Me.LabelFilterExpression.AutoSize = True
        Me.LabelFilterExpression.Location = New System.Drawing.Point(143, 111)
        Me.LabelFilterExpression.Name = "LabelFilterExpression"
        Me.LabelFilterExpression.Size = New System.Drawing.Size(88, 13)
        Me.LabelFilterExpression.TabIndex = 70
        Me.LabelFilterExpression.Text = "Aggregate Name"
        '
        'txtAggregateName
        '
        Me.txtAggregateName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAggregateName.BackColor = System.Drawing.Color.LightYellow
        Me.txtAggregateName.Location = New System.Drawing.Point(146, 134)
        Me.txtAggregateName.Name = "txtAggregateName"
        Me.txtAggregateName.ReadOnly = True
        Me.txtAggregateName.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAggregateName.Size = New System.Drawing.Size(388, 21)
        Me.txtAggregateName.TabIndex = 69
        '
        'FormParallelPeriod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(546, 413)
        Me.Controls.Add(Me.LabelFilterExpression)
        Me.Controls.Add(Me.txtAggregateName)
        Me.Controls.Add(Me.LabelClearAllFilters)
        Me.Controls.Add(Me.LabelRemoveFilter)
        Me.Controls.Add(Me.LabelAddFilter)
        Me.Controls.Add(Me.C1FlexMemberFilter)
        Me.Controls.Add(Me.LabelFilterConditions)
        Me.Controls.Add(Me.txtMember)
        Me.Controls.Add(Me.LabelName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "FormParallelPeriod"
        Me.Text = "ParallelPeriod"
        Me.Controls.SetChildIndex(Me.LabelName, 0)
        Me.Controls.SetChildIndex(Me.txtMember, 0)
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelFilterConditions, 0)
        Me.Controls.SetChildIndex(Me.C1FlexMemberFilter, 0)
        Me.Controls.SetChildIndex(Me.LabelAddFilter, 0)
        Me.Controls.SetChildIndex(Me.LabelRemoveFilter, 0)
        Me.Controls.SetChildIndex(Me.LabelClearAllFilters, 0)
        Me.Controls.SetChildIndex(Me.txtAggregateName, 0)
        Me.Controls.SetChildIndex(Me.LabelFilterExpression, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.C1FlexMemberFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtMember As System.Windows.Forms.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents LabelClearAllFilters As System.Windows.Forms.Button
    Friend WithEvents LabelRemoveFilter As System.Windows.Forms.Button
    Friend WithEvents LabelAddFilter As System.Windows.Forms.Button
    Protected Friend WithEvents C1FlexMemberFilter As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelFilterConditions As System.Windows.Forms.Label
    Friend WithEvents LabelFilterExpression As System.Windows.Forms.Label
    Friend WithEvents txtAggregateName As System.Windows.Forms.TextBox
End Class
End Namespace
