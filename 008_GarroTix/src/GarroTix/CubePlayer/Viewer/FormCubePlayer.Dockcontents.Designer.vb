Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DockContentSetFunctions
    Inherits GarroTix.DockingManager.DockContent

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MainPanel = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SMRowFunctionArea = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SMColumnFunctionArea = New GarroTix.Controls.SmartPanel.SmartPanel
        CType(Me.MainPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainPanel
        '
        Me.MainPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MainPanel.ControlBottomOffset = 0
        Me.MainPanel.ControlLeftOffset = 0
        Me.MainPanel.ControlRightOffset = 0
        Me.MainPanel.ControlTopOffset = 0
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.DrawBorder = False
        Me.MainPanel.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanel.Lag = 0
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
        Me.MainPanel.PanelPercent = New Decimal(New Integer() {0, 0, 0, 0})
        Me.MainPanel.Size = New System.Drawing.Size(534, 179)
        Me.MainPanel.SmartPanels.Add(Me.SMRowFunctionArea)
        Me.MainPanel.SmartPanels.Add(Me.SMColumnFunctionArea)
        Me.MainPanel.SplitterBackColor = System.Drawing.SystemColors.Highlight
        Me.MainPanel.SplitterbarSize = 4
        Me.MainPanel.TabIndex = 0
        '
        'SMRowFunctionArea
        '
        Me.SMRowFunctionArea.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SMRowFunctionArea.Lag = 0
        Me.SMRowFunctionArea.Location = New System.Drawing.Point(1, 1)
        Me.SMRowFunctionArea.Name = "SMRowFunctionArea"
        Me.SMRowFunctionArea.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SMRowFunctionArea.Size = New System.Drawing.Size(264, 177)
        Me.SMRowFunctionArea.SmartPanelViewer = Me.MainPanel
        Me.SMRowFunctionArea.TabIndex = 0
        '
        'SMColumnFunctionArea
        '
        Me.SMColumnFunctionArea.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SMColumnFunctionArea.Lag = 0
        Me.SMColumnFunctionArea.Location = New System.Drawing.Point(269, 1)
        Me.SMColumnFunctionArea.Name = "SMColumnFunctionArea"
        Me.SMColumnFunctionArea.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SMColumnFunctionArea.Size = New System.Drawing.Size(264, 177)
        Me.SMColumnFunctionArea.SmartPanelViewer = Me.MainPanel
        Me.SMColumnFunctionArea.TabIndex = 2
        '
        'DockContentSetFunctions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(534, 179)
        Me.Controls.Add(Me.MainPanel)
        Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight) _
                    Or GarroTix.DockingManager.DockAreas.DockTop) _
                    Or GarroTix.DockingManager.DockAreas.DockBottom), GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HideOnClose = True
        Me.Name = "DockContentSetFunctions"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockBottom
        Me.TabText = "Set Functions"
        Me.Text = "Set Functions"
        CType(Me.MainPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainPanel As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SMRowFunctionArea As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SMColumnFunctionArea As GarroTix.Controls.SmartPanel.SmartPanel
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DockContentMemberProperty
    Inherits GarroTix.DockingManager.DockContent

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'DockContentMemberProperty
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight) _
                    Or GarroTix.DockingManager.DockAreas.DockTop) _
                    Or GarroTix.DockingManager.DockAreas.DockBottom), GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HideOnClose = True
        Me.Name = "DockContentMemberProperty"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockBottom
        Me.TabText = "Member Property"
        Me.Text = "Member Property"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
