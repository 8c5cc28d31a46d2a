Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class DialogPopupLinkedParameters
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form obrigado a substituir Dispose para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView()
        Me.MainPanelViewer = New GarroTix.Controls.SmartPanel.SmartPanelViewer()
        Me.SPAvailable = New GarroTix.Controls.SmartPanel.SmartPanel()
        Me.TreeViewSource = New System.Windows.Forms.TreeView()
        Me.LabelAvailable = New GarroTix.Controls.ControlBase.SuperPanelView()
        Me.SPSelected = New GarroTix.Controls.SmartPanel.SmartPanel()
        Me.ListViewSource = New System.Windows.Forms.ListView()
        Me.CHSource = New System.Windows.Forms.ColumnHeader()
        Me.LabelSelected = New GarroTix.Controls.ControlBase.SuperPanelView()
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PanelBottom.SuspendLayout()
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanelViewer.SuspendLayout()
        Me.SPAvailable.SuspendLayout()
        Me.SPSelected.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 476)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(592, 40)
        Me.PanelBottom.TabIndex = 1
        '
        'ButtonHelp
        '
        Me.ButtonHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonHelp.Location = New System.Drawing.Point(5, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(81, 26)
        Me.ButtonHelp.TabIndex = 2
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCancel.Location = New System.Drawing.Point(492, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 26)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOk.Location = New System.Drawing.Point(398, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 26)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Accept"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.Transparent
        Me.PanelTop.BackColor1 = System.Drawing.Color.SteelBlue
        Me.PanelTop.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.Rectangular
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 592, 50)
        Me.PanelTop.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.PanelTop.Image = Nothing
        Me.PanelTop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelTop.ImageList = Nothing
        Me.PanelTop.ImagePositionLeft = True
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelBackgroundImage = Nothing
        Me.PanelTop.PanelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelForeColor = System.Drawing.Color.White
        Me.PanelTop.PanelText = "Linked Parameters"
        Me.PanelTop.Size = New System.Drawing.Size(592, 50)
        Me.PanelTop.SuperGradientColors = Nothing
        Me.PanelTop.TabIndex = 2
        Me.PanelTop.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'MainPanelViewer
        '
        Me.MainPanelViewer.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MainPanelViewer.ControlBottomOffset = 0
        Me.MainPanelViewer.ControlLeftOffset = 0
        Me.MainPanelViewer.ControlRightOffset = 0
        Me.MainPanelViewer.ControlTopOffset = 0
        Me.MainPanelViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanelViewer.DrawBorder = False
        Me.MainPanelViewer.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanelViewer.Lag = 0
        Me.MainPanelViewer.Location = New System.Drawing.Point(0, 50)
        Me.MainPanelViewer.Name = "MainPanelViewer"
        Me.MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
        Me.MainPanelViewer.PanelPercent = New Decimal(New Integer() {0, 0, 0, 0})
        Me.MainPanelViewer.Size = New System.Drawing.Size(592, 426)
        Me.MainPanelViewer.SmartPanels.Add(Me.SPAvailable)
        Me.MainPanelViewer.SmartPanels.Add(Me.SPSelected)
        Me.MainPanelViewer.SplitterBackColor = System.Drawing.Color.SteelBlue
        Me.MainPanelViewer.SplitterbarSize = 4
        Me.MainPanelViewer.TabIndex = 3
        '
        'SPAvailable
        '
        Me.SPAvailable.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPAvailable.Controls.Add(Me.TreeViewSource)
        Me.SPAvailable.Controls.Add(Me.LabelAvailable)
        Me.SPAvailable.Lag = 0
        Me.SPAvailable.Location = New System.Drawing.Point(1, 1)
        Me.SPAvailable.Name = "SPAvailable"
        Me.SPAvailable.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPAvailable.Size = New System.Drawing.Size(293, 424)
        Me.SPAvailable.SmartPanelViewer = Me.MainPanelViewer
        Me.SPAvailable.TabIndex = 0
        '
        'TreeViewSource
        '
        Me.TreeViewSource.AllowDrop = True
        Me.TreeViewSource.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeViewSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewSource.Location = New System.Drawing.Point(0, 26)
        Me.TreeViewSource.Name = "TreeViewSource"
        Me.TreeViewSource.Size = New System.Drawing.Size(293, 398)
        Me.TreeViewSource.TabIndex = 3
        '
        'LabelAvailable
        '
        Me.LabelAvailable.BackColor = System.Drawing.Color.Transparent
        Me.LabelAvailable.BackColor1 = System.Drawing.Color.WhiteSmoke
        Me.LabelAvailable.BackColor2 = System.Drawing.Color.Silver
        Me.LabelAvailable.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.Rectangular
        Me.LabelAvailable.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelAvailable.DrawBounds = New System.Drawing.Rectangle(0, 0, 293, 26)
        Me.LabelAvailable.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.LabelAvailable.Image = Nothing
        Me.LabelAvailable.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelAvailable.ImageList = Nothing
        Me.LabelAvailable.ImagePositionLeft = True
        Me.LabelAvailable.Location = New System.Drawing.Point(0, 0)
        Me.LabelAvailable.Name = "LabelAvailable"
        Me.LabelAvailable.PanelBackgroundImage = Nothing
        Me.LabelAvailable.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelAvailable.PanelForeColor = System.Drawing.Color.Black
        Me.LabelAvailable.PanelText = "Available Parameters"
        Me.LabelAvailable.Size = New System.Drawing.Size(293, 26)
        Me.LabelAvailable.SuperGradientColors = Nothing
        Me.LabelAvailable.TabIndex = 2
        Me.LabelAvailable.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'SPSelected
        '
        Me.SPSelected.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPSelected.Controls.Add(Me.ListViewSource)
        Me.SPSelected.Controls.Add(Me.LabelSelected)
        Me.SPSelected.Lag = 0
        Me.SPSelected.Location = New System.Drawing.Point(298, 1)
        Me.SPSelected.Name = "SPSelected"
        Me.SPSelected.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPSelected.Size = New System.Drawing.Size(293, 424)
        Me.SPSelected.SmartPanelViewer = Me.MainPanelViewer
        Me.SPSelected.TabIndex = 2
        '
        'ListViewSource
        '
        Me.ListViewSource.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewSource.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHSource})
        Me.ListViewSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewSource.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewSource.Location = New System.Drawing.Point(0, 26)
        Me.ListViewSource.MultiSelect = False
        Me.ListViewSource.Name = "ListViewSource"
        Me.ListViewSource.Size = New System.Drawing.Size(293, 398)
        Me.ListViewSource.TabIndex = 3
        Me.ListViewSource.UseCompatibleStateImageBehavior = False
        Me.ListViewSource.View = System.Windows.Forms.View.Details
        '
        'LabelSelected
        '
        Me.LabelSelected.BackColor = System.Drawing.Color.Transparent
        Me.LabelSelected.BackColor1 = System.Drawing.Color.WhiteSmoke
        Me.LabelSelected.BackColor2 = System.Drawing.Color.Silver
        Me.LabelSelected.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.Rectangular
        Me.LabelSelected.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelSelected.DrawBounds = New System.Drawing.Rectangle(0, 0, 293, 26)
        Me.LabelSelected.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.LabelSelected.Image = Nothing
        Me.LabelSelected.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelSelected.ImageList = Nothing
        Me.LabelSelected.ImagePositionLeft = True
        Me.LabelSelected.Location = New System.Drawing.Point(0, 0)
        Me.LabelSelected.Name = "LabelSelected"
        Me.LabelSelected.PanelBackgroundImage = Nothing
        Me.LabelSelected.PanelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LabelSelected.PanelForeColor = System.Drawing.Color.Black
        Me.LabelSelected.PanelText = "Selected Parameters"
        Me.LabelSelected.Size = New System.Drawing.Size(293, 26)
        Me.LabelSelected.SuperGradientColors = Nothing
        Me.LabelSelected.TabIndex = 2
        Me.LabelSelected.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'DialogPopupLinkedParameters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 516)
        Me.Controls.Add(Me.MainPanelViewer)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.MinimizeBox = False
        Me.Name = "DialogPopupLinkedParameters"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Linked Parameters"
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanelViewer.ResumeLayout(False)
        Me.SPAvailable.ResumeLayout(False)
        Me.SPSelected.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents MainPanelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPAvailable As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPSelected As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents LabelAvailable As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents LabelSelected As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents TreeViewSource As System.Windows.Forms.TreeView
    Friend WithEvents ListViewSource As System.Windows.Forms.ListView
    Friend WithEvents CHSource As System.Windows.Forms.ColumnHeader
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
End Class
End Namespace
